Namespace Cylaza.Mediware.CAS.Domain

    Public Class DentalOrderingBLL

        Public Function GetActiveProcedures(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDentalCategories(ByVal sWord As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDentalCategory() As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetToothName(ByVal pdcCode As String, ByVal sWord As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
