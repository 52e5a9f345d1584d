Namespace Cylaza.Mediware.CAS.Domain

    Public Class AllergiesBLL

        Public Function GetDrugAllergy(ByVal patientId As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function RetrieveAsDt(ByVal ptNo As String, ByVal value2 As Integer, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
