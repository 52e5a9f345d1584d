' Two private handlers of the AjaxRequest page write plain response text for client-side script.
' GetTaxes looks up taxes matching a search word and writes an HTML list whose links call the
' client InsertTaxes function with each tax's fields. EMR_CheckComplaintsMandatoryNeeded sets
' complaint-mandatory for an EMR item through the business layer and writes "1" or "0". Lookup
' errors are logged rather than rethrown.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI.WebControls
Imports System
Imports System.IO
Imports System.Data
Imports Cylaza.Mediware.Security
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region "Private Methods"
    ''' <summary>
    ''' sWord is both the lookup key and the term highlighted in each label; controlId is passed
    ''' back unchanged to InsertTaxes.
    ''' </summary>
    Private Sub GetTaxes(ByVal sWord As String, Optional ByVal controlId As String = "")
        Dim ObjHB As New HospitalBLL
        Dim dt As New DataTable
        Dim strbuild As New StringBuilder
        Dim strtaxstring As String
        Dim strtxcode As String = ""
        strtaxstring = ""
        Try
            dt = ObjHB.GetTaxes(sWord)
            If dt.Rows.Count > 0 Then
                strbuild.AppendLine("<Ul style='white-space: nowrap;'>")
                For Each dr As DataRow In dt.Rows
                    ' Descriptions longer than 15 characters show their first 12 plus "...", so a
                    ' 20-character description shows 15 characters, while the title keeps the full
                    ' text; every script argument goes through JsAttributeArg.
                    strbuild.AppendLine("<li title='" & HttpUtility.HtmlEncode(StrConv(Convert.ToString(dr("TXC_DESC")), vbProperCase)) & "'><a href='javascript:void(0)' onclick=""javascript:InsertTaxes('" & JsAttributeArg(StrConv(Convert.ToString(dr("TXC_DESC")), vbProperCase)) & "','" & JsAttributeArg(dr("TX_CODE")) & "','" & JsAttributeArg(sWord) & "','" & JsAttributeArg(dr("TXN_PURPER")) & "','" & JsAttributeArg(dr("TXN_MRPPER")) & "','" & JsAttributeArg(dr("TXC_FREEQTYTAX")) & "','" & JsAttributeArg(dr("TXN_SALPER")) & "','" & JsAttributeArg(controlId) & "','" & JsAttributeArg(dr("TXN_CESSPER")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(Convert.ToString(IIf(Len(dr("TXC_DESC")) > 15, Left(StrConv(Trim(dr("TXC_DESC")), vbProperCase), 12) + "...", StrConv(Trim(dr("TXC_DESC")), vbProperCase)))), sWord, "") & "</a></li>")
                Next
                strbuild.AppendLine("</Ul>")
            Else
                strbuild.AppendLine("<Ul>")
                strbuild.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                strbuild.AppendLine("</Ul>")
            End If
            ' Nothing is written until the whole list is built, so an exception in the loop sends
            ' no partial HTML.
            Response.Write(strbuild.ToString())
        Catch ex As Exception
            Dim ErrorFile As New GenFunction
            ErrorFile.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Values sit inside a quoted JavaScript string within a double-quoted onclick attribute, so
    ''' they are JavaScript-encoded first and then attribute-encoded; Nothing becomes an empty
    ''' string.
    ''' </summary>
    Private Shared Function JsAttributeArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function
    '' EMR
    Private Sub EMR_CheckComplaintsMandatoryNeeded(ByVal DoCode As String, ByVal SlNo As Long, ByVal Check As String)
        Dim _objBLL As New EMRItemBLL
        Dim _ObjDto As New EMRItemDto
        _ObjDto.SerialNo = SlNo
        _ObjDto.UserCode = Session("UserCode")
        ' The session's user code goes to the business layer with the serial number; the client
        ' reads "1" as success.
        If _objBLL.AddRemoveCompMandatory(DoCode, _ObjDto, Check) = True Then
            Response.Write("1")
        Else
            Response.Write("0")
        End If
    End Sub
#End Region

End Class
