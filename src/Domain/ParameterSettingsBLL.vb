Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Keeps no state between calls; each call reads the in-patient parameters afresh.
    ''' </summary>
    Public Class ParameterSettingsBLL

        ''' <summary>The in-patient parameters of the hospital.</summary>
        Public Function RetrieveparamData(ByVal hoCode As String) As DataTable
            ' Filters only by the hospital code hoCode and returns MH_CODE, IPC_BED and
            ' IPC_PASSISSUE.
            Return DataHelper.GetTable("SELECT MH_CODE, IPC_BED, IPC_PASSISSUE FROM IP_PARAMETERS WHERE MH_CODE = @p0", hoCode)
        End Function

    End Class

End Namespace
