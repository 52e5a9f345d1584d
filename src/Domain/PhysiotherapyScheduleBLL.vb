Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysiotherapyScheduleBLL

        ''' <summary>
        ''' The active physiotherapy procedures (PROCEDURES with PDC_PHYSIO Y) whose name contains the word:
        ''' those of the department of the doctor and those of no department.
        ''' </summary>
        Public Function Loadproceduresip(ByVal doCode As String, ByVal word As String) As DataTable
            Return DataHelper.GetTable("SELECT P.PD_CODE, P.PDC_DESC FROM PROCEDURES P WHERE NVL(P.PDC_PHYSIO, 'N') = 'Y' AND NVL(P.PDC_STATUS, 'Y') = 'Y' " &
                "AND (P.DP_CODE IS NULL OR P.DP_CODE IN (SELECT S.DP_CODE FROM DOCTOR D JOIN SPECIALITY S ON S.SP_CODE = D.SP_CODE WHERE D.DO_CODE = @p0)) " &
                "AND UPPER(P.PDC_DESC) LIKE '%' || UPPER(NVL(@p1, '')) || '%' ORDER BY P.PDC_DESC", doCode, word)
        End Function

        ''' <summary>The physiotherapy sessions whose name holds the word, by name.</summary>
        Public Function Loadsessionlist(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT PSN_SLNO, PSC_DESC FROM PHYSIO_SESSION WHERE PSC_DESC LIKE @p0 ORDER BY PSC_DESC", "%" & sWord & "%")
        End Function

    End Class

End Namespace
