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

        Public Function LoadInsurances(ByVal sWord As String, ByVal tpaCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadTPAList(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
