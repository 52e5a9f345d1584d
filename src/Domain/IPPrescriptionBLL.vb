Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPPrescriptionBLL

        Public Function GetDosageQty(ByVal freqCode As Integer) As Double
            ' The quantity a day of the frequency.
            Return Val(Convert.ToString(DataHelper.GetScalar("SELECT DSN_QTY FROM DOSAGE_FREQUENCY WHERE DS_CODE = @p0", freqCode)))
        End Function

        Public Function GetMedicienStatuscount(ByVal iPNo As String, ByVal itemCode As String) As Object
            ' How many active prescriptions of the item the in-patient has.
            Return DataHelper.GetScalar("SELECT COUNT(*) FROM IP_PRESCRIPTION WHERE IP_NO = @p0 AND IT_CODE = @p1 AND IPC_STATUS = 'A'", iPNo & "", itemCode & "")
        End Function

        ''' <summary>The in-patients' medicine requisitions raised from fromDate to toDate (whole days) and still pending.</summary>
        Public Function GetpendingDrugRequisition(ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataHelper.GetTable("SELECT MQ_SLNO, IP_NO, PT_NO, MQD_DATE FROM MED_REQUISITION WHERE MQC_STATUS = 'P' AND MQD_DATE >= @p0 AND MQD_DATE < @p1 ORDER BY MQ_SLNO", fromDate.Date, toDate.Date.AddDays(1))
        End Function

        ''' <summary>
        ''' The medicines prescribed to the admission value2 (the prescription value1 when above 0, those of
        ''' the verbal order value5 when it is above 0) with generic, frequency, route and status.
        ''' </summary>
        Public Function LoadPrescription(ByVal value1 As Integer, ByVal value2 As Object, ByVal value3 As String, ByVal value4 As String, ByVal value5 As Object, ByVal value6 As String, ByVal value7 As String) As DataTable
            Return DataHelper.GetTable("SELECT P.IPP_SLNO, P.IT_CODE, NVL(I.ITC_DESC, '') AS MedicineName, NVL(G.CMC_DESC, '') AS GenericName, P.IPN_DOSAGE AS Dosage, " &
                "F.FMC_DESC AS Frequency, P.IPC_ROUTE AS Route, P.IPN_PERIOD AS Period, P.IPC_REMARKS AS Remarks, P.IPN_ORDERSTATUS AS Status " &
                "FROM IP_PRESCRIPTION P LEFT JOIN ITEM_MASTER I ON I.IT_CODE = P.IT_CODE LEFT JOIN GENERIC G ON G.CM_CODE = I.CM_CODE LEFT JOIN FREQUENCY F ON F.FM_CODE = P.FM_CODE " &
                "WHERE P.IP_NO = @p0 AND (@p1 = 0 OR P.IPP_SLNO = @p1) AND (@p2 = 0 OR P.VO_SLNO = @p2) ORDER BY P.IPP_SLNO",
                If(value2, "").ToString(), value1, CInt(Val(If(value5, 0).ToString())))
        End Function

    End Class

End Namespace
