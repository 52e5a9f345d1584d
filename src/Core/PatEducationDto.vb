Namespace Cylaza.Mediware.CAS.Core

    Public Class PatEducationDto


    End Class

End Namespace
