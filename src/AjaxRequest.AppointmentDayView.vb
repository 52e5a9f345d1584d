Imports Cylaza.Mediware.CAS.Core
Imports System.Web.Services
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data
Imports System.Data.Common
Imports System.Configuration
Imports System.IO
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Appointment"

    ''' <summary>
    ''' Writes one day's board for the given doctors as HTML straight into the response. sDate is
    ''' dd/MM/yyyy. An empty or unparseable date shows today. nCurrentPage is zero-based and
    ''' nDisplayCount is the number of doctor columns per page. Any TimeFormatCAS other than "24"
    ''' shows 12-hour times with AM/PM. On any failure inside the Try block, the error is logged and
    ''' only a fixed message is written.
    ''' </summary>
    Private Sub AppDayView(ByVal Hospital As String, ByVal sDate As String, ByVal sDoctors As String, Optional ByVal nCurrentPage As Integer = 0, Optional ByVal nDisplayCount As Integer = 7, Optional ByVal bShowScheduledDoctors As Boolean = True, Optional ByVal TimeFormatCAS As String = "")
        Dim GenFun As New GenFunction
        Dim sbCalenderTable As StringBuilder
        Dim ScheduleBLL As New Cylaza.Mediware.CAS.Domain.ScheduleBLL
        Dim oAppointmentBLL As New Cylaza.Mediware.CAS.Domain.AppointmentBLL
        Dim dtApp As New DataTable(), dtSchedule As New DataTable(), dtslotBlocking As New DataTable()
        Dim dSelDate As Date
        Dim DoctorList As New List(Of DoctorDto)()
        Dim oDoctorBLL As New DoctorBLL
        Dim sUB_Doctors As String = ""
        Dim oAppBlockBLL As New AppBlockBLL
        Dim dtHolidays As New DataTable()
        sbCalenderTable = New StringBuilder()

        Dim sAppGraceTime As Integer
        sAppGraceTime = 0
        ' This runs before the Try block, so a non-numeric setting raises here instead of being
        ' logged and answered below. A missing setting converts to 0.
        sAppGraceTime = CType(System.Configuration.ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS"), Integer)
        If IsNothing(sAppGraceTime) Then
            sAppGraceTime = 0
        End If
        ' A negative grace is treated as none. Grace is counted in whole days: with 1, actions
        ' open only for slots at or after this time tomorrow, and registration and visit classes
        ' apply only on tomorrow's date.
        If sAppGraceTime < 0 Then
            sAppGraceTime = 0
        End If
        Dim nTotalDocCount As Integer = 0
        Dim nRowCount As Integer = 0
        ' Every height formula for multi-slot leave, block and booking divs multiplies by this
        ' value.
        Dim nHSlots As Integer = 25
        Dim bIsSchDoctors As Boolean = False
        Dim bIsDrLeave As Boolean = False
        Dim DocDisplayWidth As Integer = 0
        ' nAppDuration is how many slots the cursor jumps after the current one. nAppDurtn and
        ' nseconds both receive minute counts from DateDiff, nseconds in the block branch.
        Dim nAppDuration As Integer
        Dim nCurTokenNo As Integer
        Dim nAppDurtn As Integer
        Dim nseconds As Integer
        Dim dSelTime As Date
        ' This holds the slot time as a HHmm number, so 14:05 becomes 1405. That lets
        ' DataTable.Select compare it with the numeric From and To columns.
        Dim sSelTime As Double
        Dim sCheckSql As String = ""
        Dim dr As DataRow()
        Dim drBlk As DataRow()
        Dim dataformat As String = ""
        Dim sBlockRemarks As String = ""
        Dim sTeleConsultMsg As String = ""
        ' These hold the last regular and the last standby booking serial drawn. They start at 0
        ' and are never cleared inside the loops, so they carry across schedules and doctors.
        Dim LastSLNo As Long = 0
        Dim LastSpSLNo As Long = 0
        ' The four rights objects are filled inside the Try block. Their Add, Edit and Delete
        ' flags decide which action classes the slot divs receive.
        Dim ADC_Rights As New UserRightsDto
        Dim ManageIssueBLL As New UserProfileBLL
        Dim ADC_BlockRole As New UserRightsDto
        Dim ADC_NewReg As New UserRightsDto
        Dim ADC_RegVisit As New UserRightsDto
        Dim nSerialNo As Integer = 0

        Try
            Dim objAppBll As New Cylaza.Mediware.CAS.Domain.AppointmentBLL
            ' Element 2 of the returned array is the hospital-wide standby switch, so the array
            ' must have at least three entries.
            Dim timeformat As String() = objAppBll.getHospitalTimeFormatType()

            Dim ScheduleStandBy As String = timeformat(2)
            Dim ShowStandby As String = "Y"
            ' The rights lookups work as follows. APPOINTMENT ENTRY gates NewEvent through Add and
            ' EditEvent through Edit. SLOT BLOCKING gates UnBlockEvent through Delete. NEW
            ' REGISTRATION gates NewRegistration through Add. VISIT ENTRY gates NewVisitEdit
            ' through Edit.
            ADC_Rights = ManageIssueBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
            ADC_BlockRole = ManageIssueBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
            ADC_NewReg = ManageIssueBLL.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
            ADC_RegVisit = ManageIssueBLL.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)
            Dim CancelVisit As Boolean = False
            ' Any positive count of the ALLOW_CANCEL_VISIT right turns on the CancelVisit class
            ' for arrived bookings that carry a patient number.
            Dim RightsCount As Integer = New Cylaza.Mediware.CAS.Domain.LabResultBLL().GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
            If (RightsCount > 0) Then
                CancelVisit = True

            End If
            nDisplayCount = nDisplayCount
            If sDate = "" Then
                dSelDate = Date.Today
            ElseIf (Not GenFun.ConvertToDate(sDate, dSelDate, "dd/MM/yyyy")) Then
                dSelDate = Date.Today
            End If
            ' From here on the session's hospital code replaces the argument. The rights lookups
            ' above were made with the value the caller passed in.
            Hospital = Session("HoCode")
            ' Schedules, bookings, blocks and leave are fetched once for all requested doctors.
            ' They are then filtered per doctor in memory with DataTable.Select.
            dtSchedule = ScheduleBLL.GetScheduleForDoctor(sDoctors, dSelDate, dSelDate, Hospital)
            ' The bookings query uses the session's HoCode directly, which matches Hospital after
            ' the reassignment above. Rows must carry the numeric ApBk_AppNFrom and ApBk_AppNTo
            ' columns that the slot filter compares against.
            dtApp = oAppointmentBLL.GetAppointmentAsDt(sDoctors, dSelDate, dSelDate, Session("HoCode"))
            Dim dtDrLeave As DataTable
            ' Block rows are expected to carry the numeric AB_AppNFrom and AB_AppNTo columns that
            ' the block filter compares against, along with AB_AppFrom and AB_AppTo times for the
            ' span.
            dtslotBlocking = oAppBlockBLL.GetAppSlotBlockingForDoctor(Hospital, sDoctors, dSelDate, dSelDate)
            Dim dtNonConsultingDays As DataTable
            dtNonConsultingDays = New AppointmentBLL().GetNonConsultingDays(sDoctors, Hospital)

            If (bShowScheduledDoctors = True) Then
                ' Rows are sorted by name, so a doctor's schedule rows sit together and are added
                ' once, on the first row whose DocCode differs from the previous one.
                For Each eachData As DataRow In dtSchedule.Select("", "[DocName]")
                    Dim docList As New DoctorDto
                    If (sUB_Doctors <> eachData("DocCode")) Then
                        docList.DoCode = eachData("DocCode")
                        docList.DocName = eachData("DocName")
                        docList.Speciality = eachData("Speciality")
                        sUB_Doctors = docList.DoCode
                        DoctorList.Add(docList)
                    End If
                Next
            Else
                Dim docList As New DoctorDto
                Dim objCriteria As New Criteria
                ' The comma list becomes a quoted IN list with inner quotes doubled. For example,
                ' "D1,D2" becomes 'D1','D2'.
                objCriteria.Add("DoCode", "IN", "'" & sDoctors.Replace("'", "''").Replace(",", "','") & "'", "")
                ' In this branch the doctors keep the order Retrieve returns, not name order. A
                ' requested code with no matching doctor simply does not appear.
                DoctorList = oDoctorBLL.Retrieve(objCriteria)

            End If
            ' The doctor count drives the column width, the last-page index and the "No Schedule"
            ' panel shown when the list is empty.
            nRowCount = DoctorList.Count
            ' Leave rows are filtered per slot on DO_CODE and the numeric ST_TIME and EN_TIME.
            ' Their CSN_STIME and CSN_ETIME give the span that is skipped.
            dtDrLeave = New AppointmentBLL().GetDoctorsLeaveFortheDay(sDoctors, dSelDate, Session("HoCode"))
            ' The holiday table may come back as Nothing, which is tested before it is read.
            dtHolidays = New AppointmentBLL().GetHospitalHolidays(Hospital)

            ' This outer scrolling wrapper is closed by the final "</div>" after the hidden paging
            ' fields.
            sbCalenderTable.Append("<div style='width:100%; overflow:auto'>")

            Dim bIsHoliday As Boolean = False
            Dim sHosHolidayDesc As String = ""
            Dim sdate1 As Date
            If Not IsNothing(dtHolidays) Then
                If dtHolidays.Rows.Count > 0 Then

                    For Each drHoliday As DataRow In dtHolidays.Rows
                        ' The holiday date is passed through a dd/MM/yyyy string so that any time
                        ' part is dropped before it is compared with the selected date. The first
                        ' match supplies the description.
                        Dim sHolidayDate As String = GenFun.GetDateString(drHoliday("HOD_DATE"), "dd/MM/yyyy")
                        GenFun.ConvertToDate(sHolidayDate, sdate1, "dd/MM/yyyy")
                        If dSelDate = sdate1 Then
                            bIsHoliday = True
                            sHosHolidayDesc = If(Not IsDBNull(drHoliday("HOC_DESC")), drHoliday("HOC_DESC"), "")
                            Exit For
                        End If
                    Next

                End If

            End If

            ' On a holiday no doctor columns are drawn at all. The summary and paging fields below
            ' are still written.
            If bIsHoliday Then
                ' The holiday panel replaces all doctor columns. It shows a fixed heading and the
                ' HOC_DESC text, which is empty when the description is null.
                sbCalenderTable.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:98%' id='Doc01Div'>")
                sbCalenderTable.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 2em;'> Hospital Holiday </div>")

                sbCalenderTable.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 3em;'> " + sHosHolidayDesc + " </div>")
                sbCalenderTable.AppendLine("    </div>")
                sbCalenderTable.AppendLine("    </div>")
            Else

                ' This applies when no doctor was found for the request at all.
                If (nRowCount = 0) Then
                    ' The panel is full width and holds only the text "No Schedule".
                    sbCalenderTable.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%' id='Doc01Div'>")
                    sbCalenderTable.AppendLine("No Schedule")
                    sbCalenderTable.AppendLine("    </div>")
                    sbCalenderTable.AppendLine("    </div>")
                Else
                    nTotalDocCount = 0
                    ' Doctors are walked in list order. nTotalDocCount gives each its 1-based
                    ' position, which also feeds the DocDiv and slot ids.
                    For Each DocList As DoctorDto In DoctorList
                        Dim DrPrev As DataTable
                        ' Standby is shown for a doctor only when the hospital setting from
                        ' timeformat(2) is "Y" and the doctor's DOC_SHOWSTANDBYAPP is "Y". A
                        ' missing row or a null value counts as "Y".
                        DrPrev = New AppointmentBLL().GetDrStandByappParam(DocList.DoCode, Session("HoCode"))
                        Dim ShowStndbyapp As String = "Y"
                        If DrPrev.Rows.Count > 0 Then
                            If (Not IsDBNull(DrPrev.Rows(0)("DOC_SHOWSTANDBYAPP"))) Then
                                ShowStndbyapp = DrPrev.Rows(0)("DOC_SHOWSTANDBYAPP").ToString()
                            End If
                        End If
                        If (ScheduleStandBy = "Y") Then
                            If (ShowStndbyapp = "Y") Then
                                ShowStandby = "Y"
                            Else
                                ShowStandby = "N"
                            End If

                        Else
                            ShowStandby = "N"
                        End If
                        nTotalDocCount = nTotalDocCount + 1
                        ' Every doctor is counted, but only those whose 1-based position falls in
                        ' the page window are drawn. For page 1 at 7 per page, that is positions 8
                        ' to 14. The standby lookup above still runs for doctors off the page.
                        If (nTotalDocCount >= (nCurrentPage * nDisplayCount) + 1 And nTotalDocCount < (nCurrentPage * nDisplayCount) + 1 + nDisplayCount) Then

                            ' Columns share the width evenly among the doctors actually shown,
                            ' truncated to whole percent. For example, 3 doctors give 33% each,
                            ' and 10 doctors at 7 per page give 14%. DocDisplayWidth becomes the W
                            ' class suffix used by the half-width slot classes.
                            DocDisplayWidth = IIf(nRowCount < nDisplayCount, nRowCount, nDisplayCount)
                            sbCalenderTable.Append("<div class='divDocOuter' style='width:" & IIf(nRowCount < nDisplayCount, Int(100 / (nRowCount)), Int(100 / (nDisplayCount))) & "%'>")
                            ' The header reads "Dr. Name (Speciality)" in proper case. For
                            ' example, name ABC and speciality ENT give "Dr. Abc (Ent)". data-doc
                            ' carries the doctor code for the client.
                            sbCalenderTable.AppendLine("<div title='Dr. " & StrConv(DocList.DocName.Trim() & " (" & DocList.Speciality.Trim(), vbProperCase) & ")' class='DoctorHead' data-doc='" & DocList.DoCode & "' >Dr. " & StrConv(DocList.DocName.Trim() & " (" & DocList.Speciality.Trim(), vbProperCase) & ")</div>")

                            ' The id uses the doctor's overall position, so the first doctor on
                            ' page 1 at 7 per page gets DocDiv8.
                            sbCalenderTable.AppendLine("    <div class='DocDiv' id='DocDiv" & nTotalDocCount & "'>")

                            ' The counters restart for each doctor, so tokens and serials are per
                            ' doctor, not per page.
                            nAppDuration = 1
                            nCurTokenNo = 1
                            nSerialNo = 1
                            bIsSchDoctors = False
                            ' A doctor may have several schedule rows for the day. Each is drawn
                            ' in turn, with a gray bar after it.
                            For Each eachData As DataRow In dtSchedule.Select("[DocCode]='" & DocList.DoCode & "'")
                                bIsSchDoctors = True
                                ' The cursor starts at the schedule's fromTime. It is compared
                                ' with ToTime, so both are expected to be times on the same date.
                                dSelTime = eachData("fromTime")
                                If Not IsDBNull(eachData("ScheduleTitle")) Then
                                    ' The title text is trimmed and written without encoding. A
                                    ' float-clearing div keeps it on its own line.
                                    sbCalenderTable.AppendLine("<div style='clear:both;'/><div class='SchTitleDiv'>" & Trim(eachData("ScheduleTitle")) & "</div>")
                                End If

                                ' ToTime is inclusive, so the last slot starts at ToTime itself.
                                ' For example, 09:00 to 09:30 at 15 minutes gives slots at 09:00,
                                ' 09:15 and 09:30. Each pass tests leave first, then blocking,
                                ' then break, then bookings, and the first match decides what the
                                ' slot shows.
                                While (dSelTime <= eachData("ToTime"))
                                    ' The time becomes a plain number, for example 09:05 gives
                                    ' 905. All range checks below compare it with numeric From/To
                                    ' columns, inclusive at both ends.
                                    sSelTime = Val(dSelTime.ToString("HHmm", CultureInfo.InvariantCulture))
                                    ' The leave test is inclusive at both ends on the HHmm
                                    ' numbers. For example, leave stored as 900 to 1000 catches
                                    ' slots 09:00 through 10:00.
                                    sCheckSql = "[DO_CODE]='" & DocList.DoCode & "' AND " & sSelTime & " >= [ST_TIME] AND " & sSelTime & "<=[EN_TIME] "
                                    ' An empty leave table skips the Select entirely.
                                    If (dtDrLeave.Rows.Count > 0) Then
                                        dr = dtDrLeave.Select(sCheckSql)
                                        If (dr.Count > 0) Then
                                            ' The flag only carries the match into the branch
                                            ' below, which clears it after drawing, so it never
                                            ' leaks into the next slot.
                                            bIsDrLeave = True

                                            sBlockRemarks = dr(0)("DOC_REMARKS").ToString()
                                            ' For a minute interval, the first-day-of-week and
                                            ' first-week arguments of DateDiff have no effect on
                                            ' the result.
                                            nAppDurtn = DateAndTime.DateDiff(DateInterval.Minute, CDate(dr(0)("CSN_STIME")), CDate(dr(0)("CSN_ETIME")),
                                                                             Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                            ' The span counts both ends, so leave from 09:00 to
                                            ' 10:00 at 15-minute slots gives 60 / 15 + 1 = 5
                                            ' slots, and the next slot drawn is 10:15. Assigning
                                            ' the quotient to an Integer rounds it to the nearest
                                            ' whole number.
                                            nAppDuration = (nAppDurtn / eachData("SlotDuation")) + 1
                                        End If
                                    End If

                                    If (bIsDrLeave = True) Then
                                        Dim sDivSize As String = ""
                                        If (nAppDuration > 1) Then
                                            ' Each slot is 25 px tall. A span of n slots is drawn
                                            ' as 25 * n - 2 px, so 5 slots give 123 px.
                                            sDivSize = " style='height:" & (nHSlots * (nAppDuration)) - 2 & "px;width: 100%;color:black;font-weight:bold;'"
                                        End If
                                        ' A leave div shows fixed text. It moves neither the token
                                        ' nor the serial.
                                        sbCalenderTable.AppendLine("<div class='leavediv WCPer' " & sDivSize & " >" & "Doctor on Leave" & "</div>")
                                        bIsDrLeave = False
                                    Else

                                        ' The token is bumped before it is used, so the first
                                        ' non-leave slot of a doctor carries token 2. Slots under
                                        ' leave do not advance it.
                                        nCurTokenNo = nCurTokenNo + 1
                                        ' Block ranges are inclusive at both ends on the HHmm
                                        ' numbers, the same as leave.
                                        sCheckSql = "[AB_DoctorCode]='" & DocList.DoCode & "' and "
                                        sCheckSql = sCheckSql & Val(dSelTime.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                                        sCheckSql = sCheckSql & Val(dSelTime.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "
                                        drBlk = dtslotBlocking.Select(sCheckSql)

                                        If (drBlk.Count > 0) Then
                                            nseconds = DateAndTime.DateDiff(DateInterval.Minute, CDate(drBlk(0)("AB_AppFrom")), CDate(drBlk(0)("AB_AppTo")),
                                                                                Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                            ' Same inclusive span rule as leave. A block from
                                            ' 10:00 to 10:30 at 15 minutes gives 3 slots and a
                                            ' height of 25 * 3 - 2 = 73 px.
                                            nAppDuration = (nseconds / eachData("SlotDuation")) + 1

                                            ' These data attributes tell the client which doctor,
                                            ' date, slot and schedule the block belongs to. Mode
                                            ' "B" together with data-app (the APBLK_NO block
                                            ' number) identifies the block.
                                            dataformat = " data-date='" & eachData("datestring") & "'"
                                            dataformat = dataformat & " data-doc='" & eachData("DocCode") & "'"
                                            dataformat = dataformat & " data-slot='" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                            dataformat = dataformat & " data-Sch='" & eachData("ScheduleCode") & "'"
                                            dataformat = dataformat & " data-mode='B'"
                                            dataformat = dataformat & " data-app='" & drBlk(0)("APBLK_NO") & "'"
                                            ' The id joins date, time, token and the doctor's list
                                            ' position with no separators. For example, 0930 with
                                            ' token 3 for the second doctor ends in "093032".
                                            dataformat = dataformat & " id='divSlot" & dSelDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dSelTime.ToString("HHmm", CultureInfo.InvariantCulture) & nCurTokenNo & nTotalDocCount & "'"
                                            ' The block carries the running token for its first
                                            ' slot, after the increment above.
                                            dataformat = dataformat & " data-token='" & nCurTokenNo & "'"
                                            If (nAppDuration > 1) Then dataformat = dataformat & " style='height:" & (nHSlots * (nAppDuration)) - 2 & "px;'"
                                            ' A block always gets the appblock class. UnBlockEvent
                                            ' is added only with the Delete right and within the
                                            ' time limit below.
                                            Dim sClass = "appblock WCPer "
                                            If ADC_BlockRole.Delete = True Then
                                                Dim newdate As DateTime
                                                ' Unblocking is offered only while the end of the
                                                ' block plus one slot is no earlier than now plus
                                                ' the grace days. The block's end time is taken onto
                                                ' the selected date.
                                                If Date.TryParseExact(dSelDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " " + CType(drBlk(0)("AB_AppTo"), Date).ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, newdate) Then
                                                    ' The unblock limit, worked through: a block ending
                                                    ' at 10:30 with 15-minute slots and no grace stays
                                                    ' unblockable until 10:45 on the selected date.
                                                    newdate = newdate.AddMinutes(eachData("SlotDuation"))
                                                    If newdate >= Date.Now.AddDays(sAppGraceTime) Then sClass = sClass + " UnBlockEvent"
                                                End If

                                            End If
                                            ' The block's cell shows its start time and the
                                            ' HTML-encoded block remarks. "24" gives HH:mm, and
                                            ' any other value gives hh:mm tt.
                                            If (TimeFormatCAS.Equals("24")) Then
                                                sbCalenderTable.AppendLine("<div " & dataformat & " class='" & sClass & "'>" & "<span class='AppTime'>" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(drBlk(0)("AB_BlockRemarks").ToString()))
                                            Else
                                                sbCalenderTable.AppendLine("<div " & dataformat & " class='" & sClass & "'>" & "<span class='AppTime'>" & dSelTime.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(drBlk(0)("AB_BlockRemarks").ToString()))
                                            End If
                                            sbCalenderTable.AppendLine("</div>")

                                            If (nAppDuration > 1) Then
                                                ' The token moves n - 1 here on top of the increment
                                                ' made before the block check, n in all. The serial
                                                ' moves n. A single-slot block advances the serial
                                                ' by one and the token by nothing beyond that one.
                                                nCurTokenNo = nCurTokenNo + nAppDuration - 1
                                            End If
                                            nSerialNo = nSerialNo + nAppDuration
                                            ' The attribute text is cleared so the next div starts
                                            ' fresh.
                                            dataformat = ""
                                        ElseIf ((dSelTime >= eachData("BreakStartTime")) And (dSelTime < eachData("BreakEndTime"))) Then
                                            nAppDurtn = DateAndTime.DateDiff(DateInterval.Minute, CDate(eachData("BreakStartTime")), CDate(eachData("BreakEndTime")),
                                                                             Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                            ' Unlike leave and blocks, there is no +1 here because
                                            ' BreakEndTime is exclusive. A 13:00 to 14:00 break at
                                            ' 15-minute slots covers 4 slots, and drawing resumes
                                            ' at 14:00.
                                            nAppDuration = nAppDurtn / eachData("SlotDuation")
                                            If (nAppDuration > 1) Then
                                                ' Together with the increment before the block
                                                ' check, the token advances by exactly the number of
                                                ' slots the break covers.
                                                nCurTokenNo = nCurTokenNo + nAppDuration - 1
                                            End If
                                            ' The break div carries no data attributes. The break
                                            ' moves the token but leaves nSerialNo untouched, so
                                            ' serials continue unchanged after it.
                                            dataformat = ""

                                            ' The break cell shows its start time and the word
                                            ' Break in the chosen time format.
                                            If TimeFormatCAS.Equals("24") Then
                                                sbCalenderTable.AppendLine("<div class='blue WCPer' " & dataformat & ">" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & " - Break" & "</div>")
                                            Else
                                                sbCalenderTable.AppendLine("<div class='blue WCPer' " & dataformat & ">" & dSelTime.ToString("hh:mm tt", CultureInfo.InvariantCulture) & " - Break" & "</div>")

                                            End If

                                        Else

                                            ' Cancelled bookings (ApBk_AppCancel other than 'N')
                                            ' never match, so a cancelled slot is drawn as free.
                                            ' Ranges are inclusive, the same as leave and blocks.
                                            sCheckSql = "[ApBk_DoctorCode]='" & DocList.DoCode & "' and  [ApBk_AppCancel]='N' and "
                                            sCheckSql = sCheckSql & Val(dSelTime.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                            sCheckSql = sCheckSql & Val(dSelTime.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] "
                                            dr = dtApp.Select(sCheckSql)
                                            ' All non-cancelled rows in the slot are drawn,
                                            ' regular and standby alike. When the slot has exactly
                                            ' one row, an empty placeholder for the other kind is
                                            ' drawn beside it so the slot can still be booked.
                                            ' With two or more rows the mode is 'AS' and no
                                            ' placeholder is drawn.
                                            If (dr.Count > 0) Then
                                                For Each drDoc As DataRow In dr
                                                    sTeleConsultMsg = ""
                                                    ' Only "N" counts as a regular booking. Every other
                                                    ' value takes the standby branch.
                                                    If drDoc("ApBk_AppStandBy") = "N" Then
                                                        ' A lone regular booking gets a free standby
                                                        ' placeholder on the right half, mode 'AF'. It
                                                        ' appears only when the standby column is shown.
                                                        If (dr.Count = 1) Then

                                                            dataformat = "data-date='" & eachData("datestring") & "'"
                                                            dataformat = dataformat & " data-doc='" & eachData("DocCode") & "'"
                                                            dataformat = dataformat & " data-slot='" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                            dataformat = dataformat & " data-Sch='" & eachData("ScheduleCode") & "'"
                                                            dataformat = dataformat & " data-mode='AF'"
                                                            ' The standby placeholder uses the running token
                                                            ' plus 749. For example, token 5 becomes 754, which
                                                            ' matches the rule in CopyAppointment that saves
                                                            ' tokens above 749 as standby, and the rule in
                                                            ' Createappointmentfrompending that subtracts 749
                                                            ' again.
                                                            dataformat = dataformat & " id='divSlot" & dSelDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dSelTime.ToString("HHmm", CultureInfo.InvariantCulture) & nCurTokenNo + 749 & nTotalDocCount & "'"
                                                            dataformat = dataformat & " data-token='" & nCurTokenNo + 749 & "'"
                                                            ' The placeholder takes the current serial before
                                                            ' the regular row's own increment further down.
                                                            dataformat = dataformat & " data-serialno='" & nSerialNo & "'"
                                                            ' The OPD code is attached only when the schedule
                                                            ' row has one, so the client can fill it into a new
                                                            ' booking.
                                                            If Not IsDBNull(eachData("OPDC_CODE")) Then
                                                                dataformat = dataformat & " data-OPDCode='" & eachData("OPDC_CODE") & "'"
                                                            End If

                                                            If (ShowStandby <> "N") Then
                                                                ' The placeholder takes the right half of the
                                                                ' column. The W suffix gives the number of doctor
                                                                ' columns shown, for example W3 or W7.
                                                                Dim sClass = "AppNewSlot gray WCPer Right50 W" & DocDisplayWidth
                                                                ' The tele-consult class comes from the booked
                                                                ' regular row, not from the free placeholder.
                                                                If drDoc("ADC_TELECONSULT") = "Y" Then
                                                                    sClass = sClass + " AppTeleConsult"
                                                                End If

                                                                If ADC_Rights.Add = True Then
                                                                    Dim newdate As DateTime
                                                                    ' A free slot is bookable only if its start is no
                                                                    ' earlier than now plus the grace days.
                                                                    ' NewRegistration also requires the slot to fall on
                                                                    ' exactly today plus the grace days.
                                                                    If Date.TryParseExact(dSelDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " " + dSelTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, newdate) Then
                                                                        If newdate >= Date.Now.AddDays(sAppGraceTime) Then
                                                                            sClass = sClass + " NewEvent"
                                                                            If ADC_NewReg.Add Then
                                                                                Dim check As DateTime = newdate
                                                                                If check.Date = Date.Now.Date.AddDays(sAppGraceTime) Then
                                                                                    sClass = sClass + " NewRegistration"
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If

                                                                End If

                                                                ' The serial is shown over 2 on the standby
                                                                ' placeholder.
                                                                sbCalenderTable.AppendLine("<div class='" & sClass & "'  " & dataformat & ">")
                                                                sbCalenderTable.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & nSerialNo & "/2</span>")
                                                                If TimeFormatCAS.Equals("24") Then
                                                                    sbCalenderTable.AppendLine("<span>" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span>")
                                                                Else
                                                                    sbCalenderTable.AppendLine("<span>" & dSelTime.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span>")
                                                                End If
                                                                ' The one-letter code and its description tooltip
                                                                ' come from the schedule row, so every free slot of
                                                                ' that schedule shows the same letter.
                                                                If Not IsDBNull(eachData("OPShort")) Then
                                                                    Dim sOPShort As String = ""
                                                                    Dim sOPDesc As String = ""
                                                                    sOPShort = eachData("OPShort")
                                                                    If Not IsDBNull(eachData("OPDescription")) Then
                                                                        sOPDesc = eachData("OPDescription")
                                                                    End If

                                                                    ' Only the first character of the trimmed short code
                                                                    ' is shown. A non-null OPShort that is empty or all
                                                                    ' spaces makes Substring throw, and the whole board
                                                                    ' ends in the catch.
                                                                    sbCalenderTable.AppendLine("<span class='spnShortcode' title='" & sOPDesc & "'>" & sOPShort.Trim().Substring(0, 1) & "</span>")

                                                                End If
                                                                sbCalenderTable.AppendLine("</div>")
                                                                ' The booking drawn next sets its own span, so the
                                                                ' placeholder must not leave a stale value behind.
                                                                nAppDuration = 1

                                                            End If
                                                        End If
                                                        ' A booking spanning several slots comes back at
                                                        ' each of its slot times (see the reset after the
                                                        ' row loop). It is drawn only when its ApBk_SLNO
                                                        ' differs from the last regular booking drawn.
                                                        ' LastSLNo is never reset between doctors or
                                                        ' schedules, only overwritten.
                                                        If (LastSLNo <> drDoc("ApBk_SLNO")) Then

                                                            nAppDurtn = DateAndTime.DateDiff(DateInterval.Minute, CDate(drDoc("ApBk_AppFrom")), CDate(drDoc("ApBk_AppTo")),
                                                                                             Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                                            ' Same inclusive span rule as leave and blocks. Only
                                                            ' the height of this div reflects the span, because
                                                            ' the cursor still moves one slot.
                                                            nAppDuration = (nAppDurtn / eachData("SlotDuation")) + 1

                                                            ' These attributes identify the booking for the
                                                            ' client: date, doctor, slot start, schedule and
                                                            ' mode. data-app and data-tooltip both carry
                                                            ' ApBk_SLNO, and data-Lh carries the booking's
                                                            ' hospital.
                                                            dataformat = "data-date='" & eachData("datestring") & "'"
                                                            dataformat = dataformat & " data-doc='" & eachData("DocCode") & "'"
                                                            dataformat = dataformat & " data-slot='" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                            dataformat = dataformat & " data-Sch='" & eachData("ScheduleCode") & "'"
                                                            ' "AS" tells the client that the slot holds both
                                                            ' kinds. "A" marks a lone regular booking.
                                                            If (dr.Count > 1) Then
                                                                dataformat = dataformat & " data-mode='AS'"
                                                            Else
                                                                dataformat = dataformat & " data-mode='A'"
                                                            End If
                                                            dataformat = dataformat & " data-app='" & drDoc("ApBk_SLNO") & "'"
                                                            dataformat = dataformat & " data-tooltip='" & drDoc("ApBk_SLNO") & "'"
                                                            dataformat = dataformat & " data-Lh='" & drDoc("ApBk_LocalHospitalCode") & "'"
                                                            ' The id and data-token use the running token, not
                                                            ' the token stored on the booking.
                                                            dataformat = dataformat & " id='divSlot" & dSelDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dSelTime.ToString("HHmm", CultureInfo.InvariantCulture) & nCurTokenNo & nTotalDocCount & "'"
                                                            dataformat = dataformat & " data-token='" & nCurTokenNo & "'"
                                                            dataformat = dataformat & " data-serialno='" & nSerialNo & "'"
                                                            ' A null remark leaves the attribute out altogether.
                                                            ' A blank remark writes it empty, and any other
                                                            ' remark writes its encoded text.
                                                            If Not IsDBNull(drDoc("ApBk_AppRemarks")) Then
                                                                If Len(Trim(drDoc("ApBk_AppRemarks"))) > 0 Then
                                                                    dataformat = dataformat & " data-Remarks='" & HttpUtility.HtmlEncode(drDoc("ApBk_AppRemarks").ToString()) & "'"
                                                                Else
                                                                    dataformat = dataformat & " data-Remarks=''"
                                                                End If
                                                            End If
                                                            ' The patient number follows the same rule: null
                                                            ' omits data-ptno, blank writes it empty, and
                                                            ' anything else writes the encoded value.
                                                            If Not IsDBNull(drDoc("ApBk_PtNo")) Then
                                                                If Len(Trim(drDoc("ApBk_PtNo"))) > 0 Then
                                                                    dataformat = dataformat & " data-ptno='" & HttpUtility.HtmlEncode(drDoc("ApBk_PtNo").ToString()) & "'"
                                                                Else
                                                                    dataformat = dataformat & " data-ptno=''"
                                                                End If
                                                            End If
                                                            ' The title attribute is opened here and closed with
                                                            ' "' " further down. Everything appended between the
                                                            ' two becomes tooltip text, so any value added in
                                                            ' between must stay HTML-encoded.
                                                            dataformat = dataformat & " title='" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & " - " & HttpUtility.HtmlEncode(drDoc("ApBk_PtNo").ToString()) & " - " &
                                                                             HttpUtility.HtmlEncode(StrConv(drDoc("ApBk_PtName") & "", vbProperCase))
                                                            ' The encoded, proper-cased address is always
                                                            ' appended to the tooltip, whatever the column
                                                            ' count.
                                                            dataformat = dataformat & " " & HttpUtility.HtmlEncode(StrConv(drDoc("APBK_PTADDRESS").ToString(), vbProperCase)) & ""

                                                            sTeleConsultMsg = ""
                                                            If Not IsDBNull(drDoc("NSC_Alias")) Then
                                                                sTeleConsultMsg = sTeleConsultMsg & " |[NS- " & HttpUtility.HtmlEncode(drDoc("NSC_Alias").ToString()) & "]"
                                                            End If
                                                            If Not IsDBNull(drDoc("ApBk_AppRemarks")) Then
                                                                If Len(Trim(drDoc("ApBk_AppRemarks"))) > 0 Then
                                                                    dataformat = dataformat & " [ " & HttpUtility.HtmlEncode(drDoc("ApBk_AppRemarks").ToString()) & " ]"
                                                                End If
                                                            End If

                                                            ' This closes the single-quoted title attribute
                                                            ' opened above.
                                                            dataformat = dataformat & "' "
                                                            If nAppDuration > 1 Then
                                                                dataformat = dataformat & " style='height:" & (nHSlots * (nAppDuration)) - 2 & "px;'"
                                                            End If
                                                            ' The booking takes the left half beside the standby
                                                            ' column only when standby is shown. Otherwise it
                                                            ' fills the column width.
                                                            Dim sClass = "AppEditSlot app WCPer "
                                                            If drDoc("ADC_TELECONSULT") = "Y" Then
                                                                sClass = sClass + " AppTeleConsult"
                                                            End If
                                                            If ShowStandby <> "N" Then
                                                                sClass = sClass + " Left50 W" & DocDisplayWidth
                                                            End If

                                                            sTeleConsultMsg = ""
                                                            ' An arrived booking without a patient number can
                                                            ' never be cancelled here. With one, the user's
                                                            ' cancel-visit right adds CancelVisit unless AppType
                                                            ' is "D".
                                                            If drDoc("ApBk_AppArrivalMark") = "Y" Then
                                                                ' The arrived icon takes precedence, so a booking
                                                                ' that is both arrived and confirmed shows only the
                                                                ' arrived icon.
                                                                sTeleConsultMsg = "<img src='img/Arrived.png' border='0'  class='Arrived' />"
                                                                If IsDBNull(drDoc("ApBk_PtNo")) Or drDoc("ApBk_PtNo").ToString().Trim() = "" Then
                                                                    sClass = sClass & " NoCancel "
                                                                ElseIf CancelVisit AndAlso Not drDoc("AppType") = "D" Then
                                                                    sClass = sClass & " NoCancel CancelVisit "
                                                                End If
                                                            ElseIf drDoc("ApBk_AppConfirm") = "Y" Then
                                                                sTeleConsultMsg = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                            End If
                                                            ' Icons are added in a fixed order: follow-up,
                                                            ' tele-consult, phone booking, fee collected, new
                                                            ' patient, VIP level, then the source-module badge.
                                                            ' The time and patient text follow them.
                                                            If drDoc("VSC_FOLLOWUP") = "Y" Then
                                                                sTeleConsultMsg = sTeleConsultMsg & "<img src='Img/followup.png' border='0'   class='FollowUP' />"
                                                            End If

                                                            If drDoc("ADC_TELECONSULT") = "Y" Then
                                                                sTeleConsultMsg = sTeleConsultMsg & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                            End If
                                                            ' ToString turns a null ADC_APPTYPE into an empty
                                                            ' string, so a null never shows the phone icon.
                                                            If drDoc("ADC_APPTYPE").ToString() = "P" Then
                                                                sTeleConsultMsg = sTeleConsultMsg & "<img src='Img/Phone.png' title='Phone Booking' border='0'   class='PhoneBook' />"
                                                            End If

                                                            If drDoc("ADC_CONSULTFEE") = "Y" Then
                                                                sTeleConsultMsg = sTeleConsultMsg & "<img src='Img/FullRefund.png' border='0'  style='margin-top: 5px;float:left;' class='FeeCollected' />"

                                                            End If


                                                            ' A null or blank patient number marks the booking
                                                            ' as a new patient.
                                                            If (IsDBNull(drDoc("ApBk_PtNo"))) Or drDoc("ApBk_PtNo").ToString().Trim() = "" Then
                                                                sTeleConsultMsg = sTeleConsultMsg & "<img src='img/add_fd.png' border='0'    class='NewPatient' />"
                                                            End If
                                                            ' Only "VI" and "VV" add an icon. Any other patient
                                                            ' type adds nothing.
                                                            If Not IsDBNull(drDoc("pttype")) Then
                                                                If drDoc("pttype") = "VI" Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVIP' />"
                                                                ElseIf drDoc("pttype") = "VV" Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                                End If
                                                            End If

                                                            ' "WP" adds no badge. "PP" and "MM" each add a small
                                                            ' two-letter badge, and any other module adds
                                                            ' nothing.
                                                            If Not IsDBNull(drDoc("APBK_APPFROMMODULE")) Then
                                                                If drDoc("APBK_APPFROMMODULE") = "WP" Then

                                                                ElseIf drDoc("APBK_APPFROMMODULE") = "PP" Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                                ElseIf drDoc("APBK_APPFROMMODULE") = "MM" Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & " <div title='Appointment from Manorama' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                                End If

                                                            End If
                                                            If TimeFormatCAS.Equals("24") Then
                                                                sTeleConsultMsg = sTeleConsultMsg & "<span class='AppTime'>" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - "
                                                            Else
                                                                sTeleConsultMsg = sTeleConsultMsg & "<span class='AppTime'>" & dSelTime.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - "
                                                            End If

                                                            ' The bold patient number appears only when it is
                                                            ' non-empty after ToString, which also skips nulls.
                                                            If drDoc("ApBk_PtNo").ToString() <> "" Then
                                                                sTeleConsultMsg = sTeleConsultMsg & "<span class='Apptno' style='font-weight:bold;'>" & HttpUtility.HtmlEncode(drDoc("ApBk_PtNo").ToString()) & "</span> - "
                                                            End If
                                                            sTeleConsultMsg = sTeleConsultMsg & HttpUtility.HtmlEncode(StrConv(drDoc("ApBk_PtName") & "", vbProperCase))

                                                            ' The address goes into the cell only when fewer
                                                            ' than 4 columns share the width. It is always in
                                                            ' the tooltip.
                                                            If (nDisplayCount < 4) Then
                                                                sTeleConsultMsg = sTeleConsultMsg & "<span class='ApAddress'>, " & HttpUtility.HtmlEncode(StrConv(drDoc("APBK_PTADDRESS").ToString(), vbProperCase)) & "</span>"
                                                            End If
                                                            If Not IsDBNull(drDoc("NSC_Alias")) Then
                                                                sTeleConsultMsg = sTeleConsultMsg & " |[NS- " & HttpUtility.HtmlEncode(drDoc("NSC_Alias").ToString()) & "]"
                                                            End If
                                                            If Not IsDBNull(drDoc("ApBk_AppRemarks")) Then
                                                                If Len(Trim(drDoc("ApBk_AppRemarks"))) > 0 Then
                                                                    ' The cell text is cut to 27 characters plus "...".
                                                                    ' The full remarks stay in the title attribute.
                                                                    If Len(drDoc("ApBk_AppRemarks")) > 27 Then
                                                                        sTeleConsultMsg = sTeleConsultMsg & " [ " & HttpUtility.HtmlEncode(Left(drDoc("ApBk_AppRemarks").ToString(), 27)) & "... ]"
                                                                    Else
                                                                        sTeleConsultMsg = sTeleConsultMsg & " [ " & HttpUtility.HtmlEncode(drDoc("ApBk_AppRemarks").ToString()) & " ]"
                                                                    End If

                                                                    ' This check sits inside the non-blank remarks test.
                                                                    ' A type "D" booking with blank remarks therefore
                                                                    ' keeps its buttons.
                                                                    If drDoc("AppType") = "D" Then
                                                                        sClass = sClass + " NoButtons"

                                                                    End If
                                                                End If
                                                            End If
                                                            If (nAppDuration > 1) Then
                                                                ' The label counts both ends. A booking from 09:00
                                                                ' to 09:30 at 15 minutes reads "3 Slots [45
                                                                ' Minutes]", that is 30 + 15.
                                                                sTeleConsultMsg = sTeleConsultMsg & "<br/><span class='AppSlotStatus'>" & nAppDuration & " Slots [" & nAppDurtn + eachData("SlotDuation") & " Minutes]</span>"
                                                            End If
                                                            ' Edit, visit and registration classes are offered
                                                            ' only to bookings not yet marked arrived. EditEvent
                                                            ' compares the slot start with now plus grace.
                                                            ' NewVisitEdit and NewRegistration need the selected
                                                            ' date to equal today plus the grace days exactly.
                                                            If drDoc("ApBk_AppArrivalMark") = "N" Then
                                                                ' EditEvent follows the same time-and-grace rule as
                                                                ' NewEvent on free slots. For example, with no grace
                                                                ' a 09:00 booking stops being editable after 09:00
                                                                ' on its date.
                                                                If ADC_Rights.Edit = True Then
                                                                    Dim newdate As DateTime
                                                                    If Date.TryParseExact(dSelDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " " + dSelTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, newdate) Then
                                                                        If newdate >= Date.Now.AddDays(sAppGraceTime) Then sClass = sClass + " EditEvent"
                                                                    End If

                                                                End If

                                                                ' Only a null patient number leads to
                                                                ' NewRegistration. An empty or blank number takes
                                                                ' the visit branch.
                                                                If Not IsDBNull(drDoc("APBK_PTNO")) Then
                                                                    If ADC_RegVisit.Edit = True Then
                                                                        If dSelDate = Date.Now.Date.AddDays(sAppGraceTime) Then
                                                                            sClass = sClass + " NewVisitEdit"
                                                                        End If
                                                                    End If
                                                                Else
                                                                    If ADC_NewReg.Add Then
                                                                        If dSelDate = Date.Now.Date.AddDays(sAppGraceTime) Then
                                                                            sClass = sClass + " NewRegistration"
                                                                        End If
                                                                    End If
                                                                End If

                                                            End If


                                                            ' The single-quoted class and data attributes are
                                                            ' followed by the icons and text built above.
                                                            sbCalenderTable.AppendLine("<div class='" & sClass & "'  " & dataformat & ">" & sTeleConsultMsg & "</div>")
                                                        End If
                                                        ' LastSLNo and nSerialNo advance for every regular
                                                        ' row, drawn or not. A three-slot booking therefore
                                                        ' moves the serial by three over its three slot
                                                        ' times.
                                                        LastSLNo = drDoc("ApBk_SLNO")
                                                        nSerialNo = nSerialNo + 1
                                                    Else

                                                        ' A lone standby booking gets a free regular
                                                        ' placeholder on the left half, mode 'FS'. Unlike
                                                        ' the standby placeholder, this one is drawn even
                                                        ' when the standby column is hidden, and it is then
                                                        ' full width.
                                                        If (dr.Count = 1) Then
                                                            ' The regular placeholder beside a lone standby
                                                            ' booking uses the running token without the 749
                                                            ' offset, and mode "FS".
                                                            dataformat = "data-date='" & eachData("datestring") & "'"
                                                            dataformat = dataformat & " data-doc='" & eachData("DocCode") & "'"
                                                            dataformat = dataformat & " data-slot='" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                            dataformat = dataformat & " data-Sch='" & eachData("ScheduleCode") & "'"
                                                            dataformat = dataformat & " data-mode='FS'"
                                                            dataformat = dataformat & " id='divSlot" & dSelDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dSelTime.ToString("HHmm", CultureInfo.InvariantCulture) & nCurTokenNo & nTotalDocCount & "'"
                                                            dataformat = dataformat & " data-token='" & nCurTokenNo & "'"
                                                            dataformat = dataformat & " data-serialno='" & nSerialNo & "'"
                                                            If Not IsDBNull(eachData("OPDC_CODE")) Then
                                                                dataformat = dataformat & " data-OPDCode='" & eachData("OPDC_CODE") & "'"
                                                            End If

                                                            ' With standby hidden, the placeholder has no
                                                            ' half-width classes and fills the column.
                                                            Dim sClass As String
                                                            If (ShowStandby <> "N") Then
                                                                sClass = "AppNewSlot gray WCPer Left50 W" & DocDisplayWidth
                                                            Else
                                                                sClass = "AppNewSlot gray WCPer"
                                                            End If

                                                            If ADC_Rights.Add = True Then
                                                                Dim newdate As DateTime
                                                                If Date.TryParseExact(dSelDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " " + dSelTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, newdate) Then
                                                                    If newdate >= Date.Now.AddDays(sAppGraceTime) Then
                                                                        sClass = sClass + " NewEvent"
                                                                        If ADC_NewReg.Add Then
                                                                            Dim check As DateTime = newdate
                                                                            If check.Date = Date.Now.Date.AddDays(sAppGraceTime) Then
                                                                                sClass = sClass + " NewRegistration"
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If

                                                            End If

                                                            sbCalenderTable.AppendLine("<div class='" & sClass & "'  " & dataformat & ">")
                                                            ' The regular placeholder shows the plain serial
                                                            ' without "/2".
                                                            sbCalenderTable.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & nSerialNo & "</span>")
                                                            If TimeFormatCAS.Equals("24") Then
                                                                sbCalenderTable.AppendLine("<span>" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span>")
                                                            Else
                                                                sbCalenderTable.AppendLine("<span>" & dSelTime.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span>")
                                                            End If
                                                            If Not IsDBNull(eachData("OPShort")) Then
                                                                Dim sOPShort As String = ""
                                                                Dim sOPDesc As String = ""
                                                                sOPShort = eachData("OPShort")
                                                                If Not IsDBNull(eachData("OPDescription")) Then
                                                                    sOPDesc = eachData("OPDescription")
                                                                End If

                                                                ' The first letter of the trimmed code is shown, as
                                                                ' on the other free slots.
                                                                sbCalenderTable.AppendLine("<span class='spnShortcode' title='" & sOPDesc & "'>" & sOPShort.Trim().Substring(0, 1) & "</span>")

                                                            End If
                                                            sbCalenderTable.AppendLine("</div>")
                                                            ' This clears the span before the standby booking
                                                            ' sets its own.
                                                            nAppDuration = 1
                                                        End If

                                                        ' Standby bookings keep their own last-drawn number,
                                                        ' so a regular and a standby booking with different
                                                        ' serials in the same slot do not suppress each
                                                        ' other.
                                                        If (LastSpSLNo <> drDoc("ApBk_SLNO")) Then

                                                            ' The standby span uses the same inclusive rule:
                                                            ' minutes divided by the slot length, plus one.
                                                            nAppDurtn = DateAndTime.DateDiff(DateInterval.Minute, CDate(drDoc("ApBk_AppFrom")), CDate(drDoc("ApBk_AppTo")),
                                                                                             Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                                            nAppDuration = (nAppDurtn / eachData("SlotDuation")) + 1

                                                            dataformat = "data-date='" & eachData("datestring") & "'"
                                                            dataformat = dataformat & " data-doc='" & eachData("DocCode") & "'"
                                                            dataformat = dataformat & " data-slot='" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                            dataformat = dataformat & " data-Sch='" & eachData("ScheduleCode") & "'"
                                                            ' "AS" marks a slot holding both kinds. "S" marks a
                                                            ' lone standby booking.
                                                            If (dr.Count > 1) Then
                                                                dataformat = dataformat & " data-mode='AS'"
                                                            Else
                                                                dataformat = dataformat & " data-mode='S'"
                                                            End If
                                                            ' Standby ids use the same offset token as the
                                                            ' standby placeholder. data-token comes from the
                                                            ' stored ApBk_AppToken, not the running counter.
                                                            dataformat = dataformat & " id='divSlot" & dSelDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dSelTime.ToString("HHmm", CultureInfo.InvariantCulture) & nCurTokenNo + 749 & nTotalDocCount & "'"
                                                            ' data-app, data-tooltip and data-Lh carry the same
                                                            ' values as on a regular booking.
                                                            dataformat = dataformat & " data-app='" & drDoc("ApBk_SLNO") & "'"
                                                            dataformat = dataformat & " data-tooltip='" & drDoc("ApBk_SLNO") & "'"
                                                            dataformat = dataformat & " data-Lh='" & drDoc("ApBk_LocalHospitalCode") & "'"
                                                            dataformat = dataformat & " data-token='" & drDoc("ApBk_AppToken") & "'"
                                                            dataformat = dataformat & " data-serialno='" & nSerialNo & "'"
                                                            ' As for regular bookings, a null remark or patient
                                                            ' number omits its attribute and a blank one writes
                                                            ' it empty.
                                                            If Not IsDBNull(drDoc("ApBk_AppRemarks")) Then
                                                                If Len(Trim(drDoc("ApBk_AppRemarks"))) > 0 Then
                                                                    dataformat = dataformat & " data-Remarks='" & HttpUtility.HtmlEncode(drDoc("ApBk_AppRemarks").ToString()) & "'"
                                                                Else
                                                                    dataformat = dataformat & " data-Remarks=''"
                                                                End If
                                                            End If

                                                            If Not IsDBNull(drDoc("ApBk_PtNo")) Then
                                                                If (Len(Trim(drDoc("ApBk_PtNo"))) > 0) Then
                                                                    dataformat = dataformat & " data-ptno='" & HttpUtility.HtmlEncode(drDoc("ApBk_PtNo").ToString()) & "'"
                                                                Else
                                                                    dataformat = dataformat & " data-ptno=''"
                                                                End If
                                                            End If


                                                            ' The standby tooltip carries only time, name, alias
                                                            ' and remarks. The regular one also carries the
                                                            ' patient number and address.
                                                            dataformat = dataformat & " title='" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & " - " &
                                                            HttpUtility.HtmlEncode(StrConv(drDoc("ApBk_PtName") & "", vbProperCase))
                                                            ' The NS alias is added to the title here, while the
                                                            ' visible text gets it again further down.
                                                            sTeleConsultMsg = ""
                                                            If Not IsDBNull(drDoc("NSC_Alias")) Then
                                                                dataformat = dataformat & " |[NS- " & HttpUtility.HtmlEncode(drDoc("NSC_Alias").ToString()) & "]"
                                                            End If

                                                            If Not IsDBNull(drDoc("ApBk_AppRemarks")) Then
                                                                If Len(Trim(drDoc("ApBk_AppRemarks"))) > 0 Then
                                                                    dataformat = dataformat & " [ " & HttpUtility.HtmlEncode(drDoc("ApBk_AppRemarks").ToString()) & " ]"
                                                                End If
                                                            End If
                                                            ' This closes the title attribute.
                                                            dataformat = dataformat & "' "
                                                            ' The height uses the same 25 px per slot formula as
                                                            ' regular bookings.
                                                            If nAppDuration > 1 Then
                                                                dataformat = dataformat & " style='height:" & (nHSlots * (nAppDuration)) - 2 & "px;'"
                                                            End If
                                                            ' With the standby column hidden, a standby booking
                                                            ' is not drawn at all, yet it still advances
                                                            ' nSerialNo and LastSpSLNo below.
                                                            If (ShowStandby <> "N") Then

                                                                ' Standby bookings always sit on the right half.
                                                                Dim sClass = "AppEditSlot appStandBy WCPer"
                                                                sClass = sClass + " Right50 W" & DocDisplayWidth
                                                                sTeleConsultMsg = ""

                                                                ' The arrived and cancel classes follow the same
                                                                ' rules as for regular bookings.
                                                                If drDoc("ApBk_AppArrivalMark") = "Y" Then
                                                                    sTeleConsultMsg = "<img src='img/Arrived.png' border='0'  class='Arrived' />"
                                                                    If IsDBNull(drDoc("ApBk_PtNo")) Or drDoc("ApBk_PtNo").ToString().Trim() = "" Then
                                                                        sClass = sClass & " NoCancel "
                                                                    ElseIf CancelVisit AndAlso Not drDoc("AppType") = "D" Then
                                                                        sClass = sClass & " NoCancel CancelVisit "
                                                                    End If
                                                                ElseIf drDoc("ApBk_AppConfirm") = "Y" Then
                                                                    sTeleConsultMsg = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                                End If
                                                                If drDoc("VSC_FOLLOWUP") = "Y" Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<img src='Img/followup.png' border='0'   class='FollowUP'  />"
                                                                End If

                                                                If drDoc("ADC_TELECONSULT") = "Y" Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                                End If
                                                                If drDoc("ADC_APPTYPE").ToString() = "P" Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<img src='Img/Phone.png' title='Phone Booking' border='0'   class='PhoneBook' />"
                                                                End If
                                                                If drDoc("ADC_CONSULTFEE") = "Y" Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<img src='Img/FullRefund.png' border='0'   style='margin-top: 5px;float:left;' class='FeeCollected' />"
                                                                End If

                                                                If (IsDBNull(drDoc("ApBk_PtNo"))) Or drDoc("ApBk_PtNo").ToString().Trim() = "" Then
                                                                    ' The new-patient icon here also carries the
                                                                    ' Confirmed class, unlike the regular one.
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<img src='img/add_fd.png' border='0'    class='Confirmed NewPatient' />"
                                                                End If

                                                                If Not IsDBNull(drDoc("pttype")) Then
                                                                    If drDoc("pttype") = "VI" Then
                                                                        sTeleConsultMsg = sTeleConsultMsg & "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVip' />"
                                                                    ElseIf drDoc("pttype") = "VV" Then
                                                                        sTeleConsultMsg = sTeleConsultMsg & "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                                    End If
                                                                End If
                                                                If Not IsDBNull(drDoc("APBK_APPFROMMODULE")) Then
                                                                    If drDoc("APBK_APPFROMMODULE") = "WP" Then

                                                                    ElseIf drDoc("APBK_APPFROMMODULE") = "PP" Then
                                                                        sTeleConsultMsg = sTeleConsultMsg & " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                                    ElseIf drDoc("APBK_APPFROMMODULE") = "MM" Then
                                                                        sTeleConsultMsg = sTeleConsultMsg & " <div title='Appointment from Manorama' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                                    End If

                                                                End If
                                                                If TimeFormatCAS.Equals("24") Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<span class='AppTime'>" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - "
                                                                Else
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<span class='AppTime'>" & dSelTime.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - "
                                                                End If
                                                                ' Standby text shows no patient number or address,
                                                                ' only time, name, alias and shortened remarks.
                                                                sTeleConsultMsg = sTeleConsultMsg & HttpUtility.HtmlEncode(StrConv(drDoc("ApBk_PtName") & "", vbProperCase))

                                                                If Not IsDBNull(drDoc("NSC_Alias")) Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & " |[NS- " & HttpUtility.HtmlEncode(drDoc("NSC_Alias").ToString()) & "]"
                                                                End If
                                                                ' As on regular bookings, remarks over 27 characters
                                                                ' are cut, and NoButtons needs non-blank remarks
                                                                ' with AppType "D".
                                                                If Not IsDBNull(drDoc("ApBk_AppRemarks")) Then
                                                                    If Len(Trim(drDoc("ApBk_AppRemarks"))) > 0 Then
                                                                        If Len(drDoc("ApBk_AppRemarks")) > 27 Then
                                                                            sTeleConsultMsg = sTeleConsultMsg & " [ " & HttpUtility.HtmlEncode(Left(drDoc("ApBk_AppRemarks").ToString(), 27)) & "... ]"
                                                                        Else
                                                                            sTeleConsultMsg = sTeleConsultMsg & " [ " & HttpUtility.HtmlEncode(drDoc("ApBk_AppRemarks").ToString()) & " ]"
                                                                        End If

                                                                        If drDoc("AppType") = "D" Then
                                                                            sClass = sClass + " NoButtons"

                                                                        End If
                                                                    End If
                                                                End If
                                                                ' The slot-count label works as on regular bookings:
                                                                ' span slots, with minutes counted at both ends.
                                                                If (nAppDuration > 1) Then
                                                                    sTeleConsultMsg = sTeleConsultMsg & "<br/><span class='AppSlotStatus'>" & nAppDuration & " Slots [" & nAppDurtn + eachData("SlotDuation") & " Minutes]</span>"
                                                                End If

                                                                ' The EditEvent, NewVisitEdit and NewRegistration
                                                                ' rules match the regular booking branch, including
                                                                ' the test on a null APBK_PTNO.
                                                                If drDoc("ApBk_AppArrivalMark") = "N" Then

                                                                    If ADC_Rights.Edit = True Then
                                                                        Dim newdate As DateTime
                                                                        If Date.TryParseExact(dSelDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " " + dSelTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, newdate) Then
                                                                            If newdate >= Date.Now.AddDays(sAppGraceTime) Then sClass = sClass + " EditEvent"
                                                                        End If

                                                                    End If

                                                                    If Not IsDBNull(drDoc("APBK_PTNO")) Then
                                                                        If ADC_RegVisit.Edit = True Then
                                                                            If dSelDate = Date.Now.Date.AddDays(sAppGraceTime) Then

                                                                                sClass = sClass + " NewVisitEdit"

                                                                            End If
                                                                        End If
                                                                    Else
                                                                        If ADC_NewReg.Add Then
                                                                            If dSelDate = Date.Now.Date.AddDays(sAppGraceTime) Then

                                                                                sClass = sClass + " NewRegistration"

                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If

                                                                ' The div is written only when the standby column is
                                                                ' shown.
                                                                sbCalenderTable.AppendLine("<div class='" & sClass & "' " & dataformat & ">" & sTeleConsultMsg & "</div>")
                                                            End If
                                                        End If
                                                        nSerialNo = nSerialNo + 1
                                                        LastSpSLNo = drDoc("ApBk_SLNO")

                                                    End If
                                                Next
                                                ' Resetting to one means a booking moves the cursor
                                                ' by a single slot, even when the booking spans
                                                ' several. The later slots it covers match the same
                                                ' booking again through the numeric range test. The
                                                ' LastSLNo and LastSpSLNo checks stop it being drawn
                                                ' twice, and the tall div set by the style height
                                                ' covers those rows visually.
                                                nAppDuration = 1
                                            Else
                                                ' A slot with no booking, leave, block or break is
                                                ' drawn as free with mode "F". For example, an empty
                                                ' 09:00 to 09:30 schedule at 15 minutes gives three
                                                ' such slots with tokens 2, 3 and 4 and serials 1, 2
                                                ' and 3.
                                                dataformat = "data-date='" & eachData("datestring") & "'"
                                                dataformat = dataformat & " data-doc='" & eachData("DocCode") & "'"
                                                dataformat = dataformat & " data-slot='" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                dataformat = dataformat & " data-Sch='" & eachData("ScheduleCode") & "'"
                                                dataformat = dataformat & " data-mode='F'"
                                                ' The id uses the running token and the doctor
                                                ' position, the same pattern as the other slot ids.
                                                dataformat = dataformat & " id='divSlot" & dSelDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dSelTime.ToString("HHmm", CultureInfo.InvariantCulture) & nCurTokenNo & nTotalDocCount & "'"
                                                dataformat = dataformat & " data-token='" & nCurTokenNo & "'"
                                                dataformat = dataformat & " data-serialno='" & nSerialNo & "'"
                                                If Not IsDBNull(eachData("OPDC_CODE")) Then
                                                    dataformat = dataformat & " data-OPDCode='" & eachData("OPDC_CODE") & "'"
                                                End If
                                                ' A free slot fills the column width, with no
                                                ' half-width classes.
                                                Dim sClass = "AppNewSlot gray WCPer "
                                                ' NewEvent needs the Add right and a slot start no
                                                ' earlier than now plus the grace days.
                                                ' NewRegistration also needs the slot to fall on
                                                ' exactly today plus the grace days.
                                                If ADC_Rights.Add = True Then
                                                    Dim newdate As DateTime
                                                    If Date.TryParseExact(dSelDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " " + dSelTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, newdate) Then
                                                        If newdate >= Date.Now.AddDays(sAppGraceTime) Then
                                                            sClass = sClass + " NewEvent"
                                                            If ADC_NewReg.Add Then
                                                                Dim check As DateTime = newdate
                                                                If check.Date = Date.Now.Date.AddDays(sAppGraceTime) Then
                                                                    sClass = sClass + " NewRegistration"
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                End If
                                                sbCalenderTable.AppendLine("<div class='" & sClass & "'  " & dataformat & ">")
                                                ' The serial shown is the running per-doctor count,
                                                ' which booked, blocked and empty slots advance and
                                                ' breaks and leave do not.
                                                sbCalenderTable.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & nSerialNo & "</span>")
                                                If TimeFormatCAS.Equals("24") Then
                                                    sbCalenderTable.AppendLine("<span>" & dSelTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span>")
                                                Else
                                                    sbCalenderTable.AppendLine("<span>" & dSelTime.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span>")
                                                End If
                                                ' The short-code letter and its title come from the
                                                ' schedule row.
                                                If Not IsDBNull(eachData("OPShort")) Then
                                                    Dim sOPShort As String = ""
                                                    Dim sOPDesc As String = ""
                                                    sOPShort = eachData("OPShort")
                                                    If Not IsDBNull(eachData("OPDescription")) Then
                                                        sOPDesc = eachData("OPDescription")
                                                    End If

                                                    sbCalenderTable.AppendLine("<span class='spnShortcode' title='" & sOPDesc & "'>" & sOPShort.Trim().Substring(0, 1) & "</span>")

                                                End If
                                                sbCalenderTable.AppendLine("</div>")
                                                ' An empty slot always moves the cursor by one slot
                                                ' and the serial by one.
                                                nAppDuration = 1
                                                nSerialNo = nSerialNo + 1
                                            End If
                                        End If
                                    End If
                                    ' A break shorter than half a slot gives a duration that
                                    ' rounds to 0, for example 5 / 15 = 0.33 rounds to 0. Without
                                    ' this reset, the AddMinutes below would add nothing and the
                                    ' While loop would never end.
                                    If (nAppDuration = 0) Then
                                        nAppDuration = 1
                                    End If
                                    ' This is the only place the slot cursor moves. SlotDuation
                                    ' must be positive or the loop cannot reach ToTime. Leave,
                                    ' blocks and breaks keep their multi-slot nAppDuration here,
                                    ' so the slots they cover are skipped.
                                    dSelTime = dSelTime.AddMinutes(eachData("SlotDuation") * nAppDuration)
                                End While
                                ' A 10 px gray bar separates the schedule blocks of one doctor and
                                ' also follows the last one.
                                sbCalenderTable.AppendLine("<div class='WCPer' style='height: 10px;float: left;background-color: gray;width: 100%;'>&nbsp;</div>")
                            Next
                            ' This case arises when the doctor list came from the code list and
                            ' this doctor has no schedule row for the day.
                            If Not bIsSchDoctors Then
                                ' This panel sits inside the doctor's column, below its header.
                                sbCalenderTable.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%' id='Doc01Div'>")
                                sbCalenderTable.AppendLine("No Schedule")
                                sbCalenderTable.AppendLine("    </div>")
                            End If
                            bIsSchDoctors = False
                            ' These close the DocDiv and the divDocOuter opened for this doctor.
                            sbCalenderTable.AppendLine("    </div>")
                            sbCalenderTable.AppendLine("</div>")
                        End If

                    Next
                End If
            End If
            ' The summary receives the booking table for every requested doctor, not only those on
            ' the current page.
            sbCalenderTable.AppendLine(FillAppSummary(dtApp, dSelDate, dSelDate, sDoctors))
            ' The client reads the current zero-based page index back from this field.
            sbCalenderTable.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            ' This holds the last zero-based page index, not a count. For example, 10 doctors at 7
            ' per page gives Ceiling(1.43) - 1 = 1. With no doctors it is -1.
            sbCalenderTable.AppendLine("<input type='hidden' id='txtPageCount' value='" & Math.Ceiling((nRowCount / nDisplayCount)) - 1 & "'/>")
            ' The date actually shown is echoed back, so an empty or unparseable input comes back
            ' as today.
            sbCalenderTable.AppendLine("<input type='hidden' id='txtCurDate' value='" & dSelDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'/>")
            sbCalenderTable.AppendLine("</div>")

            ' Nothing is written until the whole board is built, so a failure part way through
            ' never sends half a board.
            Response.Write(sbCalenderTable.ToString())
        Catch ex As Exception
            ' The log records the method name and the raw request URL along with the exception.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Only this fixed message reaches the client. The details go to the log.
            Response.Write("Failed to Display Appointment Slots.")
        End Try
    End Sub


#End Region


End Class
