Namespace Cylaza.Mediware.CAS.Domain

    Public Class InfectiousDiseasesBLL

        Public Function GetPatientInfectedDiseaseTypes(ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatInfectiousDiseaseList(ByVal ptno As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
