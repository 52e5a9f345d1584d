Namespace Cylaza.Mediware.CAS.Domain

    Public Class MedProductionBLL

        ''' <summary>
        ''' The batches of a kit produced for a store that are in stock, sterilised or not (steril Y/N),
        ''' whose batch number contains the search; the expiry date as dd/MM/yyyy, first expiring first.
        ''' </summary>
        Public Function GetNonSteriliazedCSSDBatches(ByVal strKit As String, ByVal strStoreCode As String, ByVal strSearch As String, ByVal steril As String) As DataTable
            Return DataHelper.GetTable("SELECT PMC_BATCHNO, TO_CHAR(PMD_EXPDATE, 'DD/MM/YYYY') AS PMD_EXPDATE, PMN_QTY FROM MED_PRODUCTION " &
                "WHERE IT_CODE = @p0 AND OU_CODE = @p1 AND PMC_STERILE = @p3 AND PMN_QTY > 0 AND UPPER(PMC_BATCHNO) LIKE '%' || UPPER(NVL(@p2, '')) || '%' ORDER BY MED_PRODUCTION.PMD_EXPDATE, PMC_BATCHNO", strKit, strStoreCode, strSearch, steril)
        End Function

        ''' <summary>The CSSD kits (items with ITC_CSSDKIT Y) of the sterile state steril whose name holds item_Desc.</summary>
        Public Function GetNonSteriliazedCSSDKits(ByVal item_Desc As String, ByVal steril As String) As DataTable
            Return DataHelper.GetTable("SELECT IT_CODE, ITC_DESC FROM ITEM_MASTER WHERE NVL(ITC_CSSDKIT, 'N') = 'Y' AND NVL(ITC_STERILE, 'N') = @p0 AND UPPER(ITC_DESC) LIKE @p1 ORDER BY ITC_DESC",
                SqlText.Str(steril), SqlText.LikeWord(item_Desc))
        End Function

    End Class

End Namespace
