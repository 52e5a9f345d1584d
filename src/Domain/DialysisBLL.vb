Namespace Cylaza.Mediware.CAS.Domain

    Public Class DialysisBLL

        Public Function GetAppoinmentDTO(ByVal bkslno As Long) As DialAppoinment
            Throw New NotImplementedException()
        End Function

        Public Shared Function GetDiagnosis(ByVal ptNo As String, ByVal ipNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDialysisVisits(ByVal dV_SLNO As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutlets(ByVal sFilter As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
