Imports System.Web.Script.Serialization
Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.Script.Services
Imports System.Web.Services

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Writes the HTML table of a patient's stored files. An empty hidphyslno lists every category
    ''' and adds a category column; CallFrom=DS reads the discharge-summary store, and Type=Report
    ''' hides the size, type, description and select columns.
    ''' </summary>
    Private Sub PatientFile(ByVal patientNo As String, ByVal hidphyslno As String)
        Dim objSettingsBLL As New SettingsBLL
        Dim ObjPatientFileBll As New PatientFileBLL
        Dim objDSBll As New DischargeSummaryBLL
        Dim FileDt As DataTable
        Dim objgen As New GenFunction
        Dim CheckImage As DataTable
        Dim sb As New StringBuilder
        Dim objHospitalSettings As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim objPhysicianBll As New PhyFileBLL

        Dim PatFolName As String
        Dim DSFolName As String = ""
        Dim createDiv As String = ""
        Dim hidDisplay As String = ""
        ' hidphyslno is overwritten inside the row loop, so hideActions keeps whether it was empty
        ' on entry and lets each row reset it.
        Dim hideActions = False
        If hidphyslno = "" Then
            hideActions = True
        End If
        If Request("Type") = "Report" Then
            hidDisplay = "display:none;"
        End If
        'Get path folder from configuration
        Dim strFolderPath As String = ConfigurationManager.AppSettings("PatientFileFolder")

        ' Folder rule: a missing PatientFileFolder setting uses the built-in default, an empty one
        ' means no prefix, and any other value gets a trailing "/". For example, "Docs" with PT_NO
        ' P1 gives "Docs/P1/" for discharge files.
        If Request("CallFrom") = "DS" Then

            If IsNothing(strFolderPath) Then
                'Set default folder
                strFolderPath = "DischargeSummaryFiles/"
            ElseIf String.IsNullOrEmpty(strFolderPath) Then
                strFolderPath = ""
            Else
                strFolderPath = strFolderPath & "/"
            End If
            PatFolName = strFolderPath & Request("PT_NO") & "/"
            DSFolName = patientNo & "/"
        Else

            If IsNothing(strFolderPath) Then
                'Set default folder
                strFolderPath = "PatientDocs/"
            ElseIf String.IsNullOrEmpty(strFolderPath) Then
                strFolderPath = ""
            Else
                strFolderPath = strFolderPath & "/"
            End If
            ' With a category given, both folder paths end in that category's folder name. Without
            ' one, PatFolName is set per row inside the loop.
            If hidphyslno <> "" Then
                PatFolName = strFolderPath & patientNo & "/" & objPhysicianBll.GetPhyFolderName(hidphyslno, "Y")
                DSFolName = patientNo & "/" & objPhysicianBll.GetPhyFolderName(hidphyslno, "Y")
            End If
        End If
        Try
            objHospitalSettings = objSettingsBLL.GetHospitalSettings()
            If Request("CallFrom") = "DS" Then
                ' Discharge files are loaded by patient and dsslno, and other files by patient and
                ' category. If a request value is missing, Trim fails and control goes to the
                ' Catch, which writes nothing.
                FileDt = objDSBll.Loadfile(Request("PT_NO").Trim(), Request("dsslno").Trim())
            Else
                FileDt = ObjPatientFileBll.Loadfile(Request("PT_NO").Trim(), hidphyslno)
            End If
            Dim lMenuBll As New MenuBLL
            Dim lMenuDt As New DataTable
            ' Delete rights come from the user's menu data: the column appears only if a menu row
            ' with the PTFILEDELRIGHT id exists, or, below, if the user name is one of two fixed
            ' names.
            lMenuDt = lMenuBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "WE", "S", "")
            Dim sDeleteFile As String = "N"
            If lMenuDt.Rows.Count > 0 Then
                Dim plRow = lMenuDt.Select("CMENU_UNIQUEID='PTFILEDELRIGHT'")
                If plRow.Count > 0 Then
                    sDeleteFile = "Y"
                End If
            End If
            'Get original FTP Path

            CheckImage = ObjPatientFileBll.GetScannedFilePath(patientNo)

            If CheckImage.Rows.Count > 0 Then
                ' A non-null SFC_HTTPPATH in the first row becomes the base URL for file links;
                ' otherwise createDiv stays "" and links use WebImagePath.
                createDiv = IIf(IsDBNull(CheckImage.Rows(0).Item("SFC_HTTPPATH")), "", CheckImage.Rows(0).Item("SFC_HTTPPATH"))
            End If

            ' No files means nothing is written, not even the table header.
            If FileDt.Rows.Count > 0 Then
                sb.AppendLine("        <div id='DivFileList'>")
                sb.AppendLine("<table border='0' cellspacing='0' cellpadding='0' style='width:100%;' class='CommonTable' id='tblFileList'>  ")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr> ")
                sb.AppendLine("        <th style='width:2%'>Sl#</th> ")
                If hidphyslno = "" Then
                    sb.AppendLine("        <th style='text-align: left;width:20%'>File category</th> ")
                    sb.AppendLine("        <th style='text-align: left;width:33%'>Name</th> ")
                Else
                    sb.AppendLine("        <th style='text-align: left;width:53%'>Name</th> ")
                End If
                sb.AppendLine("        <th style='" & hidDisplay & ";text-align: left;width:2%'>Size</th>")
                sb.AppendLine("        <th style='" & hidDisplay & ";width:2%'>Type</th>  ")
                sb.AppendLine("        <th style='text-align: left;width:10%'>Document Date</th>  ")
                sb.AppendLine("        <th style='" & hidDisplay & ";width:20%'>Description</th>  ")
                sb.AppendLine("        <th style='text-align: left;width:10%'>Uploaded Time</th>  ")
                sb.AppendLine("        <th style='width:2%;text-align:left;" & hidDisplay & "'><input type='checkbox' id='chkAll' /><label for='chkAll' style='margin-left: 3px;cursor:pointer;'>Select</label></th>  ")
                If Session("UserName").ToString.Trim.ToUpper = "DSOFT" Or Session("UserName").ToString.Trim.ToUpper = "SUPERVISOR" Or sDeleteFile = "Y" Then
                    sb.AppendLine("        <th style='width:1%'></th>  ")
                End If
                sb.AppendLine("      </tr>                ")
                sb.AppendLine("     </thead>              ")
                sb.AppendLine("     <tbody>")
                Dim isOnce As Boolean = False
                Dim slVal As Integer = 0
                For Each dtFile As DataRow In FileDt.Rows
                    Dim ftpFileName As String
                    Dim strImgtypes As String
                    Dim FileCategory As String = ""
                    ' When the call asked for all categories, hidphyslno is cleared on every row
                    ' so each row's own PHYSLNO picks its folder. isOnce then adds the category
                    ' cell that matches the extra header column.
                    If hideActions Then
                        hidphyslno = ""
                    End If

                    If hidphyslno = "" Then
                        hidphyslno = dtFile("PHYSLNO") & ""
                        isOnce = True
                        FileCategory = objPhysicianBll.GetPhyFolderName(Val(hidphyslno), "Y")
                        PatFolName = strFolderPath & patientNo & "/" & FileCategory
                        DSFolName = patientNo & "/" & FileCategory
                    End If

                    slVal = slVal + 1
                    sb.AppendLine("<tr>")

                    sb.AppendLine("<td style='font-weight:bold;'>" & slVal & "</td>")
                    If isOnce = True Then
                        sb.AppendLine("<td style='font-weight:bold;'>" & dtFile("PHY_DESC") & "</td>")
                    End If
                    ' ftpFileName actually holds the upper-cased extension: "scan01.tif" gives
                    ' "TIF". A name without a dot gives LastIndexOf -1, so the substring starts at
                    ' 0 and keeps the whole name.
                    ftpFileName = dtFile("FTPFILENAME").Substring(dtFile("FTPFILENAME").LastIndexOf(".") + 1).ToUpper.Trim
                    Dim sfilenterstyle As String = "ftpfile"
                    ' The image-viewer types come from urlhandlerImgTypes when that setting
                    ' exists; otherwise TIF and TIFF are used.
                    If IsNothing(ConfigurationManager.AppSettings("urlhandlerImgTypes")) Then
                        strImgtypes = "TIF,TIFF"
                    Else
                        strImgtypes = ConfigurationManager.AppSettings("urlhandlerImgTypes").ToString.ToUpper.Trim
                    End If
                    Dim aImgtypes() As String = strImgtypes.Split(",")
                    ' A type matches when a configured entry contains the extension as text, e.g.
                    ' "TIF" is found in the list "TIF,TIFF".
                    Dim query0 = From x In aImgtypes _
                                Where x.Contains(ftpFileName) _
                                Select x

                    Dim strImagVal As String
                    ' FirstOrDefault gives Nothing when there is no match, and VB string
                    ' comparison treats Nothing as equal to "", so those files take the plain-name
                    ' branch.
                    strImagVal = query0.FirstOrDefault
                    Dim displayfile As String
                    If strImagVal <> "" Then
                        displayfile = "exec:IMGVIEWER "
                        ' Viewer-handled types become an exec:IMGVIEWER link under createDiv when
                        ' it is set, otherwise under WebImagePath. sfilenterstyle is then cleared,
                        ' so the surrounding div loses the ftpfile class while the anchor keeps
                        ' it.
                        If createDiv <> "" Then

                            displayfile = "<a class='tifStyle " & sfilenterstyle & "' href='exec:IMGVIEWER " & createDiv & "/" & PatFolName & "/" & dtFile("FTPFILENAME") & "'>" & HtmlText(dtFile("FILENAME")) & "</a>"

                        Else
                            displayfile = "<a class='tifStyle " & sfilenterstyle & "' href='exec:IMGVIEWER " & objHospitalSettings.WebImagePath & "/" & PatFolName & "/" & dtFile("FTPFILENAME") & "'>" & HtmlText(dtFile("FILENAME")) & "</a>"
                        End If

                        sfilenterstyle = ""
                    Else

                        displayfile = HtmlText(dtFile("FILENAME"))
                    End If

                    ' On the createDiv path, PatFolName is recomputed from hidphyslno, which on
                    ' all-category calls is the current row's category.
                    If (createDiv <> "") Then
                        PatFolName = strFolderPath & patientNo & "/" & objPhysicianBll.GetPhyFolderName(hidphyslno, "Y")
                        ' The data-* attributes give client scripts the full URL, the
                        ' store-relative path, the file id, the patient, the category and the
                        ' display name for opening or deleting the file.
                        sb.AppendLine("<td style='font-weight:bold;white-space:normal;word-break: break-word;'><div style='cursor:pointer' data-url='" & createDiv & "/" & PatFolName & "/" & dtFile("FTPFILENAME") & "' ")
                        sb.AppendLine(" data-file='" & DSFolName & "/" & dtFile("FTPFILENAME") & "' data-fileid='" & dtFile("PFILEID") & "' data-ptno='" & patientNo & "' data-physlno='" & hidphyslno & "' ")
                        sb.AppendLine(" data-filename='" & IIf(displayfile = "", dtFile("FILENAME"), displayfile) & "' data-category='" & HtmlText(dtFile("PHY_DESC")) & "' class='" & sfilenterstyle & " '>" & IIf(displayfile = "", dtFile("FILENAME"), displayfile) & "</div></td>")
                    Else
                        sb.AppendLine("<td style='font-weight:bold;white-space:normal;word-break: break-word;'><div style='cursor:pointer' data-url='" & objHospitalSettings.WebImagePath & "/" & PatFolName & "/" & dtFile("FTPFILENAME") & "' ")
                        sb.AppendLine(" data-file='" & DSFolName & "/" & dtFile("FTPFILENAME") & "' data-fileid='" & dtFile("PFILEID") & "' data-ptno='" & patientNo & "' ")
                        sb.AppendLine(" data-physlno='" & hidphyslno & "' data-filename='" & IIf(displayfile = "", dtFile("FILENAME"), displayfile) & "' data-category='" & HtmlText(dtFile("PHY_DESC")) & "' class='" & sfilenterstyle & " '>" & IIf(displayfile = "", dtFile("FILENAME"), displayfile) & "</div></td>")
                    End If
                    sb.AppendLine("<td style='cursor:text;" & hidDisplay & "' >" & dtFile("FILESIZE") & " KB</td>")
                    sb.AppendLine("<td style='cursor:text;" & hidDisplay & "' >" & dtFile("FILETYPE") & "</td>")
                    ' Null document and upload dates give empty cells; otherwise they are shown
                    ' day first, with the upload time in 12-hour form.
                    If IsDBNull(dtFile("DOCDATE")) Then
                        sb.AppendLine("<td style='cursor:text'></td>")
                    Else
                        sb.AppendLine("<td style='cursor:text'>" & objgen.GetDateString(CDate(dtFile("DOCDATE")), "dd/MM/yyyy") & "</td>")
                    End If
                    sb.AppendLine("<td style='cursor:text;white-space:normal;word-break: break-word;" & hidDisplay & "'>" & HtmlText(dtFile("DESCRIPTION")) & "</td>")
                    If IsDBNull(dtFile("EDITDATE")) Then

                        sb.AppendLine("<td style='cursor:text' wrap ></td>")
                    Else
                        sb.AppendLine("<td style='cursor:text;'>" & objgen.GetDateString(CDate(dtFile("EDITDATE")), "dd/MM/yyyy hh:mm tt") & "</td>")
                    End If
                    sb.AppendLine("<td style='cursor:text;text-align:left;" & hidDisplay & "'>")
                    ' Only files whose FILETYPE is IMAGE get a print checkbox, whose value is the
                    ' file id.
                    If dtFile("FILETYPE").ToString.ToUpper = "IMAGE" Then
                        sb.AppendLine("<input type='checkbox' id='imgCheck' title='Click to Print Image' value='" & dtFile("PFILEID") & "' />")
                    End If
                    sb.AppendLine("</td>")
                    ' This uses the same condition as the header, so the delete cell appears
                    ' exactly when the header has a column for it and the column counts stay
                    ' equal.
                    If Session("UserName").ToString.Trim.ToUpper = "DSOFT" Or Session("UserName").ToString.Trim.ToUpper = "SUPERVISOR" Or sDeleteFile = "Y" Then

                        sb.AppendLine("        <td><img src='../Img/Clear.png' class='btnRemoveFile NewButton' style='height:16px;margin-top:0px;padding:2px;' title='Delete File'> </td>  ")
                    End If

                    sb.AppendLine("</tr>")

                Next
                If slVal = 0 Then
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td colspan='4' style='text-align:center'>No Files Available</td>")
                    sb.AppendLine("</tr>")
                End If

                sb.AppendLine("      </tbody></table>")
                ' The hidden hidimg input is emitted together with every non-empty file table.
                sb.AppendLine("  <input id='hidimg' value='1' type='hidden'  />   </div>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            objgen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Searches doctors whose name contains sWord, narrowed by the request's DoCode, dpcode and
    ''' Callfrom values, and writes InsertDoctor links sorted by name. ReqDocCode is left out of the
    ''' list, and each link also reports whether the doctor has any phone number.
    ''' </summary>
    Private Sub EMR_DoctorList(ByVal sWord As String, Optional ByVal ReqDocCode As String = "", Optional ByVal VstType As String = "", Optional ByVal Favourite As String = "N")
        Dim objdocbll As New DoctorBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            Dim lWhere As String
            ' A DoCode in the request limits the search to active doctors with the same specialty
            ' as that doctor, through a subquery on DOCTOR; the dpcode filter applies only when
            ' DoCode is absent.
            If Request("DoCode") <> "" Then
                lWhere = " DOC_NAME like '%" + sWord.ToUpper.Replace("'", "''") + "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim.Replace("'", "''") & "')"
                lWhere = lWhere + " AND A.doc_status='Y'"
            Else
                lWhere = " DOC_NAME like '%" + sWord.ToUpper.Replace("'", "''") + "%' "
                If Not String.IsNullOrEmpty(Request("dpcode")) Then
                    lWhere = lWhere + " AND d.dp_code='" + Request("dpcode").Replace("'", "''") + "' "
                End If
                lWhere = lWhere + " AND A.doc_status='Y'"
            End If
            ' Callfrom values PB, BE and OPC each drop doctors with DOC_BLOCKBILL not 'N'; BE also
            ' caps the result at 50 rows through ROWNUM.
            If Not IsNothing(Request("Callfrom")) Then
                If Request("Callfrom") = "PB" Then
                    lWhere = lWhere + " AND A.DOC_BLOCKBILL = 'N' "
                End If
            End If
            If Not IsNothing(Request("Callfrom")) Then
                If Request("Callfrom") = "BE" Then
                    lWhere = lWhere + " AND A.DOC_BLOCKBILL = 'N' "
                    lWhere = lWhere + " AND ROWNUM <= 50 "
                End If
            End If
            If Not IsNothing(Request("Callfrom")) Then
                If Request("Callfrom") = "OPC" Then
                    lWhere = lWhere + " AND A.DOC_BLOCKBILL = 'N' "
                End If
            End If
            ' VstType is passed only when given; otherwise GetDatatable's own default for that
            ' parameter applies.
            If VstType <> "" Then
                dt = objdocbll.GetDatatable(lWhere, Session("HoCode"), VstType, Favourite)
            Else
                dt = objdocbll.GetDatatable(lWhere, Session("HoCode"), , Favourite)
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            Dim DisPhy As String = "N"
            If Request("ctrlId") <> "" Then
                ' Rows whose code equals ReqDocCode are dropped and the rest are sorted by name;
                ' with the default empty ReqDocCode only rows with an empty DoCode are dropped.
                For Each dr As DataRow In dt.Select("DoCode <>'" & ReqDocCode & "'", "DocName")
                    ' DisPhy is "Y" when either the phone or the mobile number is present and "N"
                    ' only when both are null; it is the last InsertDoctor argument.
                    If Not IsDBNull(dr.Item("DocPhone")) Or Not IsDBNull(dr.Item("DocMobile")) Then
                        DisPhy = "Y"
                    Else
                        DisPhy = "N"
                    End If

                    ' Apostrophes in the name are backslash-escaped so the name stays inside its
                    ' single-quoted JavaScript argument; the control id goes through
                    ' JavaScriptStringEncode.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr.Item("DocName").ToString.Replace("'", "\'") & "','" & HttpUtility.JavaScriptStringEncode(Request("ctrlId")) & "','" & dr.Item("DoCode") & "','" + DisPhy + "');"">" + GenFunction.HighlightWord(dr.Item("DocName").ToString, sWord, "") + "</a></li>")
                Next
            Else
                For Each dr As DataRow In dt.Select("DoCode <>'" & ReqDocCode & "'", "DocName")
                    If Not IsDBNull(dr.Item("DocPhone")) Or Not IsDBNull(dr.Item("DocMobile")) Then
                        DisPhy = "Y"
                    Else
                        DisPhy = "N"
                    End If

                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr.Item("DocName").ToString.Replace("'", "\'") & "','" & dr.Item("DoCode") & "','" + DisPhy + "');"">" + GenFunction.HighlightWord(dr.Item("DocName").ToString, sWord, "") + "</a></li>")
                Next
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objgen As New GenFunction
            objgen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
