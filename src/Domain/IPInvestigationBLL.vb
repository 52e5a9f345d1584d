Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPInvestigationBLL

        ''' <summary>
        ''' The procedures of the order template with its name (COC_DESC): the rate of the
        ''' template's hospital (pdn_rate) and, where the scheme covers the procedure, the scheme's
        ''' rate (SchemeRate, also oprate, the rate to show).
        ''' </summary>
        Public Function GettemplateProcedures(ByVal templateCode As String, ByVal doCode As String, ByVal schemeCode As String, ByVal rcCode As String) As DataTable
            Return DataHelper.GetTable("SELECT O.COC_DESC, P.PD_CODE, P.PDC_DESC AS Description, R.PDN_RATE AS pdn_rate," &
                " CASE WHEN SP.PD_CODE IS NULL THEN NULL ELSE NVL(SP.SPN_RATE, R.PDN_RATE) END AS SchemeRate," &
                " CASE WHEN SP.PD_CODE IS NULL THEN NULL ELSE NVL(SP.SPN_RATE, R.PDN_RATE) END AS oprate" &
                " FROM ORDER_TEMPLATE O JOIN ORDER_TEMPLATE_ITEM T ON T.CO_CODE = O.CO_CODE JOIN PROCEDURES P ON P.PD_CODE = T.PD_CODE" &
                " LEFT JOIN PROCEDURE_RATE R ON R.PD_CODE = P.PD_CODE AND R.MH_CODE = O.MH_CODE" &
                " LEFT JOIN SCHEME_PROCEDURE SP ON SP.PD_CODE = P.PD_CODE AND SP.SCHEMECODE = @p1" &
                " WHERE O.CO_CODE = @p0 ORDER BY P.PDC_DESC", templateCode, schemeCode)
        End Function

        ''' <summary>The procedures of the test group pdcode.</summary>
        Public Function GetTestGroupProcedures(ByVal pdcode As String) As DataTable
            Return DataHelper.GetTable("SELECT P.PD_CODE, P.PDC_DESC FROM TEST_GROUP_DETAIL T JOIN PROCEDURES P ON P.PD_CODE = T.PD_CODE WHERE T.TG_PDCODE = @p0 ORDER BY P.PDC_DESC", pdcode)
        End Function

        ''' <summary>
        ''' The investigations of the admission value2 that the verbal order value1 asked for: kind
        ''' (PROCNAME, the category's type), time of request as dd/MM/yyyy hh:mm:ss AM, name and remarks.
        ''' </summary>
        Public Function LoadInvestigationsForVerbalOrder(ByVal value1 As Object, ByVal value2 As Object, ByVal value3 As String) As DataTable
            Return DataHelper.GetTable("SELECT X.IPI_SLNO, NVL(C.PCC_TYPE, 'PROCEDURE') AS PROCNAME, DATE_FORMAT(X.IPD_REQDATE, '%d/%m/%Y %h:%i:%s %p') AS ReqDate, " &
                "P.PDC_DESC AS Description, X.IPC_REMARKS AS Remarks FROM IP_INVESTIGATION X JOIN PROCEDURES P ON P.PD_CODE = X.PD_CODE " &
                "LEFT JOIN PROCEDURE_CATEGORY C ON C.PC_CODE = P.PC_CODE WHERE X.VO_SLNO = @p0 AND X.IP_NO = @p1 ORDER BY X.IPD_REQDATE",
                CInt(Val(If(value1, 0).ToString())), If(value2, "").ToString())
        End Function

    End Class

End Namespace
