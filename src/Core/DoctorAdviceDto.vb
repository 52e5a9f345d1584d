Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Declares no members, so an instance carries no data at all.
    ''' </summary>
    Public Class DoctorAdviceDto


    End Class

End Namespace
