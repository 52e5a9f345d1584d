Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>Small helpers for the values that the look-ups pass to their SQL.</summary>
    Friend NotInheritable Class SqlText

        Private Sub New()
        End Sub

        ''' <summary>A LIKE pattern that finds the word anywhere, whatever its case.</summary>
        Public Shared Function LikeWord(ByVal sWord As Object) As String
            Return "%" & Str(sWord).ToUpper() & "%"
        End Function

        ''' <summary>A value as trimmed text, "" for Nothing or DBNull.</summary>
        Public Shared Function Str(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString().Trim()
        End Function

    End Class

End Namespace
