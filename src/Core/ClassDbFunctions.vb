Namespace Cylaza.Mediware.CAS.Core

    Public Class ClassDbFunctions

        Public Function GetDateString(ByVal value1 As Object, ByVal value2 As String) As String
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
