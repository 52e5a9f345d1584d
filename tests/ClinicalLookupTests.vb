''' <summary>
''' The other clinical look-ups (group I): lists that the pages build from the rows of their
''' master tables, each filtered by a word. All rows of this area carry codes starting "I-".
''' </summary>
<Collection("App")>
Public Class ClinicalLookupTests

    ''' <summary>
    ''' Fixture shared by the "App" collection. Every test here reaches the application and its
    ''' database through it.
    ''' </summary>
    Private ReadOnly app As AppFixture
    ''' <summary>
    ''' The flag is Shared, so it outlives the per-test instances that xUnit creates. Only the first
    ''' instance inserts the rows; without the flag, later instances would insert the same codes
    ''' again.
    ''' </summary>
    Private Shared seeded As Boolean = False

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
        ' The lock is on the class's type and the flag is read inside it. A second constructor
        ' waiting on the lock therefore sees the flag set and returns without inserting.
        SyncLock GetType(ClinicalLookupTests)
            If seeded Then Return
            ' The department belongs to hospital I-H1, the hospital every test here signs in with.
            ' DS-GetDepartment is also asked with MhCode=I-H1.
            app.Sql("INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC, MH_CODE) VALUES ('I-DP1', 'ICARDIO DEPT', 'I-H1')")
            ' I-SP1 sits in I-DP1. I-SP2 points to I-DP2, which has no department row, so look-ups
            ' filtered by department or speciality have a row to leave out.
            app.Sql("INSERT INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('I-SP1', 'ICARDIOLOGY', 'I-DP1'), ('I-SP2', 'INEUROLOGY', 'I-DP2')")
            ' I-D1 and I-D2 share speciality I-SP1, and I-D3 is in I-SP2. EMR_AllDocFromSpeciality
            ' with DoCode=I-D1 must keep I-D2 and drop I-D3. NS_GetDoctors with UserMode=D is
            ' expected to find I-D3 by the word alone.
            app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('I-D1', 'DR IHEART ONE', 'I-SP1'), ('I-D2', 'DR IHEART TWO', 'I-SP1'), ('I-D3', 'DR IHEART NEURO', 'I-SP2')")
            app.Sql("INSERT INTO NURSE_CALL_PURPOSE (CP_CODE, CALLPURPOSE) VALUES ('I-C1', 'Iwant chest pain help')")
            ' Both users match "inina", but only I-U1 gets the right inserted next. So
            ' NS-GetNSWebUserRightList keeps I-U1 and drops I-U2, while NS-GetUsers is still
            ' expected to list I-U2.
            app.Sql("INSERT INTO USERS (US_CODE, USC_NAME, USC_REALNAME) VALUES ('I-U1', 'inurse1', 'Inina Nurse'), ('I-U2', 'inurse2', 'Inina Other')")
            ' The right names module NS and hospital I-H1, matching the user and hospital that
            ' every test signs in with.
            app.Sql("INSERT INTO USER_RIGHTS (USER_CODE, MODULE_CODE, SCREEN_NAME, MH_CODE) VALUES ('I-U1', 'NS', 'NURSE STATION', 'I-H1')")
            ' The types serve the department look-up: type=T gives the theatre and type=O the
            ' canteen of type C. type=N gives the two wards; with SelectedIds=I-O1 it keeps I-O4
            ' and leaves out the ward already chosen.
            app.Sql("INSERT INTO OUTLET (OU_CODE, OUC_DESC, OUC_TYPE) VALUES ('I-O1', 'IWARD NORTH', 'N'), ('I-O2', 'ITHEATRE EAST', 'T'), ('I-O3', 'ICANTEEN', 'C'), ('I-O4', 'IWARD SOUTH', 'N')")
            app.Sql("INSERT INTO PATIENT_TYPE (PT_CODE, PTC_DESC) VALUES ('I-PT1', 'IINSURED PATIENT')")
            app.Sql("INSERT INTO ROOM_CATEGORY (RC_CODE, RCC_DESC) VALUES ('I-RC1', 'IDELUXE ROOM')")
            ' Both employees match "ikarl" but differ in module. Laundry-HKEmployee keeps only the
            ' HK employee I-E1, and Ds_EmpMaster is expected to list I-E2 of module DT.
            app.Sql("INSERT INTO EMPLOYEE (EM_CODE, EMC_NAME, EMC_MODULE) VALUES ('I-E1', 'IKARL CLEANER', 'HK'), ('I-E2', 'IKARL COOK', 'DT')")
            app.Sql("INSERT INTO SOURCE_INFORMATION (SORCEINFOCODE, SORCEINFORMATION) VALUES ('I-S1', 'Inewspaper ad')")
            app.Sql("INSERT INTO AGENT (AG_CODE, AGC_NAME) VALUES ('I-A1', 'Itravel Agent Max')")
            ' Both names hold "ioutside". The referral doctor list keeps the row with RDC_STATUS Y
            ' and leaves out the one with N.
            app.Sql("INSERT INTO REF_DOCTOR (RD_CODE, RDC_NAME, RDC_STATUS) VALUES ('I-R1', 'DR IOUTSIDE REF', 'Y'), ('I-R2', 'DR IOUTSIDE OLD', 'N')")
            ' Both surgeries hold "ibypass", but with Dept=I-DP1 only I-SR1, whose DP_CODE is
            ' I-DP1, is expected.
            app.Sql("INSERT INTO SURGERY (SR_CODE, SRC_DESC, DP_CODE) VALUES ('I-SR1', 'IBYPASS GRAFT', 'I-DP1'), ('I-SR2', 'IBYPASS OTHER', 'I-DP2')")
            ' I-K1 and I-K2 are kits (ITC_CSSDKIT Y), and only I-K2 is sterile. The sterilized-kit
            ' list therefore keeps I-K2 and drops I-K1. I-IT1 is an ordinary item linked to the
            ' category, manufacturer and generic rows seeded below.
            app.Sql("INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, MC_CODE, MF_CODE, CM_CODE, ITC_CSSDKIT, ITC_STERILE) VALUES ('I-K1', 'IDRESSING KIT', NULL, NULL, NULL, 'Y', 'N'), ('I-K2', 'ISUTURE KIT', NULL, NULL, NULL, 'Y', 'Y'), ('I-IT1', 'IPARA 500 TAB', 'I-MC1', 'I-MF1', 'I-CM1', 'N', 'N')")
            ' All three batches are at outlet I-O1. I-K1 has IB-100 with 4 in stock and IB-200
            ' with none; I-K2 has the sterile batch IB-300. The kit-batch test lists only IB-100
            ' and expects No Data Found for I-K2.
            app.Sql("INSERT INTO MED_PRODUCTION (IT_CODE, OU_CODE, PMC_BATCHNO, PMD_EXPDATE, PMN_QTY, PMC_STERILE) VALUES ('I-K1', 'I-O1', 'IB-100', '2031-05-06', 4, 'N'), ('I-K1', 'I-O1', 'IB-200', '2031-06-06', 0, 'N'), ('I-K2', 'I-O1', 'IB-300', '2031-06-06', 2, 'Y')")
            ' Reason types M and A share the word "lost". The missing-chart list is expected to
            ' keep I-RS1 only.
            app.Sql("INSERT INTO REASON (RS_CODE, RSC_DESC, RSC_TYPE) VALUES ('I-RS1', 'Ichart lost in transit', 'M'), ('I-RS2', 'Ichart lost other', 'A')")
            app.Sql("INSERT INTO HOUSE_SURGEON (HS_CODE, HSC_DESC) VALUES ('I-HS1', 'DR IHOUSE JUNIOR')")
            app.Sql("INSERT INTO DIET_GROUP (DG_CODE, DGC_DESC, DGC_ALIAS) VALUES ('I-DG1', 'Irenal Diet', 'IRNL')")
            ' Both groups hold "icardiac", but sType=L keeps the L group I-PG1 and drops the R
            ' group I-PG2.
            app.Sql("INSERT INTO PROCEDURE_GROUP (PG_CODE, PGC_DESC, PGC_TYPE) VALUES ('I-PG1', 'Icardiac Panel', 'L'), ('I-PG2', 'Icardiac Other', 'R')")
            app.Sql("INSERT INTO FOOD_CATEGORY (FC_CODE, FCC_DESC) VALUES ('I-FC1', 'Isoft Food')")
            ' The alias ITAB is what PS_GenericItemlisT shows in the category column for I-IT1.
            app.Sql("INSERT INTO MED_CATEGORY (MEDCATCODE, MEDCATDESC, MCC_ALIAS) VALUES ('I-MC1', 'ITABLETS', 'ITAB')")
            app.Sql("INSERT INTO MANUFACTURER (MF_CODE, MFC_DESC) VALUES ('I-MF1', 'Iacme Pharma')")
            app.Sql("INSERT INTO GENERIC (CM_CODE, CMC_DESC) VALUES ('I-CM1', 'Iparacetamol 500mg')")
            ' Links generic I-CM1 to the entry name that PS_GenericItemlisCM is expected to list.
            app.Sql("INSERT INTO GENERIC_ENTRY (GE_CODE, GEC_DESC, CM_CODE) VALUES ('I-GE1', 'Iparacetamol', 'I-CM1')")
            app.Sql("INSERT INTO SUPPLIER (SU_CODE, SUC_NAME) VALUES ('I-SU1', 'Imedi Supplies')")
            ' Ties item I-IT1 to the supplier whose name PS_GenericItemlisIT is expected to list.
            app.Sql("INSERT INTO ITEM_SUPPLIER (IT_CODE, SU_CODE) VALUES ('I-IT1', 'I-SU1')")
            ' Puts 10 of I-IT1 into store I-ST1, the StCode that the generic item list is asked
            ' with.
            app.Sql("INSERT INTO ITEM_BATCH_STOCK (OU_CODE, IT_CODE, ITC_BATCHNO, ITN_QTY) VALUES ('I-ST1', 'I-IT1', 'X1', 10)")
            ' Both categories hold "imol", but only the active one (DCC_ACTIVE Y), I-DC1, is
            ' expected from EMR-GetDentalCategory. I-DC1 is also the category that teeth I-T1 and
            ' I-T2 belong to.
            app.Sql("INSERT INTO DENTAL_CATEGORY (DC_CODE, DCC_DESC, DCC_ALIAS, DCC_ACTIVE) VALUES ('I-DC1', 'Imolars', 'IMOL', 'Y'), ('I-DC2', 'Imolars old', 'IOLD', 'N')")
            app.Sql("INSERT INTO RADIOLOGY_TYPE (PRC_CODE, PRC_DESC) VALUES ('I-RT1', 'IXRAY')")
            ' The exam's description, alias, code and PEC_STATUS A are all expected as arguments
            ' of InsertRadDesc. PRC_CODE ties the exam to type I-RT1.
            app.Sql("INSERT INTO RADIOLOGY_EXAM (PE_CODE, PEC_DESC, PEC_ALIAS, PEC_STATUS, PEC_ALLOWDUPLICATE, PRC_CODE) VALUES ('I-PE1', 'Ichest X-ray', 'ICXR', 'A', 'N', 'I-RT1')")
            ' The active and inactive organs share "ilungs", and only I-PO1 is expected to be
            ' kept.
            app.Sql("INSERT INTO ORGAN (PO_CODE, POC_DESC, POC_ACTIVE) VALUES ('I-PO1', 'Ilungs', 'Y'), ('I-PO2', 'Ilungs old', 'N')")
            ' One insert serves several look-ups. I-PD1 is the radiology procedure, and I-T1 and
            ' I-T2 are the active and inactive teeth of I-DC1. I-PH1 and I-PH2 are physiotherapy
            ' in I-DP1 and I-DP2, and I-TG is the test group whose members are I-TG1 and I-TG2.
            app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_ALIAS, PDC_MODULE, PDC_DENTALCAT, PE_CODE, PO_CODE, DP_CODE, PDC_STATUS) VALUES " &
                    "('I-PD1', 'ICHEST PA VIEW', NULL, 'RAD', NULL, 'I-PE1', 'I-PO1', NULL, 'Y'), ('I-T1', 'IUPPER LEFT MOLAR', 'IULM', 'DEN', 'I-DC1', NULL, NULL, NULL, 'Y'), " &
                    "('I-T2', 'IUPPER OLD MOLAR', 'IUOM', 'DEN', 'I-DC1', NULL, NULL, NULL, 'N'), ('I-PH1', 'ISHORT WAVE THERAPY', NULL, NULL, NULL, NULL, NULL, 'I-DP1', 'Y'), " &
                    "('I-PH2', 'IULTRA SOUND THERAPY', NULL, NULL, NULL, NULL, NULL, 'I-DP2', 'Y'), ('I-TG', 'ILIPID PROFILE', NULL, NULL, NULL, NULL, NULL, NULL, 'Y'), " &
                    "('I-TG1', 'IHDL', NULL, NULL, NULL, NULL, NULL, NULL, 'Y'), ('I-TG2', 'ILDL', NULL, NULL, NULL, NULL, NULL, NULL, 'Y')")
            ' Both physio rows get PDC_PHYSIO Y, so only the department tells them apart. Doctor
            ' I-D1's speciality I-SP1 is in I-DP1, so I-PH1 is expected and I-PH2 is not.
            app.Sql("UPDATE PROCEDURES SET PDC_PHYSIO = 'Y' WHERE PD_CODE IN ('I-PH1', 'I-PH2')")
            ' Members are inserted with I-TG2 first. The test group answer is still expected to
            ' number IHDL (I-TG1) as 1 and ILDL (I-TG2) as 2.
            app.Sql("INSERT INTO TEST_GROUP_DETAIL (TG_PDCODE, PD_CODE) VALUES ('I-TG', 'I-TG2'), ('I-TG', 'I-TG1')")
            ' DTN_NO is numeric. With ActiveOnly=Y, only template 9901 (status Y) is kept and 9902
            ' is dropped.
            app.Sql("INSERT INTO DISCHARGE_TEMPLATE (DTN_NO, DTC_NAME, DTC_STATUS, DP_CODE) VALUES (9901, 'Icardiac Discharge', 'Y', 'I-DP1'), (9902, 'Icardiac Old', 'N', 'I-DP1')")
            app.Sql("INSERT INTO MED_GROUP (MEDGRPCODE, MEDGRPESC) VALUES ('I-MG1', 'IANTIBIOTICS')")
            ' This nurse is what NS_GetDoctors finds with UserMode=N. With no CtrlId in the query,
            ' the nurse is written with an empty control argument.
            app.Sql("INSERT INTO NURSE (NR_SLNO, NR_NAME, NR_ACTIVE) VALUES ('I-N1', 'NURSE IJOY', 'Y')")
            ' The flag is set only after the last insert has run, while the lock is still held.
            seeded = True
        End SyncLock
    End Sub

    ''' <summary>Each look-up lists the rows of its table that the word finds, as the page writes them.</summary>
    <Theory>
    <InlineData("NS-GetCallLogPurpose", "Filter=pain", "InsertPurpose('Iwant chest pain help');"">Iwant chest <span style='color:red'>pain</span> help</a>")>
    <InlineData("NS-GetNSWebUserRightList", "sWord=inina", "InsertNSUser('I-U1', 'Inina Nurse', 'inurse1');")>
    <InlineData("LL_GetDepartmentOutlets", "type=D&Filter=icardio&senderName=s&SelectedIds=", "InsertDepartments('I-DP1', 'ICARDIO DEPT');")>
    <InlineData("LL_GetDepartmentOutlets", "type=T&Filter=itheatre&senderName=s&SelectedIds=", "InsertTheatre('I-O2', 'ITHEATRE EAST');")>
    <InlineData("LL_GetDepartmentOutlets", "type=O&Filter=icanteen&senderName=s&SelectedIds=", "InsertOtherOutlets('I-O3', 'ICANTEEN', 'C');")>
    <InlineData("PAssessment_Pattype", "Filter=iinsured", "InsertPatientType('I-PT1','IINSURED PATIENT');")>
    <InlineData("PAssessment_RoomCat", "Filter=ideluxe", "InsertRoomCat('I-RC1','IDELUXE ROOM');")>
    <InlineData("Laundry-HKEmployee", "Filter=ikarl", "InsertHKEmployee('I-E1','IKARL CLEANER');")>
    <InlineData("SourceOfInformation", "sWord=inews", "InsertSourceOfInformation('Inewspaper ad','I-S1');")>
    <InlineData("Agent", "sWord=max", "InsertAgentInformation('Itravel Agent Max','I-A1');")>
    <InlineData("DS-LoadRefferaldoctorList", "filter=ioutside", "InsertRefDoctor('DR IOUTSIDE REF','I-R1');")>
    <InlineData("EMR-GetSpeciality", "dpcode=I-DP1&Word=icard", "InsertSpeciality('I-SP1','ICARDIOLOGY');")>
    <InlineData("EMR-GetSurProcedures", "Word=ibypass&Dept=I-DP1", "InsertSurProcedures('IBYPASS GRAFT','I-SR1');")>
    <InlineData("CSSD-GetSterilizedKits", "Filter=kit", "InsertMedProduct('I-K2','ISUTURE KIT');")>
    <InlineData("MRD-MissingChartReasonList", "Word=lost&ReffId=r1&RSCODEID=r2", "InsertReasonList('I-RS1','Ichart lost in transit','r1','r2','');")>
    <InlineData("EMR_GetHouseSurgeons", "Word=ihouse", "InsertDoctor('DR IHOUSE JUNIOR','I-HS1');")>
    <InlineData("Ds_EmpMaster", "Word=ikarl", "InsertDoctor('IKARL COOK','I-E2');")>
    <InlineData("NS-GetDietGroupList", "searchval=irnl", "InsertDietGroupList('Irenal Diet','I-DG1');")>
    <InlineData("EMR_AllDocFromSpeciality", "DoCode=I-D1&Word=iheart", "InsertDoctor('DR IHEART TWO','I-D2');")>
    <InlineData("EMR-GetGroupwiseProcedures", "sType=L&Word=icardiac", "InsertProGroup('Icardiac Panel','I-PG1');")>
    <InlineData("EMR-GetFoodCategory", "Word=isoft", "InsertFoodCategory('Isoft Food','I-FC1');")>
    <InlineData("NS-GetUsers", "Word=inina", "SetUserValues('inurse2','I-U2');")>
    <InlineData("EMR_GetDentalCategory", "", "OrderProcedure('Imolars','I-DC1');")>
    <InlineData("EMR-GetToothName", "pdcCode=I-DC1&Word=molar", "InsertToothName('IUPPER LEFT MOLAR','I-T1','IULM');")>
    <InlineData("EMR-GetRadiologyType", "Word=ixr", "InsertRadTypes('IXRAY','I-RT1');")>
    <InlineData("EMR-GetRadiologyDescription", "Word=ichest", "InsertRadDesc('Ichest X-ray','ICXR','I-PE1','A');")>
    <InlineData("EMR-GetOrganDetails", "Word=ilungs", "InsertOrgans('Ilungs','I-PO1');")>
    <InlineData("EMR-GetProcedureDetails", "Word=ichest", "InsertProcedures('ICHEST PA VIEW','I-PD1');")>
    <InlineData("EMR-GetDentalCategory", "Word=imol", "InsertDentalCategory('Imolars','IMOL','I-DC1');")>
    <InlineData("EMR-GetActiveProcedures", "Word=molar", "InsertProcedures('IUPPER LEFT MOLAR','I-T1');")>
    <InlineData("DS-TemplateName", "DpCode=I-DP1&Word=icardiac&ActiveOnly=Y", "InsertTemplate('Icardiac Discharge','9901','Y');")>
    <InlineData("DS-GetDepartment", "Word=icardio&MhCode=I-H1", "InsertDepartment('I-DP1','ICARDIO DEPT');")>
    <InlineData("EMR-GetVitalSignsName", "Word=pul", "InsertVitalsName('Pulse');")>
    <InlineData("EMR-GetMedGroup", "Word=ianti", "InsertMedGroup('IANTIBIOTICS','I-MG1');")>
    <InlineData("NS_GetDoctors", "Word=iheart&UserMode=D&CtrlId=c1", "InsertDoctors('DR IHEART NEURO','I-D3','c1');")>
    <InlineData("NS_GetDoctors", "Word=ijoy&UserMode=N", "InsertDoctors('NURSE IJOY','I-N1','');")>
    <InlineData("EMR_GetDoctorList", "Filter=iheart&ctrlId=c2", "InsertDoctor('DR IHEART ONE','c2','I-D1');")>
    <InlineData("EMR_GetTestGroup", "pdcode=I-TG", "1. IHDL<br />" & vbLf & "2. ILDL<br />")>
    <InlineData("PS_GenericItemlisT", "StCode=I-ST1&strsrc=ipara", "<td style='white-space: initial;width:65%;'>IPARA 500 TAB</td>" & vbLf & "<td style='width:20%;'>ITAB</td>" & vbLf & "<td style='width:15%;'>Iacme Pharma</td>")>
    <InlineData("PS_GenericItemlisIT", "itCode=I-IT1", "<td>Imedi Supplies</td>")>
    <InlineData("PS_GenericItemlisCM", "CMCode=I-CM1", "<td>Iparacetamol</td>")>
    <InlineData("EMR-LoadPhysioProcedures", "VisitNo=1&Pt_No=I-P1&DoCode=I-D1&OPIP=IP&Word=therapy", "<td>ISHORT WAVE THERAPY</td>")>
    Public Sub LookupListsTheRowsTheWordFinds(ByVal reqType As String, ByVal query As String, ByVal expected As String)
        ' Signs in with user I-U1, hospital I-H1 and doctor I-D1, the codes that the seed rows and
        ' query strings rely on. Using disposes the client once the answer is checked.
        Using client = app.SignedInClient("I-U1", "I-H1", "I-D1")
            ' The test uses Contains, not Equal, because expected is only a fragment of the page's
            ' HTML. A fragment may be the javascript call with its codes, or the matched word in a
            ' red span: Filter=pain puts "pain" in the span.
            Assert.Contains(expected, app.Ask(client, reqType, query))
        End Using
    End Sub

    ''' <summary>Rows that a look-up's own rule leaves out (inactive, of another kind, department or doctor, already chosen) beside one it keeps.</summary>
    <Theory>
    <InlineData("NS-GetNSWebUserRightList", "sWord=inina", "I-U1", "I-U2")>
    <InlineData("Laundry-HKEmployee", "Filter=ikarl", "I-E1", "I-E2")>
    <InlineData("DS-LoadRefferaldoctorList", "filter=ioutside", "I-R1", "I-R2")>
    <InlineData("EMR-GetSurProcedures", "Word=ibypass&Dept=I-DP1", "I-SR1", "I-SR2")>
    <InlineData("CSSD-GetSterilizedKits", "Filter=kit", "I-K2", "I-K1")>
    <InlineData("MRD-MissingChartReasonList", "Word=lost&ReffId=r1&RSCODEID=r2", "I-RS1", "I-RS2")>
    <InlineData("EMR_AllDocFromSpeciality", "DoCode=I-D1&Word=iheart", "I-D2", "I-D3")>
    <InlineData("EMR-GetGroupwiseProcedures", "sType=L&Word=icardiac", "I-PG1", "I-PG2")>
    <InlineData("EMR-GetToothName", "pdcCode=I-DC1&Word=molar", "I-T1", "I-T2")>
    <InlineData("EMR-GetOrganDetails", "Word=ilungs", "I-PO1", "I-PO2")>
    <InlineData("EMR-GetDentalCategory", "Word=imol", "I-DC1", "I-DC2")>
    <InlineData("DS-TemplateName", "DpCode=I-DP1&Word=icardiac&ActiveOnly=Y", "9901", "9902")>
    <InlineData("EMR-LoadPhysioProcedures", "VisitNo=1&Pt_No=I-P1&DoCode=I-D1&OPIP=IP&Word=therapy", "I-PH1", "I-PH2")>
    <InlineData("LL_GetDepartmentOutlets", "type=N&Filter=iward&senderName=s&SelectedIds=I-O1", "I-O4", "I-O1")>
    Public Sub LookupLeavesOutWhatItsRuleExcludes(ByVal reqType As String, ByVal query As String, ByVal kept As String, ByVal excluded As String)
        Using client = app.SignedInClient("I-U1", "I-H1", "I-D1")
            ' Both assertions below run on this single answer.
            Dim answer As String = app.Ask(client, reqType, query)
            ' Wrapping the code in single quotes matches it only as a whole quoted argument. A
            ' code contained in a longer code does not count.
            Assert.Contains("'" & kept & "'", answer)
            Assert.DoesNotContain("'" & excluded & "'", answer)
        End Using
    End Sub

    ''' <summary>A word that finds nothing: no list, or the page's own "No Data Found" line.</summary>
    <Theory>
    <InlineData("EMR-GetSpeciality", "dpcode=&Word=izzznomatch", "")>
    <InlineData("NS-GetDietGroupList", "searchval=izzznomatch", "<Ul>" & vbLf & "<li><a><span style='color:red'>No Data Found</span></a><li>" & vbLf & "</Ul>" & vbLf)>
    <InlineData("DS-LoadRefferaldoctorList", "filter=izzznomatch", "<Ul>" & vbLf & "<li><span style='color:red'>No Doctors Found</span></li>" & vbLf & "</Ul>" & vbLf)>
    <InlineData("EMR-LoadPhysioProcedures", "VisitNo=1&Pt_No=I-P1&DoCode=I-D1&OPIP=IP&Word=izzznomatch", "<div id='DivWarning' style='color:rgba(255,0,0,0.98);margin-left:2%;' runat='server'>No matching records found...</div>" & vbLf & "</table>" & vbLf)>
    Public Sub SearchWithNoMatchAnswersWhatThePageWritesForIt(ByVal reqType As String, ByVal query As String, ByVal expected As String)
        ' The test uses Equal, so the whole answer counts, vbLf newlines included.
        ' EMR-GetSpeciality is expected to return an empty string rather than a message.
        Using client = app.SignedInClient("I-U1", "I-H1", "I-D1")
            Assert.Equal(expected, app.Ask(client, reqType, query))
        End Using
    End Sub

    ''' <summary>CD-GetProcedureList lists the procedures whose description holds the filter, the filter highlighted.</summary>
    <Fact>
    Public Sub ChargeProcedureListShowsTheMatchingProcedures()
        ' This test inserts its own rows, with only code and description. Both descriptions end in
        ' X-RAY, so only the filter word tells them apart.
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES ('I-CP1', 'ICHEST X-RAY'), ('I-CP2', 'IKNEE X-RAY')")
        Using client = app.SignedInClient("I-U1", "I-H1", "I-D1")
            ' The matched prefix ICHEST is expected in a red span inside a link that calls
            ' InsertProcedure with I-CP1.
            Dim answer As String = app.Ask(client, "CD-GetProcedureList", "Filter=ichest")
            Assert.Contains("<li><a href=""javascript:InsertProcedure('I-CP1', 'ICHEST X-RAY');""><span style='color:red'>ICHEST</span> X-RAY</a></li>", answer)
            Assert.DoesNotContain("I-CP2", answer)
        End Using
    End Sub

    ''' <summary>CSSD-GetKitBatches lists the kit's batches in stock of the session's outlet (set by NS_SetOutLet).</summary>
    <Fact>
    Public Sub KitBatchesOfTheSessionOutlet()
        Using client = app.SignedInClient("I-U1", "I-H1", "I-D1")
            ' Sets the outlet in this client's session. The kit-batch calls below must use the
            ' same client to see I-O1.
            app.Ask(client, "NS_SetOutLet", "Out_Code=I-O1")
            Dim answer As String = app.Ask(client, "CSSD-GetKitBatches", "kit=I-K1&Word=&senderName=s1")
            ' The expiry, stored as an ISO date, is expected day first. The stock of 4 follows,
            ' and senderName s1 is passed through as the last argument.
            Assert.Contains("InsertBatchDetails('IB-100','06/05/2031','4', 's1');"">IB-100(Exp Dt :06/05/2031)(Stock : 4)</a>", answer)
            ' IB-200 is at the same outlet but has a quantity of 0.
            Assert.DoesNotContain("IB-200", answer)
            ' I-K2's only batch, IB-300, is at I-O1 with 2 in stock and marked sterile. The answer
            ' is still expected to say No Data Found.
            Assert.Contains("No Data Found", app.Ask(client, "CSSD-GetKitBatches", "kit=I-K2&Word=&senderName=s1"))
        End Using
    End Sub

End Class
