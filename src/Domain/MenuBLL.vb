Namespace Cylaza.Mediware.CAS.Domain

    Public Class MenuBLL

        ''' <summary>
        ''' The menu entries of the module moduleCode and the menu type menuType that the user may open
        ''' in the hospital, by menu group.
        ''' </summary>
        Public Function GetUserMenuData(ByVal hoCode As Object, ByVal userCode As Object, ByVal userName As Object, ByVal moduleCode As String, ByVal menuType As String, ByVal value6 As String) As DataTable
            Return DataHelper.GetTable("SELECT M.MENU_ID AS MENUID, M.CMENU_UNIQUEID, M.MENUGROUPID, M.MENUNAME, M.MENUURL FROM MENU M JOIN USER_MENU U ON U.MENU_ID = M.MENU_ID " &
                "WHERE U.MH_CODE = @p0 AND U.US_CODE = @p1 AND M.CMENU_MODULE = @p2 AND M.CMENU_TYPE = @p3 ORDER BY M.MENUGROUPID, M.MENU_ID", hoCode, userCode, moduleCode, menuType)
        End Function

    End Class

End Namespace
