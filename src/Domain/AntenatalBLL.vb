Namespace Cylaza.Mediware.CAS.Domain

    Public Class AntenatalBLL

        Public Function LoadAntenatalCourse(ByVal value1 As Integer, ByVal patientNo As String, ByVal sAscendOrder As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadAntenatalNotes(ByVal oPNKey As Integer, ByVal value2 As String, ByVal value3 As String, ByVal minValue As Object, ByVal minValue2 As Object, ByVal value6 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadObstetricsRemarks(ByVal value1 As Integer, ByVal patientNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadPrevPregnancyDetails(ByVal oPNKey As Integer, ByVal patientNo As String, ByVal value3 As String, ByVal minValue As Object, ByVal minValue2 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
