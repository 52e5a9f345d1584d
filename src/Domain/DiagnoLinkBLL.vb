Namespace Cylaza.Mediware.CAS.Domain

    Public Class DiagnoLinkBLL

        Public Function GetIPBills(ByVal fromDate As Date, ByVal toDate As Date, ByVal scheme As String, ByVal insurance As String, ByVal dataType As String, ByVal value6 As String, ByVal billno As String, ByVal value8 As String, ByVal value9 As String, ByVal value10 As String, ByVal value11 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOPPolicyDetails(ByVal moduleName As String, ByVal moduleNo As String, ByVal insuranceNo As String, ByVal pt_no As String, ByVal topUpBill As String, ByVal tpain As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTopupInsurance(ByVal insuranceNo As String, ByVal topUpBill As String) As DataTable
            Throw New NotImplementedException()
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
