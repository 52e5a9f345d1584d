Namespace Cylaza.Mediware.CAS.Domain

    Public Class DrugScheduleStatusBLL

        ''' <summary>How many drug schedule lines of the doctors are due and not yet marked; value1 holds the
        ''' doctor codes as a quoted list without its outer quotes ("D1','D2").</summary>
        Public Function CheckPendingDrugMark(ByVal value1 As Object) As Integer
            Dim values As New List(Of Object)
            Dim sDoctors As String = SqlText.InMarks(value1, values)
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM DRUG_SCHEDULE WHERE DO_CODE IN (" & sDoctors & ") AND NVL(DSC_MARKED, 'N') = 'N' AND DSD_DATE <= SYSDATE", values.ToArray()))
        End Function

    End Class

End Namespace
