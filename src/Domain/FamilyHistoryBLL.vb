Namespace Cylaza.Mediware.CAS.Domain

    Public Class FamilyHistoryBLL

        Public Function GetDictionaryWords(ByVal sWord As String, ByVal value2 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
