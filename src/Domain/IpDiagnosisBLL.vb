Namespace Cylaza.Mediware.CAS.Domain

    Public Class IpDiagnosisBLL

        ''' <summary>
        ''' The diagnoses of the patient's admission ipNo (ENTDATE, ICD_LEVEL 1 primary 2 secondary, ICD_TYPE 1
        ''' provisional, ICD_CODE, ICD_DESC, DOC_NAME), primary first; of the doctor doCode when given.
        ''' </summary>
        Public Function LoadDiagnosis(ByVal pt_no As String, ByVal opnKey As Object, ByVal value3 As Object, ByVal doCode As String, ByVal ipNo As String, ByVal value6 As String) As DataTable
            Return DataHelper.GetTable("SELECT D.PDD_DATE AS ENTDATE, D.PDN_STATUS AS ICD_LEVEL, D.ICD_TYPE, D.ICD_CODE, NVL(D.PDC_DIAGNOSIS, I.ICC_DESC) AS ICD_DESC, I.ICC_VERSION AS ICD_VERSION, DR.DOC_NAME FROM PATIENT_DIAGNOSIS D LEFT JOIN ICD I ON I.IC_CODE = D.ICD_CODE LEFT JOIN DOCTOR DR ON DR.DO_CODE = D.DO_CODE WHERE D.PT_NO = @p0 AND D.IP_NO = @p1 AND (NVL(@p2, '') = '' OR D.DO_CODE = @p2) ORDER BY D.PDN_STATUS, D.PD_SLNO", pt_no, ipNo, doCode)
        End Function

    End Class

End Namespace
