Namespace Cylaza.Mediware.CAS.Domain

    Public Class POAMasterBLL

        Public Function POARetrieveAsDt(ByVal searchCriteria As String, ByVal searchAll As Object) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
