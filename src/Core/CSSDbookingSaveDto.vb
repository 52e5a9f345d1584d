Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Flat properties with no validation; Slno reads 0 until set, and startTime and endTime read
    ''' Date.MinValue.
    ''' </summary>
    Public Class CSSDbookingSaveDto

        Public Property endTime As Date

        Public Property Equipment As String

        Public Property Remarks As String

        Public Property Slno As Long

        Public Property startTime As Date

        ' The other fields of the booking, carried over when it is copied or moved.
        Public Property PatientNo As String

        Public Property PatientName As String

        Public Property DoCode As String

        ''' <summary>
        ''' Object rather than Date, so DOB may be a date, DBNull or Nothing.
        ''' </summary>
        Public Property DOB As Object

        Public Property Gender As String

        Public Property Address1 As String

        Public Property Email As String

        Public Property Mobile As String

        Public Property Confirm As String

        Public Property UserCode As String

    End Class

End Namespace
