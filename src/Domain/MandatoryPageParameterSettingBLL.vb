Namespace Cylaza.Mediware.CAS.Domain

    Public Class MandatoryPageParameterSettingBLL

        ''' <summary>Check lists (dynamic forms) whose name holds the word.</summary>
        Public Function GetCheckListMastList(ByVal sWord As String) As Object
            Return DataHelper.GetTable("SELECT CK_CODE AS CkCode, CKL_NAME AS CkLstPageName FROM CHECKLIST WHERE UPPER(CKL_NAME) LIKE @p0 ORDER BY CKL_NAME",
                "%" & If(sWord, "").ToUpper() & "%")
        End Function

        ''' <summary>The sub menus of the module whose name holds the word, by name.</summary>
        Public Function GetSubMenuList(ByVal sModule As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT NMAIN_MENU, SUBMENU_NAME FROM WEB_SUBMENU WHERE CMODULE = @p0 AND SUBMENU_NAME LIKE @p1 ORDER BY SUBMENU_NAME", sModule, "%" & sWord & "%")
        End Function

        ''' <summary>The web menu entries of the module under the sub menu whose name holds the word, by name.</summary>
        Public Function GetWebMenuList(ByVal sModule As String, ByVal subMenuId As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT NSUBMENU_ID, NSUBMENU_NAME FROM WEB_MENU WHERE CMODULE = @p0 AND NMAIN_MENU = @p1 AND NSUBMENU_NAME LIKE @p2 ORDER BY NSUBMENU_NAME", sModule, subMenuId, "%" & sWord & "%")
        End Function

    End Class

End Namespace
