Namespace Cylaza.Mediware.CAS.Domain

    Public Class DiagnoLinkBLL

        ''' <summary>
        ''' The insured in-patient bills (INS_CLAIM of module IP): the bill billno when it is given, else
        ''' those dated fromDate to toDate of the scheme and insurance (each when given).
        ''' </summary>
        Public Function GetIPBills(ByVal fromDate As Date, ByVal toDate As Date, ByVal scheme As String, ByVal insurance As String, ByVal dataType As String, ByVal value6 As String, ByVal billno As String, ByVal value8 As String, ByVal value9 As String, ByVal value10 As String, ByVal value11 As String) As DataTable
            Return DataHelper.GetTable("SELECT MODULE_NO AS BILL_NO, BILL_DATE, PT_NO, IP_NO, INS_POLICYNO AS Ins_Policyno, CARDNO AS Cardno, CLAIMNO AS ClaimNo, APPROVALCODE AS ApprovalCode FROM INS_CLAIM " &
                "WHERE MODULE_NAME = 'IP' AND (NVL(@p0, '') <> '' AND MODULE_NO = @p0 OR NVL(@p0, '') = '' AND BILL_DATE >= @p1 AND BILL_DATE < @p2 " &
                "AND (NVL(@p3, '') = '' OR SCHEMECODE = @p3) AND (NVL(@p4, '') = '' OR IN_CODE = @p4)) ORDER BY BILL_DATE", billno, fromDate.Date, toDate.Date.AddDays(1), scheme, insurance)
        End Function

        ''' <summary>The insurance details of an out-patient bill (moduleName, moduleNo) of the patient: of the top-up insurance when topUpBill is "Y".</summary>
        Public Function GetOPPolicyDetails(ByVal moduleName As String, ByVal moduleNo As String, ByVal insuranceNo As String, ByVal pt_no As String, ByVal topUpBill As String, ByVal tpain As String) As DataTable
            Return DataHelper.GetTable("SELECT INS_POLICYNO AS Ins_Policyno, CARDNO AS Cardno, CLAIMNO AS ClaimNo, APPROVALCODE AS ApprovalCode FROM INS_CLAIM " &
                "WHERE MODULE_NAME = @p0 AND MODULE_NO = @p1 AND PT_NO = @p2 AND (NVL(@p3, '') = '' OR PI_NO = @p3) AND NVL(TOPUP, 'N') = NVL(@p4, 'N')", moduleName, moduleNo, pt_no, insuranceNo, topUpBill)
        End Function

        ''' <summary>The insurance company of the patient's insurance card insuranceNo: its top-up insurance when topUpBill is "Y".</summary>
        Public Function GetTopupInsurance(ByVal insuranceNo As String, ByVal topUpBill As String) As DataTable
            Return DataHelper.GetTable("SELECT I.IN_CODE, I.INC_DESC, I.INC_PAYERID FROM PATIENT_INSURANCE P JOIN INSURANCE I ON I.IN_CODE = CASE WHEN NVL(@p1, 'N') = 'Y' THEN P.TOPUP_IN_CODE ELSE P.IN_CODE END WHERE P.PI_NO = @p0", insuranceNo, topUpBill)
        End Function

        ''' <summary>The insurance companies (INSURANCE) whose name holds sWord; tpaCode, when given, keeps those of that TPA.</summary>
        Public Function LoadInsurances(ByVal sWord As String, ByVal tpaCode As String) As DataTable
            Return DataHelper.GetTable("SELECT IN_CODE, INC_DESC, TP_CODE FROM INSURANCE WHERE INC_DESC LIKE @p0 AND (@p1 = '' OR TP_CODE = @p1) ORDER BY INC_DESC", "%" & sWord & "%", If(tpaCode, ""))
        End Function

        ''' <summary>The third-party administrators (TPA) whose name holds sWord.</summary>
        Public Function LoadTPAList(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT TP_CODE, TPA_NAME FROM TPA WHERE TPA_NAME LIKE @p0 ORDER BY TPA_NAME", "%" & sWord & "%")
        End Function

    End Class

End Namespace
