Namespace Cylaza.Mediware.CAS.Domain

    Public Class MenuBLL

        Public Function GetUserMenuData(ByVal hoCode As Object, ByVal userCode As Object, ByVal userName As Object, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
