Namespace Cylaza.Mediware.CAS.Domain

    Public Class MigratedDataBLL

        Public Function GetIpDiagnosis(ByVal pt_no As String, ByVal ip_no As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPTreatmentSummary(ByVal pt_no As String, ByVal ip_no As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
