Namespace Cylaza.Mediware.CAS.Domain

    Public Class LinesAndTubesCareBLL

        Public Function GetDoctorsList(ByVal sFilter As String, ByVal userMode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
