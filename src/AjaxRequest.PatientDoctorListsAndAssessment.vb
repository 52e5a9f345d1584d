Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Services
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Text
Imports System.Text.RegularExpressions


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR"
    ''' <summary>
    ''' Searches patients by number, name, mobile or e-mail and writes one clickable HTML card per
    ''' match to the response; an empty result writes an empty string. Any exception is logged and
    ''' not rethrown, and because Response.Write is the last step, nothing reaches the client in
    ''' that case.
    ''' </summary>
    Private Sub EMR_GetPatientList(ByVal sFilter As String)
        Dim oGenFun As New GenFunction
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim sFilter1 As String
        Dim oCriteria As New Criteria
        Dim oPatientBLL As New PatientBLL

        Dim oHospitalSystemSettingsDto As New HospitalSettingsDto
        Dim oSettingsBLL As New SettingsBLL
        Try
            oHospitalSystemSettingsDto = oSettingsBLL.GetHospitalSettings()

            Dim IndexNo As Integer
            Dim CtrlId As String

            ' The "index" request value selects the page passed to GetPatientCardListDt; a missing
            ' value gives page 1, while non-numeric text goes through Val and becomes 0.
            If Not IsNothing(Request("index")) Then
                IndexNo = Val(Request("index"))
            Else
                IndexNo = 1
            End If
            ' The patient number may match anywhere in the text (leading %), but name, mobile and
            ' e-mail match only as a prefix. The name filter is trimmed and upper-cased. Single
            ' quotes are doubled so they stay inside the SQL literal, e.g. O'Neil becomes O''Neil.
            sFilter1 = " UPPER (A.PT_NO) LIKE '%" + sFilter.Replace("'", "''") + "%' OR " + _
                " UPPER (PTC_PTNAME) LIKE '" + sFilter.Trim.ToUpper.Replace("'", "''") + "%' OR " + _
                " PTC_MOBILE LIKE '" + sFilter.ToUpper.Replace("'", "''") + "%'" + _
                " OR UPPER(PTC_EMAIL) LIKE '" + sFilter.ToUpper.Replace("'", "''") + "%'"

            dt = oPatientBLL.GetPatientCardListDt(sFilter1, IndexNo)

            ' sHighlight is used as a Regex.Replace replacement string, so each "$" is doubled to
            ' stop a filter such as "$1" being read as a group substitution. The filter is
            ' HTML-encoded because it must match field text that is also HTML-encoded before the
            ' replace.
            Dim sHighlight As String = "<span style='color: red;  font-weight: bolder;background-color: #A1EE40;'>" & HttpUtility.HtmlEncode(sFilter).Replace("$", "$$") & "</span>"

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                ' Select with an empty filter returns every row, re-sorted by full name whatever
                ' order the database returned.
                For Each dr As DataRow In dt.Select("", "PtFullName ASC")
                    CtrlId = Request("ctrlId")

                    sb.AppendLine("<li>")
                    ' With a ctrlId, InsertPatient gets a second argument naming the target
                    ' control; without one it gets only the patient number.
                    If CtrlId <> "" Then
                        ' The control id is passed through JsUrlArgument because it sits inside a
                        ' javascript: URL and must survive both URL decoding and the JavaScript
                        ' string, e.g. "a b" is written as "a%20b".
                        sb.AppendLine("<a href=""javascript:InsertPatient('" & dr("PtNo") & "','" & JsUrlArgument(CtrlId) & "');"">")
                    Else
                        sb.AppendLine("<a href=""javascript:InsertPatient('" & dr("PtNo") & "');"">")
                    End If


                    sb.AppendLine("<div class='divCard LGShadow LGBorder'>")
                    sb.AppendLine("<div class='divHeader'>")

                    sb.AppendLine("<table class='infoTab'>")

                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td rowspan='5' style='width:30%;'>")
                    ' A null photo falls back to the bundled placeholder; otherwise the file is
                    ' looked up under the hospital's WebImagePath in the PatientPhoto folder.
                    If IsDBNull(dr("PtPhoto")) Then
                        sb.AppendLine("<img src='../img/nophoto.png' class='ImgClass'/>")
                    Else
                        sb.AppendLine("<img src='" & oHospitalSystemSettingsDto.WebImagePath & "/PatientPhoto/" & dr("PtPhoto") & "' class='ImgClass'/>")
                    End If
                    sb.AppendLine("</td>")
                    sb.AppendLine("<td colspan='6' style='width:70%;'>")
                    ' Regex.Escape makes characters such as "." in the filter match literally, and
                    ' the match ignores case. The replacement inserts the filter text itself, not
                    ' the matched text, so filter "jo" on "John" shows a highlighted "jo" followed
                    ' by "hn".
                    sb.AppendLine("<div class='divCardPtName'>" & System.Text.RegularExpressions.Regex.Replace(HttpUtility.HtmlEncode(dr("PtFullName").ToString), Regex.Escape(HttpUtility.HtmlEncode(sFilter)), sHighlight, RegexOptions.IgnoreCase) & "</div>")
                    sb.AppendLine("</td>")
                    sb.AppendLine("</tr>")

                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td class='subInfoTd'><span class='spanLabel'>ID:</span>" & System.Text.RegularExpressions.Regex.Replace(HttpUtility.HtmlEncode(dr("PtNo").ToString), Regex.Escape(HttpUtility.HtmlEncode(sFilter)), sHighlight, RegexOptions.IgnoreCase) & "</td>")
                    sb.AppendLine("<td class='subInfoTd'><span class='spanLabel'>DOB: </span>" & dr("ptdob").ToString() & "</td>")
                    sb.AppendLine("</tr>")

                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td class='subInfoTd'><span class='spanLabel'>Gender:</span>" & GetGender(dr("PtGender")) & "</td>")
                    sb.AppendLine("<td class='subInfoTd'><span class='spanLabel'>Age:</span>" & dr("PtAge").ToString() & "</td>")
                    sb.AppendLine("</tr>")


                    sb.AppendLine("<tr>")
                    ' Mobile and e-mail rows are always emitted so every card has the same
                    ' five-row layout; a null value leaves the label with an empty value.
                    If Not IsDBNull(dr("PtMobile")) Then
                        sb.AppendLine("<td colspan='6' class='subInfoTd'><span class='spanLabel'>Mobile#: </span>" & System.Text.RegularExpressions.Regex.Replace(HttpUtility.HtmlEncode(dr("PtMobile").ToString), Regex.Escape(HttpUtility.HtmlEncode(sFilter)), sHighlight, RegexOptions.IgnoreCase) & "</td>")
                    Else
                        sb.AppendLine("<td colspan='6' class='subInfoTd'><span class='spanLabel'>Mobile#: </span></td>")
                    End If
                    sb.AppendLine("</tr>")


                    sb.AppendLine("<tr>")
                    If Not IsDBNull(dr("PtEmail")) Then
                        sb.AppendLine("<td colspan='6' class='subInfoTd'><span class='spanLabel'>E-mail: </span>" & System.Text.RegularExpressions.Regex.Replace(HttpUtility.HtmlEncode(dr("PtEmail").ToString), Regex.Escape(HttpUtility.HtmlEncode(sFilter)), sHighlight, RegexOptions.IgnoreCase) & "</td>")
                    Else
                        sb.AppendLine("<td colspan='6' class='subInfoTd'><span class='spanLabel'>E-mail: </span></td>")
                    End If
                    sb.AppendLine("</tr>")

                    sb.AppendLine("</table>")

                    sb.AppendLine("</div>")

                    sb.AppendLine("<div class='divFooter'>")
                    sb.AppendLine("<div class='divCardPtIds'>")

                    ' Each non-null address part is added with a leading space, so the result
                    ' starts with a space and null parts leave no gap; the joined text is
                    ' HTML-encoded once, at the end.
                    Dim PatAdrs As String = ""
                    If Not IsDBNull(dr("PtAddress1")) Then
                        PatAdrs = PatAdrs & " " & dr("PtAddress1")
                    End If
                    If Not IsDBNull(dr("PtAddress2")) Then
                        PatAdrs = PatAdrs & " " & dr("PtAddress2")
                    End If
                    If Not IsDBNull(dr("PtAddress3")) Then
                        PatAdrs = PatAdrs & " " & dr("PtAddress3")
                    End If
                    If Not IsDBNull(dr("PtAddress4")) Then
                        PatAdrs = PatAdrs & " " & dr("PtAddress4")
                    End If
                    sb.AppendLine("<p class='divCardPtAdrs'>" & HttpUtility.HtmlEncode(PatAdrs) & "</p>")

                    sb.AppendLine("</div>")
                    sb.AppendLine("</div>")

                    sb.AppendLine("</a></li>")
                Next


                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)
        Catch ex As Exception
            oGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Applies JavaScriptStringEncode first, then percent-encodes the result. The browser
    ''' URL-decodes a javascript: href before running it, which restores the JavaScript-escaped form
    ''' inside the quoted argument.
    ''' </summary>
    Private Shared Function JsUrlArgument(ByVal value As String) As String
        Return Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(value))
    End Function

    ''' <summary>
    ''' Looks up doctors whose name contains sWord through GetDoctors and writes one InsertDoctor
    ''' link per doctor. If there are no rows, only an empty string is written.
    ''' </summary>
    Private Sub EMR_GetDoctorList(ByVal sWord As String)
        Dim oAccidentRegWoundCertificate As New AccidentRegWoundCertificateBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim sCriteria As String
        Dim gf As GenFunction
        Try
            ' Both sides of the LIKE are wildcards, so any part of the name can match; the word is
            ' upper-cased and single quotes are doubled.
            sCriteria = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' "

            dt = oAccidentRegWoundCertificate.GetDoctors(sCriteria)

            ' The list tags are added only when rows exist, so an empty search produces no markup
            ' at all.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            ' With a ctrlId the client callback gets three arguments (name, control id, code);
            ' without one it gets two (name, code).
            If Request("ctrlId") <> "" Then
                For Each dr As DataRow In dt.Rows
                    ' The name and control id are JavaScript-encoded first and attribute-encoded
                    ' second, because the browser HTML-decodes the onclick attribute before it
                    ' runs the script inside it.
                    sb.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("DocName").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & dr("DoCode") & "');"">" & GenFunction.HighlightWord(dr("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In dt.Rows
                    sb.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("DocName").ToString())) & "','" & dr("DoCode") & "');"">" & GenFunction.HighlightWord(dr("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)

        Catch ex As Exception
            gf = New GenFunction
            gf.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Fetches two option values for the patient, visit, doctor and option given in the request and
    ''' writes them joined by "|".
    ''' </summary>
    Private Sub EMR_GetPIOption()
        Dim oAccidentRegBll As New AccidentRegWoundCertificateBLL
        Dim odt As New DataTable
        Dim sb As New StringBuilder
        Dim oPIoptionData As New PIoptionDataDto
        Try

            oPIoptionData = oAccidentRegBll.LoadOptionSelectData(Request("pt_no"), Request("VisitNo"), Request("DoCode"), Request("Optval"))

            ' The separator is kept whenever either value exists, so the position tells the client
            ' which value it got: both empty gives "", only the second gives "|B", only the first
            ' gives "A|", and both give "A|B". AppendLine also adds a trailing line break.
            sb.AppendLine(IIf(oPIoptionData.PIoptData1 = "", IIf(oPIoptionData.PIoptData2 = "", "", "|" & oPIoptionData.PIoptData2), IIf(oPIoptionData.PIoptData2 = "", oPIoptionData.PIoptData1 & "|", oPIoptionData.PIoptData1 & "|" & oPIoptionData.PIoptData2)))

            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim gf As New GenFunction
            gf.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Writes the assessment-plan entries returned for the given IP number and type as an HTML
    ''' table with one numbered row per entry; no entries writes an empty string.
    ''' </summary>
    Private Sub EMR_AssesmentPlan(ByVal IpNo As String, ByVal EdnType As String)
        Dim oGenFun As New GenFunction
        Dim oPatientBLL As New PatientBLL
        Dim odt As New DataTable
        Dim sb As New StringBuilder
        Dim rowcount As Integer = 0
        Try

            odt = oPatientBLL.GetAssesmentPlan(IpNo, EdnType)

            If odt.Rows.Count > 0 Then
                sb.Append("<table id='tblDetails' class='CommonTable dataTable' width='100%'>")
                sb.Append("<tr><th style='width: 2%;'>Sl#</th><th style='width: 1%;'>Date</th>")
                sb.Append("<th style='width: 25%;'>Description</th>")
                sb.Append("<th style='width: 1%;'>Type</th>")
                sb.Append("<th style='width: 2%;'>select</th>")
                sb.Append(" </tr>")

                ' rowcount supplies both the 1-based serial shown in the first column and the
                ' suffix that makes each hidden input id distinct, e.g. hidEdnSlno_1,
                ' hidEdnSlno_2.
                For Each odr In odt.Rows
                    rowcount = rowcount + 1
                    sb.Append("<tr><td class='AssesmentAdd'>" & rowcount & "</td>")
                    ' Entry dates are shown day first with 12-hour time and AM/PM.
                    sb.Append("<td class='AssesmentAdd'>" & oGenFun.GetDateString(odr("ICD_ENTDATE"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                    ' Each row's EDN_SLNO is kept in a hidden input with class EdnSlno so client
                    ' code can read it from the row. pre-wrap keeps the line breaks in the stored
                    ' description.
                    sb.Append("<td class='AssesmentAdd' style='white-space: pre-wrap;'><input type='hidden' id='hidEdnSlno_" & rowcount & "' class='EdnSlno' name='hidReffHospCode' value='" & odr("EDN_SLNO") & "'>" & odr("ICC_DATA").ToString.Trim & "</td>")
                    sb.Append("<td class='AssesmentAdd'>" & odr("EDC_DESC").ToString.Trim & "</td>")
                    sb.Append("<td class='AssesmentAdd'><img src='' id='AddAssesment' ></td>")

                    sb.Append("</tr>")
                Next
                sb.Append("</table>")
            End If


            Response.Write(sb.ToString)
        Catch ex As Exception
            oGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


#End Region

End Class
