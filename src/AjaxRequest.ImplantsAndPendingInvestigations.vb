Imports System
Imports System.Data
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.Web.Compilation
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Globalization
Imports System.Math
Imports System.Reflection

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Writes an HTML list of implant links for a typed search term straight to the response and
    ''' returns nothing. The markup is built in a StringBuilder and written once at the end. If the
    ''' lookup or any row's formatting throws, the exception is logged and this method writes
    ''' nothing, so the client receives an empty body instead of a partial list.
    ''' </summary>
    Private Sub EMR_GetImplants(ByVal sWord As String)
        Dim oOperationNotesBLL As New OperationNotesBLL()
        Dim dtMedDirHDR As New DataTable()
        Dim output As New StringBuilder()
        Try
            ' The term is upper-cased and every single quote is doubled so it stays inside the
            ' quoted LIKE pattern, then wrapped in % on both sides for a contains match. For
            ' example, "o'ring" becomes the pattern %O''RING%. The fragment starts with " and" and
            ' is handed to GetImplants as a condition string.
            Dim sCondition As String = " and implant_DESC like '%" + sWord.ToUpper().Replace("'", "''") + "%'"
            dtMedDirHDR = oOperationNotesBLL.GetImplants(sCondition)
            ' The list tags are added only when rows came back, and the same test closes the list
            ' after the loops. A search with no matches therefore writes an empty body rather than
            ' an empty list.
            If dtMedDirHDR.Rows.Count > 0 Then
                output.AppendLine("<Ul>")
            End If
            ' A missing ctrlId reads as Nothing, which VB compares as equal to an empty string.
            ' Both an absent value and a blank value take the two-argument branch below.
            If (Request("ctrlId") <> "") Then
                For Each drow As DataRow In dtMedDirHDR.Rows
                    ' This builds a three-argument InsertImplants call: description, ctrlId, code.
                    ' In the description, single quotes are escaped with a backslash so they
                    ' cannot end the JavaScript string. ctrlId is JavaScript-string-encoded and
                    ' then HTML-attribute-encoded, because it sits in a JS literal inside the
                    ' onclick attribute. The visible text is the description passed through
                    ' GenFunction.HighlightWord with the original search term, not the upper-cased
                    ' one.
                    output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertImplants('" + drow("implant_DESC").ToString().Replace("'", "\'") + "','" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) + "','" & drow("implant_CODE") & "');"">" & GenFunction.HighlightWord(drow("implant_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each drow As DataRow In dtMedDirHDR.Rows
                    output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertImplants('" + drow("implant_DESC").ToString().Replace("'", "\'") + "','" & drow("implant_CODE") & "');"">" & GenFunction.HighlightWord(drow("implant_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            End If
            If dtMedDirHDR.Rows.Count > 0 Then
                output.AppendLine("</Ul>")
            End If
            Response.Write(output.ToString())
        Catch ex As Exception
            ' The log entry records the method name taken by reflection, the exception message and
            ' the raw URL of the request.
            Dim generalFunction As New GenFunction
            generalFunction.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes a one-cell table holding a list of links to earlier operation notes for the given
    ''' patient, doctor and opip value. Each link passes the doctor name and OTNOTE_CODE to the
    ''' client function InsertOPNotes. Its text is OTD_DATE formatted dd/MM/yyyy, followed by the
    ''' doctor name.
    ''' </summary>
    Private Sub EMR_GetPreviousOpNotes(ByVal Pt_no As String, ByVal DoCode As String, ByVal opip As String)
        Dim oOperationNotesBLL As New OperationNotesBLL()
        Dim dtMedDirHDR As New DataTable()
        Dim output As New StringBuilder()
        ' This value is never assigned, so HighlightWord always receives an empty term for the
        ' doctor name.
        Dim sWord As String = ""
        Try
            dtMedDirHDR = oOperationNotesBLL.GetOperationDate(Pt_no, DoCode, opip, "")
            ' The wrapper div, table, caption row and list open only when rows exist. The closing
            ' block after the loop uses the same test, so the two must change together, and an
            ' empty result writes nothing.
            If dtMedDirHDR.Rows.Count > 0 Then
                output.AppendLine("<div width='100%'>")
                output.AppendLine("<Table width='100%'>")
                output.AppendLine("<tr><td width='20%'>Date     Doctor</td></tr>")
                output.AppendLine("<tr><td>")
                output.AppendLine("<Ul>")
            End If
            For Each drow As DataRow In dtMedDirHDR.Rows
                ' The doctor name has its single quotes backslash-escaped for the JavaScript
                ' literal, while OTNOTE_CODE is concatenated as it comes from the row.
                output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertOPNotes('" + drow("DOC_NAME").ToString().Replace("'", "\'") + "','" & drow("OTNOTE_CODE") & "');"">" & GenFunction.GetDateString(drow("OTD_DATE"), "dd/MM/yyyy") & " " & GenFunction.HighlightWord(drow("DOC_NAME").ToString(), sWord, "") & "</a></li>")
            Next
            If dtMedDirHDR.Rows.Count > 0 Then
                output.AppendLine("</Ul>")
                output.AppendLine("</td></tr>")
                output.AppendLine("</table>")
                output.AppendLine("</div>")
            End If
            Response.Write(output.ToString())
        Catch ex As Exception
            Dim generalFunction As New GenFunction
            generalFunction.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes an HTML table of investigation results for a patient and doctor between the request's
    ''' FDate and TDate. A status of 1 gives the pending layout; any other value adds a Completed
    ''' Date column and the event-updated heading. Rows that share pd_Code, pt_no and bmc_slno are
    ''' rendered as one numbered entry, with indented and numbered sub-rows beneath it.
    ''' </summary>
    Private Sub EMR_GetPendingInvestigation(ByVal Pt_no As String, ByVal DoCode As String, ByVal opip As String, ByVal status As Integer)
        Dim oInvestigationBLL As New InvestigationBLL()
        Dim dt As New DataTable()
        Dim output As New StringBuilder()
        Dim oSettingsBll As SettingsBLL
        Dim Fdate As DateTime
        Dim Tdate As DateTime
        Dim Repeat As String = ""
        Dim row As Integer = 0
        Dim row1 As Integer = 0
        Dim generalFunction As New GenFunction
        oSettingsBll = New SettingsBLL()
        Dim dcSettings As New DoctorSettingsDto()
        Try
            ' The Boolean results of both parses are not acted on. The dd/MM/yyyy request text is
            ' parsed into Fdate and Tdate, and whatever ConvertToDate leaves there is used for the
            ' query and the heading.
            If (generalFunction.ConvertToDate(Request("FDate"), Fdate, "dd/MM/yyyy")) Then
            End If
            If (generalFunction.ConvertToDate(Request("TDate"), Tdate, "dd/MM/yyyy")) Then
            End If
            ' Doctor settings are looked up with the DoCode request value, while the results query
            ' below uses the DoCode parameter.
            dcSettings = oSettingsBll.GetDoctorSettings(Request("DoCode"))
            dt = oInvestigationBLL.GetResults(DoCode, Pt_no, "", "", Fdate, Tdate, status, "", "", Nothing, "", Nothing, "ALL", "")

            ' Only report callers get the outer dashboard div with a heading. When Result is ALL,
            ' the heading carries a maximize icon; otherwise it shows Fdate as dd/MM/yyyy in the
            ' invariant culture, with a minimize icon. The matching closing div is added at the
            ' end under the same test.
            If Request("CallFrom") = "REPORTS" Then
                output.AppendLine("<div id='DivPend' class='TSDashBoard LGBorder LGShadow W48'>")
                If (status = 1) Then
                    If Request("Result") = "ALL" Then
                        output.AppendLine("<h4>Pending Investigations <img src='../img/maximize16.png' border='0' class='FLR Pend' title='Maximize View'></h4>")
                    Else
                        output.AppendLine("<h4>Pending Investigations - " & Fdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    End If
                Else
                    If Request("Result") = "ALL" Then
                        output.AppendLine("<h4>Event Updated - Pending Result to be viewed by Doctor <img src='../img/maximize16.png' border='0' class='FLR Pend' title='Maximize View'></h4>")
                    Else
                        output.AppendLine("<h4>Event Updated - Pending Result to be viewed by Doctor - " & Fdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    End If
                End If
            Else
                output.AppendLine("<div class='SubText' style='margin-left: 5px;'>Pending Investigations")
                output.AppendLine("</div>")
            End If
            If (dcSettings.EnableTextSelection) Then
                output.AppendLine("<div style='max-height: 150px;overflow-x: auto;width:100%;' class='selectdashBoard'>")
            Else
                output.AppendLine("<div style='max-height: 150px;overflow-x: auto;width:100%;'>")
            End If
            output.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable'>")
            ' Status is a scratch column added to the returned table to record how each row was
            ' classified. It has to exist before the loop assigns to it.
            dt.Columns.Add("Status")
            output.AppendLine("<tr style='text-align:left;'>")
            output.AppendLine("<th align='center'>Sl#</th> ")
            output.AppendLine("<th style='white-space:pre-wrap;'>Procedure</th>")
            output.AppendLine("<th style='white-space:pre-wrap;'>Status</th>")
            output.AppendLine("<th style='white-space:pre-wrap;'>Prescribed Date</th>")
            output.AppendLine("<th style='white-space:pre-wrap;'>Billed Date</th>")
            If (status <> 1) Then
                output.AppendLine("<th style='white-space:pre-wrap;'>Completed Date</th>")
            End If
            output.AppendLine("</tr>")
            If (dt.Rows.Count > 0) Then
                For Each drow As Object In dt.Rows
                    ' Repeat holds the previous row's key, so rows with the same
                    ' pd_Code|pt_no|bmc_slno must arrive next to each other to be grouped. A new
                    ' key increments the visible serial number. Example: rows A1 (pd 10, sub 11),
                    ' A2 (pd 10, sub 12, same patient and bill) and B (pd 20, sub 20) give 1 with
                    ' PDC_DESC, then sub-rows (1) and (2), then 2 as a single row.
                    If (Repeat <> drow("pd_Code") & "|" & drow("pt_no") & "|" & drow("bmc_slno").ToString()) Then
                        row = row + 1
                        ' A pd_Code that differs from TSC_PDCODESUB marks a group. A bold header
                        ' row with PDC_DESC is written and the sub-counter is reset. Status is
                        ' then set to Sub, so the same row is also printed as the group's first
                        ' sub-row, which carries the header's id as its class.
                        If (drow("pd_Code") <> drow("TSC_PDCODESUB").ToString()) Then
                            drow("Status") = "Group"
                            row1 = 0
                            output.AppendLine("<tr id='tr" & drow("BMC_SLNO") & drow("pd_code") & "'>")
                            output.AppendLine("<td>" & row)
                            output.AppendLine("<td style='font-weight:bold;white-space:pre-wrap;'>" & drow("PDC_DESC") & "</td>")
                            output.AppendLine("<td style='white-space:pre-wrap;'>" & drow("result") & "</td>")
                            If Not IsDBNull(drow("prd_date")) Then
                                output.AppendLine("<td style='white-space:pre-wrap;'>" + generalFunction.GetDateString(CDate(drow("prd_date")), "dd/MM/yyyy hh:mm:ss tt") + "</td>")
                            Else
                                output.AppendLine("<td></td>")
                            End If
                            If Not IsDBNull(drow("BMD_DATE")) Then
                                output.AppendLine("<td style='white-space:pre-wrap;'>" + generalFunction.GetDateString(CDate(drow("BMD_DATE")), "dd/MM/yyyy hh:mm:ss tt") + "</td>")
                            Else
                                output.AppendLine("<td></td>")
                            End If
                            If (status <> 1) Then
                                output.AppendLine("<td></td>")
                            End If
                            output.AppendLine("</tr>")
                            drow("Status") = "Sub"
                        Else
                            ' Equal codes mean a stand-alone procedure. It is printed below as one
                            ' numbered row with its own dates.
                            drow("Status") = "Single"
                            row1 = 0
                        End If
                    Else
                        drow("Status") = "Sub"
                    End If
                    Repeat = drow("pd_Code") & "|" & drow("pt_no") & "|" & drow("bmc_slno").ToString()
                    If drow("Status") = "Sub" Then
                        row1 = row1 + 1
                        output.AppendLine("<tr  class='tr" & drow("BMC_SLNO") & drow("pd_code") & "'>")
                        output.AppendLine("<td></td>")
                        output.AppendLine("<td style='white-space:pre-wrap;'>(" & row1 & ") &nbsp;&nbsp;" & drow("SUBPDC_DESC") & "</td>")
                        output.AppendLine("<td style='white-space:pre-wrap;'>" & drow("result") & "</td>")
                        output.AppendLine("<td></td>")
                        If Not IsDBNull(drow("tsd_checkdate")) Then
                            output.AppendLine("<td style='white-space:pre-wrap;'>" + generalFunction.GetDateString(CDate(drow("tsd_checkdate")), "dd/MM/yyyy hh:mm:ss tt") + "</td>")
                        Else
                            output.AppendLine("<td></td>")
                        End If
                        output.AppendLine("</tr>")
                    Else
                        output.AppendLine("<tr>")
                        output.AppendLine("<td>" & row)
                        output.AppendLine("<td style='white-space:pre-wrap;'>" & drow("SUBPDC_DESC") & "</td>")
                        output.AppendLine("<td style='white-space:pre-wrap;'>" & drow("result") & "</td>")

                        If Not IsDBNull(drow("prd_date")) Then
                            output.AppendLine("<td style='white-space:pre-wrap;'>" + generalFunction.GetDateString(CDate(drow("prd_date")), "dd/MM/yyyy hh:mm:ss tt") + "</td>")
                        Else
                            output.AppendLine("<td></td>")
                        End If
                        If Not IsDBNull(drow("BMD_DATE")) Then
                            output.AppendLine("<td style='white-space:pre-wrap;'>" + generalFunction.GetDateString(CDate(drow("BMD_DATE")), "dd/MM/yyyy hh:mm:ss tt") + "</td>")
                        Else
                            output.AppendLine("<td></td>")
                        End If
                        If Not IsDBNull(drow("tsd_checkdate")) Then
                            output.AppendLine("<td style='white-space:pre-wrap;'>" + generalFunction.GetDateString(CDate(drow("tsd_checkdate")), "dd/MM/yyyy hh:mm:ss tt") + "</td>")
                        Else
                            output.AppendLine("<td></td>")
                        End If
                        output.AppendLine("</tr>")
                    End If

                Next
            Else
                output.AppendLine("<tr>")
                output.AppendLine("<td colspan='10' style='text-align:center;'>No Results Found..</td>")
                output.AppendLine("</tr>")
            End If

            output.AppendLine("</table>")
            output.AppendLine("</div>")
            If Request("CallFrom") = "REPORTS" Then
                output.AppendLine("</div>")
            End If

            ' When there are no rows, an empty string is written, so the headings and the No
            ' Results row built above never reach the client.
            If (dt.Rows.Count > 0) Then
                Response.Write(output.ToString())
            Else
                Response.Write("")
            End If

        Catch ex As Exception

            generalFunction.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Writes a list of medicine-category links for the upper-cased search term. Each href calls
    ''' InsertMedCategory with MEDCATDESC passed through JsArg and with MEDCATCODE. The list tags
    ''' appear only when rows exist, so no match writes an empty body.
    ''' </summary>
    Private Sub EMR_MedCategoryList(ByVal sWord As String)
        Dim oMedicineBLL As New MedicineBLL()
        Dim dtMedDirHDR As New DataTable()
        Dim output As New StringBuilder()
        Try

            dtMedDirHDR = oMedicineBLL.GetMedCategory(sWord.ToUpper())
            If dtMedDirHDR.Rows.Count > 0 Then
                output.AppendLine("<Ul>")
            End If
            For Each drow As DataRow In dtMedDirHDR.Rows
                output.AppendLine("<li><a href=""javascript:InsertMedCategory('" & JsArg(drow("MEDCATDESC")) & "','" & drow("MEDCATCODE") & "');"">" & GenFunction.HighlightWord(drow("MEDCATDESC").ToString(), sWord, "") & "</a></li>")
            Next
            If dtMedDirHDR.Rows.Count > 0 Then
                output.AppendLine("</Ul>")
            End If
            Response.Write(output.ToString())
        Catch ex As Exception
            Dim generalFunction As New GenFunction
            generalFunction.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
