Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSSurgeryRescheduleListBLL

        Public Function GetReSchDetl(ByVal tbslno As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
