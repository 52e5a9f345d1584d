Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatientVisitBLL

        Public Function GetVisitTypeAsDt(ByVal visitPara As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
