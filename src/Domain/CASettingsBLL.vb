Namespace Cylaza.Mediware.CAS.Domain

    Public Class CASettingsBLL

        Public Function LoadColor(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadTriageMaster(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
