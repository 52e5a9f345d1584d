Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPBedStatusBLL

        Public Function GetBeddetails(ByVal bedNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
