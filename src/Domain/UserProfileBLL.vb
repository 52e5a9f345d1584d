Namespace Cylaza.Mediware.CAS.Domain

    Public Class UserProfileBLL

        Public Function GetDatatable(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The user's rights (add, edit, delete) on a screen of a module at the hospital; none when no row grants them.</summary>
        Public Function GetUserRights(ByVal userCode As Object, ByVal moduleCode As String, ByVal screenName As String, ByVal hospital As String) As UserRightsDto
            Dim rights As New UserRightsDto
            Dim dt As DataTable = DataHelper.GetTable("SELECT UR_ADD, UR_EDIT, UR_DELETE FROM USER_RIGHTS" &
                " WHERE USER_CODE = @p0 AND MODULE_CODE = @p1 AND SCREEN_NAME = @p2 AND MH_CODE = @p3", CStr(userCode), moduleCode, screenName, hospital)
            If dt.Rows.Count > 0 Then
                rights.Add = dt.Rows(0)("UR_ADD").ToString() = "Y"
                rights.Edit = dt.Rows(0)("UR_EDIT").ToString() = "Y"
                rights.Delete = dt.Rows(0)("UR_DELETE").ToString() = "Y"
            End If
            Return rights
        End Function

        Public Function UpdateLastPingTime(ByVal moduleCode As String, ByVal userCode As String) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
