Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSSurgeryRescheduleListBLL

        ''' <summary>The reschedules of a theatre booking, in order of their date.</summary>
        Public Function GetReSchDetl(ByVal tbslno As String) As DataTable
            Return DataHelper.GetTable("SELECT TBD_DATE, TBD_ENDDATE, TBC_CANREMARKS FROM SURGERY_RESCHEDULE WHERE TB_SLNO = @p0 ORDER BY TBD_DATE", tbslno)
        End Function

    End Class

End Namespace
