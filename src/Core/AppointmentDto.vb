Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Holds one appointment booking as flat properties with no logic of its own, so every value
    ''' must be filled by the code that creates the instance.
    ''' </summary>
    Public Class AppointmentDto

        ''' <summary>The booking's serial (APPOINTMENT.APBK_SLNO).</summary>
        Public Property ApBk_SLNO As Long

        Public Property ApBk_AppArrivalMark As String

        Public Property ApBk_AppCancel As String

        Public Property ApBk_AppCancelRemark As String

        Public Property ApBk_AppConfirm As String

        ''' <summary>
        ''' ApBk_AppDate, ApBk_AppFrom and ApBk_AppTo are plain Date values, so an unset one reads
        ''' as Date.MinValue rather than Nothing.
        ''' </summary>
        Public Property ApBk_AppDate As Date

        Public Property ApBk_AppFrom As Date

        Public Property ApBk_AppHospitalCode As String

        ''' <summary>
        ''' Object-typed properties like this one can hold DBNull or Nothing as well as a value, so
        ''' a reader must test for those before converting.
        ''' </summary>
        Public Property ApBk_AppMode As Object

        Public Property ApBk_AppRemarks As String

        Public Property ApBk_ApproxTime As String

        Public Property ApBk_AppStandBy As String

        Public Property ApBk_AppTo As Date

        ''' <summary>
        ''' An Integer that reads 0 when never set.
        ''' </summary>
        Public Property ApBk_AppToken As Integer

        Public Property ApBk_AppUserCode As Object

        Public Property ApBk_DoctorCode As String

        Public Property ApBk_LocalHospitalCode As String

        Public Property ApBk_OPDCode As String

        Public Property ApBk_PtAddress As Object

        Public Property ApBk_PtEmail As Object

        Public Property ApBk_PtMobile As Object

        ''' <summary>
        ''' ApBk_PtAddress, ApBk_PtEmail, ApBk_PtMobile and ApBk_PtName are Object while ApBk_PtNo
        ''' and ApBk_PtPhone are String, so the two groups need different null checks.
        ''' </summary>
        Public Property ApBk_PtName As Object

        Public Property ApBk_PtNo As String

        Public Property ApBk_PtPhone As String

        Public Property ApBk_PtSalutationCode As String

        Public Property ApBk_ScheduleSerial As String

        Public Property ApBk_SessionCode As String

        Public Property ApcActFeeSlno As String

        Public Property ApcCollectFee As String

        Public Property ApcDocConsType As Object

        Public Property ApcReceiptSlno As String

        ''' <summary>
        ''' A Double, unlike the Long ApBk_SLNO, so it can carry a fractional value.
        ''' </summary>
        Public Property ApnSerialNo As Double

        Public Property OPC_KEY As String

        Public Property UserCode As Object

    End Class

End Namespace
