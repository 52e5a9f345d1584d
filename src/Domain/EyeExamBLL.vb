Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>The eye examinations of visits (EMR-EyeExamSummary and EMR-EyeExaminSummary).</summary>
    Public Class EyeExamBLL

        ''' <summary>
        ''' The doctor's eye examinations (vision, refraction, pressure) of the patient's visit, or of
        ''' all the patient's visits, latest first, when sType is "ALL".
        ''' </summary>
        Public Function GetEyeExam(ByVal ptNo As String, ByVal visitNo As String, ByVal doCode As String, ByVal sType As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM EYE_EXAM WHERE PT_NO = @p0 AND DO_CODE = @p1 AND (@p2 = 'ALL' OR VISIT_NO = @p3) ORDER BY EED_DATE DESC, EE_SLNO",
                                       ptNo, doCode, If(sType, ""), visitNo)
        End Function

        ''' <summary>The doctor's eye examination findings (anterior and posterior segment, diagnosis, advice) of the patient's visit.</summary>
        Public Function GetEyeExamination(ByVal ptNo As String, ByVal visitNo As String, ByVal doCode As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM EYE_EXAMINATION WHERE PT_NO = @p0 AND DO_CODE = @p1 AND VISIT_NO = @p2 ORDER BY EXD_DATE, EX_SLNO",
                                       ptNo, doCode, visitNo)
        End Function

    End Class

End Namespace
