Namespace Cylaza.Mediware.CAS.Domain

    Public Class SpecialCareInstructionsBLL

        ''' <summary>The special care instructions of the order template.</summary>
        Public Function GettemplateInstructions(ByVal templateCode As String) As DataTable
            ' Rows come from the template's items joined to SPECIAL_CARE on SC_CODE, so an item
            ' whose code has no special care row is left out.
            Return DataHelper.GetTable("SELECT S.SC_CODE, S.SCC_DESC FROM ORDER_TEMPLATE_ITEM T JOIN SPECIAL_CARE S ON S.SC_CODE = T.SC_CODE WHERE T.CO_CODE = @p0 ORDER BY S.SCC_DESC", templateCode)
        End Function

    End Class

End Namespace
