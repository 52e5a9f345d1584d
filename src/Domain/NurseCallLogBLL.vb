Namespace Cylaza.Mediware.CAS.Domain

    Public Class NurseCallLogBLL

        Public Function GetCallLogPurpose(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
