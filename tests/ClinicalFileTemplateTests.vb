Imports System.IO

''' <summary>
''' Group I's clinical screens beyond plain look-ups: patient files (also on the FTP file store),
''' templates, pending tasks, patient cards, bed details, insurance scheme information and the
''' session jobs. Codes of this area start "I-"; patient I-P2 is "ZORRO IALPHA".
''' </summary>
<Collection("App")>
Public Class ClinicalFileTemplateTests

    ''' <summary>
    ''' The shared fixture for the "App" collection; each test sends its SQL and its requests
    ''' through it.
    ''' </summary>
    Private ReadOnly app As AppFixture
    ''' <summary>
    ''' Shared and guarded by the SyncLock below, so the patient, speciality and doctors are
    ''' inserted once per run.
    ''' </summary>
    Private Shared seeded As Boolean = False

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
        ' Locks on the type object because the flag it guards is Shared.
        SyncLock GetType(ClinicalFileTemplateTests)
            If seeded Then Return
            ' The ages 46 years 2 months reappear in the bed view as "M / 46" and on the scheme
            ' page as "46 Years, 2 Months". The email holds the word the patient-card search looks
            ' for.
            app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTC_SEX, PTD_DOB, PTN_YEARAGE, PTN_MONTHAGE, PTN_DAYAGE, PTC_MOBILE, PTC_EMAIL, PTC_ADD1, PTC_ADD2, PTTYPE) " &
                    "VALUES ('I-P2', 'ZORRO IALPHA', 'M', '1980-05-04', 46, 2, 0, '5550001', 'zorro@example.org', 'Street 1', 'Town', 'VI')")
            app.Sql("INSERT INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('I-SP5', 'IPHYSIO', 'I-DP5')")
            ' I-D5 is the doctor signed in by Client() and the owner of most rows below. I-D6 is
            ' the second doctor, used to check that other doctors' rows are left out.
            app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('I-D5', 'DR IPENDING', 'P'), ('I-D6', 'DR ISETHO', 'I-SP5')")
            ' Set only after both inserts have run.
            seeded = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' The user, hospital and doctor of every test in this class. The claim-form test builds the
    ''' same client inline.
    ''' </summary>
    Private Function Client() As HttpClient
        Return app.SignedInClient("I-U5", "I-H1", "I-D5")
    End Function

    <Fact>
    Public Sub NursingCaseSheetsOfThePatient()
        ' PFC_FOLDER becomes a path segment of the file URL. FILESIZE 12 is shown as "12 KB".
        ' DOCDATE is shown as dd/MM/yyyy and EDITDATE with a 12-hour time.
        app.Sql("INSERT INTO PATIENT_FILE (PT_NO, PFC_FOLDER, FILENAME, FTPFILENAME, FILESIZE, FILETYPE, DOCDATE, DESCRIPTION, EDITDATE) " &
                "VALUES ('I-P2', 'NS_IPCaseSheet', 'Sheet one', 'isheet1.jpg', 12, 'Image', '2026-01-02', 'first sheet', '2026-01-03 10:20:00')")
        app.Sql("UPDATE HOSPITAL_SETTINGS SET WebImagePath = 'http://img.example'")
        Try
            Using c = Client()
                Dim answer As String = app.Ask(c, "NS-PatientFile", "PT_NO=I-P2")
                Assert.Contains("data-url='http://img.example/App_Data/PatientFiles/I-P2/NS_IPCaseSheet/isheet1.jpg' data-file='I-P2/NS_IPCaseSheet/isheet1.jpg'", answer)
                Assert.Contains(">Sheet one</div></td>", answer)
                Assert.Contains("<td style='cursor:text;' >12 KB</td>", answer)
                Assert.Contains("<td style='cursor:text'>02/01/2026</td>", answer)
                Assert.Contains("<td style='cursor:text;'>03/01/2026 10:20 AM</td>", answer)
                Assert.Contains("title='Click to Print Image'", answer)
            End Using
        Finally
            ' Cleared in Finally so later tests don't build URLs on this base.
            app.Sql("UPDATE HOSPITAL_SETTINGS SET WebImagePath = ''")
        End Try
    End Sub

    <Fact>
    Public Sub PatientFilesOfACategory()
        ' The category's folder name IRADIO, not its description, becomes the path segment of the
        ' file URL.
        app.Sql("INSERT INTO PHY_FILE (PHY_SLNO, PHC_DESC, PHC_FOLDERNAME) VALUES ('I-F1', 'Radiology', 'IRADIO')")
        app.Sql("INSERT INTO PATIENT_FILE (PT_NO, PHY_SLNO, FILENAME, FTPFILENAME, FILETYPE, DOCDATE) VALUES ('I-P2', 'I-F1', 'Chest film', 'ix1.png', 'Image', '2026-02-03')")
        ' The expected URL starts with this patient's SFC_HTTPPATH rather than with WebImagePath.
        app.Sql("INSERT INTO SCANNED_FILE_PATH (PT_NO, SFC_HTTPPATH) VALUES ('I-P2', 'http://scans.example')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR-PatientFilelist", "PT_NO=I-P2&Physlno=I-F1")
            Assert.Contains("data-url='http://scans.example/App_Data/PatientFiles/I-P2/IRADIO/ix1.png' data-file='I-P2/IRADIO/ix1.png'", answer)
            Assert.Contains(">Chest film</div></td>", answer)
            Assert.Contains("<td style='cursor:text'>03/02/2026</td>", answer)
            ' An empty category number yields this fixed message instead of a file list.
            Assert.Equal("No Category Folder Exists.", app.Ask(c, "EMR-PatientFilelist", "PT_NO=I-P2&Physlno="))
        End Using
    End Sub

    <Fact>
    Public Sub InsuranceClaimFormListedThenDeletedFromTheFtpStore()
        ' A real file is written under the fixture's FTP root, so the deletion below can be
        ' checked on disk.
        Dim folder As String = Path.Combine(app.FtpRoot, "App_Data", "PatientFiles", "I-P3", "CLAIMFORM")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "iclaim1.pdf"), "claim")
        app.Sql("INSERT INTO INS_CLAIM_FORM (PT_NO, VISIT_NO, FILENAME, PDD_DATE) VALUES ('I-P3', 'I-V2', 'iclaim1.pdf', '2026-04-05 16:07:00')")
        ' Points the FTP store at the fixture's server and credentials. WebImagePath supplies the
        ' base of data-url.
        app.Sql("UPDATE HOSPITAL_SETTINGS SET FtpImagePath = @p0, FtpUserName = @p1, FtpPassword = @p2, WebImagePath = 'http://img.example'", app.FtpUrl, AppFixture.FtpUser, AppFixture.FtpPassword)
        Try
            Using c = app.SignedInClient("I-U5", "I-H1", "I-D5")
                Dim answer As String = app.Ask(c, "EMR-InsPatientFile", "PT_NO=I-P3&VisitNo=I-V2")
                ' In this list data-file keeps the App_Data/PatientFiles prefix and a data-fileid
                ' is added. The other file lists start data-file at the patient number.
                Assert.Contains("data-url='http://img.example/App_Data/PatientFiles/I-P3/CLAIMFORM/iclaim1.pdf' data-file='App_Data/PatientFiles/I-P3/CLAIMFORM/iclaim1.pdf' data-fileid='iclaim1.pdf'", answer)
                Assert.Contains("<td style='cursor:text;'>05/04/2026 04:07 PM</td>", answer)

                ' The delete request takes filepath without the App_Data prefix. After it, both
                ' the file on disk and the claim-form list entry are gone.
                app.Ask(c, "EMR-InsPatientFileDeletion", "filepath=I-P3/CLAIMFORM/iclaim1.pdf&ptno=I-P3&VisitNo=I-V2&fileid=iclaim1.pdf")
                Assert.False(File.Exists(Path.Combine(folder, "iclaim1.pdf")))
                Assert.Equal("", app.Ask(c, "EMR-InsPatientFile", "PT_NO=I-P3&VisitNo=I-V2"))
            End Using
        Finally
            ' Finally blanks the FTP settings and the web path, so later tests start without them.
            app.Sql("UPDATE HOSPITAL_SETTINGS SET FtpImagePath = '', FtpUserName = '', FtpPassword = '', WebImagePath = ''")
        End Try
    End Sub

    <Fact>
    Public Sub SurgeryRescheduleDetails()
        ' The reschedule rows are numbered from 1. The start and end are shown as dd/MM/yyyy
        ' hh:mm:ss tt, e.g. 09:30:00 AM.
        app.Sql("INSERT INTO SURGERY_RESCHEDULE (TB_SLNO, TBD_DATE, TBD_ENDDATE, TBC_CANREMARKS) VALUES ('I-TB1', '2026-03-04 09:30:00', '2026-03-04 11:00:00', 'Surgeon away')")
        Using c = Client()
            Assert.Contains("<tr><td>1</td><td>04/03/2026 09:30:00 AM</td><td>04/03/2026 11:00:00 AM</td><td>Surgeon away</td></tr></table>", app.Ask(c, "NS_GetSurSchDetl", "TbSlno=I-TB1"))
        End Using
    End Sub

    <Fact>
    Public Sub DoctorDefaultLabelFallsBackWhenBlank()
        ' I-D8's label is only spaces, so it counts as blank and falls back to "Dr:". I-D7's
        ' non-blank label is returned as stored.
        app.Sql("INSERT INTO DOCTOR_SETTINGS (DO_CODE, DEFAULTDOCLABEL) VALUES ('I-D7', 'Prof:'), ('I-D8', '  ')")
        Using c = Client()
            Assert.Equal("Prof:", app.Ask(c, "EMR-GetDoctorDefaultLabel", "DoCode=I-D7"))
            Assert.Equal("Dr:", app.Ask(c, "EMR-GetDoctorDefaultLabel", "DoCode=I-D8"))
            ' A doctor without settings has no label: the page logs the failure and writes nothing.
            Assert.Equal("", app.Ask(c, "EMR-GetDoctorDefaultLabel", "DoCode=I-DUNKNOWN"))
        End Using
    End Sub

    <Fact>
    Public Sub PendingTasksCountWhatWaitsForTheDoctor()
        ' Only the two 'P' rows count, giving (2); the 'A' row does not.
        app.Sql("INSERT INTO MEDICINE_APPROVAL (DO_CODE, MAC_STATUS) VALUES ('I-D5', 'P'), ('I-D5', 'P'), ('I-D5', 'A')")
        ' The results count groups lines by BMC_SLNO. I-B1's two unviewed lines and I-B2 make 2,
        ' and I-B3 is already viewed ('Y').
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, BMC_DOCVIEWED) VALUES ('I-B1', 1, 'I-P2', 'I-D5', '2026-01-01', 'I-L1', 'N'), ('I-B1', 2, 'I-P2', 'I-D5', '2026-01-01', 'I-L2', 'N'), ('I-B2', 1, 'I-P2', 'I-D5', '2026-01-01', 'I-L1', 'N'), ('I-B3', 1, 'I-P2', 'I-D5', '2026-01-01', 'I-L1', 'Y')")
        ' Only the unapproved 'N' row counts, giving (1).
        app.Sql("INSERT INTO VERBAL_ORDER (DO_CODE, VOC_APPROVED) VALUES ('I-D5', 'N'), ('I-D5', 'Y')")
        ' For I-D5 only the 2026 row counts (1); the 2099 row is left out. Asking for I-D5 and
        ' I-D6 together counts both 2026 rows (2).
        app.Sql("INSERT INTO DRUG_SCHEDULE (DO_CODE, DSD_DATE, DSC_MARKED) VALUES ('I-D5', '2026-01-01', 'N'), ('I-D6', '2026-01-01', 'N'), ('I-D5', '2099-01-01', 'N')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR_PendingTasks", "TaskType=A&DoCode=I-D5&PtNo=")
            Assert.Contains(">Pending Medicine Approval (<b>2</b>)</div>", answer)
            Assert.Contains(">Ready to View Results (<b>2</b>)</div>", answer)
            Assert.Contains("<div id ='PhysioResultView1' class='PendTask'  data-docode='I-D5'", answer)
            Assert.Contains(">Pending Verbal Order Approval (<b>1</b>)</div>", answer)
            Assert.Contains(">Drug Schedule Status(<b>1</b>)</div>", answer)
            ' With a comma-separated list of doctors, the drug count covers all of them, and the
            ' medicine-approval entry is not produced.
            Dim two As String = app.Ask(c, "EMR_PendingTasks", "TaskType=A&DoCode=I-D5,I-D6&PtNo=")
            Assert.Contains("data-docode='I-D5,I-D6'>Drug Schedule Status(<b>2</b>)</div>", two)
            Assert.DoesNotContain("PendingMedicineApproval1", two)
        End Using
    End Sub

    <Fact>
    Public Sub AssessmentPlanOfTheAdmission()
        ' Only rows of the requested EdnType come back, so type 'P' ("Discharge") is left out. The
        ' entry time is shown with a 12-hour clock.
        app.Sql("INSERT INTO IP_ASSESSMENT_PLAN (IP_NO, EDN_TYPE, EDC_DESC, ICC_DATA, ICD_ENTDATE) VALUES ('I-IP2', 'A', 'Assessment', 'Stable overnight', '2026-02-03 14:05:06'), ('I-IP2', 'P', 'Plan', 'Discharge', '2026-02-03 15:00:00')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR-AssesmentPlan", "IpNo=I-IP2&EdnType=A")
            Assert.Contains("<td class='AssesmentAdd'>03/02/2026 02:05:06 PM</td>", answer)
            Assert.Contains("class='EdnSlno' name='hidReffHospCode' value='", answer)
            Assert.Contains(">Stable overnight</td><td class='AssesmentAdd'>Assessment</td>", answer)
            Assert.DoesNotContain("Discharge", answer)
        End Using
    End Sub

    <Fact>
    Public Sub PatientCardsByNameAndNoneForAWordThatFindsNoOne()
        Using c = Client()
            ' The search is case-insensitive ("zorro" finds ZORRO). The matched part of the name
            ' and email is wrapped in a highlight span that shows the search word as typed.
            Dim answer As String = app.Ask(c, "EMR-GetPatientList", "searchval=zorro&ctrlId=pc")
            Assert.Contains("<a href=""javascript:InsertPatient('I-P2','pc');"">", answer)
            Assert.Contains("<div class='divCardPtName'><span style='color: red;  font-weight: bolder;background-color: #A1EE40;'>zorro</span> IALPHA</div>", answer)
            Assert.Contains("<span class='spanLabel'>DOB: </span>04/05/1980</td>", answer)
            Assert.Contains("<span class='spanLabel'>Gender:</span>Male</td>", answer)
            Assert.Contains("<span class='spanLabel'>E-mail: </span><span style='color: red;  font-weight: bolder;background-color: #A1EE40;'>zorro</span>@example.org</td>", answer)
            Assert.Contains("<p class='divCardPtAdrs'> Street 1 Town</p>", answer)
            ' A word matching no patient yields an empty answer rather than a message.
            Assert.Equal("", app.Ask(c, "EMR-GetPatientList", "searchval=izzznomatch"))
        End Using
    End Sub

    <Fact>
    Public Sub PresentIllnessOptionData()
        ' Each matching row is written as DATA1|DATA2 plus LF. An empty PIC_DATA1 leaves a leading
        ' "|", as in "|rash".
        app.Sql("INSERT INTO PI_OPTION_DATA (PT_NO, VISIT_NO, DO_CODE, PIC_OPTVAL, PIC_DATA1, PIC_DATA2) VALUES ('I-P2', 'I-V2', 'I-D5', '2', 'fever', 'cough'), ('I-P2', 'I-V2', 'I-D5', '3', '', 'rash')")
        Using c = Client()
            Assert.Equal("fever|cough" & vbLf, app.Ask(c, "EMR_GetPIOption", "pt_no=I-P2&VisitNo=I-V2&DoCode=I-D5&Optval=2"))
            Assert.Equal("|rash" & vbLf, app.Ask(c, "EMR_GetPIOption", "pt_no=I-P2&VisitNo=I-V2&DoCode=I-D5&Optval=3"))
        End Using
    End Sub

    <Fact>
    Public Sub DynamicTemplateDataIsWrittenOnceThenTaken()
        ' Node 9101 is the parent of 9102 and 9103. Saved data hangs off the children.
        app.Sql("INSERT INTO DYN_TEMPLATE_NODE (ECN_SLNO, ECN_PARENTSLNO, ECC_PAGETYPE, ECC_DESC, ECC_CONTROLTYPE) VALUES (9101, NULL, 'I-PG', 'Examination', NULL), (9102, 9101, 'I-PG', 'Chest', 'HTML'), (9103, 9101, 'I-PG', 'Abdomen', 'HTML')")
        app.Sql("INSERT INTO DYN_TEMPLATE_DATA (ECN_KEY, ECN_SLNO, ECC_CONTROLDATA) VALUES ('I-K1', 9102, 'clear'), ('I-K1', 9103, '')")
        Using c = Client()
            ' The parent's description is followed by the child's data; 9103's empty data adds
            ' nothing. The second call returns "", so the saved data is handed out only once.
            Assert.Equal("Examination,  clear~", app.Ask(c, "EMR-GetDynamicTemplateSavedData", "EcnKey=I-K1&PgType=I-PG"))
            Assert.Equal("", app.Ask(c, "EMR-GetDynamicTemplateSavedData", "EcnKey=I-K1&PgType=I-PG"))
        End Using
    End Sub

    <Fact>
    Public Sub DischargeTemplatesOfTheDoctorsDepartment()
        app.Sql("INSERT INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('I-SP6', 'ISURGERY', 'I-DP6')")
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('I-D9', 'DR ISURGEON', 'I-SP6')")
        ' Templates are chosen through the doctor's department: I-D9 → I-SP6 → I-DP6. The I-DP7
        ' template is left out, and TMC_TEMPDESC becomes the hidden field and the tooltip.
        app.Sql("INSERT INTO TEMPLATE_MASTER (TMC_TYPE, TMC_DESC, TMC_TEMPTYPE, TMC_TEMPDESC, DP_CODE) VALUES ('I-DIS', 'Rest a week', '2', 'Rest a week and take fluids', 'I-DP6'), ('I-DIS', 'Other dept', '1', NULL, 'I-DP7')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "EMR_DynDischargeTemplate", "Type=I-DIS&DoCode=I-D9")
            Assert.Contains("<input type='hidden' id='hidTempDesc' name='hidTempDesc' value='Rest a week and take fluids' />", answer)
            Assert.Contains("title='Rest a week and take fluids'>Rest a week</div></td>", answer)
            Assert.DoesNotContain("Other dept", answer)
            ' A type with no templates yields only this fixed empty-data markup.
            Assert.Equal("<div ID='lblEmptyData' Visible='false'>No Data To Display</div>", app.Ask(c, "EMR_DynDischargeTemplate", "Type=I-NONE&DoCode=I-D9"))
        End Using
    End Sub

    <Theory>
    <InlineData("EMR_DiagnosisTemplate", "I-OTH", "Other Diagnosis")>
    <InlineData("EMR_OtherAdviceTemplate", "I-OTH", "Other Advices")>
    Public Sub TemplatesAndTemplateGroupsOfTheDoctor(ByVal reqType As String, ByVal type As String, ByVal title As String)
        ' Both theory rows run this. The lock plus MySQL's INSERT IGNORE make the second run skip
        ' keys that already exist instead of failing.
        SyncLock GetType(ClinicalFileTemplateTests)
            app.Sql("INSERT IGNORE INTO TEMPLATE_GROUP (TG_SLNO, TGC_DESC, TMC_TYPE) VALUES (9201, 'Diet advice', 'I-OTH')")
            app.Sql("INSERT IGNORE INTO TEMPLATE_MASTER (TMN_SLNO, TMC_TYPE, TMC_DESC, TG_SLNO, DO_CODE) VALUES (9211, 'I-OTH', 'Low salt', 9201, NULL), (9212, 'I-OTH', 'Low sugar', 9201, NULL), (9213, 'I-OTH', 'Walk daily', NULL, 'I-D5'), (9214, 'I-OTH', 'Not mine', NULL, 'I-D6')")
        End SyncLock
        Using c = Client()
            ' Both request types take the same query and return the same shape, differing only in
            ' the heading.
            Dim answer As String = app.Ask(c, reqType, "Type=" & type & "&docode=I-D5")
            Assert.Contains(">" & title & "<img", answer)
            ' A template tied to I-D5 is listed on its own; I-D6's "Not mine" is not.
            Assert.Contains("value='Walk daily'><input runat='server' type='hidden' value='9213' id='hidTempslno' />Walk daily</td>", answer)
            ' Grouped templates collapse into one row named by their group. Their descriptions are
            ' joined by LF into the value, with the group number as hidTempslno.
            Assert.Contains("value='Low salt" & vbLf & "Low sugar'><input runat='server' type='hidden' value='9201' id='hidTempslno' />Diet advice<span", answer)
            Assert.DoesNotContain("Not mine", answer)
        End Using
    End Sub

    <Fact>
    Public Sub EmrTemplateSavedListedAndDeleted()
        Using c = Client()
            ' An empty TemplateSlno saves a new template. The page method answers with the JSON
            ' {"d":true}.
            Assert.Equal("{""d"":true}", app.PageMethod(c, "SaveEMRTemplates", "{""Data"":{""TemplateType"":""I-EMR"",""Description"":""Take rest & fluids"",""TemplateSlno"":"""",""KeyWord"":""IREST""}}"))
            Dim listed As String = app.Ask(c, "EMR_GetEMRTemplates", "TemplateType=I-EMR&Word=rest")
            ' The whole answer must be this one entry. The "&" of the description comes back
            ' HTML-encoded as &amp;.
            Assert.Matches("^<div class='divPickTemplate' draggable='true' data-TemplateSlno='(\d+)' ondragstart='drag\(event\)'><div class='divKeyword' style='font-weight:bold'>IREST</div> <div class='divTemplateData' style='padding-left:10px;'>Take rest &amp; fluids</div></div>$", listed)
            ' The generated number is read from the listing so the update and delete below can
            ' name the same row.
            Dim slno As String = Text.RegularExpressions.Regex.Match(listed, "data-TemplateSlno='(\d+)'").Groups(1).Value

            ' Saving with an existing number replaces the description rather than adding a second
            ' template.
            Assert.Equal("{""d"":true}", app.PageMethod(c, "SaveEMRTemplates", "{""Data"":{""TemplateType"":""I-EMR"",""Description"":""Take rest daily"",""TemplateSlno"":""" & slno & """,""KeyWord"":""IREST""}}"))
            Assert.Contains(">Take rest daily</div></div>", app.Ask(c, "EMR_GetEMRTemplates", "TemplateType=I-EMR&Word="))
            ' A word with no match gives this message. After deletion, an empty word gives the
            ' shorter "No templates available".
            Assert.Equal("No templates available with given criteria", app.Ask(c, "EMR_GetEMRTemplates", "TemplateType=I-EMR&Word=izzznomatch"))

            Assert.Equal("True", app.Ask(c, "EMR_DeleteEMRTemplate", "TemplateSlno=" & slno))
            Assert.Equal("No templates available", app.Ask(c, "EMR_GetEMRTemplates", "TemplateType=I-EMR&Word="))
            ' Deleting the same number again answers False because the row is already gone.
            Assert.Equal("False", app.Ask(c, "EMR_DeleteEMRTemplate", "TemplateSlno=" & slno))
        End Using
    End Sub

    <Fact>
    Public Sub KeepLoginActiveStampsTheLastPing()
        ' Starts with a stale 2020 ping, so only a successful call can bring the row to today.
        app.Sql("INSERT INTO USER_LOGIN (US_CODE, MH_CODE, ULC_MODULE, ULC_TERMINAL, ULD_LASTPING) VALUES ('I-U5', 'I-H1', 'EMR', 'T1', '2020-01-01')")
        Using c = Client()
            Assert.Equal("True", app.Ask(c, "KeepLoginActive", "ModuleCode=EMR&UserCode=I-U5"))
            ' The ping was read back: the row now has a ping of today.
            Assert.Equal(1, app.Sql("UPDATE USER_LOGIN SET ULC_TERMINAL = 'T1' WHERE US_CODE = 'I-U5' AND ULD_LASTPING >= CURDATE()"))
            ' An unknown user has no login row and gets False.
            Assert.Equal("False", app.Ask(c, "KeepLoginActive", "ModuleCode=EMR&UserCode=I-UNKNOWN"))
        End Using
    End Sub

    <Fact>
    Public Sub SetHoCodeChangesTheSessionsHospital()
        ' I-D6 is listed only under hospital I-H9, so a search made under I-H1 cannot find him.
        app.Sql("INSERT INTO VW_DOCTOR (DO_CODE, MH_CODE) VALUES ('I-D6', 'I-H9')")
        Using c = Client()
            Assert.DoesNotContain("'I-D6'", app.Ask(c, "EMR-GetDoctor", "Word=isetho"))
            ' The hospital switch lives in the signed-in session, so the next search on the same
            ' client finds I-D6.
            Assert.Equal("", app.Ask(c, "EMR_SetHoCode", "HoCode=I-H9"))
            Assert.Contains("InsertDoctor('DR ISETHO','I-D6','N');", app.Ask(c, "EMR-GetDoctor", "Word=isetho"))
        End Using
    End Sub

    <Fact>
    Public Sub RadiologyMenuAndFavouriteOrgans()
        app.Sql("INSERT INTO RADIOLOGY_TYPE (PRC_CODE, PRC_DESC) VALUES ('I-RT5', 'ICT')")
        app.Sql("INSERT INTO RADIOLOGY_EXAM (PE_CODE, PEC_DESC, PEC_ALIAS, PEC_STATUS, PEC_ALLOWDUPLICATE, PRC_CODE) VALUES ('I-PE5', 'IBrain CT', 'IBCT', 'A', 'Y', 'I-RT5')")
        app.Sql("INSERT INTO ORGAN (PO_CODE, POC_DESC) VALUES ('I-PO5', 'IBrain'), ('I-PO6', 'ISkull')")
        ' Both procedures use exam I-PE5 but different organs, giving the menu two organ entries
        ' under one exam heading.
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_MODULE, PE_CODE, PO_CODE) VALUES ('I-PD5', 'ICT BRAIN', 'RAD', 'I-PE5', 'I-PO5'), ('I-PD6', 'ICT SKULL', 'RAD', 'I-PE5', 'I-PO6')")
        Using c = Client()
            ' With fav=0 every organ of the exam is listed. Each entry's OrderProcedure call
            ' carries type, exam, organ and procedure.
            Dim menu As String = app.Ask(c, "EMR_GetRadiologyMenu", "PeCode=I-PE5&fav=0&DoCode=I-D5")
            Assert.Contains("<li><span style='color:rgb(255, 193, 7);font-weight: bold;'>IBrain CT</span></li>" & vbLf & "<li data-pocode='I-PO5' data-pecode='I-PE5'><a href='javascript:void(0)' onclick=""javascript:OrderProcedure('ICT','IBrain CT','IBrain','I-PO5','I-PE5','I-PD5','Y');"">IBrain</a></li>", menu)
            Assert.Contains("'I-PD6'", menu)

            ' Mode A marks I-PO6 as a favourite of I-D5 and answers "1". From then on fav=1 lists
            ' only I-PO6's procedure.
            Assert.Equal("1", app.Ask(c, "EMR-RadiologyOrganFav", "PoCode=I-PO6&DoCode=I-D5&Mode=A"))
            Dim fav As String = app.Ask(c, "EMR_GetRadiologyMenu", "PeCode=I-PE5&fav=1&DoCode=I-D5")
            Assert.Contains("'I-PD6'", fav)
            Assert.DoesNotContain("'I-PD5'", fav)

            ' Mode R removes the favourite, so fav=1 then returns nothing.
            Assert.Equal("1", app.Ask(c, "EMR-RadiologyOrganFav", "PoCode=I-PO6&DoCode=I-D5&Mode=R"))
            Assert.Equal("", app.Ask(c, "EMR_GetRadiologyMenu", "PeCode=I-PE5&fav=1&DoCode=I-D5"))
        End Using
    End Sub

    <Fact>
    Public Sub DialysisDiagnosesOfThePatient()
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('I-D10', 'DR IKIDNEY')")
        ' Status 1 is shown as Primary and 2 as Secondary. Types IP and OP are shown as "IP
        ' Diagnosis" and "OP Diagnosis". The DIS row of admission I-IP9 is not listed.
        app.Sql("INSERT INTO PATIENT_DIAGNOSIS (PT_NO, IP_NO, VISIT_NO, DO_CODE, ICD_CODE, PDC_DIAGNOSIS, PDN_STATUS, PDD_DATE, PDC_TYPE) VALUES " &
                "('I-P2', 'I-IP2', NULL, 'I-D10', 'N18', 'Kidney failure', 1, '2026-03-01', 'IP'), ('I-P2', NULL, 'I-V2', 'I-D10', 'E11', 'Diabetes', 2, '2026-02-01', 'OP'), " &
                "('I-P2', 'I-IP9', NULL, 'I-D10', 'X1', 'Other admission', 2, '2026-01-01', 'DIS')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "Dialysis-GetDiagnosisList", "PtNo=I-P2&IpNo=I-IP2")
            Assert.Contains("<td>1</td>" & vbLf & "<td>DR IKIDNEY</td>" & vbLf & "<td style='white-space:normal'>Kidney failure</td>" & vbLf & "<td>N18</td>" & vbLf & "<td>Primary</td>" & vbLf & "<td>01/03/2026</td>" & vbLf & "<td>IP Diagnosis</td>", answer)
            Assert.Contains("<td>2</td>" & vbLf & "<td>DR IKIDNEY</td>" & vbLf & "<td style='white-space:normal'>Diabetes</td>" & vbLf & "<td>E11</td>" & vbLf & "<td>Secondary</td>" & vbLf & "<td>01/02/2026</td>" & vbLf & "<td>OP Diagnosis</td>", answer)
            Assert.DoesNotContain("Other admission", answer)
            ' A patient with no diagnoses gets this message.
            Assert.Contains("No Data Found !", app.Ask(c, "Dialysis-GetDiagnosisList", "PtNo=I-PNONE&IpNo="))
        End Using
    End Sub

    <Fact>
    Public Sub BedDetailsOfItsOccupants()
        app.Sql("INSERT INTO SCHEME (SCHEMECODE, SCHEMENAME) VALUES ('I-SC1', 'IGOLD SCHEME')")
        app.Sql("INSERT INTO BED (BD_CODE, BDC_NO) VALUES ('I-BD1', 'IB-101')")
        app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, IPD_DATE, SCHEMECODE) VALUES ('I-IP3', 'I-P2', '2026-03-01 08:30:00', 'I-SC1')")
        ' Only unreleased occupants count: one 'P' and one 'B' give 1 Patient and 1 Bystander. The
        ' row released in 2026-01 for I-IP0 is ignored.
        app.Sql("INSERT INTO RMALL (BD_CODE, IP_NO, RMD_RELESEDATE, RMC_OCCUPBY) VALUES ('I-BD1', 'I-IP3', NULL, 'P'), ('I-BD1', 'I-IP3', NULL, 'B'), ('I-BD1', 'I-IP0', '2026-01-01', 'P')")
        Using c = Client()
            Dim answer As String = app.Ask(c, "NS-LoadBedDetails", "BedNo=I-BD1")
            ' The bed's occupant rows show the patient's name, scheme, sex and year age, and the
            ' admission time with a 12-hour clock.
            Assert.Contains("<span style='color:red;font-size:13px;'> <b> 1 </b></span>Patients<span style='color:red;font-size:13px;'> <b> 1 </b></span>Bystander</td>", answer)
            Assert.Contains("<b>IB-101 </b>", answer)
            Assert.Contains("<td style='cursor:text' >ZORRO IALPHA </td>", answer)
            Assert.Contains("<td style='cursor:text;font-weight:bold;' >ByStander </td>", answer)
            Assert.Contains("<td style='cursor:text' >IGOLD SCHEME </td>", answer)
            Assert.Contains("<td style='cursor:text' >M / 46 </td>", answer)
            Assert.Contains("<td style='cursor:text' >01/03/2026 08:30 AM </td>", answer)
            Assert.Contains("<img src='../Img/vip.png' alt='' >", answer)
            ' An unknown bed yields an empty answer.
            Assert.Equal("", app.Ask(c, "NS-LoadBedDetails", "BedNo=I-BDNONE"))
        End Using
    End Sub

    <Fact>
    Public Sub InsuranceSchemeInformationOfAnInPatientAndAnOutPatientBill()
        app.Sql("INSERT INTO INSURANCE (IN_CODE, INC_DESC, INC_PAYERID) VALUES ('I-IN1', 'ISTAR HEALTH', 'PAY-1'), ('I-IN2', 'ITOPUP CO', 'PAY-2')")
        app.Sql("INSERT INTO PATIENT_INSURANCE (PI_NO, PT_NO, IN_CODE, TOPUP_IN_CODE) VALUES ('I-PI1', 'I-P2', 'I-IN1', 'I-IN2')")
        ' The two IP bills of I-IP2 differ in date: I-BL1 (March) falls inside the 01/03–31/03
        ' range and I-BL2 (May) does not. The OPC bill is found by module name and number instead.
        app.Sql("INSERT INTO INS_CLAIM (MODULE_NAME, MODULE_NO, BILL_DATE, PT_NO, IP_NO, SCHEMECODE, IN_CODE, PI_NO, INS_POLICYNO, CARDNO, CLAIMNO, APPROVALCODE, TOPUP) VALUES " &
                "('IP', 'I-BL1', '2026-03-05', 'I-P2', 'I-IP2', 'I-SC2', 'I-IN1', 'I-PI1', 'POL-9', 'CARD-9', 'CLM-9', 'APR-9', 'N'), " &
                "('IP', 'I-BL2', '2026-05-05', 'I-P2', 'I-IP2', 'I-SC2', 'I-IN1', 'I-PI1', 'POL-7', 'CARD-7', 'CLM-7', 'APR-7', 'N'), " &
                "('OPC', 'I-OB1', '2026-03-05', 'I-P2', NULL, 'I-SC2', 'I-IN1', 'I-PI1', 'POL-8', 'CARD-8', 'CLM-8', 'APR-8', 'N')")
        Using c = Client()
            ' With TopUpBill=Y the insurer shown is the top-up one from PATIENT_INSURANCE, ITOPUP
            ' CO with PAY-2, not I-IN1.
            Dim ip As String = app.Ask(c, "IN-GetSchemeInfo", "FromDate=01%2F03%2F2026&ToDate=31%2F03%2F2026&Scheme=I-SC2&pt_no=I-P2&IPNumber=I-IP2&InsuranceNo=I-PI1&TopUpBill=Y")
            Assert.Contains("<div id='lblPatName' style='font-weight: bold;'>Zorro Ialpha </div>", ip)
            Assert.Contains("<div id='lblPatAge'>46 Years, 2 Months</div>", ip)
            Assert.Contains(">Insurance:ITOPUP CO</div>", ip)
            Assert.Contains(">Payer ID:PAY-2</div>", ip)
            Assert.Contains("<td style='width:10%' class='content'>POL-9</td>" & vbLf & "<td style='width:10%' class='content'>CARD-9</td>" & vbLf & "<td style='width:10%' class='content'>CLM-9</td>" & vbLf & "<td style='width:10%' class='content'>APR-9</td>", ip)
            Assert.DoesNotContain("POL-7", ip)
            ' A to-date it can't read: the patient is shown, no bill is listed.
            Dim badDate As String = app.Ask(c, "IN-GetSchemeInfo", "FromDate=01%2F03%2F2026&ToDate=31%2F13%2F2026&Scheme=I-SC2&pt_no=I-P2&IPNumber=I-IP2&InsuranceNo=I-PI1")
            Assert.Contains("<div id='lblPatId' style='color: rgb(255, 0, 41);'>I-P2</div>", badDate)
            Assert.DoesNotContain("tblIPSchemeInfo", badDate)

            ' Without TopUpBill the main insurer, ISTAR HEALTH, is shown, along with the OPC
            ' bill's policy, card, claim and approval numbers.
            Dim op As String = app.Ask(c, "IN-GetOPSchemeInfo", "ModuleName=OPC&ModuleNo=I-OB1&InsuranceNo=I-PI1&pt_no=I-P2")
            Assert.Contains(">Insurance:ISTAR HEALTH</div>", op)
            Assert.Contains("<td style='width:10%' class='content'>POL-8</td>" & vbLf & "<td style='width:10%' class='content'>CARD-8</td>" & vbLf & "<td style='width:10%' class='content'>CLM-8</td>" & vbLf & "<td style='width:10%' class='content'>APR-8</td>", op)

            ' An unknown patient yields an empty answer for the OP scheme page.
            Assert.Equal("", app.Ask(c, "IN-GetOPSchemeInfo", "ModuleName=OPC&ModuleNo=I-OB1&InsuranceNo=I-PI1&pt_no=I-PNONE"))
        End Using
    End Sub

End Class
