Namespace Cylaza.Mediware.CAS.Domain

    Public Class CASettingsBLL

        ''' <summary>The colours of the triage categories (the colour first, then its category TSC_DEFAULT); triageCode keeps one.</summary>
        Public Function LoadColor(ByVal triageCode As String) As DataTable
            Return DataHelper.GetTable("SELECT TRIAGECOLOR AS TSC_COLOR, TRIAGEDEFAULT AS TSC_DEFAULT FROM TRIAGE_MASTER" &
                " WHERE TRIAGECOLOR IS NOT NULL AND (@p0 = '' OR TRIAGEDEFAULT = @p0) ORDER BY TRIAGEDEFAULT", If(triageCode, ""))
        End Function

        ''' <summary>The triage categories (TriageDefault the code kept on an entry, TriageName), those whose name contains sWord.</summary>
        Public Function LoadTriageMaster(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT TRIAGEDEFAULT AS TriageDefault, TRIAGENAME AS TriageName FROM TRIAGE_MASTER WHERE UPPER(TRIAGENAME) LIKE @p0 ORDER BY TRIAGEORDER, TRIAGENAME", "%" & UCase(If(sWord, "")) & "%")
        End Function

    End Class

End Namespace
