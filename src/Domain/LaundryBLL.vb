Namespace Cylaza.Mediware.CAS.Domain

    Public Class LaundryBLL

        ''' <summary>Departments whose name holds the word.</summary>
        Public Function GetDepartments(ByVal sFilter As String, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT DP_CODE, DPC_DESC FROM DEPARTMENT WHERE UPPER(DPC_DESC) LIKE @p0 ORDER BY DPC_DESC", "%" & If(sFilter, "").ToUpper() & "%")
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

        ''' <summary>Outlets of the type value3 (N nursing station, T theatre, O other) whose name holds the word, of the hospital value1 when given.</summary>
        Public Function GetOutlets(ByVal value1 As String, ByVal sFilter As String, ByVal value3 As String) As DataTable
            If String.IsNullOrEmpty(value1) Then
                Return DataHelper.GetTable("SELECT OU_CODE, OUC_DESC, OUC_TYPE FROM OUTLET WHERE OUC_TYPE = @p0 AND UPPER(OUC_DESC) LIKE @p1 ORDER BY OUC_DESC", value3, "%" & If(sFilter, "").ToUpper() & "%")
            End If
            Return DataHelper.GetTable("SELECT OU_CODE, OUC_DESC, OUC_TYPE FROM OUTLET WHERE OUC_TYPE = @p0 AND UPPER(OUC_DESC) LIKE @p1 AND MH_CODE = @p2 ORDER BY OUC_DESC", value3, "%" & If(sFilter, "").ToUpper() & "%", value1)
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
