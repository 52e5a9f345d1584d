Imports System.Web.Services
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports System.Data
Imports System.Configuration
Imports System.IO
Imports Cylaza.Mediware.CAS.Core

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes the claim-form file list for one patient visit as an HTML table. File rows come from
    ''' GetInsClaimFormList, and each link's base address is the scanned-file HTTP path or, failing
    ''' that, the hospital's WebImagePath. The method returns nothing, and the caller gets only what
    ''' Response.Write sends.
    ''' </summary>
    Private Sub InsPatientFile(patientNo As String, VisitNo As String)
        Dim oBPatientFile As New PatientFileBLL
        Dim objBLL As New SettingsBLL
        Dim objDischBLL As New DischargeSummaryBLL
        Dim dt As DataTable
        Dim dt2 As DataTable
        Dim sb As New StringBuilder
        Dim sQs As String
        Dim sFilepath, sFileName, sPhyFileNo As String
        Dim sTitle As String = ""

        Dim i As Integer = 0
        Dim HospSettings As New HospitalSettingsDto
        Dim ObjPhyFile As New PhyFileBLL
        Dim gen As New GenFunction

        sFilepath = ""
        sFileName = ""
        sPhyFileNo = ""


        ' A Type of "Report" puts display:none into sTitle. Both the fourth header cell and the
        ' matching cell in every row then carry it, so that column disappears from reports.
        If Request("Type") = "Report" Then
            sTitle = "display:none;"
        End If

        ' Same folder rule as the other file lists: a missing setting gives "PatientDocs/", an
        ' empty one gives no prefix, and anything else gets a trailing slash.
        Dim PatientFileFolderPath As String = ConfigurationManager.AppSettings("PatientFileFolder")
        If IsNothing(PatientFileFolderPath) Then
            PatientFileFolderPath = "PatientDocs/"
        ElseIf String.IsNullOrEmpty(PatientFileFolderPath) Then
            PatientFileFolderPath = ""
        Else
            PatientFileFolderPath = PatientFileFolderPath & "/"
        End If

        Try
            dt = New OpConsultBLL().GetInsClaimFormList(patientNo, VisitNo)
            HospSettings = objBLL.GetHospitalSettings()
            ' Only the first row's SFC_HTTPPATH counts. A DBNull becomes "", which sends every
            ' link below to the WebImagePath branch.
            dt2 = oBPatientFile.GetScannedFilePath(patientNo)
            If dt2.Rows.Count > 0 Then
                sFilepath = IIf(IsDBNull(dt2.Rows(0)("SFC_HTTPPATH")), "", dt2.Rows(0)("SFC_HTTPPATH"))
            End If
            ' With no claim-form rows, sb stays empty and the response body is an empty string.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("        <div id='DivFileList'>")
                sb.AppendLine("<table border='0' cellspacing='1' cellpadding='4' style='width:100%; float:right;' class='CommonTable' id='tblFileList'>  ")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr> ")
                sb.AppendLine("        <th style='width:2%'>Sl#</th> ")
                sb.AppendLine("        <th style='text-align: left;'>Name</th> ")
                sb.AppendLine("        <th style='width:5%;text-align: left;'>Uploaded Time</th>  ")
                sb.AppendLine("        <th style='width:2%;text-align:center;" & sTitle & "'></th>  ")
                ' The extra header cell appears only for the user names DSOFT and SUPERVISOR,
                ' compared after trimming and upper-casing. The delete-icon cell in each row uses
                ' the same test, so the header and body columns stay the same width.
                If Session("UserName").ToString().Trim().ToUpper() = "DSOFT" Or Session("UserName").ToString().Trim().ToUpper() = "SUPERVISOR" Then
                    sb.AppendLine("        <th style='width:2px'></th>  ")
                End If
                sb.AppendLine("      </tr>                ")

                sb.AppendLine("     </thead>              ")
                sb.AppendLine("     <tbody>")
                ' For a setting of "Docs" and patient "123", sQs is "Docs/123/CLAIMFORM". data-url
                ' prefixes it with the base address, while data-file uses it bare.
                sQs = PatientFileFolderPath & patientNo & "/" & "CLAIMFORM"
                ' i numbers the Sl# column from 1 in the order the DataTable returns its rows.
                For Each r In dt.Select()
                    i += 1
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td style='font-weight:bold;'>" & i & "</td>")
                    If sFilepath <> "" Then
                        ' data-fileid carries the file name itself, not a numeric id. sPhyFileNo
                        ' is never assigned, so data-physlno is always empty in this list.
                        sb.AppendLine("<td style='font-weight:bold;white-space:normal;word-break: break-word;max-width:100px;'><div style='cursor:pointer' data-url='" & sFilepath & "/" & sQs & "/" & r("FILENAME") & "' data-file='" & sQs & "/" & r("FILENAME") & "' data-fileid='" & r("FILENAME") & "' data-ptno='" & patientNo & "' data-physlno='" & sPhyFileNo & "' class='ftpfile '>" & r("FILENAME") & "</div></td>")
                    Else
                        sb.AppendLine("<td style='font-weight:bold;white-space:normal;word-break: break-word;max-width:100px;'><div style='cursor:pointer' data-url='" & HospSettings.WebImagePath & "/" & sQs & "/" & r("FILENAME") & "' data-file='" & sQs & "/" & r("FILENAME") & "' data-fileid='" & r("FILENAME") & "' data-ptno='" & patientNo & "' data-physlno='" & sPhyFileNo & "' class='ftpfile '>" & r("FILENAME") & "</div></td>")
                    End If
                    ' A DBNull upload time leaves the cell blank. Otherwise it shows as
                    ' day/month/year with 12-hour time and AM/PM.
                    If (IsDBNull(r("PDD_DATE"))) Then
                        sb.AppendLine("<td style='cursor:text' wrap ></td>")
                    Else
                        sb.AppendLine("<td style='cursor:text;'>" & gen.GetDateString(r("PDD_DATE"), "dd/MM/yyyy hh:mm tt") & "</td>")
                    End If
                    ' This empty cell pairs with the fourth header and takes the same sTitle
                    ' style, so Report mode hides both.
                    sb.AppendLine("<td style='cursor:text;text-align:center;" & sTitle & "'>")
                    sb.AppendLine("</td>")
                    If Session("UserName").ToString().Trim().ToUpper() = "DSOFT" Or Session("UserName").ToString().Trim().ToUpper() = "SUPERVISOR" Then
                        sb.AppendLine("        <td><img src='../Img/Clear.png' class='btnRemoveFile NewButton' style='width:10px;height:10px' title='Delete File'> </td>  ")
                    End If
                    sb.AppendLine("</tr>")

                Next
                If i = 0 Then
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td colspan='4' style='text-align:center'>No Files Available</td>")
                    sb.AppendLine("</tr>")
                End If
                sb.AppendLine("      </tbody></table>")
                sb.AppendLine("  <input id='hidimg' value='1' type='hidden'  />   </div>")

            End If

            ' The write sits inside the Try after the whole table is built. An exception part-way
            ' through is only logged, and nothing reaches the client.
            Response.Write(sb.ToString)
        Catch ex As Exception
            gen.AddToLogFile(("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl), ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Removes one claim form. The record is deleted first through DeleteInsClaimForm, using the
    ''' ptno, VisitNo and fileid request values. The file at FtpImagePath/folder/fileName is then
    ''' removed over FTP. Because the record deletion comes before the path check below, it still
    ''' happens when the FTP step is skipped.
    ''' </summary>
    Private Sub InsPatientFileDeletion(fileName As String)
        Dim oBPatientFile As New PatientFileBLL
        Dim objBLL As New SettingsBLL
        Dim HospSettings As New HospitalSettingsDto
        Dim objDischBLL As New DischargeSummaryBLL
        Try
            HospSettings = objBLL.GetHospitalSettings()


            Dim PatientFileFolderPath As String = ConfigurationManager.AppSettings("PatientFileFolder")
            If IsNothing(PatientFileFolderPath) Then
                PatientFileFolderPath = "PatientDocs/"
            ElseIf String.IsNullOrEmpty(PatientFileFolderPath) Then
                PatientFileFolderPath = ""
            Else
                PatientFileFolderPath = PatientFileFolderPath & "/"
            End If
            Dim isReturn As Boolean = New OpConsultBLL().DeleteInsClaimForm(Request("ptno"), Request("VisitNo"), Request("fileid"))

            ' With FtpImagePath B, the default folder and fileName "123/CLAIMFORM/a.pdf", ImgPath
            ' becomes "B/PatientDocs/123/CLAIMFORM/a.pdf". baseUri is the same string without the
            ' file name.
            Dim ImgPath As String = HospSettings.FtpImagePath + "/" + PatientFileFolderPath + fileName
            Dim baseUri As New Uri(HospSettings.FtpImagePath + "/" + PatientFileFolderPath)
            Dim fileUri As New Uri(ImgPath)
            ' Uri resolves dot segments when it parses, so "../x.pdf" turns into B/x.pdf. That no
            ' longer starts with B/PatientDocs/, and the method returns without deleting. An empty
            ' fileName gives a path no longer than the base, so it also returns.
            If Not fileUri.AbsolutePath.StartsWith(baseUri.AbsolutePath, StringComparison.Ordinal) OrElse fileUri.AbsolutePath.Length <= baseUri.AbsolutePath.Length Then
                Exit Sub
            End If
            ' The FTP user name and password come from the hospital settings loaded above.
            Dim reqDel As System.Net.FtpWebRequest = System.Net.FtpWebRequest.Create(fileUri)
            reqDel.Credentials = New System.Net.NetworkCredential(HospSettings.FtpUserName, HospSettings.FtpPassword)
            reqDel.Method = System.Net.WebRequestMethods.Ftp.DeleteFile
            ' GetResponse is what actually sends the DeleteFile command. An FTP failure raises an
            ' exception, which the catch logs without writing anything.
            Dim respDel As System.Net.FtpWebResponse = reqDel.GetResponse()
            respDel = reqDel.GetResponse()
            respDel.Close()

        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile(("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl), ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes a suggestion list of house surgeons matching sWord, where each item calls
    ''' InsertDoctor. When no rows match, neither the &lt;Ul&gt; wrapper nor any items are written,
    ''' so the response is empty.
    ''' </summary>
    Private Sub EMR_HouseSurgeonsList(ByVal sWord As String)
        Dim DocBLL As New DoctorBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Try
            dt = DocBLL.GetHouseSurgeons(sWord)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' A missing ctrlId is Nothing, and Nothing compares equal to "" in VB, so absent and
            ' empty both take the two-argument branch.
            If Request("ctrlId") <> "" Then
                For Each r As DataRow In dt.Rows
                    ' Apostrophes in the description are escaped as \' so the JavaScript string
                    ' stays intact. With ctrlId present, the code becomes the third argument
                    ' instead of the second.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & r("HSC_DESC").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & r("HS_CODE") & "');"">" & GenFunction.HighlightWord(r("HSC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each r As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & r("HSC_DESC").ToString.Replace("'", "\'") & "','" & r("HS_CODE") & "');"">" & GenFunction.HighlightWord(r("HSC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile(("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl), ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Same list shape as the house-surgeon search, built from employee master rows (EMC_NAME,
    ''' EM_CODE). The second argument to GetEmployeMaster is always "".
    ''' </summary>
    Private Sub Ds_EmpMaster(ByVal sWord As String)
        Dim ObjBLL As New DischargeSummaryBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Try
            dt = ObjBLL.GetEmployeMaster(sWord, "")
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If Request("ctrlId") <> "" Then
                For Each r As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & r("EMC_NAME").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & r("EM_CODE") & "');"">" & GenFunction.HighlightWord(r("EMC_NAME").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each r As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & r("EMC_NAME").ToString.Replace("'", "\'") & "','" & r("EM_CODE") & "');"">" & GenFunction.HighlightWord(r("EMC_NAME").ToString(), sWord, "") & "</a></li>")
                Next
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile(("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl), ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Writes missing-chart reasons matching sFilter as InsertReasonList links. Unlike the doctor
    ''' lists, each space-separated word is highlighted on its own, and ctrlId is always passed,
    ''' even when empty.
    ''' </summary>
    Private Sub MRD_MissingChartReasonList(ByVal sFilter As String, ByVal RefID As String, ByVal RsCodeID As String)
        Dim FLoad As New GenFunction
        Dim objmrdbll As New MRDBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim FinalString As String = ""
        Dim sSearchArray As String()
        Dim i As Integer
        Dim sCtrlId As String = ""
        Try
            dt = objmrdbll.GetMissingChartReasonList(sFilter)
            ' An absent ctrlId leaves sCtrlId as "", so InsertReasonList always gets five
            ' arguments.
            If IsNothing(Request("ctrlId")) = False Then
                sCtrlId = Request("ctrlId")
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each r As DataRow In dt.Rows
                ' Splitting on single spaces leaves empty entries for repeated spaces. The Length
                ' check skips them, so "a  b" highlights only "a" and "b".
                sSearchArray = sFilter.Split(" ")
                FinalString = r("RSC_DESC").ToString
                For i = 0 To sSearchArray.Count - 1
                    If (sSearchArray(i).Length > 0) Then
                        FinalString = GenFunction.HighlightWord(FinalString, sSearchArray(i), "<<{0}>>")
                    End If
                Next
                ' Markers become spans after every word is applied, so "Chart lost" with filter
                ' "lost" goes to "Chart <<lost>>" and then "Chart <span
                ' style='color:red'>lost</span>". The description is not encoded first, so any
                ' literal << or >> in the data also turns into a span tag.
                FinalString = FinalString.Replace("<<", "<span style='color:red'>")
                FinalString = FinalString.Replace(">>", "</span>")
                ' The reason code goes in trimmed but not through JsArg. The description, RefID,
                ' RsCodeID and ctrlId all go through JsArg.
                sb.AppendLine("<li><a href=""javascript:InsertReasonList('" & r("RS_CODE").ToString.Trim & "','" & JsArg(r("RSC_DESC").ToString.Trim) & "','" & JsArg(RefID) & "','" & JsArg(RsCodeID) & "','" & JsArg(sCtrlId) & "');"">" & FinalString & "</a></li>")
            Next


            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            FLoad.AddToLogFile(("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl), ex, "", "")
        Finally
            ' The Finally clause runs on both success and error. dt starts as a New DataTable, so
            ' Dispose has an object even if the lookup threw.
            dt.Dispose()

        End Try
    End Sub


    ''' <summary>
    ''' Writes the diagnosis table for a patient and IP number. Unlike the lists above, the header
    ''' is always written, and zero rows produce a single "No Data Found !" row.
    ''' </summary>
    Private Sub Dilysis_GetDiagnosisList(PtNo As String, IpNo As String)
        Dim FLoad As New GenFunction
        Try
            Dim dt As DataTable = New DataTable()
            Dim objInPBLL As New InPatientBLL()
            Dim sb As StringBuilder = New StringBuilder()
            Dim i As Integer = 0
            Dim oFunctions As GenFunction
            Dim DiaDt As Object = New Object()
            ' GetDiagnosis is called on the DialysisBLL type itself, not on an instance.
            dt = DialysisBLL.GetDiagnosis(PtNo, IpNo)

            sb.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='RulledTable' id='tbldiagnosisList'>  ")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr style='background: rgba(156, 156, 156, 0.58);'> ")
            sb.AppendLine("        <td><b>Sl#</b></td>  ")
            sb.AppendLine("        <td><b>Doctor</b></td>")
            sb.AppendLine("        <td style='white-space:normal'><b>Diagnosis</b></td>")
            sb.AppendLine("        <td><b>ICD Code</b></td>")
            sb.AppendLine("        <td><b>Status</b></td>")
            sb.AppendLine("        <td><b>Date</b></td>  ")
            sb.AppendLine("        <td><b>Type</b></td>  ")
            sb.AppendLine("      </tr>                ")

            sb.AppendLine("     </thead>              ")
            sb.AppendLine("     <tbody>")


            For Each r As DataRow In dt.Select()
                i += 1
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>" & i & "</td>")
                sb.AppendLine("<td>" & r("DOCNAME") & "</td>")
                sb.AppendLine("<td style='white-space:normal'>" & r("DIAGNOSIS") & "</td>")
                sb.AppendLine("<td>" & r("ICD_CODE") & "</td>")
                ' A DBNull STATUS gives an empty cell and 1 gives Primary. Any other value, such
                ' as 0 or 2, gives Secondary.
                If IsDBNull(r("STATUS")) Then
                    sb.AppendLine("<td></td>")
                Else
                    If r("STATUS") = 1 Then
                        sb.AppendLine("<td>Primary</td>")
                    Else
                        sb.AppendLine("<td>Secondary</td>")
                    End If
                End If
                If Not IsDBNull(r("DiagDate")) Then
                    sb.AppendLine("<td>" & FLoad.GetDateString(r("DiagDate"), "dd/MM/yyyy") & "</td>")
                Else
                    sb.AppendLine("<td></td>")
                End If
                ' Type is compared after trimming. A value other than IP, OP or DIS appends no
                ' cell, so that row ends up with six cells instead of seven.
                If r("Type").ToString.Trim = "IP" Then
                    sb.AppendLine("<td>IP Diagnosis</td>")
                ElseIf r("Type").ToString.Trim = "OP" Then
                    sb.AppendLine("<td>OP Diagnosis</td>")
                ElseIf r("Type").ToString.Trim = "DIS" Then
                    sb.AppendLine("<td>Discharge Diagnosis</td>")
                End If
                sb.AppendLine("</tr>")
            Next

            ' colspan 7 matches the seven header cells, so the message spans the full table width.
            If (i = 0) Then
                sb.AppendLine("<tr style='cursor:default'>")
                sb.AppendLine("<td colspan='7' style='text-align:left'>No Data Found !</td>")
                sb.AppendLine("</tr>")
            End If

            sb.AppendLine("        </tbody></table>")

            Response.Write(sb.ToString())
        Catch ex As Exception

            FLoad.AddToLogFile(("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl), ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Writes diet groups matching Searchval as InsertDietGroupList links. An empty result still
    ''' writes a list holding a red "No Data Found" item. Errors send ex.Message to the client
    ''' instead of going to the log file.
    ''' </summary>
    Private Sub NS_GetDietGroupList(Optional Searchval As String = "")
        Dim objBLL As New InPatDietBookingBLL
        Dim dt As DataTable = New DataTable()
        Dim sb As New StringBuilder
        Try

            dt = objBLL.GetDietGroupList(Searchval)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each row As DataRow In dt.Rows
                    ' Both the description and the alias are highlighted with the whole search
                    ' value, and the alias shows in grey parentheses. Only the description goes
                    ' through JsArg.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDietGroupList('" & JsArg(row("DGC_DESC")) & "','" & row("DG_CODE") & "');"">" & GenFunction.HighlightWord(row("DGC_DESC").ToString(), Searchval, "") & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(row("DGC_ALIAS").ToString(), Searchval, "") & ")</span></a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub

End Class
