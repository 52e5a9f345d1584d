Namespace Cylaza.Mediware.CAS.Domain

    Public Class MRDRequestChartBLL

        Public Function LodRequestChartList(ByVal sheduleDate As Date, ByVal doCode As String, ByVal outletCode As String, ByVal requestedBy As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
