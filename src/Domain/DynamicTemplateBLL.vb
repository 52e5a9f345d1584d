Namespace Cylaza.Mediware.CAS.Domain

    Public Class DynamicTemplateBLL

        ''' <summary>Drops the data entered under the key.</summary>
        Public Sub DeleteTempData(ByVal ecnKey As String)
            DataHelper.Execute("DELETE FROM DYN_TEMPLATE_DATA WHERE ECN_KEY = @p0", ecnKey)
        End Sub

        ''' <summary>The nodes of the dynamic template of a page type, parents before children.</summary>
        Public Function GenerateTreeForTemplateType(ByVal value1 As String) As DataTable
            Return DataHelper.GetTable("SELECT ECN_SLNO, ECN_PARENTSLNO, ECC_DESC, ECC_CONTROLTYPE FROM DYN_TEMPLATE_NODE WHERE ECC_PAGETYPE = @p0 ORDER BY ECN_SLNO", value1)
        End Function

        ''' <summary>
        ''' The nodes of the templates that hold data under the key, each with the data entered in it
        ''' (ECC_CONTROLDATA, null where none).
        ''' </summary>
        Public Function GenerateTreeFromDynTemplateSavedDataTable(ByVal ecnKey As String) As DataTable
            Return DataHelper.GetTable("SELECT N.ECN_SLNO, N.ECN_PARENTSLNO, N.ECC_DESC, N.ECC_CONTROLTYPE, D.ECC_CONTROLDATA FROM DYN_TEMPLATE_NODE N " &
                "LEFT JOIN DYN_TEMPLATE_DATA D ON D.ECN_SLNO = N.ECN_SLNO AND D.ECN_KEY = @p0 " &
                "WHERE N.ECC_PAGETYPE IN (SELECT N2.ECC_PAGETYPE FROM DYN_TEMPLATE_NODE N2 JOIN DYN_TEMPLATE_DATA D2 ON D2.ECN_SLNO = N2.ECN_SLNO WHERE D2.ECN_KEY = @p0) ORDER BY N.ECN_SLNO", ecnKey)
        End Function

    End Class

End Namespace
