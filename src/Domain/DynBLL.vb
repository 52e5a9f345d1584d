Namespace Cylaza.Mediware.CAS.Domain

    Public Class DynBLL

        ''' <summary>The dynamic forms filled for the patient (OPIP "O" or "I"): Ck_code, CKL_NAME and their count cnt.</summary>
        Public Function GetDynFormCount(ByVal sPatientNo As String, ByVal sOpIp As String) As DataTable
            Return DataHelper.GetTable("SELECT C.CK_CODE AS Ck_code, C.CKL_NAME, COUNT(*) AS cnt FROM DYN_FORM_DATA D JOIN CHECKLIST C ON C.CK_CODE = D.CK_CODE WHERE D.PT_NO = @p0 AND D.OPIP = @p1 GROUP BY C.CK_CODE, C.CKL_NAME ORDER BY C.CKL_NAME", sPatientNo, sOpIp)
        End Function

    End Class

End Namespace
