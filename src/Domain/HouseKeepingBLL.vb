Namespace Cylaza.Mediware.CAS.Domain

    Public Class HouseKeepingBLL

        Public Function GetDepartment(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmployee(ByVal value1 As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function RetriveHKLocation(ByVal value1 As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
