Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Script.Serialization
Imports System.Data
Imports System.Web
Imports System.Globalization

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "OP Module"
#Region "Salution"

    Public Sub OP_RPSalutation(ByVal seachval As String, ByVal orderby As String)
        Dim objOpBill As New OPBillBLL
        Dim dtTemp As New DataTable()
        Dim sb As New System.Text.StringBuilder()
        Dim sWhere As String
        Try
            ' The search text is upper-cased and single quotes are doubled, so it fits inside the
            ' quoted LIKE literal. This matches aliases containing the text anywhere.
            sWhere = "   and UPPER(SALUTATION.SAC_ALIAS) like '%" & seachval.ToUpper.Replace("'", "''") & "%'"
            If orderby = "Rank" Then
                ' "Rank" is turned into an ORDER BY clause; any other value is passed on to
                ' GetRPSalutation unchanged. A null or zero SAN_ORDER sorts as 99999, after every
                ' ranked entry. For example, orders 2, 0, null, 1 sort as 1, 2, then the zero and
                ' null entries by alias.
                orderby = " ORDER BY DECODE(NVL(SALUTATION.SAN_ORDER,99999),0,99999,SAN_ORDER),SAC_ALIAS  ASC "
            End If
            dtTemp = objOpBill.GetRPSalutation(sWhere, orderby)

            ' The list tags wrap only a non-empty result, so no matches produce an empty response.
            If dtTemp.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each rRow As DataRow In dtTemp.Rows
                ' Apostrophes in the alias are backslash-escaped for the JavaScript string in
                ' onclick. The displayed text goes through HighlightWord with the search value.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSalutation('" & rRow("SAC_ALIAS").ToString.Replace("'", "\'") & "','" & rRow("SA_CODE") & "');"">" & GenFunction.HighlightWord(rRow("SAC_ALIAS").ToString, seachval, "") & "</a></li>")
            Next
            If dtTemp.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFunc As New GenFunction
            objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region
#End Region

#Region "EMR Admission History Template"
    Private Sub EMR_AdmissionHistoryTemplate(ByVal sWord As String)
        Dim objBLL As New Cylaza.Mediware.CAS.Domain.OpConsultBLL
        Dim dtTemplate As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try

            dtTemplate = objBLL.GetAdmissionHistoryTemplate(sWord)
            If dtTemplate.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dRow As DataRow In dtTemplate.Rows
                ' Five template fields are each passed through JsArg as quoted arguments to
                ' InsertTemplate. Only the template name is shown, highlighted against the search
                ' word.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTemplate('" & JsArg(dRow("ADMHIST_NAME")) & "','" & JsArg(dRow("ADMHIST_ISOLATION")) & "','" & JsArg(dRow("ADMHIST_VITALSIGNS")) & "','" & JsArg(dRow("ADMHIST_DIET")) & "','" & JsArg(dRow("ADMHIST_ACTIVITY")) & "');"">" & HighlightedText(dRow("ADMHIST_NAME"), sWord) & "</a></li>")
            Next
            If dtTemplate.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFunc As New GenFunction
            objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
