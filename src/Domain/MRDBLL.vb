Namespace Cylaza.Mediware.CAS.Domain

    Public Class MRDBLL

        Public Function GetMissingChartReasonList(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
