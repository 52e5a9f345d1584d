Namespace Cylaza.Mediware.CAS.Domain

    Public Class VitalsBLL

        Public Function GetNursesCharacterAssessment(ByVal value1 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetNursesEntry(ByVal pt_no As String, ByVal entryDate As Date, ByVal sDoctor As String, ByVal mhcode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNursesFunctionalAssessment(ByVal value1 As Object, ByVal value2 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNursesPainAssessment(ByVal value1 As Object, ByVal value2 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNursesReport(ByVal value1 As Object, ByVal value2 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function RetrieveVitalsPanicAlert(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function RetrieveVitalsPanicAlertIP(ByVal visitNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
