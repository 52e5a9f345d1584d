Namespace Cylaza.Mediware.CAS.Domain

    Public Class RegistrationBLL

        ''' <summary>
        ''' The visit requisitions of the hospital in the status and module given, of the patient
        ''' ptNo when it is given.
        ''' </summary>
        Public Function GetPendingVisitRequisitionDetails(ByVal ptNo As String, ByVal hoCode As Object, ByVal status As String, ByVal moduleCode As String) As DataTable
            Return DataHelper.GetTable("SELECT VR_SLNO, PT_NO, VRD_DATE FROM VISIT_REQUISITION WHERE (@p0 = '' OR PT_NO = @p0) AND MH_CODE = @p1 AND VRC_STATUS = @p2 AND VRC_MODULE = @p3 ORDER BY VR_SLNO",
                ptNo & "", hoCode, status, moduleCode)
        End Function

    End Class

End Namespace
