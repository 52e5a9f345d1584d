Namespace Cylaza.Mediware.CAS.Domain

    Public Class OPBillBLL

        ''' <summary>The salutations that sWhere (given SQL, beginning with AND) keeps, in the order orderby gives.</summary>
        Public Function GetRPSalutation(ByVal sWhere As String, ByVal orderby As String) As DataTable
            Return DataHelper.GetTable("SELECT SALUTATION.SA_CODE, SALUTATION.SAC_ALIAS, SALUTATION.SAN_ORDER FROM SALUTATION WHERE 1 = 1 " & sWhere & " " & orderby)
        End Function

    End Class

End Namespace
