Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Three independent flags, each of which defaults to False until set.
    ''' </summary>
    Public Class UserRightsDto

        Public Property Add As Boolean

        Public Property Delete As Boolean

        Public Property Edit As Boolean

    End Class

End Namespace
