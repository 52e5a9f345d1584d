Namespace Cylaza.Mediware.CAS.Domain

    Public Class OPBillBLL

        Public Function GetRPSalutation(ByVal sWhere As String, ByVal orderby As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
