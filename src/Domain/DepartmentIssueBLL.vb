Namespace Cylaza.Mediware.CAS.Domain

    Public Class DepartmentIssueBLL

        Public Function GeCSSDBatchDetailsForMedicine(ByVal medCode As String, ByVal ouCode As String) As DataTable
            ' Batches of the item in the outlet with their stock and expiry.
            Return DataHelper.GetTable("SELECT ITC_BATCHNO, ITD_EXPDATE, ITC_DOCNO, ITD_DOCDT, ITC_DOCTYPE, ITN_QTY, ITC_SLNO, STC_BATCHNO, ITD_EXPDATE AS STD_EXPIRYDATE " &
                "FROM ITEM_BATCH_STOCK WHERE IT_CODE = @p0 AND OU_CODE = @p1", medCode & "", ouCode & "")
        End Function

        ''' <summary>
        ''' The items that the pharmacy keeps (those not for sale only, when hideSalaebleItem; in an
        ''' outlet of the hospital mhcode, when given) whose name or alias holds searchval, with their
        ''' stock (itn_qoh) and loose stock there, category, tax, and whether the scheme schcode
        ''' covers them (SC_STATUS Y) and asks approval (INS_APPROVALREQ).
        ''' </summary>
        Public Function GetMedicineListForDI(ByVal pharmCode As String, ByVal searchval As String, ByVal hideSalaebleItem As Boolean, ByVal mhcode As String, ByVal schcode As String) As DataTable
            Return DataHelper.GetTable("SELECT I.IT_CODE, I.ITC_DESC, I.ITC_ALIAS, SUM(S.ITN_QTY) AS itn_qoh, SUM(NVL(S.ITN_LOOSEQTY, 0)) AS loose, MAX(S.ITN_MRP) AS ITN_MRP, " &
                "C.MCC_STOCKABLE, C.MCC_BATCHRQD, I.ITC_BREAKABLE, I.ITN_BREAKQTY, T.TX_CODE, T.TXC_DESC, T.TXN_SALPER, T.TXN_CESSPER, I.ITN_SGSTPER, I.ITN_CGSTPER, " &
                "G.CMC_DOUBLEVERIFICATION, CASE WHEN SI.IT_CODE IS NULL THEN 'N' ELSE 'Y' END AS SC_STATUS, NVL(SI.INS_APPROVALREQ, 'N') AS INS_APPROVALREQ " &
                "FROM ITEM_MASTER I JOIN ITEM_BATCH_STOCK S ON S.IT_CODE = I.IT_CODE AND S.OU_CODE = @p0 " &
                "LEFT JOIN MED_CATEGORY C ON C.MEDCATCODE = I.MC_CODE LEFT JOIN GENERIC G ON G.CM_CODE = I.CM_CODE LEFT JOIN TAX T ON T.TX_CODE = I.TX_CODE " &
                "LEFT JOIN SCHEME_ITEM SI ON SI.IT_CODE = I.IT_CODE AND SI.SCHEMECODE = @p1 " &
                "WHERE (UPPER(I.ITC_DESC) LIKE @p2 OR UPPER(I.ITC_ALIAS) LIKE @p2) AND (@p3 = 0 OR NVL(I.ITC_SALEABLE, 'Y') <> 'Y') " &
                "AND (@p4 = '' OR EXISTS (SELECT 1 FROM OUTLET O WHERE O.OU_CODE = S.OU_CODE AND O.MH_CODE = @p4)) " &
                "GROUP BY I.IT_CODE, I.ITC_DESC, I.ITC_ALIAS, C.MCC_STOCKABLE, C.MCC_BATCHRQD, I.ITC_BREAKABLE, I.ITN_BREAKQTY, T.TX_CODE, T.TXC_DESC, T.TXN_SALPER, T.TXN_CESSPER, " &
                "I.ITN_SGSTPER, I.ITN_CGSTPER, G.CMC_DOUBLEVERIFICATION, SI.IT_CODE, SI.INS_APPROVALREQ ORDER BY I.ITC_DESC",
                SqlText.Str(pharmCode), SqlText.Str(schcode), SqlText.LikeWord(searchval), If(hideSalaebleItem, 1, 0), SqlText.Str(mhcode))
        End Function

        ''' <summary>The outlets (of the hospital and of the kind file, when given) whose name holds searchWord.</summary>
        Public Function GetOutletsForDI(ByVal searchWord As String, ByVal file As String, ByVal mHCODE As String) As DataTable
            Return DataHelper.GetTable("SELECT OU_CODE, OUC_DESC, OUN_AMOUNT FROM OUTLET WHERE (@p0 = '' OR MH_CODE = @p0) AND (@p1 = '' OR OUC_TYPE = @p1) AND UPPER(OUC_DESC) LIKE @p2 ORDER BY OUC_DESC",
                SqlText.Str(mHCODE), SqlText.Str(file), SqlText.LikeWord(searchWord))
        End Function

    End Class

End Namespace
