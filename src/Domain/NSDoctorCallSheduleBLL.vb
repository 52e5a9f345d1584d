Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSDoctorCallSheduleBLL

        Public Function GetDoctorCallStatus(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
