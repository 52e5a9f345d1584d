Namespace Cylaza.Mediware.CAS.Domain

    Public Class RadiologyRequestFormBLL

        Public Function GetDistinctTechnisionName(ByVal sFilter As String) As DataTable
            ' The technicians named on radiology results whose name holds the filter, each once.
            Return DataHelper.GetTable("SELECT DISTINCT RRC_TECHNAME AS TechName FROM RADIOLOGY_RESULT WHERE RRC_TECHNAME IS NOT NULL AND UPPER(RRC_TECHNAME) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY RRC_TECHNAME", sFilter & "")
        End Function

    End Class

End Namespace
