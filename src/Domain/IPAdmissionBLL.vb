Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPAdmissionBLL

        Public Function checkvip(ByVal ptno As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
