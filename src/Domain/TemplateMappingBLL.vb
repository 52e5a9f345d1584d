Namespace Cylaza.Mediware.CAS.Domain

    Public Class TemplateMappingBLL

        Public Function Get_templatetypes(ByVal callFrom As String, ByVal value2 As String, ByVal searchval As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadTemplate(ByVal value1 As String, ByVal docode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
