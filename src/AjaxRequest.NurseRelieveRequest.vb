' Handles two nurse-station AJAX requests for relieving an inpatient. NS_RelieveRequest writes an
' HTML form fragment to the response: a read-only date box, a remarks box, a message span and
' Save/Close buttons. NS_RelieveRequestClose reads Ip_no and Pt_no from the request. If a serial
' number already exists for that pair, it closes that entry; otherwise it saves a new one under a
' fresh serial. On either path it then updates the status with BD_CODE and RT_CODE. Both methods
' log exceptions and do not rethrow them.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Cylaza.Sysatro.Security
Imports System.Web.Mail
Imports System.IO
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Math
Imports System.Reflection
Imports System.EventArgs
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Drawing.Color
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web.UI.Page
Imports System.Text
Partial Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "Nurse Station"
    ''' <summary>
    ''' Reads no request values and only emits markup. Client script must find elements by the ids
    ''' txtRelDate, txtRemarks, msg, btnReffRequest and btnReffClose, so renaming any of them breaks
    ''' that lookup.
    ''' </summary>
    Private Sub NS_RelieveRequest()
        Dim gen As New GenFunction
        Dim objVisitBLL As New VisitBLL
        Dim obVisitDto As New VisitDto
        Dim dt As New System.Data.DataTable
        Dim strb As New StringBuilder
        Try


            strb.Append("<div align='center' style='  border: 1px solid rgb(245, 228, 228);  height: 28px; margin-bottom: 6px;'></div>")
            strb.Append("<table style='width:100%;margin-bottom:10px;padding:5px;' id='tblEmadmission'>")
            strb.Append("<tr>")
            strb.Append("<td style='display:none;'>Date:")
            strb.Append("</td>")
            ' The user cannot type here; the placeholder only shows the expected date format.
            strb.Append("<td><input  type='text' readonly='readonly' id='txtRelDate' placeholder='DD/MM/YYYY HH:MM AM/PM' maxlength='25' style='width: 80%;' />")
            strb.Append("</td>")
            strb.Append("</tr>")
            strb.Append("<tr>")
            strb.Append("<td>Remarks:")
            strb.Append("</td>")
            ' The maxlength of 150 is enforced only by the browser.
            strb.Append("<td> <textarea type='text' id='txtRemarks' autocomplete='off' maxlength='150' style='width: 95%; height: 50px;resize: none;' ></textarea>")
            strb.Append("</td>")
            strb.Append("</tr>")
            strb.Append("<tr>")
            ' Starts empty and is the element with id msg for messages.
            strb.Append("<span style='color:red;padding:3px;display:block;width:100%' id='msg'></span>")
            strb.Append("</tr>")
            strb.Append("<tr>")
            strb.Append("</tr>")
            strb.Append("<tr>")
            strb.Append("</td>")
            strb.Append("</td>")
            strb.Append("</tr>")
            strb.Append("<tr>")
            strb.Append("</td>")
            strb.Append("</td>")
            strb.Append("</tr>")


            strb.Append("<tr>")
            strb.Append("<td colspan='2' align='center' >")
            strb.Append("<div style='margin-top: 2px;  border: 1px solid rgb(245, 228, 228);  height: 31px;text-align: right;' >")
            strb.Append("<input type='button' id='btnReffRequest' class='NewButton' style='width:65px;' name='btnReffRequest' value='Save' >")
            strb.Append("<input type='button' id='btnReffClose' style='width:65px;margin-left:5px;margin-top: 1px;' class='NewButton' name='btnReffClose' value='Close ' >")
            strb.Append("</td>")
            strb.Append("</div >")
            strb.Append("</tr>")

            strb.Append("</table>")
            ' The fragment is written in one call after it is fully built, so an exception while
            ' building writes nothing.
            Response.Write(strb.ToString)
        Catch ex As Exception
            ' The caller gets an empty response; the method name, message and raw URL go only to
            ' the log.
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    Private Function NS_RelieveRequestClose() As Boolean
        Dim gen As New GenFunction
        Dim objVisitBLL As New VisitBLL
        Dim obVisitDto As New VisitDto
        Dim dt As New System.Data.DataTable
        Dim sbr As New StringBuilder
        Dim obBLLIP As New InPatientBLL
        Dim obj As New NurseStationBLL
        Dim objMaxDoctorAdvice As DoctorAdviceDto

        Dim dtResult As DataTable
        Try
            ' Taken from the server clock; it is passed with Session HoCode when a new serial
            ' number is requested.
            Dim year As Integer = DateTime.Now.Year

            ' An empty string means no serial exists for this Ip_no and Pt_no, which leads to the
            ' Else branch.
            Dim seriano As String = obj.GeSerialNumberForRR(Request("Ip_no"), Request("Pt_no"))
            If seriano <> "" Then
                ' Closes the existing entry with its serial and the RRRemarks text, before the
                ' status update below.
                obBLLIP.RelieveRequestClose(Request("Ip_no"), seriano, Request("RRRemarks"), DateTime.MinValue)
                obj.RRUpdateStatus(Request("Ip_no"), Request("Pt_no"), Request("BD_CODE"), Request("RT_CODE"), DateTime.MinValue)
            Else
                ' A new serial is fetched only on this path, so an existing entry keeps its own
                ' serial.
                Dim serialno As String = obj.GetSerialNumberForRelieveRequest(year, Session("HoCode"))
                Dim saverelrequest As Boolean = obj.RelieveRequestSave(Request("Ip_no"), Request("Pt_no"), serialno, Request("Pt_Name"), Session("HoCode"), Request("RRRemarks"), Request("DMC_SLNO"))

                ' The status update is skipped when the save fails, so the status never changes
                ' without a saved entry.
                If saverelrequest = True Then
                    obj.RRUpdateStatus(Request("Ip_no"), Request("Pt_no"), Request("BD_CODE"), Request("RT_CODE"), DateTime.MinValue)
                Else
                    Return False
                End If
            End If
            ' Both paths return True unless a new request fails to save. After a logged exception, control falls past this line and
            ' the function returns False, the Boolean default.
            Return True
        Catch ex As Exception
            ' Any failure in the BLL calls ends here, including one between the close or save and
            ' the status update.
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Function
#End Region

End Class
