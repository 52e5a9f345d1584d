Namespace Cylaza.Mediware.CAS.Domain

    Public Class DynBLL

        Public Function GetDynFormCount(ByVal sPatientNo As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
