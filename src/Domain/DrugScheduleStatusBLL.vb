Namespace Cylaza.Mediware.CAS.Domain

    Public Class DrugScheduleStatusBLL

        Public Function CheckPendingDrugMark(ByVal value1 As Object) As Integer
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
