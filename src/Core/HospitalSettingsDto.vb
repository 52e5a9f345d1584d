Namespace Cylaza.Mediware.CAS.Core

    Public Class HospitalSettingsDto

        ''' <summary>
        ''' SlotBased and ScheduleMode share 0, and APPToken and SessionBasedMode share 1.
        ''' CheckSlotIsFree's session-mode test therefore also matches APPToken and checks by
        ''' session and token.
        ''' </summary>
        Public Enum AppointmentModes
            SlotBased = 0
            APPToken = 1
            ScheduleMode = 0
            SessionBasedMode = 1
        End Enum

        Public Property AppointmentMode As AppointmentModes

        Public Property CentralHospital As Boolean

        Public Property DefaultUnitOfTemp As String

        Public Property DichargeHours As Integer

        Public Property Docwisepatremarks As String

        Public Property FtpImagePath As String

        Public Property FtpPassword As String

        Public Property FtpUserName As String

        Public Property HideDrHomePageData As String

        Public Property HospitalDecimal As Integer

        Public Property Pharmacywisemedicine As Boolean

        Public Property ShowAdmitDateInList As String

        Public Property ShowNSIplist As String

        Public Property ShowPatientTypeInList As String

        ''' <summary>
        ''' getHospitalTimeFormatType reports a 24-hour clock when this format contains "H" (e.g.
        ''' "HH:mm") and a 12-hour clock otherwise.
        ''' </summary>
        Public Property TimeformatCAS As String

        Public Property WebImagePath As String

    End Class

End Namespace
