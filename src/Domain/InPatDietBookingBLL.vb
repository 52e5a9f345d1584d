Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatDietBookingBLL

        Public Function GetDietGroupCombList(ByVal searchval As String, ByVal dg_Code As String, ByVal csCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDietGroupList(ByVal searchval As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDietTypeList(ByVal searchval As String, ByVal csCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetExtraFoodTypeList(ByVal searchval As String, ByVal value2 As String, ByVal dgcode As String, ByVal csCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSupplyTimeList(ByVal searchval As String, ByVal dietCode As String, ByVal value3 As String, ByVal dgCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDietDetails(ByVal value1 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDietmasterDetails(ByVal inPatDietBookingDto As InPatDietBookingDto) As Object
            Throw New NotImplementedException()
        End Function

        Public Function LoadDietStopDetails(ByVal sPatientNo As String, ByVal visitIpNo As String, ByVal oPIP As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadNpoDetails(ByVal sPatientNo As String, ByVal visitIpNo As String, ByVal oPIP As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
