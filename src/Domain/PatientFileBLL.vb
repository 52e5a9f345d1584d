Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientFileBLL

        Public Sub DeletePatientFile(ByVal fileid As String, ByVal ptno As String)
            Throw New NotImplementedException()
        End Sub

        Public Function GetScannedFilePath(ByVal patientNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Loadfile(ByVal pT_NO As String, ByVal hidphyslno As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadNSCaseSheet(ByVal pT_NO As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
