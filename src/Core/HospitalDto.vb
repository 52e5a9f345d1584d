Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Declares no members, so an instance carries no data.
    ''' </summary>
    Public Class HospitalDto


    End Class

End Namespace
