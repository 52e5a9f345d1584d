Namespace Cylaza.Mediware.CAS.Core

    Public Class PatEducationDto

        ''' <summary>
        ''' Only None exists, which is also the default of an unset value.
        ''' </summary>
        Public Enum ShareTypes
            None = 0
        End Enum


    End Class

End Namespace
