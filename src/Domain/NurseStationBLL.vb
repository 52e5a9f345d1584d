Namespace Cylaza.Mediware.CAS.Domain

    Public Class NurseStationBLL

        ''' <summary>The theatre bookings of patients of the outlet (and of the nursing station nSCode when given).</summary>
        Public Function GeNSSURReschedulelIst(ByVal outletCode As String, ByVal nSCode As String) As DataTable
            If String.IsNullOrEmpty(nSCode) Then
                Return DataHelper.GetTable("SELECT TB_SLNO, IP_NO, PT_NO, TBD_DATE, TBC_RESCHEDULE, TB_CANCEL FROM THEATRE_BOOKING WHERE OU_CODE = @p0", outletCode)
            End If
            Return DataHelper.GetTable("SELECT TB_SLNO, IP_NO, PT_NO, TBD_DATE, TBC_RESCHEDULE, TB_CANCEL FROM THEATRE_BOOKING WHERE OU_CODE = @p0 AND NS_CODE = @p1", outletCode, nSCode)
        End Function

        ''' <summary>The serial number of the admission's pending relieve request; "" when there is none.</summary>
        Public Function GeSerialNumberForRR(ByVal ip_no As String, ByVal pt_no As String) As String
            Dim value As Object = DataHelper.GetScalar("SELECT MAX(IRC_SLNO) FROM IP_RELIEVE_REQUEST WHERE IP_NO = @p0 AND PT_NO = @p1 AND IRC_STATUS = 'P'", ip_no, pt_no)
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString()
        End Function

        ''' <summary>
        ''' The anaesthesia types (TblFrom "Y": ANAESTHESIA_TYPE, AN_CODE/ANC_DESC) or the anaesthesia
        ''' list (ANAESTHESIA_SERVICE, AS_CODE/AS_DESC) that the given conditions (" AND ...") keep.
        ''' </summary>
        Public Function GetAnaesthasia(ByVal strWhere As String, ByVal tblFrom As String) As DataTable
            If tblFrom = "Y" Then
                Return DataHelper.GetTable("SELECT AN_CODE, ANC_DESC FROM ANAESTHESIA_TYPE WHERE 1 = 1 " & strWhere & " ORDER BY ANC_DESC")
            End If
            Return DataHelper.GetTable("SELECT AS_CODE, AS_DESC FROM ANAESTHESIA_SERVICE WHERE 1 = 1 " & strWhere & " ORDER BY AS_DESC")
        End Function

        ''' <summary>IPC_PASSISSUE of the in-patient parameters of the signed-in hospital: "Y" when check-out needs a gate pass.</summary>
        Public Function GetIpparamDet() As String
            Dim hoCode As Object = Nothing
            If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Session IsNot Nothing Then hoCode = HttpContext.Current.Session("HoCode")
            Dim value As Object = DataHelper.GetScalar("SELECT IPC_PASSISSUE FROM IP_PARAMETERS WHERE MH_CODE = @p0", If(hoCode, "").ToString().Trim())
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString().Trim()
        End Function

        ''' <summary>The users with rights in the nursing station (USER_RIGHTS of module NS) whose name contains the filter.</summary>
        Public Function GetNSWebUserRightList(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT U.US_CODE AS UserCode, NVL(U.USC_REALNAME, U.USC_NAME) AS UsrName, U.USC_NAME AS loginUsrName FROM USERS U " &
                "WHERE EXISTS (SELECT 1 FROM USER_RIGHTS R WHERE R.USER_CODE = U.US_CODE AND R.MODULE_CODE = 'NS') " &
                "AND (UPPER(NVL(U.USC_REALNAME, U.USC_NAME)) LIKE '%' || UPPER(NVL(@p0, '')) || '%' OR UPPER(U.USC_NAME) LIKE '%' || UPPER(NVL(@p0, '')) || '%') ORDER BY 2", sFilter)
        End Function

        ''' <summary>The nurse station parameters of the outlet (NURSE_PARAM); all off when it has none.</summary>
        Public Function GetNurseParam(ByVal outletCode As String) As NurseStationDto
            Dim dto As New NurseStationDto
            Dim dt As DataTable = DataHelper.GetTable("SELECT * FROM NURSE_PARAM WHERE OU_CODE = @p0", If(outletCode, "").Trim())
            If dt.Rows.Count = 0 Then
                dto.DISCHARGEDPATIENTS = False
                Return dto
            End If
            Dim r As DataRow = dt.Rows(0)
            Dim yes = Function(col As String) Not IsDBNull(r(col)) AndAlso r(col).ToString().Trim().ToUpper() = "Y"
            Dim text = Function(col As String) If(IsDBNull(r(col)), "", r(col).ToString().Trim())
            dto.DISCHARGEDPATIENTS = yes("DISCHARGEDPATIENTS")
            dto.CNLABCODE = text("CNLABCODE")
            dto.OU_PHCODE = text("OU_PHCODE")
            dto.CN_PHCODE = text("CN_PHCODE")
            dto.BLOCKZEROSTOCKMEDICINE = yes("BLOCKZEROSTOCKMEDICINE")
            dto.DefaultPharmacy = yes("DEFAULTPHARMACY")
            dto.VERBALORDEREYEWITNESS = yes("VERBALORDEREYEWITNESS")
            dto.ENABLENOTIFICATION = text("ENABLENOTIFICATION")
            dto.EnableSampleRejectNotify = yes("ENABLESAMPLEREJECTNOTIFY")
            Return dto
        End Function

        ''' <summary>The active nurses (NR_SLNO, NR_NAME, UserCode); strWhere: given conditions, each starting with AND.</summary>
        Public Function GetNurses(ByVal strWhere As String) As DataTable
            Return DataHelper.GetTable("SELECT NR_SLNO, NR_NAME, US_CODE AS UserCode FROM NURSE WHERE NR_ACTIVE = 'Y' " & strWhere & " ORDER BY NR_NAME")
        End Function

        ''' <summary>Nursing stations whose name holds the word, of the outlet and with beds of the room type rtCode when given.</summary>
        Public Function GetNurseStations(ByVal ou_code As String, ByVal sWord As String, ByVal rtCode As String) As DataTable
            Dim values As New List(Of Object) From {"%" & If(sWord, "").ToUpper() & "%"}
            Dim sql As String = "SELECT N.NS_CODE, N.NSC_DESC, N.OU_CODE FROM NURSING_STATION N WHERE UPPER(N.NSC_DESC) LIKE @p0"
            If Not String.IsNullOrEmpty(ou_code) Then
                values.Add(ou_code)
                sql &= " AND N.OU_CODE = @p" & (values.Count - 1)
            End If
            If Not String.IsNullOrEmpty(rtCode) Then
                values.Add(rtCode)
                sql &= " AND EXISTS (SELECT 1 FROM BED B WHERE B.NS_CODE = N.NS_CODE AND B.RT_CODE = @p" & (values.Count - 1) & ")"
            End If
            Return DataHelper.GetTable(sql & " ORDER BY N.NSC_DESC", values.ToArray())
        End Function

        ''' <summary>The next relieve request number of the hospital in the year: the year and a running number of six digits.</summary>
        Public Function GetSerialNumberForRelieveRequest(ByVal year As Integer, ByVal hoCode As Object) As String
            Dim last As Object = DataHelper.GetScalar("SELECT MAX(IRC_SLNO) FROM IP_RELIEVE_REQUEST WHERE MH_CODE = @p0 AND IRC_SLNO LIKE @p1",
                If(hoCode, "").ToString().Trim(), year & "%")
            Dim number As Integer = 0
            If last IsNot Nothing AndAlso Not IsDBNull(last) Then number = CInt(Val(last.ToString().Substring(year.ToString().Length)))
            Return year & (number + 1).ToString("000000")
        End Function

        ''' <summary>Raises a relieve request (pending) for the admission; True when it was written.</summary>
        Public Function RelieveRequestSave(ByVal ip_no As String, ByVal pt_no As String, ByVal serialno As String, ByVal pt_Name As String, ByVal hoCode As Object, ByVal rRRemarks As String, ByVal dMC_SLNO As String) As Boolean
            Return DataHelper.Execute("INSERT INTO IP_RELIEVE_REQUEST (IRC_SLNO, IP_NO, PT_NO, PTC_PTNAME, MH_CODE, IRD_DATE, IRC_REMARKS, DMC_SLNO, IRC_STATUS) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, 'P')", serialno, ip_no, pt_no, pt_Name, If(hoCode, "").ToString().Trim(), Date.Now, rRRemarks, dMC_SLNO) = 1
        End Function

        ''' <summary>
        ''' Sets the bed from the admission's relieve request: while a request is pending the bed shows the
        ''' patient as discharged (T); once it is closed the patient's allotment of the bed is released
        ''' (at the given time, now when it is Date.MinValue) and the bed is available again.
        ''' </summary>
        Public Sub RRUpdateStatus(ByVal ip_no As String, ByVal pt_no As String, ByVal bD_CODE As String, ByVal rT_CODE As String, ByVal minValue As Object)
            If GeSerialNumberForRR(ip_no, pt_no) <> "" Then
                DataHelper.Execute("UPDATE BED SET BDC_OCCUP = 'T' WHERE BD_CODE = @p0", bD_CODE)
                Return
            End If
            Dim releaseDate As Date = Date.Now
            If minValue IsNot Nothing AndAlso TypeOf minValue Is Date AndAlso CDate(minValue) <> Date.MinValue Then releaseDate = CDate(minValue)
            DataHelper.Execute("UPDATE RMALL SET RMD_RELESEDATE = @p0 WHERE IP_NO = @p1 AND BD_CODE = @p2 AND RMD_RELESEDATE IS NULL", releaseDate, ip_no, bD_CODE)
            DataHelper.Execute("UPDATE BED SET BDC_OCCUP = 'A' WHERE BD_CODE = @p0 AND NOT EXISTS (SELECT 1 FROM RMALL R WHERE R.BD_CODE = @p0 AND R.RMD_RELESEDATE IS NULL)", bD_CODE)
        End Sub

    End Class

End Namespace
