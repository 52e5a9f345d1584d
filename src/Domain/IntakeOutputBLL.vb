Namespace Cylaza.Mediware.CAS.Domain

    Public Class IntakeOutputBLL

        ''' <summary>
        ''' Intake/output items whose name holds the word, of the type (I/O), the chart column fillField and
        ''' the key inOutKey when given; strInfusion "Y" keeps the infusions.
        ''' </summary>
        Public Function GetInOutItem(ByVal searchval As String, ByVal value2 As String, ByVal fillField As String, ByVal inOutKey As String, ByVal value5 As String, ByVal strInfusion As String) As DataTable
            Dim values As New List(Of Object) From {"%" & If(searchval, "").ToUpper() & "%"}
            Dim sql As String = "SELECT IT_NO, ITEM, IN_DOUBLEVERIFICATION, INC_TYPE, INC_FIELD FROM INOUT_ITEM WHERE UPPER(ITEM) LIKE @p0"
            For Each pair In {New String() {"INC_TYPE", value2}, New String() {"INC_FIELD", fillField}, New String() {"INC_KEY", inOutKey}}
                If Not String.IsNullOrEmpty(pair(1)) Then
                    values.Add(pair(1))
                    sql &= " AND " & pair(0) & " = @p" & (values.Count - 1)
                End If
            Next
            If strInfusion = "Y" Then sql &= " AND INC_INFUSION = 'Y'"
            Return DataHelper.GetTable(sql & " ORDER BY ITEM", values.ToArray())
        End Function

    End Class

End Namespace
