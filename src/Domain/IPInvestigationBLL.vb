Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPInvestigationBLL

        Public Function GettemplateProcedures(ByVal templateCode As String, ByVal doCode As String, ByVal schemeCode As String, ByVal rcCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTestGroupProcedures(ByVal pdcode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadInvestigationsForVerbalOrder(ByVal value1 As Object, ByVal value2 As Object, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
