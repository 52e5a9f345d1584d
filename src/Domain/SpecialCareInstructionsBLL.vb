Namespace Cylaza.Mediware.CAS.Domain

    Public Class SpecialCareInstructionsBLL

        Public Function GettemplateInstructions(ByVal templateCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
