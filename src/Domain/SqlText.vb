Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>Small helpers for the values that the look-ups pass to their SQL.</summary>
    Friend NotInheritable Class SqlText

        Private Sub New()
        End Sub

        ''' <summary>A LIKE pattern that finds the word anywhere, whatever its case.</summary>
        Public Shared Function LikeWord(ByVal sWord As Object) As String
            Return "%" & Str(sWord).ToUpper() & "%"
        End Function

        ''' <summary>
        ''' The codes of a quoted list as the pages hand it for IN ('...') (D1','D2, a quote in a code
        ''' doubled or not) as parameter marks ("@p4, @p5"), each code added to values.
        ''' </summary>
        Public Shared Function InMarks(ByVal sQuotedList As Object, ByVal values As List(Of Object)) As String
            Dim marks As New List(Of String)
            For Each sCode As String In Str(sQuotedList).Split(New String() {"','"}, StringSplitOptions.None)
                values.Add(sCode.Replace("''", "'"))
                marks.Add("@p" & (values.Count - 1))
            Next
            Return String.Join(", ", marks)
        End Function

        ''' <summary>A value as trimmed text, "" for Nothing or DBNull.</summary>
        Public Shared Function Str(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString().Trim()
        End Function

    End Class

End Namespace
