Option Strict Off
Imports System.Data
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Core.General
Imports Cylaza.Sysatro.CAS.Core.Patient
Imports Cylaza.Sysatro.CAS.DataAccess
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region " EMR PhysiotherapyDoctorList "
    ''' <summary>
    ''' More lookup handlers of AjaxRequest, for physiotherapy doctors, diagnosis POA codes,
    ''' doctors, radiology doctors, equipment and salutations. Each takes a search word, asks a
    ''' business-layer object for matching rows, and writes a &lt;Ul&gt; of links that call a
    ''' page-side Insert function. Labels are highlighted through GenFunction.HighlightWord. JS
    ''' arguments are escaped either with a backslash before quotes or through JsArg. Where a
    ''' handler reads ctrlId from the Request, its presence decides how many arguments the Insert
    ''' call gets and where the control id sits. Failures are logged with the raw URL and swallowed,
    ''' and because Response.Write is the last step, a failed call writes nothing.
    ''' </summary>
    Private Sub EMR_PhysiotheraptDoctorList(ByVal sWord As String, Optional ByVal sUsercode As String = "")
        Dim phybll As PhysiotherapyBLL = New PhysiotherapyBLL
        Dim physioTherapydoctor As DataTable = New DataTable
        Dim sbHTML As New Text.StringBuilder
        Try
            ' sUsercode defaults to empty and is passed unchanged to PhysioTherapyDoctors.
            physioTherapydoctor = phybll.PhysioTherapyDoctors(sWord, sUsercode)
            If physioTherapydoctor.Rows.Count > 0 Then
                sbHTML.AppendLine("<Ul>")
            End If

            ' Both branches write the same call, so each link carries only the name and do_code
            ' whether or not ctrlId is set.
            If Request("ctrlId") <> "" Then

                For Each drow As DataRow In physioTherapydoctor.Rows
                    ' A backslash is put before each quote in the name so the single-quoted JS
                    ' argument stays intact.
                    sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertphysioDoctor('" + drow("Doc_Name").ToString().Replace("'", "\'") + "','" & drow("do_code") & "');"">" & GenFunction.HighlightWord(drow("Doc_Name").ToString, sWord, "") & "</a></li>")
                Next
            Else
                For Each drDoctor As DataRow In physioTherapydoctor.Rows
                    sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertphysioDoctor('" + drDoctor("Doc_Name").ToString().Replace("'", "\'") + "','" & drDoctor("do_code") & "');"">" & GenFunction.HighlightWord(drDoctor("Doc_Name").ToString, sWord, "") & "</a></li>")
                Next
            End If

            If physioTherapydoctor.Rows.Count > 0 Then
                sbHTML.AppendLine("</Ul>")
            End If
            Response.Write(sbHTML.ToString)
        Catch ex As Exception
            Dim expGen As New GenFunction
            expGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists present-on-admission codes for a filter of the form criteria - flag as InsertPOA
    ''' links. Each link passes txtID, hdnID and hdnTXT back to the page.
    ''' </summary>
    Private Sub EMR_DiagnosisPOAList(Optional ByVal sFilter As String = "", Optional ByVal txtID As String = "", Optional ByVal hdnID As String = "", Optional ByVal hdnTXT As String = "")
        Dim GenFun As New GenFunction
        Dim PoaBLL As New POAMasterBLL
        Dim DtPoaList As New DataTable
        Dim svHTML As New Text.StringBuilder
        Dim sLNKText As String = "", sPOAcode As String = "", arrFilter() As String
        Dim SearchCriteria As String = "", SearchAll As String = ""
        Try
            ' The part before the first dash becomes SearchCriteria and the part after it
            ' SearchAll; any further dash parts are ignored. For example, fev - Y gives fev and Y,
            ' and a filter without a dash leaves SearchAll empty.
            Dim filterArr() As String = sFilter.Split("-")
            If filterArr.Count > 0 Then
                SearchCriteria = filterArr(0).Trim("-")
                SearchCriteria = SearchCriteria.Trim
            End If
            If filterArr.Count > 1 Then
                SearchAll = filterArr(1).Trim("-")
                SearchAll = SearchAll.Trim
            End If

            DtPoaList = PoaBLL.POARetrieveAsDt(SearchCriteria, SearchAll)

            If DtPoaList.Rows.Count > 0 Then
                svHTML.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In DtPoaList.Rows
                ' The label is the trimmed code, a dash and the first word of the description, so
                ' code P1 with description Present on admission gives P1- Present. A description
                ' with no space, or one starting with a space, is used whole.
                sLNKText = dr("PA_CODE").ToString.Trim & "- " & dr("PAC_DESC").ToString.Substring(0, IIf(dr("PAC_DESC").ToString.IndexOf(" ") > 0, dr("PAC_DESC").ToString.IndexOf(" "), dr("PAC_DESC").ToString.Length))
                ' Highlight words come from the whole filter split on spaces. For fev - Y, the
                ' dash and the Y are highlighted as well as fev.
                arrFilter = sFilter.Split(" ")
                For X As Integer = 0 To arrFilter.Count - 1
                    If arrFilter(X).Length > 0 Then
                        sLNKText = GenFunction.HighlightWord(sLNKText, arrFilter(X), "<<{0}>>")
                    End If
                Next
                sLNKText = sLNKText.Replace("<<", "<span style='color:red'>")
                sLNKText = sLNKText.Replace(">>", "</span>")
                ' The full description, with apostrophes removed, goes into the title tooltip.
                ' Percent signs become %25 because a javascript: href is percent-decoded before it
                ' runs, so a literal % would otherwise be read as an escape. sPOAcode is passed as
                ' an empty fifth argument.
                svHTML.AppendLine("<li><a title=""" + HttpUtility.HtmlAttributeEncode(dr("PAC_DESC").ToString.Replace("'", "")) + """ href=""javascript:InsertPOA('" + dr("PA_CODE").ToString.Trim + "','" + JsArg(dr("PAC_DESC").ToString.Trim).Replace("%", "%25") + "','" + JsArg(txtID).Replace("%", "%25") + "','" + JsArg(hdnID).Replace("%", "%25") + "','" + sPOAcode + "','" + JsArg(hdnTXT).Replace("%", "%25") + "');"">" + sLNKText + "</a></li>")
            Next

            If DtPoaList.Rows.Count > 0 Then
                svHTML.AppendLine("</Ul>")
            End If
            Response.Write(svHTML.ToString)
        Catch ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        Finally
            ' Disposes the table whether or not the lookup succeeded.
            DtPoaList.Dispose()
        End Try
    End Sub
#End Region

#Region " Behaviour & Beliefs "
    ''' <summary>
    ''' Lists active doctors whose name contains sWord, capped at 50 rows through ROWNUM, as
    ''' InsertDoctor links showing name and department.
    ''' </summary>
    Private Sub BB_DoctorList(ByVal sWord As String)
        Dim doctorbll As DoctorBLL = New DoctorBLL
        Dim Doctors As DataTable = New DataTable
        Dim sbHTML As New Text.StringBuilder
        Dim sFilter As String
        Try
            If Request("DoCode") <> "" Then
                ' With DoCode set, only doctors of the same specialty as that doctor are returned.
                ' The subquery reads the SP_CODE of DoCode from DOCTOR.
                sFilter = " DOC_NAME like '%" + sWord.ToUpper.Replace("'", "''") + "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" + Request("DoCode").Trim.Replace("'", "''") + "')"
                sFilter += " AND A.doc_status='Y' and ROWNUM <= 50"
            Else
                sFilter = " DOC_NAME like '%" + sWord.ToUpper.Replace("'", "''") + "%' "
                ' Without DoCode, an optional dpcode narrows the list to one department. The
                ' active-status check and the 50-row cap are added either way.
                If Not String.IsNullOrEmpty(Request("dpcode")) Then
                    sFilter += " AND d.dp_code='" + Request("dpcode").Replace("'", "''") + "' AND ROWNUM <= 50 "
                End If
                sFilter += " AND A.doc_status='Y' AND ROWNUM <= 50"
            End If

            Doctors = doctorbll.GetDatatable(sFilter, "", "", "")
            If Doctors.Rows.Count > 0 Then
                sbHTML.AppendLine("<Ul>")
            End If

            If Request("ctrlId") <> "" Then

                For Each drow As DataRow In Doctors.Rows
                    ' With ctrlId, the call is name, ctrlId, department, code; without it, the
                    ' call is name, department, code. The page function therefore has to handle
                    ' both argument layouts. The visible text is name,department with sWord
                    ' highlighted.
                    sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" + drow("DocName").ToString.Replace("'", "\'") + "','" + JsArg(Request("ctrlId")) + "','" + drow("DPC_DESC").ToString.Replace("'", "\'") + "','" & drow("DoCode") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString + "," + drow("DPC_DESC").ToString, sWord, "") & "</a></li>")
                Next
            Else
                For Each drDoctor As DataRow In Doctors.Rows
                    sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" + drDoctor("DocName").ToString.Replace("'", "\'") + "','" + drDoctor("DPC_DESC").ToString.Replace("'", "\'") + "','" & drDoctor("DoCode") & "');"">" & GenFunction.HighlightWord(drDoctor("DocName").ToString + "," + drDoctor("DPC_DESC").ToString, sWord, "") & "</a></li>")
                Next
            End If

            If Doctors.Rows.Count > 0 Then
                sbHTML.AppendLine("</Ul>")
            End If
            Response.Write(sbHTML.ToString)
        Catch ex As Exception
            Dim expGen As New GenFunction
            expGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region " RIS "

    ''' <summary>
    ''' Lists radiology doctors for sWord and the caller tag _callfrom. The link passes only the
    ''' upper-cased name, while the label keeps the stored case.
    ''' </summary>
    Private Sub EMR_RadDoctorList(Optional ByVal sWord As String = "", Optional ByVal _callfrom As String = "")
        Dim RadiologyBLL As RadiologyResultBLL = New RadiologyResultBLL
        Dim Doctors As DataTable = New DataTable
        Dim sbHTML As New Text.StringBuilder

        Try
            Doctors = RadiologyBLL.GetDoctorList(sWord, _callfrom)
            If Doctors.Rows.Count > 0 Then
                sbHTML.AppendLine("<Ul>")
            End If
            For Each drow As DataRow In Doctors.Rows
                sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" + drow("DOC_NAME").ToString.Replace("'", "\'").ToUpper + "');"">" + GenFunction.HighlightWord(drow("DOC_NAME").ToString, sWord, "") + "</a></li>")
            Next
            If Doctors.Rows.Count > 0 Then
                sbHTML.AppendLine("</Ul>")
            End If
            Response.Write(sbHTML.ToString)
        Catch ex As Exception
            Dim expGen As New GenFunction
            expGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region " Nursing "

    ''' <summary>
    ''' Lists equipment matching sWord for the hospital code in the session as InsertEquipments
    ''' links carrying name and code.
    ''' </summary>
    Private Sub NS_GetEquipments(ByVal sWord As String)
        Dim ServiceBLL As ServiceEntryBLL = New ServiceEntryBLL
        Dim dsEquipmentList As New DataTable
        Dim drEquipment As DataRow
        Dim sbHTML As New Text.StringBuilder
        Dim sURLPart1 As String = "", sURLPart2 As String = ""

        Try
            ' HoCode must be set in the session; if it is missing, ToString throws, the exception
            ' is logged and nothing is written.
            dsEquipmentList = ServiceBLL.GetEquipmentlist(sWord, Session("HoCode").ToString.Trim)
            If dsEquipmentList.Rows.Count > 0 Then
                sbHTML.AppendLine("<Ul>")
                For Each drEquipment In dsEquipmentList.Rows
                    sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertEquipments('" + drEquipment("EQ_NAME").ToString.Replace("'", "\'") + "','" & drEquipment("EQ_CODE") & "');"">" & GenFunction.HighlightWord(drEquipment("EQ_NAME").ToString, sWord, "") & "</a></li>")

                Next
                sbHTML.AppendLine("</Ul>")
            Else
                ' An empty result still writes a one-item list with a red message instead of an
                ' empty body.
                sbHTML.AppendLine("<Ul>")
                sbHTML.AppendLine("<li><span style='color:red'>No Equipment listed in Database</span></li>")
                sbHTML.AppendLine("</Ul>")
            End If
            Response.Write(sbHTML.ToString)
        Catch ex As Exception
            Dim expGen As New GenFunction
            expGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists salutations for UserCode matching sWord as InsertSalutation links.
    ''' </summary>
    Private Sub NS_GetSalutationList(ByVal UserCode As String, ByVal sWord As String)
        Dim NSPatientSearchBLL As NSPatientSearchBLL = New NSPatientSearchBLL
        Dim Salutations As DataTable = New DataTable
        Dim sbHTML As New Text.StringBuilder
        Try

            Salutations = NSPatientSearchBLL.GetSalutaionList(UserCode, sWord)
            If Salutations.Rows.Count > 0 Then
                sbHTML.AppendLine("<Ul>")
            End If

            If Request("ctrlId") <> "" Then

                For Each drow As DataRow In Salutations.Rows
                    ' With ctrlId, salcode moves to the third argument; without it, salcode is the
                    ' second.
                    sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSalutation('" + drow("Salname").ToString.Replace("'", "\'") + "','" + JsArg(Request("ctrlId")) + "','" & drow("salcode") & "');"">" & GenFunction.HighlightWord(drow("Salname").ToString, sWord, "") & "</a></li>")
                Next
            Else
                For Each drSalutation As DataRow In Salutations.Rows
                    sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSalutation('" + drSalutation("Salname").ToString.Replace("'", "\'") + "','" & drSalutation("salcode") & "');"">" & GenFunction.HighlightWord(drSalutation("Salname").ToString, sWord, "") & "</a></li>")
                Next
            End If

            If Salutations.Rows.Count > 0 Then
                sbHTML.AppendLine("</Ul>")
            End If
            Response.Write(sbHTML.ToString)
        Catch ex As Exception
            Dim expGen As New GenFunction
            expGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region
End Class
