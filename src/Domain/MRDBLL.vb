Namespace Cylaza.Mediware.CAS.Domain

    Public Class MRDBLL

        ''' <summary>The reasons for a missing chart (REASON of type M) containing the filter.</summary>
        Public Function GetMissingChartReasonList(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT RS_CODE, RSC_DESC FROM REASON WHERE RSC_TYPE = 'M' AND UPPER(RSC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY RSC_DESC", sFilter)
        End Function

    End Class

End Namespace
