' Stand-in for the licence library that the hospital system ships (it reads the licence data
' and the server's id from the application state). No licence can be had here, so this
' stand-in always refuses: every module's licence is reported expired.
Namespace Cylaza.Sysatro.Security

    Public Enum LicenseAlertType
        None = 0
        Alert = 1
        Warning = 2
        Expired = 3
        InvalidServer = 4
    End Enum

    Public Class LicenseAlertMessage
        Public Property AlertMessage As String
        Public Property AlertType As LicenseAlertType
    End Class

    Public Class AppSecurity

        Public Function GetLicenseAlert(ByVal ModuleCode As String, ByVal LicenseData As Object, ByVal ServerUID As Object) As LicenseAlertMessage
            Return New LicenseAlertMessage With {.AlertMessage = GetLicenseExpiredMessage(), .AlertType = LicenseAlertType.Expired}
        End Function

        Public Function GetLicenseExpiredMessage() As String
            Return "No valid licence was found for this installation."
        End Function

    End Class

End Namespace
