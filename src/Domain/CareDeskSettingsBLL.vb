Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskSettingsBLL

        ''' <summary>The care desk's settings of the hospital: each column of its CAREDESK_SETTINGS row fills the property of its name.</summary>
        Public Function GetCareDeskSettings(ByVal hoCode As String) As CareDeskSettingsDto
            Dim settings As New CareDeskSettingsDto
            Dim dt As DataTable = DataHelper.GetTable("SELECT * FROM CAREDESK_SETTINGS WHERE HO_CODE = @p0", hoCode)
            If dt.Rows.Count = 0 Then Return settings
            For Each col As DataColumn In dt.Columns
                Dim prop = GetType(CareDeskSettingsDto).GetProperty(col.ColumnName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                If prop IsNot Nothing AndAlso Not IsDBNull(dt.Rows(0)(col)) Then
                    prop.SetValue(settings, Convert.ChangeType(dt.Rows(0)(col), prop.PropertyType))
                End If
            Next
            Return settings
        End Function

    End Class

End Namespace
