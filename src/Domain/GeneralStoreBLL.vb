Namespace Cylaza.Mediware.CAS.Domain

    Public Class GeneralStoreBLL

        Public Function GetBatchDetailsForMedicine(ByVal medCode As String, ByVal outletCode As String, ByVal value3 As String, ByVal batchDesc As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetChildDataForSRMarkingBySlNo(ByVal sIC_SLNO As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicineListForOutlet(ByVal outletCode As String, ByVal sWord As String, ByVal value3 As Boolean, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function MedStockFromPharmecy(ByVal phCode As String, ByVal sWord As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function MedStockFromStore(ByVal stCode As String, ByVal sWord As String) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
