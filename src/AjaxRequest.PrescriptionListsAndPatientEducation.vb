Imports System.Web.Script.Serialization
Imports System.Resources
Imports System.Globalization
Imports System.Web
Imports System.Web.Services
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.Security
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI
Imports System.Text
Imports RtfToHtml
Imports System.Web.SessionState
Imports System.Net.Mail
Imports System.Web.HttpContext
Imports System.Diagnostics.Eventing.Reader
Imports System.Text.RegularExpressions
Imports System.Threading.Timer


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "UOM List"
    ''' <summary>
    ''' Looks up units of measure that match the search word and writes them as a list of links.
    ''' Each link calls InsertUOM with the unit's alias, code and auto-calculate flag. The visible
    ''' alias has every case-insensitive match of sWord wrapped in a red span. The span holds the
    ''' search word as typed, not the matched text, so sWord "mg" shows alias "MG/KG" as "mg/KG".
    ''' </summary>
    Private Sub EMR_UOMList(sWord As String)
        Dim objBll As New MedicineBLL
        Dim oDt As New DataTable
        Dim sb As New StringBuilder
        Try
            oDt = objBll.GetUOM(sWord)
            ' The list is opened and closed under the same row-count test, so an empty lookup
            ' writes an empty response rather than a "No Data Found" item.
            If oDt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' When the caller passes controlId, it goes to the client as an extra last argument
            ' that names the control to fill. Without it, the client function gets three
            ' arguments.
            If Request("controlId") <> "" Then
                For Each dr As DataRow In oDt.Rows
                    ' Regex.Escape makes the search word match literally, so "." or "(" in it is
                    ' not read as a pattern. In the replacement text, each "$" is doubled so
                    ' Regex.Replace writes it as a plain dollar instead of a group reference.
                    sb.AppendLine("<li><a href=""javascript:InsertUOM('" & ScriptArgument(dr("UNC_ALIAS").ToString()) & "','" & ScriptArgument(dr("UN_CODE").ToString()) & "','" & ScriptArgument(dr("UN_AUTOCALCULATE").ToString()) & "','" & ScriptArgument(Request("controlId")) & "');"">" & System.Text.RegularExpressions.Regex.Replace(dr("UNC_ALIAS").ToString(), System.Text.RegularExpressions.Regex.Escape(sWord), "<span style='color:red'>" & HttpUtility.HtmlEncode(sWord).Replace("$", "$$") & "</span>", System.Text.RegularExpressions.RegexOptions.IgnoreCase) & "</a></li>")
                Next
            Else
                For Each dr As DataRow In oDt.Rows
                    sb.AppendLine("<li><a href=""javascript:InsertUOM('" & ScriptArgument(dr("UNC_ALIAS").ToString()) & "','" & ScriptArgument(dr("UN_CODE").ToString()) & "','" & ScriptArgument(dr("UN_AUTOCALCULATE").ToString()) & "');"">" & System.Text.RegularExpressions.Regex.Replace(dr("UNC_ALIAS").ToString(), System.Text.RegularExpressions.Regex.Escape(sWord), "<span style='color:red'>" & HttpUtility.HtmlEncode(sWord).Replace("$", "$$") & "</span>", System.Text.RegularExpressions.RegexOptions.IgnoreCase) & "</a></li>")
                Next
            End If
            If oDt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            ' The markup goes out only after the whole list is built, so an exception while
            ' building it leaves the response empty.
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            ' Errors are only logged here, and nothing is sent to the client.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Route List"
    ''' <summary>
    ''' Works like the unit lookup, for routes. Matches are highlighted with
    ''' GenFunction.HighlightWord using an empty format, and InsertRoute receives the route
    ''' description and code.
    ''' </summary>
    Private Sub EMR_RouteList(sWord As String)
        Dim objBll As New MedicineBLL
        Dim oDt As New DataTable
        Dim sb As New StringBuilder
        Try
            ' The list open and close tags further down both depend on this table's row count, so
            ' an empty result writes nothing.
            oDt = objBll.GetRoute(sWord)
            If oDt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If Request("controlId") <> "" Then
                For Each dr As DataRow In oDt.Rows
                    ' The route description and code are concatenated into the script call as they
                    ' are, without the ScriptArgument wrapping used for controlId.
                    sb.AppendLine("<li><a href=""javascript:InsertRoute('" & dr("MR_DESC") & "','" & dr("MR_CODE") & "','" & ScriptArgument(Request("controlId")) & "');"">" & GenFunction.HighlightWord(dr("MR_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In oDt.Rows
                    sb.AppendLine("<li><a href=""javascript:InsertRoute('" & dr("MR_DESC") & "','" & dr("MR_CODE") & "');"">" & GenFunction.HighlightWord(dr("MR_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            End If
            If oDt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Fluid Type List"
    ''' <summary>
    ''' Works like the route lookup, for fluid types. InsertFluidType receives the description, the
    ''' code, a control id and the fluid's Rate, in that order.
    ''' </summary>
    Private Sub EMR_FluidTypeList(sWord As String)
        Dim objBll As New MedicineBLL
        Dim oDt As New DataTable
        Dim sb As New StringBuilder
        Try
            oDt = objBll.GetFluidsType(sWord)
            If oDt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If Request("controlId") <> "" Then
                For Each dr As DataRow In oDt.Rows
                    ' Rate is always the fourth argument, so the control id must come before it.
                    sb.AppendLine("<li><a href=""javascript:InsertFluidType('" & dr("FTC_DESC") & "','" & dr("FTN_CODE") & "','" & ScriptArgument(Request("controlId")) & "','" & dr("Rate") & "');"">" & GenFunction.HighlightWord(dr("FTC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In oDt.Rows
                    ' Without controlId, an empty string takes the third place so that Rate still
                    ' arrives as the fourth argument.
                    sb.AppendLine("<li><a href=""javascript:InsertFluidType('" & dr("FTC_DESC") & "','" & dr("FTN_CODE") & "','','" & dr("Rate") & "');"">" & GenFunction.HighlightWord(dr("FTC_DESC").ToString(), sWord, "") & "</a></li>")
                Next

            End If
            If oDt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region


#Region "Remarks List"
    ''' <summary>
    ''' Looks up remarks in the language flag PrescRegLang, which is "N" unless given, and lists
    ''' them as InsertRemark links.
    ''' </summary>
    Private Sub EMR_RemarksList(sWord As String, Optional PrescRegLang As String = "N")
        Dim objBll As New MedicineBLL
        Dim oDt As New DataTable
        Dim sb As New StringBuilder
        Try
            oDt = objBll.GetRemarks(sWord, PrescRegLang)
            If oDt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If Request("controlId") <> "" Then
                For Each dr As DataRow In oDt.Rows
                    ' pre-wrap keeps the line breaks and spacing inside long remark texts. The
                    ' 225px cap makes them wrap instead of widening the dropdown.
                    sb.AppendLine("<li style='white-space:pre-wrap;max-width:225px;'><a href=""javascript:InsertRemark('" & ScriptArgument(dr("RMC_DESC").ToString()) & "','" & ScriptArgument(dr("RM_CODE").ToString()) & "','" & ScriptArgument(Request("controlId")) & "');"">" & GenFunction.HighlightWord(dr("RMC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In oDt.Rows
                    sb.AppendLine("<li style='white-space:pre-wrap;max-width:225px;'><a href=""javascript:InsertRemark('" & ScriptArgument(dr("RMC_DESC").ToString()) & "','" & ScriptArgument(dr("RM_CODE").ToString()) & "');"">" & GenFunction.HighlightWord(dr("RMC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            End If
            If oDt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Patient Education Docs list"
    ''' <summary>
    ''' Builds one card per patient-education document, with a table of that document's files. It
    ''' uses a control break on DocSlNo: a new card starts whenever the value changes from the
    ''' previous row. Rows of one document must therefore arrive next to each other, or that
    ''' document is split into several cards.
    ''' </summary>
    Private Sub EMR_PatientEducation(DoCode As String, ShareType As PatEducationDto.ShareTypes, Optional FileType As FilesDto.FileTypes = 0, Optional Filter As String = "")
        Dim objBll As New PatEducationBLL
        Dim oDt As New DataTable
        Dim sb As New StringBuilder
        Dim Settings As New SettingsBLL
        Dim HospitalDetails As New HospitalSettingsDto
        Dim iDocSlNo As Long = 0
        Dim iCount As Integer = 0
        Dim sDocDescription As String = ""
        Dim sFileDesc As String = ""
        Dim sDocTitle As String = ""
        Dim sFileSlno As String = ""
        Dim sFileType As String = ""
        Dim sDocType As String = ""
        Dim sUrlPath As String = ""
        Dim sFileName As String = ""
        Dim sFileIcon As String = ""
        Dim sEditDocDisable As String = ""
        Dim sDocDoCode As String = ""
        Dim sPrevDocDoCode As String = ""
        Try
            ' A FileType of zero or less is sent as 0 to the lookup.
            If FileType > 0 Then
                oDt = objBll.LoadDocuments(DoCode, ShareType, Filter, FileType, 0, "", 0)
            Else
                oDt = objBll.LoadDocuments(DoCode, ShareType, Filter, 0, 0, "", 0)
            End If
            ' The hospital settings supply WebImagePath, which is the base for the URLs of
            ' uploaded files.
            HospitalDetails = Settings.GetHospitalSettings()
            For Each dr As DataRow In oDt.Rows
                sDocTitle = dr("Subject") & ""
                sDocDescription = dr("Description") & ""
                sFileDesc = dr("FileDescription") & ""
                sFileSlno = dr("FileSlno") & ""
                sFileType = dr("FileType") & ""
                sDocType = dr("DocType") & ""
                sDocDoCode = dr("DoCode") & ""
                ' Uploaded files are served from the PatientEducation folder under the web image
                ' path. Any other document type uses the row's EmbedLink as the URL unchanged.
                If sDocType = "File" Then
                    sFileName = dr("FileName") & ""
                    sUrlPath = HospitalDetails.WebImagePath & "/PatientEducation/" & sFileName
                Else
                    sFileName = dr("EmbedLink") & ""
                    sUrlPath = sFileName
                End If

                ' iDocSlNo starts at 0, so the first row opens a card without closing one. This
                ' assumes no real document has DocSlNo 0.
                If iDocSlNo <> dr("DocSlNo") Then
                    If iDocSlNo <> 0 Then
                        sb.AppendLine("</table>")
                        sb.AppendLine("</div>")
                        sb.AppendLine("<div class='PeToolBar'>")
                        sb.AppendLine("<div style='float:left; padding:2px;'>")
                        ' The toolbar being closed belongs to the previous document, so its author
                        ' is taken from sPrevDocDoCode. The edit icon appears only when that
                        ' author is the requesting doctor.
                        If sPrevDocDoCode = DoCode Then
                            sb.AppendLine("<img src='../img/edit.png' class='EditDoc' data-id='" & iDocSlNo & "' border='0' title='Edit Document'/>")
                        End If
                        sb.AppendLine("</div>")
                        sb.AppendLine("<div style='float:right; padding:2px;'>")
                        sb.AppendLine("<img src='../img/maximize16.png' border='0' class='DocMaximize' title='Maximize View'/>")
                        sb.AppendLine("</div>")
                        sb.AppendLine("</div>")
                        sb.AppendLine("</div>")
                    End If
                    ' Numbering restarts for each card. For example, two files in document 7 and
                    ' one in document 9 are numbered 1, 2 and then 1.
                    iCount = 0
                    sb.AppendLine("<div class='EduDocArea LGShadow'>")
                    sb.AppendLine("   <h1>" & HttpUtility.HtmlEncode(sDocTitle) & "</h1>")
                    ' The author name is shown in proper case. The date uses the invariant
                    ' culture, so month abbreviations stay in English whatever the server culture
                    ' is.
                    sb.AppendLine("   <div class='EduDocUserInfo'>By Dr." & StrConv(dr("DoctorName"), VbStrConv.ProperCase) & " on " & CDate(dr("CreatedDate")).ToString("dd MMM yy", System.Globalization.CultureInfo.InvariantCulture) & "</div>")
                    sb.AppendLine("   <div class='EduDocContent'>")
                    ' The description is inserted without encoding, so any markup stored in it is
                    ' rendered, unlike the encoded title above.
                    sb.AppendLine("   <article style='width: 100%;'>" & sDocDescription & "</article>")
                    sb.AppendLine("   <table style='width:100%' class='CommonTable' cellpadding='0' cellspacing='0'><thead><tr class=''>")
                    sb.AppendLine("   <th style='width:5%;text-align:left'>Sl#</th>")
                    sb.AppendLine("   <th style='width:85%;text-align:left'>Description</th>")
                    sb.AppendLine("   <th style='width:5%;'></th>")
                    sb.AppendLine("   <th style='width:5%;'></th></tr></thead><tbody>")

                End If
                ' A document with no files still gets its card and table header, but an empty
                ' FileSlno adds no row.
                If sFileSlno <> "" Then
                    iCount = iCount + 1
                    sb.AppendLine("   <tr>")
                    sb.AppendLine("   <td style='text-align:left'>" & iCount & "</td>")
                    ' Files of type "File" show their stored description. Other types show
                    ' sFileName, which for non-file documents is the embed link.
                    If sFileType = "File" Then
                        sb.AppendLine("   <td style='text-align:left;white-space: initial;word-break: break-all;'>" & sFileDesc & "</td>")
                    Else
                        sb.AppendLine("   <td style='text-align:left;white-space: initial;word-break: break-all;'>" & sFileName & "</td>")
                    End If

                    ' Each file type has its own icon. An unknown type gives an empty name, so the
                    ' image source points at the img folder itself.
                    Select Case sFileType
                        Case "Image"
                            sFileIcon = "Image16.png"
                        Case "Video"
                            sFileIcon = "Video16.png"
                        Case "Audio"
                            sFileIcon = "Audio16.png"
                        Case "PDF"
                            sFileIcon = "Pdf16.png"
                        Case "Documents"
                            sFileIcon = "Word16.png"
                        Case "Presentations"
                            sFileIcon = "Presentation16.png"
                        Case "Flash"
                            sFileIcon = "Flash16.png"
                        Case Else
                            sFileIcon = ""
                    End Select
                    sb.AppendLine("   <td><img src='../img/" & sFileIcon & "' border='0' style='height: 18px;margin-top:  0px;padding: 0px;vertical-align: middle;' Title='" & sFileType & "'/></td>")
                    If sFileType = "File" Then
                        sEditDocDisable = ""
                    Else
                        sEditDocDisable = ""
                    End If
                    ' The client's view handler reads the HTML-encoded data-mode and data-url
                    ' attributes to decide how to open the file.
                    sb.AppendLine("   <td><img src='../img/Eye16.png' border='0' class='NewButton imgDocView' data-mode='" & HttpUtility.HtmlEncode(sDocType) & "' data-url='" & HttpUtility.HtmlEncode(sUrlPath) & "' title='Click to View'/></td></tr>")

                End If
                ' Both values are kept after each row, so the next row can detect a change of
                ' document and knows who wrote the one being closed.
                iDocSlNo = dr("DocSlNo")
                sPrevDocDoCode = sDocDoCode
            Next
            ' The last card is closed after the loop. Here sDocDoCode still holds the author of
            ' the final row, so the edit test matches the in-loop one. With no rows, iDocSlNo
            ' stays 0 and the response is empty.
            If iDocSlNo <> 0 Then
                sb.AppendLine("</tbody></table>")
                sb.AppendLine("</div>")
                sb.AppendLine("<div class='PeToolBar'>")
                sb.AppendLine("<div style='float:left; padding:2px;'>")
                If sDocDoCode = DoCode Then
                    sb.AppendLine("<img src='../img/edit.png' class='EditDoc' border='0' data-id='" & iDocSlNo & "' title='Edit Document'/>")
                End If
                sb.AppendLine("</div>")
                sb.AppendLine("<div style='float:right; padding:2px;'>")
                sb.AppendLine("<img src='../img/maximize16.png' border='0' title='Maximize View' class='DocMaximize'/>")
                sb.AppendLine("</div>")
                sb.AppendLine("</div>")
                sb.AppendLine("</div>")
            End If
            If sb.ToString = "" Then
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim GenFun As New GenFunction
            ' Failures are only logged, so the client receives nothing.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
