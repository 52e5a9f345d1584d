Namespace Cylaza.Mediware.CAS.Domain

    Public Class SampleCollectionBLL

        Public Function GetLabOutelts(ByVal sword As String, ByVal hoCode As String) As DataTable
            ' Lab outlets (OUTLET type L) of the hospital whose hospital outlet code or name holds the word.
            Return DataHelper.GetTable("SELECT OU_CODE, OUC_DESC, NVL(OUC_HOOUCODE, OU_CODE) AS HoOuCode FROM OUTLET WHERE OUC_TYPE = 'L' AND MH_CODE = @p1 " &
                "AND (UPPER(NVL(OUC_HOOUCODE, OU_CODE)) LIKE CONCAT('%', UPPER(@p0), '%') OR UPPER(OUC_DESC) LIKE CONCAT('%', UPPER(@p0), '%')) ORDER BY OUC_HOOUCODE", sword & "", hoCode & "")
        End Function

    End Class

End Namespace
