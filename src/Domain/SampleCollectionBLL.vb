Namespace Cylaza.Mediware.CAS.Domain

    Public Class SampleCollectionBLL

        Public Function GetLabOutelts(ByVal sword As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
