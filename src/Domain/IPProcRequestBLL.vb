Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPProcRequestBLL

        ''' <summary>The procedures of the investigation request reqNo (ProcedureName, Priority, Qty).</summary>
        Public Function GetAllDataByPatientNo(ByVal reqNo As Object) As DataTable
            Return DataHelper.GetTable("SELECT D.REQNO, P.PDC_DESC AS ProcedureName, D.PRIORITY AS Priority, D.QTY AS Qty FROM IP_PROC_REQUEST_DETAIL D LEFT JOIN PROCEDURES P ON P.PD_CODE = D.PD_CODE WHERE D.REQNO = @p0 ORDER BY D.RQD_SLNO", reqNo)
        End Function

        ''' <summary>The investigation requests of the patient's visit made from sFrom (e.g. CA, the casualty): ReqNo and OutletName (the lab).</summary>
        Public Function GetMasterDataByPatientNoandId(ByVal patNo As String, ByVal visitNo As String, ByVal sFrom As String) As DataTable
            Return DataHelper.GetTable("SELECT R.REQNO AS ReqNo, O.OUC_DESC AS OutletName, R.REQ_DATE FROM IP_PROC_REQUEST R LEFT JOIN OUTLET O ON O.OU_CODE = R.OU_CODE WHERE R.PT_NO = @p0 AND R.VISIT_NO = @p1 AND R.REQ_FROM = @p2 ORDER BY R.REQNO", patNo, visitNo, sFrom)
        End Function

    End Class

End Namespace
