''' <summary>
''' The speciality summaries of a visit: EMR_AntenatalSummary, EMR-Gynecology, EMR-Infertility,
''' EMR-EyeExamSummary and EMR-EyeExaminSummary. Dr A7-D1 saw Meera (A7-P1) in visit 7701
''' (consultation 77001, 02/11/2026) and 7702 (consultation 77002, 05/12/2026); Sita (A7-P2) has
''' a visit 7703 with no summary data.
''' </summary>
<Collection("App")>
Public Class ClinicalSummaryPart2Tests

    ''' <summary>
    ''' Fixture shared by the "App" collection, giving database access and signed-in clients.
    ''' </summary>
    Private ReadOnly app As AppFixture
    ''' <summary>
    ''' The flag is Shared across the per-test instances, so the visits are seeded once per run.
    ''' </summary>
    Private Shared seeded As Boolean = False

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
        ' Seeding runs under a lock on the class type, with the flag read inside it, so
        ' constructors that run at the same time insert the rows only once.
        SyncLock GetType(ClinicalSummaryPart2Tests)
            If seeded Then Return
            ' Visits 7701 and 7702 belong to A7-P1 with the same doctor, in different months.
            ' Visit 7703 of A7-P2 has no speciality rows. The date-range and view-all tests rely
            ' on the two A7-P1 visits falling in different months.
            app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE) VALUES (7701, 'A7-P1', 'A7-D1', 'A7-H', '2026-11-02 10:00'), (7702, 'A7-P1', 'A7-D1', 'A7-H', '2026-12-05 10:00'), (7703, 'A7-P2', 'A7-D1', 'A7-H', '2026-11-02 11:00')")
            ' VISIT_NO is text here while VS_SLNO is numeric. OPC_OTHERDIAGNOSIS is the text that
            ' the antenatal summary of 77001 is expected to show.
            app.Sql("INSERT INTO OPCONSULT (OPN_KEY, VISIT_NO, PT_NO, DO_CODE, OPC_COMPLAINT, OPC_OUTSIDEINV, OPC_OTHERDIAGNOSIS) VALUES (77001, '7701', 'A7-P1', 'A7-D1', 'PAIN ABDOMEN', 'SCAN DONE OUTSIDE', 'G2P1 AT 22 WEEKS')")
            ' This consultation has a complaint only. BACK ACHE is what marks visit 7702 in the
            ' gynecology answers.
            app.Sql("INSERT INTO OPCONSULT (OPN_KEY, VISIT_NO, PT_NO, DO_CODE, OPC_COMPLAINT) VALUES (77002, '7702', 'A7-P1', 'A7-D1', 'BACK ACHE')")
            ' MS_CODE A7-MS in the next row refers to this code, and the summary shows its text,
            ' MARRIED.
            app.Sql("INSERT INTO MARITAL_STATUS (MARITALSTATUSCODE, MARITALSTATUS) VALUES ('A7-MS', 'MARRIED')")
            ' Gynecology: visit 7701 with obstetric and family history, visit 7702 with a complaint only.
            app.Sql("INSERT INTO GYNECOLOGY (GY_SLNO, PT_NO, DO_CODE, VISIT_NO, OPN_KEY, G_VALUE, P_VALUE, MS_CODE, LMP, DM) VALUES (7701, 'A7-P1', 'A7-D1', '7701', 77001, '2', '1', 'A7-MS', '2026-10-01', 'MOTHER')")
            ' This row holds keys only. The summary of 7702 keeps the complaint and the Gynecology
            ' History heading, with no obstetric, family or marital rows.
            app.Sql("INSERT INTO GYNECOLOGY (GY_SLNO, PT_NO, DO_CODE, VISIT_NO, OPN_KEY) VALUES (7702, 'A7-P1', 'A7-D1', '7702', 77002)")
            ' Infertility: visit 7701 with obstetric history and a semen analysis, visit 7702 without.
            app.Sql("INSERT INTO INFERTILITY (IF_SLNO, PT_NO, DO_CODE, VSC_SLNO, OPN_KEY, IN_PAIN, IN_CLOT, IFN_WEIGHT, IFN_HEIGHT, IFC_ADVICE) VALUES (7701, 'A7-P1', 'A7-D1', '7701', 77001, 'H', 'N', 64, 160, 'FOLIC ACID DAILY')")
            ' This row has no pain value and no obstetric or semen rows, so the summary of 7702 is
            ' expected to show the advice alone.
            app.Sql("INSERT INTO INFERTILITY (IF_SLNO, PT_NO, DO_CODE, VSC_SLNO, OPN_KEY, IFC_ADVICE) VALUES (7702, 'A7-P1', 'A7-D1', '7702', 77002, 'REVIEW IN A MONTH')")
            ' This obstetric row of 77001 is what brings the Obst H/O section and LIVE-BOY into
            ' the summary.
            app.Sql("INSERT INTO INFERTILITY_OBST (PT_NO, DO_CODE, VSC_SLNO, OPN_KEY, OBST_SLNO, OBST_SPONTANIOUS, OBST_LBIRTH) VALUES ('A7-P1', 'A7-D1', '7701', 77001, 1, 'SPONT-YES', 'LIVE-BOY')")
            app.Sql("INSERT INTO INFERTILITY_SEMEN (ISN_SLNO, PT_NO, DO_CODE, VSC_SLNO, OPN_KEY, ISD_DATE, ISC_VOLUME) VALUES (7701, 'A7-P1', 'A7-D1', '7701', 77001, '2026-11-01', '2.5 ML')")
            ' Antenatal: notes of consultation 77001, courses, previous pregnancy and lab remarks of Meera.
            app.Sql("INSERT INTO ANTENATAL_NOTES (OPN_KEY, PT_NO, DO_CODE, IP_NO, LMP, EDD, GRAVIDA, ANC_ALLERGIES, DT_CIRCUM, DT_CIRCUMREM) VALUES (77001, 'A7-P1', 'A7-D1', '7701', '2026-06-01', '2027-03-08', 2, 'PENICILLIN', 'Y', 'AFTER DISCHARGE')")
            ' This note has no LMP, so its notes section is expected to be left out, while the
            ' review text still appears.
            app.Sql("INSERT INTO ANTENATAL_NOTES (OPN_KEY, PT_NO, DO_CODE, IP_NO, ANC_REVIEW) VALUES (77002, 'A7-P1', 'A7-D1', '7702', 'REVIEW IN 2 WEEKS')")
            ' There is one course under each consultation. The summary asked for 77001 is expected
            ' to list the dates of both.
            app.Sql("INSERT INTO ANTENATAL_COURSE (AC_SLNO, PT_NO, OPN_KEY, AC_DATE, AC_WEIGHT, AC_BP) VALUES (7701, 'A7-P1', 77001, '2026-11-02', 62.5, '120/80'), (7702, 'A7-P1', 77002, '2026-12-05', 64, '118/76')")
            app.Sql("INSERT INTO ANTENATAL_PREV_PREGNANCY (PP_SLNO, PT_NO, OPN_KEY, PP_YEAR, PP_GENDER, PP_DELTYPE) VALUES (7701, 'A7-P1', 77001, 2022, 'M', 'NORMAL DELIVERY')")
            ' This row carries no OPN_KEY, yet its haemoglobin value 11.2 is expected in the
            ' summary of 77001.
            app.Sql("INSERT INTO OBSTETRICS_REMARKS (OR_SLNO, PT_NO, ORD_DATE, ORC_HAEMOGLOBIN) VALUES (7701, 'A7-P1', '2026-10-20', '11.2')")
            ' Eye: visit 7701 with vision and pressure, visit 7702 with refraction; findings of 7701.
            app.Sql("INSERT INTO EYE_EXAM (EE_SLNO, PT_NO, DO_CODE, VISIT_NO, EED_DATE, RE_VA_UNAIDED, LE_VA_UNAIDED, RE_IOP, EEC_REMARKS) VALUES (7701, 'A7-P1', 'A7-D1', '7701', '2026-11-02', '6/9', '6/6', '14', 'GLASSES ADVISED')")
            ' This visit has refraction only, so 7702 shows Sphere but no Visual Acuity section.
            app.Sql("INSERT INTO EYE_EXAM (EE_SLNO, PT_NO, DO_CODE, VISIT_NO, EED_DATE, RE_SPH, LE_SPH) VALUES (7702, 'A7-P1', 'A7-D1', '7702', '2026-12-05', '-1.25', '-1.00')")
            ' These are lens findings and a diagnosis only. Anterior Segment is expected, but
            ' Posterior Segment and Advice are not.
            app.Sql("INSERT INTO EYE_EXAMINATION (EX_SLNO, PT_NO, DO_CODE, VISIT_NO, EXD_DATE, RE_LENS, LE_LENS, EXC_DIAGNOSIS) VALUES (7701, 'A7-P1', 'A7-D1', '7701', '2026-11-02', 'IMMATURE CATARACT', 'CLEAR', 'CATARACT RIGHT EYE')")
            seeded = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Signs in afresh for each call and disposes the client before the answer string is returned,
    ''' so no session carries over between summaries.
    ''' </summary>
    Private Function Summary(ByVal reqType As String, ByVal query As String) As String
        Using client = app.SignedInClient("A7-U1", "A7-H", "A7-D1")
            Return app.Ask(client, reqType, query)
        End Using
    End Function

    ''' <summary>
    ''' Each summary is checked against two fragments, one early in the page and one from its later
    ''' data.
    ''' </summary>
    <Theory>
    <InlineData("EMR-Gynecology", "pt_no=A7-P1&VisitNo=7701&opnkey=77001&DoCode=A7-D1", "PAIN ABDOMEN</td>", "<tr><td style='width:25%;'>Marital Status</td><td>:</td><td>MARRIED</td></tr>")>
    <InlineData("EMR-Infertility", "pt_no=A7-P1&VisitNo=7701&opnkey=77001&DoCode=A7-D1", "LIVE-BOY", "<td>FOLIC ACID DAILY</td>")>
    <InlineData("EMR_AntenatalSummary", "PTNO=A7-P1&OPNKEY=77001&DoCode=A7-D1", "<td colspan='3'>: PENICILLIN</td>", "<td class='TableData'>NORMAL DELIVERY</td>")>
    <InlineData("EMR-EyeExamSummary", "pt_no=A7-P1&VisitNo=7701&DoCode=A7-D1&Type=", "<tr><td style='width:25%;'>Unaided</td><td>6/9</td><td>6/6</td></tr>", "GLASSES ADVISED</td>")>
    <InlineData("EMR-EyeExaminSummary", "pt_no=A7-P1&VisitNo=7701&DoCode=A7-D1", "<tr><td style='width:25%;'>Lens</td><td>IMMATURE CATARACT</td><td>CLEAR</td></tr>", "CATARACT RIGHT EYE</td>")>
    Public Sub SummaryShowsTheVisitsEntries(ByVal reqType As String, ByVal query As String, ByVal expected1 As String, ByVal expected2 As String)
        Dim answer As String = Summary(reqType, query)
        Assert.Contains(expected1, answer)
        Assert.Contains(expected2, answer)
    End Sub

    <Fact>
    Public Sub GynecologySectionsShowOnlyWithTheirData()
        ' Visit 7701 has obstetric and family data. Those sections and their rows must appear, and
        ' social history must not.
        Dim full As String = Summary("EMR-Gynecology", "pt_no=A7-P1&VisitNo=7701&opnkey=77001&DoCode=A7-D1")
        Assert.Contains(">Obst History</div>", full)
        Assert.Contains("<tr><td style='width:25%;'>G</td><td>:</td><td>2</td></tr>", full)
        Assert.Contains("<tr><td>L M P </td><td>:</td><td>01/10/2026</td></tr>", full)
        Assert.Contains(">Family History</div>", full)
        Assert.DoesNotContain(">Social History</div>", full)
        ' Visit 7702 has keys only, so only the history heading and the complaint remain.
        Dim bare As String = Summary("EMR-Gynecology", "pt_no=A7-P1&VisitNo=7702&opnkey=77002&DoCode=A7-D1")
        Assert.Contains("BACK ACHE</td>", bare)
        Assert.Contains(">Gynecology History</div>", bare)
        Assert.DoesNotContain(">Obst History</div>", bare)
        Assert.DoesNotContain(">Family History</div>", bare)
        Assert.DoesNotContain("Marital Status", bare)
    End Sub

    <Fact>
    Public Sub GynecologyByDateShowsEachVisitUnderItsDate()
        ' VIEWALL sends no visit or key and is expected to list each visit of the patient under
        ' its own date heading.
        Dim all As String = Summary("EMR-Gynecology", "pt_no=A7-P1&DoCode=A7-D1&EntryFrom=VIEWALL")
        Assert.Contains("<div class='SubText'>05/12/2026</div>", all)
        Assert.Contains("<div class='SubText'>02/11/2026</div>", all)
        ' DSEARCH takes a day-first range, with the slashes URL-encoded as %2F. The range holds
        ' only the later visit, so only its complaint appears.
        Dim december As String = Summary("EMR-Gynecology", "pt_no=A7-P1&DoCode=A7-D1&EntryFrom=DSEARCH&FromD=01%2F12%2F2026&ToD=31%2F12%2F2026")
        Assert.Contains("BACK ACHE", december)
        Assert.DoesNotContain("PAIN ABDOMEN", december)
    End Sub

    <Fact>
    Public Sub InfertilityLeavesOutObstetricHistoryAndPainWithoutData()
        ' Visit 7701 has an obstetric row and a pain value. Visit 7702 has neither, so both
        ' sections are expected to vanish there.
        Dim full As String = Summary("EMR-Infertility", "pt_no=A7-P1&VisitNo=7701&opnkey=77001&DoCode=A7-D1")
        Assert.Contains("Obst H/O", full)
        Assert.Contains("<div class='PrintSubTitle'>Pain</div>+++", full)
        Dim bare As String = Summary("EMR-Infertility", "pt_no=A7-P1&VisitNo=7702&opnkey=77002&DoCode=A7-D1")
        Assert.Contains("REVIEW IN A MONTH", bare)
        Assert.DoesNotContain("Obst H/O", bare)
        Assert.DoesNotContain("LIVE-BOY", bare)
        Assert.DoesNotContain("<div class='PrintSubTitle'>Pain</div>", bare)
    End Sub

    <Fact>
    Public Sub AntenatalShowsNotesCoursesAndRemarksWhenThere()
        ' Expected here are the LMP day first, both course dates, the haemoglobin remark, the
        ' consultation's other diagnosis and the circumcision remark.
        Dim answer As String = Summary("EMR_AntenatalSummary", "PTNO=A7-P1&OPNKEY=77001&DoCode=A7-D1")
        Assert.Contains("<td  style='width:14%;'>: 01/06/2026</td>", answer)
        Assert.Contains("<td class='TableData'>02/11/2026</td>", answer)
        Assert.Contains("<td class='TableData'>05/12/2026</td>", answer)
        Assert.Contains("<td class='TableData'>11.2</td>", answer)
        Assert.Contains("G2P1 AT 22 WEEKS", answer)
        Assert.Contains("<td colspan='3'>:AFTER DISCHARGE</td>", answer)
        ' Consultation 77002 has notes without an LMP: the notes section is left out.
        Dim noLmp As String = Summary("EMR_AntenatalSummary", "PTNO=A7-P1&OPNKEY=77002&DoCode=A7-D1")
        Assert.DoesNotContain("Antenatal Notes", noLmp)
        Assert.Contains("REVIEW IN 2 WEEKS", noLmp)
    End Sub

    <Fact>
    Public Sub AntenatalOfAnotherPatientShowsNoneOfMeeras()
        ' This asks for patient A7-P2 with OPNKEY=0. None of A7-P1's courses, pregnancies or
        ' allergy may show.
        Dim answer As String = Summary("EMR_AntenatalSummary", "PTNO=A7-P2&OPNKEY=0&DoCode=A7-D1")
        Assert.DoesNotContain("Previous Pregnancies", answer)
        Assert.DoesNotContain("Antenatal Courses", answer)
        Assert.DoesNotContain("PENICILLIN", answer)
    End Sub

    <Fact>
    Public Sub EyeSummariesShowOnlyTheSectionsWithData()
        ' An empty Type asks for one visit. Visit 7701 has vision and pressure but no refraction.
        Dim first As String = Summary("EMR-EyeExamSummary", "pt_no=A7-P1&VisitNo=7701&DoCode=A7-D1&Type=")
        Assert.Contains(">Visual Acuity</div>", first)
        Assert.Contains("<tr><td style='width:25%;'>IOP (mm Hg)</td><td>14</td><td></td></tr>", first)
        Assert.DoesNotContain(">Refraction</div>", first)
        Dim second As String = Summary("EMR-EyeExamSummary", "pt_no=A7-P1&VisitNo=7702&DoCode=A7-D1&Type=")
        Assert.Contains("<tr><td style='width:25%;'>Sphere</td><td>-1.25</td><td>-1.00</td></tr>", second)
        Assert.DoesNotContain(">Visual Acuity</div>", second)
        ' Type=ALL is expected to list both visits, each under its date heading.
        Dim all As String = Summary("EMR-EyeExamSummary", "pt_no=A7-P1&VisitNo=7701&DoCode=A7-D1&Type=ALL")
        Assert.Contains("<div class='SubText'>05/12/2026</div>", all)
        Assert.Contains("<div class='SubText'>02/11/2026</div>", all)
        Dim findings As String = Summary("EMR-EyeExaminSummary", "pt_no=A7-P1&VisitNo=7701&DoCode=A7-D1")
        Assert.Contains(">Anterior Segment</div>", findings)
        Assert.DoesNotContain(">Posterior Segment</div>", findings)
        Assert.DoesNotContain(">Advice<", findings)
    End Sub

    <Theory>
    <InlineData("EMR-Gynecology", "pt_no=A7-P2&VisitNo=7701&opnkey=77001&DoCode=A7-D1", "There is no Gynecology Summary available.")>
    <InlineData("EMR-Infertility", "pt_no=A7-P2&VisitNo=7701&opnkey=77001&DoCode=A7-D1", "There is no Infertility Summary available.")>
    <InlineData("EMR-EyeExamSummary", "pt_no=A7-P2&VisitNo=7701&DoCode=A7-D1&Type=", "There is no Eye Examination Summary available.")>
    <InlineData("EMR-EyeExaminSummary", "pt_no=A7-P2&VisitNo=7703&DoCode=A7-D1", "There is no Eye Examination Findings available.")>
    Public Sub AnotherPatientsVisitShowsNothingOfMeeras(ByVal reqType As String, ByVal query As String, ByVal expected As String)
        ' Each query names A7-P2 but keys of A7-P1's visit, except the findings case, which uses
        ' A7-P2's own visit 7703. The answer must be the no-data div and must not mention A7-P1.
        Dim answer As String = Summary(reqType, query)
        Assert.Contains("<div id='divNoData'>" & expected & "</div>", answer)
        Assert.DoesNotContain("A7-P1", answer)
    End Sub

End Class
