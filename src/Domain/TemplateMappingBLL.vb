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

        ''' <summary>
        ''' The templates of a type for the doctor (their own and those of no doctor): single templates
        ''' (TTYPE T, GROUPID their number) and template groups (TTYPE G, GROUPID the group, FULLDESC the
        ''' texts of its templates, one a line).
        ''' </summary>
        Public Function LoadTemplate(ByVal value1 As String, ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT 'T' AS TTYPE, T.TMN_SLNO AS GROUPID, T.TMC_DESC AS DESCRIPTION, NVL(T.TMC_TEMPDESC, T.TMC_DESC) AS FULLDESC FROM TEMPLATE_MASTER T " &
                "WHERE T.TMC_TYPE = @p0 AND T.TG_SLNO IS NULL AND (T.DO_CODE IS NULL OR T.DO_CODE = @p1) " &
                "UNION ALL SELECT 'G', G.TG_SLNO, G.TGC_DESC, (SELECT GROUP_CONCAT(NVL(M.TMC_TEMPDESC, M.TMC_DESC) ORDER BY M.TMN_SLNO SEPARATOR '" & vbLf & "') FROM TEMPLATE_MASTER M WHERE M.TG_SLNO = G.TG_SLNO) " &
                "FROM TEMPLATE_GROUP G WHERE G.TMC_TYPE = @p0 AND (G.DO_CODE IS NULL OR G.DO_CODE = @p1) ORDER BY 1 DESC, 3", value1, docode)
        End Function

    End Class

End Namespace
