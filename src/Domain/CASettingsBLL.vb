Namespace Cylaza.Mediware.CAS.Domain

    Public Class CASettingsBLL

        Public Function LoadColor(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The triage categories (TriageDefault the code kept on an entry, TriageName), those whose name contains sWord.</summary>
        Public Function LoadTriageMaster(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT TRIAGEDEFAULT AS TriageDefault, TRIAGENAME AS TriageName FROM TRIAGE_MASTER WHERE UPPER(TRIAGENAME) LIKE @p0 ORDER BY TRIAGEORDER, TRIAGENAME", "%" & UCase(If(sWord, "")) & "%")
        End Function

    End Class

End Namespace
