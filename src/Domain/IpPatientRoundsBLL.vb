Namespace Cylaza.Mediware.CAS.Domain

    Public Class IpPatientRoundsBLL

        Public Function GetRounsEditDetails(ByVal value1 As Object, ByVal today As Date, ByVal value3 As String, ByVal value4 As String, ByVal value5 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
