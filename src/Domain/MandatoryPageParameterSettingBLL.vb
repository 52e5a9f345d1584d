Namespace Cylaza.Mediware.CAS.Domain

    Public Class MandatoryPageParameterSettingBLL

        Public Function GetCheckListMastList(ByVal sWord As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetSubMenuList(ByVal value1 As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetWebMenuList(ByVal value1 As String, ByVal value2 As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
