Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatEducationBLL

        Public Function LoadDocuments(ByVal doCode As String, ByVal shareType As PatEducationDto.ShareTypes, ByVal filter As String, ByVal fileType As Object, ByVal value5 As Integer, ByVal value6 As String, ByVal value7 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
