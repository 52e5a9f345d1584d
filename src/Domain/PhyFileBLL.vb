Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhyFileBLL

        Public Function GetPhyFileCategory(ByVal value1 As String, ByVal patientNo As String, ByVal value3 As Integer, ByVal value4 As Boolean, ByVal value5 As Boolean, ByVal value6 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPhyFolderName(ByVal hidphyslno As Object, ByVal value2 As String) As String
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
