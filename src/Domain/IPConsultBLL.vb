Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPConsultBLL

        Public Function EMR_IPAdmitList(ByVal iP_NO As String, ByVal value2 As String, ByVal value3 As String, ByVal value4 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetFoodCategory(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPConsultation(ByVal ipNo As String, ByVal pt_no As String, ByVal doCode As String) As IPConsultDto
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
