Namespace Cylaza.Mediware.CAS.Domain

    Public Class ReferenceBLL

        Public Function CheckMedicineApprovalPendingCount(ByVal doCode As String) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function GetReferencePatient(ByVal doCode As String, ByVal value2 As String, ByVal dichargeHours As Object, ByVal value4 As String) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
