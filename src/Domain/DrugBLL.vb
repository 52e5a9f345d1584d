Namespace Cylaza.Mediware.CAS.Domain

    Public Class DrugBLL

        Public Function GetBroghtDrugApprovalList(ByVal doCode As String, ByVal value2 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetDosageFrequencyList(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
