Namespace Cylaza.Mediware.CAS.Core

    Public Class FilesDto


    End Class

End Namespace
