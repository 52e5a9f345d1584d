Imports System.Text
Imports System.IO
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Configuration
Imports System.Globalization
Imports System.Linq
Imports CylazaFx40.Mediware
Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "FUNCTIONS"

    Private Sub CopyAppointment(nAppBlockSlno As Long, AppBKLhcode As String, sNewAppDocCode As String, sNewAppDate As String, sNewAppTime As String, nNewToken As Integer, sNewScheduleSerial As String, sMode As String)
        Try

            Dim oAppointmentBll As New AppointmentBLL
            Dim oValueAppointmentDto As New AppointmentDto
            Dim OldValueAppointmentDto As New AppointmentDto
            Dim gen As New GenFunction
            Dim oCriteria As New Criteria
            Dim appDate As Date
            Dim TimeFromDate As Date
            Dim timeToDate As Date
            ' Both TimeFromDate and timeToDate receive the same parsed sNewAppTime, so the saved
            ' booking starts and ends at the new time. The date is read as dd/MM/yyyy and the time
            ' as 24-hour HH:mm, so "14:30" is half past two in the afternoon.
            gen.ConvertToDate(sNewAppDate, appDate, "dd/MM/yyyy")
            gen.ConvertToTime(sNewAppTime, TimeFromDate, "HH:mm")
            gen.ConvertToTime(sNewAppTime, timeToDate, "HH:mm")
            ' The first clause ends in " AND " so that it joins the hospital-code clause. The pair
            ' picks out one booking by its serial together with the local hospital that owns it.
            oCriteria.Add("ApBk_SLNO", "=", nAppBlockSlno, " AND ")
            oCriteria.Add("ApBk_LocalHospitalCode", "=", AppBKLhcode, "")

            ' Only the first match is used. If nothing matches, indexing at 0 fails, and the catch
            ' below answers with "Cannot copy appointment." or "Cannot move appointment." plus the
            ' exception text.
            oValueAppointmentDto = oAppointmentBll.Retrieve(oCriteria)(0)
            If sMode = "X" Then
                ' In move mode a second retrieval supplies the record that is later marked
                ' cancelled and handed to Create. Meanwhile oValueAppointmentDto is rewritten in
                ' place as the new booking.
                OldValueAppointmentDto = oAppointmentBll.Retrieve(oCriteria)(0)
            End If

            ' A non-empty Session request field switches the new booking to session-based mode
            ' with that session code. Without it the booking is saved in schedule mode under
            ' sNewScheduleSerial.
            If Len(Request("Session")) > 0 Then
                oValueAppointmentDto.ApBk_AppMode = HospitalSettingsDto.AppointmentModes.SessionBasedMode
                oValueAppointmentDto.ApBk_SessionCode = Request("Session")
                Dim ShowApproximateDurationInCAS As Integer = 0
                ' The setting converts implicitly to Integer. A missing key converts to 0, and a
                ' non-numeric value raises an error that the catch reports as a failed copy or
                ' move. Only the value 1 copies ApproxTime from the request.
                ShowApproximateDurationInCAS = ConfigurationManager.AppSettings("ShowApproximateDurationInCAS")
                If IsNothing(ShowApproximateDurationInCAS) Then ShowApproximateDurationInCAS = 0
                If ShowApproximateDurationInCAS = 1 Then
                    oValueAppointmentDto.ApBk_ApproxTime = Request("ApproxTime")
                    If sMode = "X" Then
                        Dim Dt As New DataTable
                        ' For a move with approximate times on, the old record's ApproxTime is
                        ' refreshed from the TIMESLOT column returned for this booking with option
                        ' "T". It is formatted with the 12-hour pattern hh:mm tt. A null TIMESLOT
                        ' or an empty table leaves the retrieved value as it was.
                        Dt = oAppointmentBll.GetAppointmentInfo(nAppBlockSlno, AppBKLhcode, "", "T")
                        If Dt.Rows.Count > 0 Then
                            If Not IsDBNull(Dt.Rows(0)("TIMESLOT")) Then OldValueAppointmentDto.ApBk_ApproxTime = New GenFunction().GetDateString(CDate(Dt.Rows(0)("TIMESLOT")), "hh:mm tt")
                        End If
                    End If
                End If
            Else
                oValueAppointmentDto.ApBk_AppMode = HospitalSettingsDto.AppointmentModes.ScheduleMode
                oValueAppointmentDto.ApBk_ScheduleSerial = sNewScheduleSerial
            End If


            ' A booking whose fee is already collected may keep its doctor in either mode, but it
            ' may not change doctor. The check runs on the stored ApcCollectFee before the copy
            ' branch below resets it to "N". On refusal a message is written and nothing is saved.
            If oValueAppointmentDto.ApBk_DoctorCode <> sNewAppDocCode AndAlso oValueAppointmentDto.ApcCollectFee = "Y" Then
                If sMode = "X" Then
                    Response.Write("Cannot move appointment to another doctor, fee already collected. ")
                Else
                    Response.Write("Cannot copy appointment to another doctor, fee already collected. ")
                End If
                Exit Sub
            End If

            ' A move carries the receipt, fee and OPC_KEY references over from the old record. A
            ' copy clears them and sets ApcCollectFee to "N", so the new booking starts with no
            ' payment linked.
            If sMode = "X" Then
                oValueAppointmentDto.ApcReceiptSlno = OldValueAppointmentDto.ApcReceiptSlno
                oValueAppointmentDto.ApcActFeeSlno = OldValueAppointmentDto.ApcActFeeSlno
                oValueAppointmentDto.OPC_KEY = OldValueAppointmentDto.OPC_KEY
            Else
                oValueAppointmentDto.ApcReceiptSlno = ""
                oValueAppointmentDto.ApcActFeeSlno = ""
                oValueAppointmentDto.ApcCollectFee = "N"
                oValueAppointmentDto.OPC_KEY = ""
            End If

            ' The consultation type comes from the target doctor. When the lookup gives Nothing,
            ' the value copied from the source booking is kept.
            Dim DocConsType = (New AppointmentBLL).GetDoctorConType(sNewAppDocCode)
            If Not IsNothing(DocConsType) Then oValueAppointmentDto.ApcDocConsType = DocConsType.ToString().Trim()

            oValueAppointmentDto.ApBk_AppDate = appDate
            oValueAppointmentDto.ApBk_AppFrom = TimeFromDate
            oValueAppointmentDto.ApBk_AppTo = timeToDate
            oValueAppointmentDto.ApBk_AppToken = nNewToken
            ' Tokens above 749 mark standby bookings. For example, token 752 is saved with standby
            ' "Y" and token 12 with "N". The arrival, cancel and confirm flags are then reset so
            ' the copy starts as a fresh, unconfirmed booking.
            If nNewToken > 749 Then oValueAppointmentDto.ApBk_AppStandBy = "Y" Else oValueAppointmentDto.ApBk_AppStandBy = "N"
            oValueAppointmentDto.ApBk_AppArrivalMark = "N"
            oValueAppointmentDto.ApBk_AppCancel = "N"
            oValueAppointmentDto.ApBk_AppCancelRemark = ""
            oValueAppointmentDto.ApBk_AppConfirm = "N"


            ' The acting user comes from the session. AppSerialNo goes through Val, so a missing
            ' or non-numeric value becomes 0.
            oValueAppointmentDto.UserCode = CType(Session("UserCode"), String)
            oValueAppointmentDto.ApBk_DoctorCode = sNewAppDocCode
            oValueAppointmentDto.ApnSerialNo = Val(Request("AppSerialNo"))
            ' When the caller's hospital code differs from the session's HoCode, the session value
            ' replaces it. The lookup above already used the caller's value, but the new booking
            ' is always saved under the session hospital.
            If Not AppBKLhcode.Equals(Session("HoCode")) Then AppBKLhcode = CType(Session("HoCode"), String)

            oValueAppointmentDto.ApBk_LocalHospitalCode = AppBKLhcode
            oValueAppointmentDto.ApBk_AppHospitalCode = AppBKLhcode
            ' In move mode the old record is flagged cancelled with a fixed remark and passed to
            ' Create together with the new booking. A copy passes Nothing in its place and leaves
            ' the source booking untouched.
            If sMode = "X" Then
                OldValueAppointmentDto.ApBk_AppCancel = "Y"
                OldValueAppointmentDto.ApBk_AppCancelRemark = "Cancelled Against Move"
                oAppointmentBll.Create(oValueAppointmentDto, True, True, OldValueAppointmentDto, "", "Y")
            Else
                oAppointmentBll.Create(oValueAppointmentDto, True, False, Nothing, "", "Y")
            End If

            ' After a successful move the ClipBoard session entry is blanked and removed. A copy
            ' leaves it in place.
            If sMode = "X" Then
                Session("ClipBoard") = ""
                Session.Remove("ClipBoard")
            End If

            ' The client treats "1" as success. Every other reply is message text.
            Response.Write("1")
        Catch ex As Exception
            ' The wording follows sMode: "X" reports a failed move and any other mode a failed
            ' copy.
            If sMode = "X" Then
                Response.Write("Cannot move appointment. " + ex.Message)
            Else
                Response.Write("Cannot copy appointment. " + ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds and saves a new booking from a pending request. The doctor, schedule, patient details
    ''' and token are read from request fields, and the result is reported as "1" when
    ''' CreateAppointment returns a booking and "0" when it returns Nothing.
    ''' </summary>
    Private Sub Createappointmentfrompending(nAppBlockSlno As String, AppBKLhcode As String, _
                                            ptname As String, AppDate As String, ptno As String, sNewAppTime As String, _
                                            nNewToken As Integer, sNewScheduleSerial As String)
        Try

            Dim oAppointmentBll As New AppointmentBLL
            Dim oValueAppointment As New AppointmentDto
            Dim OldValueAppointmentDto As New AppointmentDto
            Dim gen As New GenFunction
            Dim oCriteria As New Criteria
            Dim dtAppDate As Date
            Dim TimeFromDate As Date
            Dim timeToDate As Date
            ' AppDate is read as dd/MM/yyyy. It is used both for the schedule lookup and as the
            ' booking date.
            gen.ConvertToDate(AppDate, dtAppDate, "dd/MM/yyyy")
            Dim setting As New HospitalSettingsDto
            Dim settingBLL As New SettingsBLL
            ' The hospital-wide appointment mode decides which timing fields are filled, unlike
            ' CopyAppointment, which picks the mode from the request.
            setting = settingBLL.GetHospitalSettings()

            Dim dtschedule As DataTable
            ' Only the first schedule row of the requested doctor at AppLhCode is used later. It
            ' supplies the slot length and the OPD code.
            dtschedule = (New ScheduleBLL).GetScheduleForDoctor(Request("docode"), dtAppDate, dtAppDate, Request("AppLhCode"))

            If setting.AppointmentMode = HospitalSettingsDto.AppointmentModes.ScheduleMode Then


                ' In schedule mode the end time is the start plus one slot of the first schedule
                ' row. For example, 10:00 with a SlotDuation of 15 ends at 10:15. Without a
                ' schedule row the end stays equal to the start.
                gen.ConvertToTime(sNewAppTime, TimeFromDate, "HH:mm")
                gen.ConvertToTime(sNewAppTime, timeToDate, "HH:mm")
                If dtschedule.Rows.Count > 0 Then
                    timeToDate = timeToDate.AddMinutes(dtschedule.Rows(0)("SlotDuation"))
                End If
                oValueAppointment.ApBk_AppFrom = TimeFromDate
                oValueAppointment.ApBk_AppTo = timeToDate
                oValueAppointment.ApBk_ScheduleSerial = Request("Schedule")
            ElseIf setting.AppointmentMode = HospitalSettingsDto.AppointmentModes.SessionBasedMode Then
                ' In session mode only the trimmed session code is stored. ApproxTime is copied
                ' under the same ShowApproximateDurationInCAS rule as in CopyAppointment.
                oValueAppointment.ApBk_SessionCode = Trim(Request("Session"))
                Dim ShowApproximateDurationInCAS As Integer = 0
                ShowApproximateDurationInCAS = ConfigurationManager.AppSettings("ShowApproximateDurationInCAS")
                If IsNothing(ShowApproximateDurationInCAS) Then ShowApproximateDurationInCAS = 0
                If ShowApproximateDurationInCAS = 1 Then oValueAppointment.ApBk_ApproxTime = Request("ApproxTime")
            End If
            oValueAppointment.ApBk_AppMode = setting.AppointmentMode
            ' Name, mobile and email are trimmed and upper-cased, and single quotes are doubled.
            ' For example, O'Hara becomes O''HARA. The address below gets the same quote doubling
            ' but keeps its case.
            oValueAppointment.ApBk_PtName = Trim(Request("PatientName")).ToUpper().Replace("'", "''")
            oValueAppointment.ApBk_PtMobile = Trim(Request("MobNo")).ToUpper().Replace("'", "''")
            oValueAppointment.ApBk_PtEmail = Trim(Request("Email")).ToUpper().Replace("'", "''")
            oValueAppointment.ApBk_PtSalutationCode = Request("sacode")
            oValueAppointment.ApBk_PtPhone = ""
            ' The OPD code comes from the first schedule row, and a blank code is stored as "".
            ' With no schedule row the field is not set at all.
            If dtschedule.Rows.Count > 0 Then
                If Trim(dtschedule.Rows(0).Item("OPDC_CODE")).Length > 0 Then
                    oValueAppointment.ApBk_OPDCode = dtschedule.Rows(0).Item("OPDC_CODE")
                Else
                    oValueAppointment.ApBk_OPDCode = ""
                End If
            End If
            oValueAppointment.ApBk_AppDate = dtAppDate
            oValueAppointment.ApBk_AppHospitalCode = Session("HoCode")
            ' Standby is fixed to "N", so the test reduces to the token being above 749. A
            ' standby-range token such as 752 is then saved as 3. Any other token is converted
            ' with CType, and a non-numeric token fails into the catch.
            oValueAppointment.ApBk_AppStandBy = "N"
            If oValueAppointment.ApBk_AppStandBy = "N" And Val(Request("Token")) > 749 Then
                oValueAppointment.ApBk_AppToken = Val(Request("Token")) - 749
            Else
                oValueAppointment.ApBk_AppToken = CType(Request("Token"), Integer)
            End If


            oValueAppointment.ApBk_AppArrivalMark = "N"
            oValueAppointment.ApBk_AppCancel = "N"
            oValueAppointment.ApBk_AppCancelRemark = ""
            oValueAppointment.ApBk_AppConfirm = "N"
            ' Empty remarks, or remarks that are just ".", are replaced with a fixed default text.
            If Not Request("Remarks") = "" And Not Request("Remarks") = "." Then
                oValueAppointment.ApBk_AppRemarks = Request("Remarks")
            Else
                oValueAppointment.ApBk_AppRemarks = "Created From Pending Requestion"
            End If
            oValueAppointment.ApBk_PtAddress = Trim(Request("Address")).Replace("'", "''")
            ' The patient number is taken from the ptno request field, and a blank one is stored
            ' as "".
            If Trim(Request("ptno")).Length > 0 Then
                oValueAppointment.ApBk_PtNo = Trim(Request("ptno"))
            Else
                oValueAppointment.ApBk_PtNo = ""
            End If
            ' The user, booking user and hospital come from the session, and the doctor from the
            ' docode field. The booking hospital set above uses the same HoCode.
            oValueAppointment.UserCode = Session("UserCode")
            oValueAppointment.ApBk_DoctorCode = Request("docode")
            oValueAppointment.ApBk_LocalHospitalCode = Session("HoCode")
            oValueAppointment.ApBk_AppUserCode = Session("UserCode")
            oValueAppointment.ApnSerialNo = Val(Request("AppSerialNo"))
            ' The pending-request serial slno goes to CreateAppointment with the filled DTO. Its
            ' return value replaces the local DTO and decides between "1" and "0".
            oValueAppointment = oAppointmentBll.CreateAppointment(oValueAppointment, Request("slno"))
            If Not IsNothing(oValueAppointment) Then
                Response.Write("1")
            Else
                Response.Write("0")
            End If
        Catch ex As Exception
            ' This handler takes its wording from the CopyMode request field, not from a
            ' parameter.
            If Request("CopyMode") = "X" Then
                Response.Write("Cannot Move Appoinment. " & ex.Message)
            Else
                Response.Write("Cannot Copy Appoinment. " & ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes a month calendar for one doctor as an HTML table. Each in-month day lists that
    ''' doctor's schedule time ranges, and the previous and next buttons call the client function
    ''' LoadScheduleView with a date in the neighbouring month.
    ''' </summary>
    Private Sub ScheduleView(sDate As String, _doctor As String)
        Dim curDate As Date
        Dim next_date As DateTime
        Dim sPrevDate As Integer
        Dim firstDayOfWeek As Integer
        Dim htmlStr As New StringBuilder()
        Dim genfun1 As New GenFunction

        Dim scheBLL As New ScheduleBLL
        Dim startDate As Date
        Dim monthLastDay As Integer
        Dim dayNum As Integer
        Dim curDateRow As System.Data.DataRow

        Dim first_date As DateTime

        ' Only the month of sDate matters, because the grid always starts from its first day. An
        ' empty or unparseable date falls back to the current month.
        If sDate = "" Then
            first_date = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)
        Else
            If genfun1.ConvertToDate(sDate, startDate, "dd/MM/yyyy") Then
                first_date = New DateTime(startDate.Year, startDate.Month, 1)
            Else
                first_date = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)
            End If
        End If

        ' DayOfWeek counts Sunday as 0, so this is the number of leading cells filled from the
        ' previous month. A month starting on Wednesday gets 3.
        firstDayOfWeek = first_date.DayOfWeek
        ' Adding 35 days to the first always lands in the following month, because no month has
        ' more than 31 days. Snapping to the 1st gives the next month's first day, and the day
        ' before it is this month's last day, for example 30 or 31.
        next_date = first_date.AddDays(35)
        next_date = New DateTime(next_date.Year, next_date.Month, 1)
        monthLastDay = next_date.AddDays(-1).Day
        ' This is the day number of the Sunday that opens the grid. For a month starting on
        ' Wednesday after a 31-day month, it is 31 - 3 + 1 = 29, so the leading cells read 29, 30
        ' and 31.
        sPrevDate = first_date.AddDays(-firstDayOfWeek).Day

        Dim scheduleDT As DataTable
        ' One query covers the whole month, from the first to the last day. The empty hospital
        ' code is passed through as given.
        scheduleDT = scheBLL.GetScheduleForDoctor(_doctor, first_date, next_date.AddDays(-1), "")

        ' The doctor code sits inside a quoted JavaScript argument inside a double-quoted HTML
        ' attribute. It is therefore JavaScript-escaped first and attribute-encoded second.
        Dim sDoctorArg As String = HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(_doctor))

        htmlStr.AppendLine("<Div>")
        ' The previous button passes the last day of the previous month and the next button passes
        ' the first of the next month. Either works, since only the month is used on the next
        ' call.
        htmlStr.AppendLine("<input style='float:left;width:120px;' id='btnPrev' onclick=" + Chr(34) + "LoadScheduleView('" + first_date.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "','" + sDoctorArg + "')" + Chr(34) + " class='btnNormal' type='button' value='<< " & MonthName(first_date.AddDays(-1).Month, True) & " " & first_date.AddDays(-1).Year & "'/>")
        htmlStr.AppendLine("<span class='CalMonth'>" & MonthName(first_date.Month, False) & " " & first_date.Year & " </span>")
        htmlStr.AppendLine("<input style='float:Right;width:120px;' id='btnNext' onclick=" + Chr(34) + "LoadScheduleView('" + next_date.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "','" + sDoctorArg + "')" + Chr(34) + " class='btnNormal' type='button' value='" & MonthName(next_date.Month, True) & " " & next_date.Year & " >>'/>")
        htmlStr.AppendLine("</Div>")
        htmlStr.Append("<table width='100%' cellpadding='5' class='table table-bordered table-condensed'>")
        htmlStr.AppendLine(" <tbody><tr>                          ")
        htmlStr.AppendLine("  <th class='CalendarHead'>Sunday</th>       ")
        htmlStr.AppendLine("  <th class='CalendarHead'>Monday</th>       ")
        htmlStr.AppendLine("  <th class='CalendarHead'>Tuesday</th>      ")
        htmlStr.AppendLine("  <th class='CalendarHead'>Wednesday</th>    ")
        htmlStr.AppendLine("  <th class='CalendarHead'>Thursday</th>     ")
        htmlStr.AppendLine("  <th class='CalendarHead'>Friday</th>       ")
        htmlStr.AppendLine("  <th class='CalendarHead'>Saturday</th>     ")
        htmlStr.AppendLine("</tr>                                        ")
        'begin loop 'day'
        For i = 0 To 41

            'add week to table
            If i Mod 7 = 0 Then
                'new week
                If i <> 0 Then htmlStr.AppendLine("</tr>")
                ' A row opens at every seventh cell, and the row before it is closed first, except
                ' ahead of the very first row.
                htmlStr.AppendLine("<tr>")
            End If

            ' Leading cells show greyed previous-month days, numbered upward from sPrevDate. They
            ' carry no schedule entries.
            If i < firstDayOfWeek Then ''prev month
                curDate = New Date(first_date.AddDays(-1).Year, first_date.AddDays(-1).Month, sPrevDate)

                htmlStr.AppendLine("<td align='center' valign='middle' class='CalDate DisableDate'>")
                htmlStr.AppendLine(sPrevDate)
                htmlStr.AppendLine("</td>")
                sPrevDate += 1
            Else
                ' The month's day counter starts at 1 on the cell that matches the first's weekday
                ' and then rises by one per cell.
                If i = firstDayOfWeek Then
                    dayNum = 1
                Else
                    dayNum = dayNum + 1
                End If

                ' Cells past the month's last day show greyed days of the next month. The grid
                ' stops before a next-month Sunday so no new week starts, and after a next-month
                ' Saturday so the last week is complete. At most 42 cells, six weeks, are drawn.
                If dayNum > monthLastDay Then ''next month
                    curDate = New Date(next_date.Year, next_date.Month, dayNum - monthLastDay)
                    If curDate.DayOfWeek = DayOfWeek.Sunday Then Exit For ''not add this new week

                    htmlStr.AppendLine("<td align='center' valign='middle' class='CalDate DisableDate'>")
                    htmlStr.AppendLine((dayNum - monthLastDay))
                    htmlStr.AppendLine("</td>")
                    If curDate.DayOfWeek >= DayOfWeek.Saturday Then Exit For ''not add this new week
                Else
                    ' An in-month cell carries its own date in a hidden input as dd/MM/yyyy,
                    ' alongside the day number.
                    curDate = New Date(first_date.Year, first_date.Month, dayNum)

                    htmlStr.AppendLine("<td align='center' valign='top' class='CalDate'>")
                    htmlStr.AppendLine("<div align='center' valign='middle' class='CalDateBox' >")
                    htmlStr.AppendLine(dayNum)
                    htmlStr.AppendLine("<input type='hidden' id='txtCurDate' value='" + curDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "' >")

                    htmlStr.AppendLine("</div>")

                    ' Schedule rows are matched on their datestring text, which must be dd/MM/yyyy
                    ' to match. Each row adds a from-to range in 24-hour form and its ScheduleCode
                    ' in a hidden input.
                    For Each curDateRow In scheduleDT.Select("[datestring]='" + curDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "'")
                        htmlStr.AppendLine("<div class='CalClinic' >")
                        htmlStr.AppendLine(Format(curDateRow("fromTime"), "HH:mm") & " - " & Format(curDateRow("ToTime"), "HH:mm"))
                        htmlStr.AppendLine("<input type='hidden' id='txtSchedule' value='" & curDateRow("ScheduleCode") & "' >")
                        htmlStr.AppendLine("</div>")
                    Next curDateRow

                    htmlStr.AppendLine("</td>")


                End If
            End If
        Next ''I

        ' This closes the last open row, including one left open by an early Exit For.
        htmlStr.AppendLine("</tr>")
        htmlStr.Append("</table>")

        ' The whole grid is written in one piece after it is built.
        Response.Write(htmlStr.ToString())
    End Sub

    ''' <summary>
    ''' Answers an autocomplete search with matching nursing stations as a list of links. Each link
    ''' passes the description, NS_CODE and OU_CODE to the client function SetNSValues, and the
    ''' matched word is highlighted in the visible text.
    ''' </summary>
    Private Sub LoadNursingStation(sWord As String)
        Dim nsBLL As New NSProcedureBLL
        Dim nsDT As New DataTable
        Dim htmlstr As New StringBuilder()
        Try
            nsDT = nsBLL.GetNursingStations(sWord)

            ' With no rows, nothing is written and the response stays empty.
            If nsDT.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each curRow As DataRow In nsDT.Rows
                ' Single quotes in the description are backslash-escaped because the value sits
                ' inside a single-quoted JavaScript string. The codes are inserted as they are.
                htmlstr.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) + "javascript:SetNSValues('" + curRow("NSC_DESC").ToString.Replace("'", "\'") + "','" & curRow("NS_CODE") & "','" & curRow("OU_CODE") & "');" + Chr(34) + ">" & GenFunction.HighlightWord(curRow("NSC_DESC").ToString(), sWord, "") & "</a></li>")
            Next
            If nsDT.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            Response.Write(htmlstr.ToString())
        Catch ex As Exception
            Dim genfun As New GenFunction
            ' Failures are only logged, with the method name and raw URL, and the client receives
            ' no text.
            genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Answers an autocomplete search for third-party administrators in the same list-of-links
    ''' form. Each link calls SetTPAScheme with TPA_NAME and TP_CODE.
    ''' </summary>
    Private Sub GetTPAList(sWord As String)
        Dim oDiaSchL As New DiagnoLinkBLL
        Dim dtDiaInfo As New DataTable
        Dim htmlstr As New StringBuilder()
        Try
            dtDiaInfo = oDiaSchL.LoadTPAList(sWord)

            ' The list tags are written only when at least one row matched.
            If dtDiaInfo.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each curRow As DataRow In dtDiaInfo.Rows
                htmlstr.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) + "javascript:SetTPAScheme('" + curRow("TPA_NAME").ToString.Replace("'", "\'") + "','" & curRow("TP_CODE") & "');" + Chr(34) + ">" & GenFunction.HighlightWord(curRow("TPA_NAME").ToString(), sWord, "") & "</a></li>")
            Next
            If dtDiaInfo.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            Response.Write(htmlstr.ToString())
        Catch ex As Exception
            Dim genfun As New GenFunction
            ' Failures are logged and the response stays empty.
            genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Answers an autocomplete search for insurers, narrowed to the administrator given in the
    ''' TpaCode request field. Each link calls SetInsurance with INC_DESC and IN_CODE.
    ''' </summary>
    Private Sub GetInsurance(sWord As String)
        Dim oDiaSchL As New DiagnoLinkBLL
        Dim dtDiaInfo As New DataTable
        Dim htmlstr As New StringBuilder()
        Try
            dtDiaInfo = oDiaSchL.LoadInsurances(sWord, Request("TpaCode"))

            ' With no rows, the response is empty.
            If dtDiaInfo.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each curRow As DataRow In dtDiaInfo.Rows
                htmlstr.AppendLine("<li><a href='javascript:void(0)' onclick=" + Chr(34) + "javascript:SetInsurance('" + curRow("INC_DESC").ToString.Replace("'", "\'") + "','" & curRow("IN_CODE") & "');" + Chr(34) + ">" & GenFunction.HighlightWord(curRow("INC_DESC").ToString(), sWord, "") & "</a></li>")
            Next
            If dtDiaInfo.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            Response.Write(htmlstr.ToString())
        Catch ex As Exception
            Dim genfun As New GenFunction
            ' Failures are logged only, and nothing is written back.
            genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
