Namespace Cylaza.Mediware.CAS.Domain

    Public Class MedProductionBLL

        Public Function GetNonSteriliazedCSSDBatches(ByVal strKit As String, ByVal strStoreCode As String, ByVal strSearch As String, ByVal steril As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The CSSD kits (items with ITC_CSSDKIT Y) of the sterile state steril whose name holds item_Desc.</summary>
        Public Function GetNonSteriliazedCSSDKits(ByVal item_Desc As String, ByVal steril As String) As DataTable
            Return DataHelper.GetTable("SELECT IT_CODE, ITC_DESC FROM ITEM_MASTER WHERE NVL(ITC_CSSDKIT, 'N') = 'Y' AND NVL(ITC_STERILE, 'N') = @p0 AND UPPER(ITC_DESC) LIKE @p1 ORDER BY ITC_DESC",
                SqlText.Str(steril), SqlText.LikeWord(item_Desc))
        End Function

    End Class

End Namespace
