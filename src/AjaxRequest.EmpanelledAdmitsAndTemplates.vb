Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Reflection
Imports System.Web.HttpContext
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.UI



Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds the external in-patient dashboard for one doctor code as an HTML fragment and writes
    ''' it straight to the response, so the caller receives markup rather than data. FromDate and
    ''' ToDate are dd/MM/yyyy strings, and the table and the summary counts both come from the one
    ''' DataTable fetched below.
    ''' </summary>
    Private Sub EMR_GetEmpanelledAdmitList(DoCode As String, Screen As String, FromDate As String, Optional ByVal ToDate As String = "")
        Dim oOutPatientBLL As New OutPatientBLL, dtEmpanelledAdmit As New DataTable
        Dim oGenFunc As New GenFunction, AdmitDate As New DateTime
        Dim oHSettingsDto As New HospitalSettingsDto, sbHTML As New System.Text.StringBuilder
        Dim oOaInvestigationBLL As New InvestigationBLL, dtOrderList As New DataTable
        Dim oReferenceBLL As New ReferenceBLL
        Dim TodAdmCount As Integer = 0, sData As String = "", oSettingBLL As New SettingsBLL, dtToDate As New DateTime
        Dim oAppointBLL As New AppointmentBLL
        Dim sPatAge As String
        Dim oDocBLL As New DoctorBLL

        Try
            ' An empty or unparsable FromDate falls back to today, so a request with FromDate
            ' "abc" still lists today's admissions instead of failing.
            If FromDate = "" Then
                AdmitDate = Date.Today
            Else
                If Not oGenFunc.ConvertToDate(FromDate, AdmitDate, "dd/MM/yyyy") Then
                    AdmitDate = Date.Today
                End If
            End If
            ' ToDate defaults to the resolved AdmitDate, not to today, so leaving it out or
            ' sending something unparsable narrows the query to the single FromDate day.
            If ToDate = "" Then
                dtToDate = AdmitDate
            Else
                If Not oGenFunc.ConvertToDate(ToDate, dtToDate, "dd/MM/yyyy") Then
                    dtToDate = AdmitDate
                End If
            End If

            ' Both trailing arguments are passed as empty strings. The rows returned here drive
            ' the table body and the admitted/discharged counts, so every column read below must
            ' be present in this result.
            dtEmpanelledAdmit = oOutPatientBLL.GetEmpanelledAdmitList(DoCode, AdmitDate, dtToDate, "", "")
            oHSettingsDto = oSettingBLL.GetHospitalSettings()
            sbHTML.AppendLine("<div id='DivDashBoardIP' class='LGShadow'>")

            sbHTML.AppendLine("   <h1>Todays External In-Patients</h1>")


            sbHTML.AppendLine("   	<div id='DivInPatListPending'>")

            sbHTML.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblEmpanelledAdmit'>")
            sbHTML.AppendLine("    <thead>")
            sbHTML.AppendLine("      <tr>")
            sbHTML.AppendLine("        <th align='left'>Sl#</th>")
            sbHTML.AppendLine("        <th align='left'>Admit Date</th>")
            sbHTML.AppendLine("        <th align='left'>Patient ID</th>")
            sbHTML.AppendLine("        <th align='left'>Patient Name</th>")
            sbHTML.AppendLine("        <th align='left'>Age/Gender</th>")


            sbHTML.AppendLine("        <th align='left'>Bed</th>")
            sbHTML.AppendLine("        <th align='left'>Nationality</th>")
            sbHTML.AppendLine("    <th align='left' title='External Doctor'>Ext. Doctor</th>")
            sbHTML.AppendLine("        <th align='left'>Status</th>")

            ' These last two header cells match the per-row infection-flag cell and the hidden
            ' search-icon cell, so their order must stay in step with the cells written inside the
            ' loop.
            sbHTML.AppendLine("        <th style='width:1px'>&nbsp;</th>")
            sbHTML.AppendLine("        <th style='display:none' >&nbsp;</th>")

            sbHTML.AppendLine("      </tr>")
            sbHTML.AppendLine("     </thead>")
            sbHTML.AppendLine("     <tbody>")

            ' TodAdmCount is both the serial number shown in the first column and the test, after
            ' the loop, for whether any row was written.
            TodAdmCount = 0
            For Each dr As DataRow In dtEmpanelledAdmit.Rows
                TodAdmCount += 1
                sbHTML.AppendLine("<tr>")
                sbHTML.AppendLine("<td>" & TodAdmCount & "</td>")

                ' A null admit date leaves the cell empty rather than formatting DBNull; the same
                ' check repeats for data-admitdate further down.
                If Not IsDBNull(dr("EAD_ADMDATE")) Then
                    sbHTML.AppendLine("<td>" & oGenFunc.GetDateString(dr("EAD_ADMDATE"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                Else
                    sbHTML.AppendLine("<td></td>")
                End If
                sbHTML.AppendLine("<td>" & System.Web.HttpUtility.HtmlEncode(dr("PT_NO").ToString()) & "</td>")

                sbHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                If IsDBNull(dr("PATIENTPHOTO")) Then
                    sbHTML.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                Else
                    sbHTML.AppendLine("<img src='" + oHSettingsDto.WebImagePath + "/PatientPhoto/" & dr("PATIENTPHOTO") & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                End If
                ' Dots are stripped from the salutation alias and a single ". " is appended, so
                ' "Mr." and "Mr" both render as "Mr. " before the name.
                sbHTML.AppendLine("<span class='spnPatientName'>" & System.Web.HttpUtility.HtmlEncode(dr("sac_alias").ToString().Replace(".", "")) & ". " & System.Web.HttpUtility.HtmlEncode(dr("PATIENTNAME").ToString()) & "</span></td>")

                ' Age is assembled from the year, month and day columns, each shown only when it
                ' is non-null and above zero. For example, 0 years, 3 months and 12 days gives "3M
                ' 12D" with the numbers coloured, while all zeros leaves just " / " and the
                ' gender.
                sPatAge = ""
                If Not IsDBNull(dr("PTN_YEARAGE")) AndAlso dr("PTN_YEARAGE") > 0 Then
                    sPatAge = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                End If
                If Not IsDBNull(dr("MONTHAGE")) AndAlso dr("MONTHAGE") > 0 Then
                    sPatAge = sPatAge + "<span style='color:orangered;'>" & dr("MONTHAGE") & "</span>" & "M "
                End If
                If Not IsDBNull(dr("DAYAGE")) AndAlso dr("DAYAGE") > 0 Then
                    sPatAge = sPatAge + "<span style='color:orangered;'>" & dr("DAYAGE") & "</span>" + "D"
                End If

                sbHTML.AppendLine("<td>" + sPatAge + " / " + GetGender(dr("PTC_SEX")) + "</td>")


                sbHTML.AppendLine("<td>" & System.Web.HttpUtility.HtmlEncode(dr("EAC_BED").ToString()) & "</td>")


                sbHTML.AppendLine("<td>" & System.Web.HttpUtility.HtmlEncode(dr("Nationality").ToString()) & "</td>")
                sbHTML.AppendLine("<td>" & System.Web.HttpUtility.HtmlEncode(dr("DOC_NAME").ToString()) & "</td>")
                ' Status depends only on whether EAD_DISC is null; the summary counts use the same
                ' test, so the per-row status and the totals agree.
                If IsDBNull(dr("EAD_DISC")) Then
                    sbHTML.AppendLine("<td>Admitted</td>")
                Else
                    sbHTML.AppendLine("<td>Discharged</td>")
                End If


                ' These data- attributes ride on the hidden search icon in the last cell, so
                ' client script can read the visit, patient, doctor and external admission
                ' identifiers from the row without another request; vsc_slno is emitted twice, as
                ' visitno and as cvslno.
                sData = "data-visitno='" & dr("vsc_slno") & "' "
                sData = sData & "data-ptno='" & dr("PT_NO") & "' "
                sData = sData & "data-docode='" & dr("do_Code") & "' "
                sData = sData & "data-refdocode='" & dr("EAC_REFDOCODE") & "' "
                sData = sData & "data-extslno='" & dr("EAC_SLNO") & "' "
                sData = sData & "data-extadmn='" & dr("EAC_STATUS") & "' "
                If Not IsDBNull(dr("EAD_ADMDATE")) Then
                    sData = sData & "data-admitdate='" & oGenFunc.GetDateString(dr("EAD_ADMDATE"), "dd/MM/yyyy hh:mm:ss tt") & "' "
                Else
                    sData = sData & "data-admitdate='" & "" & "' "
                End If

                sData = sData & "data-cvslno='" & dr("vsc_slno") & "' "
                Dim ImgDisease As String = ""
                ' Only the codes VL and CN produce a flag, with CN adding the Contagious class; a
                ' null or any other value leaves the cell empty.
                If Not IsDBNull(dr("InfectStatus")) Then
                    Dim sPtno As String = ""
                    If Not IsDBNull(dr("PT_NO")) Then sPtno = dr("PT_NO")
                    If dr("InfectStatus") = "VL" Then ImgDisease = "<div class='InfectionFlag' data-infdisptno='" + sPtno + "'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                    If dr("InfectStatus") = "CN" Then ImgDisease = "<div class='InfectionFlag' data-infdisptno='" + sPtno + "'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                End If
                sbHTML.AppendLine("<td style='width:1px'>" + ImgDisease + "</td>")
                sbHTML.AppendLine("<td style='display:none'><img src='../Img/ico-search2.png' class='PLink' " & sData & " title='View Patient Record'></td>")
                ' Cleared after each row so one patient's attributes never carry into the next
                ' row.
                sData = ""
                sbHTML.AppendLine("</tr>")
            Next
            ' With no rows, a single placeholder row is written so the table body is never empty.
            If TodAdmCount = 0 Then
                sbHTML.AppendLine("<tr>")
                sbHTML.AppendLine("<td colspan='13' style='text-align:center'>External Admission Not Found!</td>")
                sbHTML.AppendLine("</tr>")
            End If
            sbHTML.AppendLine("        </tbody></table>")

            Dim OldDocCode As String = ""
            sbHTML.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
            sbHTML.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>   ")
            sbHTML.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            sbHTML.AppendLine("      <!-- Summary Values and Notes -->                               ")
            sbHTML.AppendLine("     <div class='SummaryMain'>                                        ")
            Dim TodAdmitted As Integer, TodDischarge As Integer
            ' DataTable.Select with a filter expression splits the same rows by whether EAD_DISC
            ' is null, so Admitted plus Discharged equals the number of table rows.
            TodAdmitted = dtEmpanelledAdmit.Select("EAD_DISC is null").Count
            sbHTML.AppendLine("     	<div class='SummaryCount'>" & TodAdmitted & "</div>")
            sbHTML.AppendLine("         <div class='SummaryNote'>Admitted Patients</div>          ")


            TodDischarge = dtEmpanelledAdmit.Select("EAD_DISC is not null").Count
            sbHTML.AppendLine("     	<div class='SummaryCount'>" & TodDischarge & "</div>")
            sbHTML.AppendLine("         <div class='SummaryNote'>Discharged Patients</div>          ")

            sbHTML.AppendLine("    </div>")

            sbHTML.AppendLine(" </div> ")

            sbHTML.AppendLine(" </div> ")
            ' The whole fragment is built in memory and written once here, so an exception
            ' anywhere above leaves the response body empty and only the log entry records it.
            Response.Write(sbHTML.ToString())

        Catch ex As Exception
            ' Logs the method name, message and raw request URL; the exception is not rethrown, so
            ' the caller sees a normal reply with no body.
            oGenFunc.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a list of up to ten dictionary words matching sWord. Each item calls the client
    ''' InsertWord with the word, the target control id, the caret position and the length of the
    ''' typed fragment.
    ''' </summary>
    Private Sub EMR_Dictionary(sWord As String, sControlId As String, CurPos As Integer)
        Dim oGenFunc As New GenFunction, oEMRItemBLL As New EMRItemBLL, dtWord As New DataTable, sbHTML As New StringBuilder
        Try
            ' Apostrophes are doubled before the lookup, which is the SQL string-literal escape
            ' for a single quote.
            dtWord = oEMRItemBLL.GetDictionaryWords(sWord.Replace("'", "''"), 10)

            ' The list tags are emitted only when there is at least one match, so no matches gives
            ' an empty response.
            If dtWord.Rows.Count > 0 Then sbHTML.AppendLine("<Ul>")
            For Each dr As DataRow In dtWord.Rows
                ' JsStringArg wraps each value placed inside the single-quoted JavaScript
                ' arguments of the href; CurPos and the length are numbers and go in unquoted.
                sbHTML.AppendLine("<li><a href=""javascript:InsertWord('" & JsStringArg(dr("mdc_word").ToString()) & "','" & JsStringArg(sControlId) & "'," & CurPos & "," & sWord.Length & ");"">" & GenFunction.HighlightWord(dr("mdc_word").ToString(), sWord, "") & "</a></li>")
            Next

            If dtWord.Rows.Count > 0 Then sbHTML.AppendLine("</Ul>")

            Response.Write(sbHTML.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

    ''' <summary>
    ''' Same shape as EMR_Dictionary, but lists templates of TemplateType whose keyword matches
    ''' sWord, and each item also carries the template's description.
    ''' </summary>
    Private Sub EMR_Templates(TemplateType As String, sWord As String, sControlId As String, CurPos As Integer)
        Dim oGenFunc As New GenFunction, oEMRItemBLL As New EMRItemBLL, dtTemplates As New DataTable, sbHTML As New StringBuilder
        Dim iCount As Integer = 0
        Try
            dtTemplates = oEMRItemBLL.GetTemplatesByType(TemplateType, sWord)

            If dtTemplates.Rows.Count > 0 Then sbHTML.AppendLine("<Ul>")
            For Each dr As DataRow In dtTemplates.Rows
                iCount += 1
                ' Each description sits in a hidden div with id KeyId1, KeyId2 and so on, and that
                ' id is passed as the fifth InsertWord argument so the client can read the full
                ' text. The counter keeps these ids unique within one response, and the keyword is
                ' shown with a red slash in front.
                sbHTML.AppendLine("<li><div id='KeyId" & iCount & "' style='display:none'>" & HtmlText(dr("TMC_DESC")) & "</div><a href=""javascript:InsertWord('" & JsStringArg(dr("TMC_KEYWORD").ToString()) & "','" & JsStringArg(sControlId) & "'," & CurPos & "," & sWord.Length & ",'KeyId" & iCount & "');""><span style='color:red'>/</span>" & GenFunction.HighlightWord(dr("TMC_KEYWORD").ToString(), sWord, "") & "</a></li>")
            Next
            If dtTemplates.Rows.Count > 0 Then sbHTML.AppendLine("</Ul>")
            Response.Write(sbHTML.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Shared Function JsStringArg(value As String) As String
        Return System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025"))
    End Function
End Class
