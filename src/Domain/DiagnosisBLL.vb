Namespace Cylaza.Mediware.CAS.Domain

    Public Class DiagnosisBLL

        Public Function CheckIfProcMappedToICD(ByVal lstICDCode As List(Of String), ByVal value2 As Object, ByVal value3 As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function GetItems(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String, ByVal sFilter2 As String, ByVal value5 As Integer, ByVal ptNo As String, ByVal visitNo As String, ByVal oPIP As String, ByVal value9 As String, ByVal entryMode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The out-patient diagnoses of the patient: those of the consultation encounterID (0: of every
        ''' consultation), of the doctor doCode when given; OPN_KEY, ICD_LEVEL (1 primary, 2 secondary),
        ''' ICD_TYPE (1 provisional), ICD_CODE, ICD_DESC, ICD_VERSION, primary first.
        ''' </summary>
        Public Function LoadDiagnosis(ByVal pt_no As String, ByVal encounterID As Long, ByVal doCode As String, ByVal value4 As String) As DataTable
            Return DataHelper.GetTable("SELECT D.OPN_KEY, D.PDN_STATUS AS ICD_LEVEL, D.ICD_TYPE, D.ICD_CODE, NVL(D.PDC_DIAGNOSIS, I.ICC_DESC) AS ICD_DESC, I.ICC_VERSION AS ICD_VERSION, D.DO_CODE, D.PDD_DATE FROM PATIENT_DIAGNOSIS D LEFT JOIN ICD I ON I.IC_CODE = D.ICD_CODE WHERE D.PT_NO = @p0 AND D.OPN_KEY IS NOT NULL AND (@p1 = 0 OR D.OPN_KEY = @p1) AND (NVL(@p2, '') = '' OR D.DO_CODE = @p2) ORDER BY D.PDN_STATUS, D.PD_SLNO", pt_no, encounterID, doCode)
        End Function

        Public Function SaveFavourite(ByVal lstFav_Diag As List(Of Cylaza.Mediware.CAS.Core.DiagnosisDto)) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
