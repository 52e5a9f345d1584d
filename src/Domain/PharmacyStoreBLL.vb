Namespace Cylaza.Mediware.CAS.Domain

    Public Class PharmacyStoreBLL

        ''' <summary>The further generic names of a generic (CM_CODE).</summary>
        Public Function GetGenericList(ByVal code As String) As DataTable
            Return DataHelper.GetTable("SELECT GE_CODE, GEC_DESC FROM GENERIC_ENTRY WHERE CM_CODE = @p0 ORDER BY GEC_DESC", code)
        End Function

        ''' <summary>The suppliers of an item.</summary>
        Public Function GetItemSupplyerInformation(ByVal code As String) As DataTable
            Return DataHelper.GetTable("SELECT S.SU_CODE, S.SUC_NAME FROM ITEM_SUPPLIER X JOIN SUPPLIER S ON S.SU_CODE = X.SU_CODE WHERE X.IT_CODE = @p0 ORDER BY S.SUC_NAME", code)
        End Function

        ''' <summary>
        ''' The items stocked in the store (outlet) code whose name contains srStr, with their category
        ''' alias, manufacturer and generic.
        ''' </summary>
        Public Function GetItemWiseInformation(ByVal code As String, ByVal srStr As String) As DataTable
            Return DataHelper.GetTable("SELECT I.IT_CODE, I.ITC_DESC, C.MCC_ALIAS, M.MFC_DESC, CM.CMC_DESC, I.CM_CODE FROM ITEM_MASTER I " &
                "LEFT JOIN MED_CATEGORY C ON C.MEDCATCODE = I.MC_CODE LEFT JOIN MANUFACTURER M ON M.MF_CODE = I.MF_CODE LEFT JOIN GENERIC CM ON CM.CM_CODE = I.CM_CODE " &
                "WHERE EXISTS (SELECT 1 FROM ITEM_BATCH_STOCK S WHERE S.IT_CODE = I.IT_CODE AND S.OU_CODE = @p0) AND UPPER(I.ITC_DESC) LIKE '%' || UPPER(NVL(@p1, '')) || '%' ORDER BY I.ITC_DESC", code, srStr)
        End Function

    End Class

End Namespace
