Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysiotherapyScheduleBLL

        Public Function Loadproceduresip(ByVal doCode As String, ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Loadsessionlist(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
