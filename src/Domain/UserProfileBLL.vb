Namespace Cylaza.Mediware.CAS.Domain

    Public Class UserProfileBLL

        ''' <summary>The users (USERS A) that lWhere (given SQL on alias A, with its own order by or else by name) chooses: UserCode and UserName.</summary>
        Public Function GetDatatable(ByVal lWhere As String) As DataTable
            Return DataHelper.GetTable("SELECT A.US_CODE AS UserCode, A.USC_NAME AS UserName FROM USERS A" & If(Trim(lWhere & "") = "", "", " WHERE " & lWhere) & If(InStr(lWhere & "", "order by", CompareMethod.Text) > 0, "", " ORDER BY A.USC_NAME"))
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

        ''' <summary>Stamps now as the last ping of the user's sign-in to the module; True when the user is signed in there.</summary>
        Public Function UpdateLastPingTime(ByVal moduleCode As String, ByVal userCode As String) As Object
            Return DataHelper.Execute("UPDATE USER_LOGIN SET ULD_LASTPING = SYSDATE WHERE US_CODE = @p0 AND ULC_MODULE = @p1", userCode, moduleCode) > 0
        End Function

    End Class

End Namespace
