Namespace Cylaza.Mediware.CAS.Domain

    Public Class GeneralStoreBLL

        ''' <summary>
        ''' The batches of the medicine at the outlet (only batch value3, when given): the expired
        ''' ones when batchDesc is E, else those in stock and not expired, the first to expire first.
        ''' </summary>
        Public Function GetBatchDetailsForMedicine(ByVal medCode As String, ByVal outletCode As String, ByVal value3 As String, ByVal batchDesc As String) As DataTable
            Dim sql As String = "SELECT S.IT_CODE, I.ITC_DESC, S.ITC_BATCHNO, S.ITD_EXPDATE, S.ITN_QTY, S.ITC_MRPTYPE, S.ITN_PRATE FROM ITEM_BATCH_STOCK S " &
                "JOIN ITEM_MASTER I ON I.IT_CODE = S.IT_CODE WHERE S.IT_CODE = @p0 AND S.OU_CODE = @p1 AND (@p2 = '' OR S.ITC_BATCHNO = @p2)"
            If SqlText.Str(batchDesc) = "E" Then
                sql &= " AND S.ITD_EXPDATE < CURDATE()"
            Else
                sql &= " AND S.ITN_QTY > 0 AND (S.ITD_EXPDATE IS NULL OR S.ITD_EXPDATE >= CURDATE())"
            End If
            Return DataHelper.GetTable(sql & " ORDER BY S.ITD_EXPDATE, S.ITC_BATCHNO", SqlText.Str(medCode), SqlText.Str(outletCode), SqlText.Str(value3))
        End Function

        ''' <summary>The item lines of the store receipt, with the alias of each item's category.</summary>
        Public Function GetChildDataForSRMarkingBySlNo(ByVal sIC_SLNO As String) As DataTable
            Return DataHelper.GetTable("SELECT R.IT_CODE, C.MCC_ALIAS, R.ITC_BATCHNO, R.ITD_EXPDATE, R.SIN_QTY, R.ITN_MRP FROM STORE_RECEIPT_DETAIL R " &
                "LEFT JOIN ITEM_MASTER I ON I.IT_CODE = R.IT_CODE LEFT JOIN MED_CATEGORY C ON C.MEDCATCODE = I.MC_CODE WHERE R.SIC_SLNO = @p0 ORDER BY R.SID_SLNO",
                SqlText.Str(sIC_SLNO))
        End Function

        ''' <summary>
        ''' The items kept at the outlet (with stock only, when value3 is True; of the category value4,
        ''' when given) whose name holds sWord.
        ''' </summary>
        Public Function GetMedicineListForOutlet(ByVal outletCode As String, ByVal sWord As String, ByVal value3 As Boolean, ByVal value4 As String) As DataTable
            Return DataHelper.GetTable("SELECT I.IT_CODE, I.ITC_DESC FROM ITEM_MASTER I WHERE UPPER(I.ITC_DESC) LIKE @p0 AND (@p1 = '' OR I.MC_CODE = @p1) " &
                "AND EXISTS (SELECT 1 FROM ITEM_BATCH_STOCK S WHERE S.IT_CODE = I.IT_CODE AND S.OU_CODE = @p2 AND (@p3 = 0 OR S.ITN_QTY > 0)) ORDER BY I.ITC_DESC",
                SqlText.LikeWord(sWord), SqlText.Str(value4), SqlText.Str(outletCode), If(value3, 1, 0))
        End Function

        ''' <summary>The medicines kept in the pharmacy whose name holds sWord.</summary>
        Public Function MedStockFromPharmecy(ByVal phCode As String, ByVal sWord As String) As DataTable
            Return StockOfLocation(phCode, sWord)
        End Function

        ''' <summary>The items kept in the store whose name holds sWord.</summary>
        Public Function MedStockFromStore(ByVal stCode As String, ByVal sWord As String) As DataTable
            Return StockOfLocation(stCode, sWord)
        End Function

        ''' <summary>The items that have stock rows at the location (pharmacy or store), as MedCode and MedDesc.</summary>
        Private Function StockOfLocation(ByVal ouCode As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT I.IT_CODE AS MedCode, I.ITC_DESC AS MedDesc FROM ITEM_MASTER I WHERE UPPER(I.ITC_DESC) LIKE @p0 " &
                "AND EXISTS (SELECT 1 FROM ITEM_BATCH_STOCK S WHERE S.IT_CODE = I.IT_CODE AND S.OU_CODE = @p1) ORDER BY I.ITC_DESC",
                SqlText.LikeWord(sWord), SqlText.Str(ouCode))
        End Function

    End Class

End Namespace
