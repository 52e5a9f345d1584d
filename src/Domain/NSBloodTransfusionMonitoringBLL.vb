Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSBloodTransfusionMonitoringBLL

        ''' <summary>
        ''' The blood bags issued to the patient (for the admission ipNo when given) whose number holds
        ''' the word, with process and expiry dates and the blood group (BLDGRP).
        ''' </summary>
        Public Function GetBagDetails(ByVal sFilter As String, ByVal ptNo As String, ByVal ipNo As String) As DataTable
            Return DataHelper.GetTable("SELECT BCSD_FINALBAGNO, BCSH_PROCESSDATE, BCSH_EXPIRYDATE, BG_CODE AS BLDGRP FROM BB_COMPONENT_STOCK " &
                "WHERE PT_NO = @p0 AND (@p1 = '' OR IP_NO = @p1) AND UPPER(BCSD_FINALBAGNO) LIKE @p2 ORDER BY BCSD_FINALBAGNO",
                If(ptNo, "").Trim(), If(ipNo, "").Trim(), "%" & If(sFilter, "").ToUpper() & "%")
        End Function

    End Class

End Namespace
