Namespace Cylaza.Mediware.CAS.Domain

    Public Class SymptomProtocolBLL

        Public Function GetSymptomDetails(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
