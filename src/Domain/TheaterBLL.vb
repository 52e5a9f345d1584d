Namespace Cylaza.Mediware.CAS.Domain

    Public Class TheaterBLL

        Public Function GetDiagnosisatAdmittime(ByVal ptNo As String, ByVal ipNo As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorByDepartment(ByVal value1 As String, ByVal hoCode As Object, ByVal value3 As String, ByVal value4 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Getoutlets(ByVal value1 As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPendingApprovalRequestsAsDT() As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPendingPostPoneRequests(ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPendingReleaseRequest(ByVal mhCode As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetResourcesForTimePeriod(ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
