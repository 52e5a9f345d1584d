Namespace Cylaza.Mediware.CAS.Domain

    Public Class RadiologyRequestFormBLL

        Public Function GetDistinctTechnisionName(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
