Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysioBLL

        Public Function GetAppoinmentDTO(ByVal bkslno As Long) As PhysioDTO
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
