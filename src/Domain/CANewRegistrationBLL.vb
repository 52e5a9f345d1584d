Namespace Cylaza.Mediware.CAS.Domain

    Public Class CANewRegistrationBLL

        Public Function GetDoctors(ByVal word As String, ByVal callFrom As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
