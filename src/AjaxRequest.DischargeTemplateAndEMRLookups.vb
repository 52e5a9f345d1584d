Imports Cylaza.Mediware.CAS.MedicineManagement
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.OEManagement
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core.DateManagement
Imports Cylaza.Mediware.CAS.Common
Imports System.Net
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Text
Imports Cylaza.Mediware.CAS.ClinicalManagement
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Math
Imports System.Web.SessionState
Imports System.Net.Mail
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports CylazaFx40.Mediware.Security
Imports ajaxrequest

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Lookup handlers for the AjaxRequest page. Each handler takes a typed search word and queries
    ''' a business-layer object. Most of them build an HTML &lt;Ul&gt; of links that call a
    ''' page-side Insert function and write that fragment straight to Response instead of returning
    ''' it. They keep no state of their own; several read extra switches such as controlId, ctrlId,
    ''' ActiveOnly, UserMode or DoCode from the current Request, so they can only run inside a live
    ''' request. Matched text in a label is turned red either directly or through &lt;&lt; &gt;&gt;
    ''' markers converted afterwards. Exceptions are logged with the raw URL and swallowed, and
    ''' since Response.Write is the last step of each Try, a failure writes nothing. Two shared
    ''' helpers turn an image URL into a PNG data URI.
    ''' </summary>
    Public Shared Function GetImageDataAsBase64(ByVal sFile As String) As String
        Try
            ' The MIME type is always PNG and a space follows the comma, whatever format the
            ' downloaded bytes are in. Any download failure lands in the Catch below.
            Return "data:image/png;base64, " + System.Convert.ToBase64String(GetImageFromUrl(sFile))
        Catch ex As Exception
            ' After logging, the function ends without a Return, so the caller receives Nothing
            ' instead of a data URI.
            Dim obj As New GenFunction
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole response body into memory as a byte array. Failures such as an unreachable
    ''' host or an HTTP error status surface as exceptions, which GetImageDataAsBase64 catches.
    ''' </summary>
    Public Shared Function GetImageFromUrl(ByVal Url As String) As Byte()

        ' Using disposes the WebClient as soon as the bytes have been returned.
        Using webClient As New WebClient
            Return webClient.DownloadData(Url)
        End Using
    End Function

    ''' <summary>
    ''' Writes the discharge templates matching sWord for department sDpcode as InsertTemplate links
    ''' that carry the template name, number and status.
    ''' </summary>
    Private Sub DS_TemplateName(ByVal sDpcode As String, ByVal sWord As String)
        Dim oDS As New DischargeSummaryBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        ' Defaults to N. It is replaced only when the request supplies a non-empty ActiveOnly
        ' value, which then goes to GetTemplateDesc unchanged.
        Dim sActiveOnly As String = "N"


        Try
            If Len(Request("ActiveOnly")) > 0 Then
                sActiveOnly = Request("ActiveOnly")
            End If
            dt = oDS.GetTemplateDesc(sDpcode, sWord, sActiveOnly, False)

            ' The <Ul> wrapper is written only when rows exist, so no match gives an empty
            ' response body.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' With controlId present, the id is added as a fourth InsertTemplate argument. It is
            ' JavaScript-string encoded for the quoted JS literal, then attribute encoded for the
            ' surrounding href, because the browser decodes the attribute before the script runs.
            If Request("controlId") <> "" Then
                For Each dr As DataRow In dt.Rows
                    ' Regex.Escape makes characters such as . or ( in sWord match literally. The
                    ' case-insensitive replace puts the encoded typed word in place of each hit,
                    ' so the name Fever Chart with sWord fev shows a red fev followed by er Chart.
                    sb.AppendLine("<li><a href=""javascript:InsertTemplate('" & dr("dtc_name") & "','" & dr("DTn_NO") & "','" & dr("DTC_STATUS") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("controlId"))) & "');"">" & Regex.Replace(dr("dtc_name").ToString(), Regex.Escape(sWord), "<span style='color:red'>" & HttpUtility.HtmlEncode(sWord) & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
            Else

                ' Same markup without the control id, leaving InsertTemplate with three arguments.
                For Each dr As DataRow In dt.Rows
                    sb.AppendLine("<li><a href=""javascript:InsertTemplate('" & dr("dtc_name") & "','" & dr("DTn_NO") & "','" & dr("DTC_STATUS") & "');"">" & Regex.Replace(dr("dtc_name").ToString(), Regex.Escape(sWord), "<span style='color:red'>" & HttpUtility.HtmlEncode(sWord) & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If


            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim obj As New GenFunction
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists discharge-summary departments matching sFilter for MhCode as InsertDepartment links,
    ''' highlighting each word of the filter separately.
    ''' </summary>
    Private Sub DS_GetDepartment(ByVal sFilter As String, ByVal MhCode As String)
        Dim Obj As New GenFunction
        Dim oDept As New DischargeSummaryBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim DeptDesc As String = ""
        Dim dataworddeptDesc As String()
        Dim schCount As Integer
        Dim ctrID As String = ""
        Try

            dt = oDept.GetDischargeSummaryDept(sFilter, MhCode)

            ' ctrlId is encoded once, for both the JS literal and the href attribute. If it stays
            ' empty, the two-argument InsertDepartment call is used below.
            If Not IsNothing(Request("ctrlId")) Then
                ctrID = HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId")))
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each DeptDR As DataRow In dt.Rows
                ' Splitting on single spaces yields empty pieces for doubled spaces. The Length
                ' check below skips them, so an empty word is never highlighted.
                dataworddeptDesc = sFilter.Split(" ")
                DeptDesc = DeptDR("DPC_DESC").ToString
                For schCount = 0 To dataworddeptDesc.Count - 1
                    If dataworddeptDesc(schCount).Length > 0 Then
                        ' Words are marked with plain << >> markers instead of the final span, so
                        ' a later filter word such as red or span cannot match inside markup
                        ' already added for an earlier word.
                        DeptDesc = GenFunction.HighlightWord(DeptDesc, dataworddeptDesc(schCount), ("<<{0}>>"))
                    End If
                Next
                ' Markers become the red span only after all words are done. A description that
                ' itself contains << or >> is converted the same way.
                DeptDesc = DeptDesc.Replace("<<", "<span style='color:red'>")
                DeptDesc = DeptDesc.Replace(">>", "</span>")

                If Not String.IsNullOrEmpty(ctrID) Then
                    ' The link arguments use the plain trimmed code and description, while the
                    ' visible text is the highlighted copy.
                    sb.AppendLine("<li><a href=""javascript:InsertDepartment('" & DeptDR("DP_CODE").ToString.Trim & "','" & DeptDR("DPC_DESC").ToString.Trim & "','" & ctrID & "');"">" & DeptDesc & "</a></li>")
                Else
                    sb.AppendLine("<li><a href=""javascript:InsertDepartment('" & DeptDR("DP_CODE").ToString.Trim & "','" & DeptDR("DPC_DESC").ToString.Trim & "');"">" & DeptDesc & "</a></li>")
                End If

            Next


            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)

        Finally
            ' Runs on success and failure. If the query throws, dt is still the empty table
            ' created above.
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Matches sWord against a fixed in-memory list of vital-sign names instead of a database, and
    ''' writes InsertVitalsName links for the hits.
    ''' </summary>
    Private Sub GetVitalSignsName(ByVal sWord As String)
        Dim oCDBL As New CareDeskBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim dr As DataRow

        Try
            ' The table gets 22 rows, with index 0 left blank and the names filled by index. The
            ' fill order does not matter, because Select below sorts by Desc.
            dt.Columns.Add("Desc")
            For i As Integer = 0 To 21
                dr = dt.NewRow
                dt.Rows.Add(dr)
            Next
            dt.Rows(0).Item("Desc") = ""
            dt.Rows(2).Item("Desc") = "Temperature"
            dt.Rows(1).Item("Desc") = "Pulse"
            dt.Rows(3).Item("Desc") = "Respiration"
            dt.Rows(4).Item("Desc") = "SBP"
            dt.Rows(5).Item("Desc") = "DBP"
            dt.Rows(6).Item("Desc") = "Weight"
            dt.Rows(7).Item("Desc") = "Height"
            dt.Rows(8).Item("Desc") = "BMI"
            dt.Rows(9).Item("Desc") = "BSA"
            dt.Rows(10).Item("Desc") = "HR"
            dt.Rows(11).Item("Desc") = "Head Circ"
            dt.Rows(12).Item("Desc") = "Birth Weight"
            dt.Rows(13).Item("Desc") = "WC"
            dt.Rows(14).Item("Desc") = "EWS"
            dt.Rows(15).Item("Desc") = "Hip Circ"
            dt.Rows(16).Item("Desc") = "Mid Arm Circ"
            dt.Rows(17).Item("Desc") = "Headneck Circ"
            dt.Rows(18).Item("Desc") = "CRT"
            dt.Rows(19).Item("Desc") = "SPO2"
            dt.Rows(20).Item("Desc") = "BG LEVEL"
            dt.Rows(21).Item("Desc") = "PAIN SCORE"


            ' The table always holds 22 rows here, so the wrapper is opened and closed even when
            ' nothing matches sWord.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If dt.Rows.Count = 0 Then
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No item found</span></li>")
                sb.AppendLine("</Ul>")
            End If

            If (Request("ctrlId") <> "") Then
                ' DataTable filter strings are single-quoted, so each quote in sWord is doubled.
                ' Comparison ignores case by default: circ matches Head Circ, Hip Circ, Mid Arm
                ' Circ and Headneck Circ. The blank row 0 matches only when sWord is empty.
                Dim drArr As DataRow() = dt.Select("Desc like '%" & sWord.Replace("'", "''") & "%'", "Desc")
                For i As Integer = 0 To drArr.Length - 1
                    Dim DRFrmSessn As DataRow = drArr(i)

                    ' A backslash is put before each quote in the name so the single-quoted JS
                    ' argument stays intact. The encoded ctrlId becomes a second argument.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertVitalsName('" & DRFrmSessn("Desc").ToString.Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "');"">" & GenFunction.HighlightWord(DRFrmSessn("Desc").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each DRFrmSessn As DataRow In dt.Select("Desc like '%" & sWord.Replace("'", "''") & "%'", "Desc")
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertVitalsName('" & DRFrmSessn("Desc").ToString.Replace("'", "\'") & "');"">" & GenFunction.HighlightWord(DRFrmSessn("Desc").ToString(), sWord, "") & "</a></li>")
                Next
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim obj1 As New GenFunction
            obj1.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try

    End Sub

    ''//Added for MicroMedex: Cheking Medgroups Conditions
    Private Sub EMR_MedGroupList(ByVal sWord As String)
        ' Queries medicine groups with the upper-cased word but highlights the label with sWord as
        ' typed. Each link passes the description, then the code, to InsertMedGroup.
        Dim objCR As New MedicineBLL
        Dim objDT As New DataTable
        Dim sb As New StringBuilder

        Try
            objDT = objCR.GetMedGroup(sWord.ToUpper)

            If objDT.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each dwr As DataRow In objDT.Rows
                sb.AppendLine("<li><a href=""javascript:InsertMedGroup('" & dwr("MEDGRPESC") & "','" & dwr("MEDGRPCODE") & "');"">" & GenFunction.HighlightWord(dwr("MEDGRPESC").ToString(), sWord, "") & "</a></li>")
            Next

            If objDT.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim obj As New GenFunction
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''//Added for Nursing Admission to display Doctors 
    Private Sub NS_GetDoctors(ByVal sWord As String, Optional ByVal DocCode As String = "", Optional ByVal ControlID As String = "")
        ' Lists doctors (UserMode D) or nurses (UserMode N) whose name contains sWord as
        ' InsertDoctors links. The list can be pinned to one code from DoCode and can exclude the
        ' codes given in DocCode.
        Dim objCR As New LinesAndTubesCareBLL
        Dim objFun As New GenFunction
        Dim objDT As New DataTable
        Dim sb As New StringBuilder
        Dim sFilter As String
        Dim UserMode As String = "D"
        Try
            ' UserMode must be in the request: if it is absent, ToString on Nothing throws, the
            ' exception is logged and nothing is written. Any value other than D or N leaves
            ' sFilter unset when GetDoctorsList is called.
            UserMode = Request("UserMode").ToString()
            If (UserMode = "D") Then
                If (Request("DoCode") <> "") Then
                    ' The name pattern is upper-cased and each quote doubled before it is embedded
                    ' in the SQL fragment handed to GetDoctorsList.
                    sFilter = " AND Doc_Name like '%" & sWord.ToUpper.Replace("'", "''") & "%'  AND Do_Code='" & Request("DoCode").Trim().Replace("'", "''") & "' "
                Else
                    sFilter = " AND Doc_Name like '%" & sWord.ToUpper.Replace("'", "''") & "%' "
                End If
                ' DocCode is a comma list turned into a quoted SQL list, so D1,D2 becomes Do_Code
                ' not in ( 'D1','D2'). Double quotes are first made single quotes and then doubled
                ' along with the rest.
                If DocCode <> Nothing AndAlso DocCode <> "" Then      ' to get doctor which is not in the items
                    DocCode = DocCode.Replace("""", "'")
                    DocCode = DocCode.Replace("'", "''")
                    DocCode = DocCode.Replace(",", "','")
                    sFilter = sFilter & " AND Do_Code not in ( '" & DocCode & "')"
                End If
            ElseIf (UserMode = "N") Then
                If (Request("DoCode") <> "") Then
                    ' Nurse mode filters on NR_NAME and NR_SLNO instead. The rows are still read
                    ' through Doc_name and Do_Code below, so GetDoctorsList has to return those
                    ' column names in both modes.
                    sFilter = " AND NR_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'  AND NR_SLNO='" & Request("DoCode").Trim().Replace("'", "''") & "' "
                Else
                    sFilter = " AND NR_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' "
                End If
                If DocCode <> Nothing AndAlso DocCode <> "" Then      ' to get doctor which is not in the items
                    DocCode = DocCode.Replace("""", "'")
                    DocCode = DocCode.Replace("'", "''")
                    DocCode = DocCode.Replace(",", "','")
                    sFilter = sFilter & " AND NR_SLNO not in ( '" & DocCode & "')"
                End If
            End If
            objDT = objCR.GetDoctorsList(sFilter, UserMode)

            If objDT.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each dwr As DataRow In objDT.Rows
                    ' Only the dot in sWord is escaped for the regex, and the highlighted hit
                    ' shows sWord as typed. ControlID is the third InsertDoctors argument.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctors('" & dwr("Doc_name").ToString.Replace("'", "\'") & "','" & dwr("Do_Code") & "','" & ControlID & "');"">" & Regex.Replace(dwr("Doc_name").ToString(), sWord.Replace(".", "\."), "<span style='color:red'>" & sWord & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                ' An empty result still returns a list, holding a single No Data Found item in a
                ' span with id spnError.
                sb.AppendLine("<li><a><span id='spnError' style='color:red'>No Data Found</span></a><li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            objFun.AddToLogFile("Method Name : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception Name: " & ex.Message & " Exception Path : " & Request.RawUrl & " Exception Source : " & ex.Source, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the procedures of test group pdcode as a numbered plain-text list, one per line. Two
    ''' rows give 1. first&lt;br /&gt; then 2. second&lt;br /&gt;, and no rows give an empty body.
    ''' </summary>
    Private Sub GetTestGroupProcedures(ByVal pdcode As String)
        Dim DT As New DataTable
        Dim Obj As New IPInvestigationBLL
        Dim string_builder As New StringBuilder
        Dim countdesc As Integer = 1
        Dim html As String
        Try
            DT = Obj.GetTestGroupProcedures(pdcode)
            If DT.Rows.Count > 0 Then
                For Each dr As DataRow In DT.Rows

                    string_builder.AppendLine((countdesc & ". " & dr("pdc_desc").ToString) & "<br />")
                    countdesc = countdesc + 1
                Next
            End If
            html = string_builder.ToString()
            Response.Write(string_builder.ToString)

        Catch ex As Exception

            Dim obj1 As New GenFunction
            obj1.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub
End Class
