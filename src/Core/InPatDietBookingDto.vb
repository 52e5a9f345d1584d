Namespace Cylaza.Mediware.CAS.Core

    Public Class InPatDietBookingDto

        ''' <summary>
        ''' Kept as a string, so the number is stored exactly as given.
        ''' </summary>
        Public Property InPatNo As String

        Public Property PatientNo As String

    End Class

End Namespace
