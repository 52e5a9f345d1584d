Namespace Cylaza.Mediware.CAS.Domain

    Public Class ERDataBLL

        Public Function GetERAllergyData(ByVal value1 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetERData(ByVal visitNo As String, ByVal patNo As String, ByVal docode As String, ByVal value4 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
