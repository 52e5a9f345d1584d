' Builds an HTML list of procedures matching a search word and writes it straight to the response.
' It passes the module, trimmed search word, organisational unit, session HoCode and optional
' PdCode to BloodBankBLL, then renders each returned row as a link that calls the client-side
' InsertProcList function.
Imports System.Data
Imports System.Text
Imports System.Collections.Generic
Imports Cylaza.Sysatro.CAS.Domain

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Private Sub GetModuleWiseProcedures(ByVal ModCode As String, ByVal sWord As String, ByVal OuCode As String)
        Dim objGenCls As New GenFunction
        Dim tmpDt As New DataTable
        Dim sb As New StringBuilder
        Dim objpBll As New BloodBankBLL
        Dim dc As New Dictionary(Of String, String)

        Dim pdCode As String = ""
        Try
            ' Len returns 0 for a missing parameter, so pdCode keeps its initial value when PdCode
            ' is absent.
            If Len(Request("PdCode")) > 0 Then
                pdCode = Request("PdCode")
            End If
            tmpDt = objpBll.GetModuleBasedProcedures(ModCode, sWord.Trim(), OuCode, Trim(Session("HoCode")), pdCode)
            If tmpDt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each row As DataRow In tmpDt.Rows
                    ' The link arguments are JavaScript-encoded, while the visible text is
                    ' HTML-encoded before highlighting, so the search word is HTML-encoded too and
                    ' still matches the encoded description.
                    sb.AppendLine("<li>" & "<a href=""javascript:InsertProcList('" & System.Web.HttpUtility.JavaScriptStringEncode(row.Item("PDC_DESC").ToString()) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(row.Item("PD_CODE").ToString()) & "');"">" & GenFunction.HighlightWord(System.Web.HttpUtility.HtmlEncode(row.Item("PDC_DESC").ToString()), System.Web.HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                ' An empty result still produces a one-item list, so the client shows a message
                ' instead of nothing.
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' Errors are only logged and nothing is written, so the caller receives an empty body.
            objGenCls.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
