Namespace Cylaza.Mediware.CAS.Domain

    Public Class HospitalBLL

        Public Function GetTaxes(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
