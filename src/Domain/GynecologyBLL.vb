Namespace Cylaza.Mediware.CAS.Domain

    Public Class GynecologyBLL

        Public Function GetGynacData(ByVal ptno As String, ByVal visitNo As String, ByVal opnkey As String, ByVal docode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetGynacDataByDate(ByVal ptno As String, ByVal value2 As Date, ByVal value3 As Date, ByVal docode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMarritalstatus(ByVal value1 As Object) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
