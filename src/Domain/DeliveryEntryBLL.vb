Namespace Cylaza.Mediware.CAS.Domain

    Public Class DeliveryEntryBLL

        Public Function GetAnesthesiaType(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDeliveryType(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetUnits(ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
