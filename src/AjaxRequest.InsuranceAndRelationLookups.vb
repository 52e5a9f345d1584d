' Builds the HTML fragments for type-ahead lookups: relations, third-party administrators,
' policies, insurance organisations, insurers, schemes, occupations and marital statuses. Each
' list method asks a business-layer object for rows that match the typed word and turns each row
' into a list item. Each item is a javascript: link that hands the row's code and name to a
' page-side Insert function. All values placed inside those links go through JsArgument, while the
' visible label is HTML-encoded and then highlighted against the search word. The finished markup
' is written straight to the response, and any exception is logged and swallowed instead of being
' rethrown.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web
Imports System.Web.Hosting
Imports System.IO
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.UI
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Net.Mail
Imports System.Data.OleDb


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR"
    ''' <summary>
    ''' Escapes a value so it can sit inside a single-quoted JavaScript string within a
    ''' double-quoted href. The layers are applied innermost first, because the browser undoes them
    ''' in reverse: attribute decoding, then javascript: URL percent-decoding, then JavaScript
    ''' parsing. Replacing "%" with "\x25" keeps the URL step from turning a sequence such as "%20"
    ''' into a space. For example, "10%20" becomes "10\x2520", and the script receives the literal
    ''' "10%20". Convert.ToString turns a DBNull or Nothing value into an empty string.
    ''' </summary>
    Private Shared Function JsArgument(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)).Replace("%", "\x25"))
    End Function

    ''' <summary>
    ''' Ctrl is echoed back as the third argument, and Orderby is passed through to the query
    ''' unchanged.
    ''' </summary>
    Private Sub EMR_RelationsList(ByVal sWord As String, Optional ByVal Orderby As String = "", Optional ByVal Ctrl As String = "")
        Dim oFunc As New GenFunction
        Dim mybll As New SettingsBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' The result replaces the empty DataTable created above, so the row-count checks below
            ' act on the query's rows.
            ds = mybll.GetRelations(sWord, Orderby)
            ' The <Ul> wrapper is only opened when there is at least one row. With no matches, an
            ' empty string is written and the page receives no list at all.
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                ' Ctrl is sent back to InsertRelation so the page knows which field to fill. Both
                ' the label and the search word are HTML-encoded before highlighting, so matches
                ' are found on the encoded forms: a typed "&" matches "&amp;" in the name.
                sb.AppendLine("<li><a href=""javascript:InsertRelation('" & JsArgument(dr("RELATIONCODE")) & "','" & JsArgument(dr("RELATIONSHIP")) & "','" & JsArgument(Ctrl) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("RELATIONSHIP").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            ' This must use the same condition as the opening tag so that the list is closed
            ' exactly when it was opened.
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            ' The markup is written only after every row is built. If an exception occurs while
            ' building, nothing from this method reaches the response.
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' The log entry records the method name and the request URL. The caller receives no
            ' error and no output.
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Private Sub EMR_TPANameList(ByVal sWord As String)
        Dim oFunc As New GenFunction
        Dim mybll As New SettingsBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' The TPA lookup returns one link per row, carrying four values: code, name, scheme
            ' and TPA scheme code. Every row must expose all four columns, or the first row that
            ' lacks one throws and the whole list is dropped.
            ds = mybll.GetTPA(sWord)
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                sb.AppendLine("<li><a href=""javascript:InsertTPAName('" & JsArgument(dr("TPACode")) & "','" & JsArgument(dr("TPAName")) & "','" & JsArgument(dr("SCHEME")) & "','" & JsArgument(dr("TPASchemeCode")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("TPAName").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Private Sub EMR_PolicyNameList(ByVal sWord As String)
        Dim oFunc As New GenFunction
        Dim mybll As New SettingsBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' The policy search is narrowed by an INSCODE value taken from the request collection.
            ' If that value is absent, Nothing is passed to GetPolicyMaster.
            Dim inscode As String = Request("INSCODE")
            ds = mybll.GetPolicyMaster(sWord, inscode)
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                sb.AppendLine("<li><a href=""javascript:InsertPolicyName('" & JsArgument(dr("PolicyCode")) & "','" & JsArgument(dr("PolicyName")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("PolicyName").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub EMR_inOrganisationList(ByVal sWord As String)
        Dim oFunc As New GenFunction
        Dim mybll As New SettingsBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' Matches insurance organisations by the typed word. Each link returns the
            ' organisation code and the organisation name.
            ds = mybll.GetInsuranceOrganisation(sWord)
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                sb.AppendLine("<li><a href=""javascript:InsertinOrganisation('" & JsArgument(dr("ORGANISATIONCODE")) & "','" & JsArgument(dr("ORGANISATION")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("ORGANISATION").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Private Sub EMR_InsuranceList(ByVal sWord As String)
        Dim oFunc As New GenFunction
        Dim mybll As New SettingsBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' Uses the same GetInsurance query as IPAdmSrch_InsuranceList but calls
            ' InsertInsurance, so the two lists fill different page fields.
            ds = mybll.GetInsurance(sWord)
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                sb.AppendLine("<li><a href=""javascript:InsertInsurance('" & JsArgument(dr("InsuranceCode")) & "','" & JsArgument(dr("InsuranceName").ToString) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("InsuranceName").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
 

    Private Sub IPAdmSrch_InsuranceList(ByVal sWord As String)
        Dim oFunc As New GenFunction
        Dim mybll As New SettingsBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' A missing search word is turned into an empty string before the query runs and
            ' before the highlighting step encodes the word.
            If IsNothing(sWord) Then sWord = ""
            ds = mybll.GetInsurance(IIf(IsNothing(sWord), "", sWord))
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                ' The column names here are upper case while EMR_InsuranceList uses mixed case.
                ' Both rely on DataTable column lookup by name ignoring case.
                sb.AppendLine("<li><a href=""javascript:InsertSearchInsurance('" & JsArgument(dr("INSURANCECODE")) & "','" & JsArgument(dr("INSURANCENAME")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("INSURANCENAME").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Private Sub EMR_SchemeList(ByVal sWord As String)
        Dim oFunc As New GenFunction
        Dim mybll As New SettingsBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' Scheme rows supply SCHEMECODE and SCHEMENAME, which are sent to InsertScheme in that
            ' order.
            ds = mybll.GetScheme(sWord)
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                sb.AppendLine("<li><a href=""javascript:InsertScheme('" & JsArgument(dr("SCHEMECODE")) & "','" & JsArgument(dr("SCHEMENAME")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("SCHEMENAME").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Private Sub EMR_OccupationList(ByVal sWord As String)
        Dim oFunc As New GenFunction
        Dim bll As New PatientHistoryBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' Occupations come from the patient-history business layer rather than the settings
            ' layer used by the lookups above.
            ds = bll.GetOccupations(sWord)
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                sb.AppendLine("<li><a href=""javascript:Insertoccupation('" & JsArgument(dr("OccupationCode")) & "','" & JsArgument(dr("OccupationName")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("OccupationName").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Private Sub EMR_MaritalStatusList(ByVal sWord As String, Optional ByVal Orderby As String = "")
        Dim oFunc As New GenFunction
        Dim mybll As New PatientHistoryBLL()
        Dim ds As DataTable = New DataTable
        Dim sb As StringBuilder = New StringBuilder
        Try
            ' Orderby is passed through to the marital-status query unchanged, just as it is for
            ' relations.
            ds = mybll.GetMaritalStatus(sWord, Orderby)
            If ds.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In ds.Rows
                ' Unlike the other lists, InsertMaritalStatus receives the display text first and
                ' the code second. Any change to the page-side function must keep this order.
                sb.AppendLine("<li><a href=""javascript:InsertMaritalStatus('" & JsArgument(dr("MaritalStatus")) & "','" & JsArgument(dr("MaritalStatusCode")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("MaritalStatus").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If ds.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            oFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region


End Class
