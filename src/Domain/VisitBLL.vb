Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' An instance carries no state, so any one serves as well as another.
    ''' </summary>
    Public Class VisitBLL


    End Class

End Namespace
