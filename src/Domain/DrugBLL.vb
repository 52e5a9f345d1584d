Namespace Cylaza.Mediware.CAS.Domain

    Public Class DrugBLL

        ''' <summary>The drugs that the doctor's patients brought and that wait for the doctor's approval in the module.</summary>
        Public Function GetBroghtDrugApprovalList(ByVal doCode As String, ByVal moduleCode As String) As DataTable
            Return DataHelper.GetTable("SELECT BD_SLNO, PT_NO, IP_NO, BDC_DESC FROM BROUGHT_DRUG WHERE DO_CODE = @p0 AND BDC_MODULE = @p1 AND BDC_APPROVED = 'N' ORDER BY BD_SLNO", doCode, moduleCode)
        End Function

        ''' <summary>Dosages whose alias holds the word, with their frequency.</summary>
        Public Function GetDosageFrequencyList(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT DS_CODE, DSC_ALIAS, FM_CODE, DSN_QTY AS QTY, DSC_FIRSTDOSE AS firstDose FROM DOSAGE_FREQUENCY WHERE UPPER(DSC_ALIAS) LIKE @p0 ORDER BY DSC_ALIAS",
                "%" & If(sWord, "").ToUpper() & "%")
        End Function

    End Class

End Namespace
