Namespace Cylaza.Mediware.CAS.Domain

    Public Class TemplateMappingBLL

        ''' <summary>Template types whose name holds the word, of the calling screen and the kind when given.</summary>
        Public Function Get_templatetypes(ByVal callFrom As String, ByVal value2 As String, ByVal searchval As String) As DataTable
            Dim values As New List(Of Object) From {"%" & If(searchval, "").ToUpper() & "%"}
            Dim sql As String = "SELECT TTN_CODE, TTC_DESC, TTC_UNIQUEID FROM TEMPLATE_TYPE WHERE UPPER(TTC_DESC) LIKE @p0"
            If Not String.IsNullOrEmpty(callFrom) Then
                values.Add(callFrom)
                sql &= " AND TTC_CALLFROM = @p" & (values.Count - 1)
            End If
            If Not String.IsNullOrEmpty(value2) Then
                values.Add(value2)
                sql &= " AND TTC_TYPE = @p" & (values.Count - 1)
            End If
            Return DataHelper.GetTable(sql & " ORDER BY TTC_DESC", values.ToArray())
        End Function

        Public Function LoadTemplate(ByVal value1 As String, ByVal docode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
