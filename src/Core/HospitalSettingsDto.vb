Namespace Cylaza.Mediware.CAS.Core

    Public Class HospitalSettingsDto

        Public Property AppointmentMode As Object

        Public Property CentralHospital As Boolean

        Public Property DefaultUnitOfTemp As String

        Public Property DichargeHours As Object

        Public Property Docwisepatremarks As String

        Public Property FtpImagePath As String

        Public Property FtpPassword As String

        Public Property FtpUserName As String

        Public Property HideDrHomePageData As String

        Public Property HospitalDecimal As Object

        Public Property Pharmacywisemedicine As Boolean

        Public Property ShowAdmitDateInList As String

        Public Property ShowNSIplist As String

        Public Property ShowPatientTypeInList As String

        Public Property TimeformatCAS As Object

        Public Property WebImagePath As String

    End Class

End Namespace
