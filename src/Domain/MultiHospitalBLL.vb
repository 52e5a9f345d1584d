Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Holds no members, so it runs no queries and keeps no state.
    ''' </summary>
    Public Class MultiHospitalBLL


    End Class

End Namespace
