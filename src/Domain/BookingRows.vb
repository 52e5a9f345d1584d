Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Fills a booking Dto (radiology, physiotherapy, ayurveda, dialysis) from a row whose columns
    ''' carry the names of its properties. A null date read as Object (date of birth, edit date) stays
    ''' DBNull (the pages test it with IsDBNull); other null texts become "" and null dates stay unset.
    ''' </summary>
    Friend NotInheritable Class BookingRows

        Private Sub New()
        End Sub

        Public Shared Function Fill(Of T As New)(ByVal dt As DataTable) As T
            Dim dto As New T
            If dt.Rows.Count = 0 Then Return dto
            Dim dr As DataRow = dt.Rows(0)
            For Each col As DataColumn In dt.Columns
                Dim prop = GetType(T).GetProperty(col.ColumnName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                If prop Is Nothing Then Continue For
                Dim value As Object = dr(col)
                If IsDBNull(value) Then
                    If prop.PropertyType Is GetType(Object) AndAlso col.DataType Is GetType(Date) Then
                        prop.SetValue(dto, DBNull.Value)
                    ElseIf prop.PropertyType Is GetType(Object) OrElse prop.PropertyType Is GetType(String) Then
                        prop.SetValue(dto, "")
                    End If
                ElseIf prop.PropertyType Is GetType(Object) Then
                    prop.SetValue(dto, value)
                Else
                    prop.SetValue(dto, Convert.ChangeType(value, prop.PropertyType))
                End If
            Next
            Return dto
        End Function

    End Class

End Namespace
