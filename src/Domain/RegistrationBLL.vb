Namespace Cylaza.Mediware.CAS.Domain

    Public Class RegistrationBLL

        Public Function GetPendingVisitRequisitionDetails(ByVal value1 As String, ByVal hoCode As Object, ByVal value3 As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
