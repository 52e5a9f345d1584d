Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPPrescriptionBLL

        Public Function GetDosageQty(ByVal freqCode As Integer) As Double
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicienStatuscount(ByVal iPNo As String, ByVal itemCode As String) As Object
            Throw New NotImplementedException()
        End Function

        ''' <summary>The in-patients' medicine requisitions raised from fromDate to toDate (whole days) and still pending.</summary>
        Public Function GetpendingDrugRequisition(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataHelper.GetTable("SELECT MQ_SLNO, IP_NO, PT_NO, MQD_DATE FROM MED_REQUISITION WHERE MQC_STATUS = 'P' AND MQD_DATE >= @p0 AND MQD_DATE < @p1 ORDER BY MQ_SLNO", fromDate.Date, toDate.Date.AddDays(1))
        End Function

        Public Function LoadPrescription(ByVal value1 As Integer, ByVal value2 As Object, ByVal value3 As String, ByVal value4 As String, ByVal value5 As Object, ByVal value6 As String, ByVal value7 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
