Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Declares no members, so an instance carries no data of its own.
    ''' </summary>
    Public Class VisitDto


    End Class

End Namespace
