Namespace Cylaza.Mediware.CAS.Domain

    Public Class FrequencyBLL

        Public Function GetFrequencies(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal sWord As String, ByVal consultType As String, ByVal prescRegLang As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
