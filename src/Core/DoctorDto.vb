Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Three String properties with no logic; each reads Nothing until set.
    ''' </summary>
    Public Class DoctorDto

        Public Property DocName As String

        Public Property DoCode As String

        Public Property Speciality As String

    End Class

End Namespace
