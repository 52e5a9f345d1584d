Namespace Cylaza.Mediware.CAS.Domain

    Public Class DiagnosisBLL

        ''' <summary>Whether the procedure is mapped (ICD_PROCEDURE) to one of the diagnoses.</summary>
        Public Function CheckIfProcMappedToICD(ByVal lstICDCode As List(Of String), ByVal pdCode As Object, ByVal value3 As Boolean) As Boolean
            If lstICDCode Is Nothing OrElse lstICDCode.Count = 0 Then Return False
            Dim values As New List(Of Object) From {pdCode}
            Dim names As New List(Of String)
            For Each sCode As String In lstICDCode
                values.Add(sCode)
                names.Add("@p" & (values.Count - 1))
            Next
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM ICD_PROCEDURE WHERE PD_CODE = @p0 AND IC_CODE IN (" & String.Join(",", names) & ")", values.ToArray())) > 0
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
