Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPMedicineRequestBLL

        Public Function GetCommonMedPackage(ByVal searchVal As String) As DataTable
            ' Common medicine packages (order templates of kind C) whose description holds the word.
            Return DataHelper.GetTable("SELECT CO_CODE, COC_DESC FROM ORDER_TEMPLATE WHERE COC_TYPE = 'C' AND UPPER(COC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY COC_DESC", searchVal & "")
        End Function

        Public Function GetGenericsforNS(ByVal pharmacyCode As String, ByVal searchVal As String) As DataTable
            ' Generics whose name holds the word; with a pharmacy, only those it has in stock.
            Return DataHelper.GetTable("SELECT G.CM_CODE, G.CMC_DESC FROM GENERIC G WHERE UPPER(G.CMC_DESC) LIKE CONCAT('%', UPPER(@p1), '%') " &
                "AND (@p0 = '' OR G.CM_CODE IN (SELECT I.CM_CODE FROM ITEM_BATCH_STOCK S JOIN ITEM_MASTER I ON I.IT_CODE = S.IT_CODE WHERE S.OU_CODE = @p0 AND S.ITN_QTY > 0)) ORDER BY G.CMC_DESC", pharmacyCode & "", searchVal & "")
        End Function

        ''' <summary>IV fluids whose name or alias holds the word.</summary>
        Public Function GetMedicineforIV(ByVal searchval As String) As DataTable
            Return DataHelper.GetTable("SELECT IT_CODE, ITC_DESC, ITC_ALIAS FROM ITEM_MASTER WHERE ITC_IVFLUID = 'Y' AND (UPPER(ITC_DESC) LIKE @p0 OR UPPER(NVL(ITC_ALIAS, ' ')) LIKE @p0) ORDER BY ITC_DESC",
                "%" & If(searchval, "").ToUpper() & "%")
        End Function

        ''' <summary>
        ''' Medicines whose name, alias or generic holds the word (of the generic genCode when given), with
        ''' their stock and loose stock in the pharmacy (its code or its outlet's), the highest MRP and
        ''' ShemeItemCode when the scheme scCode covers them. hideNonSaleableItem drops items not for sale;
        ''' blockZeroStockMedicine "Y" keeps items in stock, "B" those with stock or loose stock.
        ''' </summary>
        Public Function GetMedicineList(ByVal pharmacyCode As String, ByVal searchVal As String, ByVal genCode As String, ByVal hideNonSaleableItem As Boolean, ByVal blockZeroStockMedicine As String, ByVal scCode As String) As DataTable
            Dim values As New List(Of Object) From {"%" & If(searchVal, "").ToUpper() & "%", If(pharmacyCode, ""), If(scCode, "")}
            Dim stockOf As String = "FROM ITEM_BATCH_STOCK S WHERE S.IT_CODE = I.IT_CODE AND (S.OU_CODE = @p1 OR S.OU_CODE IN (SELECT H.OU_CODE FROM PHARMACY H WHERE H.PH_CODE = @p1))"
            Dim sql As String = "SELECT * FROM (SELECT I.IT_CODE, I.ITC_DESC, I.ITC_ALIAS, I.CM_CODE, G.CMC_DESC, G.CMC_DOUBLEVERIFICATION, I.ITC_BREAKABLE, I.ITN_BREAKQTY, " &
                "I.ITC_MRPTYPE, I.ITN_STRIP, I.ITN_PACK, NVL((SELECT SUM(S.ITN_QTY) " & stockOf & "), 0) AS stock, " &
                "NVL((SELECT SUM(S.ITN_LOOSEQTY) " & stockOf & "), 0) AS loose, (SELECT MAX(S.ITN_MRP) " & stockOf & ") AS Amount, " &
                "(SELECT MAX(SI.IT_CODE) FROM SCHEME_ITEM SI WHERE SI.IT_CODE = I.IT_CODE AND SI.SCHEMECODE = @p2) AS ShemeItemCode, NVL(I.ITC_SALEABLE, 'Y') AS ITC_SALEABLE " &
                "FROM ITEM_MASTER I LEFT JOIN GENERIC G ON G.CM_CODE = I.CM_CODE " &
                "WHERE (UPPER(I.ITC_DESC) LIKE @p0 OR UPPER(NVL(I.ITC_ALIAS, ' ')) LIKE @p0 OR UPPER(NVL(G.CMC_DESC, ' ')) LIKE @p0)"
            If Not String.IsNullOrEmpty(genCode) Then
                values.Add(genCode)
                sql &= " AND I.CM_CODE = @p" & (values.Count - 1)
            End If
            sql &= ") M WHERE 1 = 1"
            If hideNonSaleableItem Then sql &= " AND M.ITC_SALEABLE <> 'N'"
            If blockZeroStockMedicine = "Y" Then sql &= " AND M.stock > 0"
            If blockZeroStockMedicine = "B" Then sql &= " AND (M.stock > 0 OR M.loose > 0)"
            Return DataHelper.GetTable(sql & " ORDER BY M.ITC_DESC", values.ToArray())
        End Function

    End Class

End Namespace
