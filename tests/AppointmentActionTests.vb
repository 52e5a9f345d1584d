Imports System.Globalization

''' <summary>Appointment actions and information: booking details, copies and moves, look-ups.</summary>
<Collection("App")>
Public Class AppointmentActionTests

    ''' <summary>
    ''' Shared fixture of the "App" collection; every SQL statement and HTTP request in these tests
    ''' goes through it, so rows written by one test stay visible to the others that share it.
    ''' </summary>
    Private ReadOnly app As AppFixture

    ''' <summary>
    ''' Runs before every test. INSERT IGNORE lets the seed rows be written again on each
    ''' construction without a duplicate-key failure, while the rows that individual tests insert
    ''' use distinct serials and codes so they never collide.
    ''' </summary>
    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
        ' The doctor, user and clinic that the rows below name.
        app.Sql("INSERT IGNORE INTO DEPARTMENT (DP_CODE, DPC_DESC) VALUES ('B-DP1', 'Heart Care')")
        app.Sql("INSERT IGNORE INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('B-SP1', 'Cardiology', 'B-DP1')")
        ' Only the first doctor gets a consultation type; the second is used as the other doctor
        ' that bookings are copied or moved to.
        app.Sql("INSERT IGNORE INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_CONSTYPE) VALUES ('B-D1', 'BINA RAO', 'B-SP1', 'GEN')")
        app.Sql("INSERT IGNORE INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('B-D2', 'BALU MENON', 'B-SP1')")
        app.Sql("INSERT IGNORE INTO USERS (US_CODE, USC_NAME) VALUES ('B-U1', 'Front Desk B')")
        app.Sql("INSERT IGNORE INTO MULTI_HOSPITAL (MH_CODE, MHC_NAME, MHC_ALIAS) VALUES ('B-H1', 'Bay Clinic', 'BAY')")
        ' Links the first doctor to clinic B-H1; the doctor look-ups only list doctors linked to
        ' the signed-in clinic (see the test that uses a doctor of another clinic).
        app.Sql("INSERT IGNORE INTO VW_DOCTOR (DO_CODE, MH_CODE) VALUES ('B-D1', 'B-H1')")
        ' Schedule B-S1 has 15-minute slots, which is why slot-mode bookings show an end 15
        ' minutes after their start. Its OPD code B-OP1 is what a booking made from a pending
        ' request inherits.
        app.Sql("INSERT IGNORE INTO DOCTOR_SCHEDULE (SCH_CODE, DO_CODE, MH_CODE, SCH_FROMTIME, SCH_TOTIME, SCH_SLOTDURATION, OPDC_CODE) VALUES ('B-S1', 'B-D1', 'B-H1', '2000-01-01 09:00', '2000-01-01 13:00', 15, 'B-OP1')")
    End Sub

    ''' <summary>
    ''' Every request in this file runs as the seeded user, clinic and doctor; callers dispose the
    ''' client through Using.
    ''' </summary>
    Private Function SignIn() As HttpClient
        Return app.SignedInClient("B-U1", "B-H1", "B-D1")
    End Function

    ''' <summary>
    ''' Builds a query string from alternating name and value arguments, escaping only the values.
    ''' For example, ("A", "1 2", "B", "x") gives "A=1%202&amp;B=x". An odd number of arguments
    ''' makes pairs(i + 1) run past the end and throw.
    ''' </summary>
    Private Shared Function Q(ByVal ParamArray pairs() As String) As String
        Dim parts As New List(Of String)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            parts.Add(pairs(i) & "=" & Uri.EscapeDataString(pairs(i + 1)))
        Next
        Return String.Join("&", parts)
    End Function

    ''' <summary>A booking of APPOINTMENT at clinic B-H1 (slot mode: from time only).</summary>
    Private Sub Book(ByVal nSlno As Integer, ByVal sDoctor As String, ByVal sDate As String, ByVal sFrom As String, ByVal sPtNo As String, ByVal sPtName As String)
        ' APBK_APPFROM and APBK_APPTO both receive @p3, the date joined to the start time, so the
        ' stored end equals the start. The info view therefore takes the shown end from the
        ' schedule's slot length. The address, mobile, user and creation time are fixed so the
        ' info tests can assert on them exactly.
        app.Sql("INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_APPHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_APPFROM, APBK_APPTO, APBK_SCHEDULESERIAL, " &
                "APBK_PTNO, APBK_PTNAME, APBK_PTADDRESS, APBK_PTMOBILE, APBK_PTEMAIL, APBK_USERCODE, APBK_APPCREATEDON) VALUES (@p0, 'B-H1', 'B-H1', @p1, @p2, @p3, @p3, 'B-S1', @p4, @p5, '12 Lake Road', '0501234567', 'pt@example.com', 'B-U1', '2029-12-01 10:20')",
                nSlno, sDoctor, sDate, sDate & " " & sFrom, sPtNo, sPtName)
    End Sub

    Private Function Info(ByVal client As HttpClient, ByVal nSlno As Integer) As String
        ' Passes schedule B-S1, which the slot-mode end time depends on; the other booking kinds
        ' below pass an empty schedule instead.
        Return app.Ask(client, "AppointmentInfo", Q("AppSerial", nSlno.ToString(), "AppLhCode", "B-H1", "Schedule", "B-S1"))
    End Function

    ' ---- look-ups ----

    <Theory>
    <InlineData("INSERT INTO NURSING_STATION (NS_CODE, NSC_DESC, OU_CODE) VALUES ('B-NS1', 'Bwing North Ward', 'B-OU1')", "NS-GetNursingStation", "Word=north", "SetNSValues('Bwing North Ward','B-NS1','B-OU1');")>
    <InlineData("INSERT INTO TPA (TP_CODE, TPA_NAME) VALUES ('B-TP1', 'Bright Health TPA')", "IN-GetTPAList", "Word=bright", "SetTPAScheme('Bright Health TPA','B-TP1');")>
    <InlineData("INSERT INTO INSURANCE (IN_CODE, INC_DESC, TP_CODE) VALUES ('B-IN1', 'Blue Shield Cover', 'B-TP9'), ('B-IN2', 'Blue Shield Other', 'B-TP8')", "IN-GetInsurance", "Word=shield&TpaCode=B-TP9", "SetInsurance('Blue Shield Cover','B-IN1');")>
    <InlineData("INSERT INTO ROOM_CATEGORY (RC_CODE, RCC_DESC, MH_CODE) VALUES ('B-RC1', 'Bdeluxe Category', 'B-H1'); INSERT INTO ROOM_TYPE (RT_CODE, RTC_DESC, RC_CODE, RTC_ICU, RMC_COMMONOCCUPTYPE, MH_CODE) VALUES ('B-RT1', 'Bsuite Room', 'B-RC1', 'Y', 'S', 'B-H1')", "NS-RoomTypeSearch", "Seach_Data=bsuite", "<td data-RtypeICU='Y' data-COMMONOCCUPTYPE='S' data-Rtypecode='B-RT1' data-RCatcode='B-RC1'>Bsuite Room</td><td>Bdeluxe Category</td>")>
    <InlineData("INSERT INTO ROOM_CATEGORY (RC_CODE, RCC_DESC, MH_CODE) VALUES ('B-RC2', 'Bgeneral Ward', 'B-H1')", "NS-RoomCategorySearch", "Seach_Data=bgeneral&Word=bgeneral", "InsertRoomCategory('Bgeneral Ward','B-RC2');")>
    <InlineData("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DOC_NOTINAPPOIMENT) VALUES ('B-D3', 'BINA HIDDEN', 'Y'); INSERT INTO VW_DOCTOR (DO_CODE, MH_CODE) VALUES ('B-D3', 'B-H1')", "AppointmentDoctors", "sWord=bina", "InsertDoctor('BINA RAO','B-D1');")>
    <InlineData("INSERT INTO LASER_TREATMENT (LT_CODE, LT_DESC, DP_CODE) VALUES ('B-LT1', 'BUPPER LIP', 'B-DP1'), ('B-LT2', 'BUPPER ARM', 'B-DPX')", "EMR-TreatmentArea", "Word=bupper&DoCode=B-D1", "<li><a href=""javascript:InsertTreatment('Bupper Lip','B-LT1');"">")>
    <InlineData("INSERT INTO LASER_SIDEEFFECT (LS_CODE, LS_DESC, DP_CODE) VALUES ('B-LS1', 'BREDNESS', 'B-DP1')", "EMR-SideEffects", "Word=bredn&DoCode=B-D1", "<li><a href=""javascript:InsertSideEffects('Bredness','B-LS1');"">")>
    <InlineData("INSERT INTO OBSERVATION_NOTES (ONN_SLNO, ONC_OBSERNOTES) VALUES ('B-ON1', 'Patient calm, resting')", "CA-LoadObservationNotes", "ONNSLNO=B-ON1", "Patient calm, resting")>
    Public Sub LookUpAnswersTheMatchingRows(ByVal setupSql As String, ByVal reqType As String, ByVal query As String, ByVal expected As String)
        ' Each row seeds its own data first, then sends one request; the expected text is matched
        ' as a substring. Several rows also seed a non-matching row: another TPA, another
        ' department or a doctor flagged out of appointments. Rows only prove that the wanted
        ' match appears; exclusion is checked in the tests that follow.
        app.Sql(setupSql)
        Using client = SignIn()
            Dim answer As String = app.Ask(client, reqType, query)
            ' Contains rather than Equal, because other rows containing the same word may also be
            ' listed. The EMR rows expect the description in title case, although it is stored in
            ' capitals.
            Assert.Contains(expected, answer)
        End Using
    End Sub

    <Fact>
    Public Sub InsuranceOfAnotherTpaIsLeftOut()
        ' Both insurances contain the search word, so the TPA code is the only thing that can
        ' separate them.
        app.Sql("INSERT INTO INSURANCE (IN_CODE, INC_DESC, TP_CODE) VALUES ('B-IN3', 'Bgreen Care', 'B-TP7'), ('B-IN4', 'Bgreen Life', 'B-TP6')")
        Using client = SignIn()
            Dim answer As String = app.Ask(client, "IN-GetInsurance", "Word=bgreen&TpaCode=B-TP7")
            Assert.Contains("'B-IN3'", answer)
            Assert.DoesNotContain("'B-IN4'", answer)
        End Using
    End Sub

    ''' <summary>
    ''' Each look-up has its own wording and markup for an empty result. The word "zzqq" is chosen
    ''' so that nothing seeded matches.
    ''' </summary>
    <Theory>
    <InlineData("NS-RoomTypeSearch", "Seach_Data=zzqq", "No RoomType Found on Search")>
    <InlineData("NS-RoomCategorySearch", "Seach_Data=zzqq&Word=zzqq", "<li><span style='color:red'>No item found</span></li>")>
    <InlineData("EMR-TreatmentArea", "Word=zzqq&DoCode=B-D1", "<li><span style='color:red'>No Data Found</span></li>")>
    <InlineData("EMR-SideEffects", "Word=zzqq&DoCode=B-D1", "<li><span style='color:red'>No Data Found</span></li>")>
    Public Sub LookUpWithoutMatchSaysSo(ByVal reqType As String, ByVal query As String, ByVal expected As String)
        Using client = SignIn()
            Assert.Contains(expected, app.Ask(client, reqType, query))
        End Using
    End Sub

    ' ---- booking details ----

    <Fact>
    Public Sub AppointmentInfoShowsTheBooking()
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTD_DOB, PTC_SEX) VALUES ('B-P1', 'BEENA JOSE', '1990-01-01', 'Female')")
        Book(94001, "B-D1", "2030-03-15", "10:30", "B-P1", "BEENA JOSE")
        Using client = SignIn()
            Dim answer As String = Info(client, 94001)
            Assert.Contains("<div id='94001' class='ToolTipDiv'", answer)
            Assert.Contains("<h1 class='tClinicName'>Bay Clinic</h1>", answer)
            Assert.Contains("<h1 class='tDoctor'>Dr.BINA RAO</h1>", answer)
            Assert.Contains("<h2 class='tSpeciality'>Cardiology</h2>", answer)
            Assert.Contains("<h1 class='tPatientName'>BEENA JOSE<br/>B-P1</h1>", answer)
            ' The age part depends on today's date, so only its shape is checked with a pattern.
            Assert.Matches("<h1 class='tAge'>01 Jan 1990 - \d+ Years .*, Female</h1>", answer)
            ' Slot mode: the end shown is the end of the booked slot (15 minutes of schedule B-S1).
            Assert.Contains("<h1 class='tTime'>10:30 To 10:45</h1>", answer)
            ' The booking date is stored as year-month-day and shown as day/month/year.
            Assert.Contains("<h2 class='tDate'>15/03/2030</h2>", answer)
            ' A patient whose birthday is tomorrow is a day short of thirty.
            app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTD_DOB, PTC_SEX) VALUES ('B-P9', 'ANU DAS', @p0, 'Female')", Date.Today.AddYears(-30).AddDays(1))
            Book(94009, "B-D1", "2030-03-15", "11:00", "B-P9", "ANU DAS")
            ' The days count changes with the lengths of the months involved, so it is matched
            ' with \d+. Only the 29 years and 11 months are fixed.
            Assert.Matches("<h1 class='tAge'>.* - 29 Years 11 Months \d+ Days , Female</h1>", Info(client, 94009))
            ' These assertions check the first booking's answer; Book wrote the same address and
            ' mobile for every booking.
            Assert.Contains("<h3 class='tAddress'>12 Lake Road</h3>", answer)
            Assert.Contains("<h3 class='tAddress'>0501234567</h3>", answer)
            ' Shows the creation time fixed by Book, in day/month/year 24-hour form, with the
            ' user's name resolved from the user code.
            Assert.Contains("Created On:01/12/2029 10:20 By Front Desk B</h3>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub AppointmentInfoOfAnUnknownBookingIsEmpty()
        Using client = SignIn()
            ' An unknown serial yields an empty string rather than an error message.
            Assert.Equal("", Info(client, 94999))
        End Using
    End Sub

    <Theory>
    <InlineData("INSERT INTO PHYSIO_BOOKING (PB_SLNO, PT_NO, PTC_PTNAME, PTC_SEX, PTD_DOB, PTC_ADD1, PTC_EMAIL, PTC_MOBILE, DO_CODE, PBD_BOOKDATE, PBD_FROMTIME, PBD_TOTIME, PTC_CONFIRM, PBD_ENTDATE, US_CODE) " &
        "VALUES (94101, '', 'BOBBY PHYSIO', 'Male', '1985-06-10', 'Hill View', 'Bobby@Example.com', '0551112222', 'B-D1', '2030-04-02', '2030-04-02 08:15', '2030-04-02 08:45', 'Y', '2030-03-30 09:05', 'B-U1')",
        "AppointmentInfoPhysio", 94101, "<h1 class='tPatientName'>BOBBY PHYSIO</h1>|<h1 class='tTime'>08:15 To 08:45</h1>|<h2 class='tDate'>02/04/2030</h2>|class='Confirmed'|<h3 class='tAddress'>bobby@example.com</h3>|Created On:30/03/2030 09:05|Last Edited By Front Desk B|10 Jun 1985 - ")>
    <InlineData("INSERT INTO RADIOLOGY_BOOKING (RB_SLNO, EQ_CODE, PT_NO, PTC_PTNAME, PTC_SEX, PTD_DOB, PTC_ADD1, PTC_MOBILE, DO_CODE, RBD_FROMTIME, RBD_TOTIME, PTC_MARK, RBD_ENTDATE, US_CODE) " &
        "VALUES (94201, 'B-EQ1', '', 'BETTY SCAN', 'Female', '1970-02-20', 'Sea Side', '0553334444', 'B-D1', '2030-04-03 11:00', '2030-04-03 11:30', 'Y', '2030-03-31 14:10', 'B-U1')",
        "AppointmentInfoRadio", 94201, "<h1 class='tDoctor'>Dr.BINA RAO</h1>|<h1 class='tPatientName'>BETTY SCAN</h1>|<h1 class='tTime'>11:00 To 11:30</h1>|<h2 class='tDate'>03/04/2030</h2>|class='Arrived'|<h3 class='tAddress'>Sea Side</h3>|Created On:31/03/2030 02:10|20 Feb 1970 - ")>
    <InlineData("INSERT INTO AYURVEDA_BOOKING (AB_SLNO, PT_NO, PTC_PTNAME, PTC_SEX, DO_CODE, ABD_BOOKDATE, ABD_FROMTIME, ABD_TOTIME, ABD_ENTDATE, ABD_EDITDATE, US_CODE) " &
        "VALUES (94301, '', 'BIJU AYUR', 'Male', 'B-D1', '2030-04-04', '2030-04-04 16:00', '2030-04-04 17:00', '2030-04-01 08:00', '2030-04-02 09:30', 'B-U1')",
        "AppointmentInfoAyurveda", 94301, "<h1 class='tDoctor'>Dr.BINA RAO</h1>|<h2 class='tSpeciality'>Cardiology</h2>|<h1 class='tPatientName'>BIJU AYUR</h1>|<h1 class='tTime'>16:00 To 17:00</h1>|<h2 class='tDate'>04/04/2030</h2>|Last Edited On:02/04/2030 09:30  By Front Desk B")>
    <InlineData("INSERT INTO DIALYSIS_VISIT (DV_SLNO, PT_NO, DO_CODE) VALUES (94401, 'B-P4', 'B-D1'); INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTD_DOB) VALUES ('B-P4', 'BINDU DIAL', '2000-05-05'); " &
        "INSERT INTO DIALYSIS_BOOKING (DB_SLNO, DV_SLNO, PT_NO, DBC_PTNAME, DBC_PTSEX, DBC_PTMOBILE, DBD_BOOKDATE, DBD_BOOKFRMTIME, DBD_BOOKTOTIME, DBD_ENTDATE, DBD_EDITDATE) " &
        "VALUES (94402, 94401, 'B-P4', 'BINDU DIAL', 'Female', '0556667777', '2030-04-05', '2030-04-05 07:00', '2030-04-05 11:00', '2030-04-01 10:00', '2030-04-03 12:15')",
        "AppointmentInfoDialysis", 94402, "<h1 class='tDoctor'>Dr.BINA RAO</h1>|<h1 class='tPatientName'>BINDU DIAL<br/>B-P4</h1>|05 May 2000 - |<h1 class='tTime'>07:00 To 11:00</h1>|<h2 class='tDate'>05/04/2030</h2>|<h3 class='tAddress'>0556667777</h3>|Last Edited On:03/04/2030 12:15  By Front Desk B")>
    Public Sub BookingInfoShowsTheBooking(ByVal setupSql As String, ByVal reqType As String, ByVal nSlno As Integer, ByVal expected As String)
        ' Each row is a different booking kind with its own request type. Fragments are separated
        ' by "|", so a fragment can't itself contain "|". The expectations show per-kind
        ' formatting. The physio email is lower-cased. The radiology creation time of 14:10
        ' appears as 02:10, with no AM or PM. PTC_CONFIRM and PTC_MARK show as the Confirmed and
        ' Arrived classes. The dialysis doctor comes from the visit row linked by DV_SLNO.
        app.Sql(setupSql)
        Using client = SignIn()
            ' Schedule is left empty because these kinds carry their own from and to times.
            Dim answer As String = app.Ask(client, reqType, Q("AppSerial", nSlno.ToString(), "AppLhCode", "B-H1", "Schedule", ""))
            ' The tooltip div takes the requested serial as its id, whichever booking kind it is.
            Assert.Contains("<div id='" & nSlno & "' class='ToolTipDiv'", answer)
            For Each sPart As String In expected.Split("|"c)
                Assert.Contains(sPart, answer)
            Next
            ' A booking never edited (the radiology one) says nothing of an edit.
            Assert.DoesNotContain("Last Edited On:01/01/0001", answer)
        End Using
    End Sub

    ' ---- copies and moves ----

    Private Function Copy(ByVal client As HttpClient, ByVal nSlno As Integer, ByVal sDoctor As String, ByVal sDate As String, ByVal sTime As String, ByVal sMode As String) As String
        ' Dates go out as day/month/year while the rows store year-month-day. CopyMode "C" copies
        ' and "X" moves, as the tests below show. Token is fixed at 3 and does not matter for
        ' these slot-mode bookings.
        Return app.Ask(client, "CopyAppointment", Q("AppSerial", nSlno.ToString(), "AppLhCode", "B-H1", "Doctor", sDoctor, "Date", sDate, "Time", sTime, "Token", "3", "Schedule", "B-S1", "CopyMode", sMode))
    End Function

    ''' <summary>Gives the one booking of the doctor on the date other than nOldSlno the serial nNewSlno; the number of such bookings.</summary>
    Private Function Renumber(ByVal sDoctor As String, ByVal sDate As String, ByVal nOldSlno As Integer, ByVal nNewSlno As Integer) As Integer
        ' A successful copy answers only "1", not the new serial. The new row is found instead as
        ' the doctor's booking on the target date that isn't the original, and it gets a known
        ' serial. If several rows matched, all of them would receive that same serial, so the
        ' returned count is asserted too.
        Return app.Sql("UPDATE APPOINTMENT SET APBK_SLNO = @p0 WHERE APBK_DOCTORCODE = @p1 AND APBK_APPDATE = @p2 AND APBK_SLNO <> @p3", nNewSlno, sDoctor, sDate, nOldSlno)
    End Function

    <Fact>
    Public Sub CopyIntoAFreeSlotMakesANewBookingAndKeepsTheOld()
        Book(94501, "B-D1", "2030-05-06", "09:00", "", "BASIL COPY")
        Using client = SignIn()
            ' "1" is the success answer of the copy request.
            Assert.Equal("1", Copy(client, 94501, "B-D1", "07/05/2030", "11:15", "C"))
            Assert.Equal(1, Renumber("B-D1", "2030-05-07", 94501, 94502))
            Dim answer As String = Info(client, 94502)
            Assert.Contains("<h1 class='tPatientName'>BASIL COPY</h1>", answer)
            ' A copy keeps the patient but takes the new slot, and it ends 15 minutes later, like
            ' any B-S1 slot.
            Assert.Contains("<h1 class='tTime'>11:15 To 11:30</h1>", answer)
            Assert.Contains("<h2 class='tDate'>07/05/2030</h2>", answer)
            ' The original stays booked at its slot.
            Assert.Contains("<h1 class='tTime'>09:00 To 09:15</h1>", Info(client, 94501))
            ' Setting a column to the value it already has, under a WHERE that tests that value,
            ' works as an existence check. The assertion counts the rows the WHERE matches, so 1
            ' means the original is still uncancelled.
            Assert.Equal(1, app.Sql("UPDATE APPOINTMENT SET APBK_APPCANCEL = 'N' WHERE APBK_SLNO = 94501 AND APBK_APPCANCEL = 'N'"))
        End Using
    End Sub

    <Fact>
    Public Sub CopyIntoATakenSlotIsRefused()
        Book(94601, "B-D1", "2030-05-08", "09:00", "", "BENNY FIRST")
        Book(94602, "B-D1", "2030-05-09", "10:00", "", "BRUNO TAKEN")
        Using client = SignIn()
            ' The target slot already holds another booking of the same doctor.
            Assert.Equal("Cannot copy appointment. The slot is already booked.", Copy(client, 94601, "B-D1", "09/05/2030", "10:00", "C"))
            ' Zero means no booking besides the holder exists on the target date, so nothing was
            ' written.
            Assert.Equal(0, Renumber("B-D1", "2030-05-09", 94602, 94603))
        End Using
    End Sub

    <Fact>
    Public Sub MoveCancelsTheOldBookingAndFreesItsSlot()
        Book(94701, "B-D1", "2030-05-10", "09:30", "", "BOSE MOVER")
        Using client = SignIn()
            ' A move to the other doctor on the same day, at a different time.
            Assert.Equal("1", Copy(client, 94701, "B-D2", "10/05/2030", "12:00", "X"))
            Assert.Equal(1, Renumber("B-D2", "2030-05-10", 94701, 94702))
            Dim answer As String = Info(client, 94702)
            Assert.Contains("<h1 class='tDoctor'>Dr.BALU MENON</h1>", answer)
            Assert.Contains("<h1 class='tPatientName'>BOSE MOVER</h1>", answer)
            ' Existence check: the original is now cancelled and carries the move remark.
            Assert.Equal(1, app.Sql("UPDATE APPOINTMENT SET APBK_APPCANCEL = 'Y' WHERE APBK_SLNO = 94701 AND APBK_APPCANCEL = 'Y' AND APBK_APPCANCELREMARK = 'Cancelled Against Move'"))
            ' The slot it left is free again.
            Book(94703, "B-D1", "2030-05-11", "08:00", "", "BELA NEXT")
            Assert.Equal("1", Copy(client, 94703, "B-D1", "10/05/2030", "09:30", "C"))
        End Using
    End Sub

    <Fact>
    Public Sub MoveThatCannotBeSavedKeepsTheOldBooking()
        ' The database refuses appointments on 15/05/2030 and bookings of equipment B-EQX.
        app.Sql("ALTER TABLE APPOINTMENT ADD CONSTRAINT B_NO_DAY CHECK (APBK_APPDATE <> '2030-05-15'); ALTER TABLE RADIOLOGY_BOOKING ADD CONSTRAINT B_NO_EQX CHECK (EQ_CODE <> 'B-EQX')")
        Book(94711, "B-D1", "2030-05-14", "09:30", "", "BIJI STAYS")
        BookRadiology(94961, "2030-06-01 10:00", "2030-06-01 10:30", "BRIJ STAYS")
        Using client = SignIn()
            ' Both messages are checked only by prefix, since any text after it is not fixed. The
            ' two request types differ in wording and capitalisation.
            Assert.StartsWith("Cannot move appointment. ", Copy(client, 94711, "B-D1", "15/05/2030", "12:00", "X"))
            Assert.StartsWith("Cannot Move Appoinment. ", app.Ask(client, "CopyAppointmentRadio", Q("AppSerial", "94961", "AppLhCode", "B-H1", "Equipment", "B-EQX", "Date", "02/06/2030", "Time", "14:00 - 45", "Token", "0", "Schedule", "", "CopyMode", "X")))
            ' After a failed move, the original appointment and the radiology booking are both
            ' still uncancelled.
            Assert.Equal(1, app.Sql("UPDATE APPOINTMENT SET APBK_APPCANCEL = 'N' WHERE APBK_SLNO = 94711 AND APBK_APPCANCEL = 'N'"))
            Assert.Equal(1, app.Sql("UPDATE RADIOLOGY_BOOKING SET PTC_CANCEL = 'N' WHERE RB_SLNO = 94961 AND PTC_CANCEL = 'N'"))
        End Using
    End Sub

    <Fact>
    Public Sub CopyToAnotherDoctorAfterTheFeeIsRefused()
        Book(94801, "B-D1", "2030-05-12", "09:00", "", "BABU PAID")
        ' Marks the fee of the original booking as collected.
        app.Sql("UPDATE APPOINTMENT SET APC_COLLECTFEE = 'Y' WHERE APBK_SLNO = 94801")
        Using client = SignIn()
            ' Exact comparison, including the trailing space. Copy and move are refused alike,
            ' with the same date and time, once the target doctor differs.
            Assert.Equal("Cannot copy appointment to another doctor, fee already collected. ", Copy(client, 94801, "B-D2", "13/05/2030", "09:00", "C"))
            Assert.Equal("Cannot move appointment to another doctor, fee already collected. ", Copy(client, 94801, "B-D2", "13/05/2030", "09:00", "X"))
        End Using
    End Sub

    <Fact>
    Public Sub CopyInSessionModeTakesAFreeTokenOfTheSession()
        Book(94821, "B-D1", "2030-07-30", "09:00", "", "BIBIN TOKEN")
        Book(94822, "B-D1", "2030-08-01", "09:00", "", "BOBY HOLDER")
        ' The holder takes token 3 of session B-CS1 on the target date, so that token is taken.
        app.Sql("UPDATE APPOINTMENT SET APBK_SESSIONCODE = 'B-CS1', APBK_APPTOKEN = 3 WHERE APBK_SLNO = 94822")
        ' The source's own approximate time; the check below shows that the copy stores the
        ' requested one instead.
        app.Sql("UPDATE APPOINTMENT SET APBK_APPROXTIME = '09:10 AM' WHERE APBK_SLNO = 94821")
        Using client = SignIn()
            ' Schedule is left empty and Session and ApproxTime are given, which puts the copy in
            ' session mode. Token and CopyMode are appended per request.
            Dim sQuery As String = Q("AppSerial", "94821", "AppLhCode", "B-H1", "Doctor", "B-D1", "Date", "01/08/2030", "Time", "11:20", "Schedule", "", "Session", "B-CS1", "ApproxTime", "11:20 AM")
            ' Token 3 is refused because the holder has it, even though the requested time is
            ' free.
            Assert.Equal("Cannot copy appointment. The slot is already booked.", app.Ask(client, "CopyAppointment", sQuery & "&Token=3&CopyMode=C"))
            Assert.Equal("1", app.Ask(client, "CopyAppointment", sQuery & "&Token=4&CopyMode=C"))
            ' Finds the new row by session, token, the requested approximate time and APBK_APPMODE
            ' 1, and renumbers it so it can be looked up. The count of 1 shows exactly one such
            ' row.
            Assert.Equal(1, app.Sql("UPDATE APPOINTMENT SET APBK_SLNO = 94823 WHERE APBK_DOCTORCODE = 'B-D1' AND APBK_APPDATE = '2030-08-01' AND APBK_SESSIONCODE = 'B-CS1' AND APBK_APPTOKEN = 4 AND APBK_APPROXTIME = '11:20 AM' AND APBK_APPMODE = 1"))
            Assert.Contains("<h1 class='tPatientName'>BIBIN TOKEN</h1>", Info(client, 94823))
            ' A move in session mode frees the token it leaves.
            Assert.Equal("1", app.Ask(client, "CopyAppointment", Q("AppSerial", "94823", "AppLhCode", "B-H1", "Doctor", "B-D1", "Date", "01/08/2030", "Time", "11:40", "Schedule", "", "Session", "B-CS1", "ApproxTime", "11:40 AM") & "&Token=5&CopyMode=X"))
            ' The same copy request that took token 4 now succeeds again, because the move freed
            ' that token.
            Assert.Equal("1", app.Ask(client, "CopyAppointment", sQuery & "&Token=4&CopyMode=C"))
        End Using
    End Sub

    <Fact>
    Public Sub AppointmentDoctorsLeavesOutDoctorsNotGivingAppointments()
        ' All three doctors match the search word. The first is flagged out of appointments, the
        ' second is linked only to another clinic, and only the third qualifies.
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DOC_NOTINAPPOIMENT) VALUES ('B-D5', 'BRINDA NOAPP', 'Y'), ('B-D6', 'BRINDA OTHERCLINIC', 'N'), ('B-D7', 'BRINDA SHOWN', 'N')")
        app.Sql("INSERT INTO VW_DOCTOR (DO_CODE, MH_CODE) VALUES ('B-D5', 'B-H1'), ('B-D6', 'B-H9'), ('B-D7', 'B-H1')")
        Using client = SignIn()
            Dim answer As String = app.Ask(client, "AppointmentDoctors", "sWord=brinda")
            Assert.Contains("InsertDoctor('BRINDA SHOWN','B-D7');", answer)
            Assert.DoesNotContain("B-D5", answer)
            Assert.DoesNotContain("B-D6", answer)
        End Using
    End Sub

    ''' <summary>
    ''' Radiology bookings made here all use equipment B-EQ2 and the first doctor, with no date of
    ''' birth.
    ''' </summary>
    Private Sub BookRadiology(ByVal nSlno As Integer, ByVal sFrom As String, ByVal sTo As String, ByVal sName As String)
        app.Sql("INSERT INTO RADIOLOGY_BOOKING (RB_SLNO, EQ_CODE, PT_NO, PTC_PTNAME, PTC_SEX, DO_CODE, RBD_FROMTIME, RBD_TOTIME, PTC_REMARKS, RBD_ENTDATE, US_CODE) " &
                "VALUES (@p0, 'B-EQ2', '', @p1, 'Male', 'B-D1', @p2, @p3, 'Knee X-ray', '2030-05-01 08:00', 'B-U1')", nSlno, sName, sFrom, sTo)
    End Sub

    <Theory>
    <InlineData("C", 94901, "N")>
    <InlineData("X", 94951, "Y")>
    Public Sub CopyAppointmentRadioBooksTheEquipmentAgain(ByVal sMode As String, ByVal nSlno As Integer, ByVal sOldCancelled As String)
        ' The patient name carries the mode, so each theory row can find its own new booking by
        ' name.
        BookRadiology(nSlno, "2030-06-01 10:00", "2030-06-01 10:30", "BRIJ RADIO" & sMode)
        Using client = SignIn()
            ' The two rows use different target days.
            Dim sDay As String = If(sMode = "X", "02/06/2030", "04/06/2030")
            ' Time is a start and a length in minutes: "14:00 - 45" gives a booking from 14:00 to
            ' 14:45, as asserted below.
            Assert.Equal("1", app.Ask(client, "CopyAppointmentRadio", Q("AppSerial", nSlno.ToString(), "AppLhCode", "B-H1", "Equipment", "B-EQ3", "Date", sDay, "Time", "14:00 - 45", "Token", "0", "Schedule", "", "CopyMode", sMode)))
            Dim nNew As Integer = nSlno + 1
            ' Only the new booking uses equipment B-EQ3, so it is found and renumbered to the next
            ' serial.
            Assert.Equal(1, app.Sql("UPDATE RADIOLOGY_BOOKING SET RB_SLNO = @p0 WHERE EQ_CODE = 'B-EQ3' AND PTC_PTNAME = @p1", nNew, "BRIJ RADIO" & sMode))
            Dim answer As String = app.Ask(client, "AppointmentInfoRadio", Q("AppSerial", nNew.ToString(), "AppLhCode", "B-H1", "Schedule", ""))
            Assert.Contains("<h1 class='tPatientName'>BRIJ RADIO" & sMode & "</h1>", answer)
            Assert.Contains("<h1 class='tTime'>14:00 To 14:45</h1>", answer)
            Assert.Contains("<h2 class='tDate'>" & sDay & "</h2>", answer)
            ' A copy keeps the original booking; a move cancels it.
            Assert.Equal(1, app.Sql("UPDATE RADIOLOGY_BOOKING SET PTC_CANCEL = PTC_CANCEL WHERE RB_SLNO = @p0 AND PTC_CANCEL = @p1", nSlno, sOldCancelled))
        End Using
    End Sub

    ' ---- schedules and pending requests ----

    <Fact>
    Public Sub DocScheduleShowsTheDoctorsMonth()
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('B-D4', 'BHASKAR SCHED', 'B-SP1')")
        ' Monday-only schedule from its start date, 09:00 to 12:00, with 20-minute slots.
        app.Sql("INSERT INTO DOCTOR_SCHEDULE (SCH_CODE, DO_CODE, MH_CODE, SCH_DAYS, SCH_FROMDATE, SCH_FROMTIME, SCH_TOTIME, SCH_SLOTDURATION) VALUES ('B-S4', 'B-D4', 'B-H1', 'MON', '2030-01-01', '2000-01-01 09:00', '2000-01-01 12:00', 20)")
        Dim NL As String = Environment.NewLine
        Using client = SignIn()
            Dim answer As String = app.Ask(client, "DocSchedule", "Date=15/03/2030&Doctor=B-D4")
            ' The month header carries a trailing space inside the span.
            Assert.Contains("<span class='CalMonth'>March 2030 </span>", answer)
            ' The navigation links point to the last day of the previous month and the first day
            ' of the next month.
            Assert.Contains("LoadScheduleView('28/02/2030','B-D4')", answer)
            Assert.Contains("LoadScheduleView('01/04/2030','B-D4')", answer)
            Dim sClinic As String = "<div class='CalClinic' >" & NL & "09:00 - 12:00" & NL & "<input type='hidden' id='txtSchedule' value='B-S4' >"
            Assert.Contains("value='04/03/2030' >" & NL & "</div>" & NL & sClinic, answer)
            Assert.Contains("value='25/03/2030' >" & NL & "</div>" & NL & sClinic, answer)
            ' Splitting on the clinic block gives one more piece than it has occurrences. Four
            ' occurrences match the four Mondays of that month, each after its date's hidden
            ' field.
            Assert.Equal(4, answer.Split(New String() {sClinic}, StringSplitOptions.None).Length - 1)
            ' A date it can't read shows the current month.
            Dim sNow As String = "<span class='CalMonth'>" & Date.Today.ToString("MMMM yyyy", CultureInfo.InvariantCulture) & " </span>"
            ' The expected month name uses the invariant culture, matching the English names in
            ' the page.
            Assert.Contains(sNow, app.Ask(client, "DocSchedule", "Date=no-date&Doctor=B-D4"))
        End Using
    End Sub

    <Theory>
    <InlineData(0, "B-D1", "B-R1", "2030-07-01")>
    <InlineData(1, "B-D8", "B-R2", "2030-07-02")>
    Public Sub PendingRequestBecomesAnAppointment(ByVal nMode As Integer, ByVal sDoctor As String, ByVal sRequest As String, ByVal sDate As String)
        ' The pending request that the booking is made from; its status is checked after booking.
        app.Sql("INSERT INTO APPOINTMENT_REQUEST (APR_SLNO, APRC_PTNAME) VALUES (@p0, 'Rani Pending')", sRequest)
        ' Dr B-D8 gives tokens in session B-CS8 and has a schedule without an OPD category.
        app.Sql("INSERT IGNORE INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('B-D8', 'BELA TOKEN', 'B-SP1')")
        app.Sql("INSERT IGNORE INTO DOCTOR_SCHEDULE (SCH_CODE, DO_CODE, MH_CODE, SCH_FROMTIME, SCH_TOTIME, SCH_SLOTDURATION) VALUES ('B-S8', 'B-D8', 'B-H1', '2000-01-01 09:00', '2000-01-01 10:00', 15)")
        app.Sql("INSERT IGNORE INTO CLINIC_SESSION (CS_CODE, CSC_DESC, CSN_STIME, CSN_ETIME) VALUES ('B-CS8', 'BMORNING', '2000-01-01 09:00', '2000-01-01 10:00')")
        ' The session that token mode uses for this doctor.
        app.Sql("INSERT IGNORE INTO DOCTOR_SESSION (DO_CODE, CS_CODE, MH_CODE, SSN_ADVBOOK, SSN_ADVSTART, SSN_DURATION) VALUES ('B-D8', 'B-CS8', 'B-H1', 10, 1, 10)")
        ' Converts the stored date into the day/month/year form that the requests and the views
        ' use.
        Dim sDay As String = Date.ParseExact(sDate, "yyyy-MM-dd", CultureInfo.InvariantCulture).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        ' Different serials per theory row, since both rows book the same kind of appointment.
        Dim nSlno As Integer = 96000 + nMode
        ' AppointmentMode is a clinic-wide setting: 0 gives slot mode and 1 gives token mode here.
        ' The Finally block puts it back to 0 so later tests run in slot mode.
        app.Sql("UPDATE HOSPITAL_SETTINGS SET AppointmentMode = @p0", nMode)
        Try
            Using client = SignIn()
                ' AppSerial "0" asks for a new booking. Both Schedule and Session are sent, and
                ' the mode setting decides which one is used.
                Dim answer As String = app.Ask(client, "createappointmentfrompending", Q("AppSerial", "0", "AppLhCode", "B-H1", "docode", sDoctor, "Date", sDay, "Time", "10:45",
                                                 "Token", "5", "Schedule", "B-S1", "Session", "B-CS8", "slno", sRequest, "PatientName", "Rani Pending", "MobNo", "0509998888",
                                                 "Email", "rani@example.com", "Address", "Palm Street", "sacode", "MRS", "Remarks", "", "ptno", ""))
                Assert.Equal("1", answer)
                ' With old serial 0, this renames every booking of the doctor on that date; a
                ' count of 1 shows exactly one was made.
                Assert.Equal(1, Renumber(sDoctor, sDate, 0, nSlno))
                Dim sInfo As String = Info(client, nSlno)
                ' Name and email are stored in capitals, whatever the case of the request.
                Assert.Contains("<h1 class='tPatientName'>RANI PENDING</h1>", sInfo)
                Assert.Contains("<h2 class='tDate'>" & sDay & "</h2>", sInfo)
                Assert.Contains("<h3 class='tAddress'>Palm Street</h3>", sInfo)
                Assert.Contains("<h3 class='tAddress'>RANI@EXAMPLE.COM</h3>", sInfo)
                Assert.Contains("<h3 class='tAddress'>0509998888</h3>", sInfo)
                ' The request is marked with status "B" once it is booked.
                Assert.Equal(1, app.Sql("UPDATE APPOINTMENT_REQUEST SET APRC_STATUS = 'B' WHERE APR_SLNO = @p0 AND APRC_STATUS = 'B'", sRequest))
                Dim sView As String = app.Ask(client, "AppDayView", Q("Hospital", "B-H1", "Date", sDay, "Doctors", sDoctor, "Page", "0", "DispCount", "7", "ScheduledDoctors", "true"))
                If nMode = 0 Then
                    ' Slot mode: the slot of the schedule, from the time to the end of its 15 minutes.
                    Assert.Equal(1, app.Sql("UPDATE APPOINTMENT SET APBK_APPTOKEN = APBK_APPTOKEN WHERE APBK_SLNO = @p0 AND APBK_SCHEDULESERIAL = 'B-S1' AND APBK_OPDCODE = 'B-OP1' AND TO_CHAR(APBK_APPFROM, 'HH24:MI') = '10:45' AND TO_CHAR(APBK_APPTO, 'HH24:MI') = '11:00' AND APBK_APPREMARKS = 'Created From Pending Requestion'", nSlno))
                    ' The day view shows the booking in its slot, with the booking's serial.
                    Assert.Contains("data-slot='10:45' data-Sch='B-S1' data-mode='A' data-app='96000'", sView)
                    Assert.Contains("<span class='AppTime'>10:45 AM</span> - Rani Pending", sView)
                Else
                    ' Token mode: the token of the session.
                    Assert.Equal(1, app.Sql("UPDATE APPOINTMENT SET APBK_APPTOKEN = APBK_APPTOKEN WHERE APBK_SLNO = @p0 AND APBK_SESSIONCODE = 'B-CS8' AND APBK_APPTOKEN = 5 AND APBK_APPFROM IS NULL AND APBK_OPDCODE = ''", nSlno))
                    Assert.Contains("data-session='B-CS8' id='divSlot20300702B-CS851' data-token='5' data-app='96001'", sView)
                    ' In token mode, the day view shows an approximate time after the name instead
                    ' of the slot time.
                    Assert.Contains(" - Rani Pending(09:40 AM)", sView)
                End If
            End Using
        Finally
            app.Sql("UPDATE HOSPITAL_SETTINGS SET AppointmentMode = 0")
        End Try
    End Sub

    <Fact>
    Public Sub PendingRequestWithATokenItCannotReadIsNotBooked()
        Using client = SignIn()
            ' "first" is not a number, so the request can't be passed to the token parameter.
            Dim answer As String = app.Ask(client, "createappointmentfrompending", Q("AppSerial", "0", "AppLhCode", "B-H1", "docode", "B-D1", "Date", "03/07/2030", "Time", "10:40", "Token", "first", "slno", "B-R3", "PatientName", "Nobody"))
            ' The dispatcher cannot pass it as the token number: the request ends with an empty answer.
            Assert.Equal("", answer)
            ' No booking was written; names are stored in capitals, hence "NOBODY".
            Assert.Equal(0, app.Sql("UPDATE APPOINTMENT SET APBK_PTNAME = APBK_PTNAME WHERE APBK_PTNAME = 'NOBODY'"))
        End Using
    End Sub

    ' ---- history, remarks, MLC ----

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub AppointmentHistoryListsTheLastVisitsAndAdmissions(ByVal bCentral As Boolean)
        Dim NL As String = Environment.NewLine
        ' Separate patients per theory row, so each row's visits and admission stay apart.
        Dim sPt As String = If(bCentral, "B-P6", "B-P5")
        app.Sql("INSERT IGNORE INTO MULTI_HOSPITAL (MH_CODE, MHC_NAME, MHC_ALIAS) VALUES ('B-H2', 'Beach Clinic', 'BEACH')")
        For i As Integer = 1 To 5
            ' Five visits on consecutive days at the second clinic; only the fifth has its fee
            ' flag set to "Y".
            app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE, VSC_FEES) VALUES (@p0, @p1, 'B-D1', 'B-H2', @p2, @p3)",
                    If(bCentral, 95010, 95000) + i, sPt, New Date(2029, 1, i), If(i = 5, "Y", "N"))
        Next
        ' One admission with a discharge date, listed in its own section of the history.
        app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE, IPD_DISC, IPC_MHCODE) VALUES (@p0, @p1, 'B-D2', '2028-07-01', '2028-07-04', 'B-H2')", sPt & "-IP1", sPt)
        ' CentralHospital decides whether the history shows each visit's clinic alias.
        app.Sql("UPDATE HOSPITAL_SETTINGS SET CentralHospital = @p0", If(bCentral, 1, 0))
        Try
            Using client = SignIn()
                Dim answer As String = app.Ask(client, "CAS-AppointmentHistoryList", "PtNo=" & sPt)
                ' The newest visit is numbered 1 and shows its fee flag "Y". The doctor's name
                ' appears in title case, although it is stored in capitals.
                Assert.Contains("<td style='width:10%'>1</td>" & NL & "<td style='width:10%'>05/01/2029</td>" & NL & "<td style='width:15%'>Bina Rao</td>" & NL & "<td style='width:15%'>Y</td>", answer)
                Assert.Contains("<td style='width:10%'>4</td>" & NL & "<td style='width:10%'>02/01/2029</td>", answer)
                ' The oldest of the five visits is left out, so the list holds the latest four,
                ' down to number 4.
                Assert.DoesNotContain("01/01/2029", answer)
                ' The admission row shows the admission date, the doctor and the discharge date;
                ' the discharge date sits on its own line inside its cell.
                Assert.Contains("<td style='width:10%'>01/07/2028</td>" & NL & "<td style='width:15%'>Balu Menon</td>" & NL & "<td style='width:15%'>" & NL & "04/07/2028", answer)
                ' The alias column appears exactly when the central setting is on.
                Assert.Equal(bCentral, answer.Contains("<td style='width:15%'>BEACH</td>"))
            End Using
        Finally
            app.Sql("UPDATE HOSPITAL_SETTINGS SET CentralHospital = 0")
        End Try
    End Sub

    <Fact>
    Public Sub AppointmentHistoryWithoutPatientSaysNoData()
        Using client = SignIn()
            Dim answer As String = app.Ask(client, "CAS-AppointmentHistoryList", "PtNo=")
            ' With no patient number, "No Data Found !" appears exactly twice, counted by
            ' splitting on it.
            Assert.Equal(2, answer.Split(New String() {"No Data Found !"}, StringSplitOptions.None).Length - 1)
        End Using
    End Sub

    <Fact>
    Public Sub PatientPrevRemarksListsTheDoctorsRemarksWhenTheSettingIsOn()
        app.Sql("INSERT INTO DOC_PATIENT_REMARKS (PT_NO, DO_CODE, DRD_DATE, DRC_REMARKS) VALUES ('B-P7', 'B-D1', '2029-02-03 15:40', 'REVIEW AFTER TWO WEEKS'), ('B-P7', 'B-D2', '2029-02-04 09:00', 'OTHER DOCTOR NOTE')")
        Using client = SignIn()
            ' While the setting is off, the answer is empty even though remarks exist.
            Assert.Equal("", app.Ask(client, "EMR_GetPatientPrevRemarks", "Ptno=B-P7&DoCode=B-D1"))
            app.Sql("UPDATE HOSPITAL_SETTINGS SET Docwisepatremarks = 'Y'")
            Try
                Dim answer As String = app.Ask(client, "EMR_GetPatientPrevRemarks", "Ptno=B-P7&DoCode=B-D1")
                ' The date is shown as day/month/year with a 12-hour time and AM/PM. The remark is
                ' title-cased while the doctor's name stays as stored.
                Assert.Contains("<td>03/02/2029 03:40 PM</td><td>BINA RAO</td><td style='white-space: initial;'>Review After Two Weeks</td></tr>", answer)
                ' Only the requested doctor's remarks are listed.
                Assert.DoesNotContain("Other Doctor Note", answer)
                ' A patient with no remarks gets a message instead of an empty answer.
                Assert.Contains("There is no previous patient remarks.", app.Ask(client, "EMR_GetPatientPrevRemarks", "Ptno=B-P0&DoCode=B-D1"))
            Finally
                app.Sql("UPDATE HOSPITAL_SETTINGS SET Docwisepatremarks = 'N'")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UpdateMlcSetsTheFlagOfTheVisit()
        app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE) VALUES (95101, 'B-P8', 'B-D1', 'B-H1', '2029-03-01')")
        Using client = SignIn()
            ' "S" answers a successful update, and the check after it confirms the visit's flag is
            ' now "Y".
            Assert.Equal("S", app.Ask(client, "EMR_UpdateMLC", "Pt_No=B-P8&VisitNo=95101&MLCFLAG=Y"))
            Assert.Equal(1, app.Sql("UPDATE VISIT SET VSC_MLC = VSC_MLC WHERE VS_SLNO = 95101 AND VSC_MLC = 'Y'"))
            ' An unknown visit number answers "F".
            Assert.Equal("F", app.Ask(client, "EMR_UpdateMLC", "Pt_No=B-P8&VisitNo=95199&MLCFLAG=Y"))
        End Using
    End Sub

End Class