#Region "EMR Anasthesia Airway"
    Private Sub EMR_AnasthesiaAirway(ByVal sWord As String)
        Dim objAnasBLL As New Cylaza.Mediware.CAS.Domain.OperationNotesBLL
        Dim dtAnaAirway As New DataTable
        Dim sb As New System.Text.StringBuilder

        Try
            dtAnaAirway = objAnasBLL.GetAnasthesiaAirwayMast(sWord)
            If dtAnaAirway.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each rRow As DataRow In dtAnaAirway.Rows
                ' The code goes into the onclick call without JsArg, while the description is
                ' passed through JsArg. The visible text is the highlighted description.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAirway('" & rRow("Ai_CODE") & "','" & JsArg(rRow("Ai_DESC")) & "');"">" & HighlightedText(rRow("Ai_DESC"), sWord) & "</a></li>")
            Next

            If dtAnaAirway.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFunc As New GenFunction
            objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "EMR Anasthesia IV Access"
    Private Sub EMR_AnasthesiaIVAccess(ByVal sWord As String)
        Dim objAnasBLL As New Cylaza.Mediware.CAS.Domain.OperationNotesBLL
        Dim dtAnaIVAccess As New DataTable
        Dim sb As New System.Text.StringBuilder

        Try
            dtAnaIVAccess = objAnasBLL.GetAnasthesiaIVAccessMast(sWord)
            If dtAnaIVAccess.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each rRow As DataRow In dtAnaIVAccess.Rows
                ' The same pattern as the airway list is used here: a raw IV_CODE and a JsArg
                ' description are handed to InsertIVAccess.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertIVAccess('" & rRow("IV_CODE") & "','" & JsArg(rRow("IV_DESC")) & "');"">" & HighlightedText(rRow("IV_DESC"), sWord) & "</a></li>")
            Next

            If dtAnaIVAccess.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFunc As New GenFunction
            objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "EMR Anasthesia Regional Tech"
    Private Sub EMR_AnasthesiaRegional(ByVal sWord As String, ByVal sType As String)
        Dim objAnasBLL As New Cylaza.Mediware.CAS.Domain.OperationNotesBLL
        Dim dtAnaRegional As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            ' One lookup serves both lists. sType only selects which client-side function the
            ' entries call.
            dtAnaRegional = objAnasBLL.GetAnasthesiaRegionalMast(sType, sWord)
            If dtAnaRegional.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' "T" lists regional techniques for InsertRegionalTechnique. Any other type is treated
            ' as local anaesthetic medication for InsertRegionalMedication.
            If sType = "T" Then ' Regional Technique
                For Each rRow As DataRow In dtAnaRegional.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRegionalTechnique('" & rRow("re_CODE") & "','" & JsArg(rRow("re_DESC")) & "');"">" & HighlightedText(rRow("re_DESC"), sWord) & "</a></li>")
                Next
            Else ' Local Anesthetic Administered
                For Each rRow As DataRow In dtAnaRegional.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRegionalMedication('" & rRow("re_CODE") & "','" & JsArg(rRow("re_DESC")) & "');"">" & HighlightedText(rRow("re_DESC"), sWord) & "</a></li>")
                Next
            End If
            If dtAnaRegional.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFunc As New GenFunction
            objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


#End Region

