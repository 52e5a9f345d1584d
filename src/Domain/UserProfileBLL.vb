Namespace Cylaza.Mediware.CAS.Domain

    Public Class UserProfileBLL

        Public Function GetDatatable(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetUserRights(ByVal userCode As Object, ByVal value2 As String, ByVal value3 As String, ByVal hospital As String) As UserRightsDto
            Throw New NotImplementedException()
        End Function

        Public Function UpdateLastPingTime(ByVal moduleCode As String, ByVal userCode As String) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
