Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPBedStatusBLL

        ''' <summary>
        ''' Who occupies the bed now (RMALL rows not released): patient or bystander (OCCUPTYPE P/B), with
        ''' the admission, the patient and the scheme.
        ''' </summary>
        Public Function GetBeddetails(ByVal bedNo As String) As DataTable
            Return DataHelper.GetTable("SELECT B.BDC_NO, R.RMC_OCCUPBY AS OCCUPTYPE, P.PTC_PTNAME, P.PT_NO, R.IP_NO, S.SCHEMENAME AS SCC_DESC, P.PTC_SEX, P.PTN_YEARAGE AS AGE, I.IPD_DATE, I.IPD_DISC, P.PTTYPE " &
                "FROM BED B JOIN RMALL R ON R.BD_CODE = B.BD_CODE AND R.RMD_RELESEDATE IS NULL LEFT JOIN IPADMISS I ON I.IP_NO = R.IP_NO " &
                "LEFT JOIN PATIENT P ON P.PT_NO = I.PT_NO LEFT JOIN SCHEME S ON S.SCHEMECODE = I.SCHEMECODE WHERE B.BD_CODE = @p0 ORDER BY R.RMC_OCCUPBY DESC", bedNo)
        End Function

    End Class

End Namespace
