Namespace Cylaza.Mediware.CAS.Core

    Public Class Criteria

        Public Sub Add(ByVal value1 As String, ByVal value2 As String, ByVal nAppBlockSlno As Object, ByVal value4 As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub Clear()
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
