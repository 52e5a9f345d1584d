Namespace Cylaza.Mediware.CAS.Domain

    Public Class ERDataBLL

        ''' <summary>The allergic symptoms recorded on the ER entry ernSlno (ERC_DESC, ERN_TRIAGE, ERN_BYDOCTOR).</summary>
        Public Function GetERAllergyData(ByVal ernSlno As Object) As DataTable
            Return DataHelper.GetTable("SELECT ERC_DESC, ERN_TRIAGE, ERN_BYDOCTOR FROM ER_ALLERGY_SYMPTOM WHERE ERN_ERSLNO = @p0 ORDER BY EAS_SLNO", ernSlno)
        End Function

        ''' <summary>The ER doctor's entries of the patient's visit, the latest first; of the doctor docode when given.</summary>
        Public Function GetERData(ByVal visitNo As String, ByVal patNo As String, ByVal docode As String, ByVal value4 As Integer) As DataTable
            Return DataHelper.GetTable("SELECT * FROM ER_DATA WHERE VISIT_NO = @p0 AND PT_NO = @p1 AND (NVL(@p2, '') = '' OR DO_CODE = @p2) ORDER BY ERD_DATE DESC, ERN_ERSLNO DESC", visitNo, patNo, docode)
        End Function

    End Class

End Namespace
