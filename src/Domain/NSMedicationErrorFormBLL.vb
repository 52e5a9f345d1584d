Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSMedicationErrorFormBLL

        ''' <summary>The medicines billed to the patient by the pharmacy whose name holds the word.</summary>
        Public Function GetMedication(ByVal ptno As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT DISTINCT I.IT_CODE AS itcode, I.ITC_DESC AS medicine FROM PHARMACY_BILL B JOIN PHARMACY_BILL_ITEM L ON L.BMC_SLNO = B.BMC_SLNO " &
                "JOIN ITEM_MASTER I ON I.IT_CODE = L.IT_CODE WHERE B.PT_NO = @p0 AND UPPER(I.ITC_DESC) LIKE @p1 ORDER BY I.ITC_DESC", ptno, "%" & If(sWord, "").ToUpper() & "%")
        End Function

    End Class

End Namespace
