' Builds an HTML month calendar of one doctor's appointment tokens and writes it straight to the
' page response. AppToken_CalendarView starts by working out the month from a date string and a
' month offset. It then loads the doctor's token settings, that month's appointments and the
' hospital holidays, all scoped by Session("HoCode"). Next it walks a Sunday-first grid, querying
' the doctor's leave for each day of the month, and fills each day cell with its appointment
' count, free token count and leave sessions, or a holiday banner. FillAppSummary then appends a
' hidden panel of status counts taken from the same appointment table, and hidden inputs echo the
' month offset and month start.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.SessionState
Imports System.Reflection
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.Page
Imports Microsoft.VisualBasic

Imports CylazaFx40.Sysatro.CAS.Core

Imports System.IO
Imports System.Web.SessionState.HttpSessionState
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Text

Imports Cylaza.Sysatro.CAS.Domain
Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region " Book Appointment "

    ''' <summary>
    ''' sDate is parsed as dd/MM/yyyy. When it is empty or unparseable, the current month is used.
    ''' nCurrentPage is a month offset applied after that, so -1 shows the previous month and 1 the
    ''' next. Output goes to Response.Write rather than a return value. On any exception the error
    ''' is logged and a short failure text is written instead of the calendar.
    ''' </summary>
    Private Sub AppToken_CalendarView(ByVal sDate As String, ByVal _doctor As String, Optional ByVal nCurrentPage As Integer = 0)
        Dim strHTML As New System.Text.StringBuilder
        Dim gen As New GenFunction
        Dim _ScheduleBLL As New ScheduleBLL
        Dim _AppointmentBLL As New AppointmentBLL
        Dim _dtDoctor As New DataTable
        Dim _AppBlockingBLL As New AppBlockBLL
        Dim _dtAppBlock As New DataTable
        Dim _dtHospitalHoliday As New DataTable
        Dim dFromDate As DateTime
        Dim dToDate As DateTime
        ' nStartDay is the day number of the first greyed cell from the previous month; nEndDay
        ' becomes the number of days in the shown month.
        Dim nStartDay As Integer
        Dim nEndDay As Integer
        Dim nDayOfWeek As Integer
        Try
            If sDate = "" Then
                dFromDate = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)
            Else
                Dim dateval As DateTime
                If gen.ConvertToDate(sDate, dateval, "dd/MM/yyyy") Then
                    dFromDate = New DateTime(dateval.Year, dateval.Month, 1)
                Else
                    dFromDate = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)
                End If
            End If

            ' The offset is applied to the 1st of the month, so no day overflow can occur; for
            ' example 1 January with nCurrentPage 1 gives 1 February.
            dFromDate = dFromDate.AddMonths(nCurrentPage)
            nDayOfWeek = dFromDate.DayOfWeek
            ' Adding 35 days to the 1st always lands in the following month, since day 36 exceeds
            ' every month length. Truncating to day 1 then gives the first of the next month, and
            ' the day before it serves as the inclusive month end for the queries.
            dToDate = dFromDate.AddDays(35)
            dToDate = New Date(dToDate.Year, dToDate.Month, 1)
            ' The last day of the shown month, which is its length; for example 30 for April.
            nEndDay = dToDate.AddDays(-1).Day
            ' Day number of the Sunday on or before the 1st. If the 1st is a Wednesday (nDayOfWeek
            ' 3) and the previous month has 30 days, this gives 28, so the first row starts with
            ' 28, 29 and 30 greyed out. When the 1st is a Sunday no leading cells are drawn.
            nStartDay = dFromDate.AddDays(-nDayOfWeek).Day

            Dim _dtGetDoctToken As DataTable
            ' Session token settings for the doctor, reused for every day. Each row supplies
            ' SSN_ADVBOOK (tokens counted per day), DO_CODE and CS_CODE.
            _dtGetDoctToken = _AppointmentBLL.GetDocTokenSettings(_doctor, Session("HoCode"), "")

            ' The whole month's appointments are loaded once and then filtered in memory per day
            ' and again for the summary panel.
            _dtDoctor = _AppointmentBLL.GetAppointmentForDoctor(Session("HoCode"), _doctor, dFromDate, dToDate.AddDays(-1))
            _dtAppBlock = _AppBlockingBLL.GetAppSlotBlockingForDoctor(Session("HoCode"), _doctor, dFromDate, dToDate.AddDays(-1))
            ' Holidays are fetched for the hospital without a date range and matched against each
            ' day below.
            _dtHospitalHoliday = New AppointmentBLL().GetHospitalHolidays(Session("HoCode"))
            strHTML.AppendLine("<Div>")
            strHTML.AppendLine("<span class='CalMonth'>" & MonthName(dFromDate.Month) & " " & dFromDate.Year & " </span>")
            strHTML.AppendLine("</Div>")
            strHTML.Append("<table width='100%' cellpadding='5' class='table table-bordered table-condensed'>")
            strHTML.AppendLine(" <tbody><tr>                          ")
            strHTML.AppendLine("  <th class='CalendarHead'>Sunday</th>       ")
            strHTML.AppendLine("  <th class='CalendarHead'>Monday</th>       ")
            strHTML.AppendLine("  <th class='CalendarHead'>Tuesday</th>      ")
            strHTML.AppendLine("  <th class='CalendarHead'>Wednesday</th>    ")
            strHTML.AppendLine("  <th class='CalendarHead'>Thursday</th>     ")
            strHTML.AppendLine("  <th class='CalendarHead'>Friday</th>       ")
            strHTML.AppendLine("  <th class='CalendarHead'>Saturday</th>     ")
            strHTML.AppendLine("</tr>                                        ")
            Dim i As Integer = 0
            Dim nOnDate As Integer
            ' DocToken Start
            Dim AppSlotCount As Integer = 0
            Dim AvaltokenCount As Integer = 0
            Dim LeaveDoctCnt As Integer = 0
            Dim AvaltokenAdvBookCntForLeave As Integer = 0
            ' DocToken End
            While i < 42
                Dim dCur As New System.DateTime
                ' The grid has at most 42 cells, six rows of seven. Every multiple of 7 closes the
                ' previous row and opens a new one.
                If i Mod 7 = 0 Then
                    If i <> 0 Then
                        strHTML.AppendLine("</tr>")
                    End If
                    strHTML.AppendLine("<tr>")
                End If
                ' Cells before the weekday of the 1st show the previous month's trailing days,
                ' disabled and without any counts.
                If i < nDayOfWeek Then
                    dCur = New DateTime(dFromDate.AddDays(-1).Year, dFromDate.AddDays(-1).Month, nStartDay)
                    strHTML.AppendLine("<td align='center' valign='middle' class='CalDate DisableDate'>")
                    strHTML.AppendLine(nStartDay)
                    strHTML.AppendLine("</td>")
                    nStartDay += 1
                Else
                    ' nOnDate is the day of the shown month; it starts at 1 in the cell whose
                    ' column matches the weekday of the 1st.
                    If i = nDayOfWeek Then
                        nOnDate = 1
                    Else
                        nOnDate += 1
                    End If

                    ' Past the month end, next month's days only complete the current week. A
                    ' Sunday means the previous row already ended, so the loop stops before
                    ' drawing. A Saturday is drawn and then stops the loop. For a month ending on
                    ' Thursday the 30th, cells show 1 and 2 and the grid ends.
                    If (nOnDate) > nEndDay Then
                        dCur = New DateTime(dToDate.Year, dToDate.Month, nOnDate - nEndDay)
                        If CInt(dCur.DayOfWeek) = 0 Then
                            Exit While
                        End If
                        strHTML.AppendLine("<td align='center' valign='middle' class='CalDate DisableDate'>")
                        strHTML.AppendLine(nOnDate - nEndDay)
                        strHTML.AppendLine("</td>")
                        If CInt(dCur.DayOfWeek) >= 6 Then
                            Exit While
                        End If
                    Else
                        ' Only in-month days get counts, leave and holiday details.
                        dCur = New DateTime(dFromDate.Year, dFromDate.Month, nOnDate)

                        'Get All Availalbe Token Counts
                        AppSlotCount = 0
                        AvaltokenCount = 0
                        Dim nAllApptsCnt As Integer = 0
                        LeaveDoctCnt = 0
                        AvaltokenAdvBookCntForLeave = 0

                        strHTML.AppendLine("<td align='center' valign='top' class='CalDate'>")
                        strHTML.AppendLine("<div align='center' valign='middle' class='CalDateBox' >")
                        strHTML.AppendLine(nOnDate)
                        ' Each day cell carries its own date in dd/MM/yyyy in a hidden input.
                        strHTML.AppendLine("<input type='hidden' id='txtCurDate' value='" &
                                           dCur.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) &
                                               "' >")
                        strHTML.AppendLine("</div>")

                        Dim nSessionAdvBookCount As Integer = 0
                        ' Leave rows for this doctor and date are queried separately for each day,
                        ' so a month makes up to 31 such calls.
                        Dim dtDoctor As DataTable = New AppointmentBLL().GetDoctorsLeaveFortheDay(_doctor, dCur, Session("HoCode"))
                        Dim _LeaveDoct As String = ""
                        Dim _UseName As DataRow() = Nothing

                        Dim bHolidayDay As Boolean = False
                        Dim Holiday As String = ""
                        If Not IsNothing(_dtHospitalHoliday) AndAlso _dtHospitalHoliday.Rows.Count > 0 Then
                            ' Only the first matching holiday is used; a null HOC_DESC becomes an
                            ' empty label.
                            Dim _UseHolidayName() As DataRow = _dtHospitalHoliday.Select("[HOD_DATE]='" & dCur & "'")
                            If _UseHolidayName.Count > 0 Then
                                bHolidayDay = True
                                Holiday = If(Not IsDBNull(_UseHolidayName(0)("HOC_DESC")), _UseHolidayName(0)("HOC_DESC"), "")
                            Else
                                bHolidayDay = False
                            End If
                        End If

                        ' A holiday replaces all token, appointment and leave output for that day;
                        ' the counters stay at zero.
                        If bHolidayDay = True Then
                            strHTML.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: -13%;font-size: 0.9em;padding-left: 7px;width: 137px'> Hospital Holiday </div>")
                            strHTML.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.1em;'> " &
                             HttpUtility.HtmlEncode(Holiday) & " </div>")

                        Else


                            ' DocToken Start
                            For Each dr As DataRow In _dtGetDoctToken.Select()
                                nSessionAdvBookCount = 0
                                ' Every session's advance tokens are summed into the day's total
                                ' regardless of leave; leave tokens are subtracted later.
                                AvaltokenCount += dr("SSN_ADVBOOK")
                                ' Walks token numbers 1 to SSN_ADVBOOK of this session, looking
                                ' for a non-cancelled booking on this date for the same doctor,
                                ' session and token number.
                                While nSessionAdvBookCount < dr("SSN_ADVBOOK")
                                    Dim AppBkFilter As String = ""
                                    nSessionAdvBookCount += 1
                                    AppBkFilter = "[ApBk_CAppDate]='" & dCur.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' and [ApBk_DoctorCode]='" & dr("DO_CODE") & "' and  [ApBk_AppCancel]='N' and "
                                    AppBkFilter = AppBkFilter & " [APBK_SESSIONCODE]='" & dr("cs_code") & "' and [APBK_APPTOKEN]=" & nSessionAdvBookCount
                                    Dim dtApptsUsinfToken As DataRow() = _dtDoctor.Select(AppBkFilter)
                                    If dtApptsUsinfToken.Count > 0 Then
                                        nAllApptsCnt += 1
                                    Else
                                        AppSlotCount += 1
                                    End If
                                End While

                                ' When the doctor has any leave that day, every session code goes
                                ' into the list, not only the ones on leave. The CS_CODE match
                                ' below then counts the sessions actually on leave and adds the
                                ' SSN_ADVBOOK taken from the leave row.
                                If dtDoctor.Rows.Count > 0 Then
                                    _LeaveDoct = _LeaveDoct & dr("CS_CODE") & ","


                                    _UseName = dtDoctor.Select("[CS_CODE]='" & dr("CS_CODE") & "'")
                                    If _UseName.Count > 0 Then
                                        LeaveDoctCnt += 1
                                        AvaltokenAdvBookCntForLeave += CInt(_UseName(0)("SSN_ADVBOOK"))
                                    End If
                                End If
                            Next


                            ' DocToken End

                            Dim aCountOfApps As DataRow()
                            'Appointments Count
                            aCountOfApps = _dtDoctor.Select("[ApBk_CAppDate]='" & dCur.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' and [ApBk_AppCancel]='N' ")
                            ' Counts every non-cancelled booking on this date across all sessions;
                            ' the badge appears only when there is at least one.
                            If aCountOfApps.Count > 0 Then
                                strHTML.AppendLine("<div class='app W15 appCount' data-date='" & dCur.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' title='Appointments Count'>")
                                strHTML.AppendLine(aCountOfApps.Count)
                                strHTML.AppendLine("</div>")
                            End If
                            'Available Token Count would be 'All Available Token - (Attended Appt Count  + Available Token Count for Leaverd Doct )
                            AppSlotCount = AvaltokenCount - (aCountOfApps.Count + AvaltokenAdvBookCntForLeave)
                            ' Free count is the day's total tokens minus the non-cancelled
                            ' bookings and the tokens of sessions on leave. For example, sessions
                            ' of 10 and 8 tokens with 5 bookings and leave on the 8-token session
                            ' give 18 - (5 + 8) = 5. Zero or negative results show nothing.
                            If AppSlotCount > 0 Then
                                strHTML.AppendLine("<div class='gray W15 appCount' data-date='" & dCur.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'  title='Free Slots Count' >")
                                strHTML.AppendLine(AppSlotCount)
                                strHTML.AppendLine("</div>")
                            End If
                            ' A single Leave marker is shown if at least one session matched a
                            ' leave row.
                            If LeaveDoctCnt > 0 Then
                                strHTML.AppendLine("<div class='leavediv gray ' data-date='" & dCur.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'  title='Doctor Leave ' style='color:black !important;'>")
                                strHTML.AppendLine("Leave")
                                strHTML.AppendLine("</div>")
                            End If
                            Dim sPrev As String = ""

                            'Trim Last Char from String
                            If _LeaveDoct.Trim.Length > 0 Then
                                ' Turns A,B, into A','B so that, inside the quotes of the IN
                                ' filter below, it reads ('A','B'). With no leave the list stays
                                ' empty and the filter becomes IN ('').
                                _LeaveDoct = _LeaveDoct.Replace(",", "','")
                                _LeaveDoct = _LeaveDoct.TrimEnd(",", "'")
                            End If
                            Dim _LeaveDoctNo = ""
                            ' Leave rows for the listed sessions on this date, sorted by session
                            ' name. The names are HTML-encoded, shown one per line in the cell and
                            ' joined with commas for the tooltip.
                            For Each dr As DataRow In dtDoctor.Select("[DateString]='" & dCur.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' AND [CS_CODE] IN ('" & _LeaveDoct & "')", "[SESSIONNAME]")
                                sPrev = sPrev & "<br/>" & HttpUtility.HtmlEncode(Convert.ToString(dr("SESSIONNAME"))) & ","
                                _LeaveDoctNo = _LeaveDoctNo & HttpUtility.HtmlEncode(Convert.ToString(dr("SESSIONNAME"))) & ","
                            Next

                            'Trim Last Char from String
                            If sPrev.Trim.Length > 0 Then
                                strHTML.AppendLine("</br><div class='CalClinic' style='color: rgb(176, 182, 184);font-size: 10px;' title='" & _LeaveDoctNo.TrimEnd(",") & "'>")
                                ' TrimEnd removes only the comma after the last session name; the
                                ' leading line break of each entry is kept.
                                strHTML.AppendLine(sPrev.TrimEnd(","))
                                strHTML.AppendLine("</div>")
                            End If
                        End If

                        strHTML.AppendLine("</td>")
                    End If

                End If
                i += 1
            End While

            ' Closes the last open row, including when the loop exits early on a trailing Sunday
            ' or Saturday.
            strHTML.AppendLine("</tr>")
            strHTML.Append("</table>")

            ' The summary uses the same inclusive month range as the appointment query, from the
            ' 1st to the last day.
            strHTML.AppendLine(FillAppSummary(_dtDoctor, dFromDate, dToDate.AddDays(-1), _doctor))
            ' The month offset and the month's 1st are echoed in hidden inputs; this final
            ' txtCurDate holds the month start, while those inside the cells hold each day.
            strHTML.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            strHTML.AppendLine("<input type='hidden' id='txtCurDate' value='" & dFromDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'/>")
            Response.Write(strHTML.ToString)
        Catch ex As Exception
            ' The log entry records the method name, message and request URL, and the exception
            ' object is passed along too.
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & _
                                         " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to Display Appoinment Slots.")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds a hidden div of status counts using DataTable.Select on the appointment rows; it
    ''' makes no database calls itself. AppType A rows count as appointments and D rows as direct
    ''' visits. Each count above zero gets an onclick calling AppointmentDetails with a status code
    ''' and the from and to dates in dd/MM/yyyy. Direct Visits only gets a default cursor. The
    ''' markup is returned for the caller to append.
    ''' </summary>
    Private Function FillAppSummary(_dtApp As DataTable, dFromdate As DateTime, dToDate As DateTime, sDoctors As String) As String
        Dim strSummary As New StringBuilder
        Dim nCnt = 0
        Dim sMouseOver As String
        strSummary.AppendLine("<div style='display:none' id='divAppSummary'>")
        strSummary.AppendLine("   <h1 class='AppStatus'>Appointment Summary</h1>")
        ' Non-standby, non-cancelled appointments; the click code is APP.
        nCnt = _dtApp.Select("[ApBk_AppStandBy]='N' and [ApBk_AppCancel]='N' AND [AppType]='A'").Count
        sMouseOver = "style='cursor:pointer;' onclick=""AppointmentDetails('" & "APP','" & dFromdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "');"""
        strSummary.AppendLine("   <h1 class='Label'>Appointments</h1>")
        strSummary.AppendLine("   <h1 class='Values' " & IIf(nCnt > 0, sMouseOver, "") & " >" & nCnt & "</h1>")
        ' Standby appointments that are not cancelled are listed as Substitutes, with click code
        ' SUB.
        nCnt = _dtApp.Select("[ApBk_AppStandBy]='Y' and [ApBk_AppCancel]='N' AND [AppType]='A' ").Count
        sMouseOver = "style='cursor:pointer;' onclick=""AppointmentDetails('" & "SUB','" & dFromdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "');"""
        strSummary.AppendLine("   <h1 class='Label'>Substitutes</h1>")
        strSummary.AppendLine("   <h1 class='Values' " & IIf(nCnt > 0, sMouseOver, "") & " >" & nCnt & "</h1>")
        ' Total ignores the standby flag and counts all non-cancelled appointments, with click
        ' code TOT.
        nCnt = _dtApp.Select("[ApBk_AppCancel]='N' AND [AppType]='A' ").Count
        sMouseOver = "style='cursor:pointer;' onclick=""AppointmentDetails('" & "TOT','" & dFromdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "');"""
        strSummary.AppendLine("   <h1 class='Label LGBgC'>Total</h1>")
        strSummary.AppendLine("   <h1 class='Values' " & IIf(nCnt > 0, sMouseOver, "") & " >" & nCnt & "</h1>")
        ' A null patient number marks a new patient; cancelled rows are excluded.
        nCnt = _dtApp.Select("[ApBk_PtNo] is null and [ApBk_AppCancel]='N' AND [AppType]='A' ").Count
        sMouseOver = "style='cursor:pointer;' onclick=""AppointmentDetails('" & "NEW','" & dFromdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "');"""
        strSummary.AppendLine("   <h1 class='Label'>New Patients</h1>")
        strSummary.AppendLine("   <h1 class='Values' " & IIf(nCnt > 0, sMouseOver, "") & " >" & nCnt & "</h1>")
        ' Confirmed counts only non-cancelled rows with ApBk_AppConfirm Y.
        nCnt = _dtApp.Select("[ApBk_AppConfirm]='Y' and [ApBk_AppCancel]='N' AND [AppType]='A' ").Count
        sMouseOver = "style='cursor:pointer;' onclick=""AppointmentDetails('" & "CON','" & dFromdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "');"""
        strSummary.AppendLine("   <h1 class='Label'>Confirmed</h1>")
        strSummary.AppendLine("   <h1 class='Values' " & IIf(nCnt > 0, sMouseOver, "") & " >" & nCnt & "</h1>")
        ' Cancelled counts A-type rows with ApBk_AppCancel Y, whatever their standby or confirm
        ' flags.
        nCnt = _dtApp.Select("[ApBk_AppCancel]='Y' AND [AppType]='A' ").Count
        sMouseOver = "style='cursor:pointer;' onclick=""AppointmentDetails('" & "CAN','" & dFromdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "','" & dToDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "');"""
        strSummary.AppendLine("   <h1 class='Label'>Cancelled</h1>")
        strSummary.AppendLine("   <h1 class='Values' " & IIf(nCnt > 0, sMouseOver, "") & " >" & nCnt & "</h1>")
        ' Direct visits are counted with no cancel or standby filter.
        nCnt = _dtApp.Select("[AppType]='D' ").Count
        sMouseOver = "style='cursor:default;' "
        strSummary.AppendLine("   <h1 class='Label'>Total Direct Visits</h1>")
        strSummary.AppendLine("   <h1 class='Values' " & IIf(nCnt > 0, sMouseOver, "") & " >" & nCnt & "</h1>")
        ' The doctor value is HTML-encoded before going into the attribute, since it is placed
        ' inside single quotes.
        strSummary.AppendLine(" <input type='hidden' id='txtSelectedDoctors' value='" & HttpUtility.HtmlEncode(sDoctors) & "'>")
        strSummary.AppendLine("</div>")
        FillAppSummary = strSummary.ToString
    End Function

#End Region

End Class
