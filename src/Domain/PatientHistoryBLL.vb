Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientHistoryBLL

        Public Function GetDictionaryWords(ByVal sWord As String, ByVal value2 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMaritalStatus(ByVal sWord As String, ByVal orderby As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOccupations(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
