Namespace Cylaza.Mediware.CAS.Domain

    Public Class DepartmentIssueBLL

        Public Function GeCSSDBatchDetailsForMedicine(ByVal medCode As String, ByVal ouCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicineListForDI(ByVal pharmCode As String, ByVal searchval As String, ByVal hideSalaebleItem As Boolean, ByVal mhcode As String, ByVal schcode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutletsForDI(ByVal searchWord As String, ByVal file As String, ByVal mHCODE As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
