Imports System.IO

''' <summary>
''' Clinical summaries, part 1: the nurses' assessment (out-patient and ER), allergies with the
''' patient's remarks, lab results and the in-patient and out-patient treatment summaries.
''' </summary>
<Collection("App")>
Public Class ClinicalSummaryTests

    ''' <summary>
    ''' Shared fixture that every test here uses to seed rows, sign in and send requests; the
    ''' fixture and its rows outlive a single test, so each test uses its own patient and doctor
    ''' codes to keep its data apart.
    ''' </summary>
    Private ReadOnly app As AppFixture

    ''' <summary>
    ''' xUnit passes in the fixture of the "App" collection; it is the only dependency and is kept
    ''' as is.
    ''' </summary>
    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    Private Sub AddNurseAssessment(ByVal ptNo As String, ByVal doCode As String, ByVal mhCode As String, ByVal userCode As String)
        app.Sql("INSERT INTO USERS (US_CODE, USC_NAME) VALUES (@p0, @p1)", userCode, "Nurse " & userCode)
        app.Sql("INSERT INTO NURSES_ASSESSMENT (NA_CODE, PT_NO, DO_CODE, MH_CODE, ENT_DATE, US_CODE, NURSE_NOTES, NAC_COMPLAINT, MODE_ARRIVAL, OPN_PULSE, TRIAGE) VALUES ('NA', @p0, @p1, @p2, '2026-11-05 10:30:00', @p3, 'Calm and oriented', 'Headache since morning', 'W', 72, @p4)", ptNo, doCode, mhCode, userCode, "T" & ptNo)
        ' Seeded after the assessment that points to it; both rows are in place before any request
        ' is made.
        app.Sql("INSERT INTO TRIAGE_MASTER (TRIAGEDEFAULT, TRIAGENAME) VALUES (@p0, @p1)", "T" & ptNo, "Urgent " & ptNo)
    End Sub

    ''' <summary>
    ''' The two requests name the doctor and hospital with different query keys: DoCode and HoCode
    ''' for the EMR request, SelDoCode and Mhcode for the ER one. Everything else, including the
    ''' expected HTML, is the same for both.
    ''' </summary>
    <Theory>
    <InlineData("EMR-NursesAssessment", "DoCode", "HoCode", "D-NA1")>
    <InlineData("ER-NursesAssessment", "SelDoCode", "Mhcode", "D-NA2")>
    Public Sub NursesAssessmentShowsTheEntryOfTheDay(ByVal reqType As String, ByVal doctorKey As String, ByVal hospitalKey As String, ByVal ptNo As String)
        AddNurseAssessment(ptNo, ptNo & "-D", ptNo & "-H", ptNo & "-U")
        app.Sql("INSERT INTO NURSES_PAIN_CHARACTER (NCH_CODE, NCH_DESC) VALUES (@p0, 'Throbbing')", ptNo)
        app.Sql("INSERT INTO NURSES_PAIN (NA_CODE, NA_SLNO, NP_LOCATION, NCH_CODE) SELECT 'NA', NA_SLNO, 'Forehead', @p0 FROM NURSES_ASSESSMENT WHERE PT_NO = @p0", ptNo)
        ' A later entry of the day with nothing to show leaves the earlier one shown.
        app.Sql("INSERT INTO NURSES_ASSESSMENT (NA_CODE, PT_NO, DO_CODE, MH_CODE, ENT_DATE, US_CODE) VALUES ('NA', @p0, @p1, @p2, '2026-11-05 11:00:00', @p3)", ptNo, ptNo & "-D", ptNo & "-H", ptNo & "-U")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            ' EntryDate is day/month/year, so 05/11/2026 selects the rows stored on 2026-11-05.
            Dim answer As String = app.Ask(client, reqType, "pt_no=" & ptNo & "&" & doctorKey & "=" & ptNo & "-D&" & hospitalKey & "=" & ptNo & "-H&EntryDate=05/11/2026&VisitNo=V1")
            ' The time shown is 10:30, the first entry, even though an 11:00 entry exists for the
            ' same day.
            Assert.Contains("05/11/2026 10:30:00 AM<label style='float:right;'> By :Nurse " & ptNo & "-U</label>", answer)
            Assert.Contains("<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >Headache since morning</td></tr>", answer)
            Assert.Contains("<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >Calm and oriented</td></tr>", answer)
            Assert.Contains("<td>Mode of Arrival:</td><td><b>Wheel Chair</b></td>", answer)
            Assert.Contains("<td class='TableData' >Forehead</td>", answer)
            Assert.Contains("<td class='TableData' >Throbbing</td>", answer)
            Assert.Contains("<tr><td>Triage Category</td><td>:<b>Urgent " & ptNo & "</b></td></tr>", answer)
        End Using
    End Sub

    ''' <summary>
    ''' One assessment is seeded, and each request changes one filter: first the date (06/11 instead
    ''' of 05/11), then the doctor (D-OTHER). Both must give the no-data message.
    ''' </summary>
    <Fact>
    Public Sub NursesAssessmentOfAnotherDayOrDoctorIsNotShown()
        AddNurseAssessment("D-NA3", "D-NA3-D", "D-NA3-H", "D-NA3-U")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            Dim otherDay As String = app.Ask(client, "EMR-NursesAssessment", "pt_no=D-NA3&DoCode=D-NA3-D&HoCode=D-NA3-H&EntryDate=06/11/2026")
            Assert.Equal("<div id='divNoData'>There is no Nurses Assessment available.</div>", otherDay.Trim())
            Dim otherDoctor As String = app.Ask(client, "EMR-NursesAssessment", "pt_no=D-NA3&DoCode=D-OTHER&HoCode=D-NA3-H&EntryDate=05/11/2026")
            Assert.Equal("<div id='divNoData'>There is no Nurses Assessment available.</div>", otherDoctor.Trim())
        End Using
    End Sub

    <Fact>
    Public Sub NursesAssessmentOfAPatientWithNothingRecordedSaysSo()
        ' No rows exist for D-NONE, so the answer must be only the no-data div, compared after
        ' trimming whitespace.
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            Dim answer As String = app.Ask(client, "EMR-NursesAssessment", "pt_no=D-NONE&DoCode=D-D1&HoCode=D-H1&EntryDate=05/11/2026")
            Assert.Equal("<div id='divNoData'>There is no Nurses Assessment available.</div>", answer.Trim())
        End Using
    End Sub

    <Fact>
    Public Sub NursesAssessmentShowsAllergiesNextOfKinAndImmunizations()
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, CONTACTPERSON, CONTACTNO) VALUES ('D-NA4', 'Ann', 'Bob Kin', '0507777')")
        ' ALLERGYTYPE 'D' with a generic and a brand name is expected as "1.Penicillin (Amoxil)",
        ' with both names capitalised. The '&' in the remarks must come out HTML-encoded as
        ' "&amp;".
        app.Sql("INSERT INTO ALLERGY (PT_NO, ALLERGYTYPE, GENERICNAME, MEDICINEITEM, REMARKS) VALUES ('D-NA4', 'D', 'penicillin', 'amoxil', 'rash & itching')")
        ' A type 'F' allergy has only OTHERALLERGY; it is expected under a "Food" subtitle as "1.
        ' Peanuts".
        app.Sql("INSERT INTO ALLERGY (PT_NO, ALLERGYTYPE, OTHERALLERGY) VALUES ('D-NA4', 'F', 'peanuts')")
        app.Sql("INSERT INTO IMMUNIZATION (PT_NO, VACCINATION, GIVEN_DATE, GIVEN_REMARKS) VALUES ('D-NA4', 'BCG', '2026-01-10', 'left arm')")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            Dim answer As String = app.Ask(client, "EMR-NursesAssessment", "pt_no=D-NA4&DoCode=D-D1&HoCode=D-H1&EntryDate=05/11/2026")
            Assert.Contains("<tr><td class='TableData' >1.Penicillin (Amoxil) <br /><label style='color:Black;word-break: break-word;'> Remarks :rash &amp; itching</label></td></tr>", answer)
            Assert.Contains("<tr><td  class='PrintSubTitle'>Food</td></tr>", answer)
            Assert.Contains("<tr><td class='TableData' >1. Peanuts</td></tr>", answer)
            Assert.Contains("<tr><td >Bob Kin</td></tr>", answer)
            Assert.Contains("<tr><td >0507777</td></tr>", answer)
            ' The stored date 2026-01-10 must be shown day first, as 10/01/2026.
            Assert.Contains("10/01/2026", answer)
            Assert.Contains("left arm", answer)
        End Using
    End Sub

    <Fact>
    Public Sub AllergyAndRemarkDetailsShowAllergiesReferencesAndTheAlert()
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('D-AL-D', 'Dr Allergy')")
        app.Sql("INSERT INTO DOCTOR_SETTINGS (DO_CODE, ShowSignificantData, NKA) VALUES ('D-AL-D', 1, 'Y')")
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTALERT, PTALERTREMARKS) VALUES ('D-AL1', 'Al', 'Y', 'Fall risk')")
        app.Sql("INSERT INTO ALLERGY (PT_NO, ALLERGYTYPE, GENERICNAME, REMARKS) VALUES ('D-AL1', 'D', 'aspirin', 'wheezing')")
        ' A type 'E' allergy is expected as "Environment (Dust) ", with the category name first.
        app.Sql("INSERT INTO ALLERGY (PT_NO, ALLERGYTYPE, OTHERALLERGY) VALUES ('D-AL1', 'E', 'dust')")
        app.Sql("INSERT INTO EXTERNAL_REFERENCE (VISIT_NO, PT_NO, DO_CODE, VSD_DATE, RHC_DESC, REF_DOCNAME, COMMENTS, REF_MAILSEND) VALUES ('D-V1', 'D-AL1', 'D-AL-D', '2026-11-03', 'City Hospital', 'Dr Who', 'cardiology review', 'Y')")
        app.Sql("INSERT INTO VITALS (PT_NO, VISIT_NO, OPIP, MH_CODE, VSD_DATE, PULSE) VALUES ('D-AL1', 'D-V1', 'O', 'D-AL-H', '2026-11-03 09:30:00', 150)")
        app.Sql("INSERT INTO VITALS_PANIC (MH_CODE, PULSE_PANIC_MIN, PULSE_PANIC_MAX) VALUES ('D-AL-H', 50, 120)")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-AL-D")
            Dim answer As String = app.Ask(client, "EMR-LoadAllergyAndPatientRemarkDetails", "PtNo=D-AL1&VisitNo=D-V1&DoCode=D-AL-D&CallFrom=EMR")
            Assert.Contains("Aspirin<br /><label style='color:Black;word-break: break-word;'> Remarks :wheezing</label>", answer)
            Assert.Contains("Environment (Dust) ", answer)
            Assert.Contains(">City Hospital</td>", answer)
            Assert.Contains(">cardiology review</td>", answer)
            Assert.Contains(">Dr Allergy</td>", answer)
            Assert.Contains("<div style='height:80px;overflow-y:auto;color:red'>Fall risk</div>", answer)
            Assert.Contains("<td> Pulse(/min) </td>", answer)
            Assert.Contains("<td > < 50.00 ,  > 120.00</td>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub AllergyAndRemarkDetailsAreEmptyWhenTheDoctorHidesSignificantData()
        ' Doctor D-AL-NONE has no DOCTOR_SETTINGS row in this test, and the answer must be exactly
        ' empty even though the patient has an allergy. No no-data message is expected.
        app.Sql("INSERT INTO ALLERGY (PT_NO, ALLERGYTYPE, GENERICNAME) VALUES ('D-AL2', 'D', 'aspirin')")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-AL-NONE")
            Assert.Equal("", app.Ask(client, "EMR-LoadAllergyAndPatientRemarkDetails", "PtNo=D-AL2&VisitNo=D-V1&DoCode=D-AL-NONE&CallFrom=EMR"))
        End Using
    End Sub

    ''' <summary>
    ''' Three tests call this helper with the same keys. The ON DUPLICATE KEY UPDATE form, which
    ''' sets a column to itself, leaves an existing row unchanged instead of failing on a key that
    ''' is already there.
    ''' </summary>
    Private Sub AddLabTests()
        app.Sql("INSERT INTO PROCEDURE_GROUP (PG_CODE, PGC_DESC) VALUES ('D-LG', 'Biochemistry D') ON DUPLICATE KEY UPDATE PGC_DESC = PGC_DESC")
        ' PDC_PRINT, not PDC_DESC, is the name the assertions expect ("Glucose Fasting", "USG
        ' Report"). The test is 'N', a valued result, while the next one is 'R', a report.
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_PRINT, PDC_REPTYPE, PG_CODE) VALUES ('D-LT1', 'Glucose', 'Glucose Fasting', 'N', 'D-LG') ON DUPLICATE KEY UPDATE PDC_DESC = PDC_DESC")
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_PRINT, PDC_REPTYPE, PG_CODE) VALUES ('D-LT2', 'Ultrasound report', 'USG Report', 'R', 'D-LG') ON DUPLICATE KEY UPDATE PDC_DESC = PDC_DESC")
    End Sub

    <Fact>
    Public Sub LabResultShowsValuesAndTheResultDocument()
        AddLabTests()
        Dim folder As String = Path.Combine(app.RunDir, "labdocs")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "usg1.rtf"), "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Impression: \b normal liver\b0\par No focal lesion}")
        ' A result of 250 against a range of 70 to 110 is expected in a red span. The range is
        ' printed as "70-110" from the two range columns.
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, TSN_RESULT, TSN_FROM_NORM, TSN_TO_NORM, TSC_UNITS) VALUES ('D-LS1', 1, 'D-LP1', 'D-LD1', '2026-10-01 09:00:00', 'D-LT1', 250, 70, 110, 'mg/dl')")
        ' Both rows share BMC_SLNO and date and differ in BMC_CNT, so they appear in the same
        ' 01/10/2026 section under the "Biochemistry D" group.
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, TSC_RESULTINFILE, TSC_RESULTFILEPATH, TSC_RESULTFILENAME) VALUES ('D-LS1', 2, 'D-LP1', 'D-LD1', '2026-10-01 09:00:00', 'D-LT2', 'Y', @p0, 'usg1.rtf')", folder)
        Using client = app.SignedInClient("D-U1", "D-H1", "D-LD1")
            Dim answer As String = app.Ask(client, "EMR_GETLoadLabResult", "FDate=01/10/2026&TDate=01/10/2026&PT_NO=D-LP1&docode=D-LD1")
            Assert.Contains("<h4>Investigation Result - 01/10/2026 ", answer)
            Assert.Contains("<div  id='DivGroup' class='SubText' >Biochemistry D</div>", answer)
            Assert.Contains("<td class='TableData' nowrap=''>Glucose Fasting</td><td  class='TableData FB'><span style='color:red'>250  </span></td><td class='TableData'>70-110</td><td class='TableData'>mg/dl      </td>", answer)
            Assert.Contains("<div class='Items'>USG Report <span class='TLabel'>01/10/2026 09:00:00 AM</span></div>Impression: <b>normal liver</b><br />No focal lesion", answer)
        End Using
    End Sub

    <Fact>
    Public Sub LabResultWhoseDocumentIsMissingShowsNoText()
        AddLabTests()
        ' Points to a folder that is never created. The report item must still appear, with its
        ' header followed directly by the closing divs and no text.
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, TSC_RESULTINFILE, TSC_RESULTFILEPATH, TSC_RESULTFILENAME) VALUES ('D-LS2', 1, 'D-LP2', 'D-LD1', '2026-10-02 09:00:00', 'D-LT2', 'Y', @p0, 'gone.rtf')", Path.Combine(app.RunDir, "labdocs-none"))
        Using client = app.SignedInClient("D-U1", "D-H1", "D-LD1")
            Dim answer As String = app.Ask(client, "EMR_GETLoadLabResult", "FDate=02/10/2026&TDate=02/10/2026&PT_NO=D-LP2&docode=D-LD1")
            Assert.Contains("<div class='Items'>USG Report <span class='TLabel'>02/10/2026 09:00:00 AM</span></div></div></div>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub LabResultHiddenByAnotherDoctorIsLeftOutOnTheWebAndMarkedElsewhere()
        AddLabTests()
        ' The result is hidden (TSC_RESULTHIDE 'Y') and belongs to D-LD-OWNER. The three requests
        ' below differ only in docode and Module.
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, TSN_RESULT, TSC_RESULTHIDE) VALUES ('D-LS3', 1, 'D-LP3', 'D-LD-OWNER', '2026-10-03 09:00:00', 'D-LT1', 95, 'Y')")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-LD-OTHER")
            ' With Module=WE, another doctor gets no row for the test at all.
            Dim other As String = app.Ask(client, "EMR_GETLoadLabResult", "FDate=03/10/2026&TDate=03/10/2026&PT_NO=D-LP3&docode=D-LD-OTHER&Module=WE")
            Assert.DoesNotContain("Glucose Fasting", other)
            ' The same signed-in client asks as the owner and sees the value, so the docode in the
            ' query decides here.
            Dim owner As String = app.Ask(client, "EMR_GETLoadLabResult", "FDate=03/10/2026&TDate=03/10/2026&PT_NO=D-LP3&docode=D-LD-OWNER&Module=WE")
            Assert.Contains("<td class='TableData' nowrap=''>Glucose Fasting</td><td  class='TableData FB'>95  </td>", owner)
            ' Without Module, the row is kept, but the value is replaced by a "Restricted Result"
            ' image.
            Dim desk As String = app.Ask(client, "EMR_GETLoadLabResult", "FDate=03/10/2026&TDate=03/10/2026&PT_NO=D-LP3&docode=D-LD-OTHER")
            Assert.Contains("<td class='TableData' nowrap=''>Glucose Fasting</td><td  class='TableData FB' title='Restricted Result'><img src=../img/hidden.png></td>", desk)
        End Using
    End Sub

    ''' <summary>
    ''' Builds one complete out-patient consultation from the patient number. For "D-TS1" it creates
    ''' visit "D-TS1-V", ICD code "D-TS1-J02" and item "D-TS1-I", all linked through opnKey. The
    ''' vitals are taken 15 minutes before the consultation on the same day.
    ''' </summary>
    Private Sub AddConsultation(ByVal opnKey As Integer, ByVal ptNo As String, ByVal doCode As String)
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES (@p0, @p1)", doCode, "Dr " & doCode)
        app.Sql("INSERT INTO OPCONSULT (OPN_KEY, VISIT_NO, PT_NO, DO_CODE, OPD_DATE, OPC_COMPLAINT, OPC_EXAMINATION, OPC_ADVICE) VALUES (@p0, @p1, @p2, @p3, '2026-09-01 10:00:00', 'Fever for 3 days', 'Throat congested', 'Plenty of fluids')", opnKey, ptNo & "-V", ptNo, doCode)
        app.Sql("INSERT INTO ICD (IC_CODE, ICC_DESC) VALUES (@p0, 'Acute pharyngitis')", ptNo & "-J02")
        app.Sql("INSERT INTO PATIENT_DIAGNOSIS (PT_NO, VISIT_NO, OPN_KEY, DO_CODE, ICD_CODE, PDN_STATUS) VALUES (@p0, @p1, @p2, @p3, @p4, 1)", ptNo, ptNo & "-V", opnKey, doCode, ptNo & "-J02")
        app.Sql("INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC) VALUES (@p0, 'Paracetamol 500')", ptNo & "-I")
        app.Sql("INSERT INTO OP_PRESCRIPTION (OPN_KEY, IT_CODE, OPP_DOSAGE, OPP_FREQUENCY, OPP_DURATION) VALUES (@p0, @p1, '1', 'TID', '3 days')", opnKey, ptNo & "-I")
        app.Sql("INSERT INTO VITALS (PT_NO, VISIT_NO, OPIP, VSD_DATE, TEMPERATURE, PULSE) VALUES (@p0, @p1, 'O', '2026-09-01 09:45:00', 101.2, 96)", ptNo, ptNo & "-V")
    End Sub

    <Fact>
    Public Sub OutPatientTreatmentSummaryShowsTheConsultation()
        AddConsultation(7601, "D-TS1", "D-TS1-D")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-TS1-D")
            Dim answer As String = app.Ask(client, "EMR-LoadTreatment_Sum", "pt_no=D-TS1&DoCode=D-TS1-D&opn_key=7601&HIDEPRESCRIPTION=N&PrescCapital=Y")
            Assert.Contains("<h4>Treatment Summary - 01/09/2026<label style='float:right;'> By: Dr D-TS1-D</label></h4>", answer)
            ' The 09:45 vitals row is shown with minutes only, then temperature and pulse.
            Assert.Contains("<tr><td class='TableData'>01/09/2026 09:45 AM</td><td class='TableData'>101.2</td><td class='TableData'>96</td>", answer)
            Assert.Contains("<article style='white-space: pre-wrap;word-wrap: break-word;'>Fever for 3 days</article>", answer)
            Assert.Contains("<article style='white-space: pre-wrap;word-wrap: break-word;'>Throat congested</article>", answer)
            Assert.Contains("<article>Primary: D-TS1-J02 - Acute pharyngitis</article>", answer)
            Assert.Contains("<td class='TableData'>PARACETAMOL 500</td><td class='TableData'>1</td><td class='TableData'>TID</td><td class='TableData'>3 days</td>", answer)
            Assert.Contains("Plenty of fluids", answer)
            ' HIDEPRESCRIPTION=Y removes the drug, and ExmSum=N removes the examination text. The
            ' drug check ignores case so that neither spelling can slip through.
            Dim hidden As String = app.Ask(client, "EMR-LoadTreatment_Sum", "pt_no=D-TS1&DoCode=D-TS1-D&opn_key=7601&HIDEPRESCRIPTION=Y&ExmSum=N")
            Assert.DoesNotContain("Paracetamol", hidden, StringComparison.OrdinalIgnoreCase)
            Assert.DoesNotContain("Throat congested", hidden)
        End Using
    End Sub

    <Fact>
    Public Sub InPatientTreatmentSummaryShowsTheAdmissionAndItsConsultation()
        AddConsultation(7602, "D-TS2", "D-TS2-D")
        app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE) VALUES ('D-TS2-IP', 'D-TS2', 'D-TS2-D', '2026-09-02 08:15:00')")
        ' PDN_STATUS 2 with ICD_TYPE 1 is expected as "Secondary: ? A90 - Dengue fever";
        ' PDC_DIAGNOSIS supplies the text.
        app.Sql("INSERT INTO PATIENT_DIAGNOSIS (PT_NO, IP_NO, DO_CODE, PDC_DIAGNOSIS, ICD_CODE, PDN_STATUS, ICD_TYPE) VALUES ('D-TS2', 'D-TS2-IP', 'D-TS2-D', 'Dengue fever', 'A90', 2, 1)")
        ' Temperature, pulse and blood pressure were taken; only systolic pressure has panic limits.
        app.Sql("INSERT INTO VITALS (PT_NO, VISIT_NO, OPIP, MH_CODE, VSD_DATE, TEMPERATURE, PULSE, SBP, DBP) VALUES ('D-TS2', 'D-TS2-IP', 'I', 'D-TS2-H', '2026-09-02 09:00:00', 99.5, 88, 120, 80)")
        app.Sql("INSERT INTO VITALS_PANIC (MH_CODE, SBP_PANIC_MIN, SBP_PANIC_MAX) VALUES ('D-TS2-H', 90, 160)")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-TS2-D")
            Dim answer As String = app.Ask(client, "Treatment_Summary", "pt_no=D-TS2&DoCode=D-TS2-D&opn_key=7602&IpDate=02/09/2026&Ipno=D-TS2-IP")
            Assert.Contains("<h4>Admission D-TS2-IP - 02/09/2026 08:15 AM<label style='float:right;'> By: Dr D-TS2-D</label></h4>", answer)
            Assert.Contains("<article>Secondary: ? A90 - Dengue fever</article>", answer)
            Assert.Contains("<div class='SubText'>Vital Signs - 02/09/2026 09:00 AM</div>", answer)
            Assert.Contains("<td style='background-color: #E7E4E4;'>Temperature</td><td> <b> 99.50<sup> O</sup> F</b></td></tr>", answer)
            Assert.Contains("<tr><td style='background-color: #E7E4E4;'>Pulse</td><td>  <b> 88.00/min </b></td></tr>", answer)
            Assert.Contains("<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td>  <b> 120.00 / 80.00 mm Hg </b></td></tr>", answer)
            Assert.DoesNotContain("<td style='background-color: #E7E4E4;'>Respiration", answer)
            Assert.Contains("Fever for 3 days", answer)
        End Using
    End Sub

    <Fact>
    Public Sub InPatientTreatmentSummaryOfMigratedDataShowsTheOldRecords()
        app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, IPD_DATE, IPC_MIGRATED) VALUES ('D-TS3-IP', 'D-TS3', '2010-01-01', 'Y')")
        ' ICD_LEVEL 1 is expected as "Primary", and ENTDATE gives "Diagnosis from 02/01/2010".
        app.Sql("INSERT INTO MIGRATED_IP_DIAGNOSIS (PT_NO, IP_NO, ENTDATE, ICD_LEVEL, ICD_CODE, ICD_DESC, STATUS, USERNAME) VALUES ('D-TS3', 'D-TS3-IP', '2010-01-02', 1, 'K35', 'Appendicitis', 'Y', 'old user')")
        ' The stored HTML notes and prescription are expected unchanged in the answer.
        app.Sql("INSERT INTO MIGRATED_IP_TREATMENT (PT_NO, IP_NO, IPC_DOCTORNOTES, IPC_PRESCRIPTION) VALUES ('D-TS3', 'D-TS3-IP', '<p>Operated</p>', '<p>Cefixime</p>')")
        app.Sql("INSERT INTO MIGRATED_IP_NURSING_NOTES (IP_NO, MGNS_DATE, MGNS_NOTE) VALUES ('D-TS3-IP', '2010-01-02', 'Slept well')")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            Dim answer As String = app.Ask(client, "Treatment_Summary", "pt_no=D-TS3&Ipno=D-TS3-IP&DoCode=D-D1&IpDate=01/01/2010")
            Assert.Contains("Diagnosis from 02/01/2010", answer)
            Assert.Contains("K35</b> - Appendicitis", answer)
            Assert.Contains("<td class='TableData'>Primary</td>", answer)
            Assert.Contains("<p>Operated</p>", answer)
            Assert.Contains("<p>Cefixime</p>", answer)
            Assert.Contains("Slept well", answer)
            Assert.DoesNotContain("Admission D-TS3-IP", answer)
        End Using
    End Sub

    <Fact>
    Public Sub TreatmentSummariesOfAPatientWithNothingRecordedSaySo()
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            ' opn_key is empty and no rows exist for D-TS9. Both the in-patient and the
            ' out-patient requests must give only the treatment no-data message.
            Assert.Equal("<div id='divNoData'>There is no Treatment Summary available.</div>", app.Ask(client, "Treatment_Summary", "pt_no=D-TS9&DoCode=D-D1&opn_key=&IpDate=02/09/2026&Ipno=D-TS9-IP").Trim())
            Assert.Equal("<div id='divNoData'>There is no Treatment Summary available.</div>", app.Ask(client, "EMR-LoadTreatment_Sum", "pt_no=D-TS9&DoCode=D-D1&opn_key=&VisitSlNo=D-TS9-V").Trim())
        End Using
    End Sub

End Class
