Namespace Cylaza.Mediware.CAS.Domain

    Public Class InfertilityBLL

        Public Function GetInfertilityData(ByVal ptno As String, ByVal visitNo As String, ByVal opnkey As String, ByVal docode As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetInfertilityDatabyDate(ByVal ptno As String, ByVal dtmFromD As Object, ByVal dtmToD As Date, ByVal docode As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetObst_Data(ByVal ptno As String, ByVal visitNo As String, ByVal opnkey As String, ByVal docode As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetSemen_Data(ByVal ptno As String, ByVal visitNo As String, ByVal opnkey As String, ByVal docode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
