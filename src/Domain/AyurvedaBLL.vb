Namespace Cylaza.Mediware.CAS.Domain

    Public Class AyurvedaBLL

        Public Function GetAppoinmentDTO(ByVal bkslno As Long) As AyurvedaDto
            Throw New NotImplementedException()
        End Function

        Public Function GetAyurvedaTechnicians(ByVal sword As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDatatableAyur(ByVal hoCode As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
