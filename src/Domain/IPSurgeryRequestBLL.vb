Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPSurgeryRequestBLL

        Public Function GetAnaesType(ByVal searchVal As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorsList(ByVal docType As String, ByVal searchVal As String, ByVal hoCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSurgeryNameByType(ByVal value1 As String, ByVal surgery As String, ByVal hoCode As String, ByVal docRead As Boolean, ByVal docCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSurgeryType(ByVal searchVal As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
