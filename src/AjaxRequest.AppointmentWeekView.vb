Imports System.Web.Script.Serialization
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Reflection
Imports System.IO
Imports System.Text
Imports System.Net.Mail
Imports System.Web.UI.HtmlControls

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Functions and Subroutine"


#Region "Appointment Day View"

    ''' <summary>
    ''' Builds one HTML block showing seven day columns of appointment slots and writes it to the
    ''' response in a single call at the end. Four tables are read once for the whole week:
    ''' holidays, schedules, bookings and slot blocks. Leave and doctor parameters are read again
    ''' for each schedule row. Each schedule row is then walked slot by slot, and every step draws a
    ''' leave, block, break, booked or free cell. The counters TokenNo, Sno and nHourCount carry
    ''' state from one step to the next. Any exception drops the whole grid and writes only a short
    ''' failure message.
    ''' </summary>
    Private Sub AppWeekView(ByVal Hospital As String, ByVal sDate As String, ByVal sDoctors As String, Optional ByVal nCurrentPage As Integer = 0, Optional ByVal TimeFormatCAS As String = "")
        Dim blnBlockSlot As Boolean
        Dim ActStart As DateTime
        Dim GF As New GenFunction
        Dim SchBL As New ScheduleBLL()
        Dim dtSch As DataTable = New DataTable()
        Dim dtHoliday As DataTable = New DataTable()
        Dim UserRights As Cylaza.Mediware.CAS.Core.UserRightsDto
        Dim AppBlockRight As Cylaza.Mediware.CAS.Core.UserRightsDto
        Dim RegisterRight As Cylaza.Mediware.CAS.Core.UserRightsDto
        Dim VisitRight As Cylaza.Mediware.CAS.Core.UserRightsDto
        Dim UserRightsBLL As Cylaza.Mediware.CAS.Domain.UserProfileBLL

        ' The value serves as the inclusive end offset of every date range, ActStart to ActStart
        ' plus 6. Plus one, it also gives the page step and the number of columns.
        Dim nAppDurInDay As Integer = 6 '// 6 days = 7 days to display
        Dim AppBL As New Cylaza.Mediware.CAS.Domain.AppointmentBLL
        Dim dtApp As DataTable = New DataTable()
        Dim BLL As New Cylaza.Mediware.CAS.Domain.AppBlockBLL()
        Dim dtBlock As DataTable = New DataTable()
        Dim blnDocOnleave As Boolean = False
        Dim blnLeaveSlot As Boolean = False
        Dim blnDocisHoliday As Boolean = False

        Dim nHourCount As Integer
        Dim nSerial2 As Long
        Dim nAppExists As Long
        Dim basicForRedu As Integer
        Dim TokenNo As Integer
        Dim nPastDate As Integer
        Dim strLoadSlotContent As String
        Dim Hol As String
        Dim Remar As String = ""
        Hol = ""
        Dim lstDoctors As New List(Of Cylaza.Mediware.CAS.Core.DoctorDto)
        Dim sb As New StringBuilder()
        ' Pixel height of one slot cell. A cell that spans n slots is given a height of 25 times n
        ' minus 2, so a cell over 3 slots is 73 pixels high.
        basicForRedu = 25
        ' nSerial2 and nAppExists keep the last regular and the last standby booking number drawn.
        ' They are not reset per day or per schedule row, so they carry over across the whole
        ' week.
        nSerial2 = 0
        nAppExists = 0
        strLoadSlotContent = ""
        Dim strSlotClass As String = ""
        TokenNo = 0
        UserRights = New Cylaza.Mediware.CAS.Core.UserRightsDto
        UserRightsBLL = New Cylaza.Mediware.CAS.Domain.UserProfileBLL
        AppBlockRight = New Cylaza.Mediware.CAS.Core.UserRightsDto
        RegisterRight = New Cylaza.Mediware.CAS.Core.UserRightsDto
        VisitRight = New Cylaza.Mediware.CAS.Core.UserRightsDto
        Dim Sno As Integer = 1

        Dim nAppGraceTimeforCAS As Integer = 0
        ' Grace period counted in days, because every use goes through AddDays. With 1, only slots
        ' that start at or after this moment tomorrow get the new, edit and unblock classes, and
        ' the registration and visit classes move from today's column to tomorrow's.
        nAppGraceTimeforCAS = System.Configuration.ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS")
        If IsNothing(nAppGraceTimeforCAS) = True Then nAppGraceTimeforCAS = 0
        If nAppGraceTimeforCAS < 0 Then nAppGraceTimeforCAS = 0
        Try
            ' These four rights lookups use the Hospital argument as it was passed in. The
            ' variable is replaced with the session hospital a few lines below, so every later
            ' query uses the session value.
            UserRights = UserRightsBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
            AppBlockRight = UserRightsBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
            RegisterRight = UserRightsBLL.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
            VisitRight = UserRightsBLL.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)
            Dim Allow_CancelVisit As Boolean = False
            Dim ncnt As Integer
            ' Any count above zero lets arrived bookings that have a patient number and are not of
            ' type D get the CancelVisit class further down.
            ncnt = New Cylaza.Mediware.CAS.Domain.LabResultBLL().GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
            If ncnt > 0 Then Allow_CancelVisit = True

            ' An empty date, or one that does not parse as dd/MM/yyyy, makes the week start from
            ' today.
            If sDate = "" Then
                ActStart = DateTime.Today
            Else
                If GF.ConvertToDate(sDate, ActStart, "dd/MM/yyyy") = False Then
                    ActStart = DateTime.Today
                End If
            End If
            ' Paging moves the start by seven days per page, forward or back. For sDate 10/03/2024
            ' and page 1 the week begins on 17/03/2024, and page -1 gives 03/03/2024. This shifted
            ' date is also what goes back to the page in txtCurDate.
            ActStart = ActStart.AddDays(nCurrentPage * (nAppDurInDay + 1))
            Hospital = Session("HoCode")
            Dim DDL As Cylaza.Mediware.CAS.Domain.AppointmentBLL = New Cylaza.Mediware.CAS.Domain.AppointmentBLL
            Dim HosTimeFormat As String()
            HosTimeFormat = DDL.getHospitalTimeFormatType()
            ' The third element of the hospital time-format array is the first of two conditions
            ' for splitting booked slots into halves. The doctor parameter read inside the loop is
            ' the second.
            Dim Timeformattype As String = HosTimeFormat(2)

            Dim strNewSlotContent As String = "Y"
            dtHoliday = New Cylaza.Mediware.CAS.Domain.AppointmentBLL().GetHospitalHolidays(Hospital)
            'get schedule 
            dtSch = SchBL.GetScheduleForDoctor(sDoctors, ActStart, ActStart.AddDays(nAppDurInDay), Hospital)
            'get appoinment
            dtApp = AppBL.GetAppointmentAsDt(sDoctors, ActStart, ActStart.AddDays(nAppDurInDay), Session("HoCode"))
            'get block slot 
            dtBlock = BLL.GetAppSlotBlockingForDoctor(Hospital, sDoctors, ActStart, ActStart.AddDays(nAppDurInDay))

            sb.Append("<div style='width:100%; overflow:auto'>")
            ' j runs from 0 to 6, one column per day. Each column gets Int(100 / 7) = 14 percent
            ' of the width.
            For j As Integer = 0 To nAppDurInDay
                sb.Append("<div class='divDocOuter' style='width:" & Int(100 / (nAppDurInDay + 1)) & "%'>")
                sb.AppendLine("<div  class='DoctorHead'>" & ActStart.AddDays(j).ToString("dddd, dd MMM yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</div>")
                ' The holiday flag is only set when the holiday table has rows. When it has none,
                ' the flag stays False from its initial value, so no day is treated as a holiday.
                If Not IsNothing(dtHoliday) Then
                    If dtHoliday.Rows.Count > 0 Then
                        Dim HoliDay As DataRow()
                        HoliDay = dtHoliday.Select("[HOD_DATE]='" & ActStart.AddDays(j) & "'")
                        If HoliDay.Count > 0 Then
                            blnDocisHoliday = True
                            Hol = If(Not IsDBNull(HoliDay(0)("HOC_DESC")), HoliDay(0)("HOC_DESC"), "")
                        Else
                            blnDocisHoliday = False
                        End If
                    End If
                End If
                ' A holiday column writes two closing divs, one for DocDiv and one for
                ' divDocOuter. It needs both because this branch skips the closing tag written at
                ' the end of the normal branch.
                If blnDocisHoliday = True Then
                    sb.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:87%;' id='Doc01Div'>")
                    sb.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;padding-left: 7px;'> Hospital Holiday </div>")
                    sb.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;'> " & Hol & " </div>")
                    sb.AppendLine("    </div>")
                    sb.AppendLine("    </div>")
                Else
                    ' These counters restart for each day, but not for each schedule row. Tokens
                    ' and serial numbers therefore run on across several sessions on the same day.
                    ' TokenNo is raised before its first use, so the first non-leave step of a day
                    ' carries token 2.
                    nHourCount = 1
                    TokenNo = 1
                    Sno = 1
                    sb.AppendLine("    <div class='DocDiv' id='DocDiv" & j + 1 & "'>")
                    Dim AppntSlot As DataRow()
                    ' Schedule rows are matched on their datestring text. That text must be in
                    ' dd/MM/yyyy form to match the invariant-culture string built here.
                    AppntSlot = dtSch.Select("[datestring]='" & ActStart.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'")
                    For Each Row As DataRow In AppntSlot
                        ' Marks that the day has at least one schedule row. The check after the
                        ' loop uses this to choose between the "No Schedule" placeholder and
                        ' closing the column normally.
                        blnBlockSlot = True
                        'Default hospital & Visit : Doctor allow to schedule only in default Hospital if this set to Yes 
                        Dim dtSchedule As DataTable = New Cylaza.Mediware.CAS.Domain.AppointmentBLL().GetDrStandByappParam(sDoctors, Session("HoCode"))
                        ' The default is "Y" when the doctor parameter row is missing or null. In
                        ' that case only the hospital flag decides whether slots are split.
                        Dim strDefaultHo As String = "Y"
                        If dtSchedule.Rows.Count > 0 Then
                            If Not IsDBNull(dtSchedule.Rows(0)("DOC_SHOWSTANDBYAPP")) Then
                                strDefaultHo = dtSchedule.Rows(0)("DOC_SHOWSTANDBYAPP").ToString()
                            End If
                        End If

                        ' strNewSlotContent is "Y" only when both the hospital flag and the doctor
                        ' parameter are "Y". When it is "Y", a slot holding exactly one booking is
                        ' drawn as a free half (gray, Right50 or Left50) next to the booked half.
                        If Timeformattype = "Y" Then
                            If strDefaultHo = "Y" Then
                                strNewSlotContent = "Y"
                            Else
                                strNewSlotContent = "N"
                            End If
                        Else
                            strNewSlotContent = "N"
                        End If

                        blnDocOnleave = True
                        ' SlotTime starts at the row's fromTime. It moves forward by whole slot
                        ' durations, multiplied by nHourCount, at the bottom of the While loop.
                        Dim SlotTime As DateTime = Row("fromTime")

                        If Not IsDBNull(Row("ScheduleTitle")) Then
                            sb.AppendLine("<div class='SchTitleDiv'>" & Trim(Row("ScheduleTitle")) & "</div>")
                        End If

                        ' The leave table for the doctor and day is read again for each schedule
                        ' row, and then reused for every slot step of that row.
                        Dim dtOnleave As DataTable = New Cylaza.Mediware.CAS.Domain.AppointmentBLL().GetDoctorsLeaveFortheDay(sDoctors, ActStart.AddDays(j), Session("HoCode"))
                        ' The comparison is inclusive, so a step that starts exactly at ToTime is
                        ' still drawn. For 09:00 to 10:00 with 15-minute slots, this gives five
                        ' steps: 09:00, 09:15, 09:30, 09:45 and 10:00.
                        While SlotTime <= Row("ToTime")
                            Dim nSerial As Double
                            ' The slot time becomes an HHmm number, so 09:30 gives 930. Comparing
                            ' such numbers keeps the order of times within one day. The leave,
                            ' block and booking filters all rely on this.
                            nSerial = Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture))
                            Dim drSearch As String = "[DO_CODE]='" & sDoctors & "' AND " & nSerial & " >= [ST_TIME] AND " & nSerial & "<=[EN_TIME] "
                            If dtOnleave.Rows.Count > 0 Then
                                Dim LeaveRows As DataRow()
                                LeaveRows = dtOnleave.Select(drSearch)
                                If LeaveRows.Count > 0 Then
                                    blnLeaveSlot = True
                                    Remar = LeaveRows(0)("DOC_REMARKS").ToString()

                                    ' The leave span covers its start and end slots. For leave
                                    ' from 10:00 to 11:00 with 15-minute slots: 60 / 15 + 1 = 5,
                                    ' so the leave cell is 123 pixels high and SlotTime jumps 75
                                    ' minutes. Assigning the Double to an Integer rounds it. For
                                    ' example, 50 / 15 + 1 = 4.33 becomes 4.
                                    nPastDate = DateDiff(DateInterval.Minute, LeaveRows(0)("CSN_STIME"), LeaveRows(0)("CSN_ETIME"))
                                    nHourCount = (nPastDate / Row("SlotDuation")) + 1
                                End If
                            End If

                            ' A leave step does not raise TokenNo or Sno. The flag is cleared so
                            ' the next step looks for leave again.
                            If blnLeaveSlot Then
                                Dim tStr1 As String = ""
                                If nHourCount > 1 Then
                                    tStr1 = " style='height:" & (basicForRedu * nHourCount) - 2 & "px;width: 98%;color:black;font-weight:bold;'"
                                End If
                                sb.AppendLine("<div class='leavediv WCPer' " & tStr1 & " >Doctor on Leave</div>")
                                blnLeaveSlot = False
                            Else
                                Dim strTokenDataInject As String = ""
                                TokenNo += 1
                                ' A block matches when the slot's HHmm number lies inclusively
                                ' between AB_AppNFrom and AB_AppNTo on this column's date.
                                strTokenDataInject = "[datestring]='" & ActStart.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' and "
                                strTokenDataInject = strTokenDataInject & Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                                strTokenDataInject = strTokenDataInject & Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "
                                Dim blockSlot As DataRow() = dtBlock.Select(strTokenDataInject)
                                If blockSlot.Count > 0 Then
                                    ' A block from 10:00 to 10:30 with 15-minute slots gives 30 /
                                    ' 15 + 1 = 3. One cell then covers the 10:00, 10:15 and 10:30
                                    ' steps, and SlotTime moves on to 10:45.
                                    nPastDate = DateDiff(DateInterval.Minute, blockSlot(0)("AB_AppFrom"), blockSlot(0)("AB_AppTo"))
                                    nHourCount = (nPastDate / Row("SlotDuation")) + 1

                                    strLoadSlotContent = " data-date='" & Row("datestring") & "'"
                                    strLoadSlotContent = strLoadSlotContent & " data-doc='" & Row("DocCode") & "'"
                                    strLoadSlotContent = strLoadSlotContent & " data-slot='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                    strLoadSlotContent = strLoadSlotContent & " data-Sch='" & Row("ScheduleCode") & "'"
                                    strLoadSlotContent = strLoadSlotContent & " data-mode='B'"
                                    strLoadSlotContent = strLoadSlotContent & " data-app='" & blockSlot(0)("APBLK_NO") & "'"
                                    ' The element id joins the column date as yyyyMMdd, the slot
                                    ' time as HHmm, the token and the column index j. So 10:00 on
                                    ' 20 Mar 2024 with token 5 in column 2 gives
                                    ' divSlot20240320100052.
                                    strLoadSlotContent = strLoadSlotContent & " id='divSlot" & ActStart.AddDays(j).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & TokenNo & j & "'"
                                    strLoadSlotContent = strLoadSlotContent & " data-token='" & TokenNo & "'"
                                    strLoadSlotContent = strLoadSlotContent & " data-serialno='" & Sno & "'"
                                    strLoadSlotContent = strLoadSlotContent & " title='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & " - " & HttpUtility.HtmlEncode(blockSlot(0)("AB_BlockRemarks").ToString()) & "'"
                                    If nHourCount > 1 Then
                                        strLoadSlotContent = strLoadSlotContent & " style='height:" & (basicForRedu * nHourCount) - 2 & "px;'"
                                    End If

                                    strSlotClass = "appblock WCPer "
                                    ' The date string uses ActStart and the block's end time. One
                                    ' slot duration is added, and then j days, which gives the end
                                    ' of the block on this column's date. UnBlockEvent is added
                                    ' only while that moment is later than now plus the grace
                                    ' days. Example: block end 10:30, slot 15 minutes, grace 0
                                    ' gives a cut-off of 10:45 on that day.
                                    If AppBlockRight.Delete Then
                                        Dim slotDateTime As DateTime
                                        If DateTime.TryParseExact(ActStart.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & CDate(blockSlot(0)("AB_AppTo")).ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, slotDateTime) Then
                                            slotDateTime = slotDateTime.AddMinutes(Row("SlotDuation"))
                                            Dim CrrDate As DateTime = slotDateTime.AddDays(j)
                                            Dim diff = DateTime.Compare(CrrDate, DateTime.Now)
                                            If DateTime.Compare(CrrDate, DateTime.Now.AddDays(nAppGraceTimeforCAS)) > 0 Then strSlotClass += " UnBlockEvent"
                                        End If
                                    End If

                                    ' A TimeFormatCAS of "24" shows the time as HH:mm. Any other
                                    ' value, including the empty default, shows 12-hour time with
                                    ' AM or PM.
                                    If TimeFormatCAS.Equals("24") Then
                                        sb.AppendLine("<div " & strLoadSlotContent & " class='" & strSlotClass & "'><span class='AppTime'>" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(blockSlot(0)("AB_BlockRemarks").ToString()) & "</div>")
                                    Else
                                        sb.AppendLine("<div " & strLoadSlotContent & " class='" & strSlotClass & "'><span class='AppTime'>" & SlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(blockSlot(0)("AB_BlockRemarks").ToString()) & "</div>")
                                    End If
                                    ' TokenNo and Sno both jump past the extra slots a block
                                    ' covers, so numbering after it runs on as if each slot had
                                    ' been drawn. Example: a 3-slot block drawn at token 5 leaves
                                    ' TokenNo at 7, so the next step uses 8.
                                    If nHourCount > 1 Then
                                        TokenNo = TokenNo + nHourCount - 1
                                    End If
                                    Sno += nHourCount
                                    strLoadSlotContent = ""
                                Else
                                    ' Break start is inclusive and break end is exclusive. For
                                    ' that reason the span below has no plus one. A break step
                                    ' does not raise Sno.
                                    If SlotTime >= Row("BreakStartTime") And SlotTime < Row("BreakEndTime") Then
                                        nPastDate = DateDiff(DateInterval.Minute, Row("BreakStartTime"), Row("BreakEndTime"))
                                        ' For a break from 13:00 to 14:00 with 15-minute slots, 60
                                        ' / 15 = 4. SlotTime then resumes exactly at 14:00. A
                                        ' break shorter than one slot rounds to 0, and the guard
                                        ' before the step corrects that to 1.
                                        nHourCount = nPastDate / Row("SlotDuation")
                                        If nHourCount > 1 Then
                                            TokenNo = TokenNo + nHourCount - 1
                                        End If
                                        ' Clearing the attribute string means a break cell carries
                                        ' no data attributes.
                                        strLoadSlotContent = ""
                                        If TimeFormatCAS.Equals("24") Then
                                            sb.AppendLine("<div class='blue WCPer' " & strLoadSlotContent & ">" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & " - " & "Break</div>")
                                        Else
                                            sb.AppendLine("<div class='blue WCPer' " & strLoadSlotContent & ">" & SlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & " - " & "Break</div>")
                                        End If
                                    Else
                                        Dim zText As String
                                        Dim tooltip As String
                                        Dim Apps As DataRow()
                                        ' Only bookings that are not cancelled match. The slot's
                                        ' HHmm number must lie inclusively between the booking's
                                        ' numeric from and to times on this date.
                                        strTokenDataInject = "[ApBk_CAppDate]='" & ActStart.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'  and  [ApBk_AppCancel]='N' and "
                                        strTokenDataInject = strTokenDataInject & Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                        strTokenDataInject = strTokenDataInject & Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] "

                                        Apps = dtApp.Select(strTokenDataInject)

                                        ' Each booking that covers the step is drawn in turn. When
                                        ' there is more than one, the cells get mode AS instead of
                                        ' A or S.
                                        If Apps.Count > 0 Then
                                            strSlotClass = ""
                                            For Each row2 As DataRow In Apps
                                                strSlotClass = ""

                                                ' Bookings whose standby flag is "N" go down this
                                                ' regular path. Every other value goes to the
                                                ' standby branch further below.
                                                If row2("ApBk_AppStandBy") = "N" Then

                                                    ' The free half is drawn only when exactly one
                                                    ' booking covers the step and splitting is on. Its
                                                    ' id and data-token add 749 to TokenNo, so they
                                                    ' differ from those of the booked half drawn for the
                                                    ' same step.
                                                    If Apps.Count = 1 Then
                                                        strLoadSlotContent = " data-date='" & Row("datestring") & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-doc='" & Row("DocCode") & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-slot='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-Sch='" & Row("ScheduleCode") & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-mode='AF'"
                                                        strLoadSlotContent = strLoadSlotContent & " id='divSlot" & ActStart.AddDays(j).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & (TokenNo + 749) & j & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-token='" & (TokenNo + 749) & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-serialno='" & Sno & "'"

                                                        If strNewSlotContent <> "N" Then
                                                            strSlotClass = "AppNewSlot gray WCPer Right50"

                                                            ' NewEvent needs the add right and a slot start at
                                                            ' or after now plus the grace days. NewRegistration
                                                            ' also needs the column date to equal today plus the
                                                            ' grace days exactly, so with a grace of 0 only
                                                            ' today's column qualifies.
                                                            If UserRights.Add Then
                                                                Dim slotDateTime1 As DateTime
                                                                If DateTime.TryParseExact(ActStart.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & SlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, slotDateTime1) Then
                                                                    If DateTime.Compare(slotDateTime1, DateTime.Now.AddDays(nAppGraceTimeforCAS)) >= 0 Then
                                                                        strSlotClass += " NewEvent"
                                                                        If RegisterRight.Add Then
                                                                            If DateTime.Compare(CDate(ActStart.Date).AddDays(j), CDate(DateTime.Now.Date).AddDays(nAppGraceTimeforCAS)) = 0 Then strSlotClass += " NewRegistration"
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            sb.AppendLine("<div class='" & strSlotClass & "'  " & strLoadSlotContent & ">")
                                                            ' The serial shown in the free half of a split slot
                                                            ' has "/2" after it.
                                                            sb.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & Sno & "/2</span>")

                                                            If TimeFormatCAS.Equals("24") Then
                                                                sb.AppendLine("<span>" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                                            Else
                                                                sb.AppendLine("<span>" & SlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                                            End If

                                                            ' Only the first character of the trimmed OPShort is
                                                            ' shown, with OPDescription as its title. An OPShort
                                                            ' that is blank after trimming makes Substring
                                                            ' throw, which ends the whole grid in the catch
                                                            ' block.
                                                            If Not IsDBNull(Row("OPShort")) Then
                                                                zText = ""
                                                                tooltip = ""
                                                                zText = Row("OPShort")
                                                                If Not IsDBNull(Row("OPDescription")) Then
                                                                    tooltip = Row("OPDescription")
                                                                End If
                                                                sb.AppendLine("<span class='spnShortcode' title='" & tooltip & "'>" & zText.Trim.Substring(0, 1) & "</span>")
                                                            End If

                                                            sb.AppendLine("</div>")
                                                            nHourCount = 1

                                                        End If
                                                    End If

                                                    ' The span of a booking is worked out the same way
                                                    ' as for blocks. A booking from 09:00 to 09:30 with
                                                    ' 15-minute slots gives 3, and the cell height
                                                    ' becomes 73 pixels.
                                                    nPastDate = DateDiff(DateInterval.Minute, row2("ApBk_AppFrom"), row2("ApBk_AppTo"))
                                                    nHourCount = (nPastDate / Row("SlotDuation")) + 1

                                                    ' Steps that come later inside the same booking
                                                    ' still match it, because nHourCount is reset to 1
                                                    ' after the booking loop. This check keeps a booking
                                                    ' from being drawn again when its number equals the
                                                    ' last one drawn. Sno still increases on those
                                                    ' steps.
                                                    If nSerial2 <> row2("ApBk_SLNO") Then
                                                        strSlotClass = ""
                                                        strLoadSlotContent = "data-date='" & Row("datestring") & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-doc='" & Row("DocCode") & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-slot='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-Sch='" & Row("ScheduleCode") & "'"
                                                        If Apps.Count > 1 Then
                                                            strLoadSlotContent = strLoadSlotContent & " data-mode='AS'"
                                                        Else
                                                            strLoadSlotContent = strLoadSlotContent & " data-mode='A'"
                                                        End If
                                                        strLoadSlotContent = strLoadSlotContent & " data-app='" & row2("ApBk_SLNO") & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-Lh='" & row2("ApBk_LocalHospitalCode") & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-tooltip='" & row2("ApBk_SLNO") & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " id='divSlot" & ActStart.AddDays(j).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & TokenNo & j & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-token='" & TokenNo & "'"
                                                        strLoadSlotContent = strLoadSlotContent & " data-serialno='" & Sno & "'"

                                                        ' Remarks, OPD code and patient number become
                                                        ' attributes only when the column is not null. A
                                                        ' value that is blank after trimming gives an empty
                                                        ' attribute.
                                                        If Not IsDBNull(row2("ApBk_AppRemarks")) Then
                                                            If Len(Trim(row2("ApBk_AppRemarks"))) > 0 Then
                                                                strLoadSlotContent = strLoadSlotContent & " data-Remarks='" & HttpUtility.HtmlEncode(row2("ApBk_AppRemarks").ToString()) & "'"
                                                            Else
                                                                strLoadSlotContent = strLoadSlotContent & " data-Remarks=''"
                                                            End If
                                                        End If

                                                        If Not IsDBNull(row2("OPDC_CODE")) Then
                                                            If Len(Trim(row2("OPDC_CODE"))) > 0 Then
                                                                strLoadSlotContent = strLoadSlotContent & " data-opdcode='" & row2("OPDC_CODE") & "'"
                                                            Else
                                                                strLoadSlotContent = strLoadSlotContent & " data-opdcode=''"
                                                            End If
                                                        End If

                                                        If Not IsDBNull(row2("ApBk_PtNo")) Then
                                                            If Len(Trim(row2("ApBk_PtNo"))) > 0 Then
                                                                strLoadSlotContent = strLoadSlotContent & " data-ptno='" & row2("ApBk_PtNo") & "'"
                                                            Else
                                                                strLoadSlotContent = strLoadSlotContent & " data-ptno=''"
                                                            End If
                                                        End If

                                                        ' The title attribute is opened here and closed a
                                                        ' few lines below. It holds the HH:mm time, the
                                                        ' patient name in proper case and any remarks in
                                                        ' brackets.
                                                        strLoadSlotContent = strLoadSlotContent & " title='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "-" & HttpUtility.HtmlEncode(StrConv(row2("ApBk_PtName") & "", vbProperCase))
                                                        If Not IsDBNull(row2("ApBk_AppRemarks")) Then
                                                            If Len(Trim(row2("ApBk_AppRemarks"))) > 0 Then
                                                                strLoadSlotContent = strLoadSlotContent & " [ " & HttpUtility.HtmlEncode(row2("ApBk_AppRemarks").ToString()) & " ]"
                                                                ' NoButtons is added only when remarks are present
                                                                ' and the booking type is D.
                                                                If row2("AppType") = "D" Then strSlotClass = strSlotClass & " NoButtons"
                                                            End If
                                                        End If
                                                        strLoadSlotContent = strLoadSlotContent & "' "
                                                        If nHourCount > 1 Then
                                                            strLoadSlotContent = strLoadSlotContent & " style='height:" & (basicForRedu * nHourCount) - 2 & "px;'"
                                                        End If
                                                        Dim AppLive As String = ""
                                                        ' An arrived booking gets the Arrived icon and
                                                        ' NoCancel. CancelVisit is added only when it has a
                                                        ' patient number, is not type D and the user holds
                                                        ' the cancel-visit right. The Confirmed icon is
                                                        ' shown only when the booking has not arrived.
                                                        If row2("ApBk_AppArrivalMark") = "Y" Then
                                                            AppLive = "<img src='img/Arrived.png' border='0'  class='Arrived' />"
                                                            If IsDBNull(row2("ApBk_PtNo")) Or row2("ApBk_PtNo").ToString.Trim = "" Then
                                                                strSlotClass = strSlotClass & " NoCancel "
                                                            ElseIf Allow_CancelVisit AndAlso Not (row2("AppType") = "D") Then
                                                                strSlotClass = strSlotClass & " NoCancel " & " CancelVisit "
                                                            End If
                                                        ElseIf row2("ApBk_AppConfirm") = "Y" Then
                                                            AppLive = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                        End If

                                                        ' Follow-up, teleconsult and phone-booking icons are
                                                        ' added one after another, so a booking can show
                                                        ' several.
                                                        If row2("VSC_FOLLOWUP") = "Y" Then AppLive = AppLive & "<img src='Img/followup.png' border='0'  class='FollowUP'  />"

                                                        If row2("ADC_TELECONSULT") = "Y" Then AppLive = AppLive & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"

                                                        If row2("ADC_APPTYPE").ToString = "P" Then
                                                            AppLive = AppLive & "<img src='Img/Phone.png' title='Phone Booking' border='0'   class='PhoneBook' />"
                                                        End If

                                                        ' Bookings with no patient number, or one that is
                                                        ' blank after trimming, get the new-patient icon.
                                                        If IsDBNull(row2("ApBk_PtNo")) Or row2("ApBk_PtNo").ToString.Trim = "" Then
                                                            AppLive = AppLive & "<img src='img/add_fd.png' border='0'  class='NewPatient'  />"
                                                        End If

                                                        ' VI and VV patient types get their own badge
                                                        ' images. Other types and nulls get nothing.
                                                        If Not IsDBNull(row2("pttype")) Then
                                                            If row2("pttype") = "VI" Then
                                                                AppLive = AppLive & "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVIP' />"
                                                            ElseIf row2("pttype") = "VV" Then
                                                                AppLive = AppLive & "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                            End If
                                                        End If

                                                        ' WP bookings get no badge. PP and MM each get a
                                                        ' small labelled badge. Null or other values show
                                                        ' nothing.
                                                        If Not IsDBNull(row2("APBK_APPFROMMODULE")) Then
                                                            If row2("APBK_APPFROMMODULE") = "WP" Then
                                                            ElseIf row2("APBK_APPFROMMODULE") = "PP" Then
                                                                AppLive = AppLive & " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                            ElseIf row2("APBK_APPFROMMODULE") = "MM" Then
                                                                AppLive = AppLive & " <div title='Appointment from Peltabex' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                            End If
                                                        End If

                                                        If TimeFormatCAS.Equals("24") Then
                                                            AppLive = AppLive & "<span class='AppTime'>" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span>" & " - "
                                                        Else
                                                            AppLive = AppLive & "<span class='AppTime'>" & SlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span>" & " - "
                                                        End If
                                                        AppLive = AppLive & HttpUtility.HtmlEncode(StrConv(row2("ApBk_PtName") & "", vbProperCase))
                                                        If nHourCount > 1 Then
                                                            ' The label counts the slots and the minutes,
                                                            ' including the last slot. For 09:00 to 09:30 with
                                                            ' 15-minute slots it reads "3 Slots [45 Minutes]".
                                                            AppLive = AppLive & "<br/><span class='AppSlotStatus'>" & nHourCount & " Slots [" & nPastDate + Row("SlotDuation") & " Minutes]</span>"
                                                        End If
                                                        strSlotClass = strSlotClass & "AppEditSlot app WCPer"
                                                        ' When splitting is on, the regular booking takes
                                                        ' the left half and its free partner takes the right
                                                        ' half. In the standby branch these sides are
                                                        ' swapped.
                                                        If strNewSlotContent <> "N" Then
                                                            strSlotClass = strSlotClass & " Left50"
                                                        End If

                                                        ' Edit, visit and registration classes are given
                                                        ' only to bookings that have not arrived. EditEvent
                                                        ' uses the same cut-off at now plus the grace days
                                                        ' as NewEvent.
                                                        If row2("ApBk_AppArrivalMark") = "N" Then
                                                            If UserRights.Edit Then
                                                                Dim slotDateTime As DateTime
                                                                If DateTime.TryParseExact(ActStart.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & SlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, slotDateTime) Then
                                                                    If DateTime.Compare(slotDateTime, DateTime.Now.AddDays(nAppGraceTimeforCAS)) >= 0 Then
                                                                        strSlotClass += " EditEvent"
                                                                    End If
                                                                End If
                                                            End If
                                                            ' With a patient number, the visit-edit right gives
                                                            ' NewVisitEdit. Without one, the registration right
                                                            ' gives NewRegistration. Either class is added only
                                                            ' in the column whose date equals today plus the
                                                            ' grace days.
                                                            If Not IsDBNull(row2("APBK_PTNO")) Then
                                                                If VisitRight.Edit Then
                                                                    If DateTime.Compare(ActStart.AddDays(j), DateTime.Now.Date.AddDays(nAppGraceTimeforCAS)) = 0 Then strSlotClass += " NewVisitEdit"
                                                                End If
                                                            Else
                                                                If RegisterRight.Add Then
                                                                    If DateTime.Compare(ActStart.AddDays(j), DateTime.Now.Date.AddDays(nAppGraceTimeforCAS)) = 0 Then strSlotClass += " NewRegistration"
                                                                End If
                                                            End If
                                                        End If

                                                        sb.AppendLine("<div class='" & strSlotClass & "'  " & strLoadSlotContent & ">" & AppLive)
                                                        sb.AppendLine("</div>")
                                                    End If
                                                    ' The booking number is saved for the duplicate
                                                    ' check above. Sno rises once per regular booking
                                                    ' row, even when that row was skipped as already
                                                    ' drawn.
                                                    nSerial2 = row2("ApBk_SLNO")
                                                    Sno += 1
                                                Else

                                                    ' For a single standby booking with splitting on, a
                                                    ' free half with mode FS is drawn first on the left,
                                                    ' and the standby cell sits on the right.
                                                    If strNewSlotContent <> "N" Then
                                                        If Apps.Count = 1 Then
                                                            strLoadSlotContent = " data-date='" & Row("datestring") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-doc='" & Row("DocCode") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-slot='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-Sch='" & Row("ScheduleCode") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-mode='FS'"
                                                            strLoadSlotContent = strLoadSlotContent & " id='divSlot" & ActStart.AddDays(j).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & TokenNo & j & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-token='" & TokenNo & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-serialno='" & Sno & "'"
                                                            If Not IsDBNull(row2("OPDC_CODE")) Then
                                                                If Len(Trim(row2("OPDC_CODE"))) > 0 Then
                                                                    strLoadSlotContent = strLoadSlotContent & " data-opdcode='" & row2("OPDC_CODE") & "'"
                                                                Else
                                                                    strLoadSlotContent = strLoadSlotContent & " data-opdcode=''"
                                                                End If
                                                            End If
                                                            strSlotClass = "AppNewSlot gray WCPer Left50"

                                                            If UserRights.Add Then
                                                                Dim slotDateTime1 As DateTime
                                                                If DateTime.TryParseExact(ActStart.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & SlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, slotDateTime1) Then
                                                                    If DateTime.Compare(slotDateTime1, DateTime.Now.AddDays(nAppGraceTimeforCAS)) >= 0 Then
                                                                        strSlotClass += " NewEvent"
                                                                        ' Here NewRegistration depends only on the
                                                                        ' registration right and the time cut-off. The
                                                                        ' regular branch also requires the column to be
                                                                        ' today plus the grace days.
                                                                        If RegisterRight.Add Then strSlotClass += " NewRegistration"
                                                                    End If
                                                                End If
                                                            End If

                                                            sb.AppendLine("<div class='" & strSlotClass & "'  " & strLoadSlotContent & ">")
                                                            ' The serial here has no "/2" suffix, and the
                                                            ' standby branch never raises Sno.
                                                            sb.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & Sno & "</span>")

                                                            If TimeFormatCAS.Equals("24") Then
                                                                sb.AppendLine("<span>" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                                            Else
                                                                sb.AppendLine("<span>" & SlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                                            End If
                                                            If Not IsDBNull(Row("OPShort")) Then
                                                                zText = ""
                                                                tooltip = ""
                                                                zText = Row("OPShort")
                                                                If Not IsDBNull(Row("OPDescription")) Then
                                                                    tooltip = Row("OPDescription")
                                                                End If
                                                                sb.AppendLine("<span class='spnShortcode' title='" & tooltip & "'>" & zText.Trim.Substring(0, 1) & "</span>")
                                                            End If
                                                            sb.AppendLine("</div>")
                                                            nHourCount = 1
                                                        End If
                                                        ' Standby bookings use their own last-drawn number,
                                                        ' nAppExists. This way a regular booking and a
                                                        ' standby booking in the same slot do not block each
                                                        ' other.
                                                        If nAppExists <> row2("ApBk_SLNO") Then

                                                            strSlotClass = ""
                                                            nPastDate = DateDiff(DateInterval.Minute, row2("ApBk_AppFrom"), row2("ApBk_AppTo"))

                                                            nHourCount = (nPastDate / Row("SlotDuation")) + 1

                                                            strLoadSlotContent = "data-date='" & Row("datestring") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-doc='" & Row("DocCode") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-slot='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-Sch='" & Row("ScheduleCode") & "'"
                                                            If Apps.Count > 1 Then
                                                                strLoadSlotContent = strLoadSlotContent & " data-mode='AS'"
                                                            Else
                                                                strLoadSlotContent = strLoadSlotContent & " data-mode='S'"
                                                            End If
                                                            strLoadSlotContent = strLoadSlotContent & " data-app='" & row2("ApBk_SLNO") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-Lh='" & row2("ApBk_LocalHospitalCode") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-tooltip='" & row2("ApBk_SLNO") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " id='divSlot" & ActStart.AddDays(j).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & (TokenNo + 749) & j & "'"
                                                            ' Unlike the other cells, a standby cell takes
                                                            ' data-token from the booking's own token column,
                                                            ' not from the running TokenNo.
                                                            strLoadSlotContent = strLoadSlotContent & " data-token='" & row2("ApBk_AppToken") & "'"
                                                            strLoadSlotContent = strLoadSlotContent & " data-serialno='" & Sno & "'"
                                                            If Not IsDBNull(row2("ApBk_AppRemarks")) Then
                                                                If Len(Trim(row2("ApBk_AppRemarks"))) > 0 Then
                                                                    strLoadSlotContent = strLoadSlotContent & " data-Remarks='" & HttpUtility.HtmlEncode(row2("ApBk_AppRemarks").ToString()) & "'"
                                                                Else
                                                                    strLoadSlotContent = strLoadSlotContent & " data-Remarks=''"
                                                                End If
                                                            End If
                                                            If Not IsDBNull(row2("ApBk_PtNo")) Then
                                                                If Len(Trim(row2("ApBk_PtNo"))) > 0 Then
                                                                    strLoadSlotContent = strLoadSlotContent & " data-ptno='" & row2("ApBk_PtNo") & "'"
                                                                Else
                                                                    strLoadSlotContent = strLoadSlotContent & " data-ptno=''"
                                                                End If
                                                            End If
                                                            strLoadSlotContent = strLoadSlotContent & " title='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "-" & HttpUtility.HtmlEncode(StrConv(row2("ApBk_PtName") & "", vbProperCase))
                                                            If Not IsDBNull(row2("ApBk_AppRemarks")) Then
                                                                If Len(Trim(row2("ApBk_AppRemarks"))) > 0 Then
                                                                    strLoadSlotContent = strLoadSlotContent & " [ " & HttpUtility.HtmlEncode(row2("ApBk_AppRemarks").ToString()) & " ]"
                                                                    If row2("AppType") = "D" Then strSlotClass = strSlotClass & " NoButtons"
                                                                End If
                                                            End If
                                                            strLoadSlotContent = strLoadSlotContent & "' "
                                                            If nHourCount > 1 Then
                                                                strLoadSlotContent = strLoadSlotContent & " style='height:" & (basicForRedu * nHourCount) - 2 & "px;'"
                                                            End If

                                                            Dim AppLive As String = ""
                                                            If row2("ApBk_AppArrivalMark") = "Y" Then
                                                                AppLive = "<img src='img/Arrived.png' border='0'  class='Arrived' />"

                                                                If IsDBNull(row2("ApBk_PtNo")) Or row2("ApBk_PtNo").ToString.Trim = "" Then
                                                                    strSlotClass = strSlotClass & " NoCancel "
                                                                ElseIf Allow_CancelVisit AndAlso Not (row2("AppType") = "D") Then
                                                                    strSlotClass = strSlotClass & " NoCancel " & " CancelVisit "
                                                                End If
                                                            ElseIf row2("ApBk_AppConfirm") = "Y" Then
                                                                AppLive = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                            End If

                                                            If row2("VSC_FOLLOWUP") = "Y" Then AppLive = AppLive & "<img src='Img/followup.png' border='0'   class='FollowUP' />"

                                                            If row2("ADC_TELECONSULT") = "Y" Then AppLive = AppLive & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"

                                                            If row2("ADC_APPTYPE").ToString = "P" Then
                                                                AppLive = AppLive & "<img src='Img/Phone.png' title='Phone Booking' border='0'   class='PhoneBook' />"
                                                            End If
                                                            If IsDBNull(row2("ApBk_PtNo")) Or row2("ApBk_PtNo").ToString.Trim = "" Then
                                                                AppLive = AppLive & "<img src='img/add_fd.png' border='0'    class='NewPatient' />"
                                                            End If
                                                            If Not IsDBNull(row2("pttype")) Then
                                                                If row2("pttype") = "VI" Then
                                                                    AppLive = AppLive & "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVIP'/>"
                                                                ElseIf row2("pttype") = "VV" Then
                                                                    AppLive = AppLive & "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                                End If
                                                            End If

                                                            If Not IsDBNull(row2("APBK_APPFROMMODULE")) Then
                                                                If row2("APBK_APPFROMMODULE") = "WP" Then
                                                                ElseIf row2("APBK_APPFROMMODULE") = "PP" Then
                                                                    AppLive = AppLive & " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                                ElseIf row2("APBK_APPFROMMODULE") = "MM" Then
                                                                    AppLive = AppLive & " <div title='Appointment from Peltabex' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                                End If
                                                            End If

                                                            If TimeFormatCAS.Equals("24") Then
                                                                AppLive = AppLive & "<span class='AppTime'>" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span>" & " - "
                                                            Else
                                                                AppLive = AppLive & "<span class='AppTime'>" & SlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span>" & " - "
                                                            End If

                                                            AppLive = AppLive & HttpUtility.HtmlEncode(StrConv(row2("ApBk_PtName") & "", vbProperCase))
                                                            If nHourCount > 1 Then
                                                                AppLive = AppLive & "<br/><span class='AppSlotStatus'>" & nHourCount & " Slots [" & nPastDate + Row("SlotDuation") & " Minutes]</span>"
                                                            End If
                                                            ' W7 and appStandBy mark the standby half. Any
                                                            ' NoButtons or NoCancel classes set earlier come
                                                            ' before these names.
                                                            strSlotClass = strSlotClass & "AppEditSlot appStandBy app WCPer Right50 W7"

                                                            If row2("ApBk_AppArrivalMark") = "N" Then

                                                                If UserRights.Edit Then
                                                                    Dim slotDateTime As DateTime
                                                                    If DateTime.TryParseExact(ActStart.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & SlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, slotDateTime) Then
                                                                        If DateTime.Compare(slotDateTime, DateTime.Now.AddDays(nAppGraceTimeforCAS)) >= 0 Then
                                                                            strSlotClass += " EditEvent"
                                                                        End If
                                                                    End If
                                                                End If

                                                                If Not IsDBNull(row2("APBK_PTNO")) Then
                                                                    If VisitRight.Edit Then
                                                                        If DateTime.Compare(ActStart.AddDays(j), DateTime.Now.Date.AddDays(nAppGraceTimeforCAS)) = 0 Then strSlotClass += " NewVisitEdit"
                                                                    End If
                                                                Else
                                                                    If RegisterRight.Add Then
                                                                        If DateTime.Compare(ActStart.AddDays(j), DateTime.Now.Date.AddDays(nAppGraceTimeforCAS)) = 0 Then strSlotClass += " NewRegistration"
                                                                    End If
                                                                End If
                                                            End If

                                                            sb.AppendLine("<div class='" & strSlotClass & "' " & strLoadSlotContent & ">" & AppLive & "</div>")

                                                        End If
                                                    End If
                                                    nAppExists = row2("ApBk_SLNO")
                                                End If
                                            Next
                                            ' The step always advances by exactly one slot after
                                            ' bookings, whatever the spans were. The heights drawn
                                            ' already cover the booking visually, and the
                                            ' duplicate checks keep it from being drawn again.
                                            nHourCount = 1
                                        Else
                                            ' When no block, break or booking covers the step, it
                                            ' is drawn as a full-width free cell with mode F.
                                            nHourCount = 1
                                            strLoadSlotContent = " data-date='" & Row("datestring") & "'"
                                            strLoadSlotContent = strLoadSlotContent & " data-doc='" & Row("DocCode") & "'"
                                            strLoadSlotContent = strLoadSlotContent & " data-slot='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                            strLoadSlotContent = strLoadSlotContent & " data-Sch='" & Row("ScheduleCode") & "'"
                                            strLoadSlotContent = strLoadSlotContent & " data-mode='F'"
                                            strLoadSlotContent = strLoadSlotContent & " id='divSlot" & ActStart.AddDays(j).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & TokenNo & j & "'"
                                            strLoadSlotContent = strLoadSlotContent & " data-token='" & TokenNo & "'"
                                            strLoadSlotContent = strLoadSlotContent & " data-serialno='" & Sno & "'"

                                            ' For free cells the OPD code comes from the schedule
                                            ' row, not from a booking.
                                            If Not IsDBNull(Row("OPDC_CODE")) Then
                                                strLoadSlotContent = strLoadSlotContent & " data-OPDCode='" & Row("OPDC_CODE") & "'"
                                            End If

                                            strSlotClass = "AppNewSlot gray WCPer"

                                            ' The action classes follow the same rules as the free
                                            ' half of a split regular slot: the cut-off at now
                                            ' plus the grace days, and registration only in the
                                            ' column for today plus the grace days.
                                            If UserRights.Add Then
                                                Dim slotDateTime1 As DateTime
                                                If DateTime.TryParseExact(ActStart.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & SlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, slotDateTime1) Then
                                                    If DateTime.Compare(slotDateTime1, DateTime.Now.AddDays(nAppGraceTimeforCAS)) >= 0 Then
                                                        strSlotClass += " NewEvent"
                                                        If RegisterRight.Add Then
                                                            If DateTime.Compare(CDate(ActStart.Date).AddDays(j), CDate(DateTime.Now.Date).AddDays(nAppGraceTimeforCAS)) = 0 Then strSlotClass += " NewRegistration"
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            sb.AppendLine("<div class='" & strSlotClass & "'  " & strLoadSlotContent & ">")
                                            sb.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & Sno & "</span>")
                                            If TimeFormatCAS.Equals("24") Then
                                                sb.AppendLine("<span>" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                            Else
                                                sb.AppendLine("<span>" & SlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                            End If
                                            If Not IsDBNull(Row("OPShort")) Then
                                                zText = ""
                                                tooltip = ""
                                                zText = Row("OPShort")
                                                If Not IsDBNull(Row("OPDescription")) Then
                                                    tooltip = Row("OPDescription")
                                                End If
                                                sb.AppendLine("<span class='spnShortcode' title='" & tooltip & "'>" & zText.Trim.Substring(0, 1) & "</span>")
                                            End If
                                            sb.AppendLine("</div>")
                                            ' Only free cells and regular bookings raise Sno by
                                            ' one. Blocks raise it by the number of slots they
                                            ' cover.
                                            Sno += 1

                                        End If

                                    End If
                                End If

                            End If
                            ' This guard ensures SlotTime always moves forward, so the While loop
                            ' cannot repeat the same step forever.
                            If nHourCount = 0 Then
                                nHourCount = 1
                            End If
                            ' The step advances by the slot duration times nHourCount. That count
                            ' is 1 after bookings and free cells, the span for leave and blocks,
                            ' and the span without plus one for breaks.
                            SlotTime = SlotTime.AddMinutes(Row("SlotDuation") * nHourCount)
                        End While
                        ' A 50-pixel spacer separates one schedule row's slots from the next on
                        ' the same day.
                        sb.AppendLine("<div class='WCPer' style='height:50px;float:left;'>&nbsp;</div>")
                    Next
                    ' When a day has no schedule rows, a "No Schedule" box is written and DocDiv
                    ' is closed. The closing tag after this branch then closes the column.
                    If blnBlockSlot = False Then
                        sb.AppendLine("    <div style='text-align: center;background-color: rgba(235, 235, 235, 0.62);width: 90%' >")
                        sb.AppendLine("No Schedule")
                        sb.AppendLine("    </div>")
                        sb.AppendLine("    </div>")
                    Else
                        If blnDocOnleave = False Then
                            sb.AppendLine("    <div style='text-align: center;background-color: rgba(235, 235, 235, 0.62);width: 90%' >")
                            sb.AppendLine("No Consulting Days")
                            sb.AppendLine("    </div>")
                            sb.AppendLine("    </div>")
                        Else
                            sb.AppendLine("    </div>")
                        End If

                    End If
                    ' Both flags are cleared so the next day starts with no schedule and no
                    ' consulting state.
                    blnBlockSlot = False
                    blnDocOnleave = False
                    sb.AppendLine("</div>")
                End If
            Next

            ' The summary is built from the same booking table and the same seven-day range as the
            ' grid.
            sb.AppendLine(FillAppSummary(dtApp, ActStart, ActStart.AddDays(nAppDurInDay), sDoctors))
            ' The page number and the shifted start date go back as hidden inputs. Both are given
            ' as the request arrived or as computed here, not re-normalised.
            sb.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            sb.AppendLine("<input type='hidden' id='txtCurDate' value='" & ActStart.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'/>")
            sb.AppendLine("</div>")

            ' Nothing is written until the whole grid is built, so a failure at any point sends
            ' only the message in the catch block.
            Response.Write(sb.ToString)

        Catch ex As Exception
            GF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The client gets this fixed text in place of the grid, while the details go to the
            ' log above.
            Response.Write("Failed to Display Appointment Slots.")
        Finally
        End Try
    End Sub

#End Region

#End Region

End Class
