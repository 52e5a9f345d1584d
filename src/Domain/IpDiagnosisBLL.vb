Namespace Cylaza.Mediware.CAS.Domain

    Public Class IpDiagnosisBLL

        Public Function LoadDiagnosis(ByVal pt_no As String, ByVal opnKey As Object, ByVal value3 As Object, ByVal doCode As String, ByVal ipNo As String, ByVal value6 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
