Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatientBLL

        Public Function GetBedDetailsOfPatientByIpNo(ByVal iPNO As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBedStatus(ByVal outletCode As String, ByVal strCondition As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCategoryListByLabCode(ByVal labCode As String, ByVal searchval As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDischargeRequestDetails(ByVal ipno As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEMRInPatientList(ByVal doCode As String, ByVal dtToDate As Date, ByVal value3 As String, ByVal refSearch As String, ByVal dichargeHours As Object, ByVal value6 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInPatientList(ByVal outletCode As String, ByVal nSCode As String, ByVal dISCHARGEDPATIENTS As Object, ByVal dgtimelimit As Date, ByVal value5 As Boolean, ByVal value6 As String, ByVal value7 As String, ByVal value8 As String, ByVal value9 As Boolean, ByVal value10 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNSDiagnosisList(ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNSOPDiagnosisList(ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The requests of the hospital to shift an in-patient to the outlet ouCode, in the status (P requested, Y arrived).</summary>
        Public Function GetPendingShiftRequests(ByVal hoCode As String, ByVal ouCode As String, ByVal status As String) As DataTable
            Return DataHelper.GetTable("SELECT SR_SLNO, IP_NO, SRD_DATE FROM SHIFT_REQUEST WHERE MH_CODE = @p0 AND OU_CODE = @p1 AND SRC_STATUS = @p2 ORDER BY SR_SLNO", hoCode, ouCode, status)
        End Function

        Public Function GetProcedureList(ByVal catCode As String, ByVal labCode As String, ByVal searchVal As String, ByVal hocodeIs As String, ByVal priceClass As String, ByVal doCode As String, ByVal favChkd As Boolean, ByVal consultType As String, ByVal resCode As String, ByVal repCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetProcedureTime(ByVal searchval As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRelieveRequestCloseList(ByVal outletCode As String, ByVal searchText As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRelieveRequestList(ByVal outletCode As String, ByVal searchText As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRmallDetails(ByVal value1 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The patient's admission on the day of ipDate (IP_NO, IPD_DATE, DOC_NAME of its doctor), the latest that day.</summary>
        Public Function GetAdmissionOnDate(ByVal pt_no As String, ByVal ipDate As Date) As DataTable
            Return DataHelper.GetTable("SELECT A.IP_NO, A.IPD_DATE, D.DOC_NAME FROM IPADMISS A LEFT JOIN DOCTOR D ON D.DO_CODE = A.DO_CODE WHERE A.PT_NO = @p0 AND A.IPD_DATE >= @p1 AND A.IPD_DATE < @p2 ORDER BY A.IPD_DATE DESC LIMIT 1", pt_no, ipDate.Date, ipDate.Date.AddDays(1))
        End Function

        ''' <summary>"Y" when the in-patient stay's data came from the old system (IPADMISS.IPC_MIGRATED), else "N".</summary>
        Public Function IsMigratedData(ByVal pt_no As String, ByVal ipno As String) As String
            Dim flag As Object = DataHelper.GetScalar("SELECT IPC_MIGRATED FROM IPADMISS WHERE PT_NO = @p0 AND IP_NO = @p1", pt_no, ipno)
            If flag Is Nothing OrElse IsDBNull(flag) Then Return "N"
            Return CStr(flag)
        End Function

        Public Sub RelieveRequestClose(ByVal ip_no As String, ByVal seriano As String, ByVal rRRemarks As String, ByVal minValue As Object)
            Throw New NotImplementedException()
        End Sub

        Public Function SearchRoom(ByVal search_Code As String, Optional ByVal value2 As String = "", Optional ByVal nsCode As String = "", Optional ByVal value4 As Object = Nothing, Optional ByVal rtCode As String = "") As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The room categories of the hospital (ROOM_CATEGORY) whose name holds search_Code.</summary>
        Public Function SearchRoomCategory(ByVal search_Code As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT RC_CODE AS Room_CategoryCode, RCC_DESC AS Room_CategoryName FROM ROOM_CATEGORY " &
                "WHERE MH_CODE = @p0 AND RCC_DESC LIKE @p1 ORDER BY RCC_DESC", hoCode, "%" & search_Code & "%")
        End Function

        ''' <summary>The room types of the hospital (ROOM_TYPE) whose name holds search_Code, with their room category (ROOM_CATEGORY).</summary>
        Public Function SearchRoomType(ByVal search_Code As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT T.RT_CODE AS Room_TypeCode, T.RTC_DESC AS Room_TypeName, T.RC_CODE AS Room_CategoryCode, NVL(C.RCC_DESC, '') AS Room_CategoryName, " &
                "T.RTC_ICU AS ICU, T.RMC_COMMONOCCUPTYPE FROM ROOM_TYPE T LEFT JOIN ROOM_CATEGORY C ON C.RC_CODE = T.RC_CODE " &
                "WHERE T.MH_CODE = @p0 AND T.RTC_DESC LIKE @p1 ORDER BY T.RTC_DESC", hoCode, "%" & search_Code & "%")
        End Function

    End Class

End Namespace
