Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Reads the tax master.
    ''' </summary>
    Public Class HospitalBLL

        ''' <summary>
        ''' A Nothing word becomes "" through &amp; "", so the pattern is %% and every tax comes
        ''' back, ordered by description.
        ''' </summary>
        Public Function GetTaxes(ByVal sWord As String) As DataTable
            ' Taxes whose description holds the word.
            Return DataHelper.GetTable("SELECT TX_CODE, TXC_DESC, TXN_PURPER, TXN_MRPPER, TXC_FREEQTYTAX, TXN_SALPER, TXN_CESSPER FROM TAX WHERE UPPER(TXC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY TXC_DESC", sWord & "")
        End Function

    End Class

End Namespace
