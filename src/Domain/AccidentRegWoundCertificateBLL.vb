Namespace Cylaza.Mediware.CAS.Domain

    Public Class AccidentRegWoundCertificateBLL

        Public Function GetDoctors(ByVal sCriteria As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadOptionSelectData(ByVal pt_no As String, ByVal visitNo As String, ByVal doCode As String, ByVal optval As String) As PIoptionDataDto
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
