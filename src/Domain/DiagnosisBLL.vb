Namespace Cylaza.Mediware.CAS.Domain

    Public Class DiagnosisBLL

        Public Function CheckIfProcMappedToICD(ByVal lstICDCode As List(Of String), ByVal value2 As Object, ByVal value3 As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function GetItems(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String, ByVal sFilter2 As String, ByVal value5 As Integer, ByVal ptNo As String, ByVal visitNo As String, ByVal oPIP As String, ByVal value9 As String, ByVal entryMode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDiagnosis(ByVal pt_no As String, ByVal encounterID As Long, ByVal doCode As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function SaveFavourite(ByVal lstFav_Diag As List(Of Cylaza.Mediware.CAS.Core.DiagnosisDto)) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
