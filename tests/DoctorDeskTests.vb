Imports System.Globalization

''' <summary>
''' The doctor's desk lists: EMR-Op-App (Screen Op, App, Ip, EMPL, EMPA), CDGetCaredeskPatients,
''' MRD-IP-List and the Dictionary and Templates look-ups of the notes screen.
''' Dr A5-D1 (hospital A5-H) has today: Ravi (arrived), Asha (consulted), an emergency visit of
''' Mohan (triage A5T) and an observation visit of Lila; appointments of Ravi (confirmed, arrived),
''' Kiran (pending) and Nina (cancelled); in-patient Ravi (admitted, bed 101-A), Asha (discharged
''' an hour ago), Mohan referred to him and Lila transferred from him; Asha's visit asks for an
''' external admission and Mohan is admitted under an outside doctor.
''' </summary>
<Collection("App")>
Public Class DoctorDeskTests

    ''' <summary>
    ''' Every test here reaches the database and the application through this fixture. xUnit shares
    ''' it across all classes in the "App" collection, and it does not run tests of that collection
    ''' in parallel.
    ''' </summary>
    Private ReadOnly app As AppFixture
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this Shared flag keeps the
    ''' constructor from inserting the same rows for every test. It is set only after the last
    ''' insert.
    ''' </summary>
    Private Shared seeded As Boolean = False
    ''' <summary>
    ''' Ho and Doc are the codes AskDesk signs in with. The visit, appointment and admission rows
    ''' are written under the same codes, so the desk lists built for that sign-in find the seeded
    ''' rows.
    ''' </summary>
    Private Const Ho As String = "A5-H"
    Private Const Doc As String = "A5-D1"

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
        ' The lock on the type object makes checking and seeding one step, so two constructors on
        ' different threads cannot both find seeded False. Return inside SyncLock still releases
        ' the lock.
        SyncLock GetType(DoctorDeskTests)
            If seeded Then Return
            app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('A5-D1', 'GREG HOUSE'), ('A5-D2', 'LISA CUDDY')")
            app.Sql("INSERT INTO SALUTATION (SA_CODE, SAC_ALIAS, SAN_ORDER) VALUES ('A5-SA', 'Mr.', 1)")
            app.Sql("INSERT INTO NATIONALITY (NC_CODE, NCC_NATION) VALUES ('A5-N', 'INDIAN')")
            Dim n As Integer = 0
            ' Each array holds patient number, name, sex and PTTYPE. Only Asha's PTTYPE is set
            ' ("VI"), and the Op list is expected to show the VIP icon for her visit.
            For Each p As String() In {New String() {"A5-P1", "RAVI KUMAR", "M", Nothing}, New String() {"A5-P2", "ASHA DEVI", "F", "VI"},
                                       New String() {"A5-P3", "MOHAN LAL", "M", Nothing}, New String() {"A5-P4", "LILA RAO", "F", Nothing}}
                ' All four patients share salutation A5-SA and nationality A5-N. This is why even
                ' Lila is expected as "Mr. LILA RAO", and why the INDIAN cell and the mobile
                ' 555-0100 appear in the lists.
                app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTD_DOB, PTC_SEX, SA_CODE, NC_CODE, PTTYPE, PTC_MOBILE) VALUES (@p0, @p1, '1990-01-15', @p2, 'A5-SA', 'A5-N', @p3, '555-0100')",
                        p(0), p(1), p(2), p(3))
            Next
            ' Today's visits.
            app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE, VSC_STATUS, VSN_SERIALNO, VSC_ENT, APBK_SLNO) VALUES (5501, 'A5-P1', @p0, @p1, NOW(), 'P', 1, 'N', 5501)", Doc, Ho)
            ' Status C makes this the only consulted visit. The Op summary is therefore expected
            ' to read 1 Consulted and 3 Waiting (visits 5501, 5503 and 5504, all P).
            app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE, VSC_STATUS, VSN_SERIALNO, VSC_ENT, VSC_EXTADMN, VSC_EXTREFDOCODE) VALUES (5502, 'A5-P2', @p0, @p1, NOW(), 'C', 2, 'R', 'R', 'A5-RD')", Doc, Ho)
            ' Triage code A5T is the key of the TRIAGE_MASTER row. The ER list filtered by
            ' TriageCat=A5T is expected to show Mohan with that row's colour.
            app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE, VSC_STATUS, VSN_SERIALNO, VSC_EMERGENCY, VSC_TRIAGE) VALUES (5503, 'A5-P3', @p0, @p1, NOW(), 'P', 3, 'Y', 'A5T')", Doc, Ho)
            app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE, VSC_STATUS, VSN_SERIALNO, VSC_OBSERVATION, VSC_ROOM, VSC_OBSBED) VALUES (5504, 'A5-P4', @p0, @p1, NOW(), 'P', 4, 'Y', 'OBS ROOM', 'OB-2')", Doc, Ho)
            app.Sql("INSERT INTO TRIAGE_MASTER (TRIAGEDEFAULT, TRIAGENAME, TRIAGECOLOR) VALUES ('A5T', 'IMMEDIATE', '#A5A5A5')")
            ' Today's appointments.
            app.Sql("INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_APPFROM, APBK_APPTO, APBK_PTNO, APBK_PTNAME, APBK_APPCONFIRM, APBK_APPARRIVALMARK)" &
                    " VALUES (5501, @p0, @p1, CURDATE(), NOW(), NOW(), 'A5-P1', 'RAVI KUMAR', 'Y', 'Y')", Ho, Doc)
            ' Kiran's appointment has only a name and no APBK_PTNO, and it is neither confirmed
            ' nor cancelled; the App screen is expected to show it as Reserved.
            app.Sql("INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_APPFROM, APBK_APPTO, APBK_PTNAME)" &
                    " VALUES (5502, @p0, @p1, CURDATE(), NOW(), NOW(), 'KIRAN NEW')", Ho, Doc)
            app.Sql("INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_APPFROM, APBK_APPTO, APBK_PTNO, APBK_PTNAME, APBK_APPCANCEL)" &
                    " VALUES (5503, @p0, @p1, CURDATE(), NOW(), NOW(), 'A5-P4', 'LILA RAO', 'Y')", Ho, Doc)
            ' In-patients.
            app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE, IPC_ADMITDIAGNOSIS) VALUES ('A5-IP1', 'A5-P1', @p0, NOW() - INTERVAL 2 DAY, 'FEVER')", Doc)
            ' Asha was discharged an hour ago. Her row shows only while DichargeHours is 24, and
            ' it must be gone once the setting is 0.
            app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE, IPD_DISC, IPC_STATUS) VALUES ('A5-IP2', 'A5-P2', @p0, NOW() - INTERVAL 3 DAY, NOW() - INTERVAL 1 HOUR, 'D')", Doc)
            ' Mohan is admitted under A5-D2, not Doc. He reaches Doc's lists only through the
            ' IP_REFERENCE row that names Doc as REF_DOCODE.
            app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE) VALUES ('A5-IP3', 'A5-P3', 'A5-D2', NOW() - INTERVAL 1 DAY)")
            app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE) VALUES ('A5-IP4', 'A5-P4', 'A5-D2', NOW() - INTERVAL 1 DAY)")
            app.Sql("INSERT INTO IP_REFERENCE (CV_SLNO, IP_NO, DO_CODE, REF_DOCODE, CVD_DATE) VALUES (5501, 'A5-IP3', 'A5-D2', @p0, NOW())", Doc)
            ' Lila is also under A5-D2. This transfer from Doc is what the ref=REF list is
            ' expected to show as Transferred.
            app.Sql("INSERT INTO IP_TRANSFER (TR_SLNO, IP_NO, FROM_DOCODE, TO_DOCODE, TRD_DATE) VALUES (5501, 'A5-IP4', @p0, 'A5-D2', NOW())", Doc)
            app.Sql("INSERT INTO NURSING_STATION (NS_CODE, NSC_DESC) VALUES ('A5-NS', 'WARD ONE')")
            app.Sql("INSERT INTO BED (BD_CODE, BDC_NO, NS_CODE) VALUES ('A5-B1', '101-A', 'A5-NS')")
            ' RMALL ties bed A5-B1 to admission A5-IP1, which is how "101-A" reaches Ravi's row on
            ' the Ip screen.
            app.Sql("INSERT INTO RMALL (RMA_SLNO, BD_CODE, IP_NO, PT_NO) VALUES (5501, 'A5-B1', 'A5-IP1', 'A5-P1')")
            ' One rounds entry today by Doc gives the "(1)" in the Todays Rounds cell.
            app.Sql("INSERT INTO IP_ROUNDS (IR_SLNO, IP_NO, DO_CODE, IRD_DATE) VALUES (5501, 'A5-IP1', @p0, NOW())", Doc)
            ' External (empanelled) admissions.
            app.Sql("INSERT INTO REF_HOSPITAL (RH_CODE, RHC_DESC) VALUES ('A5-RH', 'CITY HOSPITAL')")
            app.Sql("INSERT INTO REF_DOCTOR (RD_CODE, RDC_NAME, RH_CODE, RDC_DEPARTMENT) VALUES ('A5-RD', 'DR OUTSIDE', 'A5-RH', 'ORTHO')")
            ' External admission 5501 hangs on Mohan's visit 5503 and refers to A5-RD. EMPA is
            ' expected to carry data-extslno='5501', and EMPL the bed EXT-7 and the name DR
            ' OUTSIDE.
            app.Sql("INSERT INTO EXT_ADMISSION (EAC_SLNO, VS_SLNO, PT_NO, DO_CODE, EAC_REFDOCODE, EAD_ENTDATE, EAD_ADMDATE, EAC_BED) VALUES (5501, 5503, 'A5-P3', @p0, 'A5-RD', CURDATE(), NOW(), 'EXT-7')", Doc)
            ' Notes screen look-ups.
            app.Sql("INSERT INTO MEDICAL_DICTIONARY (MDC_WORD) VALUES ('A5PNEUMONIA'), ('A5PNEUMOTHORAX')")
            ' FE must prefix the keyword FEV for this template to be found. The "&" in the
            ' description is expected back HTML-encoded as &amp;.
            app.Sql("INSERT INTO TEMPLATE_MASTER (TMN_SLNO, TMC_TYPE, TMC_KEYWORD, TMC_DESC) VALUES (5501, 'A5CMP', 'FEV', 'Fever & chills since 3 days')")
            seeded = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Each call opens a client signed in as A5-U1 with Ho and Doc, asks once and disposes the
    ''' client. Every desk request here is therefore made as Doc.
    ''' </summary>
    Private Function AskDesk(ByVal reqType As String, ByVal query As String) As String
        Using client = app.SignedInClient("A5-U1", Ho, Doc)
            Return app.Ask(client, reqType, query)
        End Using
    End Function

    ''' <summary>
    ''' Each row gives a request type, its query and two fragments that must both occur in the
    ''' answer. For example, IpDocode=A5-D1 is expected to list patient A5-P1 with admission A5-IP1.
    ''' </summary>
    <Theory>
    <InlineData("EMR-Op-App", "Screen=Op", "<span class='spnPatientName'>Mr. RAVI KUMAR</span>", "<div class='Arrived RowLegend'>Arrived</div>")>
    <InlineData("EMR-Op-App", "Screen=App", "<span class='spnPatientName' style='max-width: 200px !important;'>KIRAN NEW</span>", "<td>INDIAN</td>")>
    <InlineData("EMR-Op-App", "Screen=Ip", "<span class='spnPatientName'>Mr. RAVI KUMAR</span>", "<td>101-A</td>")>
    <InlineData("EMR-Op-App", "Screen=EMPL", "value='DR OUTSIDE'", "<td>EXT-7</td>")>
    <InlineData("EMR-Op-App", "Screen=EMPA", "<span class='spnPatientName'>Mr. MOHAN LAL</span>", "data-extslno='5501'")>
    <InlineData("CDGetCaredeskPatients", "Doccode=A5-D1&Screen=Op&UserCode=A5-U1&PageCode=", "<span class='spnPatientName'>Mr. RAVI KUMAR</span>", "<td>555-0100")>
    <InlineData("MRD-IP-List", "IpDocode=A5-D1", "<td>A5-P1</td>", "data-visitno='A5-IP1'")>
    Public Sub ListShowsTheDoctorsPatients(ByVal reqType As String, ByVal query As String, ByVal expected1 As String, ByVal expected2 As String)
        Dim answer As String = AskDesk(reqType, query)
        Assert.Contains(expected1, answer)
        Assert.Contains(expected2, answer)
    End Sub

    <Fact>
    Public Sub OutPatientListMarksEachVisitState()
        Dim answer As String = AskDesk("EMR-Op-App", "Screen=Op")
        Assert.Contains("data-visitno='5501' data-ptno='A5-P1' data-ptname='Mr. RAVI KUMAR' data-docode='A5-D1' data-status='P'", answer)
        Assert.Contains("<div class='Consulted RowLegend'>Consulted</div>", answer)
        Assert.Contains("data-visitno='5502' data-ptno='A5-P2'", answer)
        Assert.Contains("<img src='../Img/vip.png' title='VIP patient'/>", answer)
        ' \s* allows any white space between a count and its note. The counts follow from the
        ' visit statuses: one C and three P.
        Assert.Matches("<div class='SummaryCount'>1</div>\s*<div class='SummaryNote'>Consulted Patients</div>", answer)
        Assert.Matches("<div class='SummaryCount'>3</div>\s*<div class='SummaryNote'>Waiting Out-Patients</div>", answer)
    End Sub

    <Fact>
    Public Sub AppointmentListMarksArrivedPendingAndCancelled()
        Dim answer As String = AskDesk("EMR-Op-App", "Screen=App")
        Assert.Contains("<div class='Arrived RowLegend'>Arrived</div>", answer)
        Assert.Contains("<div class='Reserved RowLegend'>Reserved</div>", answer)
        Assert.Contains("data-Capbkslno='5503' data-ptno='A5-P4' data-docode='A5-D1'  class='Cancelled RowLegend CancelledAppointNotes'>Cancelled</div>", answer)
        Assert.Contains("<img src='../Img/Confirm.png' class='Confirmed' title='Confirmed'>", answer)
    End Sub

    <Fact>
    Public Sub InPatientListShowsDischargedReferredAndTransferred()
        ' The setting is shared by every test, so Finally resets it to 0 even when an assertion
        ' fails.
        app.Sql("UPDATE HOSPITAL_SETTINGS SET DichargeHours = 24")
        Try
            Dim own As String = AskDesk("EMR-Op-App", "Screen=Ip")
            Assert.Contains("<div class='divPatAdmitted'>Admitted</Div>", own)
            Assert.Contains("<div class='divPatDischarged'>Discharged</Div>", own)
            Assert.Contains("<td title='Todays Rounds'>(1)</td>", own)
            Assert.DoesNotContain("A5-P3", own)
            ' ref=REF adds the admissions referred to and transferred from Doc to his own
            ' admissions.
            Dim withRef As String = AskDesk("EMR-Op-App", "Screen=Ip&ref=REF")
            Assert.Contains(">Reference</Div>", withRef)
            Assert.Contains(">Transferred</Div>", withRef)
            Assert.Contains("data-visitno='A5-IP3' data-ptno='A5-P3'", withRef)
        Finally
            app.Sql("UPDATE HOSPITAL_SETTINGS SET DichargeHours = 0")
        End Try
        ' This check sits outside the Try, so it runs after the reset to 0. With that setting,
        ' Asha, discharged an hour ago, must no longer be listed.
        Assert.DoesNotContain("A5-P2", AskDesk("EMR-Op-App", "Screen=Ip"))
    End Sub

    <Fact>
    Public Sub DietaryCallLeavesOutTheAppointmentCountsAndActions()
        Dim desk As String = AskDesk("EMR-Op-App", "Screen=Op")
        Assert.Contains("Today's Appointments", desk)
        Assert.Contains("id='imgBeingSeen'", desk)
        ' CallFrom=Dietary still lists the patients but drops the appointment summary and the
        ' being-seen control. Its Total Out-Patients count is 4, one for each seeded visit.
        Dim dietary As String = AskDesk("EMR-Op-App", "Screen=Op&CallFrom=Dietary")
        Assert.Contains("Mr. RAVI KUMAR", dietary)
        Assert.DoesNotContain("Today's Appointments", dietary)
        Assert.DoesNotContain("id='imgBeingSeen'", dietary)
        Assert.Matches("<div class='SummaryCount'>4</div>\s*<div class='SummaryNote'><b class='DocName'>Total Out-Patients</b></div>", dietary)
    End Sub

    <Fact>
    Public Sub ReferenceListShowsThePatientsReferredToTheDoctor()
        ' RefList=Y lists only admissions referred to Doc, so Mohan shows and Ravi, Doc's own
        ' admission, does not.
        Dim answer As String = AskDesk("EMR-Op-App", "Screen=Ip&RefList=Y")
        Assert.Contains("data-visitno='A5-IP3' data-ptno='A5-P3'", answer)
        Assert.Contains(">Reference</Div>", answer)
        Assert.DoesNotContain("A5-P1", answer)
    End Sub

    <Fact>
    Public Sub CareDeskEmergencyAndObservationLists()
        Dim er As String = AskDesk("CDGetCaredeskPatients", "Doccode=A5-D1&Screen=Op&UserCode=A5-U1&PageCode=ERLIST&TriageCat=A5T")
        Assert.Contains("Mr. MOHAN LAL", er)
        Assert.Contains("background-color:#A5A5A5;", er)
        Assert.DoesNotContain("RAVI KUMAR", er)
        Dim ob As String = AskDesk("CDGetCaredeskPatients", "Doccode=A5-D1&Screen=Op&UserCode=A5-U1&PageCode=OBLIST")
        Assert.Contains("Mr. LILA RAO", ob)
        Assert.Contains("<td>OBS ROOM</td>", ob)
        Assert.DoesNotContain("RAVI KUMAR", ob)
    End Sub

    <Fact>
    Public Sub UnreadableDateMeansTodayAndAnotherDayHasNoVisits()
        ' %2F is an escaped slash. 99/99/9999 is not a date, and the list is expected to fall back
        ' to today's visits.
        Assert.Contains("Mr. RAVI KUMAR", AskDesk("EMR-Op-App", "Screen=Op&Date=99%2F99%2F9999"))
        ' The invariant culture keeps dd/MM/yyyy with slashes whatever the machine's culture. No
        ' visit is seeded for yesterday, so the empty-list message is expected.
        Dim yesterday As String = Date.Today.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        Dim past As String = AskDesk("EMR-Op-App", "Screen=Op&Date=" & Uri.EscapeDataString(yesterday))
        Assert.DoesNotContain("RAVI KUMAR", past)
        Assert.Contains("No patients consulted yet for today !", past)
    End Sub

    <Fact>
    Public Sub DictionaryFindsWordsThatBeginWithTheWord()
        ' CurPos=6 is the length of A5PNEU and appears twice in each InsertWord call. The typed
        ' prefix is expected in red, followed by the rest of the word.
        Dim answer As String = AskDesk("Dictionary", "Word=A5PNEU&TextObj=txtNotes&CurPos=6")
        Assert.Contains("<li><a href=""javascript:InsertWord('A5PNEUMONIA','txtNotes',6,6);""><span style='color:red'>A5PNEU</span>MONIA</a></li>", answer)
        Assert.Contains("A5PNEUMOTHORAX", answer)
        Assert.Equal("", AskDesk("Dictionary", "Word=A5XYZ&TextObj=txtNotes&CurPos=5").Trim())
    End Sub

    <Fact>
    Public Sub TemplatesFindTheTypesKeywords()
        ' The description sits in the hidden div KeyId1, and InsertWord names that div as its last
        ' argument.
        Dim answer As String = AskDesk("Templates", "TemplateType=A5CMP&Word=FE&TextObj=txtNotes&CurPos=2")
        Assert.Contains("<div id='KeyId1' style='display:none'>Fever &amp; chills since 3 days</div>", answer)
        Assert.Contains("InsertWord('FEV','txtNotes',2,2,'KeyId1');", answer)
        Assert.Equal("", AskDesk("Templates", "TemplateType=A5CMP&Word=ZZ&TextObj=txtNotes&CurPos=2").Trim())
    End Sub

End Class
