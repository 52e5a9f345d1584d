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
            ' Diagnoses whose description (sFilter) or code (sFilter2) holds the text, at most value5;
            ' bFavourite: only the doctor's favourites.
            Dim sSql As String = "SELECT D.IC_CODE, D.ICC_DESC, D.ICC_VERSION, D.IT_CODE, NVL(D.ICC_EXCLUDED, 'N') AS IcdExcluded FROM ICD D " &
                "WHERE UPPER(D.ICC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') AND UPPER(D.IC_CODE) LIKE CONCAT(UPPER(@p1), '%')"
            If bFavourite Then sSql &= " AND EXISTS (SELECT 1 FROM ICD_FAV F WHERE F.DO_CODE = @p2 AND F.IC_CODE = D.IC_CODE AND F.ICC_VERSION = NVL(D.ICC_VERSION, ''))"
            sSql &= " ORDER BY D.ICC_DESC"
            If value5 > 0 Then sSql &= " LIMIT " & value5
            Return DataHelper.GetTable(sSql, sFilter & "", sFilter2 & "", doCode & "")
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
            ' Adds (Favourite) or removes each diagnosis from the doctor's favourites.
            For Each oDiag As Cylaza.Mediware.CAS.Core.DiagnosisDto In lstFav_Diag
                DataHelper.Execute("DELETE FROM ICD_FAV WHERE DO_CODE = @p0 AND IC_CODE = @p1 AND ICC_VERSION = @p2", oDiag.Do_Code, oDiag.ICD_Code, oDiag.ICD_Version)
                If oDiag.Favourite Then DataHelper.Execute("INSERT INTO ICD_FAV (DO_CODE, IC_CODE, ICC_VERSION) VALUES (@p0, @p1, @p2)", oDiag.Do_Code, oDiag.ICD_Code, oDiag.ICD_Version)
            Next
            Return True
        End Function

    End Class

End Namespace
