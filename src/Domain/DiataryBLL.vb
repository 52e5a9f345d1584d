Namespace Cylaza.Mediware.CAS.Domain

    Public Class DiataryBLL

        Public Function LoadParameters() As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
