Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' The conditions that a page hands to a business class's Retrieve: each a field (a property
    ''' of the Dto or a column), an operator, a value and the word that joins it to the next.
    ''' </summary>
    Public Class Criteria

        Public Class Condition
            Public Field As String
            Public [Operator] As String
            Public Value As Object
            Public Joiner As String
        End Class

        Public ReadOnly Conditions As New List(Of Condition)

        Public Sub Add(ByVal field As String, ByVal [operator] As String, ByVal value As Object, ByVal joiner As String)
            Conditions.Add(New Condition With {.Field = field, .[Operator] = [operator], .Value = value, .Joiner = joiner})
        End Sub

        Public Sub Clear()
            Conditions.Clear()
        End Sub

        ''' <summary>
        ''' The conditions as SQL, each field turned into its column by columnOf and each value
        ''' appended to values as the parameter @pN. IN takes its value as the list it is;
        ''' LIKE finds the value anywhere unless it holds its own %.
        ''' </summary>
        Public Function ToSql(ByVal columnOf As Func(Of String, String), ByVal values As List(Of Object)) As String
            Dim sb As New System.Text.StringBuilder
            For Each c As Condition In Conditions
                Dim op As String = c.[Operator].Trim().ToUpper()
                sb.Append(columnOf(c.Field)).Append(" ").Append(op).Append(" ")
                If op = "IN" OrElse op = "NOT IN" Then
                    sb.Append("(").Append(c.Value).Append(")")
                Else
                    Dim value As Object = c.Value
                    If op = "LIKE" AndAlso Not CStr(value).Contains("%") Then value = "%" & CStr(value) & "%"
                    sb.Append("@p").Append(values.Count)
                    values.Add(value)
                End If
                sb.Append(" ").Append(If(c.Joiner, "").Trim()).Append(" ")
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
