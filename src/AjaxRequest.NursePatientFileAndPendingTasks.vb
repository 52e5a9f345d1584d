' Builds HTML fragments for AJAX requests from the nursing station and EMR screens. Each Sub gets
' rows, counts or settings from a business-layer object, assembles markup in a StringBuilder or
' string, and sends it back with Response.Write, so the client receives a fragment rather than a
' full page. The Subs share no state except the page's Request, Response and Session. Free-text
' database values are passed through HttpUtility encoding before they go into the markup. Any
' exception is logged through GenFunction.AddToLogFile instead of being rethrown.
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Configuration
Imports SautinSoft

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Nursing Station"

    ''' <summary>
    ''' Writes a table of a patient's inpatient case-sheet files. Each name cell carries data-url,
    ''' data-file, data-fileid and data-ptno attributes for client script. When there are no rows,
    ''' the response is empty.
    ''' </summary>
    Private Sub NS_PatientFile(patientNo As String)
        Dim objSettings As New SettingsBLL
        Dim objGen As New GenFunction
        Dim objPT As New PatientFileBLL
        Dim objPHY As New PhyFileBLL
        Dim ds As DataTable
        Dim objSb As New StringBuilder
        Dim relPath As String = ""
        Dim folder As String
        Dim strPath As String
        Dim FTPImage As String = ""
        Dim webImage As String = ""
        Dim ctr As Integer = 0
        Dim ConfigSettings As New HospitalSettingsDto
        ' The folder prefix depends on the setting. If the setting is absent, "PatientDocs/" is
        ' used. If it is empty, there is no prefix. Otherwise a slash is appended. For example,
        ' "Docs" with patient "P001" gives strPath "Docs/P001/NS_IPCaseSheet", while relPath stays
        ' "P001/NS_IPCaseSheet".
        folder = ConfigurationManager.AppSettings("PatientFileFolder")
        If IsNothing(folder) Then
            folder = "PatientDocs/"
        ElseIf String.IsNullOrEmpty(folder) Then
            folder = ""
        Else
            folder = folder & "/"
        End If
        strPath = folder & patientNo & "/NS_IPCaseSheet"
        relPath = patientNo & "/NS_IPCaseSheet"
        Try
            ' The rows are read for the trimmed PT_NO request value, while the paths use the
            ' patientNo argument.
            ConfigSettings = objSettings.GetHospitalSettings
            ds = objPT.LoadNSCaseSheet(Request("PT_NO").Trim())

            If ds.Rows.Count > 0 Then
                objSb.AppendLine("        <div id='DivFileList' style='width:100%;margin-top: 30px;'>")
                objSb.AppendLine("<table border='0' cellspacing='1' cellpadding='4' style='width:100%; float:right;' class='CommonTable' id='tblFileList'>  ")
                objSb.AppendLine("    <thead>")
                objSb.AppendLine("      <tr> ")
                objSb.AppendLine("        <th style='width:2%'>Sl#</th> ")
                objSb.AppendLine("        <th style='text-align: left;'>Name</th> ")
                objSb.AppendLine("        <th style='" & webImage & ";text-align: left;'>Size</th>")
                objSb.AppendLine("        <th style='" & webImage & "'>Type</th>  ")
                objSb.AppendLine("        <th style='width:5%;text-align: left;'>Document Date</th>  ")
                objSb.AppendLine("        <th style='" & webImage & "'>Description</th>  ")
                objSb.AppendLine("        <th style='width:5%;text-align: left;'>Uploaded Time</th>  ")
                objSb.AppendLine("        <th style='width:2%;text-align:center;" & webImage & "'>Select</th>  ")
                ' The user name is trimmed and upper-cased, so any casing of these two accounts
                ' gets the extra header column. The same test at the row level adds the matching
                ' delete cell, which keeps header and body column counts aligned.
                If Session("UserName").ToString().Trim.ToUpper() = "SUPPORTADMIN" Or Session("UserName").ToString().Trim.ToUpper() = "SUPERVISOR" Then
                    objSb.AppendLine("        <th style='width:2px'></th>  ")
                End If
                objSb.AppendLine("      </tr>                ")
                objSb.AppendLine("     </thead>              ")
                objSb.AppendLine("     <tbody>")
                For Each dr As DataRow In ds.Select()

                    ctr = ctr + 1
                    objSb.AppendLine("<tr>")
                    objSb.AppendLine("<td style='font-weight:bold;'>" & ctr & "</td>")

                    If FTPImage <> "" Then
                        strPath = folder & patientNo & "/NS_IPCaseSheet"
                        objSb.AppendLine("<td style='font-weight:bold;white-space:normal;word-break: break-word;max-width:100px;'>" & _
                                         "<div style='cursor:pointer' data-url='" & HttpUtility.HtmlEncode(FTPImage & "/" & strPath & "/" & dr("FTPFILENAME").ToString()) & "' data-file='" & HttpUtility.HtmlEncode(relPath & "/" & dr("FTPFILENAME").ToString()) & "' data-fileid='" & HttpUtility.HtmlEncode(dr("PFILEID").ToString()) & "' data-ptno='" & HttpUtility.HtmlEncode(patientNo) & "'  class='ftpfile '>" & HttpUtility.HtmlEncode(dr("FILENAME").ToString()) & "</div></td>")

                    Else
                        ' The full file URL is built from the hospital's WebImagePath, the
                        ' folder-prefixed path and the stored FTP file name. The name is encoded
                        ' once for the attribute and once for the visible text.
                        objSb.AppendLine("<td style='font-weight:bold;white-space:normal;word-break: break-word;max-width:100px;'>" & _
                                         "<div style='cursor:pointer' data-url='" & HttpUtility.HtmlEncode(ConfigSettings.WebImagePath & "/" & strPath & "/" & dr("FTPFILENAME").ToString()) & "' data-file='" & HttpUtility.HtmlEncode(relPath & "/" & dr("FTPFILENAME").ToString()) & "' data-fileid='" & HttpUtility.HtmlEncode(dr("PFILEID").ToString()) & "' data-ptno='" & HttpUtility.HtmlEncode(patientNo) & "'  class='ftpfile '>" & HttpUtility.HtmlEncode(dr("FILENAME").ToString()) & "</div></td>")
                    End If
                    objSb.AppendLine("<td style='cursor:text;" & webImage & "' >" & HttpUtility.HtmlEncode(dr("FILESIZE").ToString()) & " KB</td>")
                    objSb.AppendLine("<td style='cursor:text;" & webImage & "' >" & HttpUtility.HtmlEncode(dr("FILETYPE").ToString()) & "</td>")
                    ' A null document date gives an empty cell. Any other value goes through CDate
                    ' and GetDateString with a day-first pattern.
                    If IsDBNull(dr("DOCDATE")) Then
                        objSb.AppendLine("<td style='cursor:text'></td>")
                    Else
                        objSb.AppendLine("<td style='cursor:text'>" & objGen.GetDateString(CDate(dr("DOCDATE")), "dd/MM/yyyy") & "</td>")
                    End If

                    objSb.AppendLine("<td style='cursor:text;white-space:normal;word-break: break-word;max-width:400px;" & webImage & "'>" & HttpUtility.HtmlEncode(dr("DESCRIPTION").ToString()) & "</td>")


                    ' The edit date is shown with a 12-hour clock and an AM/PM marker.
                    If IsDBNull(dr("EDITDATE")) Then
                        objSb.AppendLine("<td style='cursor:text' wrap ></td>")
                    Else
                        objSb.AppendLine("<td style='cursor:text;'>" & objGen.GetDateString(CDate(dr("EDITDATE")), "dd/MM/yyyy hh:mm tt") & "</td>")
                    End If

                    objSb.AppendLine("<td style='cursor:text;text-align:center;" & webImage & "'>")
                    ' The comparison is upper-cased, so "image", "Image" and "IMAGE" all get a
                    ' print checkbox whose value is the file id.
                    If dr("FILETYPE").ToString().ToUpper() = "IMAGE" Then
                        objSb.AppendLine("<input type='checkbox' id='imgCheck' title='Click to Print Image' value='" & HttpUtility.HtmlEncode(dr("PFILEID").ToString()) & "' />")
                    End If

                    objSb.AppendLine("</td>")
                    If Session("UserName").ToString().Trim.ToUpper() = "SUPPORTADMIN" Or Session("UserName").ToString().Trim.ToUpper() = "SUPERVISOR" Then
                        objSb.AppendLine("        <td><img src='../Img/Clear.png' class='btnRemoveFile NewButton' style='width:10px;height:10px' title='Delete File'> </td>  ")
                    End If
                    objSb.AppendLine("</tr>")
                Next
                If ctr = 0 Then
                    objSb.AppendLine("<tr>")
                    objSb.AppendLine("<td colspan='4' style='text-align:center'>No Files Available</td>")
                    objSb.AppendLine("</tr>")
                End If

                objSb.AppendLine("      </tbody></table>")

                objSb.AppendLine("  <input id='hidimg' value='1' type='hidden'  />   </div>")
            End If
            ' Nothing is written if an exception is thrown, because the whole fragment is written
            ' only after the loop finishes.
            Response.Write((objSb.ToString()))
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists call-log purposes that match the filter. Each purpose becomes a link that calls
    ''' InsertPurpose with the purpose text, and each filter word is highlighted in red.
    ''' </summary>
    Private Sub NS_GetCallLogPurpose(ByVal sFilter As String)
        Dim objGen As New GenFunction
        Dim objLog As New NurseCallLogBLL
        Dim ds As New DataTable
        Dim txtBuilder As New System.Text.StringBuilder
        Dim sTemp As String = ""
        Dim sValue As String = ""
        Try
            ds = objLog.GetCallLogPurpose(sFilter)
            If ds.Rows.Count > 0 Then
                ' The list tags are written only when there are rows, so a filter with no match
                ' returns an empty response.
                txtBuilder.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In ds.Rows
                ' Splitting on single spaces yields empty pieces for repeated spaces. The length
                ' check below skips those, so they are never highlighted.
                Dim arrWords As String() = sFilter.Split(New Char() {" "c})
                sTemp = dr("CALLPURPOSE").ToString()
                For i As Integer = 0 To arrWords.Count - 1
                    If arrWords(i).Length > 0 Then
                        sTemp = GenFunction.HighlightWord(sTemp, arrWords(i), "<<{0}>>")
                    End If
                Next
                ' Order matters here. Matches are wrapped in << >> first, and the whole text is
                ' then HTML encoded. The markers come out as &lt;&lt; and &gt;&gt;, and only those
                ' are swapped for the red span, so the purpose text itself stays escaped.
                sTemp = HttpUtility.HtmlEncode(sTemp)
                sTemp = sTemp.Replace("&lt;&lt;", "<span style='color:red'>")
                sTemp = sTemp.Replace("&gt;&gt;", "</span>")
                txtBuilder.AppendLine("<li><a href=""javascript:InsertPurpose('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("CALLPURPOSE").ToString().Trim).Replace("%", "\u0025")) & "');"">" & sTemp & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                txtBuilder.AppendLine("</Ul>")
            End If
            Response.Write((txtBuilder.ToString()))
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' This runs even when the lookup throws, in which case ds is still the empty table
            ' created above.
            ds.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes a table of the schedule entries for one surgery serial number, with start,
    ''' approximate end and the rescheduling remark.
    ''' </summary>
    Private Sub NS_GetSurSchDetl(ByVal tbslno As String)
        Dim objT As New NSSurgeryRescheduleListBLL
        Dim ds As New DataTable
        Dim tbl As String = ""
        Dim sl As Integer = 0
        Try
            ds = objT.GetReSchDetl(tbslno)
            If ds.Rows.Count > 0 Then
                tbl = "<table id='tblDetails' class='CommonTable dataTable' width='100%'>"
                tbl = tbl + "<tr><th style='width: 5%;'>Sl#</th><th style='width: 10%;'>Schedule Date</th>"
                tbl = tbl + "<th style='width: 10%;'>Aproximate End Time</th>"
                tbl = tbl + "<th style='width: 20%;'>Reschedule Remarks</th>"
                tbl = tbl + " </tr>"

                ' dr is typed as Object, so dr("...") is resolved by late binding on each access.
                For Each dr As Object In ds.Rows
                    sl = sl + 1
                    tbl += "<tr><td>" & sl & "</td>"
                    ' Invariant culture fixes the separators and the AM/PM marker. For example,
                    ' 14:05 on 3 March 2024 prints as 03/03/2024 02:05:00 PM. A null date makes
                    ' CDate throw, and then nothing is written.
                    tbl += "<td>" & CDate(dr("TBD_DATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & "</td>"
                    tbl += "<td>" + CDate(dr("tbd_enddate")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) + "</td>"
                    tbl = tbl & "<td>" & HttpUtility.HtmlEncode(dr("TBC_CANREMARKS").ToString()) & "</td>"
                    tbl += "</tr>"
                Next

                tbl += "</table>"
            End If
            Response.Write((tbl.ToString()))
        Catch ex As Exception
            Dim objGen1 As New GenFunction
            objGen1.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the doctor's pending-task panel. Every entry shares the PendTask class, and most
    ''' carry the doctor code and today's date as data attributes for the client.
    ''' </summary>
    Private Sub EMR_PendingTasks(ByVal TaskType As String, ByVal DoCode As String, Optional ByVal PtNo As String = "")
        Dim objGen As New GenFunction
        Dim objDT As New DataTable
        Dim sThisDate As Date
        Dim ctr As Integer
        Dim TotCount As Integer = 0
        Dim objSet As New SettingsBLL
        Dim objSb As New System.Text.StringBuilder
        Dim configSettings As New HospitalSettingsDto
        Dim ObjRef As New ReferenceBLL
        Dim ObjInv As New InvestigationBLL
        Dim ObjDoc As New DoctorBLL
        Dim dto As New DoctorSettingsDto
        Try
            sThisDate = Date.Today
            dto = objSet.GetDoctorSettings(DoCode)
            objSb.AppendLine("<div id='divPendTask'>")
            ' Pending medicine approvals are listed only when their count is above zero.
            TotCount = ObjRef.CheckMedicineApprovalPendingCount(DoCode)
            If TotCount > 0 Then
                objSb.AppendLine("<div id ='PendingMedicineApproval1' class='PendTask' data-docode='" & HttpUtility.HtmlEncode(DoCode) & "' data-visitdate='" & sThisDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'>Pending Medicine Approval (<b>" & TotCount & "</b>)</div>")
            End If

            ' The results entry depends only on the doctor setting, so it is shown even with a
            ' count of zero.
            If Not dto.HideOPResultView Then
                ctr = 0
                ctr = ObjInv.GetResultCount(DoCode, "", "")
                objSb.AppendLine("<div id ='InvestigationResultView1' class='PendTask' data-docode='" & HttpUtility.HtmlEncode(DoCode) & "' data-visitdate='" & sThisDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'>Ready to View Results (<b>" & ctr & "</b>)</div>")
            End If

            ' The physiotherapy entry has no count. It appears only when the trimmed speciality
            ' code is exactly "P".
            If ObjDoc.GetDoctorSpeciality(DoCode).Trim = "P" Then
                objSb.AppendLine("<div id ='PhysioResultView1' class='PendTask'  data-docode='" & HttpUtility.HtmlEncode(DoCode) & "' data-visitdate='" & sThisDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'>Physiotherapy List </div>")
            End If

            Dim OrderDetl As New IPVerbalOrderBLL
            TotCount = OrderDetl.Get_VerbalOrderCount(DoCode)
            If TotCount > 0 Then
                ' Commas in the code become ',' in this attribute. For example, "D1,D2" becomes
                ' D1','D2, then it is HTML-encoded.
                objSb.AppendLine("<div id ='PendingVerbalApproval1'  class='PendTask' data-docode='" & HttpUtility.HtmlEncode(DoCode.Replace(",", "','")) & "'>Pending Verbal Order Approval (<b>" & TotCount & "</b>)</div>")
            End If

            Dim ObjDS As New DrugScheduleStatusBLL
            TotCount = 0
            ' The drug-mark count receives the code with commas already turned into ','
            ' separators.
            TotCount = ObjDS.CheckPendingDrugMark(DoCode.Replace(",", "','"))
            ' Unlike the other counted entries, the drug schedule entry is always written, and its
            ' count is shown only when above zero.
            If TotCount > 0 Then
                objSb.AppendLine("<div id ='DrugScheduleStatus1' class='PendTask'  data-docode='" & HttpUtility.HtmlEncode(DoCode) & "'>Drug Schedule Status(<b>" & TotCount & "</b>)</div>")
            Else
                objSb.AppendLine("<div id ='DrugScheduleStatus1' class='PendTask'  data-docode='" & HttpUtility.HtmlEncode(DoCode) & "'>Drug Schedule Status</div>")
            End If
            objSb.AppendLine("</div>")
            Response.Write(objSb.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            objDT.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Writes the doctor's default label for display.
    ''' </summary>
    Private Sub EMR_GetDoctorDefaultLabel(DoCode As String)
        Dim objset As New SettingsBLL
        Dim configSettings As New DoctorSettingsDto
        Try
            configSettings = objset.GetDoctorSettings(DoCode)
            Dim label As String = configSettings.DefaultDocLabel
            ' An empty or whitespace-only label falls back to "Dr:". If the setting is null, Trim
            ' throws and the catch writes an empty string.
            If label.Trim().Length <= 0 Then
                label = "Dr:"
            End If
            Response.Write(label)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("")
        End Try
    End Sub

#End Region

End Class
