Namespace Cylaza.Mediware.CAS.Domain

    Public Class NurseCallLogBLL

        ''' <summary>The call purposes containing the filter.</summary>
        Public Function GetCallLogPurpose(ByVal sFilter As String) As DataTable
            ' Both sides are upper-cased, so matching ignores case, and a null filter becomes '',
            ' which gives the pattern '%%' and keeps every purpose that has a name.
            Return DataHelper.GetTable("SELECT CP_CODE, CALLPURPOSE FROM NURSE_CALL_PURPOSE WHERE UPPER(CALLPURPOSE) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY CALLPURPOSE", sFilter)
        End Function

    End Class

End Namespace
