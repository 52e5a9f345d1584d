''' <summary>
''' Clinical summaries, part 3: laser treatment, ER discharge, ER and physiotherapy summaries, the
''' immunization remarks and the in-patient admission list.
''' </summary>
<Collection("App")>
Public Class ClinicalSummaryPart3Tests

    ''' <summary>
    ''' Fixture of the "App" collection. This class seeds nothing in its constructor; each test
    ''' inserts its own rows under codes starting "D-".
    ''' </summary>
    Private ReadOnly app As AppFixture

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("8101")>
    Public Sub LaserHairRemovalSummaryShowsTheAssessmentAndSessions(ByVal opnKey As String)
        ' The patient code differs per case (D-LZ or D-LZ8101), so both cases can insert their
        ' treatment, side-effect and patient rows in the same database.
        Dim ptNo As String = "D-LZ" & opnKey
        ' The look-up codes are derived from the patient code with -A and -S. The detail row joins
        ' them back in.
        app.Sql("INSERT INTO LASER_TREATMENT (LT_CODE, LT_DESC) VALUES (@p0, 'Upper lip')", ptNo & "-A")
        app.Sql("INSERT INTO LASER_SIDEEFFECT (LS_CODE, LS_DESC) VALUES (@p0, 'Redness')", ptNo & "-S")
        ' An empty opnKey falls back to key 8100. For that case the query carries no opnkey, and
        ' the summary is still expected to find the row by patient, doctor and visit.
        Dim key As Integer = If(opnKey = "", 8100, CInt(opnKey))
        ' PREGNENT and ABNORMAL_BLEEDING N are expected as No, PSORIASIS Y as Yes, and DIABETES Y
        ' as Stable.
        app.Sql("INSERT INTO LASER_HAIR_REMOVAL (OPN_KEY, PT_NO, DO_CODE, VISIT_NO, LHRT_DATE, EARLIER_SESSION, PREGNENT, ABNORMAL_BLEEDING, PSORIASIS, DIABETES) VALUES (@p0, @p1, 'D-LZD', 'D-LZV', '2026-10-10 11:00:00', '3 sessions in 2025', 'N', 'N', 'Y', 'Y')", key, ptNo)
        ' One key fills both rows. Isotretinoin (taken Y) is expected as item 1, and Aspirin
        ' (taken N) not at all.
        app.Sql("INSERT INTO LASER_MEDICINE_TAKEN (OPN_KEY, MED_DESC, MED_TAKEN) VALUES (@p0, 'Isotretinoin', 'Y'), (@p0, 'Aspirin', 'N')", key)
        app.Sql("INSERT INTO LASER_TREATMENT_DETAIL (OPN_KEY, TRDATE, FLUENCE, PULSEWIDTH, LT_CODE, LS_CODE, REMARK) VALUES (@p0, '2026-10-10', '12 J', '30 ms', @p1, @p2, 'tolerated')", key, ptNo & "-A", ptNo & "-S")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-LZD")
            ' opnkey is appended only when the case supplies one.
            Dim answer As String = app.Ask(client, "EMR_LaserHairRemovalSummary", "PTNO=" & ptNo & "&DoCode=D-LZD&visitno=D-LZV" & If(opnKey = "", "", "&opnkey=" & opnKey))
            Assert.Contains("<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >3 sessions in 2025</td></tr>", answer)
            Assert.Contains("<td>Pregnancy:</td><td><b>No</b></td></tr>", answer)
            Assert.Contains("<tr><td>Bleeding Abnormality:</td><td><b>No</b></td></tr><tr><td>Psoriasis:</td><td><b>Yes</b></td></tr>", answer)
            Assert.Contains("<tr><td>H/O Diabetes :</td><td><b>Stable</b></td></tr>", answer)
            Assert.Contains("<tr><td>1</td><td>Isotretinoin</td></tr>", answer)
            Assert.DoesNotContain("Aspirin", answer)
            ' The treatment date is expected day first. Fluence, area and side effect come from
            ' the detail row and its two look-ups.
            Assert.Contains(">10/10/2026</td>", answer)
            Assert.Contains(">12 J</td>", answer)
            Assert.Contains(">Upper lip</td>", answer)
            Assert.Contains(">Redness</td>", answer)
            Assert.Contains(">tolerated</div></td>", answer)
        End Using
    End Sub

    ''' <summary>
    ''' Adds doctor ptNo-D and a consultation for visit ptNo-V under the given key. The caller's own
    ''' rows must use these derived codes.
    ''' </summary>
    Private Sub AddErVisit(ByVal ptNo As String, ByVal opnKey As Integer)
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES (@p0, 'Dr Casualty')", ptNo & "-D")
        app.Sql("INSERT INTO OPCONSULT (OPN_KEY, VISIT_NO, PT_NO, DO_CODE) VALUES (@p0, @p1, @p2, @p3)", opnKey, ptNo & "-V", ptNo, ptNo & "-D")
    End Sub

    <Fact>
    Public Sub ErDischargeSummaryShowsArrivalDiagnosesTreatmentAndInstructions()
        AddErVisit("D-ED1", 8201)
        app.Sql("INSERT INTO USERS (US_CODE, USC_NAME) VALUES ('D-ED1-N', 'Nurse Joy')")
        ' The nurse assessment with NA_CODE ERASSESSMENT supplies the arrival time. The heading
        ' shows it day first with seconds.
        app.Sql("INSERT INTO NURSES_ASSESSMENT (NA_CODE, PT_NO, VISIT_NO, DO_CODE, ENT_DATE, NAD_ARRIVALTIME) VALUES ('ERASSESSMENT', 'D-ED1', 'D-ED1-V', 'D-ED1-D', '2026-10-11 08:00:00', '2026-10-11 07:45:00')")
        ' FOLLOWUPAPPREQ Y is expected as Yes, DIETINSTRUCTION N as No, and TRANSPORTATIONMODE 4
        ' as Ambulance.
        app.Sql("INSERT INTO ER_DISCHARGE_SUMMARY (PT_NO, DO_CODE, VISIT_NO, ODC_DISDATE, ODC_ADMISSIONREASON, ODC_FINDINGS, ODC_FOLLOWUPAPPREQ, ODC_DIETINSTRUCTION, ODC_TRANSPORTATIONMODE) VALUES ('D-ED1', 'D-ED1-D', 'D-ED1-V', '2026-10-11 12:30:00', 'Chest pain', 'ECG normal', 'Y', 'N', '4')")
        app.Sql("INSERT INTO ICD (IC_CODE, ICC_DESC) VALUES ('D-ED1-R07', 'Chest pain, unspecified'), ('D-ED1-I10', 'Essential hypertension')")
        ' The R07 row (status 1, type 1) is expected under Principal Diagnosis with a "? " prefix.
        ' The I10 row (status 2, type 0) is expected under Secondary Diagnosis.
        app.Sql("INSERT INTO PATIENT_DIAGNOSIS (PT_NO, VISIT_NO, OPN_KEY, DO_CODE, ICD_CODE, PDN_STATUS, ICD_TYPE) VALUES ('D-ED1', 'D-ED1-V', 8201, 'D-ED1-D', 'D-ED1-I10', 2, 0), ('D-ED1', 'D-ED1-V', 8201, 'D-ED1-D', 'D-ED1-R07', 1, 1)")
        app.Sql("INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC) VALUES ('D-ED1-I', 'aspirin 300')")
        ' The medication names the nurse user as its giver, so that user's name appears. The item
        ' description is expected with its first letter raised: aspirin 300 becomes Aspirin 300.
        app.Sql("INSERT INTO ER_MEDICATION (OPN_KEY, IT_CODE, ERM_DOSAGE, ERM_ROUTE, ORDER_DOCODE, ERM_EDITTIME, ERM_GIVENBY, ERM_GIVENTIME, US_CODE) VALUES (8201, 'D-ED1-I', '1', 'Oral', 'D-ED1-D', '2026-10-11 09:00:00', 'D-ED1-N', '09:10', 'D-ED1-N')")
        app.Sql("INSERT INTO FLUID_TYPE (FTN_CODE, FTC_DESC) VALUES ('D-ED1-F', 'Normal saline')")
        ' The infusion's fluid description and its additives are both expected in the summary.
        app.Sql("INSERT INTO ER_INFUSION (OPN_KEY, FTN_CODE, ERI_ORDERDATE, ERI_ORDERTIME, ERI_ADDITIVES, ERI_EDITTIME) VALUES (8201, 'D-ED1-F', '2026-10-11', '09:05', 'KCl 10 mEq', '2026-10-11 09:05:00')")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-ED1-D")
            Dim answer As String = app.Ask(client, "EMR_ERDischargeSummary", "ptno=D-ED1&DoCode=D-ED1-D&visitno=D-ED1-V")
            Assert.Contains("<h3 class='SubText' > ER Arrival Date and Time 11/10/2026 07:45:00", answer)
            Assert.Contains("Discharge Date and Time 11/10/2026 12:30:00", answer)
            Assert.Contains(">Chest pain</td></tr>", answer)
            Assert.Contains("<div class='SubText'> Principal Diagnosis </div><br /><article><b>? D-ED1-R07</b> - Chest pain, unspecified </article><div class='SubText'> Secondary Diagnosis </div><br /><article>D-ED1-I10</b> - Essential hypertension </article>", answer)
            Assert.Contains(">ECG normal</td></tr>", answer)
            Assert.Contains("Normal saline", answer)
            Assert.Contains("KCl 10 mEq", answer)
            Assert.Contains("Aspirin 300", answer)
            Assert.Contains("Nurse Joy", answer)
            Assert.Contains("<tr><td><b>Follow-up appointment required : </b></td><td><b>Yes</b></td></tr>", answer)
            Assert.Contains("<tr><td>Instruction on Diet  </td><td><b>No</b></td></tr>", answer)
            Assert.Contains("<tr><td>Mode of Transportation  </td><td><b>Ambulance</b></td></tr>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub ErSummaryShowsAllergiesErEntriesAndInvestigationOrders()
        AddErVisit("D-ES1", 8301)
        ' The allergy is expected numbered, with the generic name capitalised and the remark in
        ' brackets: 1. Ibuprofen (hives).
        app.Sql("INSERT INTO ALLERGY (PT_NO, ALLERGYTYPE, GENERICNAME, REMARKS) VALUES ('D-ES1', 'D', 'ibuprofen', 'hives')")
        app.Sql("INSERT INTO ER_DATA (VISIT_NO, PT_NO, DO_CODE, ERD_DATE, ERC_COMPLAINT, ERC_ALLERGIC, ERC_IMPRESSION, ERC_PLAN) VALUES ('D-ES1-V', 'D-ES1', 'D-ES1-D', '2026-10-11 08:30:00', 'Chest pain 2 hours', 'Y', 'Unstable angina', 'Admit to CCU')")
        ' INSERT ... SELECT takes ERN_ERSLNO from the ER_DATA row just inserted, whose serial the
        ' test never sets. The triage value 2 and doctor value 3 appear in the symptom row.
        app.Sql("INSERT INTO ER_ALLERGY_SYMPTOM (ERN_ERSLNO, ERC_DESC, ERN_TRIAGE, ERN_BYDOCTOR) SELECT ERN_ERSLNO, 'Rash', 2, 3 FROM ER_DATA WHERE PT_NO = 'D-ES1'")
        app.Sql("INSERT INTO OUTLET (OU_CODE, OUC_DESC) VALUES ('D-ES1-O', 'Main Lab')")
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES ('D-ES1-T', 'Troponin I')")
        app.Sql("INSERT INTO IP_PROC_REQUEST (PT_NO, VISIT_NO, REQ_FROM, OU_CODE) VALUES ('D-ES1', 'D-ES1-V', 'CA', 'D-ES1-O')")
        ' REQNO is taken the same way from the request row. Priority L is expected to read Low,
        ' beside the test and lab names.
        app.Sql("INSERT INTO IP_PROC_REQUEST_DETAIL (REQNO, PD_CODE, PRIORITY, QTY) SELECT REQNO, 'D-ES1-T', 'L', 2 FROM IP_PROC_REQUEST WHERE PT_NO = 'D-ES1'")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-ES1-D")
            Dim answer As String = app.Ask(client, "ERSummary", "PT_NO=D-ES1&DoCode=D-ES1-D&visitno=D-ES1-V")
            Assert.Contains("<article>1. Ibuprofen (hives) </article>", answer)
            Assert.Contains("<article>Chest pain 2 hours</article>", answer)
            Assert.Contains("<td > Rash </td>" & vbLf & "<td> 2 </td>" & vbLf & "<td> 3 </td>", answer)
            Assert.Contains("<article>Unstable angina</article>", answer)
            Assert.Contains("<article>Admit to CCU</article>", answer)
            Assert.Contains("<td  class='TableData' style='width:40%;'> Troponin I </td>", answer)
            Assert.Contains("<td  class='TableData' style='width:30%;'> Main Lab </td>", answer)
            Assert.Contains("<td  class='TableData' style='width:20%;'> Low</td>", answer)
        End Using
    End Sub

    ''' <summary>
    ''' Each row is keyed by code or a value derived from it (-D, -S, -P, -T). Each test calling
    ''' this gets its own patient, doctor and procedure.
    ''' </summary>
    Private Sub AddPhysiotherapy(ByVal code As String)
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES (@p0, 'Dr Physio')", code & "-D")
        app.Sql("INSERT INTO SALUTATION (SA_CODE, SAC_ALIAS) VALUES (@p0, 'Mr.')", code & "-S")
        ' The ages 40, 2 and 3 are expected as '40Yrs 2 Months 3Days', and sex M as Male. The
        ' salutation alias Mr. is expected before the name in the details form.
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTC_SEX, SA_CODE, PTN_YEARAGE, PTN_MONTHAGE, PTN_DAYAGE) VALUES (@p0, 'Tom', 'M', @p1, 40, 2, 3)", code & "-P", code & "-S")
        app.Sql("INSERT INTO PHYSIOTHERAPY (PHYSIOCODE, PT_NO, DO_CODE, PHY_STARTDATE, PHY_ENDDATE, TREATMENT) VALUES (@p0, @p1, @p2, '2026-10-01', '2026-10-20', 'Back exercises')", code, code & "-P", code & "-D")
        app.Sql("INSERT INTO PHYSIO_DIAGNOSIS (PHYSIOCODE, DIAG_DESC, PDC_REMARKS) VALUES (@p0, 'Low back pain', 'chronic')", code)
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES (@p0, 'TENS')", code & "-T")
        app.Sql("INSERT INTO PHYSIO_PROCEDURE (PHYSIOCODE, PD_CODE, PSN_NO, PHY_REMARKS) VALUES (@p0, @p1, 1, '20 min')", code, code & "-T")
        ' This is the result of session 1, named Morning, for TENS. The details test asks for it
        ' with a day-first Resultdate and SessionNo=1.
        app.Sql("INSERT INTO PHYSIO_RESULT (PHYSIOCODE, PHY_RESULTDATE, SESSIONCODE, SESSIONDESC, PD_CODE, SRESULT, ADVICE) VALUES (@p0, '2026-10-02', 1, 'Morning', @p1, 'Pain less', 'Continue')", code, code & "-T")
    End Sub

    <Fact>
    Public Sub PhysioTherapyShowsDiagnosisTreatmentResultsAndThePatient()
        AddPhysiotherapy("D-PH1")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-PH1-D")
            ' The answer mixes HTML with jQuery lines that fill the labels. These include the
            ' patient name, age, sex and the requesting doctor prefixed 'Dr.'.
            Dim answer As String = app.Ask(client, "EMR_PhysioTherapy", "PhysioCode=D-PH1")
            Assert.Contains("<div style='color:black;padding-right:8px;word-break: break-word;'>Low back pain(chronic),</div>", answer)
            Assert.Contains("<div style='color:black;;padding-right:8px;word-break: break-word;'>Back exercises</div>", answer)
            Assert.Contains("display:inline-block;padding: 5px 10px;'>02/10/2026</h3></td>", answer)
            Assert.Contains("<td colspan='1'>Session: Morning</td>" & vbLf & "<td>TENS</td>" & vbLf & "<td style='white-space:pre-wrap;'>Pain less</td>" & vbLf & "<td style='white-space:pre-wrap;'>Continue</td>", answer)
            Assert.Contains("$('#lblPatient').html('Tom');", answer)
            Assert.Contains("$('#lblAge').html('40Yrs 2 Months 3Days');", answer)
            Assert.Contains("$('#lblSex').html('Male');", answer)
            Assert.Contains("$('#lblreqDoc').html(' Req.Doctor :Dr.Dr Physio');", answer)
        End Using
    End Sub

    <Fact>
    Public Sub PhysioTherapyDetailsShowThePatientRequestAndProcedures()
        AddPhysiotherapy("D-PH2")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-PH2-D")
            ' Diagnosis and procedures are expected as 'text(remark),' with a trailing comma. TENS
            ' with remark 20 min gives 'TENS(20 min),'.
            Dim answer As String = app.Ask(client, "EMR_PhysioTherapyDet", "PhysioCode=D-PH2&Resultdate=02/10/2026&SessionNo=1")
            Assert.Contains("<td>Patient ID:</td><td><b>D-PH2-P</b></td>", answer)
            Assert.Contains("<td>Name:</td><td><b>Mr. Tom</b></td>", answer)
            Assert.Contains("<td>Gender:</td><td><b>Male</b></td>", answer)
            Assert.Contains("<td>Requested Doctor:</td><td><b>Dr Physio</b></td>", answer)
            Assert.Contains("<td>Start Date:</td><td><b>01/10/2026</b></td>", answer)
            Assert.Contains("<td> End Date:</td><td><b>20/10/2026</b></td>", answer)
            Assert.Contains("$('#txtTreatment').html('Back exercises');", answer)
            Assert.Contains("$('#txtDiagnosis').text('Low back pain(chronic),');", answer)
            Assert.Contains("$('#txtProcedures').html('TENS(20 min),');", answer)
        End Using
    End Sub

    <Fact>
    Public Sub ImmunizationRemarksOfTheVaccinationThatHoldTheWord()
        ' Serial 8401 points to vaccination D-BCG, the one whose remarks are searched.
        app.Sql("INSERT INTO IMMUNIZATION (IMMN_SLNO, PT_NO, VACCINATION) VALUES (8401, 'D-IM1', 'D-BCG')")
        ' Of the three remarks, only 'Left upper arm' is of D-BCG and holds 'arm'. 'Scar seen'
        ' lacks the word, and 'Right arm' is of D-MMR.
        app.Sql("INSERT INTO IMMUNIZATION_REMARK (VACCINATION, IMM_REMARKS) VALUES ('D-BCG', 'Left upper arm'), ('D-BCG', 'Scar seen'), ('D-MMR', 'Right arm')")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            ' TextObj and CurPos are passed back into InsertWord, with CurPos given twice as 3,3.
            Dim answer As String = app.Ask(client, "EMR-GetImmnRemarks", "ImmnSlno=8401&sWord=arm&TextObj=txtRemarks&CurPos=3")
            ' Trim drops the whitespace around the list before the exact comparison.
            Assert.Equal("<Ul>" & vbLf & "<li><a href=""javascript:InsertWord('Left upper arm','txtRemarks',3,3);"">Left upper <span style='color:red'>arm</span></a></li>" & vbLf & "</Ul>", answer.Trim())
        End Using
    End Sub

    <Fact>
    Public Sub IpAdmissionListShowsTheDoctorsVisitsOfTheAdmission()
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('D-IA-D', 'Ward Doctor')")
        app.Sql("INSERT INTO MULTI_HOSPITAL (MH_CODE, MHC_NAME) VALUES ('D-IA-H', 'City Clinic')")
        ' The admission's IPC_MHCODE is expected to bring in that hospital's MHC_NAME from
        ' MULTI_HOSPITAL.
        app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE, IPC_MHCODE) VALUES ('D-IA1', 'D-IAP', 'D-IA-D', '2026-10-11 13:00:00', 'D-IA-H')")
        ' The admission has two consultations. The later one, 8502, is expected first and marked
        ' MenuActive; the earlier one follows without that class.
        app.Sql("INSERT INTO IP_CONSULT (OPN_KEY, IP_NO, PT_NO, DO_CODE, VSD_DATE) VALUES (8501, 'D-IA1', 'D-IAP', 'D-IA-D', '2026-10-12 10:00:00'), (8502, 'D-IA1', 'D-IAP', 'D-IA-D', '2026-10-13 10:00:00')")
        Using client = app.SignedInClient("D-U1", "D-H1", "D-IA-D")
            Dim answer As String = app.Ask(client, "EMR_IPAdmissionList", "ip_no=D-IA1")
            Assert.Contains("<li class='MenuActive'  data-visitdate=""13/10/2026"" data-opnkey=""8502"" data-docode=""D-IA-D"" data-ptno=""D-IAP"" data-ipno=""D-IA1"">", answer)
            Assert.Contains("<li  data-visitdate=""12/10/2026"" data-opnkey=""8501""", answer)
            ' Each entry carries the visit date, shown, and the admission date, hidden. Both use
            ' day, short month name and year.
            Assert.Contains("<span class='DClass' style='width: 100px; display: inline-block;'>13 Oct 2026</span><span class='AdmClass' style='width: 100px; display: none;'>11 Oct 2026</span>", answer)
            Assert.Contains("Dr. Ward Doctor</span>", answer)
            Assert.Contains("<span class='MHClass'>City Clinic</span>", answer)
        End Using
    End Sub

    <Theory>
    <InlineData("EMR_LaserHairRemovalSummary", "PTNO=D-NONE&DoCode=D-D1&visitno=D-NONE-V", "<div id='divNoData'>There is no Laser Hair removal details available.</div>")>
    <InlineData("EMR_ERDischargeSummary", "ptno=D-NONE&DoCode=D-D1&visitno=D-NONE-V", "<div class='cssNoContent'>There is no ER Discharge Summary available.</div>")>
    <InlineData("ERSummary", "PT_NO=D-NONE&DoCode=D-D1&visitno=D-NONE-V", "")>
    <InlineData("EMR_PhysioTherapy", "PhysioCode=D-NONE", "<div>")>
    <InlineData("EMR_IPAdmissionList", "ip_no=D-NONE", "<ul style='padding: 0px;margin-top: 0px;margin-bottom: 0px;'>" & vbLf & " <li>No data Found" & vbLf & "</li>" & vbLf & "</ul>")>
    <InlineData("EMR-GetImmnRemarks", "ImmnSlno=0&sWord=arm&TextObj=txtRemarks&CurPos=3", "")>
    Public Sub SummaryOfAPatientWithNothingRecordedSaysSo(ByVal reqType As String, ByVal query As String, ByVal expected As String)
        ' Nothing is seeded for D-NONE or serial 0. The trimmed answer is compared exactly: some
        ' pages write a message, ERSummary and EMR-GetImmnRemarks write nothing, and
        ' EMR_PhysioTherapy writes only an opening div.
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            Assert.Equal(expected, app.Ask(client, reqType, query).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub PhysioTherapyDetailsOfAnUnknownRequestLeaveTheFormEmpty()
        Using client = app.SignedInClient("D-U1", "D-H1", "D-D1")
            ' No SessionNo is sent. The unknown code leaves out the patient table, while the form
            ' scripts still run with empty strings.
            Dim answer As String = app.Ask(client, "EMR_PhysioTherapyDet", "PhysioCode=D-NONE&Resultdate=02/10/2026")
            Assert.DoesNotContain("tblpatient", answer)
            Assert.Contains("$('#txtTreatment').html('');", answer)
            Assert.Contains("$('#txtDiagnosis').text('');", answer)
            Assert.Contains("$('#txtProcedures').html('');", answer)
        End Using
    End Sub

End Class
