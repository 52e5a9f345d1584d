' Builds an HTML popup fragment listing the templates that TemplateMappingBLL.LoadTemplate returns
' for the given type and the request's docode value, then writes it straight into the response.
' Each row carries the HTML-encoded full description and group id in hidden inputs, plus a
' checkbox, so client script can read the chosen rows when Add is clicked. The type
' "EMROTHERINVGST" titles the popup Other Investigations and hides the group legend. Any other
' type is titled Other Advices. Markup is built in a StringBuilder and written only at the end, so
' a failure logs the error and sends no partial HTML.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.XPath
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.HttpContext
Imports System.Security.Principal
Imports System.Security.Cryptography
Imports System.Text
Imports SautinSoft
Imports System.Globalization.CultureInfo
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Domain.GeneralMaster
Imports Cylaza.Mediware.CAS.Domain.EMR

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The type value picks the template set to load and also the title and legend variant, so the
    ''' same method serves both popups.
    ''' </summary>
    Private Sub EMR_OtherAdviceTemplate(ByVal type As String)
        Dim Gen As New GenFunction
        Dim TemplateMapping As New TemplateMappingBLL
        Dim dt As New DataTable
        Dim DataContent As New StringBuilder
        Dim tempGroup As String = ""
        Dim tempTitle As String = ""
        Try
            dt = TemplateMapping.LoadTemplate(type, Request("docode"))
            ' The serial number counts rows from 1 in the order LoadTemplate returns them, so the
            ' third row returned shows 3.
            Dim Slno As Integer = 1
            If type = "EMROTHERINVGST" Then
                tempTitle = "Other Investigations"
            Else
                tempTitle = "Other Advices"
            End If

            DataContent.Append("<div class='ClsTemplateHead' id='DivTemplateHead' align='center'>" & tempTitle & "<img src='../img/boxclose.png' alt='' class='TemplateClose' /></div>")
            DataContent.Append("<div id='DivTemplate' align='center'></div>")
            DataContent.Append("<table style='width:100%;margin-bottom:10px;' id='tblTemplates' border='0' cellspacing='0' cellpadding='2' class='TableData FS11 TableDataHover'>")
            DataContent.Append("<thead>")
            DataContent.Append("<tr class='TableHead' style='height:28px' >")
            DataContent.Append("<th style='width: 2%; height: 18px;' nowrap='nowrap'>SI#</th>")
            DataContent.Append("<th style='width: 93%; height: 18px;' align='left'>Description</th>")
            DataContent.Append("<th style='width: 5%; height: 18px;' align='center'>Select</th>")
            DataContent.Append("</tr>")
            DataContent.Append("</thead>")
            DataContent.Append("<tbody>")
            For Each drep As Object In dt.Rows
                DataContent.Append("<tr class='TableData'>")
                DataContent.Append("<td style='text-align: left;'>")
                DataContent.Append("" & Slno & " </td>")
                DataContent.Append("<td style='word-wrap:break-word;' align='left'> ")
                ' Values are HTML-encoded because they sit inside single-quoted attribute values,
                ' where characters such as quotes, < or & would otherwise break the markup.
                DataContent.Append("<input type='hidden' id='hidTempDesc' name='hidTempDesc' value='" & HttpUtility.HtmlEncode(Convert.ToString(drep("FULLDESC"))) & "'>")
                DataContent.Append("<input runat='server' type='hidden' value='" & HttpUtility.HtmlEncode(Convert.ToString(drep("GROUPID"))) & "' id='hidTempslno' />")
                ' Because drep is typed as Object, this comparison is late-bound. Only rows whose
                ' TTYPE equals "G" get the green G badge that the footer legend explains as a
                ' template group.
                If drep("TTYPE") = "G" Then
                    DataContent.Append("" & HttpUtility.HtmlEncode(Convert.ToString(drep("DESCRIPTION"))) & "<span class='Legend LGShadow Priority' style='float:right;background-color:green;color:white;width:15px;height:10px;font-size:10px;font-weight:bold;padding:1px;'>G</span></td>")
                Else
                    DataContent.Append("" & HttpUtility.HtmlEncode(Convert.ToString(drep("DESCRIPTION"))) & "</td>")
                End If
                ' Each row has one checkbox, which client script pairs with the hidden inputs in
                ' the same row.
                DataContent.Append("<td nowrap style='text-align: center;' > <input type='checkbox' id='chkSelect' /></td>")
                DataContent.Append("</tr>")
                Slno += 1
            Next
            DataContent.Append("</tbody>")
            DataContent.Append("</table>")
            DataContent.Append("<div style='position: absolute;bottom:0px;margin-top: 10px; margin-right: 5px;width:100%;background-color: #f1f1f1;text-align: right;padding: 10px 0px 4px 0px;'>")
            ' The legend is shown for every type except Other Investigations, matching the title
            ' choice made above.
            If type <> "EMROTHERINVGST" Then
                DataContent.Append("<span class='Legend LGShadow Priority' style='float:left;margin-left:10px;background-color:green;color:white;width:15px;height:10px;font-size:10px;font-weight:bold;padding:1px;'>G</span><span style='margin-left:5px;color:black;float: left;'>Template Group</span>")
            End If
            ' When LoadTemplate returns no rows, the table body stays empty and only the Close
            ' button is offered.
            If dt.Rows.Count > 0 Then
                DataContent.Append(" <input type='button' id='btnAddTemplate' value='Add' title='Add Data' class='NewButton' style='margin-right: 5px;width: 50px;' >")
            End If
            DataContent.Append("<input type='button' id='btnClose' value='Close' title='Close' class='NewButton' runat='server' style='margin-right:5px;width: 50px;'>")
            DataContent.Append("</div>")
            DataContent.Append("</div >")
            Response.Write(DataContent.ToString())
        Catch ex As Exception
            ' Exceptions are logged with the method name, message and raw URL and are not
            ' rethrown. Since nothing has been written yet, the caller receives an empty response.
            Gen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
End Class
