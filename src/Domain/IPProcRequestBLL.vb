Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPProcRequestBLL

        Public Function GetAllDataByPatientNo(ByVal value1 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMasterDataByPatientNoandId(ByVal patNo As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
