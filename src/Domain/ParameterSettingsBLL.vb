Namespace Cylaza.Mediware.CAS.Domain

    Public Class ParameterSettingsBLL

        Public Function RetrieveparamData(ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
