Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPPrescriptionBLL

        Public Function GetDosageQty(ByVal freqCode As Integer) As Double
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicienStatuscount(ByVal iPNo As String, ByVal itemCode As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetpendingDrugRequisition(ByVal value1 As Object, ByVal today As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadPrescription(ByVal value1 As Integer, ByVal value2 As Object, ByVal value3 As String, ByVal value4 As String, ByVal value5 As Object, ByVal value6 As String, ByVal value7 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
