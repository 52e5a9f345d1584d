Namespace Cylaza.Mediware.CAS.Domain

    Public Class IpPatientRoundsBLL

        ''' <summary>The amendments of progress notes made from fromDate to toDate (whole days).</summary>
        Public Function GetRounsEditDetails(ByVal fromDate As Date, ByVal toDate As Date, ByVal value3 As String, ByVal value4 As String, ByVal value5 As String) As DataTable
            Return DataHelper.GetTable("SELECT IRE_SLNO, IR_SLNO, IRE_DATE, US_CODE FROM IP_ROUNDS_EDIT WHERE IRE_DATE >= @p0 AND IRE_DATE < @p1 ORDER BY IRE_SLNO", fromDate.Date, toDate.Date.AddDays(1))
        End Function

    End Class

End Namespace
