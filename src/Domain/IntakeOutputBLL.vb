Namespace Cylaza.Mediware.CAS.Domain

    Public Class IntakeOutputBLL

        Public Function GetInOutItem(ByVal searchval As String, ByVal value2 As String, ByVal fillField As String, ByVal inOutKey As String, ByVal value5 As String, ByVal strInfusion As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
