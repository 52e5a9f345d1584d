Namespace Cylaza.Mediware.CAS.Core

    Public Class EMRItemDto

        Public Property Description As String

        Public Property EdnRepKey As String

        Public Property ItemType As Object

        Public Property SerialNo As Long

        Public Property SortOrder As Long

        Public Property UserCode As Object

    End Class

End Namespace
