Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Elliderchat"

    ''' <summary>
    ''' Page web method for dictionary autocomplete. It returns the words the data call supplies for
    ''' the typed word, at most 10 requested, each as a dictionary of id, name, title and an empty
    ''' description that serializes to JSON. Any failure, including a missing word key, is logged,
    ''' and the list built so far is returned.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function MedicalDictionary(paramData As System.Collections.Generic.Dictionary(Of System.String, System.String)) As System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of System.String, System.String))
        Dim GenFun As New GenFunction
        Dim EMRItemBLL As New EMRItemBLL
        Dim dt As New DataTable
        Dim sQuery As New System.Text.StringBuilder
        Dim JsonDataList As New List(Of System.Collections.Generic.Dictionary(Of String, String))
        Dim mJSONDic As System.Collections.Generic.Dictionary(Of String, String)
        Dim fgCount As Integer = 0
        Try
            ' Single quotes in the word are doubled before it reaches the data call, so o'neil is
            ' sent as o''neil.
            dt = EMRItemBLL.GetDictionaryWords(paramData("word").Replace("'", "''"), 10)
            For Each dr As DataRow In dt.Rows
                mJSONDic = New System.Collections.Generic.Dictionary(Of String, String)
                fgCount = fgCount + 1
                ' The integer counter is stored as text, giving ids 1, 2, 3 in result order.
                mJSONDic.Add("id", fgCount)
                mJSONDic.Add("name", dr.Item("mdc_word"))
                mJSONDic.Add("title", dr.Item("mdc_word"))
                mJSONDic.Add("description", "")
                JsonDataList.Add(mJSONDic)
            Next

            Return JsonDataList
        Catch ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return JsonDataList

    End Function


    ''' <summary>
    ''' Page web method that returns template suggestions for the given section types and doctor
    ''' code. Each template becomes one entry, with its description as name and its keyword as
    ''' title.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetEMRTemplate(paramData As System.Collections.Generic.Dictionary(Of System.String, System.String)) As System.Collections.Generic.List(Of System.Collections.Generic.Dictionary(Of System.String, System.String))
        Dim EMRItemBLL As New EMRItemBLL
        Dim dt As New DataTable
        Dim sQuery As New System.Text.StringBuilder
        Dim fgCount As Integer = 0
        Dim JsonDataList As New List(Of System.Collections.Generic.Dictionary(Of String, String))
        Dim mJSONDic As System.Collections.Generic.Dictionary(Of String, String)
        Try
            Dim SectionCode As String = ""
            Dim From As String = ""
            Dim sWord As String = ""
            Dim DoCode As String = ""

            ' After quotes are doubled, each comma becomes quote-comma-quote, so a Type of A,B
            ' reaches GetTemplates as A','B.
            SectionCode = paramData("Type").Replace("'", "''").Replace(",", "','")

            sWord = paramData("word").Replace("'", "''")
            ' The first character of the typed word is dropped, so #fev searches for fev, and a
            ' one-character word searches with an empty string.
            If sWord.Length > 1 Then sWord = sWord.Substring(1) Else sWord = ""
            From = paramData("From").Replace("'", "''")
            DoCode = paramData("DoCode").Replace("'", "''")


            dt = EMRItemBLL.GetTemplates(SectionCode, sWord, "", DoCode, True)
            For Each dr As DataRow In dt.Rows
                mJSONDic = New System.Collections.Generic.Dictionary(Of String, String)
                fgCount = fgCount + 1
                mJSONDic.Add("id", fgCount)
                ' Concatenating with an empty string turns a DBNull description or keyword into an
                ' empty string instead of throwing.
                mJSONDic.Add("name", dr.Item("TMC_DESC") & "")
                mJSONDic.Add("title", dr.Item("TMC_KEYWORD") & "")
                mJSONDic.Add("description", "")
                JsonDataList.Add(mJSONDic)
            Next

            Return JsonDataList
        Catch ex As Exception
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return JsonDataList

    End Function

    ''' <summary>
    ''' Page web method that returns up to 100 chat messages for the user and MH code, starting from
    ''' the last chat id the client already holds. The result is an empty list unless the session
    ''' user code equals the UserCode argument.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function LoadChatHistory(ByVal UserCode As String, ByVal MhCode As String, ByVal LastChatId As String) As List(Of ElliderChat)
        Dim GenFun As New GenFunction
        Dim JsonDataList As New List(Of ElliderChat)
        Dim SettingBLL As New SettingsBLL
        Dim dt As New DataTable
        Try
            If IsNothing(HttpContext.Current.Session("UserCode")) OrElse HttpContext.Current.Session("UserCode").ToString() <> UserCode Then Return JsonDataList
            ' Val reads the leading number of LastChatId, so a blank or non-numeric value becomes
            ' 0 and 12abc becomes 12.
            dt = SettingBLL.LoadChatHistory(UserCode, MhCode, CLng(Val(LastChatId)), 100)
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    Dim UserChat As New ElliderChat
                    UserChat.msg = dr.Item("UCC_MESSAGE")
                    ' Sender and recipient keys append the MH code to the user code, while
                    ' GroupChatUsCode keeps the bare sender code.
                    UserChat.Uscode = dr.Item("US_CODE") & dr.Item("MH_CODE")
                    UserChat.ToUsCode = dr.Item("UCC_TOUSCODE") & dr.Item("MH_CODE")
                    ' The recipient name comes from the current session, not from the row.
                    UserChat.ToUsname = HttpContext.Current.Session("UserRealName")
                    UserChat.FromUserName = dr.Item("USC_NAME")
                    UserChat.GroupChat = dr.Item("UCC_GROUPCHAT")
                    UserChat.Viewed = dr.Item("UCC_VIEWED")
                    UserChat.GroupChatUsCode = dr.Item("US_CODE")
                    UserChat.ChatTime = dr.Item("UCD_DATE")
                    UserChat.ChatTimeID = dr.Item("UCC_ID")
                    JsonDataList.Add(UserChat)
                Next
            End If
            Return JsonDataList
        Catch ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
        Return JsonDataList

    End Function

#End Region

#Region "QUALITY & SAFETY"

    ''' <summary>
    ''' Writes incident category suggestions for the typed word as links that call
    ''' InsertIncidentcategory with the code and description. No rows give an empty response.
    ''' </summary>
    Private Sub Quality_IncidentCategory(ByVal sWord As String)
        Dim IncidentBLL As New IncidentReportBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = IncidentBLL.LoadIncidentTypes(sWord)

            If dt.Rows.Count > 0 Then sb.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                ' The description is first escaped as a script string and then HTML-attribute
                ' encoded. This order matches the browser, which decodes the onclick attribute
                ' before running its script, so quotes stay escaped at both levels.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertIncidentcategory('" & dr.Item("IM_CODE") & "','" & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(dr.Item("IMC_DESC").ToString())) & "');"">" & GenFunction.HighlightWord(dr.Item("IMC_DESC").ToString(), sWord, "") & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then sb.AppendLine("</Ul>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes incident type suggestions within a category code. Each link passes the type code and
    ''' description, then the category code and description, to InsertIncidentType.
    ''' </summary>
    Private Sub Quality_IncidentType(ByVal Code As String, ByVal sWord As String)
        Dim IncidentBLL As New IncidentReportBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = IncidentBLL.LoadIncidents(Code, sWord, "")

            If dt.Rows.Count > 0 Then sb.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertIncidentType('" & dr.Item("ID_CODE") & "','" & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(dr.Item("IDC_DESC").ToString())) & "','" & dr.Item("IM_CODE") & "','" & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(dr.Item("IMC_DESC").ToString())) & "');"">" & GenFunction.HighlightWord(dr.Item("IDC_DESC").ToString(), sWord, "") & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then sb.AppendLine("</Ul>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes notification cards for incident reports from the last five days. One card counts
    ''' incidents with no concerned head of department assigned, and another counts status E
    ''' incidents assigned to the current user. Each card appears only when its count is above zero
    ''' and the user's QA menu contains the matching popup entry.
    ''' </summary>
    Private Sub Quality_GetNotifications()
        Dim dt As New DataTable
        Dim dtIncident As New DataTable
        Dim IncidentBLL As New IncidentReportBLL
        Dim GenFun As New GenFunction
        Dim GenFun1 As New GenFunction
        Dim MenuBLL As New MenuBLL
        Dim newincidentCount As String = "0"
        Dim sb As New System.Text.StringBuilder
        Dim HodCode As String = ""
        Dim dr() As DataRow
        Dim Fromdate As Date
        Dim Todate As Date
        Dim pendingIncidentCount As Integer
        Dim ShowNewincident As String = ""
        Dim ShowPendingIncident As String = ""

        Try
            Dim strFromDate, strToDate As String
            ' Both ends are formatted as dd/MM/yyyy and parsed back, so the window covers whole
            ' days, from five days ago through today, with the time of day dropped.
            strToDate = Date.Now.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            strFromDate = Date.Now.AddDays(-5).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            GenFun1.ConvertToDate(strToDate, Todate, "dd/MM/yyyy")
            GenFun1.ConvertToDate(strFromDate, Fromdate, "dd/MM/yyyy")
            dtIncident = IncidentBLL.GetIncidentReport("", Fromdate, Todate, "E", "", "", "", False)

            If Not dtIncident Is Nothing AndAlso dtIncident.Rows.Count > 0 Then
                HodCode = Session("UserCode")
                ' The pending count includes only status E rows whose concerned head of department
                ' is the current session user.
                pendingIncidentCount = dtIncident.Select("INDSTATUS='E' and IRC_CONCERNEDHOD='" & HodCode & "'").Count
            End If

            ' Rows with no concerned head of department count as new incidents. With a null table,
            ' or no such rows, the count stays 0.
            If Not dtIncident Is Nothing AndAlso dtIncident.Select("IRC_CONCERNEDHOD is null").Count > 0 Then
                newincidentCount = dtIncident.Select("IRC_CONCERNEDHOD is null").Count
            Else
                newincidentCount = "0"
            End If

            'Get Session Variables...
            dt = MenuBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "QA", "S", "")

            ' Menu entries act as permissions: NEWINCIDENTPOPUP and PENDINCIDENTPOPUP must be
            ' present for their cards to show.
            If dt.Rows.Count > 0 Then
                dr = dt.Select("CMENU_UNIQUEID='NEWINCIDENTPOPUP'")
                If dr.Length > 0 Then ShowNewincident = "Y"
                dr = dt.Select("CMENU_UNIQUEID='PENDINCIDENTPOPUP'")
                If dr.Length > 0 Then ShowPendingIncident = "Y"
            End If

            ' Val turns the string count into a number for the comparison, and both conditions
            ' must hold for the card to be added.
            If Val(newincidentCount) > 0 And ShowNewincident = "Y" Then
                sb.AppendLine(MakeNotificationCard("NewIncident", "New Incident", 0, newincidentCount, "../NS/IncidentPendingList.aspx?PageStatus=E&CallFrom=Popup", True))
            End If

            If Val(pendingIncidentCount) > 0 And ShowPendingIncident = "Y" Then
                sb.AppendLine(MakeNotificationCard("PendingIncidents", "Pending Incidents", 0, pendingIncidentCount, "../NS/IncidentPendingList.aspx?PageStatus=E&HOD=" & Session("UserCode"), True))
            End If

            Response.Write(sb.ToString())
        Catch ex As Exception
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes incident location suggestions for the typed word as links that call InsertLocation.
    ''' </summary>
    Private Sub LoadLocation(ByVal sWord As String)
        Dim IncidentBLL As New IncidentReportBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = IncidentBLL.LoadIncidLocations(sWord)

            If dt.Rows.Count > 0 Then sb.AppendLine("<Ul>")

            ' With a control id, InsertLocation receives the location, the control id and HL_CODE.
            ' Without one it receives the location and HL_CODE, so the code moves from third to
            ' second argument.
            If Not Request("ctrlId") = "" Then
                For Each dr As DataRow In dt.Rows
                    ' Single quotes in the location are backslash-escaped so the name stays inside
                    ' its quoted script argument.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertLocation('" & dr.Item("HLC_LOCATION").ToString.Replace("'", "\'") & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Request("ctrlId")) & "','" & dr.Item("HL_CODE") & "');"">" & GenFunction.HighlightWord(dr.Item("HLC_LOCATION").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertLocation('" & dr.Item("HLC_LOCATION").ToString.Replace("'", "\'") & "','" & dr.Item("HL_CODE") & "');"">" & GenFunction.HighlightWord(dr.Item("HLC_LOCATION").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then sb.AppendLine("</Ul>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Drug Database"

    ''' <summary>
    ''' Page web method that fetches drug information HTML from the configured drug database
    ''' service. It needs a session user, a configured authorisation id, and a mapping from the
    ''' local item to a drug database code. Each missing piece returns a short bold message in data
    ''' instead of calling the service.
    ''' </summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function GetDrugInfo(druginfoRequest As DrugDatabase.DrugInfoRequest) As DrugDatabase.DrugInfoHtml
        Dim GenFun As New GenFunction
        Dim druginfoResponseHtml As New DrugDatabase.DrugInfoHtml
        Try
            If IsNothing(HttpContext.Current.Session("UserCode")) Then
                ' A missing session raises an exception, so the catch block logs it and returns
                ' the generic fetch-error message.
                Throw New System.Exception("Session expired")
            Else
                Dim DrugDatabaseServiceURL As String = GenFun.GetConfiguration("DrugDatabase.Service")
                Dim authorisationId As String = GenFun.GetConfiguration("DrugDatabase.AuthID")


                If Not (String.IsNullOrEmpty(authorisationId)) Then
                    Dim MedicineBLL As New MedicineBLL
                    Dim dt As DataTable
                    Dim externalMedicine As Boolean = False

                    ' The configured authorisation id replaces any value the client sent, before
                    ' the request is serialized.
                    druginfoRequest.authorisationId = authorisationId
                    Dim headers As New Dictionary(Of String, String)
                    headers.Add("Content-Type", "application/json")


                    If Not String.IsNullOrEmpty(druginfoRequest.externalMedicine) Then
                        ' Only Y marks the item as external. Any other value, or none, leaves it
                        ' False.
                        externalMedicine = IIf(druginfoRequest.externalMedicine = "Y", True, False)
                    End If

                    dt = MedicineBLL.GetDrugDbCode(druginfoRequest.requestType, druginfoRequest.requestId, externalMedicine)
                    If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                        ' The client's id is replaced by the mapped drug database code. A null
                        ' code becomes an empty string, which leads to the not-mapped message.
                        druginfoRequest.requestId = dt.Rows(0).Item("DrugDbCode") & ""
                    Else
                        druginfoRequest.requestId = ""
                    End If

                    If Not (String.IsNullOrEmpty(druginfoRequest.requestId)) Then

                        Dim js = New System.Web.Script.Serialization.JavaScriptSerializer
                        Dim JsonData As String = js.Serialize(druginfoRequest)
                        Dim jsonResponseString As String = ""

                        ' The request object is posted as JSON to the v1/html/drug_info path under
                        ' the configured service address. On success the JSON reply is
                        ' deserialized straight into the return type, and on failure a fixed error
                        ' message is returned.
                        Dim requestSent As Boolean = GenFun.SendRequest(DrugDatabaseServiceURL & "/v1/html/drug_info", JsonData, "POST", jsonResponseString, headers)
                        If requestSent Then
                            Dim js1 = New System.Web.Script.Serialization.JavaScriptSerializer
                            Return js1.Deserialize(Of DrugDatabase.DrugInfoHtml)(jsonResponseString)
                        Else
                            druginfoResponseHtml.data = "<b>Error occured while fetching information from drug database</b>"
                            Return druginfoResponseHtml
                        End If
                    Else
                        druginfoResponseHtml.data = "<b>This item is not mapped with drug database.</b>"
                        Return druginfoResponseHtml
                    End If
                Else
                    druginfoResponseHtml.data = "<b>Drug database not configured</b>"
                    Return druginfoResponseHtml
                End If
            End If
        Catch ex As Exception
            ' Any exception, including the session check, is logged with the method name and
            ' request URL, and the client gets the same error text as a failed send.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            druginfoResponseHtml.data = "<b>Error occured while fetching information from drug database</b>"
            Return druginfoResponseHtml
        End Try
    End Function

#End Region

End Class
