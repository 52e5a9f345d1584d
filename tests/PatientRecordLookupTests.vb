''' <summary>
''' The patient jobs: patient information, files, merged records, external admission,
''' progress notes, the user's hold, MRD chart requests, templates, pending investigations, nurses,
''' users and the medicine count.
''' </summary>
<Collection("App")>
Public Class PatientRecordLookupTests

    ''' <summary>
    ''' Shared application fixture for the "App" collection; xUnit hands the same instance to every
    ''' class in that collection, so rows seeded here can outlive a single test, and the tests
    ''' mostly seed their own distinct codes so that one test's rows do not show up in another's
    ''' assertions.
    ''' </summary>
    Private ReadOnly app As AppFixture

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    ''' <summary>
    ''' Every request in this class except the hold-release test goes through a client signed in
    ''' with these three codes; 'H-HO1' is the same value seeded as MH_CODE or VS_MHCODE in the
    ''' visit, template and rate rows below.
    ''' </summary>
    Private Function Client() As HttpClient
        Return app.SignedInClient("H-U1", "H-HO1", "H-D1")
    End Function

    <Fact>
    Public Sub ExternalAdmissionShowsTheRequestAndCancelRemovesIt()
        app.Sql("INSERT INTO REF_HOSPITAL (RH_CODE, RHC_DESC) VALUES ('H-RH2', 'HEXTHOSP')")
        app.Sql("INSERT INTO REF_DOCTOR (RD_CODE, RDC_NAME, RH_CODE, RDC_DEPARTMENT) VALUES ('H-RD2', 'HEXTDOC', 'H-RH2', 'HEXTDEPT')")
        ' The visit carries the 'R' marker and a referral date of 2030-12-20, which the page is
        ' expected to show as "Referred" and 20/12/2030, day first; the query string sends the
        ' same date URL-encoded as 20%2F12%2F2030.
        app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE, VSC_EXTADMN, VSC_EXTREFDOCODE, VSD_EXTADMREQDATE) VALUES (99001, 'H-PT2', 'H-ED1', 'H-HO1', NOW(), 'R', 'H-RD2', '2030-12-20')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR-ExtAdmission", "VisitNo=99001&DocCode=H-ED1&PTNo=H-PT2&VisitDate=20%2F12%2F2030")
            Assert.Contains("name='ReffDoctor' value='HEXTDOC'", answer)
            Assert.Contains("name='ReffDepartment' value='HEXTDEPT'", answer)
            Assert.Contains("name='ReffHospital' value='HEXTHOSP'", answer)
            Assert.Contains("name='txtReffDate' value='20/12/2030'", answer)
            Assert.Contains("name='hidReffDoCode' value='H-RD2'", answer)
            Assert.Contains(">Referred</div>", answer)
            ' Cancelling takes only the visit number and doctor code; the checks that follow read
            ' the table directly rather than trusting the page.
            app.Ask(c, "EMR-ExtAdmissionCancel", "VisitNo=99001&DocCode=H-ED1")
            ' The self-assigning UPDATE changes nothing and acts as a row count: the test relies
            ' on Sql returning the matched rows, so 1 means visit 99001 now holds the 'C' marker.
            Assert.Equal(1, app.Sql("UPDATE VISIT SET VSC_EXTADMN = VSC_EXTADMN WHERE VS_SLNO = 99001 AND VSC_EXTADMN = 'C'"))
            Dim after As String = app.Ask(c, "EMR-ExtAdmission", "VisitNo=99001&DocCode=H-ED1&PTNo=H-PT2&VisitDate=20%2F12%2F2030")
            ' After cancelling, the referral inputs are still rendered but empty, so the form
            ' stays usable for a new request.
            Assert.Contains("id='ReffDoctor' name='ReffDoctor' value=''", after)
            Assert.DoesNotContain("HEXTDOC", after)
        End Using
    End Sub

    <Fact>
    Public Sub EmpanelledProgressNotesAreListedOldestFirst()
        ' Two notes share EAC_SLNO 9077 and are inserted newest first, so the ordering check
        ' proves the page sorts by date rather than by insertion; the 9078 row belongs to another
        ' series and must not leak in.
        app.Sql("INSERT INTO EMPANELLED_PROGRESS_NOTES (EAC_SLNO, PT_NO, DO_CODE, EDD_DATE, EDC_NOTES) VALUES ('9077', 'H-PT3', 'H-ED1', '2030-05-02 10:00:00', 'HNOTETWO'), ('9077', 'H-PT3', 'H-ED1', '2030-05-01 09:30:00', 'HNOTEONE'), ('9078', 'H-PT3', 'H-ED1', '2030-05-01 09:30:00', 'HNOTEOTHER')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR-LoadEmpanelledProgressnotes", "PTNo=H-PT3&EacSlno=9077&DocCode=H-ED1")
            ' The pattern expects dd/MM/yyyy with a 12-hour clock and AM marker, and requires 1
            ' May 09:30 to appear before 2 May 10:00.
            Assert.Matches("01/05/2030 09:30:00 AM.*HNOTEONE.*02/05/2030 10:00:00 AM.*HNOTETWO", answer)
            Assert.DoesNotContain("HNOTEOTHER", answer)
            ' Series 9079 has no rows, so the page falls back to its empty message instead of
            ' returning nothing.
            Assert.Contains("There is no progress notes summary available.", app.Ask(c, "EMR-LoadEmpanelledProgressnotes", "PTNo=H-PT3&EacSlno=9079&DocCode=H-ED1"))
        End Using
    End Sub

    <Fact>
    Public Sub MergedRecordsListTheRelatedPatientsNotCancelled()
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME) VALUES ('H-PT5', 'HRELNAME')")
        ' H-PT5 is a live relation with a PATIENT row giving its name, while H-PT6 is flagged
        ' PRC_CANCEL = 'Y' and has no PATIENT row at all.
        app.Sql("INSERT INTO PATIENT_RELATION (PT_NO, PTC_SUBPTNO, PTC_RELATION, PRC_CANCEL) VALUES ('H-PT4', 'H-PT5', 'HBROTHER', 'N'), ('H-PT4', 'H-PT6', 'HCOUSIN', 'Y')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR-LoadTreatment_Sum_Relation", "pt_no=H-PT4")
            Assert.Contains("max-width:450px;'>H-PT5</td>", answer)
            Assert.Contains("pre-wrap;' >HRELNAME</td>", answer)
            Assert.Contains(">HBROTHER</td>", answer)
            ' The cancelled relation's code must be absent, so cancelled rows are filtered out,
            ' not merely left unnamed.
            Assert.DoesNotContain("H-PT6", answer)
        End Using
    End Sub

    <Fact>
    Public Sub ReleaseUserAccessClearsTheUsersHoldOnly()
        ' Two users hold the same patient, so the test can show that releasing affects only the
        ' signed-in user.
        app.Sql("INSERT INTO PATIENT_INFO_ACCESS (US_CODE, MH_CODE, PT_NO) VALUES ('H-UA1', 'H-HO1', 'H-PT7'), ('H-UA2', 'H-HO1', 'H-PT7')")
        Using c = app.SignedInClient("H-UA1", "H-HO1", "H-D1")
            ' No parameters are sent; the request identifies whose hold to clear only through the
            ' signed-in user H-UA1.
            app.Ask(c, "EMR-ReleaseUserAccessOnPatient")
        End Using
        ' The checks run after the client is disposed; 0 matched rows means H-UA1's hold is gone,
        ' and 1 for H-UA2 shows the other user's hold on the same patient survives.
        Assert.Equal(0, app.Sql("UPDATE PATIENT_INFO_ACCESS SET PIA_DATE = PIA_DATE WHERE US_CODE = 'H-UA1'"))
        Assert.Equal(1, app.Sql("UPDATE PATIENT_INFO_ACCESS SET PIA_DATE = PIA_DATE WHERE US_CODE = 'H-UA2'"))
    End Sub

    <Fact>
    Public Sub MrdRequestedChartsOfTheDayAreListed()
        app.Sql("INSERT INTO OUTLET (OU_CODE, OUC_DESC) VALUES ('H-OU1', 'HOUTLETONE')")
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME) VALUES ('H-PT8', 'HMRDPATIENT')")
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('H-MD1', 'HMRDDOCTOR')")
        ' The two requests fall on 2 and 3 January 2031, so a one-day query on the 2nd should
        ' return H-PT8 only.
        app.Sql("INSERT INTO MRD_CHART_REQUEST (PT_NO, DO_CODE, OU_CODE, PTD_DATETIME) VALUES ('H-PT8', 'H-MD1', 'H-OU1', '2031-01-02 10:00:00'), ('H-PT9', 'H-MD1', 'H-OU1', '2031-01-03 10:00:00')")
        Using c = Client()
            ' SheduleDate is day first, so 02/01/2031 means 2 January; the parameter name is
            ' spelled as the endpoint expects.
            Dim answer As String = app.Ask(c, "MRD-RequestedChartList", "SheduleDate=02/01/2031&DoCode=H-MD1")
            Assert.Contains("<td>02/01/2031 10:00:00 AM</td>", answer)
            Assert.Contains("<td class='PatientId'>H-PT8</td>", answer)
            Assert.Contains("<td>HMRDPATIENT</td>", answer)
            Assert.Contains("<td>HMRDDOCTOR</td>", answer)
            Assert.Contains("<td>HOUTLETONE</td>", answer)
            Assert.DoesNotContain("H-PT9", answer)
            ' The second query omits DoCode and names a day with no requests, producing the empty
            ' message.
            Assert.Contains("No patient waiting for visit !", app.Ask(c, "MRD-RequestedChartList", "SheduleDate=04/01/2031"))
        End Using
    End Sub

    ''' <summary>The count is the frequency's daily quantity times the dosage times the days of the period, rounded up.</summary>
    <Theory>
    <InlineData("1", "3", "1", "6")>
    <InlineData("2", "1", "1", "14")>
    <InlineData("3", "10", "1", "1")>
    <InlineData("3", "36", "1", "3")>
    <InlineData("4", "1", "0.5", "30")>
    <InlineData("5", "1", "1", "730")>
    <InlineData("1", "2", "0", "4")>
    Public Sub MedicineCountFollowsThePeriodType(ByVal periodType As String, ByVal period As String, ByVal dosage As String, ByVal expected As String)
        ' INSERT IGNORE lets each of the seven cases run the same insert without failing once the
        ' row exists; the frequency's quantity is 2, so period type 1 with period 3 gives 2×1×3 =
        ' 6, type 2 with period 1 gives 2×7 = 14, type 4 with dosage 0.5 gives 2×0.5×30 = 30, and
        ' type 5 gives 2×365 = 730; a dosage of 0 with period 2 still expects 4, the same as
        ' dosage 1 would give, while the type 3 rows expect 1 for 10 and 3 for 36.
        app.Sql("INSERT IGNORE INTO DOSAGE_FREQUENCY (DS_CODE, DSC_ALIAS, DSN_QTY) VALUES ('9901', 'H1-0-1', 2)")
        Using c = Client()
            Assert.Equal(expected, app.Ask(c, "EMR-CalcToatalMedCount", "FreqCode=9901&Dosage=" & dosage & "&Period=" & period & "&PeriodType=" & periodType))
        End Using
    End Sub

    <Fact>
    Public Sub TemplateProceduresShowTheSchemeRateWhereTheSchemeCoversThem()
        app.Sql("INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE) VALUES ('H-CO1', 'HTEMPLATEONE', 'I', 'H-HO1')")
        app.Sql("INSERT INTO ORDER_TEMPLATE_ITEM (CO_CODE, PD_CODE) VALUES ('H-CO1', 'H-PD1'), ('H-CO1', 'H-PD2')")
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES ('H-PD1', 'HPROCONE'), ('H-PD2', 'HPROCTWO')")
        ' Both procedures have hospital rates, but only H-PD2 has a rate in scheme H-SC9 (150), so
        ' H-PD1 should show its hospital rate of 100 and H-PD2 the scheme rate instead of 200.
        app.Sql("INSERT INTO PROCEDURE_RATE (PD_CODE, MH_CODE, PDN_RATE) VALUES ('H-PD1', 'H-HO1', 100), ('H-PD2', 'H-HO1', 200)")
        app.Sql("INSERT INTO SCHEME_PROCEDURE (SCHEMECODE, PD_CODE, SPN_RATE) VALUES ('H-SC9', 'H-PD2', 150)")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR_GetTemplateProcedures", "TempCode=H-CO1&SchemeCode=H-SC9")
            Assert.Contains("<img src='../img/template.png'>HTEMPLATEONE</div>", answer)
            Assert.Matches("<td>1</td>\s*<td[^>]*>HPROCONE</td>\s*<td[^>]*>100.00</td>", answer)
            ' The umbrella icon beside the row number marks the scheme-covered procedure, and its
            ' rate column shows 150.00, not the hospital's 200.
            Assert.Matches("<td>2<img src='../Img/Umbrella.png' /></td>\s*<td[^>]*>HPROCTWO</td>\s*<td[^>]*>150.00</td>", answer)
            ' A template code with no items and no scheme returns the not-found message.
            Assert.Contains("Procedures not found in the clinical/hospital.", app.Ask(c, "EMR_GetTemplateProcedures", "TempCode=H-CO9"))
        End Using
    End Sub

    <Fact>
    Public Sub TemplateProceduresMarkThoseMappedToTodaysDiagnosesOfTheAdmission()
        app.Sql("INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE) VALUES ('H-CO3', 'HTEMPLATEICD', 'I', 'H-HO1')")
        app.Sql("INSERT INTO ORDER_TEMPLATE_ITEM (CO_CODE, PD_CODE) VALUES ('H-CO3', 'H-PD4'), ('H-CO3', 'H-PD5')")
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES ('H-PD4', 'HPROCMAPPED'), ('H-PD5', 'HPROCPLAIN')")
        ' The admission's date is NOW(), so its diagnosis counts as one recorded today.
        app.Sql("INSERT INTO IP_CONSULT (IP_NO, PT_NO, DO_CODE, VSD_DATE) VALUES ('H-IP1', 'H-PT14', 'H-ID1', NOW())")
        app.Sql("INSERT INTO PATIENT_DIAGNOSIS (PT_NO, IP_NO, DO_CODE, ICD_CODE) VALUES ('H-PT14', 'H-IP1', 'H-ID1', 'HZ81')")
        ' Diagnosis HZ81 maps only to H-PD4, so of the template's two procedures only HPROCMAPPED
        ' should carry the suggestion bulb.
        app.Sql("INSERT INTO ICD_PROCEDURE (IC_CODE, PD_CODE) VALUES ('HZ81', 'H-PD4')")
        Using c = Client()
            ' SetICDMapping=Y with OPIP=IP and the admission, patient and doctor codes turns on
            ' the diagnosis lookup; RateHide=Y is sent alongside and the checks look only at the
            ' name cells.
            Dim answer As String = app.Ask(c, "EMR_GetTemplateProcedures", "TempCode=H-CO3&SetICDMapping=Y&OPIP=IP&IpNo=H-IP1&Pt_No=H-PT14&DoCode=H-ID1&RateHide=Y")
            Assert.Contains("HPROCMAPPED<img src='../img/Suggestion_Bulb.png'", answer)
            ' The unmapped procedure's name is followed directly by the closing cell tag, meaning
            ' no bulb image.
            Assert.Contains("HPROCPLAIN</td>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub TemplateInstructionsListTheTemplatesSpecialCare()
        app.Sql("INSERT INTO SPECIAL_CARE (SC_CODE, SCC_DESC) VALUES ('H-SC1', 'HCAREBEDREST'), ('H-SC2', 'HCAREOTHER')")
        ' Only H-SC1 is linked to template H-CO2, and no ORDER_TEMPLATE row is seeded for it, so
        ' the instructions come from the item rows alone.
        app.Sql("INSERT INTO ORDER_TEMPLATE_ITEM (CO_CODE, SC_CODE) VALUES ('H-CO2', 'H-SC1')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR_GetTemplateIstructions", "TempCode=H-CO2")
            Assert.Contains("<td nowrap class='trItem' style='font-size:12px;'>HCAREBEDREST</td>", answer)
            Assert.DoesNotContain("HCAREOTHER", answer)
        End Using
    End Sub

    <Fact>
    Public Sub ProcedureResultShowsWhenThePatientHasFiles()
        app.Sql("INSERT INTO PHY_FILE (PHY_SLNO, PHC_DESC, PHC_FOLDERNAME) VALUES ('9401', 'HPROCRESULT', 'hfolder1')")
        app.Sql("INSERT INTO PATIENT_FILE (PT_NO, PHY_SLNO, FILENAME, FTPFILENAME) VALUES ('H-PT10', '9401', 'ecg.pdf', 'f1.pdf')")
        Using c = Client()
            Assert.Contains("Procedure Result</div>", app.Ask(c, "LoadProcedureResultPage", "PtNo=H-PT10"))
            ' A patient without files gets an empty string rather than an empty panel.
            Assert.Equal("", app.Ask(c, "LoadProcedureResultPage", "PtNo=H-PT99"))
        End Using
    End Sub

    <Fact>
    Public Sub PatientFileListsTheFilesImagesAsViewerLinks()
        app.Sql("INSERT INTO PHY_FILE (PHY_SLNO, PHC_DESC, PHC_FOLDERNAME) VALUES ('9402', 'HSCANS', 'hscans')")
        ' The second file's name holds an apostrophe and its description an ampersand, so the
        ' assertions below check that both are HTML-encoded; FILETYPE decides whether a row
        ' becomes a viewer link ('IMAGE') or a file div ('DOC').
        app.Sql("INSERT INTO PATIENT_FILE (PT_NO, PHY_SLNO, FILENAME, FTPFILENAME, FILESIZE, FILETYPE, DESCRIPTION) VALUES ('H-PT11', '9402', 'chest.jpg', 'h1.jpg', 12, 'IMAGE', 'HXRAY'), ('H-PT11', '9402', 'Ann''s report.pdf', 'h2.pdf', 30, 'DOC', 'HREPORT & notes')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR-PatientFile", "PT_NO=H-PT11&physlno=9402")
            ' The viewer path is built as
            ' /App_Data/PatientFiles/{PT_NO}/{PHC_FOLDERNAME}/{FTPFILENAME}, while the link text
            ' is the original FILENAME.
            Assert.Contains("href='exec:IMGVIEWER /App_Data/PatientFiles/H-PT11/hscans/h1.jpg'>chest.jpg</a>", answer)
            Assert.Contains("data-filename='Ann&#39;s report.pdf' data-category='HSCANS' class='ftpfile '>Ann&#39;s report.pdf</div>", answer)
            ' FILESIZE 12 is displayed with a KB suffix as stored, without conversion.
            Assert.Contains(">12 KB</td>", answer)
            Assert.Contains("HREPORT &amp; notes</td>", answer)
            ' An empty physlno lists files from every category and adds a category column showing
            ' PHC_DESC.
            Dim all As String = app.Ask(c, "EMR-PatientFile", "PT_NO=H-PT11&physlno=")
            Assert.Contains("File category</th>", all)
            Assert.Contains("<td style='font-weight:bold;'>HSCANS</td>", all)
            app.Sql("INSERT INTO PATIENT_FILE (PT_NO, PHY_SLNO, FILENAME, FTPFILENAME, DS_SLNO) VALUES ('H-PT11', '9402', 'summary.png', 'h3.png', 'H-DS1')")
            ' CallFrom=DS together with dsslno restricts the list to files carrying that DS_SLNO,
            ' so the earlier chest.jpg, which has none, must disappear.
            Dim ds As String = app.Ask(c, "EMR-PatientFile", "PT_NO=H-PT11&physlno=&CallFrom=DS&dsslno=H-DS1")
            Assert.Contains("href='exec:IMGVIEWER /App_Data/PatientFiles/H-PT11/hscans/h3.png'>summary.png</a>", ds)
            Assert.DoesNotContain("chest.jpg", ds)
        End Using
    End Sub

    <Fact>
    Public Sub PatientInformationShowsThePatientAndTheLastVisit()
        app.Sql("INSERT INTO SALUTATION (SA_CODE, SAC_ALIAS) VALUES ('H-SA9', 'Mr.')")
        ' The name is stored upper case and the age as 30 years, 2 months, 0 days; the pages are
        ' expected to title-case the name and drop the zero day part.
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, SA_CODE, PTC_SEX, PTN_YEARAGE, PTN_MONTHAGE, PTN_DAYAGE, PTC_MOBILE) VALUES ('H-PT12', 'HINFO PATIENT', 'H-SA9', 'M', 30, 2, 0, '5550100')")
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('H-VD1', 'HVISITDOCTOR'), ('H-VD2', 'HOLDVISITDOCTOR')")
        ' Of the two visits, the later one (7 March 2030, doctor H-VD1) is the one the NS page
        ' must report.
        app.Sql("INSERT INTO VISIT (VS_SLNO, PT_NO, DO_CODE, VS_MHCODE, VSD_DATE) VALUES (99002, 'H-PT12', 'H-VD2', 'H-HO1', '2030-01-05'), (99003, 'H-PT12', 'H-VD1', 'H-HO1', '2030-03-07')")
        Using c = Client()
            Dim emr As String = app.Ask(c, "EMR-LoadPatientInfo", "pt_no=H-PT12")
            Assert.Contains("<div id='lblPatId' style='color: rgb(255, 0, 41);'>H-PT12</div>", emr)
            ' The EMR page shows the title-cased name with a trailing space, and sex 'M' becomes
            ' "Male" in front of the age.
            Assert.Contains("<div id='lblPatName' style='font-weight: bold;'>Hinfo Patient </div>", emr)
            Assert.Contains("<div id='lblPatDOB'>Male, 30 Years, 2 Months</div>", emr)
            Assert.Contains("5550100", emr)
            ' The NS variant of the same lookup prefixes the salutation alias and adds the last
            ' visit's doctor and date.
            Dim ns As String = app.Ask(c, "NS-LoadPatientInfo", "pt_no=H-PT12")
            Assert.Contains("Mr. Hinfo Patient </div>", ns)
            Assert.Contains("<div id='lblPatAge'>30 Years, 2 Months</div>", ns)
            Assert.Contains(">HVISITDOCTOR </td>", ns)
            Assert.Contains(">07/03/2030 </td>", ns)
        End Using
    End Sub

    <Fact>
    Public Sub PendingInvestigationsOfThePatientInThePeriod()
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES ('H-PD3', 'HPENDTEST')")
        ' Both lab rows fall inside January, but only H-PD3 has TSC_CHECKED 'N'; the checked H-PD1
        ' row is expected to be left out with Status=1.
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, TSC_PDCODESUB, TSC_CHECKED) VALUES ('H-BM1', 1, 'H-PT13', 'H-PD', '2031-01-10 08:00:00', 'H-PD3', 'H-PD3', 'N'), ('H-BM2', 1, 'H-PT13', 'H-PD', '2031-01-10 08:00:00', 'H-PD1', 'H-PD1', 'Y')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR_GetPendingInvestigation", "ptno=H-PT13&docode=H-PD&Status=1&FDate=01%2F01%2F2031&TDate=31%2F01%2F2031")
            Assert.Matches("<td style='white-space:pre-wrap;'>HPENDTEST</td>\s*<td style='white-space:pre-wrap;'>Pending</td>", answer)
            Assert.Contains("10/01/2031 08:00:00 AM", answer)
            Assert.DoesNotContain("HPROCONE", answer)
            ' The same patient queried over February has no rows, and the endpoint then returns an
            ' empty string, not a message.
            Assert.Equal("", app.Ask(c, "EMR_GetPendingInvestigation", "ptno=H-PT13&docode=H-PD&Status=1&FDate=01%2F02%2F2031&TDate=28%2F02%2F2031"))
        End Using
    End Sub

    <Fact>
    Public Sub NurseListLeavesOutTheGivenAndInactiveNurses()
        ' Three nurses match the word; H-NR2 is passed as NurCode to be excluded and H-NR3 is
        ' inactive, leaving only H-NR1.
        app.Sql("INSERT INTO NURSE (NR_SLNO, NR_NAME, US_CODE, NR_ACTIVE) VALUES ('H-NR1', 'HNURSEONE', 'H-UN1', 'Y'), ('H-NR2', 'HNURSETWO', 'H-UN2', 'Y'), ('H-NR3', 'HNURSEOLD', 'H-UN3', 'N')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR_NurseList", "Word=HNURSE&NurCode=H-NR2")
            ' Each hit is emitted as an InsertNurse call taking the name, the nurse code and the
            ' user code, in that order.
            Assert.Contains("InsertNurse('HNURSEONE','H-NR1','H-UN1');", answer)
            Assert.DoesNotContain("H-NR2", answer)
            Assert.DoesNotContain("H-NR3", answer)
        End Using
    End Sub

    <Fact>
    Public Sub UserListListsTheUsersWhoseNameBeginsWithTheWord()
        app.Sql("INSERT INTO USERS (US_CODE, USC_NAME) VALUES ('H-US1', 'HUSERONE'), ('H-US2', 'XHUSERTWO')")
        Using c = Client()
            ' The lowercase word is expected to match HUSERONE, so matching ignores case;
            ' XHUSERTWO contains the word but does not begin with it, so it is excluded.
            Dim answer As String = app.Ask(c, "EMR-GetUser", "sWord=huser&ctrlId=txtU")
            Assert.Contains("InsertUName('HUSERONE','txtU','H-US1');", answer)
            Assert.DoesNotContain("H-US2", answer)
        End Using
    End Sub

End Class
