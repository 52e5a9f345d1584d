Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskSettingsBLL

        ''' <summary>The care desk's settings of the hospital: each column of its CAREDESK_SETTINGS row fills the property of its name.</summary>
        Public Function GetCareDeskSettings(ByVal hoCode As String) As CareDeskSettingsDto
            Return DataHelper.FirstRowAs(Of CareDeskSettingsDto)(DataHelper.GetTable("SELECT * FROM CAREDESK_SETTINGS WHERE HO_CODE = @p0", hoCode))
        End Function

    End Class

End Namespace
