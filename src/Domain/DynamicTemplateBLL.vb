Namespace Cylaza.Mediware.CAS.Domain

    Public Class DynamicTemplateBLL

        Public Sub DeleteTempData(ByVal ecnKey As String)
            Throw New NotImplementedException()
        End Sub

        Public Function GenerateTreeForTemplateType(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GenerateTreeFromDynTemplateSavedDataTable(ByVal ecnKey As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
