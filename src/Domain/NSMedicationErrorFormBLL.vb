Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSMedicationErrorFormBLL

        Public Function GetMedication(ByVal ptno As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
