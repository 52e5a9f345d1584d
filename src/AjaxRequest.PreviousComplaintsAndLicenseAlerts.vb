' Handles three AJAX request types on the page and writes each result straight into the response
' body, either as plain flag text or as JSON. The two EMR handlers put the session's UserCode and
' a serial number into an EMRItemDto and pass it to EMRItemBLL with a doctor code. The license
' handler reads license data and a server identifier from application state. It maps the resulting
' alert onto a small key/value dictionary that the client reads.
Imports System.Web.Services
Imports System.Web
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports Cylaza.Sysatro.Security
Imports System.Web.Script.Serialization
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Passes Check through to the business layer unchanged so it can add or remove the
    ''' previous-complaints entry. The whole response body is "1" on success and "0" otherwise.
    ''' </summary>
    Private Sub EMR_CheckPrvComplaintsNeeded(ByVal DoCode As String, ByVal SlNo As Long, ByVal Check As String)
        Dim objEmritemBll As New EMRItemBLL
        Dim objEmritemDto As New EMRItemDto

        objEmritemDto.SerialNo = SlNo
        ' The session user code identifies who made the change; implementing IRequiresSessionState
        ' is what gives this page access to Session.
        objEmritemDto.UserCode = Session("UserCode")
        If objEmritemBll.AddRemovePrevious(DoCode, objEmritemDto, Check) = True Then
            Response.Write("1")
        Else
            Response.Write("0")
        End If
    End Sub
    ''' <summary>
    ''' Replies with two flags joined by a comma: load-previous first, then mandatory. For example,
    ''' "Y" and "N" give "Y,N", and any value other than Y or N becomes "0".
    ''' </summary>
    Private Sub EMR_CheckPrvComplaints(ByVal DoCode As String, ByVal SlNo As Long)
        Dim objEmritemBll As New EMRItemBLL
        Dim objEmritemDto As New EMRItemDto
        Dim strValues As String = ""
        objEmritemDto.SerialNo = SlNo
        objEmritemDto.UserCode = Session("UserCode")
        Dim dt1 As DataTable = objEmritemBll.CheckPrevious(DoCode, objEmritemDto)
        ' Only the first row is read, so the lookup must return at least one row.
        If dt1.Rows(0)("EDC_LOADPREVCOMPLAINTS") = "Y" Then
            strValues = "Y,"
        ElseIf dt1.Rows(0)("EDC_LOADPREVCOMPLAINTS") = "N" Then
            strValues = "N,"
        Else
            strValues = "0,"
        End If
        If dt1.Rows(0)("EDC_MANDATORYCOMPLAINTS") = "Y" Then
            strValues = strValues + "Y"
        ElseIf dt1.Rows(0)("EDC_MANDATORYCOMPLAINTS") = "N" Then
            strValues = strValues + "N"
        Else
            strValues = strValues + "0"
        End If
        Response.Write(strValues)
    End Sub

    Private Sub GetLicenseAlerts(ByVal ModuleCode As String, ByVal UserCode As String)
        Dim strAlerts As String = ""
        Dim alerts As New Dictionary(Of String, String)
        Dim objAppSecurity = New AppSecurity()
        Dim obj = New LicenseAlertMessage()
        Dim sr As JavaScriptSerializer

        Try
            ' License data and the server identifier come from application state, which is shared
            ' by all sessions.
            obj = objAppSecurity.GetLicenseAlert(ModuleCode, Application("LicenseData"), Application("ServerUID"))

            ' An empty alert message means there is nothing to report, so the response body is an
            ' empty string rather than JSON.
            If Not String.IsNullOrEmpty(obj.AlertMessage) Then
                alerts.Add("Message", obj.AlertMessage)
                ' Alert and Warning can be dismissed, Expired cannot, and InvalidServer sends
                ' "Stop". Any other type leaves only Message in the dictionary.
                Select Case obj.AlertType
                    Case LicenseAlertType.Alert
                        alerts.Add("MsgType", "error")
                        alerts.Add("MsgIgnorable", "True")
                    Case LicenseAlertType.Warning
                        alerts.Add("MsgType", "warning")
                        alerts.Add("MsgIgnorable", "True")
                    Case LicenseAlertType.Expired
                        alerts.Add("MsgType", "error")
                        alerts.Add("MsgIgnorable", "False")
                    Case LicenseAlertType.InvalidServer
                        alerts.Add("MsgType", "error")
                        alerts.Add("MsgIgnorable", "Stop")
                End Select

                sr = New JavaScriptSerializer()
                strAlerts = sr.Serialize(alerts)
            End If

            Response.Write(strAlerts)

        Catch ex As Exception
            ' Any failure above falls back to an expired-license reply. The dictionary is cleared
            ' first because it may already hold keys, and Add throws on a duplicate key.
            alerts.Clear()
            Try
                alerts.Add("Message", objAppSecurity.GetLicenseExpiredMessage())
                alerts.Add("MsgType", "error")
                alerts.Add("MsgIgnorable", False)
            Catch ex2 As Exception
                ' Cleared again because Message may have been added before the later failure.
                alerts.Clear()
                alerts.Add("Message", "Your license has expired.")
                alerts.Add("MsgType", "error")
                alerts.Add("MsgIgnorable", False)
            End Try
            sr = New JavaScriptSerializer()
            Response.Write(sr.Serialize(alerts))
        End Try
    End Sub

End Class
