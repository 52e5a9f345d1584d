' Builds the HTML fragments behind type-ahead lookups for blood-bank screens: dose codes, blood
' components, RBC types, blood groups, admission reasons, active doctors, requested components and
' storage racks. Each private method takes the typed search word, fetches a DataTable from a
' business-layer object and writes an unordered list straight to the response. Each list item is
' an anchor whose href calls a page-side JavaScript insert function with the row's code, label and
' extra fields, and whose visible text is the label with the search word highlighted through
' HighlightText. Some lookups are scoped by the session's "HoCode" value. Every method catches any
' exception and logs it with the method name and raw URL. Because the write is the last step in
' the Try, a failure sends no partial list.
#Region "Imports"

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports System.IO.Directory
Imports System.IO.File
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

#End Region

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Both the row text and the search word are HTML-encoded before GenFunction.HighlightWord
    ''' runs, so matching happens on the encoded forms and raw markup in the data is never written
    ''' unescaped.
    ''' </summary>
    Private Shared Function HighlightText(ByVal text As String, ByVal sWord As String) As String
        Return GenFunction.HighlightWord(HttpUtility.HtmlEncode(text), HttpUtility.HtmlEncode(sWord), "")
    End Function

#Region "Bbank_Dose"
    ''' <summary>
    ''' Lists dose entries matching the search word, passing ds_code and dsc_desc to InsertDose.
    ''' </summary>
    Private Sub Bbank_Dose(ByVal sWord As String)
        Dim Functions As New GenFunction
        Dim objDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable()
        Dim s As New System.Text.StringBuilder
        Try
            dt = objDAL.Bbank_Dose(sWord)
            ' The list tags are added only when rows exist, so an empty result writes an empty
            ' string rather than an empty list.
            If dt.Rows.Count > 0 Then
                s.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                s.AppendLine("<li><a href=""javascript:InsertDose('" & ScriptArg(dr("ds_code")) & "','" & ScriptArg(dr("dsc_desc")) & "');"">" & HighlightText(dr("dsc_desc").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                s.AppendLine("</Ul>")
            End If
            Response.Write(s.ToString())
        Catch ex As Exception
            ' Errors are logged and swallowed, so the client receives an empty response instead of
            ' an error page.
            Functions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "BloodComponents"

    ''' <summary>
    ''' Lists blood components matching the search word. When a process date is given, each item
    ''' also carries the next bag number, a computed expiry date and the days to expiry. Otherwise
    ''' only the code and name are passed.
    ''' </summary>
    Private Sub Bbank_BloodComponents(ByVal processDateStr As String, ByVal sWord As String)
        Dim Functions As New GenFunction
        Dim objBloodBankBLL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable()
        Dim s As New System.Text.StringBuilder
        Dim NextBagno As String = ""
        Dim ProcessDate As Date
        Dim ExpiryDate As Date
        Dim ExpiryDate_Str As String
        Dim expirylimit As Integer = 0
        Dim ExpiryDate_diff As Integer = 0
        ExpiryDate_Str = ""
        Try
        ' An empty or blank date string skips parsing, and each row below then takes the short
        ' two-argument branch.
        If processDateStr.Trim().Length > 0 Then

            processDateStr = String.Format("{0}", processDateStr)
            Dim dtfi As System.Globalization.DateTimeFormatInfo = _
                System.Globalization.CultureInfo.CreateSpecificCulture("en-GB").DateTimeFormat

            ' The en-GB format reads the string day-first, so "05/06/..." is the fifth of June. A
            ' string it cannot parse throws and ends in the Catch, so nothing is written.
            ProcessDate = System.Convert.ToDateTime(processDateStr, dtfi)

        End If
            dt = objBloodBankBLL.GetBloodComponents(sWord)
            ' The next bag number is fetched once for the session's HoCode and reused for every
            ' row.
            NextBagno = objBloodBankBLL.GetNextComponentBloodBagNo(Trim(Session("HoCode")))

            If dt.Rows.Count > 0 Then
                s.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Expiry values are reset for each row so one component's result never carries
                ' into the next.
                If processDateStr.Trim().Length > 0 Then
                    ExpiryDate = ProcessDate
                    ExpiryDate_diff = 0
                    ExpiryDate_Str = ""
                    expirylimit = dr("BCN_EXPLIMIT")

                    ' Type "M" adds calendar months and type "D" adds days. Any other type leaves
                    ' the expiry equal to the process date, giving a difference of 0.
                    If dr("BCC_EXPTYPE").ToString.Trim.ToUpper = "M" Then
                        ExpiryDate = ExpiryDate.AddMonths(expirylimit)
                    ElseIf dr("BCC_EXPTYPE").ToString.Trim.ToUpper = "D" Then
                        ExpiryDate = ExpiryDate.AddDays(expirylimit)
                    End If

                    ' Gives the absolute number of days between expiry and process date. For
                    ' example, type "D" with limit 35 gives 35, and type "M" with limit 1 gives 28
                    ' to 31 depending on the month.
                    ExpiryDate_diff = Math.Abs(DateAndTime.DateDiff(DateInterval.Day, ExpiryDate, ProcessDate))
                    ExpiryDate_Str = Functions.GetDateString(ExpiryDate, "dd/MM/yyyy")

                    ' The long form passes eight arguments: code, name, bag number, expiry string,
                    ' day count, alias, default volume and the CtrlId request value naming the
                    ' target control.
                    s.AppendLine("<li><a href=""javascript:InsertBloodComponents('" & ScriptArg(dr("BC_CODE")) & "','" & ScriptArg(dr("BCC_COMPONENTNAME")) & "','" & ScriptArg(NextBagno) & "','" & ScriptArg(ExpiryDate_Str) & "','" & ScriptArg(ExpiryDate_diff) & "','" & ScriptArg(dr("BCC_ALIAS")) & "','" & ScriptArg(dr("BCN_DefaultBloodVolume")) & "','" & ScriptArg(Request.Item("CtrlId")) & "');"">" & HighlightText(dr("BCC_COMPONENTNAME").ToString(), sWord) & "</a></li>")
                Else
                    s.AppendLine("<li><a href=""javascript:InsertBloodComponents('" & ScriptArg(dr("BC_CODE")) & "','" & ScriptArg(dr("BCC_COMPONENTNAME")) & "');"">" & HighlightText(dr("BCC_COMPONENTNAME").ToString(), sWord) & "</a></li>")

                End If
            Next
            If dt.Rows.Count > 0 Then
                s.AppendLine("</Ul>")
            End If
            Response.Write(s.ToString())
        Catch ex As Exception
            Functions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Bbank_RBCTypes"
    ''' <summary>
    ''' Lists RBC types, optionally narrowed by component code. An empty default asks the business
    ''' layer for no component filter.
    ''' </summary>
    Private Sub Bbank_RBCTypes(ByVal sWord As String, Optional ByVal componentcode As String = "")
        Dim Functions As New GenFunction
        Dim objDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable()
        Dim s As New System.Text.StringBuilder
        Try
            dt = objDAL.GetRBCTypes(sWord, componentcode)
            If dt.Rows.Count > 0 Then
                s.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                s.AppendLine("<li><a href=""javascript:InsertRBCTypes('" & ScriptArg(dr("BRT_TypeCode")) & "','" & ScriptArg(dr("BRT_TypeName")) & "');"">" & HighlightText(dr("BRT_TypeName").ToString(), sWord) & "</a></li>")
            Next
            ' Unlike the other lookups, an empty result here still writes a one-item list with a
            ' red "No Data Found" entry that has no href.
            If dt.Rows.Count > 0 Then
                s.AppendLine("</Ul>")
            Else
                s.AppendLine("<Ul>")
                s.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                s.AppendLine("</Ul>")
            End If
            Response.Write(s.ToString())
        Catch ex As Exception
            Functions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region


#Region "BloodGroups"
    ''' <summary>
    ''' Lists blood groups, passing BG_Code and alias to InsertBloodGroups.
    ''' </summary>
    Private Sub Bbank_BloodGroups(ByVal sWord As String)
        Dim Functions As New GenFunction
        Dim objDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable()
        Dim s As New System.Text.StringBuilder
        Try
            ' The query is upper-cased, but highlighting below uses the word as typed.
            dt = objDAL.GetBloodGroups(sWord.ToUpper)
            If dt.Rows.Count > 0 Then
                s.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                s.AppendLine("<li><a href=""javascript:InsertBloodGroups('" & ScriptArg(dr("BG_Code")) & "','" & ScriptArg(dr("BGC_Alias")) & "');"">" & HighlightText(dr("BGC_Alias").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                s.AppendLine("</Ul>")
            End If
            Response.Write(s.ToString())
        Catch ex As Exception
            Functions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "GetAdmitReasons"
    ''' <summary>
    ''' Looks up admission reasons through the assessment business object. The blank second argument
    ''' is passed as-is, and each row's color goes to the script along with the code and
    ''' description.
    ''' </summary>
    Private Sub Bbank_GetAdmitReasons(ByVal sWord As String)
        Dim Functions As New GenFunction
        Dim objBLLNursingAreas As New Cylaza.Mediware.CAS.Domain.PAssessmentBLL
        Dim dt As New DataTable()
        Dim s As New System.Text.StringBuilder
        Try

            dt = objBLLNursingAreas.GetAdmissionReason(sWord, "")

            If dt.Rows.Count > 0 Then
                s.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In dt.Rows
                s.AppendLine("<li><a href=""javascript:InsertAdmitReasons('" & ScriptArg(dr("RS_CODE")) & "','" & ScriptArg(dr("RSC_DESC")) & "','" & ScriptArg(dr("RSC_COLOR")) & "');"">" & HighlightText(dr("RSC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                s.AppendLine("</Ul>")
            End If
            Response.Write(s.ToString())

        Catch ex As Exception
            Functions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "GetAllDoctors"
    ''' <summary>
    ''' Lists active doctors whose names match the search word.
    ''' </summary>
    Private Sub Bbank_GetAllDoctors(ByVal sWord As String)
        Dim Functions As New GenFunction
        Dim objDoctorName As New DoctorBLL
        Dim dtDoctorName As New DataTable
        Dim s As New System.Text.StringBuilder
        Dim MyCriteria As New Criteria

        Try
            MyCriteria.Clear()
            ' The " And " connector joins this condition to the name condition that follows. The
            ' last condition passes an empty connector.
            MyCriteria.Add("Active", "=", "Y", " And ")
            ' The upper-cased word is compared with LIKE, so the comparison works for lowercase
            ' input only if stored names are upper-case.
            MyCriteria.Add("DocName", "LIKE", sWord.ToUpper, "")
            dtDoctorName = objDoctorName.RetrieveAsDt(MyCriteria, "")
            If dtDoctorName.Rows.Count > 0 Then
                s.AppendLine("<Ul>")
            End If
            For Each drDoctorName As DataRow In dtDoctorName.Rows
                ' One label, "Dr. " plus name and speciality in parentheses, is title-cased with
                ' the current culture and used three times: HTML-encoded in the title tooltip, as
                ' a script argument, and as highlighted text. The title-casing leaves
                ' all-uppercase words unchanged.
                s.AppendLine("<li title='" & HttpUtility.HtmlEncode(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase("Dr. " + drDoctorName("DocName") + "(" + drDoctorName("DocSpeciality") + ")")) & "'><a href=""javascript:InsertAllDoctors('" & ScriptArg(drDoctorName("DoCode")) & "','" & ScriptArg(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase("Dr. " + drDoctorName("DocName") + "(" + drDoctorName("DocSpeciality") + ")")) & "','" & ScriptArg(drDoctorName("DocRegNo")) & "');"">" & HighlightText(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase("Dr. " + drDoctorName("DocName") + "(" + drDoctorName("DocSpeciality") + ")"), sWord) & "</a></li>")
            Next
            If dtDoctorName.Rows.Count > 0 Then
                s.AppendLine("</Ul>")
            End If
            Response.Write(s.ToString())
        Catch ex As Exception
            Functions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "BBank_Requested Components"
    ''' <summary>
    ''' Lists components for a blood request. The request code, component right and right status
    ''' filters go straight to the business layer along with the session HoCode.
    ''' </summary>
    Private Sub Bbank_RequestedComponents(ByVal sWord As String, ByVal RequestCode As String, ByVal ComponentRight As String, ByVal RightStatus As String)
        Dim Functions As New GenFunction
        Dim objDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable()
        Dim s As New System.Text.StringBuilder
        Try
            dt = objDAL.GetRequestedBloodComponents(sWord, RequestCode, ComponentRight, RightStatus, Trim(Session("HoCode")))
            If dt.Rows.Count > 0 Then
                s.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' MaxPints is passed so the page can limit the quantity chosen for that component.
                s.AppendLine("<li><a href=""javascript:InsertRequestedBloodComponents('" & ScriptArg(dr("ComponentCode")) & "','" & ScriptArg(dr("ComponentName")) & "','" & ScriptArg(dr("TypeCode")) & "', '" & ScriptArg(dr("MaxPints")) & "');"">" & HighlightText(dr("ComponentName").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                s.AppendLine("</Ul>")
            End If
            Response.Write(s.ToString())
        Catch ex As Exception
            Functions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "BBank_Racks"
    ''' <summary>
    ''' Lists storage racks matching the search word for the current session's HoCode, passing rack
    ''' id and name to InsertBloodBankRacks.
    ''' </summary>
    Private Sub Bbank_Racks(ByVal sWord As String)
        Dim Functions As New GenFunction
        Dim objDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable()
        Dim s As New System.Text.StringBuilder
        Try
            dt = objDAL.GetBloodBankRacks(sWord, Trim(Session("HoCode")))
            If dt.Rows.Count > 0 Then
                s.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                s.AppendLine("<li><a href=""javascript:InsertBloodBankRacks('" & ScriptArg(dr("BBRC_RACKID")) & "','" & ScriptArg(dr("BBRC_RACKNAME")) & "');"">" & HighlightText(dr("BBRC_RACKNAME").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                s.AppendLine("</Ul>")
            End If
            Response.Write(s.ToString())
        Catch ex As Exception
            Functions.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
