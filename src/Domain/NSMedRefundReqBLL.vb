Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSMedRefundReqBLL

        Public Function GetItemWiseDetl(ByVal value1 As String, ByVal itcode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPharmacy(ByVal sWord As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
