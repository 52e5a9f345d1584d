Namespace Cylaza.Mediware.CAS.Domain

    Public Class PharmacyStoreBLL

        Public Function GetGenericList(ByVal code As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetItemSupplyerInformation(ByVal code As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetItemWiseInformation(ByVal code As String, ByVal srStr As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
