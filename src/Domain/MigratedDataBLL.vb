Namespace Cylaza.Mediware.CAS.Domain

    Public Class MigratedDataBLL

        ''' <summary>The diagnoses of an in-patient stay that came from the old system, the latest entry first.</summary>
        Public Function GetIpDiagnosis(ByVal pt_no As String, ByVal ip_no As String) As DataTable
            Return DataHelper.GetTable("SELECT ENTDATE, ICD_LEVEL, ICD_TYPE, ICD_CODE, ICC_ORGICDCODE, ICD_DESC, STARTDATE, STATUS, ENDDATE, USERNAME FROM MIGRATED_IP_DIAGNOSIS WHERE PT_NO = @p0 AND IP_NO = @p1 ORDER BY ENTDATE DESC, MD_SLNO DESC", pt_no, ip_no)
        End Function

        ''' <summary>The treatment summary of an in-patient stay that came from the old system (doctor notes, investigation orders, prescription).</summary>
        Public Function GetIPTreatmentSummary(ByVal pt_no As String, ByVal ip_no As String) As DataTable
            Return DataHelper.GetTable("SELECT IPC_DOCTORNOTES AS ipc_DoctorNotes, IPC_INVGSTORDER AS ipc_InvgstOrder, IPC_PRESCRIPTION AS ipc_Prescription FROM MIGRATED_IP_TREATMENT WHERE PT_NO = @p0 AND IP_NO = @p1", pt_no, ip_no)
        End Function

    End Class

End Namespace
