Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppointmentBLL

        ''' <summary>Each column of APPOINTMENT with the property of AppointmentDto that it holds.</summary>
        Private Shared ReadOnly Columns As String(,) = {
            {"APBK_SLNO", "ApBk_SLNO"}, {"APBK_LOCALHOSPITALCODE", "ApBk_LocalHospitalCode"},
            {"APBK_APPHOSPITALCODE", "ApBk_AppHospitalCode"}, {"APBK_DOCTORCODE", "ApBk_DoctorCode"},
            {"APBK_APPDATE", "ApBk_AppDate"}, {"APBK_APPFROM", "ApBk_AppFrom"}, {"APBK_APPTO", "ApBk_AppTo"},
            {"APBK_APPMODE", "ApBk_AppMode"}, {"APBK_SESSIONCODE", "ApBk_SessionCode"},
            {"APBK_APPTOKEN", "ApBk_AppToken"}, {"APBK_SCHEDULESERIAL", "ApBk_ScheduleSerial"},
            {"APBK_OPDCODE", "ApBk_OPDCode"}, {"APBK_APPROXTIME", "ApBk_ApproxTime"},
            {"APBK_PTNO", "ApBk_PtNo"}, {"APBK_PTNAME", "ApBk_PtName"}, {"APBK_PTADDRESS", "ApBk_PtAddress"},
            {"APBK_PTMOBILE", "ApBk_PtMobile"}, {"APBK_PTEMAIL", "ApBk_PtEmail"}, {"APBK_PTPHONE", "ApBk_PtPhone"},
            {"APBK_PTSALUTATIONCODE", "ApBk_PtSalutationCode"}, {"APBK_APPREMARKS", "ApBk_AppRemarks"},
            {"APBK_APPCANCEL", "ApBk_AppCancel"}, {"APBK_APPCANCELREMARK", "ApBk_AppCancelRemark"},
            {"APBK_APPCONFIRM", "ApBk_AppConfirm"}, {"APBK_APPARRIVALMARK", "ApBk_AppArrivalMark"},
            {"APBK_APPSTANDBY", "ApBk_AppStandBy"}, {"APBK_USERCODE", "UserCode"},
            {"APBK_APPUSERCODE", "ApBk_AppUserCode"}, {"APC_COLLECTFEE", "ApcCollectFee"},
            {"APC_RECEIPTSLNO", "ApcReceiptSlno"}, {"APC_ACTFEESLNO", "ApcActFeeSlno"},
            {"APC_DOCCONSTYPE", "ApcDocConsType"}, {"APN_SERIALNO", "ApnSerialNo"}, {"OPC_KEY", "OPC_KEY"}}

        Private Shared Function ColumnOf(ByVal sField As String) As String
            For i As Integer = 0 To Columns.GetUpperBound(0)
                If String.Equals(Columns(i, 1), sField, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(Columns(i, 0), sField, StringComparison.OrdinalIgnoreCase) Then Return Columns(i, 0)
            Next
            Return sField
        End Function

        ''' <summary>Writes the booking as a new row of APPOINTMENT under the next serial; that serial.</summary>
        Private Shared Function InsertBooking(ByVal dto As AppointmentDto) As Long
            dto.ApBk_SLNO = CLng(DataHelper.GetScalar("SELECT NVL(MAX(APBK_SLNO), 0) + 1 FROM APPOINTMENT"))
            Dim names As New List(Of String), params As New List(Of String), values As New List(Of Object)
            For i As Integer = 0 To Columns.GetUpperBound(0)
                Dim value As Object = GetType(AppointmentDto).GetProperty(Columns(i, 1)).GetValue(dto)
                If TypeOf value Is Date AndAlso CDate(value) = Date.MinValue Then value = Nothing
                If TypeOf value Is [Enum] Then value = Convert.ToInt32(value)
                names.Add(Columns(i, 0))
                params.Add("@p" & values.Count)
                values.Add(value)
            Next
            DataHelper.Execute("INSERT INTO APPOINTMENT (" & String.Join(", ", names) & ", APBK_APPCREATEDON) VALUES (" & String.Join(", ", params) & ", SYSDATE)", values.ToArray())
            Return dto.ApBk_SLNO
        End Function

        ''' <summary>
        ''' Throws when the slot of the booking is taken by another booking of the doctor that is not
        ''' cancelled nor standby: the same token of the session in session mode, the same start
        ''' time otherwise. A standby booking takes no slot; nExceptSlno is the booking being moved.
        ''' </summary>
        Private Shared Sub CheckSlotIsFree(ByVal dto As AppointmentDto, ByVal nExceptSlno As Long)
            If dto.ApBk_AppStandBy = "Y" Then Exit Sub
            Dim sSql As String = "SELECT COUNT(*) FROM APPOINTMENT WHERE APBK_DOCTORCODE = @p0 AND APBK_LOCALHOSPITALCODE = @p1 AND APBK_APPDATE = @p2 AND NVL(APBK_APPCANCEL, 'N') <> 'Y' AND NVL(APBK_APPSTANDBY, 'N') <> 'Y' AND NOT (APBK_SLNO = @p5 AND APBK_LOCALHOSPITALCODE = @p1)"
            Dim nTaken As Integer
            If dto.ApBk_AppMode IsNot Nothing AndAlso CInt(dto.ApBk_AppMode) = HospitalSettingsDto.AppointmentModes.SessionBasedMode Then
                nTaken = CInt(DataHelper.GetScalar(sSql & " AND APBK_SESSIONCODE = @p3 AND APBK_APPTOKEN = @p4", dto.ApBk_DoctorCode, dto.ApBk_LocalHospitalCode, dto.ApBk_AppDate.Date, dto.ApBk_SessionCode, dto.ApBk_AppToken, nExceptSlno))
            Else
                nTaken = CInt(DataHelper.GetScalar(sSql & " AND TO_CHAR(APBK_APPFROM, 'HH24:MI') = @p3", dto.ApBk_DoctorCode, dto.ApBk_LocalHospitalCode, dto.ApBk_AppDate.Date, dto.ApBk_AppFrom.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture), Nothing, nExceptSlno))
            End If
            If nTaken > 0 Then Throw New ApplicationException("The slot is already booked.")
        End Sub

        ''' <summary>
        ''' Saves a copied or moved booking as a new appointment (bNewBooking). With sCheckSlot "Y" a
        ''' slot that another booking holds is refused (an exception); with bMove the old booking
        ''' (oldValueAppointmentDto, as read) then gets its cancel flag and remark.
        ''' </summary>
        Public Sub Create(ByVal oValueAppointmentDto As AppointmentDto, ByVal bNewBooking As Boolean, ByVal bMove As Boolean, ByVal oldValueAppointmentDto As AppointmentDto, ByVal value5 As String, ByVal sCheckSlot As String)
            bMove = bMove AndAlso oldValueAppointmentDto IsNot Nothing
            If sCheckSlot = "Y" Then CheckSlotIsFree(oValueAppointmentDto, If(bMove, oldValueAppointmentDto.ApBk_SLNO, 0))
            If bNewBooking Then InsertBooking(oValueAppointmentDto)
            If bMove Then
                DataHelper.Execute("UPDATE APPOINTMENT SET APBK_APPCANCEL = @p0, APBK_APPCANCELREMARK = @p1, APBK_EDITUSERCODE = @p2, APBK_EDITDATE = SYSDATE WHERE APBK_SLNO = @p3 AND APBK_LOCALHOSPITALCODE = @p4", oldValueAppointmentDto.ApBk_AppCancel, oldValueAppointmentDto.ApBk_AppCancelRemark, oValueAppointmentDto.UserCode, oldValueAppointmentDto.ApBk_SLNO, oldValueAppointmentDto.ApBk_LocalHospitalCode)
            End If
        End Sub

        ''' <summary>
        ''' Books the appointment that a pending request (APPOINTMENT_REQUEST, serial slno) asks for:
        ''' a new row of APPOINTMENT, and the request marked as booked ("B") with it. The saved booking.
        ''' </summary>
        Public Function CreateAppointment(ByVal oValueAppointment As AppointmentDto, ByVal slno As String) As AppointmentDto
            InsertBooking(oValueAppointment)
            If Trim(slno & "") <> "" Then
                DataHelper.Execute("UPDATE APPOINTMENT_REQUEST SET APRC_STATUS = 'B', APBK_SLNO = @p0, APBK_LOCALHOSPITALCODE = @p1 WHERE APR_SLNO = @p2", oValueAppointment.ApBk_SLNO, oValueAppointment.ApBk_LocalHospitalCode, Trim(slno))
            End If
            Return oValueAppointment
        End Function

        ''' <summary>The agents whose name contains the word.</summary>
        Public Function GetAgentName(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT AG_CODE, AGC_NAME FROM AGENT WHERE UPPER(AGC_NAME) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY AGC_NAME", sWord)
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

        ''' <summary>
        ''' The doctor's appointments from frDt to toDt at the hospital with their patient (age, gender,
        ''' nationality, phones, infections), session and the state of the visit made against them.
        ''' </summary>
        Public Function GetAppointmentDetails(ByVal hoCode As Object, ByVal doCode As String, ByVal frDt As Date, ByVal toDt As Date) As DataTable
            Return DataHelper.GetTable("SELECT A.APBK_SLNO, A.APBK_DOCTORCODE, A.APBK_APPDATE, A.APBK_APPFROM AS ApBk_AppFrom, A.APBK_APPFROM AS AppointmentTime," &
                " A.APBK_APPTOKEN AS ApBk_AppToken, NVL(A.APN_SERIALNO, A.APBK_APPTOKEN) AS SERIALNO, A.APBK_PTNO AS ApBk_PtNo, A.APBK_PTNAME AS ApBk_PtName," &
                " A.APBK_PTMOBILE AS ApBk_PtMobile, A.APBK_APPREMARKS AS ApBk_AppRemarks, A.APBK_APPCANCEL AS ApBk_AppCancel, A.APBK_APPCONFIRM," &
                " A.APBK_APPARRIVALMARK, A.ADC_TELECONSULT, C.CSC_DESC AS Session, NVL(V.VSC_STATUS, 'P') AS VSC_STATUS," &
                " NVL(V.VSC_RESULTREADY, 'N') AS VSC_RESULTREADY, NVL(V.VSC_RECONSULT, 'N') AS VSC_RECONSULT," &
                " TIMESTAMPDIFF(YEAR, P.PTD_DOB, SYSDATE) AS YEARAGE, MOD(TIMESTAMPDIFF(MONTH, P.PTD_DOB, SYSDATE), 12) AS MONTHAGE," &
                " DATEDIFF(SYSDATE, DATE_ADD(P.PTD_DOB, INTERVAL TIMESTAMPDIFF(MONTH, P.PTD_DOB, SYSDATE) MONTH)) AS DAYAGE, P.PTC_SEX AS SEX," &
                " N.NCC_NATION AS Nationality, P.PTC_LOPHONE AS ptc_lophone, P.PTTYPE AS pttype," &
                " (SELECT MIN(ID.DSC_TYPE) FROM PATIENT_INFECTION PI JOIN INFECTIOUS_DISEASE ID ON ID.DS_CODE = PI.DS_CODE" &
                " WHERE PI.PT_NO = P.PT_NO AND PI.PTD_RELEASEDATE IS NULL) AS InfectStatus" &
                " FROM APPOINTMENT A LEFT JOIN PATIENT P ON P.PT_NO = A.APBK_PTNO LEFT JOIN NATIONALITY N ON N.NC_CODE = P.NC_CODE" &
                " LEFT JOIN CLINIC_SESSION C ON C.CS_CODE = A.APBK_SESSIONCODE" &
                " LEFT JOIN VISIT V ON V.APBK_SLNO = A.APBK_SLNO AND V.VS_MHCODE = A.APBK_LOCALHOSPITALCODE" &
                " WHERE A.APBK_LOCALHOSPITALCODE = @p0 AND A.APBK_DOCTORCODE = @p1 AND A.APBK_APPDATE >= @p2 AND A.APBK_APPDATE < @p3" &
                " ORDER BY A.APBK_APPFROM, A.APBK_APPTOKEN", CStr(hoCode), doCode, frDt.Date, toDt.Date.AddDays(1))
        End Function

        ''' <summary>The appointments and direct visits of the doctors from fromDate to toDate at the hospital.</summary>
        Public Function GetAppointmentForDoctor(ByVal hoCode As String, ByVal sDoctors As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return AppointmentRows(sDoctors, fromDate, toDate, hoCode)
        End Function

        ''' <summary>
        ''' The booking with its hospital, doctor, speciality, patient (DOB, sex) and the users who
        ''' created and last edited it; TIMESLOT is its approximate time.
        ''' </summary>
        Public Function GetAppointmentInfo(ByVal nAppBlockSlno As Long, ByVal appBKLhcode As String, ByVal slotSerial As String, ByVal value4 As String) As DataTable
            Return DataHelper.GetTable("SELECT A.*, M.MHC_NAME AS AppHospital, D.DOC_NAME, S.SPC_DESC, P.PTD_DOB AS DOB, P.PTC_SEX AS Sex, " &
                "TO_CHAR(A.APBK_APPDATE, 'DD/MM/YYYY') AS ApBk_CAppDate, UC.USC_NAME AS CreatedBy, A.APBK_EDITDATE AS EditDate, UE.USC_NAME AS EditedBy, " &
                "NULLIF(TRIM(A.APBK_APPROXTIME), '') AS TIMESLOT " &
                "FROM APPOINTMENT A LEFT JOIN MULTI_HOSPITAL M ON M.MH_CODE = A.APBK_APPHOSPITALCODE " &
                "LEFT JOIN DOCTOR D ON D.DO_CODE = A.APBK_DOCTORCODE LEFT JOIN SPECIALITY S ON S.SP_CODE = D.SP_CODE " &
                "LEFT JOIN PATIENT P ON P.PT_NO = A.APBK_PTNO LEFT JOIN USERS UC ON UC.US_CODE = A.APBK_USERCODE " &
                "LEFT JOIN USERS UE ON UE.US_CODE = A.APBK_EDITUSERCODE " &
                "WHERE A.APBK_SLNO = @p0 AND A.APBK_LOCALHOSPITALCODE = @p1", nAppBlockSlno, appBKLhcode)
        End Function

        Public Function GetCancelledAppointment(ByVal apBkSlNo As String) As DataTable
            ' A cancelled booking with who booked and cancelled it and when.
            Return DataHelper.GetTable("SELECT A.APBK_PTNO AS ApBk_PtNo, A.APBK_PTNAME AS ApBk_PtName, C.USC_NAME AS CreatedUser, E.USC_NAME AS EditedUser, X.USC_NAME AS CancelledUser, " &
                "TO_CHAR(A.APBK_APPCREATEDON, 'DD/MM/YYYY HH12:MI AM') AS ApBk_AppCreatedOn, TO_CHAR(A.APBK_CANCELLEDDATE, 'DD/MM/YYYY HH12:MI AM') AS ApBk_CancelledDate, A.APBK_APPCANCELREMARK AS ApBk_AppCancelRemark " &
                "FROM APPOINTMENT A LEFT JOIN USERS C ON C.US_CODE = A.APBK_USERCODE LEFT JOIN USERS E ON E.US_CODE = A.APBK_EDITUSERCODE LEFT JOIN USERS X ON X.US_CODE = A.APBK_CANCELLEDBY " &
                "WHERE A.APBK_SLNO = @p0 AND A.APBK_APPCANCEL = 'Y'", apBkSlNo & "")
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

        ''' <summary>The consultation type of the doctor (DOCTOR.DOC_CONSTYPE); Nothing for an unknown doctor.</summary>
        Public Function GetDoctorConType(ByVal sNewAppDocCode As String) As Object
            Dim value As Object = DataHelper.GetScalar("SELECT DOC_CONSTYPE FROM DOCTOR WHERE DO_CODE = @p0", sNewAppDocCode)
            If IsDBNull(value) Then Return Nothing
            Return value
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

        ''' <summary>The patient's last four admissions (IPADMISS), newest first, with doctor and clinic; sHospital limits them to one clinic.</summary>
        Public Function GetLastFourAdmissionDetl(ByVal ptNo As String, ByVal sHospital As String) As DataTable
            Return DataHelper.GetTable("SELECT I.IP_NO, I.IPD_DATE, I.IPD_DISC, NVL(D.DOC_NAME, '') AS DOC_NAME, M.MHC_ALIAS FROM IPADMISS I " &
                "LEFT JOIN DOCTOR D ON D.DO_CODE = I.DO_CODE LEFT JOIN MULTI_HOSPITAL M ON M.MH_CODE = I.IPC_MHCODE " &
                "WHERE I.PT_NO = @p0 AND (@p1 = '' OR I.IPC_MHCODE = @p1) ORDER BY I.IPD_DATE DESC LIMIT 4", ptNo, If(sHospital, ""))
        End Function

        ''' <summary>The patient's last four OP visits (VISIT), newest first, with doctor, fee flag and clinic; sHospital limits them to one clinic.</summary>
        Public Function GetLastFourVisits(ByVal ptNo As String, ByVal sHospital As String) As DataTable
            Return DataHelper.GetTable("SELECT V.VSD_DATE, NVL(D.DOC_NAME, '') AS DOC_NAME, V.VSC_FEES, M.MHC_ALIAS FROM VISIT V " &
                "LEFT JOIN DOCTOR D ON D.DO_CODE = V.DO_CODE LEFT JOIN MULTI_HOSPITAL M ON M.MH_CODE = V.VS_MHCODE " &
                "WHERE V.PT_NO = @p0 AND (@p1 = '' OR V.VS_MHCODE = @p1) ORDER BY V.VSD_DATE DESC LIMIT 4", ptNo, If(sHospital, ""))
        End Function

        ''' <summary>The week days (DOC_NONCON, e.g. "SUN,SAT") the doctors (a comma list) do not consult at the hospital.</summary>
        Public Function GetNonConsultingDays(ByVal sDoctors As String, ByVal hospital As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE, MH_CODE, DOC_NONCON FROM VW_DOCTOR WHERE FIND_IN_SET(DO_CODE, @p0) > 0 AND MH_CODE = @p1",
                                       CodeList(sDoctors), hospital)
        End Function

        ''' <summary>The hospital's appointment requests for the day appDate that are still pending.</summary>
        Public Function GetPendingProcedures(ByVal appDate As Date, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT APR_SLNO, APRC_PTNAME, APRD_DATE FROM APPOINTMENT_REQUEST WHERE APBK_LOCALHOSPITALCODE = @p0 AND APRC_STATUS = 'P' " &
                "AND APRD_DATE >= @p1 AND APRD_DATE < @p2 ORDER BY APR_SLNO", hoCode, appDate.Date, appDate.Date.AddDays(1))
        End Function

        ''' <summary>The slot duration in minutes of the schedule (DOCTOR_SCHEDULE); 0 for an unknown schedule.</summary>
        Public Function GetSheduleSlotDuration(ByVal slotSerial As String) As Integer
            Dim value As Object = DataHelper.GetScalar("SELECT SCH_SLOTDURATION FROM DOCTOR_SCHEDULE WHERE SCH_CODE = @p0", slotSerial)
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            Return CInt(value)
        End Function

        ''' <summary>The sources of information containing the word, as IS_CODE and IS_DESC.</summary>
        Public Function GetSourceOfInformation(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SORCEINFOCODE AS IS_CODE, SORCEINFORMATION AS IS_DESC FROM SOURCE_INFORMATION WHERE UPPER(SORCEINFORMATION) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY SORCEINFORMATION", sWord)
        End Function

        ''' <summary>The bookings of APPOINTMENT that meet the criteria (fields: AppointmentDto's properties or the columns).</summary>
        Public Function Retrieve(ByVal oCriteria As Criteria) As List(Of AppointmentDto)
            Dim values As New List(Of Object)
            Dim where As String = oCriteria.ToSql(AddressOf ColumnOf, values)
            Dim dt As DataTable = DataHelper.GetTable("SELECT * FROM APPOINTMENT" & If(where.Trim() = "", "", " WHERE " & where) & " ORDER BY APBK_SLNO", values.ToArray())
            Dim list As New List(Of AppointmentDto)
            For Each dr As DataRow In dt.Rows
                Dim dto As New AppointmentDto
                For i As Integer = 0 To Columns.GetUpperBound(0)
                    If IsDBNull(dr(Columns(i, 0))) Then Continue For
                    Dim prop = GetType(AppointmentDto).GetProperty(Columns(i, 1))
                    If prop.PropertyType Is GetType(Object) Then
                        prop.SetValue(dto, dr(Columns(i, 0)))
                    Else
                        prop.SetValue(dto, Convert.ChangeType(dr(Columns(i, 0)), prop.PropertyType))
                    End If
                Next
                list.Add(dto)
            Next
            Return list
        End Function

    End Class

End Namespace
