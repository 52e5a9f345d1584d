Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPMedicineRequestBLL

        Public Function GetCommonMedPackage(ByVal searchVal As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetGenericsforNS(ByVal pharmacyCode As String, ByVal searchVal As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicineforIV(ByVal searchval As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicineList(ByVal pharmacyCode As String, ByVal searchVal As String, ByVal genCode As String, ByVal hideNonSaleableItem As Boolean, ByVal blockZeroStockMedicine As String, ByVal scCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