#Region "Chat"
    Private Sub GetActiveUsers(ByVal url As String)
        Dim objGenFunc As New GenFunction
        Dim objBllSettings As New SettingsBLL
        Dim dtActiveUsers As New DataTable
        Dim jsondata As String = ""
        Dim sHtml As String = ""
        Dim FavGroup As String = ""
        Dim Groups As Integer = 0
        Dim UserGrp As String = ""

        Try
            dtActiveUsers = objBllSettings.GetActiveLoginUsers(Session("UserCode"))
            If dtActiveUsers.Rows.Count > 0 Then
                sHtml = "<table class='CommonTable' id='tblUsers' style='width:98%'>"
                For Each rRow As DataRow In dtActiveUsers.Rows
                    ' A group header row is written whenever Usergroup differs from the previous
                    ' row's. Rows from one group that are not adjacent therefore get repeated
                    ' headers.
                    If UserGrp <> rRow("Usergroup") Then
                        sHtml = sHtml & "<tr class='ClsChathead'>"
                        sHtml = sHtml & "<td class='UserGroup' style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'"
                        sHtml = sHtml & "User-Group='" & Val(rRow("Grp_key").ToString()) & "' >" & rRow("Usergroup") & "</td>"
                        sHtml = sHtml & "</tr>"
                    End If
                    sHtml = sHtml & "<tr class='" & Val(rRow("Grp_key").ToString()) & "' >"
                    sHtml = sHtml & "<td style='font-weight:bold;vertical-align:middle;' title='" & HtmlText(rRow("usname")) & " [" & rRow("ulc_terminal").ToString & "]" & "' valign='middle'"
                    sHtml = sHtml & " data-usergroup='" & Val(rRow("Grp_key").ToString()) & "' "
                    ' data-uscode joins the listed user's code with MH_CODE. User-Code joins the
                    ' session user's code with the same MH_CODE.
                    sHtml = sHtml & "data-uscode='" & rRow("us_code") & rRow("MH_CODE") & "' User-Code='" & Session("UserCode") & rRow("MH_CODE") & "' >"
                    ' The avatar class uses the second character of the name, upper-cased, while
                    ' the avatar text shows the first character. For "abc" the class is "B" and
                    ' the text is "a".
                    sHtml = sHtml & "<div class='Avatar Small " & HtmlText(rRow("usname").ToString.Substring(1, 1).ToUpper()) & "'>" & HtmlText(Left(rRow("usname"), 1)) & "</div>"
                    ' An OnlineStatus of "Y" gives the ClsOnline marker. Any other value gives
                    ' ClsOffline.
                    sHtml = sHtml & "<div class='divActive " & IIf(rRow("OnlineStatus").ToString() = "Y", "ClsOnline", "ClsOffline") & "'></div><div class='divUserName'>" & HtmlText(rRow("usname")) & "</div></td>"
                    sHtml = sHtml & "</tr>"

                    UserGrp = rRow("Usergroup")
                Next
                sHtml = sHtml & "</table>"
            Else
                sHtml = "<h4>No Active User found</h4>"
            End If
            Dim js As New JavaScriptSerializer
            ' The finished HTML, or the "no active user" heading, is sent as a single JSON-encoded
            ' string.
            jsondata = js.Serialize(sHtml)
            Response.Write(jsondata)
        Catch ex As Exception
            objGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Private Sub SaveChatSettings(ByVal _sUserCode As String, ByVal _sHotKeys As String, ByVal _sDefaultDisplay As String, type As String)
        Dim genFunctIons As New GenFunction
        Dim objBLL As New SettingsBLL
        Dim dtChatSettings As New DataTable
        Dim dict As New Dictionary(Of String, String)
        Try
            ' The save call returns the stored settings row. Its hot keys and default display are
            ' echoed back as a JSON object.
            dtChatSettings = objBLL.SaveChatSettings(_sUserCode, _sHotKeys, _sDefaultDisplay, type)
            ' When no row comes back, nothing is written to the response.
            If dtChatSettings.Rows.Count > 0 Then
                ' Appending "" turns a DBNull column into an empty string before it is added to
                ' the dictionary.
                dict.Add("HotKeys", dtChatSettings.Rows(0)("usc_ChatHotKey") & "")
                dict.Add("Default", dtChatSettings.Rows(0)("usc_chatDispDefault") & "")
                Dim js As New JavaScriptSerializer
                Dim jsondata As String = js.Serialize(dict)
                Response.Write(jsondata)
            End If
        Catch ex As Exception
            genFunctIons.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    <WebMethod()>
    Public Shared Function SaveChatMessage(_chatMsgDto As ElliderChat) As String
        Dim genFunctIons As New GenFunction
        Dim result As String = ""
        Dim objDto As New List(Of ElliderChat)
        Dim objBLL As New SettingsBLL
        Dim emr As ElliderChat
        Dim sHtml As String = ""
        Dim i1, i As Integer
        Dim FavGroup As String = ""

        Dim Users As String()
        Try
            ' Without a logged-in user the call returns an empty string. The sender code is then
            ' taken from session user and hospital codes, replacing any value the client sent.
            If IsNothing(HttpContext.Current.Session("UserCode")) Then Return ""
            _chatMsgDto.Uscode = HttpContext.Current.Session("UserCode") & HttpContext.Current.Session("HoCode")
            ' A record is saved when there is message text or when the call marks messages as
            ' viewed.
            If _chatMsgDto.msg <> "" Or _chatMsgDto.Viewed = "Y" Then

                ' One record is built per comma-separated recipient. GroupChat is "Y" whenever
                ' more than one recipient was given.
                Users = _chatMsgDto.ToUsCode.Split(New Char() {","c})
                For i = 0 To Users.Count() - 1

                    emr = New ElliderChat()
                    emr.msg = _chatMsgDto.msg
                    emr.Uscode = _chatMsgDto.Uscode
                    emr.ToUsCode = Users(i)
                    emr.ToUsname = _chatMsgDto.ToUsname
                    emr.FromUserName = _chatMsgDto.FromUserName
                    emr.GroupChat = IIf(Users.Length > 1, "Y", "N")
                    emr.Viewed = _chatMsgDto.Viewed
                    ' The sender is added to the group member list unless its code is found after
                    ' the first position. For "u2,u1" sent by "u1" the list stays as is. For
                    ' "u1,u2" IndexOf returns 0, so ",u1" is appended.
                    If _chatMsgDto.ToUsCode.IndexOf(_chatMsgDto.Uscode) > 0 Then
                        emr.GroupChatUsCode = _chatMsgDto.ToUsCode
                    Else
                        emr.GroupChatUsCode = _chatMsgDto.ToUsCode & "," & _chatMsgDto.Uscode
                    End If
                    ' The time uses a 24-hour hour together with an AM/PM designator in the
                    ' invariant culture.
                    emr.ChatTime = Date.Now.ToString("HH:mm:ss tt", CultureInfo.InvariantCulture)
                    emr.ChatTimeID = _chatMsgDto.ChatTimeID
                    objDto.Add(emr)
                Next
                ' All recipient records are saved in one call, and its return value goes straight
                ' back to the client.
                Return objBLL.SaveChatHistory(objDto)
            End If
            Return ""
        Catch ex As Exception
            genFunctIons.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    <WebMethod()>
    Public Shared Function LoadOfflineChatMessage(UserCode As String, MhCode As String) As List(Of ElliderChat)
        Dim genFunctIons As New GenFunction
        Dim objDto As New List(Of ElliderChat)
        Dim objBLL As New SettingsBLL
        Dim dtOfflineChat As New DataTable
        Dim emr As ElliderChat
        Try
            ' Offline messages are returned only when the requested user code matches the session
            ' user. Otherwise an empty list comes back.
            If IsNothing(HttpContext.Current.Session("UserCode")) OrElse HttpContext.Current.Session("UserCode").ToString() <> UserCode Then Return objDto
            dtOfflineChat = objBLL.LoadOfflineChat(UserCode, MhCode)
            If dtOfflineChat.Rows.Count > 0 Then

                For Each dtRow As DataRow In dtOfflineChat.Rows

                    emr = New ElliderChat()
                    emr.msg = dtRow("UCC_MESSAGE")
                    ' Sender and recipient codes are suffixed with the row's MH_CODE, like the
                    ' codes built in the active-user list. The recipient name comes from the
                    ' session.
                    emr.Uscode = dtRow("US_CODE") & dtRow("MH_CODE")
                    emr.ToUsCode = dtRow("UCC_TOUSCODE") & dtRow("MH_CODE")
                    emr.ToUsname = HttpContext.Current.Session("UserRealName")
                    emr.FromUserName = dtRow("USC_NAME")
                    emr.GroupChat = dtRow("UCC_GROUPCHAT")
                    emr.Viewed = dtRow("UCC_VIEWED")
                    emr.GroupChatUsCode = dtRow("US_CODE")
                    emr.ChatTime = dtRow("UCD_DATE")
                    emr.ChatTimeID = dtRow("UCC_ID")

                    objDto.Add(emr)
                Next
            End If
            Return objDto
        Catch ex As Exception
            genFunctIons.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On failure the messages mapped before the error are still returned after logging.
            Return objDto
        End Try
    End Function

#End Region

End Class
