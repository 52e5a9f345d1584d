Namespace Cylaza.Mediware.CAS.Domain

    Public Class CASettingsBLL

        Public Shared Function LoadColor(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Shared Function LoadTriageMaster(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
