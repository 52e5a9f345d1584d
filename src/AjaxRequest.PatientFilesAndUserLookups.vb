' Answers AJAX requests by writing HTML fragments straight into the page response. One fragment is
' a patient's file table for one folder category; the others are autocomplete lists of
' nursing-station users, procedures, departments and outlets. Each lookup fetches a DataTable from
' a business-layer object and wraps matching search words in "<<"/">>" markers via
' GenFunction.HighlightWord. HighlightMarkup then encodes the text and turns those markers into
' red spans. The raw row values are passed to client-side JavaScript functions through
' JsStringArg. Exceptions are caught and logged with GenFunction.AddToLogFile, and the response
' body is left empty because each method writes only at its end.
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.IO
Imports System.Web
Imports System.Text
Imports Cylaza.Mediware.CAS.Core
Imports System.Data.SqlClient
Imports System.Design
Imports System.Reflection
Imports System.Linq
Imports System.Configuration
Imports SautinSoft

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Ancillary"

    ''' <summary>
    ''' Encodes first so any markup in the data is shown as text; the "&lt;&lt;" and "&gt;&gt;"
    ''' markers survive encoding as "&amp;lt;&amp;lt;" and "&amp;gt;&amp;gt;" and only then become a
    ''' span. For example, "Dr &lt;&lt;Ann&gt;&gt; Lee" comes out as "Dr &lt;span
    ''' style='color:red'&gt;Ann&lt;/span&gt; Lee".
    ''' </summary>
    Private Shared Function HighlightMarkup(ByVal value As String) As String
        Dim encoded As String = HttpUtility.HtmlEncode(value)
        encoded = encoded.Replace("&lt;&lt;", "<span style='color:red'>")
        Return encoded.Replace("&gt;&gt;", "</span>")
    End Function

    ''' <summary>
    ''' Builds a table of one patient's files in the category folder identified by physlno. The file
    ''' rows come from the PT_NO request value, while the folder paths use the patientNo parameter.
    ''' The finished HTML is written in one Response.Write.
    ''' </summary>
    Private Sub PatientFileList(ByVal patientNo As String, ByVal physlno As String)
        Dim objGen As GenFunction = New GenFunction

        Dim Settingdb = New SettingsBLL
        Dim objPTFileDom As PatientFileBLL = New PatientFileBLL
        Dim sbHtml As New StringBuilder
        Dim intSlNo As Integer = 0
        Dim currentURL As String
        Dim StgFolderNm As String
        Dim strURL As String = ""
        Dim strPrmFileFold As String = ""
        Dim strtblid As String = ""
        Dim strFrom As String = ""

        Dim webSettingsDto As New HospitalSettingsDto()
        Dim objPHLBLL = New PhyFileBLL
        Dim strImageFolder As String

        Dim dtblPtFileDetl As DataTable
        Dim dtblImg As DataTable


        ' An empty category number writes a plain message and returns before any lookup or path
        ' building.
        If physlno = "" Then Response.Write("No Category Folder Exists.") : Exit Sub

        ' "From" only chooses the id given to the table: "L" and "R" get their own ids, and
        ' anything else gets the default.
        If Len(Request("From")) > 0 Then
            strFrom = "" & Request("From")
        End If

        ' The folder prefix follows the setting. A missing key gives "PatientDocs/", an empty
        ' value gives no prefix, and any other value gets a trailing slash. With setting "Docs",
        ' patient "P1" and folder name "Lab", currentURL becomes "Docs/P1/Lab".
        StgFolderNm = ConfigurationManager.AppSettings("PatientFileFolder")

        If IsNothing(StgFolderNm) Then
            strPrmFileFold = "PatientDocs/"
        ElseIf String.IsNullOrEmpty(StgFolderNm) Then
            strPrmFileFold = ""
        Else
            strPrmFileFold = StgFolderNm + "/"

        End If
        currentURL = strPrmFileFold & patientNo & "/" & objPHLBLL.GetPhyFolderName(physlno, "Y")
        ' Same path as currentURL but without the configured prefix; it feeds the data-file
        ' attribute.
        strImageFolder = patientNo & "/" & objPHLBLL.GetPhyFolderName(physlno, "Y")

        Try
            webSettingsDto = Settingdb.GetHospitalSettings()


            dtblPtFileDetl = objPTFileDom.Loadfile(Request("PT_NO").Trim(), physlno)
            ' Only the first row's SFC_HTTPPATH is used as the base URL. A DBNull or missing row
            ' leaves strURL empty, and the links then fall back to the hospital setting
            ' WebImagePath.
            dtblImg = objPTFileDom.GetScannedFilePath(patientNo)
            If dtblImg.Rows.Count > 0 Then
                strURL = IIf(IsDBNull(dtblImg.Rows(0).Item("SFC_HTTPPATH")) = True, "", dtblImg.Rows(0).Item("SFC_HTTPPATH"))
            End If
            ' With no file rows nothing is appended, so an empty string is written.
            If dtblPtFileDetl.Rows.Count > 0 Then

                Dim cssClass As String = ""
                If strFrom = "L" Then
                    cssClass = "tblPtFileListLab"
                ElseIf strFrom = "R" Then
                    cssClass = "tblPtFileListRad"
                Else
                    cssClass = "tblPtFileList"
                End If

                sbHtml.AppendLine("        <div id='DivFileList'>")
                ' The chosen cssClass value goes into the table's id attribute, not its class.
                sbHtml.AppendLine("<table border='0' cellspacing='1' cellpadding='4' style='width:100%; float:right;padding-right:0px;padding-left:0px;  padding-bottom: 0px;' class='CommonTable' id='" + cssClass + "'>  ")
                sbHtml.AppendLine("    <thead>")
                sbHtml.AppendLine("      <tr> ")
                sbHtml.AppendLine("        <th style='width:2%'>Sl#</th> ")
                sbHtml.AppendLine("        <th style='text-align: left;'>Name</th> ")
                sbHtml.AppendLine("        <th style='width:5%;'>Type</th>  ")
                sbHtml.AppendLine("        <th style='width:5%;text-align: left;'>Document Date</th>  ")
                sbHtml.AppendLine("      </tr>                ")
                sbHtml.AppendLine("     </thead>              ")
                sbHtml.AppendLine("     <tbody>")


                ' Select with no arguments returns every row of the table.
                For Each dr As DataRow In dtblPtFileDetl.Select

                    intSlNo = intSlNo + 1
                    sbHtml.AppendLine("<tr>")

                    sbHtml.AppendLine("<td style='font-weight:bold;'>" & intSlNo & "</td>")
                    ' The extension is the text after the last dot, trimmed and uppercased;
                    ' "scan.tif" gives "TIF". A name without a dot gives LastIndexOf -1, so the
                    ' whole name is taken as the extension.
                    Dim strExt As String = (dr("FTPFILENAME").Substring(dr("FTPFILENAME").LastIndexOf(".") + 1)).ToUpper().Trim()

                    Dim fileCssClass As String = "divFileDetl"

                    Dim allowedImageTypes() As String
                    Dim ImageTypes As String

                    ' The setting is read for every row. When it is absent, "TIF,TIFF" is used.
                    ' Entries must be listed without spaces because the split pieces are compared
                    ' as they are.
                    If IsNothing(System.Configuration.ConfigurationManager.AppSettings("urlhandlerImgTypes")) Then
                        ImageTypes = "TIF,TIFF"
                    Else
                        ImageTypes = System.Configuration.ConfigurationManager.AppSettings("urlhandlerImgTypes").ToString().ToUpper().Trim()
                    End If

                    allowedImageTypes = ImageTypes.Split(",")

                    Dim FtpFilename As String = CStr(dr("FTPFILENAME"))
                    ' Deferred LINQ query yielding the allowed type equal to this file's
                    ' extension, if any.
                    Dim TIFFViewfileName = From types In allowedImageTypes Where types.Equals(strExt) Select types

                    Dim filepath As String
                    ' With no match, FirstOrDefault gives Nothing. VB string comparison treats
                    ' Nothing as equal to "", so non-image files take the Else branch.
                    If TIFFViewfileName.FirstOrDefault() <> "" Then
                        ' This value is replaced in both branches below.
                        filepath = "exec:IMGVIEWER "
                        If strURL <> "" Then
                            ' Image types become a link whose href is an "exec:IMGVIEWER" command
                            ' followed by the full web path. Clearing fileCssClass removes
                            ' divFileDetl from the surrounding div for these rows only.
                            filepath = "<a class='tifStyle' href='" & HttpUtility.HtmlEncode("exec:IMGVIEWER " & strURL & "/" & currentURL & "/" & Convert.ToString(dr("FTPFILENAME"))) & "'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("FILENAME"))) & "</a>"
                        Else
                            filepath = "<a class='tifStyle' href='" & HttpUtility.HtmlEncode("exec:IMGVIEWER " & webSettingsDto.WebImagePath & "/" & currentURL & "/" & Convert.ToString(dr("FTPFILENAME"))) & "'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("FILENAME"))) & "</a>"
                        End If
                        fileCssClass = ""
                    Else
                        ' Other types show only the encoded display name and keep the divFileDetl
                        ' class.
                        filepath = HttpUtility.HtmlEncode(Convert.ToString(dr("FILENAME")))
                    End If


                    If strURL <> "" Then
                        ' Recomputes the same value already built before the loop.
                        currentURL = strPrmFileFold & patientNo & "/" & objPHLBLL.GetPhyFolderName(physlno, "Y")

                        ' The div's data attributes carry everything the client needs. These are
                        ' the full web URL, the path relative to the patient folder, the file id,
                        ' the patient number and the category number. Every value is HTML-encoded
                        ' for the attribute.
                        sbHtml.AppendLine("<td style='font-weight:bold;white-space:normal;word-break: break-word;max-width:100px;'><div class='" + fileCssClass + "' style='cursor:pointer' data-url='" & HttpUtility.HtmlEncode(strURL & "/" & currentURL & "/" & Convert.ToString(dr("FTPFILENAME"))) & "' data-file='" & HttpUtility.HtmlEncode(strImageFolder & "/" & Convert.ToString(dr("FTPFILENAME"))) & "' data-fileid='" & HttpUtility.HtmlEncode(Convert.ToString(dr("PFILEID"))) & "' data-ptno='" & HttpUtility.HtmlEncode(patientNo) & "' data-physlno='" & HttpUtility.HtmlEncode(physlno) & "' class='ftpfile '>" & filepath & "</div></td>")
                    Else
                        sbHtml.AppendLine("<td style='font-weight:bold;white-space:normal;word-break: break-word;max-width:100px;'><div class='" + fileCssClass + "' style='cursor:pointer' data-url='" & HttpUtility.HtmlEncode(webSettingsDto.WebImagePath & "/" & currentURL & "/" & Convert.ToString(dr("FTPFILENAME"))) & "' data-file='" & HttpUtility.HtmlEncode(strImageFolder & "/" & Convert.ToString(dr("FTPFILENAME"))) & "' data-fileid='" & HttpUtility.HtmlEncode(Convert.ToString(dr("PFILEID"))) & "' data-ptno='" & HttpUtility.HtmlEncode(patientNo) & "' data-physlno='" & HttpUtility.HtmlEncode(physlno) & "' class='ftpfile '>" & filepath & "</div></td>")
                    End If

                    ' strtblid is still empty here, so the style contributes only the cursor.
                    sbHtml.AppendLine("<td style='cursor:text;" & strtblid & "' >" & HttpUtility.HtmlEncode(Convert.ToString(dr("FILETYPE"))) & "</td>")
                    ' A null document date renders an empty cell. Otherwise
                    ' GenFunction.GetDateString formats it as dd/MM/yyyy.
                    If IsDBNull(dr("DOCDATE")) = True Then

                        sbHtml.AppendLine("<td style='cursor:text'></td>")
                    Else
                        sbHtml.AppendLine("<td style='cursor:text'>" & objGen.GetDateString(dr("DOCDATE"), "dd/MM/yyyy") & "</td>")
                    End If

                    sbHtml.AppendLine("</tr>")

                Next

                If intSlNo = 0 Then
                    sbHtml.AppendLine("<tr>")
                    sbHtml.AppendLine("<td colspan='4' style='text-align:center'>No Files Available</td>")
                    sbHtml.AppendLine("</tr>")
                End If

                sbHtml.AppendLine("      </tbody></table>")
                ' A hidden input hidimg with value 1 is emitted together with the table.
                sbHtml.AppendLine("  <input id='hidimg' value='1' type='hidden'  />   </div>")
            End If
            Response.Write(sbHtml.ToString())
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL.
            objGen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

#Region "Nursing Station"

    ''' <summary>
    ''' Lists users matching sFilter. Each entry is a link that calls InsertNSUser with the user
    ''' code, name and login name, plus the ctrlId request value when one is supplied.
    ''' </summary>
    Private Sub NS_GetNSWebUserRightList(ByVal sFilter As String)
        Dim objGen As GenFunction = New GenFunction
        Dim objNurseStation As New NurseStationBLL
        Dim objUsers As DataTable = New DataTable

        Dim SBHtml As New StringBuilder
        Dim text As String = ""
        Dim SelectedVal As String = ""

        ' Any exception leaves the response empty and is logged. Finally still disposes the
        ' table.
        Try

            objUsers = objNurseStation.GetNSWebUserRightList(sFilter)

            ' ctrlId is optional; when empty, the JavaScript call is built with three arguments
            ' instead of four.
            If Not IsNothing(Request("ctrlId")) Then
                SelectedVal = Request("ctrlId")
            End If

            ' With no matching users, no list element is produced and the response is empty.
            If (objUsers.Rows.Count > 0) Then


                SBHtml.AppendLine("<Ul>")

                For Each dr As System.Data.DataRow In objUsers.Rows
                    ' Splitting on single spaces yields empty entries for repeated spaces; "ann
                    ' lee" gives "ann", "" and "lee", and the length check skips the empty one.
                    Dim words As String() = sFilter.Split(New Char() {" "c})
                    'Initialize the searching text into the o/p text
                    text = dr("UsrName").ToString()

                    'for word highclight the searching text in o/p text
                    For count = 0 To words.Count() - 1
                        If words(count).Length > 0 Then
                            ' The "<<{0}>>" format marks each found word so HighlightMarkup can
                            ' colour it after encoding.
                            text = GenFunction.HighlightWord(text, words(count), "<<{0}>>")
                        End If
                    Next

                    ' Encoding happens after highlighting, so the markers are the only markup that
                    ' survives.
                    text = HighlightMarkup(text)

                    If Not String.IsNullOrEmpty(SelectedVal) Then
                        ' The link text is the highlighted name, while the arguments are the raw
                        ' trimmed column values passed through JsStringArg for the single-quoted
                        ' JavaScript literals.
                        SBHtml.AppendLine("<li><a href=""javascript:InsertNSUser('" & JsStringArg(dr("UserCode").ToString().Trim()) & "', '" & JsStringArg(dr("UsrName").ToString().Trim()) & "', '" & JsStringArg(dr("loginUsrName").ToString().Trim()) & "', '" & JsStringArg(SelectedVal) & "');"">" & text & "</a></li>")
                    Else
                        SBHtml.AppendLine("<li><a href=""javascript:InsertNSUser('" & JsStringArg(dr("UserCode").ToString().Trim()) & "', '" & JsStringArg(dr("UsrName").ToString().Trim()) & "', '" & JsStringArg(dr("loginUsrName").ToString().Trim()) & "');"">" & text & "</a></li>")
                    End If
                Next

                SBHtml.AppendLine("</Ul>")
            End If

            Response.Write(SBHtml.ToString())

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            objUsers.Dispose()

        End Try
    End Sub

#End Region


#Region "Charge Details - Procedure"
    ''' <summary>
    ''' Lists procedures whose description matches sFilter, each as a link calling InsertProcedure
    ''' with code and description. The table is loaded before the Try, so a failure in that load is
    ''' not logged here.
    ''' </summary>
    Private Sub CD_GetProcedureList(ByVal sFilter As String)
        Dim objGen As GenFunction = New GenFunction

        Dim objTariff As DataTable = New CareDeskBLL().GetProcedureList(sFilter)

        Dim SBHtml As New StringBuilder
        Dim text As String = ""
        Dim SelectedVal As String = ""

        Try

            If Not IsNothing(Request("ctrlId")) Then
                SelectedVal = Request("ctrlId")
            End If
            ' An empty result produces no list element and an empty response.
            If (objTariff.Rows.Count > 0) Then


                SBHtml.AppendLine("<Ul>")

                For Each dr As System.Data.DataRow In objTariff.Rows
                    Dim words As String() = sFilter.Split(New Char() {" "c})

                    'Initialize the searching text into the o/p text
                    text = dr("pdcdesc").ToString()

                    'for word highclight the searching text in o/p text
                    For count = 0 To words.Count() - 1
                        If words(count).Length > 0 Then
                            text = GenFunction.HighlightWord(text, words(count), "<<{0}>>")
                        End If
                    Next

                    text = HighlightMarkup(text)


                    ' The ctrlId request value is appended as a third argument only when present.
                    If Not String.IsNullOrEmpty(SelectedVal) Then
                        SBHtml.AppendLine("<li><a href=""javascript:InsertProcedure('" & JsStringArg(dr("PdCode").ToString().Trim()) & "', '" & JsStringArg(dr("pdcdesc").ToString().Trim()) & "', '" & JsStringArg(SelectedVal) & "');"">" & text & "</a></li>")
                    Else
                        SBHtml.AppendLine("<li><a href=""javascript:InsertProcedure('" & JsStringArg(dr("PdCode").ToString().Trim()) & "', '" & JsStringArg(dr("pdcdesc").ToString().Trim()) & "');"">" & text & "</a></li>")
                    End If
                Next

                SBHtml.AppendLine("</Ul>")
            End If

            Response.Write(SBHtml.ToString())

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Runs whether or not building the list failed.
            objTariff.Dispose()

        End Try
    End Sub
