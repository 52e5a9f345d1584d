Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientHistoryBLL

        ''' <summary>The words of the medical dictionary that begin with the word, at most nMax of them.</summary>
        Public Function GetDictionaryWords(ByVal sWord As String, ByVal nMax As Integer) As DataTable
            Return DataHelper.GetTable("SELECT MDC_WORD FROM MEDICAL_DICTIONARY WHERE MDC_WORD LIKE @p0 ORDER BY MDC_WORD LIMIT " & nMax, sWord & "%")
        End Function

        ''' <summary>The marital statuses whose name holds the word, in the order given (by name when none is).</summary>
        Public Function GetMaritalStatus(ByVal sWord As String, ByVal orderby As String) As DataTable
            Return DataHelper.GetTable("SELECT MARITALSTATUSCODE AS MaritalStatusCode, MARITALSTATUS AS MaritalStatus FROM MARITAL_STATUS WHERE MARITALSTATUS LIKE @p0 ORDER BY " &
                If(String.IsNullOrEmpty(orderby), "MARITALSTATUS", orderby), "%" & sWord & "%")
        End Function

        ''' <summary>The occupations whose name holds the word, by name.</summary>
        Public Function GetOccupations(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT OCCUPATIONCODE AS OccupationCode, OCCUPATIONNAME AS OccupationName FROM OCCUPATION WHERE OCCUPATIONNAME LIKE @p0 ORDER BY OCCUPATIONNAME", "%" & sWord & "%")
        End Function

    End Class

End Namespace
