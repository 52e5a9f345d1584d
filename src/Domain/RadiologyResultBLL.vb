Namespace Cylaza.Mediware.CAS.Domain

    Public Class RadiologyResultBLL

        Public Function GetActiveOrgans(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetActiveProcedureList(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorList(ByVal sWord As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRadiologyDescriptions(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRadiologyTypes(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
