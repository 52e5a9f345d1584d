Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Text
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Reflection
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Partial Public Class AjaxRequest : Inherits System.Web.UI.Page
#Region "IPW MIgrated Data Function"
    ''' <summary>
    ''' IPWard MigratedData>> Discharge Summary
    ''' </summary>
    Private Sub IpMigratedData(ByVal pt_no As String, ByVal ip_no As String)
        ' All sections are collected here and written to the response in one call at the end, so
        ' they appear in a fixed order: diagnosis, then the treatment summary notes, then the
        ' nursing progress notes.
        Dim sbPageContent As New StringBuilder()

        ' Provides the diagnosis and treatment summary tables, and both are read by pt_no and
        ' ip_no.
        Dim objDischargeSummary As New MigratedDataBLL()
        Dim dsIpMigData As New DataTable
        Dim objClsFun As New ClassDbFunctions()
        Dim sb As New Text.StringBuilder()
        Dim strCurrentMedication As String = ""
        Dim strOnCheckOut As String = ""
        Dim objGenFun As New GenFunction

        Try
            'Diagnosis
            'Fetch data based on distinct itemcode from choices table
            dsIpMigData = objDischargeSummary.GetIpDiagnosis(pt_no, ip_no)
            Dim intCount As Integer = 1
            Dim strDiagDate As String
            ' A section is added only when its table is non-null and has rows, so an empty result
            ' leaves out the heading and wrapper too.
            If (dsIpMigData IsNot Nothing AndAlso dsIpMigData.Rows.Count > 0) Then
                sbPageContent.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                ' The heading date comes from the last row's ENTDATE, so which date appears
                ' depends on the row order GetIpDiagnosis returns, since nothing here sorts the
                ' rows.
                strDiagDate = objClsFun.GetDateString((dsIpMigData.Rows(dsIpMigData.Rows.Count - 1)("ENTDATE")), "dd/MM/yyyy")
                sbPageContent.AppendLine("<h4 class='h4Diag' >Diagnosis from " & strDiagDate & " <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'> </h4>")
                sbPageContent.AppendLine("<table class='TableData FS11 TableDataHover' style='width: 100%;'>")
                sbPageContent.AppendLine("<tr>")
                sbPageContent.AppendLine("<td class='TableHead'>Entry Date</td>")
                sbPageContent.AppendLine("<td class='TableHead'>Level</td>")
                sbPageContent.AppendLine("<td class='TableHead'>Diagnosis</td>")
                sbPageContent.AppendLine("<td class='TableHead'>Onset Date</td>")
                sbPageContent.AppendLine("<td class='TableHead'>Status</td>")
                sbPageContent.AppendLine("<td class='TableHead'>End Date</td>")
                sbPageContent.AppendLine("<td class='TableHead'>Entered By</td>")
                sbPageContent.AppendLine("</tr>")
                For Each dr As DataRow In dsIpMigData.Rows
                    sbPageContent.AppendLine("<tr>")
                    sbPageContent.AppendLine("<td class='TableData'>")
                    ' Only ENTDATE goes through GetDateString as dd/MM/yyyy; STARTDATE and ENDDATE
                    ' below are shown as their plain string conversion.
                    If Not IsDBNull(dr("ENTDATE")) Then
                        sbPageContent.AppendLine(objClsFun.GetDateString(dr("ENTDATE"), "dd/MM/yyyy"))
                    End If
                    sbPageContent.AppendLine("</td>")
                    ' Level 2 maps to Secondary and 1 to Primary. Any other value, such as 3,
                    ' still adds an empty cell, so every row keeps seven cells.
                    If dr("ICD_LEVEL") = 2 Then
                        sbPageContent.AppendLine("<td class='TableData'>Secondary</td>")
                    Else
                        If dr("ICD_LEVEL") = 1 Then
                            sbPageContent.AppendLine("<td class='TableData'>Primary</td>")
                        Else
                            sbPageContent.AppendLine("<td class='TableData'></td>")
                        End If
                    End If
                    ' The Diagnosis cell holds both the type word and the code with its
                    ' description, separated only by the newline AppendLine adds, for example
                    ' Provisional followed by code - description.
                    sbPageContent.AppendLine("<td class='TableData'>")
                    ' AndAlso keeps a DBNull ICD_TYPE from being compared. DBNull and any value
                    ' other than 1 both show Final.
                    If Not IsDBNull(dr("ICD_TYPE")) AndAlso dr("ICD_TYPE") = 1 Then
                        sbPageContent.AppendLine("Provisional")
                    Else
                        sbPageContent.AppendLine("Final")
                    End If
                    'Display ext ICD desc
                    If Not IsDBNull(dr("ICD_CODE")) And Not IsDBNull(dr("ICD_DESC")) Then
                        If Not IsDBNull(dr("ICC_ORGICDCODE")) Then
                            ' Values in this table are HTML-encoded, so any markup stored in them
                            ' shows as text.
                            sbPageContent.AppendLine(HttpUtility.HtmlEncode(Convert.ToString(dr("ICC_ORGICDCODE"))) & "</b> - " & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_DESC"))))
                        Else
                            sbPageContent.AppendLine(HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_CODE"))) & "</b> - " & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_DESC"))))
                        End If
                    End If
                    sbPageContent.AppendLine("</td>")
                    sbPageContent.AppendLine("<td class='TableData'>")
                    If Not IsDBNull(dr("STARTDATE")) Then
                        sbPageContent.AppendLine(HttpUtility.HtmlEncode(Convert.ToString(dr("STARTDATE"))))
                    End If
                    sbPageContent.AppendLine("</td>")
                    sbPageContent.AppendLine("<td class='TableData'>")
                    ' STATUS Y shows Active, any other non-null value shows Inactive, and DBNull
                    ' leaves the cell empty.
                    If Not IsDBNull(dr("STATUS")) Then
                        If dr("STATUS") = "Y" Then
                            sbPageContent.AppendLine("Active")
                        Else
                            sbPageContent.AppendLine("Inactive")
                        End If
                    End If
                    sbPageContent.AppendLine("</td>")
                    sbPageContent.AppendLine("<td class='TableData'>")
                    If Not IsDBNull(dr("ENDDATE")) Then
                        sbPageContent.AppendLine(HttpUtility.HtmlEncode(Convert.ToString(dr("ENDDATE"))))
                    End If
                    sbPageContent.AppendLine("</td>")
                    sbPageContent.AppendLine("<td class='TableData'>")
                    If Not IsDBNull(dr("USERNAME")) Then
                        sbPageContent.AppendLine(HttpUtility.HtmlEncode(Convert.ToString(dr("USERNAME"))))
                    End If
                    sbPageContent.AppendLine("</td>")
                    sbPageContent.AppendLine("</tr>")
                Next
                sbPageContent.AppendLine("</table>")
                sbPageContent.AppendLine("</div>")
            End If
            ' The same variable is reused for the treatment summary. Only its first row is read,
            ' and each of the three notes blocks is added on its own when its column is not
            ' DBNull.
            dsIpMigData = objDischargeSummary.GetIPTreatmentSummary(pt_no, ip_no)
            If (dsIpMigData IsNot Nothing AndAlso dsIpMigData.Rows.Count > 0) Then
                If Not IsDBNull(dsIpMigData.Rows(0)("ipc_DoctorNotes")) Then
                    sbPageContent.AppendLine("<div class='TSDashBoard SixtyPerW LGBorder LGShadow W98'>")
                    sbPageContent.AppendLine("<h4>Doctor Notes <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    sbPageContent.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                    ' The notes are appended as stored, not encoded, so markup held in the column
                    ' renders as HTML inside the block.
                    sbPageContent.AppendLine(dsIpMigData.Rows(0)("ipc_DoctorNotes"))
                    sbPageContent.AppendLine("</div></div>")
                End If
                If Not IsDBNull(dsIpMigData.Rows(0)("ipc_InvgstOrder")) Then
                    sbPageContent.AppendLine("<div class='TSDashBoard SixtyPerW LGBorder LGShadow W98'>")
                    sbPageContent.AppendLine("<h4>Investigation Orders <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    sbPageContent.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                    sbPageContent.AppendLine(dsIpMigData.Rows(0)("ipc_InvgstOrder"))
                    sbPageContent.AppendLine("</div></div>")
                End If
                If Not IsDBNull(dsIpMigData.Rows(0)("ipc_Prescription")) Then
                    sbPageContent.AppendLine("<div class='TSDashBoard SixtyPerW LGBorder LGShadow W98'>")
                    sbPageContent.AppendLine("<h4>Prescription <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    sbPageContent.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                    sbPageContent.AppendLine(dsIpMigData.Rows(0)("ipc_Prescription"))
                    sbPageContent.AppendLine("</div></div>")
                End If
            End If
            'To get the Progress Notes
            Dim objIPNursBLL As New IPNursingNotesBLL
            ' Progress notes are looked up by ip_no alone, and pt_no plays no part in this
            ' section.
            dsIpMigData = objIPNursBLL.GetNursingNotes(ip_no, Nothing, "ORA")
            If (dsIpMigData IsNot Nothing AndAlso dsIpMigData.Rows.Count > 0) Then
                sbPageContent.AppendLine("<div class='TSDashBoard W98 LGBorder LGShadow' style='overflow: visible'> ")
                sbPageContent.AppendLine("<h4>Progress Notes : Nurses</h4>")

                sbPageContent.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")

                Dim strNotes As String = String.Empty
                For Each drVal As DataRow In dsIpMigData.Rows

                    Dim strVal As New System.Text.StringBuilder
                    ' A DBNull note adds nothing, while a note that is blank after trimming still
                    ' adds an empty line through the AppendLine below.
                    If Not IsDBNull(drVal("MgNs_Note")) Then
                        strNotes = drVal("MgNs_Note")
                        If (strNotes.Trim <> "") Then
                            ' Order matters: encoded angle brackets are decoded before the
                            ' body-tag regex runs, so encoded body tags are removed too. Example:
                            ' "&lt;body x&gt;Hi<br />there&lt;/body&gt;" becomes "<body x>Hi",
                            ' newline, "there</body>", and after the regex "Hi", newline, "there".
                            strNotes = strNotes.Replace("<br />", vbLf).Replace("&lt;", "<").Replace("&gt;", ">")
                            ' The pattern is case-sensitive and non-greedy, so it removes each
                            ' lowercase opening or closing body tag up to its first closing angle
                            ' bracket. Other tags pass through as HTML.
                            strNotes = Regex.Replace(strNotes, "</?body.*?>", String.Empty)
                            strVal.Append(strNotes)
                        End If
                        sbPageContent.AppendLine(strVal.ToString)
                    End If
                Next
                sbPageContent.AppendLine("</div></div>")
            End If
            ' Nothing reaches the response until every section has been built, so an exception in
            ' any fetch discards the sections already built.
            Response.Write(sbPageContent.ToString())
        Catch ex As Exception
            ' The log entry holds the method name, the message and the raw request URL. The
            ' exception is not rethrown, so the caller sees a normal return with no content
            ' written.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name _
                                       & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

#End Region
End Class
