Namespace Cylaza.Mediware.CAS.Domain

    Public Class IncidentReportBLL

        Public Function GetIncidentReport(ByVal value1 As String, ByVal fromdate As Date, ByVal todate As Date, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal value7 As String, ByVal value8 As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadIncidents(ByVal code As String, ByVal sWord As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadIncidentTypes(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadIncidLocations(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
