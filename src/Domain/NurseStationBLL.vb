Namespace Cylaza.Mediware.CAS.Domain

    Public Class NurseStationBLL

        Public Function GeNSSURReschedulelIst(ByVal outletCode As String, ByVal nSCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GeSerialNumberForRR(ByVal ip_no As String, ByVal pt_no As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetAnaesthasia(ByVal strWhere As String, ByVal tblFrom As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIpparamDet() As String
            Throw New NotImplementedException()
        End Function

        Public Function GetNSWebUserRightList(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNurseParam(ByVal outletCode As String) As NurseStationDto
            Throw New NotImplementedException()
        End Function

        ''' <summary>The active nurses (NR_SLNO, NR_NAME, UserCode); strWhere: given conditions, each starting with AND.</summary>
        Public Function GetNurses(ByVal strWhere As String) As DataTable
            Return DataHelper.GetTable("SELECT NR_SLNO, NR_NAME, US_CODE AS UserCode FROM NURSE WHERE NR_ACTIVE = 'Y' " & strWhere & " ORDER BY NR_NAME")
        End Function

        Public Function GetNurseStations(ByVal ou_code As String, ByVal sWord As String, ByVal rtCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSerialNumberForRelieveRequest(ByVal year As Integer, ByVal hoCode As Object) As String
            Throw New NotImplementedException()
        End Function

        Public Function RelieveRequestSave(ByVal ip_no As String, ByVal pt_no As String, ByVal serialno As String, ByVal pt_Name As String, ByVal hoCode As Object, ByVal rRRemarks As String, ByVal dMC_SLNO As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Sub RRUpdateStatus(ByVal ip_no As String, ByVal pt_no As String, ByVal bD_CODE As String, ByVal rT_CODE As String, ByVal minValue As Object)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
