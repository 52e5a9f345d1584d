Namespace Cylaza.Mediware.CAS.Domain

    Public Class FamilyHistoryBLL

        ''' <summary>The words of the medical dictionary that begin with the word, at most nMax of them.</summary>
        Public Function GetDictionaryWords(ByVal sWord As String, ByVal nMax As Integer) As DataTable
            Return DataHelper.GetTable("SELECT MDC_WORD FROM MEDICAL_DICTIONARY WHERE MDC_WORD LIKE @p0 ORDER BY MDC_WORD LIMIT " & nMax, sWord & "%")
        End Function

    End Class

End Namespace
