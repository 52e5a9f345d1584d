Namespace Cylaza.Mediware.CAS.Domain

    Public Class MandatoryPageParameterSettingBLL

        ''' <summary>Check lists (dynamic forms) whose name holds the word.</summary>
        Public Function GetCheckListMastList(ByVal sWord As String) As Object
            Return DataHelper.GetTable("SELECT CK_CODE AS CkCode, CKL_NAME AS CkLstPageName FROM CHECKLIST WHERE UPPER(CKL_NAME) LIKE @p0 ORDER BY CKL_NAME",
                "%" & If(sWord, "").ToUpper() & "%")
        End Function

        Public Function GetSubMenuList(ByVal value1 As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetWebMenuList(ByVal value1 As String, ByVal value2 As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
