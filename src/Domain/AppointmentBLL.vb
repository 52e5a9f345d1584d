Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppointmentBLL

        Public Sub Create(ByVal oValueAppointmentDto As AppointmentDto, ByVal value2 As Boolean, ByVal value3 As Boolean, ByVal oldValueAppointmentDto As AppointmentDto, ByVal value5 As String, ByVal value6 As String)
            Throw New NotImplementedException()
        End Sub

        Public Function CreateAppointment(ByVal oValueAppointment As AppointmentDto, ByVal slno As String) As AppointmentDto
            Throw New NotImplementedException()
        End Function

        Public Function GetAgentName(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The appointments (AppType 'A') and direct visits (AppType 'D', visits made without an
        ''' appointment) of the doctors (a comma list) from fromDate to toDate at the hospital.
        ''' </summary>
        Public Function GetAppointmentAsDt(ByVal sDoctors As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal hoCode As Object) As DataTable
            Return AppointmentRows(sDoctors, fromDate, toDate, CStr(hoCode))
        End Function

        ''' <summary>
        ''' The rows the calendar views read: each booking with its date as dd/MM/yyyy (ApBk_CAppDate),
        ''' its times as HHmm numbers (ApBk_AppNFrom/To), the patient's type, the follow-up mark of
        ''' its visit and the alias of its nursing station.
        ''' </summary>
        Private Shared Function AppointmentRows(ByVal sDoctors As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal hoCode As String) As DataTable
            Dim sql As String = "SELECT A.APBK_SLNO AS ApBk_SLNO, A.APBK_LOCALHOSPITALCODE AS ApBk_LocalHospitalCode, A.APBK_DOCTORCODE AS ApBk_DoctorCode," &
                " A.APBK_APPDATE AS ApBk_AppDate, DATE_FORMAT(A.APBK_APPDATE, '%d/%m/%Y') AS ApBk_CAppDate, A.APBK_APPFROM AS ApBk_AppFrom, A.APBK_APPTO AS ApBk_AppTo," &
                " CAST(DATE_FORMAT(A.APBK_APPFROM, '%H%i') AS SIGNED) AS ApBk_AppNFrom, CAST(DATE_FORMAT(A.APBK_APPTO, '%H%i') AS SIGNED) AS ApBk_AppNTo," &
                " A.APBK_SESSIONCODE AS APBK_SESSIONCODE, A.APBK_APPTOKEN AS ApBk_AppToken, A.APBK_PTNO AS ApBk_PtNo, A.APBK_PTNAME AS ApBk_PtName," &
                " A.APBK_PTADDRESS AS APBK_PTADDRESS, A.APBK_APPREMARKS AS ApBk_AppRemarks, A.APBK_APPCANCEL AS ApBk_AppCancel, A.APBK_APPCONFIRM AS ApBk_AppConfirm," &
                " A.APBK_APPARRIVALMARK AS ApBk_AppArrivalMark, A.APBK_APPSTANDBY AS ApBk_AppStandBy, A.APBK_APPFROMMODULE AS APBK_APPFROMMODULE," &
                " A.ADC_TELECONSULT, A.ADC_APPTYPE, A.ADC_CONSULTFEE, 'A' AS AppType, NVL(V.VSC_FOLLOWUP, 'N') AS VSC_FOLLOWUP, N.NSC_ALIAS AS NSC_Alias," &
                " P.PTTYPE AS pttype, A.APBK_OPDCODE AS OPDC_CODE" &
                " FROM APPOINTMENT A LEFT JOIN PATIENT P ON P.PT_NO = A.APBK_PTNO" &
                " LEFT JOIN VISIT V ON V.APBK_SLNO = A.APBK_SLNO AND V.VS_MHCODE = A.APBK_LOCALHOSPITALCODE" &
                " LEFT JOIN NURSING_STATION N ON N.NS_CODE = A.APBK_NSCODE" &
                " WHERE FIND_IN_SET(A.APBK_DOCTORCODE, @p0) > 0 AND A.APBK_APPDATE >= @p1 AND A.APBK_APPDATE < @p2 AND A.APBK_LOCALHOSPITALCODE = @p3" &
                " UNION ALL" &
                " SELECT V.VS_SLNO, V.VS_MHCODE, V.DO_CODE, V.VSD_DATE, DATE_FORMAT(V.VSD_DATE, '%d/%m/%Y'), V.VSD_DATE, V.VSD_DATE," &
                " CAST(DATE_FORMAT(V.VSD_DATE, '%H%i') AS SIGNED), CAST(DATE_FORMAT(V.VSD_DATE, '%H%i') AS SIGNED)," &
                " NULL, NULL, V.PT_NO, P.PTC_PTNAME, NULL, NULL, 'N', 'N', 'Y', 'N', 'WP', 'N', NULL, 'N', 'D', V.VSC_FOLLOWUP, NULL, P.PTTYPE, NULL" &
                " FROM VISIT V LEFT JOIN PATIENT P ON P.PT_NO = V.PT_NO" &
                " WHERE V.APBK_SLNO IS NULL AND FIND_IN_SET(V.DO_CODE, @p0) > 0 AND V.VSD_DATE >= @p1 AND V.VSD_DATE < @p2 AND V.VS_MHCODE = @p3" &
                " ORDER BY 4, 6"
            Return DataHelper.GetTable(sql, CodeList(sDoctors), fromDate.Date, toDate.Date.AddDays(1), hoCode)
        End Function

        ''' <summary>A comma list of codes as FIND_IN_SET takes it (no spaces around the commas).</summary>
        Friend Shared Function CodeList(ByVal sCodes As String) As String
            Return String.Join(",", (If(sCodes, "")).Split(","c).Select(Function(c) c.Trim()))
        End Function

        Public Function GetAppointmentDetails(ByVal hoCode As Object, ByVal doCode As String, ByVal frDt As Date, ByVal toDt As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The appointments and direct visits of the doctors from fromDate to toDate at the hospital.</summary>
        Public Function GetAppointmentForDoctor(ByVal hoCode As String, ByVal sDoctors As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return AppointmentRows(sDoctors, fromDate, toDate, hoCode)
        End Function

        Public Function GetAppointmentInfo(ByVal nAppBlockSlno As Long, ByVal appBKLhcode As String, ByVal slotSerial As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCancelledAppointment(ByVal apBkSlNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The token settings of the doctors (a comma list) at the hospital: a row for each session
        ''' they give tokens in, with its times; csCode, when given, keeps that session only.
        ''' </summary>
        Public Function GetDocTokenSettings(ByVal sDoctors As String, ByVal hospital As String, ByVal csCode As String) As DataTable
            Return DataHelper.GetTable("SELECT S.DO_CODE, D.DOC_NAME, S.CS_CODE, C.CSC_DESC, C.CSN_STIME, C.CSN_ETIME, S.SSN_ADVBOOK, S.SSN_ADVSTART," &
                " S.SSN_DURATION, S.DOD_CON_STARTDT, S.MH_CODE" &
                " FROM DOCTOR_SESSION S JOIN DOCTOR D ON D.DO_CODE = S.DO_CODE JOIN CLINIC_SESSION C ON C.CS_CODE = S.CS_CODE" &
                " WHERE FIND_IN_SET(S.DO_CODE, @p0) > 0 AND S.MH_CODE = @p1 AND (@p2 = '' OR S.CS_CODE = @p2)" &
                " ORDER BY D.DOC_NAME, C.CSN_STIME", CodeList(sDoctors), hospital, If(csCode, ""))
        End Function

        Public Function GetDoctorConType(ByVal sNewAppDocCode As String) As Object
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The leave of the doctors (a comma list) on the date at the hospital: a row for each session
        ''' they are away, with the session's times (also as HHmm numbers ST_TIME, EN_TIME) and tokens.
        ''' </summary>
        Public Function GetDoctorsLeaveFortheDay(ByVal sDoctors As String, ByVal leaveDate As Date, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT L.DO_CODE, L.CS_CODE, C.CSC_DESC AS SESSIONNAME, L.DOC_REMARKS, C.CSN_STIME, C.CSN_ETIME," &
                " CAST(DATE_FORMAT(C.CSN_STIME, '%H%i') AS SIGNED) AS ST_TIME, CAST(DATE_FORMAT(C.CSN_ETIME, '%H%i') AS SIGNED) AS EN_TIME," &
                " NVL(S.SSN_ADVBOOK, 0) AS SSN_ADVBOOK, DATE_FORMAT(L.DO_DATE, '%d/%m/%Y') AS DateString" &
                " FROM DOCLEAVE L JOIN CLINIC_SESSION C ON C.CS_CODE = L.CS_CODE" &
                " LEFT JOIN DOCTOR_SESSION S ON S.DO_CODE = L.DO_CODE AND S.CS_CODE = L.CS_CODE AND S.MH_CODE = L.DOC_MHCODE" &
                " WHERE FIND_IN_SET(L.DO_CODE, @p0) > 0 AND L.DO_DATE >= @p1 AND L.DO_DATE < @p2 AND L.DOC_MHCODE = @p3" &
                " ORDER BY L.DO_CODE, C.CSN_STIME", CodeList(sDoctors), leaveDate.Date, leaveDate.Date.AddDays(1), hoCode)
        End Function

        ''' <summary>Whether the doctors (a comma list) show standby bookings at the hospital (DOC_SHOWSTANDBYAPP).</summary>
        Public Function GetDrStandByappParam(ByVal sDoctors As String, ByVal hoCode As Object) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE, DOC_SHOWSTANDBYAPP FROM VW_DOCTOR WHERE FIND_IN_SET(DO_CODE, @p0) > 0 AND MH_CODE = @p1",
                                       CodeList(sDoctors), CStr(hoCode))
        End Function

        ''' <summary>The holidays of the hospital (HOD_DATE, HOC_DESC).</summary>
        Public Function GetHospitalHolidays(ByVal hospital As String) As DataTable
            Return DataHelper.GetTable("SELECT HOD_DATE, HOC_DESC FROM HOSPITAL_HOLIDAY WHERE MH_CODE = @p0 ORDER BY HOD_DATE", hospital)
        End Function

        ''' <summary>
        ''' The hospital's time format for appointments: (0) "24" or "12" hours, (1) the format
        ''' (HOSPITAL_SETTINGS.TimeformatCAS), (2) whether standby bookings are shown ("Y"/"N").
        ''' </summary>
        Public Function getHospitalTimeFormatType() As String()
            Dim dt As DataTable = DataHelper.GetTable("SELECT TimeformatCAS, ShowStandbyApp FROM HOSPITAL_SETTINGS ORDER BY HS_SLNO LIMIT 1")
            If dt.Rows.Count = 0 Then Return New String() {"12", "hh:mm tt", "Y"}
            Dim sFormat As String = dt.Rows(0)("TimeformatCAS").ToString()
            Return New String() {If(sFormat.Contains("H"), "24", "12"), sFormat, dt.Rows(0)("ShowStandbyApp").ToString()}
        End Function

        Public Function GetLastFourAdmissionDetl(ByVal ptNo As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetLastFourVisits(ByVal ptNo As String, ByVal value2 As String) As Object
            Throw New NotImplementedException()
        End Function

        ''' <summary>The week days (DOC_NONCON, e.g. "SUN,SAT") the doctors (a comma list) do not consult at the hospital.</summary>
        Public Function GetNonConsultingDays(ByVal sDoctors As String, ByVal hospital As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE, MH_CODE, DOC_NONCON FROM VW_DOCTOR WHERE FIND_IN_SET(DO_CODE, @p0) > 0 AND MH_CODE = @p1",
                                       CodeList(sDoctors), hospital)
        End Function

        Public Function GetPendingProcedures(ByVal value1 As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSheduleSlotDuration(ByVal slotSerial As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetSourceOfInformation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Retrieve(ByVal oCriteria As Criteria) As List(Of AppointmentDto)
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