#End Region


#Region "Laundry"


    ''' <summary>
    ''' Builds a pick list whose source depends on Type. "D" gives departments, "N" and "T" give
    ''' outlets of that type, and "O" gives outlets of types "O" and "C". Codes already listed in
    ''' the comma-separated SelectedIds are left out. Any other Type writes an empty list.
    ''' </summary>
    Private Sub LL_GetDepartmentOutlets(ByVal Type As String, ByVal sFilter As String, ByVal Control As String, ByVal SelectedIds As String)
        Try
            Dim dtblDepartOutlet As DataTable = New DataTable
            Dim SBHtml As New StringBuilder
            Dim Text As String = ""
            Dim dam As LaundryBLL = New LaundryBLL

            ' The list element is opened before any lookup, so an empty or unknown result still
            ' writes "<Ul>" and "</Ul>".
            SBHtml.AppendLine("<Ul>")
            Select Case Type
                Case "D"
                    dtblDepartOutlet = dam.GetDepartments(sFilter, "")
                    ' Turns "A,B" into "A','B" so the row filter reads NOT IN ('A','B'). An empty
                    ' SelectedIds gives NOT IN (''), which excludes only rows with an empty code.
                    ' A Nothing value makes Replace throw, and the catch below logs it.
                    SelectedIds = SelectedIds.Replace(",", "','")

                    ' Only this branch checks for a missing table before reading its rows.
                    If Not IsNothing(dtblDepartOutlet) Then
                        If dtblDepartOutlet.Rows.Count > 0 Then
                            'Filtering Departments based on selected departments.
                            Dim drSearch = dtblDepartOutlet.Select("[DP_CODE] NOT IN ('" + SelectedIds + "')")

                            'Set the searching text
                            Dim words As String() = sFilter.Split(New Char() {" "c})

                            ' Rows already chosen are excluded here, so the highlighting and links
                            ' below cover only the remaining departments.
                            If drSearch.Count > 0 Then
                                For Each dr As System.Data.DataRow In drSearch

                                    text = dr("DPC_DESC").ToString()
                                    'for word highclight the searching text in o/p text
                                    For count = 0 To words.Count() - 1
                                        If words(count).Length > 0 Then
                                            text = GenFunction.HighlightWord(text, words(count), "<<{0}>>")
                                        End If
                                    Next

                                    text = HighlightMarkup(text)

                                    SBHtml.AppendLine("<li><a href=""javascript:InsertDepartments('" & JsStringArg(dr("DP_CODE").ToString().Trim()) & "', '" & JsStringArg(dr("DPC_DESC").ToString().Trim()) & "');"">" & text & "</a></li>")
                                Next
                            End If
                        End If
                    End If
                Case "N"
                    ' The filter is uppercased for the outlet lookup, while highlighting uses
                    ' sFilter as typed.
                    dtblDepartOutlet = New DialysisBLL().GetOutlets(sFilter.ToUpper(), "N")
                    SelectedIds = SelectedIds.Replace(",", "','")
                    If dtblDepartOutlet.Rows.Count > 0 Then

                        'Filtering Departments based on selected departments.
                        Dim drSearch = dtblDepartOutlet.Select("[OU_CODE] NOT IN ('" + SelectedIds + "')")

                        'Set the searching text
                        Dim words As String() = sFilter.Split(New Char() {" "c})

                        If drSearch.Count > 0 Then
                            For Each dr As System.Data.DataRow In drSearch

                                text = dr("OUC_DESC").ToString()
                                'for word highclight the searching text in o/p text
                                For count = 0 To words.Count() - 1
                                    If words(count).Length > 0 Then
                                        text = GenFunction.HighlightWord(text, words(count), "<<{0}>>")
                                    End If
                                Next

                                text = HighlightMarkup(text)
                                ' Nursing-station outlets call InsertNursingStation with the
                                ' outlet code and description.
                                SBHtml.AppendLine("<li><a href=""javascript:InsertNursingStation('" & JsStringArg(dr("OU_CODE").ToString().Trim()) & "', '" & JsStringArg(dr("OUC_DESC").ToString().Trim()) & "');"">" & text & "</a></li>")
                            Next
                        End If

                    End If

                Case "T"
                    dtblDepartOutlet = New DialysisBLL().GetOutlets(sFilter.ToUpper(), "T")
                    SelectedIds = SelectedIds.Replace(",", "','")
                    If dtblDepartOutlet.Rows.Count > 0 Then

                        'Filtering Departments based on selected departments.
                        Dim drSearch = dtblDepartOutlet.Select("[OU_CODE] NOT IN ('" + SelectedIds + "')")

                        'Set the searching text
                        Dim words As String() = sFilter.Split(New Char() {" "c})

                        If drSearch.Count > 0 Then
                            For Each dr As System.Data.DataRow In drSearch

                                text = dr("OUC_DESC").ToString()
                                'for word highclight the searching text in o/p text
                                For count = 0 To words.Count() - 1
                                    If words(count).Length > 0 Then
                                        text = GenFunction.HighlightWord(text, words(count), "<<{0}>>")
                                    End If
                                Next
                                text = HighlightMarkup(text)
                                ' Theatre outlets call InsertTheatre with the same two values.
                                SBHtml.AppendLine("<li><a href=""javascript:InsertTheatre('" & JsStringArg(dr("OU_CODE").ToString().Trim()) & "', '" & JsStringArg(dr("OUC_DESC").ToString().Trim()) & "');"">" & text & "</a></li>")
                            Next
                        End If

                    End If

                Case "O"
                    ' "O,C" is passed as one type argument. Each row's own OUC_TYPE is then sent
                    ' to InsertOtherOutlets so the client knows which of the two types was picked.
                    dtblDepartOutlet = New DialysisBLL().GetOutlets(sFilter.ToUpper(), "O,C")
                    SelectedIds = SelectedIds.Replace(",", "','")
                    If dtblDepartOutlet.Rows.Count > 0 Then

                        'Filtering Departments based on selected departments.
                        Dim drSearch = dtblDepartOutlet.Select("[OU_CODE] NOT IN ('" + SelectedIds + "')")

                        'Set the searching text
                        Dim words As String() = sFilter.Split(New Char() {" "c})

                        If drSearch.Count > 0 Then
                            For Each dr As System.Data.DataRow In drSearch
                                text = dr("OUC_DESC").ToString()
                                'for word highclight the searching text in o/p text
                                For count = 0 To words.Count() - 1
                                    If words(count).Length > 0 Then
                                        text = GenFunction.HighlightWord(text, words(count), "<<{0}>>")
                                    End If
                                Next
                                text = HighlightMarkup(text)
                                SBHtml.AppendLine("<li><a href=""javascript:InsertOtherOutlets('" & JsStringArg(dr("OU_CODE").ToString().Trim()) & "', '" & JsStringArg(dr("OUC_DESC").ToString().Trim()) & "', '" & JsStringArg(dr("OUC_TYPE").ToString().Trim()) & "');"">" & text & "</a></li>")
                            Next
                        End If

                    End If

            End Select
            SBHtml.AppendLine("</Ul>")
            ' The accumulated list is written once, so an exception in any branch leaves the
            ' response empty.
            Response.Write(SBHtml.ToString())
        Catch ex As Exception
            ' GenFunction is created only on the error path, since the normal path does not use
            ' it.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region


End Class
