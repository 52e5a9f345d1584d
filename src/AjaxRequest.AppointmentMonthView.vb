' Renders an HTML month calendar of one doctor's appointment slots for the AjaxRequest page and
' writes it straight to the response. AppCalendarView works out the month from a dd/MM/yyyy date
' plus a page offset. It loads that month's schedules, appointments and slot blocks for the doctor
' and the session's "HoCode", then walks a six-week grid one cell at a time. Each day in the month
' shows either a hospital holiday banner or the counts from a slot-by-slot scan of its schedules.
' A month summary and hidden paging fields follow the grid.
Imports System.IO
Imports System.Globalization
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Web
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Data.SqlClient
Imports System.Text
Imports CylazaFx40.Sysatro.CAS.Core
Imports System.Net.Mail


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Appointment for doctor "

    ''' <summary>
    ''' nCurrentPage is a month offset from the month of sDate, so -1 shows the month before and 2
    ''' shows two months ahead. The HTML goes to Response, and nothing is returned.
    ''' </summary>
    Private Sub AppCalendarView(sDate As String, _doctor As String, Optional nCurrentPage As Int32 = 0)
        Dim Sb As New System.Text.StringBuilder
        Dim Func As New GenFunction
        Dim BSched As New ScheduleBLL
        Dim BApp As New AppointmentBLL
        Dim BAPBk As New AppBlockBLL
        Dim DAppDate As DateTime
        Dim dtAppoinmnt As New DataTable
        Dim dtAppBk As New DataTable
        Dim dtHospHoliday As New DataTable
        Dim dtSchedules As DataTable
        Dim i As Integer, d As Integer
        Dim DAppDateEnd As DateTime
        Dim DNextMonth As DateTime
        Dim DStartDate As DateTime
        Dim DayStart As Integer, DayEnd As Integer, nDayOfWeek As Integer
        Dim dtAppLeaveData As DataTable
        Dim DoctorName As String
        Dim sWhere As String
        Dim Isholiday As Boolean = False
        Dim _hodDat As DateTime
        Dim _schdlDesc As String = ""
        Dim nMin As Integer = 0
        Dim nSlots As Integer = 0 ' No - Slot
        Dim nLeaveSlots As Integer
        Dim nLeaveMin As Integer
        Dim nLeaveCount As Integer
        Dim nAdvBook As Integer
        Dim nBlockCount As Integer = 0
        Dim nBlokingSlotCount As Integer = 0

        Dim NewAppRow() As DataRow
        Dim NewBKRow() As DataRow
        Dim PrevSTime As Long = Nothing
        Dim PrevSTime1 As Long = Nothing
        Dim _WhLv As String
        Dim NewLvRow() As DataRow
        Dim Srow As DataRow
        Dim _WhSch As String
        Dim _timeDiff As Double
        Dim NewHLRow() As DataRow
        Dim nval As Integer
        Dim _LvEndTime As Date
        Dim _LvStartTime As Date
        Dim _SchEndTime As Date

        Try
            ' An empty or unparseable sDate falls back to the current month. In every case the day
            ' is forced to 1, so the grid arithmetic below always starts from the first of the
            ' month.
            If (sDate = "") Then
                DAppDate = New DateTime(System.DateTime.Today.Year, System.DateTime.Today.Month, 1)
            ElseIf (Func.ConvertToDate(sDate, _hodDat, "dd/MM/yyyy")) Then
                DAppDate = New DateTime(_hodDat.Year, _hodDat.Month, 1)
            Else
                DAppDate = New DateTime(System.DateTime.Today.Year, System.DateTime.Today.Month, 1)
            End If
            'get Current Month
            DAppDate = DAppDate.AddMonths(nCurrentPage)

            ' DayOfWeek counts Sunday as 0, which matches the Sunday-first header columns. This
            ' value is therefore the number of leading cells taken by the previous month.
            nDayOfWeek = (DAppDate.DayOfWeek)
            ' First day of the next month
            DNextMonth = New DateTime(DAppDate.AddDays(35).Year, DAppDate.AddDays(35).Month, 1)

            ' DNextMonth comes from the first plus 35 days, which is day 36 and always lands in
            ' the following month. One day before it is the last day of this month, so DayEnd is
            ' 28 to 31.
            DayEnd = (DNextMonth.AddDays(-1)).Day

            ' This is the day number of the Sunday that starts the first row. If the 1st of March
            ' 2024 is a Friday (5), stepping back five days gives 25 (February), so cells 0 to 4
            ' show 25 to 29.
            DayStart = (DAppDate.AddDays(-nDayOfWeek)).Day

            ' Get Schedules for the month
            dtSchedules = BSched.GetScheduleForDoctor(_doctor, DAppDate, DNextMonth.AddDays(-1), CStr(Session("HoCode")))
            'Get the Appointments and Blocks
            dtAppoinmnt = BApp.GetAppointmentForDoctor(CStr(Session("HoCode")), _doctor, DAppDate, DNextMonth.AddDays(-1))
            ' All four lookups are limited to the displayed month, which is DAppDate through the
            ' day before DNextMonth, and to the hospital code held in Session.
            dtAppBk = BAPBk.GetAppSlotBlockingForDoctor(CStr(Session("HoCode")), _doctor, DAppDate, DNextMonth.AddDays(-1))
            'Hospital Holiday
            dtHospHoliday = (New AppointmentBLL).GetHospitalHolidays(CStr(Session("HoCode")))

            ' The month title comes first and then the header row. The text is built in a
            ' StringBuilder and written only once, at the end.
            Sb.AppendLine("<Div>")
            Sb.AppendLine("<span class='CalMonth'>" & MonthName(DAppDate.Month) & " " & DAppDate.Year & " </span>")
            Sb.AppendLine("</Div>")

            Sb.Append("<table width='100%' cellpadding='5' class='table table-bordered table-condensed'>")
            Sb.AppendLine(" <tbody><tr>                          ")

            Sb.AppendLine("  <th class='CalendarHead'>Sunday</th>       ")
            Sb.AppendLine("  <th class='CalendarHead'>Monday</th>       ")
            Sb.AppendLine("  <th class='CalendarHead'>Tuesday</th>      ")
            Sb.AppendLine("  <th class='CalendarHead'>Wednesday</th>    ")
            Sb.AppendLine("  <th class='CalendarHead'>Thursday</th>     ")
            Sb.AppendLine("  <th class='CalendarHead'>Friday</th>       ")
            Sb.AppendLine("  <th class='CalendarHead'>Saturday</th>     ")

            Sb.AppendLine("</tr>                                        ")
            ' A 42-cell grid gives at most six week rows. The loop usually exits early, after the
            ' Saturday that ends the week holding the month's last day.
            For i = 0 To 41
                ' A new row opens every seven cells. Each row except the first closes the previous
                ' row before it opens.
                If i Mod 7 = 0 Then
                    If i <> 0 Then Sb.AppendLine("</tr>")
                    Sb.AppendLine("<tr>")
                End If
                ' These are leading cells for previous-month days. They are greyed out, carry no
                ' counts, and DayStart counts up from the Sunday found above.
                If i < nDayOfWeek Then
                    DAppDateEnd = New DateTime(DAppDate.AddDays(-1).Year, DAppDate.AddDays(-1).Month, DayStart)
                    Sb.AppendLine("<td align='center' valign='middle' class='CalDate DisableDate'>")
                    Sb.AppendLine(DayStart)
                    Sb.AppendLine("</td>")
                    DayStart += 1
                Else
                    ' d is the day of the month. It starts at 1 in the cell that matches the
                    ' weekday of the 1st and increases by one per cell after that.
                    If i = nDayOfWeek Then
                        d = 1
                    Else
                        d = d + 1
                    End If
                    ' This is a trailing next-month day. d minus DayEnd gives its day number in
                    ' the next month, so with DayEnd 30, d = 32 shows as 2.
                    If d > DayEnd Then
                        DAppDateEnd = New DateTime(DNextMonth.Year, DNextMonth.Month, d - DayEnd)
                        ' If the next-month day is a Sunday, the last week has already been
                        ' filled, so the grid stops before that cell is drawn.
                        If DAppDateEnd.DayOfWeek = DayOfWeek.Sunday Then
                            Exit For
                        End If
                        Sb.AppendLine("<td align='center' valign='middle' class='CalDate DisableDate'>")
                        Sb.AppendLine(d - DayEnd)
                        Sb.AppendLine("</td>")
                        ' A next-month cell that falls on Saturday completes its row, so the loop
                        ' ends there.
                        If DAppDateEnd.DayOfWeek >= DayOfWeek.Saturday Then
                            Exit For
                        End If
                    Else
                        ' put appoinment count here
                        DAppDateEnd = New DateTime(DAppDate.Year, DAppDate.Month, d)
                        ' The per-day counters are reset here because each calendar cell reports
                        ' only its own day.
                        nBlokingSlotCount = 0
                        nBlockCount = 0
                        nLeaveCount = 0
                        nAdvBook = 0
                        Sb.AppendLine("<td align='center' valign='top' class='CalDate'>")
                        Sb.AppendLine("<div align='center' valign='middle' class='CalDateBox' >")
                        Sb.AppendLine(d)
                        ' The date goes into a hidden input in invariant dd/MM/yyyy form, so
                        ' client code reads the same format on any server culture.
                        Sb.AppendLine("<input type='hidden' id='txtCurDate' value='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' >")

                        Sb.AppendLine("</div>")
                        ' Check its holiday
                        dtAppLeaveData = (New Cylaza.Mediware.CAS.Domain.AppointmentBLL).GetDoctorsLeaveFortheDay(_doctor, DAppDateEnd, CStr(Session("HoCode")))
                        ' The leave rows fetched above feed two things: the per-slot leave overlap
                        ' and the "Leave" label shown further down.
                        DoctorName = ""
                        ' Isholiday changes only when the holiday table has rows. With no holidays
                        ' it keeps its initial False for every day.
                        If Not IsNothing(dtHospHoliday) Then
                            If dtHospHoliday.Rows.Count > 0 Then
                                ' The filter compares HOD_DATE with the date's default string
                                ' form, not with the dd/MM/yyyy form used in the other filters.
                                NewHLRow = dtHospHoliday.Select("[HOD_DATE]='" & DAppDateEnd & "'")
                                If NewHLRow.Count > 0 Then
                                    Isholiday = True
                                    _schdlDesc = If(Not IsDBNull(NewHLRow(0)("HOC_DESC")), NewHLRow(0)("HOC_DESC"), "")
                                Else
                                    Isholiday = False
                                End If
                            End If
                        End If
                        ' A holiday day shows only the banner and the holiday description. No slot
                        ' scan, counts or schedule times are produced for it.
                        If Isholiday Then
                            Sb.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: -13%;font-size: 0.9em;padding-left: 7px;width: 137px'> Hospital Holiday </div>")
                            Sb.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.1em;'> " & _schdlDesc & " </div>")
                        Else
                            ' The leave slot count is reset for each day. Inside the scan it is
                            ' overwritten, not added to, each time a slot falls inside a leave
                            ' row.
                            nLeaveSlots = 0
                            nLeaveMin = 0
                            ' Each schedule row for the day is walked from fromTime to ToTime,
                            ' inclusive, in steps of its SlotDuation minutes.
                            For Each Srow In dtSchedules.Select("[datestring]='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'")
                                DStartDate = CDate(Srow("fromTime"))
                                ' Each iteration must move DStartDate forward by at least one
                                ' slot, or this loop would not end; the guard near its end sees to
                                ' that.
                                Do While DStartDate <= Srow("ToTime")
                                    ' Check its leave or Schedule time or break or
                                    'convert to string
                                    _timeDiff = Val(DStartDate.ToString("HHmm", CultureInfo.InvariantCulture))
                                    ' Times are compared as HHmm numbers, so 09:30 becomes 930 and
                                    ' 14:05 becomes 1405. This filter finds leave rows for this
                                    ' doctor that cover the current slot.
                                    _WhSch = "[DO_CODE]='" & _doctor & "' AND " & _timeDiff & " >= [ST_TIME] AND " & _timeDiff & "<=[EN_TIME] "
                                    If dtAppLeaveData.Rows.Count > 0 Then
                                        NewLvRow = dtAppLeaveData.Select(_WhSch)
                                        If NewLvRow.Count > 0 Then
                                            ' The schedule end and the leave start and end are
                                            ' rebuilt on the current date, so only their clock
                                            ' times are compared.
                                            Call Func.ConvertToDate(Func.GetDateString(DAppDateEnd, "dd/MM/yyyy") & " " & Func.GetDateString(CDate(Srow("ToTime")), "HH:mm"), _SchEndTime, "dd/MM/yyyy HH:mm")
                                            Call Func.ConvertToDate(Func.GetDateString(DAppDateEnd, "dd/MM/yyyy") & " " & Func.GetDateString(CDate(NewLvRow(0)("CSN_ETIME")), "HH:mm"), _LvEndTime, "dd/MM/yyyy HH:mm")
                                            Call Func.ConvertToDate(Func.GetDateString(DAppDateEnd, "dd/MM/yyyy") & " " & Func.GetDateString(CDate(NewLvRow(0)("CSN_STIME")), "HH:mm"), _LvStartTime, "dd/MM/yyyy HH:mm")
                                            ' A negative result means the schedule ends before the
                                            ' leave does, so the leave minutes run only to the
                                            ' schedule end.
                                            nval = DateTime.Compare(_SchEndTime, _LvEndTime)
                                            If nval < 0 Then
                                                ' Example: schedule ends 13:00, leave runs 10:00 to
                                                ' 14:00 with 15-minute slots. This gives 180
                                                ' minutes, and the next line turns that into 180/15
                                                ' + 1 = 13 leave slots.
                                                nLeaveMin = DateDiff(DateInterval.Minute, _LvStartTime, _SchEndTime)
                                            Else
                                                nLeaveMin = DateDiff(DateInterval.Minute, _LvStartTime, _LvEndTime)
                                            End If
                                            ' The +1 counts the starting slot as well, so both
                                            ' ends of the range are included.
                                            nLeaveSlots = ((nLeaveMin / Srow("SlotDuation")) + 1)
                                        End If
                                    End If

                                    ' A slot block applies when the current HHmm falls between the
                                    ' block's AB_AppNFrom and AB_AppNTo on the same date.
                                    _WhLv = ""
                                    _WhLv = "[datestring]='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and "
                                    _WhLv = _WhLv & Val(DStartDate.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                                    _WhLv = _WhLv & Val(DStartDate.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "
                                    '  add cond for for break time
                                    NewBKRow = dtAppBk.Select(_WhLv)


                                    ' The whole block is counted and skipped at once. A 10:00 to
                                    ' 10:30 block with 15-minute slots adds 30/15 + 1 = 3 to
                                    ' nBlockCount, and the walk moves 45 minutes ahead.
                                    If NewBKRow.Count > 0 Then

                                        nMin = DateDiff(DateInterval.Minute, CDate(NewBKRow(0)("AB_AppFrom")), CDate(NewBKRow(0)("AB_AppTo")))
                                        nSlots = ((nMin / Srow("SlotDuation")) + 1)
                                        nBlockCount = nBlockCount + nSlots
                                    Else
                                        ' Break time is skipped but not counted. A 13:00 to 14:00
                                        ' break with 15-minute slots gives 4 slots, with no +1, so
                                        ' the walk resumes at 14:00.
                                        If DStartDate >= Srow("BreakStartTime") And DStartDate < Srow("BreakEndTime") Then
                                            nMin = DateDiff(DateInterval.Minute, CDate(Srow("BreakStartTime")), CDate(Srow("BreakEndTime")))
                                            nSlots = ((nMin / Srow("SlotDuation")))
                                        Else
                                            _WhLv = "[ApBk_CAppDate]='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'  and  [ApBk_AppCancel]='N' and "
                                            _WhLv = _WhLv & Val(DStartDate.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                            _WhLv = _WhLv & Val(DStartDate.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] "
                                            ' This filter keeps only appointments that are not
                                            ' cancelled and whose range covers the current slot on
                                            ' this date.
                                            NewAppRow = dtAppoinmnt.Select(_WhLv)
                                            If NewAppRow.Count > 0 Then
                                                For Each NewR As DataRow In NewAppRow
                                                    ' standby change
                                                    If NewR("ApBk_AppStandBy") = "N" Then
                                                        ' A regular, non-standby booking occupies the slot,
                                                        ' so nothing is added to the free count for it.
                                                        PrevSTime = CLng(NewR("ApBk_SLNO"))
                                                    Else
                                                        ' A slot whose only booking is a standby one still
                                                        ' counts as free. If a regular booking is also
                                                        ' present, the slot is not counted.
                                                        If NewAppRow.Count = 1 Then nBlokingSlotCount = nBlokingSlotCount + 1

                                                        PrevSTime1 = CLng(NewR("ApBk_SLNO"))
                                                    End If
                                                    ' standby change
                                                    nSlots = 1
                                                Next
                                            Else
                                                ' A slot with no block, no break and no matching
                                                ' appointment is counted as free.
                                                nBlokingSlotCount = nBlokingSlotCount + 1
                                                nSlots = 1
                                            End If
                                        End If
                                    End If
                                    ' This guard ensures each step advances at least one slot. For
                                    ' example, a 5-minute break with 15-minute slots gives 5/15,
                                    ' which rounds to 0.
                                    If nSlots = 0 Then nSlots = 1
                                    ' The step covers all of nSlots, so blocks and breaks are
                                    ' jumped over as a whole rather than slot by slot.
                                    DStartDate = DStartDate.AddMinutes(Srow("SlotDuation") * nSlots)
                                Loop
                            Next
                            'Find the Leave
                            sWhere = "[DateString]='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' "
                            ' Any leave row dated today sets the leave flag that shows the "Leave"
                            ' label for this cell.
                            If dtAppLeaveData.Rows.Count > 0 Then
                                NewLvRow = dtAppLeaveData.Select(sWhere)
                                If NewLvRow.Count > 0 Then
                                    nLeaveCount = (nLeaveCount + 1)
                                    nAdvBook = nAdvBook + CInt(NewLvRow(0)("SSN_ADVBOOK"))
                                End If
                            End If

                            ' Confirmed appointments are those with standby N and cancel N. They
                            ' are counted for the day as a whole, not per schedule, and shown with
                            ' the date in data-date for the client.
                            NewAppRow = dtAppoinmnt.Select("[ApBk_CAppDate]='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and [ApBk_AppStandBy]='N'  and  [ApBk_AppCancel]='N' ")
                            If NewAppRow.Count > 0 Then
                                Sb.AppendLine("<div class='app W15 appCount' data-date='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' title='Appointments Count'>")
                                Sb.AppendLine(NewAppRow.Count)
                                Sb.AppendLine("</div>")
                            End If


                            ' Standby appointments that are not cancelled get their own count box.
                            NewAppRow = dtAppoinmnt.Select("[ApBk_CAppDate]='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and [ApBk_AppStandBy]='Y' and  [ApBk_AppCancel]='N' ")
                            If NewAppRow.Count > 0 Then
                                Sb.AppendLine("<div class='appStandBy W15 appCount' data-date='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'  title='Standby Appointments Count' >")
                                Sb.AppendLine(NewAppRow.Count)
                                Sb.AppendLine("</div>")
                            End If
                            ' The free-slot box appears only if the scan found at least one free
                            ' slot.
                            If nBlokingSlotCount > 0 Then
                                Sb.AppendLine("<div class='gray W15 appCount' data-date='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'  title='Free Slots Count' >")
                                ' Leave slots are taken off the free count, with a floor of zero.
                                ' For example, 20 free and 13 leave shows 7, while 20 free and 25
                                ' leave shows 0.
                                Sb.AppendLine(If(nBlokingSlotCount - nLeaveSlots <= 0, 0, nBlokingSlotCount - nLeaveSlots))
                                Sb.AppendLine("</div>")
                            End If
                            ' The blocked total includes the +1 from each block range found during
                            ' the scan.
                            If nBlockCount > 0 Then
                                Sb.AppendLine("<div class='appblockView W15 appCount' data-date='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'  title='Blocking Slots Count' >")
                                Sb.AppendLine(nBlockCount)
                                Sb.AppendLine("</div>")
                            End If
                            ' This label only shows that leave exists on the day. The number of
                            ' leave slots has already been taken off the free count above.
                            If nLeaveCount > 0 Then
                                Sb.AppendLine("<div class='leavediv gray ' data-date='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'  title='Doctor Leave ' style='color:black !important;'>")
                                Sb.AppendLine("Leave")
                                Sb.AppendLine("</div>")

                            End If
                            ' Each schedule of the day is listed with its time range, and its
                            ' ScheduleCode is kept in a hidden input for the client.
                            For Each SchRow As DataRow In dtSchedules.Select("[datestring]='" & DAppDateEnd.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'")

                                Sb.AppendLine("</br><div class='CalClinic' >")
                                Sb.AppendLine(Format(SchRow("fromTime"), "HH:mm") & " - " & Format(SchRow("ToTime"), "HH:mm"))

                                Sb.AppendLine("<input type='hidden' id='txtSchedule' value='" & SchRow("ScheduleCode") & "' >")
                                Sb.AppendLine("</div>")
                            Next


                        End If
                        Sb.AppendLine("</td>")
                    End If
                End If
            Next

            ' This closes the last row that was opened, including one that the early exits leave
            ' without cells.
            Sb.AppendLine("</tr>")
            Sb.Append("</table>")
            ' Add Appoinment Summary Here
            Sb.AppendLine(FillAppSummary(dtAppoinmnt, DAppDate, DNextMonth.AddDays(-1), _doctor))

            ' The page offset and the first of the month are written out as hidden fields, so the
            ' client can ask for the next or previous month by changing nCurrentPage.
            Sb.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            Sb.AppendLine("<input type='hidden' id='txtCurDate' value='" & DAppDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'/>")
            ' Output happens only here, so an exception raised part-way through writes none of the
            ' calendar.
            Response.Write(Sb.ToString)

        Catch ex As Exception
            ' The log entry records the method name, the message and the raw request URL. The
            ' client receives a plain failure text instead of the grid.
            Func.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to Display Appoinment Slots.")
        Finally

        End Try
    End Sub

#End Region

End Class
