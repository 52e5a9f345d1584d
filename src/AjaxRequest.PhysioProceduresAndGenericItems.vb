' Builds HTML fragments for AJAX calls: a checkbox list of physiotherapy procedures, and pharmacy
' lists of item details, generic names or supplier names. Each method gets a DataTable from a
' domain BLL object, passes every field through HtmlText, and collects the markup in a
' StringBuilder. The whole string is written to Response in a single call once building is done.
' Any exception is caught and logged with the method name and raw URL, so the client receives
' nothing for that request.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Convert
Imports System.Web.UI.Page
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports ReportManagement
Imports Telerik.Web.UI
Imports System.Web.Configuration
Imports System.Text
Imports Cylaza.Mediware.HMS
Imports Microsoft.VisualBasic
Imports ReportActns
Imports System.Data.Common
Imports System.Web.HttpContext
Imports System.Security.Cryptography
Imports System.Web.UI
Imports Cylaza.Mediware.Shared
Imports System.Security.Principal
Imports System.Reflection
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Writes the procedure picker; the lookup is made only for "IP" visits and is driven by DoCode
    ''' and the search Word.
    ''' </summary>
    Private Sub LoadPhysioProcedures(ByVal VisitSlno As String, ByVal Pt_No As String, ByVal DoCode As String, ByVal OPIP As String, ByVal Word As String)
        Dim PhysioSechedule As New Cylaza.Mediware.CAS.Domain.PhysiotherapyScheduleBLL
        Dim GenFunctions As New GenFunction
        Dim StrBuilder As New StringBuilder
        ' Dt starts as an empty table, so when OPIP is not "IP" the row check below sees zero rows
        ' and the warning branch runs instead of failing on Nothing.
        Dim Dt As New DataTable

        ' Running counter for the Sl# column, incremented before each row so the first row shows
        ' 1.
        Dim i As Integer = 0
        Try
            If OPIP = "IP" Then
                Dt = PhysioSechedule.Loadproceduresip(DoCode, Word)
            End If
            If (Dt.Rows.Count > 0) Then
                StrBuilder.AppendLine("<table id='tblprocedurelist' class='CommonTable dataTable' width='100%' border='0' cellspacing='0' >")
                StrBuilder.AppendLine("<thead><tr><th style='width: 5%;'>Sl#</th><th style='width: 20%;'>Procedure</th><th style='width: 10%;'>Select</th>")
                StrBuilder.AppendLine("<th style='display:none;'>HiidenFields</th></tr></thead>")
                StrBuilder.AppendLine("<tbody>")
                For Each dr In Dt.Rows
                    i = i + 1
                    StrBuilder.AppendLine("<tr  class='RwData'><td id='thsl' class='tblRwIndx'>" & i & "</td>")
                    StrBuilder.AppendLine("<td>" & HtmlText(dr("PDC_DESC")) & "</td>")
                    StrBuilder.AppendLine("<td><input type='checkbox'   runat='server' id='chkpSelect'  /></td>")
                    ' The procedure code and description sit in hidden inputs inside a hidden
                    ' cell, so each row carries both values beside its visible checkbox.
                    StrBuilder.AppendLine("<td style='display:none;'><input type='hidden' id='hidprocode' runat='server' value='" & HtmlText(dr("pd_code")) & "'/><input type='hidden' id='hidproc' runat='server' value='" & HtmlText(dr("PDC_DESC")) & "'/></td>")
                    StrBuilder.AppendLine("</tr>")

                Next
                StrBuilder.AppendLine("</tbody>")
                ' The Cancel and Ok buttons go in a final four-column row after the body, and only
                ' when at least one procedure was found.
                StrBuilder.AppendLine("   <tr><td colspan='4'><input type='button' style='float:right;margin-right:10px;width:50px;' id='btncancel' value='Cancel' title='Cancel' class='NewButton' runat='server'/>")
                StrBuilder.AppendLine("  <input type='button' style='float:right;margin-right:10px;width:50px;' id='btnaddprocedure' value='Ok' title='Add Procedure' class='NewButton proclist' /></td>")
            Else

                StrBuilder.AppendLine("<div id='DivWarning' style='color:rgba(255,0,0,0.98);margin-left:2%;' runat='server'>No matching records found...</div>")
            End If
            StrBuilder.AppendLine("</table>")
            ' Markup is written in one call at the end, so an exception while building rows leaves
            ' the response empty rather than half-written.
            Response.Write(StrBuilder.ToString)
        Catch ex As Exception
            ' Logs the current method name through reflection, the message and the raw request
            ' URL; nothing is sent to the client.
            GenFunctions.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub 'LoadPhysioProcedures

    ''' <summary>
    ''' infoType picks the list: "IN" (the default) gives item, category and manufacturer; "GC"
    ''' gives generic names; "SU" gives supplier names. Any other value writes an empty response.
    ''' </summary>
    Private Sub GetItemWiseGenericList(ByVal code As String, ByVal SrStr As String, Optional ByVal infoType As String = "IN")
        Dim PharmStore As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL
        ' Created up front so the Finally block can dispose it even when no branch assigns a query
        ' result.
        Dim DataT As New DataTable
        Dim strBuild As New StringBuilder
        Try
            If infoType = "IN" Then
                DataT = PharmStore.GetItemWiseInformation(code, SrStr)

                ' The header and body are emitted only when rows exist, and no enclosing table
                ' element is written, so zero rows produce an empty response.
                If DataT.Rows.Count > 0 Then
                    strBuild.AppendLine("<thead>")
                    strBuild.AppendLine("<th style='width:65%;'>ITEM </th>")
                    strBuild.AppendLine("<th style='width:20%;' >CATEGORY</th>")
                    strBuild.AppendLine("<th style='width:15%;'>MANUFACTURER</th>")
                    strBuild.AppendLine("</thead><tbody>")
                    For Each drow As DataRow In DataT.Rows
                        strBuild.AppendLine("<tr>")
                        strBuild.AppendLine("<td style='white-space: initial;width:65%;'>" & HtmlText(drow("ITC_DESC")) & "</td>")
                        strBuild.AppendLine("<td style='width:20%;'>" & HtmlText(drow("mcc_alias")) & "</td>")
                        strBuild.AppendLine("<td style='width:15%;'>" & HtmlText(drow("MFC_DESC")) & "</td>")
                        ' Three hidden cells carry CMC_DESC, IT_CODE and cm_code with each item
                        ' row, beside the three visible columns.
                        strBuild.AppendLine("<td style='display:none'><input type='hidden' id='hdnCM' value='" & HtmlText(drow("CMC_DESC")) & "'/></td>")
                        strBuild.AppendLine("<td style='display:none'><input type='hidden' id='hdnIT' value='" & HtmlText(drow("IT_CODE")) & "'/></td>")
                        strBuild.AppendLine("<td style='display:none'><input type='hidden' id='hdnCMCG' value='" & HtmlText(drow("cm_code")) & "'/></td>")
                        strBuild.AppendLine("</tr>")
                    Next
                    strBuild.AppendLine("</tbody>")
                End If

            ElseIf infoType = "GC" Then
                ' The "GC" and "SU" fragments have no header: just a tbody with one single-cell
                ' row per result.
                DataT = PharmStore.GetGenericList(code)
                If DataT.Rows.Count > 0 Then
                    strBuild.AppendLine("<tbody>")
                    For Each dtrow As DataRow In DataT.Rows
                        strBuild.AppendLine("<tr>")
                        strBuild.AppendLine("<td>" & HtmlText(dtrow("gec_desc")) & "</td>")
                        strBuild.AppendLine("</tr>")
                    Next
                    strBuild.AppendLine("</tbody>")
                End If
            ElseIf infoType = "SU" Then
                DataT = PharmStore.GetItemSupplyerInformation(code)
                If DataT.Rows.Count > 0 Then
                    strBuild.AppendLine("<tbody>")
                    For Each dtrw As DataRow In DataT.Rows
                        strBuild.AppendLine("<tr>")
                        strBuild.AppendLine("<td>" & HtmlText(dtrw("suc_name")) & "</td>")
                        strBuild.AppendLine("</tr>")
                    Next
                    strBuild.AppendLine("</tbody>")
                End If
            End If
            ' An exception before this point is caught and logged, so the response stays
            ' empty.
            Response.Write(strBuild.ToString)
        Catch ex As Exception
            Dim GenFunctions As New GenFunction
            GenFunctions.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Runs on success and on failure; for an unrecognised infoType it disposes the empty
            ' table created at the top.
            DataT.Dispose()
        End Try
    End Sub

End Class
