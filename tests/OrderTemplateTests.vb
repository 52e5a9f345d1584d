Imports System.IO

''' <summary>Orders, favourites and templates: the doctor's look-ups, favourites and templates.</summary>
<Collection("App")>
Public Class OrderTemplateTests

    ''' <summary>
    ''' The one fixture of the xUnit "App" collection. The codes seeded here start with G and the
    ''' doctor's words start with G, keeping these rows apart from other tests' rows.
    ''' </summary>
    Private ReadOnly app As AppFixture

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    ''' <summary>
    ''' Signs in with the codes that the seeded rows use: user G-U1, hospital G-H1 and doctor G-D1.
    ''' </summary>
    Private Function SignIn() As Net.Http.HttpClient
        Return app.SignedInClient("G-U1", "G-H1", "G-D1")
    End Function

    ''' <summary>Each look-up lists the rows that hold the typed word as the call its page script takes.</summary>
    <Theory>
    <InlineData("EMR-LoadRefDoctors", "INSERT INTO REF_HOSPITAL (RH_CODE, RHC_DESC) VALUES ('G-RH2', 'G Lake Hospital'); INSERT INTO REF_DOCTOR (RD_CODE, RDC_NAME, RH_CODE, RDC_DEPARTMENT) VALUES ('G-RD2', 'Gqyanu Das', 'G-RH2', 'Ortho')", "Filter=gqyanu", "InsertRefDoctors('G-RD2','Gqyanu Das','G Lake Hospital','Ortho');")>
    <InlineData("EMR-LoadRequestDoctor", "INSERT INTO REF_HOSPITAL (RH_CODE, RHC_DESC) VALUES ('G-RH4', 'G Lake Hospital'); INSERT INTO REF_DOCTOR (RD_CODE, RDC_NAME, RH_CODE, RDC_DEPARTMENT) VALUES ('G-RD3', 'Gqxmini Roy', 'G-RH4', 'Ent')", "Filter=gqxmini&ReffId=r1&Department=d1&Hospital=h1&DoctorCode=c1", "InsertReqDoctors('G-RD3','Gqxmini Roy','r1','c1','d1','h1','Ent','G Lake Hospital');"">Gqxmini Roy, Ent, G Lake Hospital</a>")>
    <InlineData("EMR-LoadRefHospitals", "INSERT INTO REF_HOSPITAL (RH_CODE, RHC_DESC) VALUES ('G-RH3', 'Gqwharbour Clinic')", "Filter=gqwharb", "InsertRefHospitals('G-RH3','Gqwharbour Clinic');")>
    <InlineData("EMR-CompaintExamItemList", "INSERT INTO EMR_ITEM (EDN_SLNO, EDN_TYPE, EDC_DESC, EDC_CONTROLTYPE, EDC_USERCODE) VALUES (7101000, 3, 'Gqvheadache', 'T', 'G-U1')", "Word=gqvhead&Type=3", "data-controlType='T'><a href=""javascript:InsertComplaint('Gqvheadache','7101000','T');"">")>
    <InlineData("EMR-GetFrequency", "INSERT INTO DOSAGE_FREQUENCY (DS_CODE, DSC_ALIAS, FM_CODE, DSN_QTY) VALUES (97101, 'GQU1-0-1', 'G-FM1', 2)", "Filter=GQU1&MultiDosage=Y", "InsertMultiDosageFrequency('GQU1-0-1','97101');")>
    <InlineData("EMR-FrequencyListIP", "INSERT INTO DOSAGE_FREQUENCY (DS_CODE, DSC_ALIAS, FM_CODE, DSN_DOSAGECOUNT, DSC_FIRSTDOSE, DSN_QTY, DSC_ONETIMEONLY) VALUES (97102, 'GQT1-1-1', 'G-FM2', 3, '08:00', 3, 'N')", "Filter=GQT1&DoCode=G-D1&bFavourite=true&sIndex=4", "InsertFrequency('GQT1-1-1','97102','G-FM2','3','08:00','3.00','4','N');")>
    <InlineData("EMR-GetUOM", "INSERT INTO UNIT (UT_CODE, UTC_DESC, UTN_AUTOCALCULATE) VALUES ('G-UT1', 'GQSTAB', 'Y')", "Filter=gqsta", "InsertUOM('GQSTAB','G-UT1','Y');")>
    <InlineData("EMR-GetFluidTypes", "INSERT INTO FLUID_TYPE (FTN_CODE, FTC_DESC, FTN_RATE) VALUES ('G-FT1', 'GQRSALINE', 100)", "Filter=gqrsal", "InsertFluidType('GQRSALINE','G-FT1','','100.00');")>
    <InlineData("EMR-GetRemarks", "INSERT INTO MEDICINE_REMARKS (RM_CODE, RMC_DESC, RMC_REGDESC) VALUES ('G-RM1', 'GQPAFTER FOOD', 'GQP REGIONAL')", "Filter=gqpafter&PrescRegLang=Y", "InsertRemark('GQP REGIONAL','G-RM1');")>
    <InlineData("EMR_GetDosageDesc", "INSERT INTO FREQUENCY_DOSAGE_DESC (FM_CODE, FSC_DESC) VALUES ('G-FM3', 'GQOTWICE DAILY')", "FMCode=G-FM3&Filter=gqotwice", "InsertDosageDesc('GQOTWICE DAILY','G-FM3');")>
    <InlineData("EMR_GetDosageQty", "INSERT INTO DOSAGE_FREQUENCY (DS_CODE, DSC_ALIAS, FM_CODE, DSN_QTY) VALUES (97103, 'GQN', 'G-FM4', 3.4)", "FrequencyCode=97103", "3")>
    <InlineData("EMR_GetMedicineStatus", "INSERT INTO IP_PRESCRIPTION (IP_NO, IT_CODE, IPC_STATUS) VALUES ('G-IP1', 'G-IT9', 'A'), ('G-IP1', 'G-IT9', 'A'), ('G-IP1', 'G-IT9', 'S')", "IpNo=G-IP1&ItemCode=G-IT9", "2")>
    <InlineData("GetTaxes", "INSERT INTO TAX (TX_CODE, TXC_DESC, TXN_PURPER, TXN_MRPPER, TXC_FREEQTYTAX, TXN_SALPER, TXN_CESSPER) VALUES ('G-TX1', 'GQMVAT', 5, 6, 'N', 7, 1)", "Word=gqmvat&controlId=c1", "InsertTaxes('Gqmvat','G-TX1','gqmvat','5.00','6.00','N','7.00','c1','1.00');")>
    <InlineData("LAB-GetLabOutlets", "INSERT INTO OUTLET (OU_CODE, OUC_DESC, OUC_TYPE, MH_CODE, OUC_HOOUCODE) VALUES ('G-OU1', 'G Main Lab', 'L', 'G-H1', 'GQLLAB1')", "Word=gqllab&Txid=t1", "InserLabOutlet('G Main Lab','G-OU1','GQLLAB1','t1');")>
    <InlineData("CSSD-GetStockableOutlet", "INSERT INTO OUTLET (OU_CODE, OUC_DESC, OUC_TYPE, MH_CODE, OUC_STOCK) VALUES ('G-OU2', 'GQK CSSD', 'S', 'G-H1', 'Y')", "Word=gqk", "InsertToOutlet('G-OU2','GQK CSSD','Y');")>
    <InlineData("CSSD-GetKitNames", "INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, ITN_ORIGINALMRP, ITC_CSSDKIT) VALUES ('G-KIT1', 'GQJ DRESSING KIT', 250, 'Y')", "Word=gqj dress", "InsertMedProduct('GQJ DRESSING KIT','G-KIT1','250.00');")>
    <InlineData("CSSD-GetBatchDetails", "INSERT INTO ITEM_BATCH_STOCK (OU_CODE, IT_CODE, ITC_BATCHNO, ITD_EXPDATE, ITN_QTY, ITC_DOCNO, ITD_DOCDT, ITC_DOCTYPE, ITC_SLNO, STC_BATCHNO) VALUES ('G-OU3', 'G-KIT2', 'GQIB1', '2099-01-31', 4, 'GD1', '2026-01-02', 'ST', '1', 'GSB1'), ('G-OU3', 'G-KIT2', 'GQIB0', '2001-01-31', 9, 'GD0', '2000-01-02', 'ST', '2', 'GSB0')", "MedCode=G-KIT2&OuCode=G-OU3&Word=GQIB", ">GQIB1(Exp Dt :31/01/2099)(Stock : 4.00)(Batch Code : GSB1)</a></li>" & vbLf & "</Ul>")>
    <InlineData("CSSD-GetKitforOutlets", "INSERT INTO OUTLET (OU_CODE, OUC_DESC, MH_CODE) VALUES ('G-OU4', 'G Theatre', 'G-H1'); INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, ITC_CSSDKIT) VALUES ('G-KIT3', 'GQH SUTURE KIT', 'Y'); INSERT INTO ITEM_BATCH_STOCK (OU_CODE, IT_CODE, ITC_BATCHNO, ITN_QTY, ITC_DOCNO, ITD_DOCDT, ITC_DOCTYPE, ITC_SLNO) VALUES ('G-OU4', 'G-KIT3', 'GB7', 2, 'GD7', '2026-01-02', 'ST', '7')", "Outlet=G-OU4&Word=gqh", "InsertKitDetails('G-KIT3','GQH SUTURE KIT','GB7','2.00','GD7','02/01/2026','ST','7','G-OU4');")>
    <InlineData("AV-GetTechnicianList", "INSERT INTO EMPLOYEE (EM_CODE, EMC_NAME, EMC_AVTECH) VALUES ('G-EM1', 'Gqg Anil', 'Y')", "Word=gqg", "InsertTechnician('G-EM1','Gqg Anil');")>
    <InlineData("Bbank_BagTypes", "INSERT INTO BB_BAG_TYPE (BT_CODE, BTC_NAME, MH_CODE) VALUES ('G-BT1', 'GQF Triple Bag', 'G-H1')", "sWord=gqf", "InsertBagTypes('G-BT1','GQF Triple Bag');")>
    <InlineData("NS-GetGenericItems", "INSERT INTO GENERIC (CM_CODE, CMC_DESC) VALUES ('G-CM1', 'GQEPARACETAMOL'); INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, CM_CODE) VALUES ('G-IT1', 'GQE CROCIN', 'G-CM1'); INSERT INTO ITEM_BATCH_STOCK (OU_CODE, IT_CODE, ITN_QTY) VALUES ('G-PH1', 'G-IT1', 5)", "PharmCode=G-PH1&searchval=gqepara", "InsertMedicine('G-CM1','GQEPARACETAMOL');")>
    <InlineData("NS-GetCommonMedicine", "INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE) VALUES ('G-CO1', 'GQD Common Pack', 'C', 'G-H1')", "searchval=gqd", "InsertTemplate('G-CO1','GQD Common Pack');")>
    <InlineData("EMR-GetRadiologyTableTechnisionName", "INSERT INTO RADIOLOGY_RESULT (RR_SLNO, RRC_TECHNAME) VALUES (97101, 'Gqc Suresh'), (97102, 'Gqc Suresh')", "sword=gqc&ctrlId=t1", "<Ul>" & vbLf & "<li><a href=""javascript:InsertTechName('Gqc Suresh','t1');""><span style='color:red'>Gqc</span> Suresh</a></li>" & vbLf & "</Ul>")>
    <InlineData("CD-GetNurseProcedureList", "INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_NURSEPROC) VALUES ('G-PD1', 'GQB WOUND DRESSING', 'Y'), ('G-PD2', 'GQB WOUND SCAN', 'N')", "Word=gqb wound", "<Ul>" & vbLf & "<li><a href='javascript:void(0)' onclick=""javascript:InsertNurseProc('GQB WOUND DRESSING','G-PD1');""><span style='color:red'>GQB WOUND</span> DRESSING</a></li>" & vbLf & "</Ul>")>
    <InlineData("EMR-GetPrescTemplate", "INSERT INTO USERS (US_CODE, USC_NAME) VALUES ('G-U9', 'G Maker'); INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE, DO_CODE, US_CODE) VALUES ('G-CO2', 'GQA Fever Kit', 'P', 'G-H1', 'G-D1', 'G-U9')", "Type=P&DoCode=G-D1&Filter=gqa&Format=LIST", "<input type='hidden' id='hidPrescTempCode' value='G-CO2'>GQA Fever Kit</td><td style='word-wrap:break-word;cursor:pointer;' align='left' class='clsaddpresc'  data-cocode='G-CO2'> G Maker</td>")>
    <InlineData("EMR-LoadPrescTemplate", "INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE, DO_CODE) VALUES ('G-CO3', 'GPZ Cold Kit', 'P', 'G-H1', 'G-D1')", "Type=P&DoCode=G-D1&Filter=gpz", "<li class='Item' data-slno=0 data-value='G-CO3' data-desc='G-CO3' data-fav='0'><a>GPZ Cold Kit</a></li>")>
    <InlineData("EMR-GetPrescriptionTemplate", "INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE, DO_CODE) VALUES ('G-CO4', 'GPY Pain Kit', 'Y', 'G-H1', 'G-D1')", "Type=Y&DoCode=G-D1", "<ul> <li class='Item' data-slno='1' data-value='G-CO4'  data-fav='0' title='GPY Pain Kit' onclick='InsertTemplate(this);'>GPY Pain Kit </li></ul>")>
    <InlineData("EMR-LoadSpecialcareTemplate", "INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE, DO_CODE) VALUES ('G-CO5', 'GPX Wound Care', 'S', 'G-H1', 'G-D1')", "DoCode=G-D1", "data-value='G-CO5' data-desc='G-CO5' data-fav='0'><a>GPX Wound Care</a></li>")>
    <InlineData("EMR_getActiveDocList", "INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC) VALUES ('G-DP1', 'G Cardiology'); INSERT INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('G-SP1', 'G Cardiologist', 'G-DP1'); INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('G-D2', 'GPW MEERA', 'G-SP1')", "Word=gpw&dpcode=G-DP1&ctrlId=x", "InsertDoctor('GPW MEERA','x','G-D2');")>
    <InlineData("BB-GetBagNumberList", "INSERT INTO PATIENT (PT_NO, PTC_PTNAME) VALUES ('G-P1', 'G Asha'); INSERT INTO BB_DONOR (DNC_CODE, DNC_NAME) VALUES ('G-DN1', 'G Donor'); INSERT INTO BB_COMPONENT_STOCK (BCSD_FINALBAGNO, MH_CODE, BCSD_BLOODVOLUME, BBBD_DONORID, PT_NO, IP_NO, BCSD_ASSIGNEDREQ) VALUES ('GPVBAG1', 'G-H1', 350, 'G-DN1', 'G-P1', 'G-IP1', 'G-BR1'), ('GPVBAG2', 'G-H1', 300, 'G-DN1', 'G-P0', 'G-IP0', 'G-BR0')", "Word=GPVBAG&module=NS&Pt_No=G-P1", "<Ul>" & vbLf & "<li><a href=""javascript:void(0);"" onclick=""javascript:InsertBagDetails('GPVBAG1','G-DN1','G Donor','G-P1','G Asha','G-BR1','G-IP1');"">GPVBAG1(Volume : 350.00ml)</a></li>" & vbLf & "</Ul>")>
    <InlineData("Get-Discharge-Details", "INSERT INTO DISCHARGE_REQUEST (IP_NO, DISCH_REASON, REQ_DATE, DISCHARGE_DATE) VALUES ('G-IP2', 'E', '2026-02-01 15:30:00', '2026-02-02')", "ipno=G-IP2", "<b>Requested on: </b>01/02/2026 03:30 PM<br /><b>Requested discharge on: </b>02/02/2026<br /><b>Discharge reason: </b>Expired ")>
    <InlineData("GetPatient-Infectious-Disease", "INSERT INTO INFECTIOUS_DISEASE (DS_CODE, DSC_DESC, DSC_TYPE) VALUES ('G-DS1', 'G Tuberculosis', 'CN'); INSERT INTO PATIENT_INFECTION (PT_NO, DS_CODE, PTD_STARTDATE, PTD_RELEASEDATE, PTC_REMARKS) VALUES ('G-P2', 'G-DS1', '2026-01-05', NULL, 'G isolate')", "PtNo=G-P2", "Diseases (Patient ID: G-P2)</h4>")>
    <InlineData("GetPatient-Infectious-Disease", "INSERT INTO INFECTIOUS_DISEASE (DS_CODE, DSC_DESC, DSC_TYPE) VALUES ('G-DS2', 'G Flu', 'VL'); INSERT INTO PATIENT_INFECTION (PT_NO, DS_CODE, PTD_STARTDATE, PTD_RELEASEDATE, PTC_REMARKS) VALUES ('G-P3', 'G-DS2', '2026-01-05', '2026-01-09', 'G rest')", "PtNo=G-P3", "<td style='width:1px'>1</td><td><span style='white-space: pre-wrap;' >G Flu</span><img id='imgalert' class='Vulnerable' title='Vulnerable' src='../img/Diseases.png' alt='alert img' style='float:right'> </td><td>05/01/2026</td><td>09/01/2026</td><td style='white-space:pre-wrap;word-break: break-word;'>G rest</td>")>
    <InlineData("GetPatient-Appoint-Notes", "INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_PTNO, APBK_APPREMARKS) VALUES (97101, 'G-H1', 'G-D1', '2026-04-01', 'G-P4', 'G Bring old reports')", "PtNo=G-P4&bkslno=0&VisitDate=01/04/2026", "Patient ID: G-P4</h4>")>
    <InlineData("GetPatient-Appoint-Notes", "INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_PTNO, APBK_APPREMARKS) VALUES (97102, 'G-H1', 'G-D1', '2026-04-02', 'G-P5', 'G Fasting')", "PtNo=G-P5&bkslno=97102", "<tr><td style='white-space:normal;'><span >G Fasting</span></td></tr>")>
    <InlineData("GetPatient-Cancelled-Appoint-Notes", "INSERT INTO USERS (US_CODE, USC_NAME) VALUES ('G-U2', 'G Front Desk'), ('G-U3', 'G Supervisor'); INSERT INTO APPOINTMENT (APBK_SLNO, APBK_LOCALHOSPITALCODE, APBK_DOCTORCODE, APBK_APPDATE, APBK_PTNO, APBK_APPCANCEL, APBK_APPCANCELREMARK, APBK_USERCODE, APBK_APPCREATEDON, APBK_CANCELLEDBY, APBK_CANCELLEDDATE) VALUES (97103, 'G-H1', 'G-D1', '2026-04-02', 'G-P6', 'Y', 'G Travelling', 'G-U2', '2026-03-20 11:00:00', 'G-U3', '2026-03-25 16:45:00')", "ApBkSlNo=97103", "Booked By </th><td style='white-space:normal;'><span >G Front Desk</span></td></tr> <tr><th style='width:1px'>Booked Time </th><td style='white-space:normal;'><span >20/03/2026 11:00 AM</span></td></tr> <tr><th style='width:1px'>Cancelled By </th><td style='white-space:normal;'><span >G Supervisor</span></td></tr> <tr><th style='width:1px'>Cancelled Time</th><td style='white-space:normal;'><span >25/03/2026 04:45 PM</span></td></tr> <tr><th style='width:1px'>Reason </th><td style='white-space:normal;'><span >G Travelling</span>")>
    <InlineData("Get-Reference-Details", "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('G-D3', 'G NAIR', 'G-SP2'); INSERT INTO SPECIALITY (SP_CODE, SPC_DESC) VALUES ('G-SP2', 'G Surgeon'); INSERT INTO MULTI_HOSPITAL (MH_CODE, MHC_NAME) VALUES ('G-H2', 'G North Clinic'); INSERT INTO DOCTOR_REFERENCE (PT_NO, VISIT_NO, DO_CODE, REF_DOCODE, MH_CODE, REF_DATE) VALUES ('G-P7', 'G-V1', 'G-D3', 'G-D1', 'G-H2', '2026-03-01 09:15:00')", "PtNo=G-P7&VisitNo=G-V1", "Reference from Dr. G NAIR ,G Surgeon<br />G North Clinic<br />Referred on 01/03/2026 09:15 AM")>
    <InlineData("Allergy", "INSERT INTO GENERIC (CM_CODE, CMC_DESC) VALUES ('G-CM2', 'GPUIBUPROFEN')", "Word=gpuibu&TextObj=rptAllergy_txtGeneric", "InsertWord('GPUIBUPROFEN','G-CM2','','','rptAllergy_txtGeneric');")>
    <InlineData("Allergy", "INSERT INTO GENERIC (CM_CODE, CMC_DESC) VALUES ('G-CM7', 'GPT IBU'); INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, CM_CODE, ITC_MEDICINE) VALUES ('G-IT2', 'GPT BRUFEN', 'G-CM7', 'Y')", "Word=gpt&TextObj=rptAllergy_txtBrand&GenericCode=G-CM7", "InsertWord('GPT IBU','G-CM7','GPT BRUFEN','G-IT2','rptAllergy_txtBrand');")>
    <InlineData("Al_GetExternalMedicine", "INSERT INTO EXTERNAL_MEDICINE (EM_CODE, EMC_DESC, EMC_GEN_CODE, EMC_GENERICNAME, EMC_STRENGTH) VALUES ('G-EX1', 'GPS DOLO', 'G-CM3', 'GPS PARA', '650MG')", "Word=gps&TextObj=rptAllergy_txtBrand&DoCode=G-D1", "InsertWord('GPS PARA','G-CM3','GPS DOLO','G-EX1','rptAllergy_txtBrand');")>
    <InlineData("EMR-GetExternalMedicine", "INSERT INTO EXTERNAL_MEDICINE (EM_CODE, EMC_DESC, EMC_GEN_CODE, EMC_GENERICNAME, EMC_STRENGTH) VALUES ('G-EX2', 'GPR CALPOL', 'G-CM4', 'GPR PARA', '500MG')", "DoCode=G-D1&Favourite=true&Filter=gpr&Mode=BRAND&AnyWhereSearch=false&GenericCode=&Pt_no=G-P1", "InsertMedicine('G-CM4','GPR PARA','G-EX2','GPR CALPOL','BRAND','500MG','','','','','0','','','','','','');")>
    <InlineData("EMR-GetDiagnosisList", "INSERT INTO ICD (IC_CODE, ICC_VERSION, ICC_DESC, IT_CODE, ICC_EXCLUDED) VALUES ('GQ01.1', '10', 'GPQ Typhoid', 'T1', 'Y')", "DoCode=G-D1&Favourite=false&Filter=GQ01&Mode=ICDCODE&PtNo=&VisitNo=&OPIP=O", "InsertDiagnosis('GQ01.1','GPQ Typhoid','10','ICDCODE','T1');""><span style='color:red'>GQ01</span>.1       GPQ Typhoid<img src='../img/minus.png'")>
    <InlineData("NS-LoadDiagnosisList", "INSERT INTO ICD (IC_CODE, ICC_VERSION, ICC_DESC) VALUES ('GQ02.1', '10', 'GPP Cholera')", "DoCode=G-D1&Favourite=false&Word=gpp", "<tr class='trclass'><td>GPP Cholera</td>")>
    <InlineData("EMR-PatientEducation", "INSERT INTO PAT_EDU_DOC (PE_SLNO, DO_CODE, PEC_SUBJECT, PEC_DESC, PEN_SHARETYPE, PED_DATE) VALUES (97101, 'G-D1', 'GPO Diabetes diet', 'G Eat less sugar', 0, '2026-01-10'); INSERT INTO PAT_EDU_FILE (PEF_SLNO, PE_SLNO, PEN_FILETYPE, PEC_FILETYPE, PEC_DOCTYPE, PEC_FILENAME, PEC_EMBEDLINK, PEC_FILEDESC) VALUES (97101, 97101, 1, 'PDF', 'File', 'gdiet.pdf', NULL, 'G Diet chart')", "DoCode=G-D1&ShareType=0&FileType=0&Filter=gpo", "<h1>GPO Diabetes diet</h1>")>
    Public Sub LookupListsTheMatchingRows(ByVal reqType As String, ByVal insertSql As String, ByVal query As String, ByVal expected As String)
        ' One call may carry several statements separated by semicolons. The expected text is
        ' matched as a part of the answer. For example, the nurse procedure case expects a whole
        ' list holding only G-PD1, so the procedure marked PDC_NURSEPROC 'N' is left out. The
        ' technician case expects one entry for two result rows with the same name. The bag case
        ' lists only the bag of patient G-P1.
        app.Sql(insertSql)
        Using client = SignIn()
            ' The request type picks the look-up, and the query carries its filter word and any
            ' values echoed back into the script call. One example is controlId c1 in the tax
            ' case.
            Dim answer As String = app.Ask(client, reqType, query)
            Assert.Contains(expected, answer)
        End Using
    End Sub

    <Fact>
    Public Sub FavouriteIsAddedThenRemoved()
        ' The item belongs to G-U2, not to the signed-in G-U1. That is why its favourite row never
        ' shows the delete control.
        app.Sql("INSERT INTO EMR_ITEM (EDN_SLNO, EDN_TYPE, EDC_DESC, EDC_USERCODE) VALUES (7201000, 11, 'Gfav Cough', 'G-U2')")
        Using client = SignIn()
            ' "1" reports the favourite row as added. Order 3 comes back as value='3' in the list.
            Assert.Equal("1", app.Ask(client, "EMR-AddToFav", "DoCode=G-D1&SlNo=7201000&Order=3"))
            Dim answer As String = app.Ask(client, "EMR-LoadFav", "EmrType=11&Filter=gfav")
            Assert.Contains("data-slno='7201000' data-docode='G-D1' data-fav='1'", answer)
            Assert.Contains("value='3'", answer)
            ' After removal the item is still listed, with data-fav 0.
            Assert.Equal("1", app.Ask(client, "EMR-RemoveFav", "DoCode=G-D1&SlNo=7201000"))
            answer = app.Ask(client, "EMR-LoadFav", "EmrType=11&Filter=gfav")
            Assert.Contains("data-slno='7201000' data-docode='G-D1' data-fav='0'", answer)
            Assert.DoesNotContain("ClsDeletItem", answer)
        End Using
    End Sub

    <Fact>
    Public Sub ItemOrderIsSavedAndReadBack()
        ' The item is created by G-U1 and is already a favourite of G-D1 with order 1, so there is
        ' a row to update.
        app.Sql("INSERT INTO EMR_ITEM (EDN_SLNO, EDN_TYPE, EDC_DESC, EDC_USERCODE) VALUES (7202000, 12, 'Gord Pain', 'G-U1'); INSERT INTO EMR_ITEM_FAV (DO_CODE, EDN_SLNO, EDN_ORDER) VALUES ('G-D1', 7202000, 1)")
        Using client = SignIn()
            ' The order goes from 1 to 7, and the list then shows 7 in its order box.
            Assert.Equal("1", app.Ask(client, "EMR-SaveItemOrder", "DoCode=G-D1&SlNo=7202000&EmrType=12&Order=7"))
            Dim answer As String = app.Ask(client, "EMR-LoadFav", "EmrType=12&Filter=gord&Type=10&PrevHisLd=Y")
            Assert.Contains("title='Order' style='width:15px;' maxlength='5' value='7' />", answer)
            ' The delete control shows because the signed-in user created this item, unlike the
            ' item of the favourite test.
            Assert.Contains("class='ClsDeletItem'", answer)
            ' G-D9 has no favourite row for this item, so nothing is saved and the answer is "0".
            Assert.Equal("0", app.Ask(client, "EMR-SaveItemOrder", "DoCode=G-D9&SlNo=7202000&EmrType=12&Order=7"))
        End Using
    End Sub

    <Fact>
    Public Sub AddedItemIsListedAndOnlyItsCreatorDeletesIt()
        app.Sql("INSERT INTO EMR_ITEM (EDN_SLNO, EDN_TYPE, EDC_DESC, EDC_USERCODE) VALUES (7203000, 13, 'Gdel Other', 'G-U2')")
        Using client = SignIn()
            ' The new item is stored for the signed-in user. %20 decodes to a space, so it is
            ' listed as 'Gdel Mine'.
            Assert.Equal("1", app.Ask(client, "EMR-AddItem", "EmrType=13&Item=Gdel%20Mine"))
            Assert.Contains("InsertComplaint('Gdel Mine',", app.Ask(client, "EMR-CompaintExamItemList", "Word=gdel&Type=13"))
            ' G-U1 did not create item 7203000, so its delete answers "0" and the item stays
            ' listed.
            Assert.Equal("0", app.Ask(client, "EMR-DeletefavItem", "DoCode=G-D1&SlNo=7203000"))
            Assert.Contains("Gdel Other", app.Ask(client, "EMR-CompaintExamItemList", "Word=gdel&Type=13"))
        End Using
        Using client = app.SignedInClient("G-U2", "G-H1", "G-D1")
            ' The creator, G-U2, can delete the item. The answer is "1" and the item leaves the
            ' list.
            Assert.Equal("1", app.Ask(client, "EMR-DeletefavItem", "DoCode=G-D1&SlNo=7203000"))
            Assert.DoesNotContain("Gdel Other", app.Ask(client, "EMR-CompaintExamItemList", "Word=gdel&Type=13"))
        End Using
    End Sub

    <Fact>
    Public Sub PreviousAndMandatoryComplaintSettingsAreSavedAndRead()
        app.Sql("INSERT INTO EMR_ITEM (EDN_SLNO, EDN_TYPE, EDC_DESC) VALUES (7204000, 14, 'Gprv Fever'); INSERT INTO EMR_ITEM_FAV (DO_CODE, EDN_SLNO) VALUES ('G-D1', 7204000)")
        Using client = SignIn()
            ' The answer pairs two flags: the previous-complaints flag, then the mandatory flag.
            ' Both start as N for a new favourite row.
            Assert.Equal("N,N", app.Ask(client, "EMR_CheckPrvComplaints", "DoCode=G-D1&SlNo=7204000"))
            Assert.Equal("1", app.Ask(client, "EMR_CheckPrvComplaintsNeeded", "DoCode=G-D1&SlNo=7204000&Checked=Y"))
            Assert.Equal("1", app.Ask(client, "EMR_CheckComplaintsMandatoryNeeded", "DoCode=G-D1&SlNo=7204000&Checked=N"))
            ' Each setting call changed only its own flag, giving Y,N.
            Assert.Equal("Y,N", app.Ask(client, "EMR_CheckPrvComplaints", "DoCode=G-D1&SlNo=7204000"))
            ' G-D8 has no favourite row for this item, so nothing is set.
            Assert.Equal("0", app.Ask(client, "EMR_CheckPrvComplaintsNeeded", "DoCode=G-D8&SlNo=7204000&Checked=Y"))
        End Using
    End Sub

    <Fact>
    Public Sub DiagnosisFavouriteIsAddedThenRemoved()
        app.Sql("INSERT INTO ICD (IC_CODE, ICC_VERSION, ICC_DESC) VALUES ('GQ03.1', '10', 'Gdfav Malaria')")
        Using client = SignIn()
            ' With Favourite=true only favourite diagnoses match, so the answer is empty before
            ' the diagnosis is added.
            Assert.Equal("", app.Ask(client, "EMR-GetDiagnosisList", "DoCode=G-D1&Favourite=true&Filter=gdfav&Mode=DESC"))
            ' Mode=0 adds the favourite and Mode=1 removes it.
            Assert.Equal("1", app.Ask(client, "EMR-DiagFav", "IcdCode=GQ03.1&DoCode=G-D1&Version=10&Mode=0"))
            ' The fifth argument is empty because this ICD row has no IT_CODE, unlike 'T1' in the
            ' look-up case.
            Assert.Contains("InsertDiagnosis('GQ03.1','Gdfav Malaria','10','DESC','');", app.Ask(client, "EMR-GetDiagnosisList", "DoCode=G-D1&Favourite=true&Filter=gdfav&Mode=DESC"))
            Assert.Equal("1", app.Ask(client, "EMR-DiagFav", "IcdCode=GQ03.1&DoCode=G-D1&Version=10&Mode=1"))
            Assert.Equal("", app.Ask(client, "EMR-GetDiagnosisList", "DoCode=G-D1&Favourite=true&Filter=gdfav&Mode=DESC"))
        End Using
    End Sub

    <Fact>
    Public Sub FavouriteInvestigationShowsThePatientsResults()
        ' The lab result row names doctor G-D1, while the favourite is made for G-D4.
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_ALIAS) VALUES ('G-PD3', 'G HAEMOGLOBIN', 'GHB'); INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, TSC_RESULT) VALUES ('G-LR1', 1, 'G-P8', 'G-D1', '2026-03-04 10:00:00', 'G-PD3', '13.5')")
        Using client = SignIn()
            ' G-D4 has no favourite investigations yet, so there is no table.
            Assert.Equal("", app.Ask(client, "EMR_GetFavouriteProcResult", "Ptno=G-P8&DoCode=G-D4"))
            Assert.Equal("1", app.Ask(client, "EMR-InvFav", "PdCode=G-PD3&DoCode=G-D4&Mode=0&ConsultType=O&CoCode="))
            ' The result shows for G-D4 although its row names G-D1, so results are picked by the
            ' patient and the favourite procedure.
            Dim answer As String = app.Ask(client, "EMR_GetFavouriteProcResult", "Ptno=G-P8&DoCode=G-D4")
            ' The column header uses the procedure's PDC_ALIAS, not its description.
            Assert.Contains("<th>GHB</th>", answer)
            Assert.Contains("<td>04/03/2026 10:00:00 AM</td>" & vbLf & "<td class='Procedure'>13.5", answer)
        End Using
    End Sub

    ''' <summary>With a controlId the look-ups hand it to the script; without one they leave it out.</summary>
    <Fact>
    Public Sub LookupWithAndWithoutControlId()
        app.Sql("INSERT INTO MEDICINE_ROUTE (MR_CODE, MR_DESC) VALUES ('G-MR1', 'GCTLORAL')")
        Using client = SignIn()
            ' The control id is passed on as a third argument of the script call.
            Assert.Contains("InsertRoute('GCTLORAL','G-MR1','txtRoute1');", app.Ask(client, "EMR-GetRoute", "Filter=gctl&controlId=txtRoute1"))
            ' Without controlId the call has two arguments.
            Assert.Contains("InsertRoute('GCTLORAL','G-MR1');", app.Ask(client, "EMR-GetRoute", "Filter=gctl"))
        End Using
    End Sub

    ''' <summary>A medicine comes with the doctor's default dosage and the pharmacy's stock; favourites only when asked.</summary>
    <Fact>
    Public Sub MedicineListCarriesTheFavouriteDosageAndStock()
        ' Only G-IT5 has a MEDICINE_FAV row for G-D5, which supplies the default frequency,
        ' period, dosage and remark. Only G-IT5 has stock, 40, in pharmacy G-PH5.
        app.Sql("INSERT INTO GENERIC (CM_CODE, CMC_DESC, CMC_DOUBLEVERIFICATION) VALUES ('G-CM5', 'GMED PARA', 'Y'); " &
                "INSERT INTO UNIT (UT_CODE, UTC_DESC) VALUES ('G-UT5', 'GTAB'); INSERT INTO MEDICINE_ROUTE (MR_CODE, MR_DESC) VALUES ('G-MR5', 'GORAL'); " &
                "INSERT INTO MEDICINE_REMARKS (RM_CODE, RMC_DESC) VALUES ('G-RM5', 'GAFTER FOOD'); " &
                "INSERT INTO DOSAGE_FREQUENCY (DS_CODE, DSC_ALIAS, FM_CODE, DSC_FIRSTDOSE) VALUES (97105, 'G1-0-1', 'G-FM5', '08:00'); " &
                "INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, CM_CODE, ITC_STRENGTH, ITN_ORIGINALMRP, ITC_MEDICINE, UT_CODE, MR_CODE) VALUES ('G-IT5', 'GMED CROCIN', 'G-CM5', '500MG', 12.5, 'Y', 'G-UT5', 'G-MR5'), ('G-IT6', 'GMED DOLO', 'G-CM5', '650MG', 20, 'Y', 'G-UT5', 'G-MR5'); " &
                "INSERT INTO MEDICINE_FAV (DO_CODE, IT_CODE, MFN_ORDER, DS_CODE, PERIODTYPE, PERIOD, DOSAGE, RM_CODE) VALUES ('G-D5', 'G-IT5', 1, 97105, 'D', 5, 1, 'G-RM5'); " &
                "INSERT INTO ITEM_BATCH_STOCK (OU_CODE, IT_CODE, ITN_QTY) VALUES ('G-PH5', 'G-IT5', 40)")
        Using client = SignIn()
            ' With Favourite=false only G-IT5, the doctor's favourite, comes back. The next call,
            ' with Favourite=true, adds G-IT6.
            Dim answer As String = app.Ask(client, "EMR-GetMedicine", "DoCode=G-D5&Favourite=false&Filter=gmed&Mode=BRAND&PharmacyCode=G-PH5&Pt_No=G-P1")
            ' The favourite's values appear in turn: frequency 97105 and its alias, period type D,
            ' a period of 5 printed as 5.00, and the MRP 12.5 as stored. Next come dosage 1, the
            ' remark text, unit, route, frequency code and remark code. The first dose, 08:00,
            ' comes last.
            Assert.Contains("InsertMedicine('G-CM5','GMED PARA','G-IT5','GMED CROCIN','BRAND','500MG','97105','G1-0-1','D','5.00','12.5','1','GAFTER FOOD','G-UT5','GTAB','G-MR5','GORAL','','G-FM5','1','G-RM5','N','','Y','N','','08:00');", answer)
            ' The typed word is wrapped in a red span, and the stock of G-PH5 follows in grey with
            ' two decimals.
            Assert.Contains("<span style='color:red'>GMED</span> CROCIN <span style='color:gray'>( Stock: 40.00 )</span>&nbsp<span class='Legend LGShadow Priority'", answer)
            Assert.DoesNotContain("GMED DOLO", answer)
            answer = app.Ask(client, "EMR-GetMedicine", "DoCode=G-D5&Favourite=true&Filter=gmed&Mode=BRAND&PharmacyCode=G-PH5&Pt_No=G-P1")
            Assert.Contains("'G-IT6','GMED DOLO'", answer)
            ' G-IT6 has no batch in G-PH5, so it is marked (No Stock).
            Assert.Contains("DOLO <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>", answer)
            ' In GENERIC mode the call carries only the generic code, the generic name and the
            ' mode, with both brand fields empty.
            Assert.Contains("InsertMedicine('G-CM5','GMED PARA','','','GENERIC');", app.Ask(client, "EMR-GetMedicine", "DoCode=G-D5&Favourite=false&Filter=gmed&Mode=GENERIC"))
            ' With no pharmacy code the script call is shorter. The favourite brand still comes
            ' before the other one.
            answer = app.Ask(client, "EMR-GetAlltemplateMedicine", "DoCode=G-D5&Favourite=true&Filter=gmed&Mode=BRAND&PharmacyCode=")
            Assert.Contains("InsertMedicine('G-CM5','GMED PARA','G-IT5','GMED CROCIN','BRAND','500MG','97105','G1-0-1','D','5.00','12.5','1','GAFTER FOOD','G-UT5','GTAB','G-MR5','GORAL','','G-FM5','1','G-RM5','N','');", answer)
            Assert.True(answer.IndexOf("GMED CROCIN") < answer.IndexOf("GMED DOLO"))
        End Using
        ' With the stores' stock shown, a medicine without it, after one with it, has no stock.
        app.Sql("INSERT INTO DOCTOR_SETTINGS (DO_CODE, ShowStoreStock) VALUES ('G-D9', 1); INSERT INTO OUTLET (OU_CODE, OUC_DESC, OUC_TYPE) VALUES ('G-ST9', 'G Store', 'S'); " &
                "INSERT INTO ITEM_BATCH_STOCK (OU_CODE, IT_CODE, ITN_QTY) VALUES ('G-ST9', 'G-IT5', 7)")
        Using client = app.SignedInClient("G-U1", "G-H1", "G-D9")
            Dim answer As String = app.Ask(client, "EMR-GetAlltemplateMedicine", "DoCode=G-D5&Favourite=true&Filter=gmed&Mode=BRAND&PharmacyCode=G-PH5")
            ' The store quantity, 7 from outlet G-ST9 of type S, prints with no decimals. The
            ' pharmacy stock prints as 40.00.
            Assert.Contains("CROCIN <span style='color:gray'>( Stock: 40.00 )</span> <span style='color:gray'>( Store Stock: 7 )</span></a>", answer)
            Assert.Contains("DOLO <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span></a>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub TemplateMedicinesComeWithTheTemplatesDosage()
        ' The template holds only G-IT7, with no frequency and no remark. Both show as empty
        ' arguments, next to period 7.00, MRP 8 and dosage 2.
        app.Sql("INSERT INTO GENERIC (CM_CODE, CMC_DESC) VALUES ('G-CM6', 'GTPL AMOX'); " &
                "INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, CM_CODE, ITC_STRENGTH, ITN_ORIGINALMRP, ITC_MEDICINE) VALUES ('G-IT7', 'GTPL MOX', 'G-CM6', '250MG', 8, 'Y'), ('G-IT8', 'GTPL NOTIN', 'G-CM6', '1G', 9, 'Y'); " &
                "INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE) VALUES ('G-CO7', 'G Antibiotic', 'P', 'G-H1'); " &
                "INSERT INTO ORDER_TEMPLATE_ITEM (CO_CODE, IT_CODE, DS_CODE, PERIODTYPE, PERIOD, DOSAGE, RM_CODE) VALUES ('G-CO7', 'G-IT7', NULL, 'D', 7, 2, NULL)")
        Using client = SignIn()
            Dim answer As String = app.Ask(client, "EMR_GetTemplateMedicines", "TempCode=G-CO7&DoCode=G-D1&sWord=gtpl&Mode=BRAND&PharmacyCode=&Pt_no=G-P1")
            Assert.Contains("InsertMedicine('G-CM6','GTPL AMOX','G-IT7','GTPL MOX','BRAND','250MG','','','D','7.00','8','2','','','','','','','');""><span style='color:red'>GTPL</span> MOX</a></li>", answer)
            ' G-IT8 matches the word gtpl but is not in the template, so it is left out.
            Assert.DoesNotContain("NOTIN", answer)
            Assert.Contains("InsertMedicine('G-CM6','GTPL AMOX','','','GENERIC');", app.Ask(client, "EMR_GetTemplateMedicines", "TempCode=G-CO7&DoCode=G-D1&Mode=GENERIC&Pt_no=G-P1"))
            ' Template code G-CO0 has no items, and an empty template code gives the same message.
            Assert.Contains("No medicines found for the selected template", app.Ask(client, "EMR_GetTemplateMedicines", "TempCode=G-CO0&DoCode=G-D1&Mode=GENERIC&Pt_no=G-P1"))
            Assert.Contains("No medicines found for the selected template", app.Ask(client, "EMR_GetTemplateMedicines", "TempCode=&DoCode=G-D1&Mode=BRAND&Pt_no=G-P1"))
        End Using
    End Sub

    ''' <summary>Investigation templates: the doctor's own, or every doctor's with ShowAll.</summary>
    <Fact>
    Public Sub InvestigationTemplatesOfTheDoctorOrAll()
        ' The investigation template belongs to G-D6 only.
        app.Sql("INSERT INTO ORDER_TEMPLATE (CO_CODE, COC_DESC, COC_TYPE, MH_CODE, DO_CODE) VALUES ('G-CO8', 'G Lipid Panel', 'I', 'G-H1', 'G-D6')")
        Using client = SignIn()
            ' G-D7 owns no template. The answer is exactly the red message followed by a newline.
            Assert.Equal("<span style='color:rgb(236, 48, 48);'>Templates not found!..</span>" & vbLf, app.Ask(client, "EMR-LoadInvgstTemplate", "DoCode=G-D7"))
            Assert.Contains("data-value='G-CO8'", app.Ask(client, "EMR-LoadInvgstTemplate", "DoCode=G-D6"))
            ' ShowAll=true lists other doctors' templates too.
            Assert.Contains("data-value='G-CO8'", app.Ask(client, "EMR-LoadInvgstTemplate", "DoCode=G-D7&ShowAll=true"))
        End Using
    End Sub

    ''' <summary>Referral doctors: the next consulting day when the asked day is a non-consulting one.</summary>
    <Fact>
    Public Sub ReferralDoctorListNamesTheNextConsultingDay()
        ' G-D10 does not consult on SUN, and G-D11 has no non-consulting day.
        app.Sql("INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC) VALUES ('G-DP3', 'G Neurology'); INSERT INTO SPECIALITY (SP_CODE, DP_CODE) VALUES ('G-SP3', 'G-DP3'); " &
                "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('G-D10', 'GREF ONE', 'G-SP3'), ('G-D11', 'GREF TWO', 'G-SP3'); " &
                "INSERT INTO VW_DOCTOR (DO_CODE, MH_CODE, DOC_NONCON) VALUES ('G-D10', 'G-H3', 'SUN'), ('G-D11', 'G-H3', '')")
        Using client = SignIn()
            ' The requested day is a Sunday. With CheckConsultday=Y, G-D10's entry carries the
            ' following day as its next consult date, and G-D11's date stays empty.
            Dim answer As String = app.Ask(client, "EMR_getActiveDocListRefReq", "Word=gref&MhCode=G-H3&reqdate=14/12/2025&CheckConsultday=Y")
            Assert.Contains("InsertDoctor('GREF ONE','G-D10','15/12/2025');"">", answer)
            Assert.Contains("[G Neurology]</span><span style='color:red;'>Next Consult date : 15/12/2025</span>", answer)
            Assert.Contains("InsertDoctor('GREF TWO','G-D11','');", answer)
        End Using
    End Sub

    ''' <summary>The dialysis menu lists the entries of the OP or IP dialysis menu that the user may open.</summary>
    <Fact>
    Public Sub DialysisMenuListsTheUsersEntries()
        ' Both entries, one for OP and one for IP, are granted to G-U1 at G-H1, so only PatType
        ' decides which one is listed.
        app.Sql("INSERT INTO MENU (MENU_ID, CMENU_UNIQUEID, CMENU_MODULE, CMENU_TYPE, MENUGROUPID, MENUNAME, MENUURL) VALUES (97101, 'DIALYSISOP', 'NS', 'E', 1, 'G Dialysis Chart', 'Dialysis/Chart.aspx'), (97102, 'DIALYSISIP', 'NS', 'E', 1, 'G IP Dialysis', 'Dialysis/Ip.aspx'); " &
                "INSERT INTO USER_MENU (US_CODE, MH_CODE, MENU_ID) VALUES ('G-U1', 'G-H1', 97101), ('G-U1', 'G-H1', 97102)")
        Using client = SignIn()
            Dim answer As String = app.Ask(client, "CR-LoadDialysisMenu", "PatType=OP&pt_no=G-P1&DoCode=G-D1&VisitNo=V9")
            ' The URL is built from the menu's MENUURL and the query's values. Visit date, CvSlno
            ' and TrSlno are empty, EntryType repeats PatType, MenuId is the menu row's id, and &
            ' is encoded as &amp;.
            Assert.Contains("<div id='97101' data-url='Dialysis/Chart.aspx?Pt_No=G-P1&amp;DoCode=G-D1&amp;VisitDate=&amp;VisitNo=V9&amp;OPIP=OP&amp;EntryType=OP&amp;CvSlno=&amp;TrSlno=&amp;MenuId=97101' class='SMenu '>G Dialysis Chart</div>", answer)
            Assert.DoesNotContain("G IP Dialysis", answer)
        End Using
    End Sub

    ''' <summary>The licence stand-in refuses, and the page shows its refusal.</summary>
    <Fact>
    Public Sub AlertNotificationShowsTheLicenceRefusal()
        Using client = SignIn()
            ' The JSON answer is compared whole, so its field order and MsgIgnorable as the text
            ' "False" are part of what is checked.
            Assert.Equal("{""Message"":""No valid licence was found for this installation."",""MsgType"":""error"",""MsgIgnorable"":""False""}", app.Ask(client, "GetAlertNotification", "ModuleCode=EMR&UserCode=G-U1"))
        End Using
    End Sub

    ''' <summary>A patient's file is deleted from the FTP file store that his row names, then its row.</summary>
    <Fact>
    Public Sub PatientFileIsDeletedFromTheFtpStore()
        ' The path row stores the FTP URL of gstore. The file sits under App_Data/PatientFiles
        ' below it, so that folder is joined onto the stored path.
        Dim folder As String = Path.Combine(app.FtpRoot, "gstore", "App_Data", "PatientFiles")
        Directory.CreateDirectory(folder)
        ' A second file of the same patient shows that only the named file is removed.
        File.WriteAllText(Path.Combine(folder, "g-scan.pdf"), "scan")
        File.WriteAllText(Path.Combine(folder, "g-keep.pdf"), "keep")
        ' The fixture's FTP URL and credentials are bound to @p0 to @p2, so the FTP path row
        ' reaches the fixture's FTP store.
        app.Sql("INSERT INTO SCANNED_FILE_PATH (PT_NO, SFN_PATHID, SFC_FTPPATH, SFC_FTPPATHUSNAME, SFC_FTPPATHPWD) VALUES ('G-P9', 1, @p0, @p1, @p2); " &
                "INSERT INTO PATIENT_FILE (PFILEID, PT_NO, FILENAME) VALUES (97101, 'G-P9', 'g-scan.pdf'), (97102, 'G-P9', 'g-keep.pdf')",
                app.FtpUrl & "/gstore", AppFixture.FtpUser, AppFixture.FtpPassword)
        Using client = SignIn()
            ' An empty answer means the file and its row were both deleted without error.
            Assert.Equal("", app.Ask(client, "EMR-PatientFileDeletion", "filepath=g-scan.pdf&ptno=G-P9&fileid=97101"))
        End Using
        Assert.False(File.Exists(Path.Combine(folder, "g-scan.pdf")))
        Assert.True(File.Exists(Path.Combine(folder, "g-keep.pdf")))
        ' The UPDATE leaves FILENAME unchanged. Its result of 1 is the one PATIENT_FILE row left
        ' for G-P9, which is row 97102.
        Assert.Equal(1, app.Sql("UPDATE PATIENT_FILE SET FILENAME = FILENAME WHERE PT_NO = 'G-P9'"))
    End Sub

End Class
