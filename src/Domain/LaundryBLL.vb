Namespace Cylaza.Mediware.CAS.Domain

    Public Class LaundryBLL

        Public Function GetDepartments(ByVal sFilter As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDocNumbers(ByVal value1 As String, ByVal dEPTnsName As String, ByVal newDate As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIroningRateOFvendor(ByVal vendorCode As String, ByVal itemCode As String) As Double
            Throw New NotImplementedException()
        End Function

        Public Function GetLaundryDepartmentStock(ByVal strnscode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLaundryMainStock() As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLaundryNursingStationStock(ByVal strnscode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLaundryOthersStock(ByVal strnscode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLaundryTheatreStock(ByVal strnscode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNurseStations(ByVal value1 As String, ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutlets(ByVal value1 As String, ByVal sFilter As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSavedOutlets(ByVal hoCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTailoringRateOFTailor(ByVal tailorCode As String, ByVal itemCode As String) As Double
            Throw New NotImplementedException()
        End Function

        ''' <summary>The hospital's washing requests that wait to be accepted or rejected.</summary>
        Public Function GetWahingListforAcceptReject(ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT WR_SLNO, WRD_DATE FROM LL_WASHING_REQUEST WHERE MH_CODE = @p0 AND WRC_STATUS = 'P' ORDER BY WR_SLNO", hoCode)
        End Function

        Public Function GetWashingRateOFvendor(ByVal vendorCode As String, ByVal itemCode As String) As Double
            Throw New NotImplementedException()
        End Function

        Public Function loadEmployees(ByVal deptCode As String, ByVal sFilter As String, ByVal desig As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function loadItemData(ByVal sFilter As String, ByVal value2 As String, ByVal value3 As String, ByVal ouCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function loadLaundryItems(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function loadTailors(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function loadVendors(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
