Namespace Cylaza.Mediware.CAS.Core

    Public Class FilesDto

        ''' <summary>
        ''' Its single member, None = 0, is also the value of an unset FileTypes.
        ''' </summary>
        Public Enum FileTypes
            None = 0
        End Enum


    End Class

End Namespace
