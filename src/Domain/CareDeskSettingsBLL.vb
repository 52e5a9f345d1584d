Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskSettingsBLL

        Public Function GetCareDeskSettings(ByVal hoCode As String) As CareDeskSettingsDto
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
