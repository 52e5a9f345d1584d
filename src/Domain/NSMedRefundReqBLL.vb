Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSMedRefundReqBLL

        ''' <summary>The pharmacy bill lines of the admission for the item, with bill, batch and pharmacy.</summary>
        Public Function GetItemWiseDetl(ByVal value1 As String, ByVal itcode As String) As DataTable
            ' Left joins keep a bill line whose item or pharmacy row is missing, leaving ITC_DESC
            ' or PHC_NAME null.
            Return DataHelper.GetTable("SELECT B.BMC_SLNO, B.BM_NO, B.BMD_DATE, B.BMC_BILLTYPE AS Billtype, B.BMC_CACR, L.IT_CODE, I.ITC_DESC, L.ITC_BATCHNO, L.ITD_EXPDATE, " &
                "L.ITN_QTY, H.PHC_NAME, H.OU_CODE FROM PHARMACY_BILL B JOIN PHARMACY_BILL_ITEM L ON L.BMC_SLNO = B.BMC_SLNO " &
                "LEFT JOIN ITEM_MASTER I ON I.IT_CODE = L.IT_CODE LEFT JOIN PHARMACY H ON H.PH_CODE = B.PH_CODE " &
                "WHERE B.IP_NO = @p0 AND L.IT_CODE = @p1 ORDER BY B.BMD_DATE", value1, itcode)
        End Function

        ''' <summary>Pharmacies whose name holds the word (of the outlet value2 when given).</summary>
        Public Function GetPharmacy(ByVal sWord As String, ByVal value2 As String) As DataTable
            ' Empty or Nothing value2 skips the outlet test rather than matching an empty OU_CODE.
            If String.IsNullOrEmpty(value2) Then
                ' Nothing becomes empty and is uppercased, so "ab" gives '%AB%' and an empty word
                ' gives '%%', listing every pharmacy.
                Return DataHelper.GetTable("SELECT PH_CODE, PHC_NAME, OU_CODE FROM PHARMACY WHERE UPPER(PHC_NAME) LIKE @p0 ORDER BY PHC_NAME", "%" & If(sWord, "").ToUpper() & "%")
            End If
            Return DataHelper.GetTable("SELECT PH_CODE, PHC_NAME, OU_CODE FROM PHARMACY WHERE UPPER(PHC_NAME) LIKE @p0 AND OU_CODE = @p1 ORDER BY PHC_NAME", "%" & If(sWord, "").ToUpper() & "%", value2)
        End Function

    End Class

End Namespace
