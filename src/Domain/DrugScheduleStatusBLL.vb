Namespace Cylaza.Mediware.CAS.Domain

    Public Class DrugScheduleStatusBLL

        ''' <summary>How many drug schedule lines of the doctors are due and not yet marked. value1 is given SQL:
        ''' the doctor codes as a quoted list without its outer quotes ("D1','D2").</summary>
        Public Function CheckPendingDrugMark(ByVal value1 As Object) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM DRUG_SCHEDULE WHERE DO_CODE IN ('" & Convert.ToString(value1) & "') AND NVL(DSC_MARKED, 'N') = 'N' AND DSD_DATE <= SYSDATE"))
        End Function

    End Class

End Namespace
