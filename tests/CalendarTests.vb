Imports System.Text.RegularExpressions

''' <summary>
''' The appointment calendar views (AppDayView, AppWeekView, AppMonthView): the slot views when
''' HOSPITAL_SETTINGS.AppointmentMode is 0, the token views otherwise.
''' Dr A-D1 consults 09:00-10:00 in 15-minute slots (break 09:30-09:45) and gives 5 tokens in
''' session A-CS1; on Tue 04/03/2031 slot 09:15 is booked, 09:45 blocked, token 3 booked and
''' tokens 4-5 blocked; on Wed 05/03 he is on leave; Thu 06/03 is a hospital holiday; he does
''' not consult on Saturdays.
''' </summary>
<Collection("App")>
Public Class CalendarTests

    ''' <summary>
    ''' The shared fixture for the "App" collection; each test sends its SQL and its signed-in
    ''' requests through it.
    ''' </summary>
    Private ReadOnly app As AppFixture
    ''' <summary>
    ''' Shared, so the rows below go in once for the whole run even though xUnit builds a new
    ''' instance for each test. It is read and set only under the SyncLock.
    ''' </summary>
    Private Shared seeded As Boolean = False
    Private Const Ho As String = "A-H1"

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
        ' Locks on the type object because the flag it guards is Shared. Two constructors running
        ' at once cannot both see False and insert the rows twice.
        SyncLock GetType(CalendarTests)
            ' Returning inside SyncLock still releases the lock, so later tests skip seeding and
            ' reuse the rows.
            If seeded Then Return
            app.Sql("INSERT INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('A-SP1', 'CARDIOLOGY', 'A-DP1')")
            app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('A-D1', 'JOHN SMITH', 'A-SP1'), ('A-D2', 'ANNA BELL', 'A-SP1')")
            app.Sql("INSERT INTO DOCTOR_SCHEDULE (SCH_CODE, DO_CODE, MH_CODE, SCH_TITLE, SCH_DAYS, SCH_FROMTIME, SCH_TOTIME, SCH_SLOTDURATION, SCH_BREAKSTART, SCH_BREAKEND)" &
                    " VALUES ('A-S1', 'A-D1', @p0, 'Morning OP', '', '2000-01-01 09:00', '2000-01-01 10:00', 15, '2000-01-01 09:30', '2000-01-01 09:45')", Ho)
            app.Sql("INSERT INTO CLINIC_SESSION (CS_CODE, CSC_DESC, CSN_STIME, CSN_ETIME) VALUES ('A-CS1', 'MORNING', '2000-01-01 09:00', '2000-01-01 10:00')")
            ' SSN_DURATION is the minutes per token. The token test expects token 3 at 09:20 AM:
            ' the session starts at 09:00, so 09:00 + (3 - 1) × 10 = 09:20.
            app.Sql("INSERT INTO DOCTOR_SESSION (DO_CODE, CS_CODE, MH_CODE, SSN_ADVBOOK, SSN_ADVSTART, SSN_DURATION) VALUES ('A-D1', 'A-CS1', @p0, 5, 2, 10)", Ho)
            ' DOC_NONCON 'SAT' is what keeps A-D1 off the Saturday day view in
            ' NonConsultingDayLeavesTheDoctorOut.
            app.Sql("INSERT INTO VW_DOCTOR (DO_CODE, MH_CODE, DOC_NONCON, DOC_SHOWSTANDBYAPP) VALUES ('A-D1', @p0, 'SAT', 'Y')", Ho)
            ' A slot booking gives a time (from and to both 09:15) but no session or token. Its
            ' APBK_SLNO 1 comes back as data-app='1' in the day view.
            app.Sql("INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_APPFROM, APBK_APPTO, APBK_PTNO, APBK_PTNAME, APBK_PTADDRESS)" &
                    " VALUES (1, @p0, 'A-D1', '2031-03-04', '2031-03-04 09:15', '2031-03-04 09:15', 'A-P1', 'MARY JONES', 'MAIN STREET')", Ho)
            ' A token booking gives a session and token number instead of times. It appears only
            ' in the token views, as "3 - Peter Pan".
            app.Sql("INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_SESSIONCODE, APBK_APPTOKEN, APBK_PTNAME)" &
                    " VALUES (2, @p0, 'A-D1', '2031-03-04', 'A-CS1', 3, 'PETER PAN')", Ho)
            ' Slot block 901 covers the single slot 09:45. Its number is checked as data-app='901'
            ' and its remark as the text shown in that slot.
            app.Sql("INSERT INTO APP_BLOCK (APBLK_NO, AB_HOSPITALCODE, AB_DOCTORCODE, AB_DATE, AB_APPFROM, AB_APPTO, AB_BLOCKREMARKS)" &
                    " VALUES (901, @p0, 'A-D1', '2031-03-04', '2031-03-04 09:45', '2031-03-04 09:45', 'MEETING')", Ho)
            ' Token block 902 covers tokens 4 to 5 of A-CS1. It is shown as the range "4 - 5" with
            ' remark LUNCH.
            app.Sql("INSERT INTO APP_BLOCK (APBLK_NO, AB_HOSPITALCODE, AB_DOCTORCODE, AB_DATE, AB_SESSIONCODE, APN_FROMTOKEN, APN_TOTOKEN, AB_BLOCKREMARKS)" &
                    " VALUES (902, @p0, 'A-D1', '2031-03-04', 'A-CS1', 4, 5, 'LUNCH')", Ho)
            app.Sql("INSERT INTO DOCLEAVE (DO_CODE, DO_DATE, DOC_MHCODE, CS_CODE, DOC_REMARKS) VALUES ('A-D1', '2031-03-05', @p0, 'A-CS1', 'CONFERENCE')", Ho)
            app.Sql("INSERT INTO HOSPITAL_HOLIDAY (MH_CODE, HOD_DATE, HOC_DESC) VALUES (@p0, '2031-03-06', 'FOUNDERS DAY')", Ho)
            ' Grants add, edit and delete on both appointment screens to A-U1 only. A-U2 gets no
            ' rows, which UserWithoutRightsGetsNoActions relies on.
            For Each screen As String In New String() {"APPOINTMENT ENTRY", "APPOINTMENT SLOT BLOCKING"}
                app.Sql("INSERT INTO USER_RIGHTS (USER_CODE, MODULE_CODE, SCREEN_NAME, MH_CODE, UR_ADD, UR_EDIT, UR_DELETE) VALUES ('A-U1', 'WP', @p0, @p1, 'Y', 'Y', 'Y')", screen, Ho)
            Next
            ' Set only after every insert has run, so an exception part-way leaves the flag False.
            seeded = True
        End SyncLock
    End Sub

    ''' <summary>Asks under the appointment mode, restoring the slot mode after.</summary>
    Private Function AskInMode(ByVal mode As Integer, ByVal reqType As String, ByVal query As String, Optional ByVal user As String = "A-U1") As String
        ' The mode lives in HOSPITAL_SETTINGS and so affects every request. Tests in one xUnit
        ' collection do not run in parallel, so the switch cannot leak into a concurrent test.
        app.Sql("UPDATE HOSPITAL_SETTINGS SET AppointmentMode = @p0", mode)
        Try
            ' Signs in as the given user, at hospital Ho, with doctor A-D1.
            Using client = app.SignedInClient(user, Ho, "A-D1")
                Return app.Ask(client, reqType, query)
            End Using
        Finally
            ' Finally puts the mode back to slots even when Ask throws. Every test therefore
            ' starts from AppointmentMode 0.
            app.Sql("UPDATE HOSPITAL_SETTINGS SET AppointmentMode = 0")
        End Try
    End Function

    ''' <summary>
    ''' The date is dd/MM/yyyy, URL-encoded (04%2F03%2F2031 is 04/03/2031). Other tests reach other
    ''' days by replacing "04%2F03", e.g. with "05%2F03" for the leave day.
    ''' </summary>
    Private Const DayQuery As String = "Hospital=A-H1&Date=04%2F03%2F2031&Doctors=A-D1&Page=0&DispCount=7&ScheduledDoctors=true"

    ''' <summary>
    ''' Each row gives a mode, view, query and two fragments. Mode 0 rows check the 09:15 slot
    ''' booking, and mode 1 rows check token 3 and the MORNING session header.
    ''' </summary>
    <Theory>
    <InlineData(0, "AppDayView", DayQuery, "data-slot='09:15' data-Sch='A-S1' data-mode='A' data-app='1'", "<span class='AppTime'>09:15 AM</span> - <span class='Apptno' style='font-weight:bold;'>A-P1</span> - Mary Jones")>
    <InlineData(0, "AppWeekView", "Hospital=A-H1&Date=04%2F03%2F2031&Doctors=A-D1&Page=0", "<div  class='DoctorHead'>Tuesday, 04 Mar 2031</div>", "<span class='AppTime'>09:15 AM</span> - Mary Jones")>
    <InlineData(0, "AppMonthView", "Date=04%2F03%2F2031&Doctors=A-D1&Page=0", "<span class='CalMonth'>March 2031 </span>", "data-date='04/03/2031' title='Appointments Count'>" & vbCrLf & "2")>
    <InlineData(1, "AppDayView", DayQuery, "<div class='WCPer green' style='float:left;' title='MORNING'>MORNING</div>", "<span class='AppTime'>3</span> - Peter Pan(09:20 AM)")>
    <InlineData(1, "AppWeekView", "Hospital=A-H1&Date=04%2F03%2F2031&Doctors=A-D1&Page=0", "<div  class='DoctorHead'>Tuesday, 04 Mar 2031</div>", "<span class='AppTime'>3</span> - Peter Pan(09:20 AM)")>
    <InlineData(1, "AppMonthView", "Date=04%2F03%2F2031&Doctors=A-D1&Page=0", "<span class='CalMonth'>March 2031 </span>", "data-date='04/03/2031'  title='Free Slots Count' >" & vbCrLf & "3")>
    Public Sub ViewShowsTheDoctorsBookings(ByVal mode As Integer, ByVal reqType As String, ByVal query As String, ByVal expected1 As String, ByVal expected2 As String)
        ' First turns CRLF into LF, then every LF into CRLF, so the answer ends with CRLF
        ' throughout. "a\r\nb\nc" becomes "a\r\nb\r\nc", matching the vbCrLf in the month-view
        ' fragments.
        Dim answer As String = AskInMode(mode, reqType, query).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        Assert.Contains(expected1, answer)
        Assert.Contains(expected2, answer)
        ' Every view and mode echoes the selected doctors in this hidden field.
        Assert.Contains("<input type='hidden' id='txtSelectedDoctors' value='A-D1'>", answer)
    End Sub

    <Fact>
    Public Sub BlockedSlotShowsItsRemarksAndUnblockForTheBlockingRight()
        Dim slot As String = AskInMode(0, "AppDayView", DayQuery)
        Assert.Contains("data-mode='B' data-app='901'", slot)
        Assert.Contains("class='appblock WCPer  UnBlockEvent'><span class='AppTime'>09:45 AM</span> - MEETING", slot)
        Dim token As String = AskInMode(1, "AppDayView", DayQuery)
        Assert.Contains("data-mode='B' data-app='902'", token)
        Assert.Contains("class='appblock WCPer  UnBlockEvent'><span class='AppTime'>4 - 5</span> - LUNCH</div>", token)
    End Sub

    <Fact>
    Public Sub DoctorOnLeaveShowsLeaveInsteadOfSlots()
        ' Wednesday 05/03 is the leave day. No NewEvent means no slot was offered for booking.
        Dim slot As String = AskInMode(0, "AppDayView", DayQuery.Replace("04%2F03", "05%2F03"))
        Assert.Contains(">Doctor on Leave</div>", slot)
        Assert.DoesNotContain("NewEvent", slot)
        Dim month As String = AskInMode(1, "AppMonthView", "Date=04%2F03%2F2031&Doctors=A-D1&Page=0")
        ' The month view is asked in token mode. The pattern allows any further attributes and
        ' whitespace between the leave cell's title and its "Leave" text.
        Assert.Matches("data-date='05/03/2031'  title='Doctor Leave '[^>]*>\s*Leave", month)
    End Sub

    <Fact>
    Public Sub HospitalHolidayShowsTheHolidayInsteadOfTheDoctors()
        ' Thursday 06/03 is the hospital holiday. With no DoctorHead, no doctor column is drawn at
        ' all.
        Dim day As String = AskInMode(0, "AppDayView", DayQuery.Replace("04%2F03", "06%2F03"))
        Assert.Contains("Hospital Holiday", day)
        Assert.Contains("> FOUNDERS DAY </div>", day)
        Assert.DoesNotContain("DoctorHead", day)
    End Sub

    <Fact>
    Public Sub NonConsultingDayLeavesTheDoctorOut()
        ' Tuesday 04/03/2031 puts Saturday on 08/03 and Friday on 07/03. Only the Saturday matches
        ' A-D1's non-consulting day.
        Dim saturday As String = AskInMode(1, "AppDayView", DayQuery.Replace("04%2F03", "08%2F03"))
        Assert.DoesNotContain("data-doc='A-D1'", saturday)
        Dim friday As String = AskInMode(1, "AppDayView", DayQuery.Replace("04%2F03", "07%2F03"))
        Assert.Contains("class='DoctorHead' data-doc='A-D1'", friday)
    End Sub

    <Fact>
    Public Sub PageAndDispCountChooseTheDoctorsShown()
        ' Lists two doctors (comma encoded as %2C) with one per page. ScheduledDoctors=false keeps
        ' A-D2, who has no schedule. The page number is appended by the two calls below.
        Dim query As String = "Hospital=A-H1&Date=04%2F03%2F2031&Doctors=A-D1%2CA-D2&DispCount=1&ScheduledDoctors=false&Page="
        ' Page 0 holds A-D2, shown with "No Schedule", although A-D1 comes first in the query.
        Dim first As String = AskInMode(0, "AppDayView", query & "0")
        Assert.Contains("data-doc='A-D2' >Dr. Anna Bell (Cardiology)</div>", first)
        Assert.Contains("No Schedule", first)
        Assert.DoesNotContain("data-doc='A-D1'", first)
        ' Page 1 holds A-D1 and nothing of A-D2.
        Dim second As String = AskInMode(0, "AppDayView", query & "1")
        Assert.Contains("data-doc='A-D1' >Dr. John Smith (Cardiology)</div>", second)
        Assert.DoesNotContain("data-doc='A-D2'", second)
        Assert.Contains("<input type='hidden' id='txtPageCount' value='1'/>", second)
    End Sub

    <Fact>
    Public Sub UnreadableDateShowsToday()
        ' Month 31 cannot be read, so the view falls back to today. The expected value is
        ' formatted in the invariant culture, so the test runs the same under any machine culture.
        Dim answer As String = AskInMode(0, "AppDayView", "Hospital=A-H1&Date=31%2F31%2F31&Doctors=A-D1&Page=0&DispCount=7&ScheduledDoctors=true")
        Assert.Contains("<input type='hidden' id='txtCurDate' value='" & Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "'/>", answer)
    End Sub

    <Fact>
    Public Sub UserWithoutRightsGetsNoActions()
        ' The same day for A-U1, who holds the seeded rights, and for A-U2, who holds none.
        ' Bookings still render for A-U2, but the new, edit and unblock actions are left out.
        Dim withRights As String = AskInMode(0, "AppDayView", DayQuery)
        Assert.Contains("NewEvent", withRights)
        Assert.Contains("EditEvent", withRights)
        Dim without As String = AskInMode(0, "AppDayView", DayQuery, "A-U2")
        Assert.Contains("Mary Jones", without)
        Assert.DoesNotContain("NewEvent", without)
        Assert.DoesNotContain("EditEvent", without)
        Assert.DoesNotContain("UnBlockEvent", without)
    End Sub

End Class
