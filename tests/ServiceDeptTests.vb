Imports System.Globalization

''' <summary>
''' The look-ups of the blood bank, laundry, housekeeping, CSSD, stores and diet: each
''' request type on rows that the test inserted, signed in at the hospital KT-H1.
''' </summary>
<Collection("App")>
Public Class ServiceDeptLookupTests

    ''' <summary>
    ''' Shared fixture of the "App" collection; every seed and request in this class goes through
    ''' it.
    ''' </summary>
    Private ReadOnly app As AppFixture

    ''' <summary>
    ''' xUnit supplies the collection fixture here.
    ''' </summary>
    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    ''' <summary>Runs the statements of sSetup (separated by ";").</summary>
    Private Sub Setup(ByVal sSetup As String)
        ' Splits on ";" and skips blank pieces, so an empty sSetup or a trailing ";" runs nothing.
        ' A ";" inside a quoted value would also split a statement, so the setup strings here keep
        ' none.
        For Each sStatement As String In sSetup.Split(";"c)
            ' Each statement is trimmed only for the blank test; the untrimmed text is what runs.
            If sStatement.Trim() <> "" Then app.Sql(sStatement)
        Next
    End Sub

    ''' <summary>
    ''' A look-up answers the rows that match its word, as the links that its page code builds; a
    ''' row that its filter leaves out (absent) is not among them.
    ''' </summary>
    <Theory>
    <InlineData("Bbank_Dose", "sWord=ktdose", "INSERT INTO BB_DOSE (DS_CODE,DSC_DESC) VALUES ('KT-DS1','KTDOSE ONE')", "InsertDose('KT-DS1','KTDOSE ONE');""><span style='color:red'>KTDOSE</span> ONE</a>", "")>
    <InlineData("Bbank_Nurse", "sWord=ktnurse", "INSERT INTO NURSE (NR_SLNO,NR_NAME,NRC_BLOODBANK) VALUES ('KT-N1','KTNURSE BLOOD','Y'),('KT-N2','KTNURSE WARD','N')", "InsertNursename('KT-N1','KTNURSE BLOOD')", "KT-N2")>
    <InlineData("Bbank_NurseList", "sWord=ktnursl", "INSERT INTO NURSE (NR_SLNO,NR_NAME,NRC_BLOODBANK) VALUES ('KT-N3','KTNURSL WARD','N'),('KT-N4','KTNURSL OFF','N');UPDATE NURSE SET NR_ACTIVE='N' WHERE NR_SLNO='KT-N4'", "InsertNursename('KT-N3','KTNURSL WARD')", "KT-N4")>
    <InlineData("Bbank_RName", "sWord=ktcalcium", "INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC) VALUES ('KT-IT1','KTCALCIUM GLUCONATE')", "InsertName('KT-IT1','KTCALCIUM GLUCONATE')", "")>
    <InlineData("Bbank_DrugName", "sWord=ktcalcium", "INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC) VALUES ('KT-IT2','KTCALCIUM CHLORIDE')", "InsertDrugname('KT-IT2','KTCALCIUM CHLORIDE')", "")>
    <InlineData("Bbank_GetDoctors", "sWord=ktdoc", "INSERT INTO DOCTOR (DO_CODE,DOC_NAME,DOC_STATUS) VALUES ('KT-D1','KTDOC ARUN','Y'),('KT-D2','KTDOC GONE','N')", "InsertDoctor('KT-D1','KTDOC ARUN')", "KT-D2")>
    <InlineData("Bbank_Donors", "sWord=ktdonor&Dtype=V", "INSERT INTO BB_DONOR (DNC_CODE,DNC_NAME,DNC_DONORTYPE,MH_CODE) VALUES ('KT-DN1','KTDONOR ONE','V','KT-H1'),('KT-DN2','KTDONOR TWO','R','KT-H1'),('KT-DN3','KTDONOR ELSE','V','KT-H2')", "InsertDonors('KT-DN1','KTDONOR ONE','V')", "KT-DN2")>
    <InlineData("BBank_GetCamps", "sWord=ktcamp", "INSERT INTO BB_CAMP (CAMPN_ID,CAMPC_NAME,MH_CODE) VALUES ('KT-C1','KTCAMP TOWN','KT-H1'),('KT-C2','KTCAMP FAR','KT-H2')", "InsertCamps('KT-C1','KTCAMP TOWN')", "KT-C2")>
    <InlineData("NS-GetAnaesType", "Txid=t7&Word=ktspinal", "INSERT INTO ANAESTHESIA_TYPE (AN_CODE,ANC_DESC,ANC_ANESTHETIST_REQD) VALUES ('KT-AN1','KTSPINAL BLOCK','Y')", "InsertAnaesthesiaType('KTSPINAL BLOCK','KT-AN1','t7','Y')", "")>
    <InlineData("Bbank_BloodGroups", "sWord=kto", "INSERT INTO BLOOD_GROUP (BLOODGROUPCODE,BGRPNAME,BGC_ALIAS) VALUES ('KT-BG1','KT O POSITIVE','KTO+')", "InsertBloodGroups('KT-BG1','KTO+')", "")>
    <InlineData("Bbank_Racks", "sWord=ktrack", "INSERT INTO BB_RACK (BBRC_RACKID,BBRC_RACKNAME,MH_CODE) VALUES ('KT-R1','KTRACK ONE','KT-H1'),('KT-R2','KTRACK FAR','KT-H2')", "InsertBloodBankRacks('KT-R1','KTRACK ONE')", "KT-R2")>
    <InlineData("Bbank_RequestedComponents", "sWord=ktreq&RequestCode=KT-RQ1&ComponentRights=N&allComponent=N", "INSERT INTO BB_COMPONENT (BC_CODE,BCC_COMPONENTNAME) VALUES ('KT-BC1','KTREQ CELLS'),('KT-BC2','KTREQ PLASMA');INSERT INTO BB_REQUEST_DETAIL (BRQ_CODE,BC_CODE,BRT_TYPECODE,BRQN_PINTS,MH_CODE) VALUES ('KT-RQ1','KT-BC1','KT-RT1',3,'KT-H1')", "InsertRequestedBloodComponents('KT-BC1','KTREQ CELLS','KT-RT1', '3')", "KT-BC2")>
    <InlineData("Bbank_RequestedComponents", "sWord=ktall&RequestCode=KT-RQ2&ComponentRights=Y&allComponent=Y", "INSERT INTO BB_COMPONENT (BC_CODE,BCC_COMPONENTNAME) VALUES ('KT-BC3','KTALL CELLS'),('KT-BC4','KTALL PLASMA');INSERT INTO BB_REQUEST_DETAIL (BRQ_CODE,BC_CODE,BRT_TYPECODE,BRQN_PINTS,MH_CODE) VALUES ('KT-RQ2','KT-BC3','',2,'KT-H1')", "InsertRequestedBloodComponents('KT-BC4','KTALL PLASMA','', '0')", "")>
    <InlineData("Bbank_GetAllDoctors", "sWord=ktallen", "INSERT INTO SPECIALITY (SP_CODE,SPC_DESC) VALUES ('KT-SP1','CARDIOLOGY');INSERT INTO DOCTOR (DO_CODE,DOC_NAME,SP_CODE,DOC_REGNO) VALUES ('KT-D3','KTALLEN','KT-SP1','KTREG3')", "InsertAllDoctors('KT-D3','Dr. KTALLEN(CARDIOLOGY)','KTREG3')", "")>
    <InlineData("Bbank_GetAdmitReasons", "sWord=ktfever", "INSERT INTO REASON (RS_CODE,RSC_DESC,RSC_COLOR,RSC_TYPE) VALUES ('KT-RS1','KTFEVER HIGH','RED','A'),('KT-RS2','KTFEVER BAG','','D')", "InsertAdmitReasons('KT-RS1','KTFEVER HIGH','RED')", "KT-RS2")>
    <InlineData("Bbank_RBCTypes", "sWord=ktleuco&CompCode=KT-BC5", "INSERT INTO BB_RBC_TYPE (BRT_TYPECODE,BRT_TYPENAME,BC_CODE) VALUES ('KT-RT5','KTLEUCO REDUCED','KT-BC5'),('KT-RT6','KTLEUCO OTHER','KT-BC6')", "InsertRBCTypes('KT-RT5','KTLEUCO REDUCED')", "KT-RT6")>
    <InlineData("Bbank_BloodComponents", "ProcessDate=01/03/2026&sWord=ktpacked", "INSERT INTO BB_COMPONENT (BC_CODE,BCC_COMPONENTNAME,BCC_ALIAS,BCN_EXPLIMIT,BCC_EXPTYPE,BCN_DEFAULTBLOODVOLUME) VALUES ('KT-BC7','KTPACKED CELLS','KTPC',35,'D',350)", "InsertBloodComponents('KT-BC7','KTPACKED CELLS','1','05/04/2026','35','KTPC','350.00','')", "")>
    <InlineData("Bbank_BleedingTypes", "sWord=ktwhole", "INSERT INTO BB_BLEEDING_TYPE (BBT_CODE,BBTC_NAME,BBTN_GAPDAYS) VALUES ('KT-BT1','KTWHOLE BLOOD',90)", "InsertBleedingTypes('KT-BT1','KTWHOLE BLOOD','90')", "")>
    <InlineData("Bbank_BagSuppliers", "sWord=ktbagco", "INSERT INTO BB_BAG_SUPPLIER (SUPPLIERCODE,SUPPLIERNAME,ADDRESS,CONTACTNO) VALUES ('KT-SU1','KTBAGCO','Main Street','5551')", "InsertBagSuppliers('KT-SU1','KTBAGCO','Main Street','5551')", "")>
    <InlineData("Collection_CashCloseReceiptUsers", "sWord=ktcashier", "INSERT INTO USERS (US_CODE,USC_NAME) VALUES ('KT-U2','KTCASHIER ONE')", "InsertUsersInfo('KT-U2','KTCASHIER ONE')", "")>
    <InlineData("NS-GetDietTypeList", "searchval=ktsoft&CsCode=KT-CS1", "INSERT INTO DIET_TYPE (DT_CODE,DTC_DESC,DTC_ALIAS,CS_CODE) VALUES ('KT-DT1','KTSOFT DIET','KTSD','KT-CS1'),('KT-DT2','KTSOFT LUNCH','KTSL','KT-CS2')", "InsertDietTypeList('KTSOFT DIET','KT-DT1')", "KT-DT2")>
    <InlineData("NS-GetSupplyTimeListDietType", "searchval=ktmeal&DietCode=KT-DT3&DgCode=", "INSERT INTO DIET_TYPE (DT_CODE,DTC_DESC,DTC_ALIAS,CS_CODE) VALUES ('KT-DT3','KTLIQUID','KTLQ','KT-CS3');INSERT INTO DIET_SUPPLY_TIME (CS_CODE,CSC_DESC,DG_CODE) VALUES ('KT-CS3','KTMEAL MORNING',NULL),('KT-CS4','KTMEAL NIGHT',NULL)", "InsertSupplyTimeListDietType('KTMEAL MORNING','KT-CS3')", "KT-CS4")>
    <InlineData("NS-GetSupplyTimeListExtraFoodType", "searchval=ktsnack&DgCode=KT-DG1", "INSERT INTO DIET_SUPPLY_TIME (CS_CODE,CSC_DESC,DG_CODE) VALUES ('KT-CS5','KTSNACK EVENING','KT-DG1'),('KT-CS6','KTSNACK CHILD','KT-DG2')", "InsertSupplyTimeListExtraFoodType('KTSNACK EVENING','KT-CS5')", "KT-CS6")>
    <InlineData("BB-ModuleWiseProcedure", "MoCode=BB&Word=ktcross&Outlet=", "INSERT INTO PROCEDURES (PD_CODE,PDC_DESC) VALUES ('KT-PD1','KTCROSS MATCH'),('KT-PD2','KTCROSS OTHER');INSERT INTO MODULE_PROCEDURE (MO_CODE,PD_CODE,OU_CODE,MH_CODE) VALUES ('BB','KT-PD1','','KT-H1')", "InsertProcList('KTCROSS MATCH','KT-PD1')", "KT-PD2")>
    <InlineData("Laundry-GetDeptOuNames", "type=N&Filter=ktward&senderName=s1", "INSERT INTO OUTLET (OU_CODE,OUC_DESC,OUC_TYPE,MH_CODE) VALUES ('KT-OU1','KTWARD EAST','N','KT-H1');INSERT INTO LL_OUTLET (MH_CODE,DOC_TYPE,DP_CODE,OU_CODE) VALUES ('KT-H1','N',NULL,'KT-OU1')", "InsertDepartmentNursingStation('KT-OU1','KTWARD EAST','s1')", "")>
    <InlineData("Laundry-Employees-issueUniforms", "Filter=ktemp", "INSERT INTO EMPLOYEE (EM_CODE,EMC_NAME,EMC_ALIAS,DP_CODE) VALUES ('KT-EM1','KTEMP ANNA','KTE1','KT-DP9')", "InsertEmployees('KT-EM1','KTEMP ANNA')", "")>
    <InlineData("Laundry-GetHRorHODnames", "Filter=kthr&type=HOD&senderName=x2", "INSERT INTO EMPLOYEE (EM_CODE,EMC_NAME,EMC_ALIAS,DP_CODE,EMC_DESIG) VALUES ('KT-EM2','KTHR HEAD','KTE2','KT-DP9','HOD'),('KT-EM3','KTHR CLERK','KTE3','KT-DP9','HR')", "InsertHRHODnames('KT-EM2','KTHR HEAD','x2')", "KT-EM3")>
    <InlineData("Laundry-Employees", "DEPTcode=KT-DP8&Filter=ktdep", "INSERT INTO EMPLOYEE (EM_CODE,EMC_NAME,EMC_ALIAS,DP_CODE) VALUES ('KT-EM4','KTDEP MARY','KTE4','KT-DP8'),('KT-EM5','KTDEP JOHN','KTE5','KT-DP7')", "InsertEmployees('KT-EM4','KTDEP MARY')", "KT-EM5")>
    <InlineData("Laundry-GetUniformItems", "Filter=ktgown", "INSERT INTO LL_ITEM (ITEMCODE,ITEMNAME,ITEM_TYPE) VALUES ('KT-LI1','KTGOWN','1')", "InsertLaundryItems('KT-LI1','KTGOWN')", "")>
    <InlineData("Laundry-DocNumbers", "type=I&DEPTnsName=KT-DP6&ProcessDate=07/03/2026", "INSERT INTO LL_STOCK_MOVEMENT (ITEMCODE,LLM_LOCTYPE,LLM_LOCCODE,LLN_QTY,LLM_DOCNO,LLM_DOCTYPE,LLM_DATE) VALUES ('KT-LI9','D','KT-DP6',3,'1203/KTL','I','2026-03-07 10:00:00'),('KT-LI9','D','KT-DP6',3,'1204/KTL','I','2026-03-08 10:00:00')", "InsertDocNumbers('1203','1203/KTL')", "1204/KTL")>
    <InlineData("Laundry-GetItems", "Filter=kttowel&Type=0&OuCode=KT-OU2", "INSERT INTO LL_ITEM (ITEMCODE,ITEMNAME,ITEM_TYPE,LLN_REQUIREDQTY) VALUES ('KT-LI2','KTTOWEL','0',6);INSERT INTO LL_STOCK_MOVEMENT (ITEMCODE,LLM_LOCTYPE,LLM_LOCCODE,LLN_QTY,LLM_DATE) VALUES ('KT-LI2','N','KT-OU2',10,'2026-03-01'),('KT-LI2','N','KT-OU2',-3,'2026-03-02'),('KT-LI2','M',NULL,50,'2026-03-01')", "InsertLaundryItems('KT-LI2','KTTOWEL','7','6.00')", "")>
    <InlineData("Laundry-LoadItems", "Filter=ktpillow&cfrom=amd", "INSERT INTO LL_ITEM (ITEMCODE,ITEMNAME) VALUES ('KT-LI3','KTPILLOW');INSERT INTO LL_STOCK_MOVEMENT (ITEMCODE,LLM_LOCTYPE,LLM_LOCCODE,LLN_QTY,LLM_DATE) VALUES ('KT-LI3','M',NULL,40,'2026-03-01'),('KT-LI3','M',NULL,-15,'2026-03-02')", "InsertLaundryItems('KT-LI3','KTPILLOW','25.00')", "")>
    <InlineData("GET-DEPARTMENT", "type=D&Filter=ktortho&senderName=NA", "INSERT INTO DEPARTMENT (DP_CODE,DPC_DESC) VALUES ('KT-DP1','KTORTHO')", "InsertDepartments('KT-DP1','KTORTHO')", "")>
    <InlineData("Assessment_GetDEPT_NSnames", "type=N&Filter=ktns&senderName=z1", "INSERT INTO NURSING_STATION (NS_CODE,NSC_DESC) VALUES ('KT-NS1','KTNS WEST')", "InsertDepartmentNursingStation('KT-NS1','KTNS WEST','z1')", "")>
    <InlineData("HouseKeeping-GetLocation", "Filter=ktlobby&senderName=s2&ReturnFull=false", "INSERT INTO HK_LOCATION (HL_CODE,HLC_LOCATION,HLC_STATUS) VALUES ('KT-HL1','KTLOBBY MAIN','Y'),('KT-HL2','KTLOBBY OLD','N')", "InsertLocations('KT-HL1','KTLOBBY MAIN', 's2')", "KT-HL2")>
    <InlineData("Laundry-GetTailorRate", "TailorCode=KT-T1&ItemCode=KT-LI4", "INSERT INTO LL_TAILOR_RATE (TAILORCODE,ITEMCODE,TAILORINGRATE) VALUES ('KT-T1','KT-LI4',75.5)", "75.5", "")>
    <InlineData("Laundry-Tailors", "Filter=ktstitch&senderName=s3", "INSERT INTO LL_TAILOR (TAILORCODE,TAILORNAME) VALUES ('KT-T2','KTSTITCH')", "InsertTailors('KT-T2','KTSTITCH','s3')", "")>
    <InlineData("Laundry-GetVendorRate", "VendorCode=KT-V1&ItemCode=KT-LI4", "INSERT INTO LL_VENDOR_RATE (VENDORCODE,ITEMCODE,IRONINGRATE,WASHINGRATE) VALUES ('KT-V1','KT-LI4',2.5,4)", "2.5&4", "")>
    <InlineData("Laundry-Vendors", "Filter=ktwash&senderName=s4", "INSERT INTO LL_VENDOR (VENDORCODE,VENDORNAME) VALUES ('KT-V2','KTWASHERS')", "InsertVendors('KT-V2','KTWASHERS','s4')", "")>
    <InlineData("NS-GetSurgeryType", "Word=ktmajor", "INSERT INTO SURGERY_TYPE (ST_CODE,STC_DESC) VALUES ('KT-ST1','KTMAJOR')", "InsertSurgeryType('KTMAJOR','KT-ST1')", "")>
    <InlineData("NS-GetSurgeryName", "SurType=KT-ST2&Word=ktappend&DoCode=KT-D4", "INSERT INTO SURGERY_TYPE (ST_CODE,STC_DESC) VALUES ('KT-ST2','KTMINOR');INSERT INTO SURGERY (SR_CODE,SRC_DESC,SRC_ALIAS,SRN_HOURS,SRC_ECLAIMCODE,ST_CODE,MH_CODE) VALUES ('KT-SR1','KTAPPENDECTOMY','KTAPP',2,'EC1','KT-ST2',NULL),('KT-SR2','KTAPPENDIX DRAIN','KTAD',1,NULL,'KT-ST2',NULL);INSERT INTO SURGERY_DOCTOR (SR_CODE,DO_CODE) VALUES ('KT-SR1','KT-D4')", "InsertSurgeryName('KTAPPENDECTOMY','KT-SR1','2.00','EC1','KT-ST2','KTMINOR','KTAPP','')", "KT-SR2")>
    <InlineData("NS-GetDoctorsList", "DocType=A&Word=ktanaes&Txid=t3", "INSERT INTO SPECIALITY (SP_CODE,SPC_DESC,SPC_TYPE) VALUES ('KT-SP2','ANAESTHESIA','A');INSERT INTO DOCTOR (DO_CODE,DOC_NAME,SP_CODE) VALUES ('KT-D5','KTANAES BOSE','KT-SP2'),('KT-D6','KTANAES ELSEWHERE','KT-SP2');INSERT INTO VW_DOCTOR (DO_CODE,MH_CODE) VALUES ('KT-D5','KT-H1')", "InsertAnaesDoctor('KTANAES BOSE','KT-D5','t3')", "KT-D6")>
    <InlineData("BB_GetDiscardReason", "Word=kthemo", "INSERT INTO REASON (RS_CODE,RSC_DESC,RSC_COLOR,RSC_TYPE) VALUES ('KT-RS3','KTHEMOLYSED',NULL,'D')", "InsertDiscardReason('KTHEMOLYSED','KT-RS3');""><span style='color:red'>KTHEMO</span>LYSED</a>", "")>
    <InlineData("EMR-GetHeadofDepartment", "SpCode=KT-SP3&Word=kthead", "INSERT INTO DOCTOR (DO_CODE,DOC_NAME,SP_CODE,DOC_MOBILE,DOC_EMAIL,DOC_QUAL,DOC_REGNO,DOC_HOD) VALUES ('KT-D7','KTHEAD RAO','KT-SP3','999','rao@h','MD','R7','Y'),('KT-D8','KTHEAD NOT','KT-SP3',NULL,NULL,NULL,NULL,'N')", "InsertHeadOfDepartment('KT-D7','KTHEAD RAO','999','rao@h','MD','R7')", "KT-D8")>
    <InlineData("CSSD-GetProducts", "Filter=ktkit&senderName=s5", "INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC,ITC_CSSDKIT,ITC_STERILE) VALUES ('KT-KIT1','KTKIT DRESSING','Y','N'),('KT-KIT2','KTKIT STERILE','Y','Y')", "InsertCSSDproducts('KT-KIT1','KTKIT DRESSING','s5')", "KT-KIT2")>
    <InlineData("CSSD-Staff", "Filter=ktcssd&senderName=s6", "INSERT INTO EMPLOYEE (EM_CODE,EMC_NAME,EMC_CSSDSTAFF) VALUES ('KT-EM6','KTCSSD RAJ','Y'),('KT-EM7','KTCSSD NOT','N')", "InsertProcessedByDate('KT-EM6','KTCSSD RAJ','s6')", "KT-EM7")>
    <InlineData("CSSD-GetMachines", "Filter=ktauto&senderName=s7", "INSERT INTO EQUIPMENT (EQ_CODE,EQ_NAME,EQ_TYPE,SCH_TIME_FROM,SCH_TIME_TO,SCH_BREAK_FROM,SCH_BREAK_TO,SCH_DURATION) VALUES ('KT-EQ1','KTAUTOCLAVE','C','08:00','16:00','12:00','12:30',45)", "InsertProcessMachines('KT-EQ1','KTAUTOCLAVE','s7','08:00','16:00','12:00','12:30','45')", "")>
    <InlineData("CSSD_GetBatchnos", "Filter=kt-b7", "INSERT INTO CSSD_BATCH (ITC_BATCHNO,ITC_DOCNO,ITC_DOCTYPE,ITC_SLNO) VALUES ('KT-B700','KTDOC1','ST','4')", "InsertCSSDBatchno('KT-B700','KTDOC1','ST','4')", "")>
    <InlineData("NS-GetSymptoms", "Filter=ktcough", "INSERT INTO SYMPTOM (SPN_CODE,SPC_DESC) VALUES ('KT-SY1','KTCOUGH DRY')", "InsertSymptoms('KT-SY1','KTCOUGH DRY')", "")>
    <InlineData("ST-GetOutletMedStockList", "searchval=ktamox&OutletCode=KT-OU3", "INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC) VALUES ('KT-IT3','KTAMOXICILLIN'),('KT-IT4','KTAMOX NONE');INSERT INTO ITEM_BATCH_STOCK (OU_CODE,IT_CODE,ITC_BATCHNO,ITN_QTY) VALUES ('KT-OU3','KT-IT3','A1',5),('KT-OU3','KT-IT4','A2',0)", "InsertMedDetails('KTAMOXICILLIN','KT-IT3')", "KT-IT4")>
    <InlineData("ST-GetOutletMedDetails", "MedCode=KT-IT5&OutletCode=KT-OU4&BatchType=", "INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC) VALUES ('KT-IT5','KTCEFIXIME');INSERT INTO ITEM_BATCH_STOCK (OU_CODE,IT_CODE,ITC_BATCHNO,ITD_EXPDATE,ITN_QTY,ITN_PRATE,ITC_MRPTYPE) VALUES ('KT-OU4','KT-IT5','KTB1','2030-01-31',20,10,'M'),('KT-OU4','KT-IT5','KTB2','2030-01-31',0,10,'M')", "data-batchcode='KTB1' data-batchmrptype='M' data-batchprate='10.00' >KTB1</td>", "KTB2")>
    <InlineData("ST-GetMedicineListForDI", "PharmCode=KT-PH1&searchval=ktpcm", "INSERT INTO MED_CATEGORY (MEDCATCODE,MEDCATDESC,MCC_ALIAS,MCC_STOCKABLE,MCC_BATCHRQD) VALUES ('KT-MC1','TABLETS','KTTAB','Y','Y');INSERT INTO TAX (TX_CODE,TXC_DESC,TXN_SALPER,TXN_CESSPER) VALUES ('KT-TX1','KTGST5',5,1);INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC,ITC_ALIAS,MC_CODE,TX_CODE) VALUES ('KT-IT6','KTPCM 500','KTP5','KT-MC1','KT-TX1');INSERT INTO ITEM_BATCH_STOCK (OU_CODE,IT_CODE,ITC_BATCHNO,ITN_QTY,ITN_LOOSEQTY,ITN_MRP) VALUES ('KT-PH1','KT-IT6','P1',12,0,2.5),('KT-PH1','KT-IT6','P2',8,3,2.5)", "InsertMedicineName('KTPCM 500','KT-IT6','20.00','2.50','Y','Y','N','0.00','N','KTGST5','5.00','KT-TX1','0.00','0.00','1.00')", "")>
    <InlineData("ST-GetPharMedStockList", "PhCode=KT-PH2&searchval=ktibu", "INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC) VALUES ('KT-IT7','KTIBUPROFEN');INSERT INTO ITEM_BATCH_STOCK (OU_CODE,IT_CODE,ITC_BATCHNO,ITN_QTY) VALUES ('KT-PH2','KT-IT7','I1',9)", "InsertMedDetailsPharm('KTIBUPROFEN','KT-IT7')", "")>
    <InlineData("ST-GetStoreMedStockList", "StoreCode=KT-ST9&searchval=ktglove", "INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC) VALUES ('KT-IT8','KTGLOVES'),('KT-IT9','KTGLOVES ELSEWHERE');INSERT INTO ITEM_BATCH_STOCK (OU_CODE,IT_CODE,ITC_BATCHNO,ITN_QTY) VALUES ('KT-ST9','KT-IT8','G1',100),('KT-PH9','KT-IT9','G2',100)", "InsertMedDetailsStore('KTGLOVES','KT-IT8')", "KT-IT9")>
    <InlineData("ST-GetReceiptMarkingChildList", "ReqNo=KT-SR1", "INSERT INTO MED_CATEGORY (MEDCATCODE,MEDCATDESC,MCC_ALIAS,MCC_STOCKABLE,MCC_BATCHRQD) VALUES ('KT-MC2','SYRUPS','KTSYP','Y','Y');INSERT INTO ITEM_MASTER (IT_CODE,ITC_DESC,MC_CODE) VALUES ('KT-IT10','KTCOUGH SYRUP','KT-MC2');INSERT INTO STORE_RECEIPT_DETAIL (SIC_SLNO,IT_CODE,ITC_BATCHNO,ITD_EXPDATE,SIN_QTY,ITN_MRP) VALUES ('KT-SR1','KT-IT10','S1','2029-05-31',50,12.5)", "<td>1</td>" & vbLf & "<td>KT-IT10</td>" & vbLf & "<td>KTSYP</td>" & vbLf & "<td>S1</td>" & vbLf & "<td>31/05/2029</td>" & vbLf & "<td style='text-align:right;'>50.00</td>" & vbLf & "<td>12.50</td>", "")>
    <InlineData("ST-GetOutletListForDI", "Word=ktpharm&file=&MHCODE=KT-H1", "INSERT INTO OUTLET (OU_CODE,OUC_DESC,OUC_TYPE,MH_CODE,OUN_AMOUNT) VALUES ('KT-PH3','KTPHARM MAIN','P','KT-H1',150),('KT-PH4','KTPHARM FAR','P','KT-H2',0)", "InsertOutletName('KTPHARM MAIN','KT-PH3','150.00')", "KT-PH4")>
    Public Sub LookupAnswersTheMatchingRows(ByVal reqType As String, ByVal query As String, ByVal sSetup As String, ByVal expected As String, ByVal absent As String)
        ' Several cases insert a matching row and a row the look-up must drop. For example,
        ' Bbank_Nurse adds KT-N2 with NRC_BLOODBANK 'N', and Bbank_GetDoctors adds KT-D2 with
        ' DOC_STATUS 'N'. In each case absent names the dropped row.
        Setup(sSetup)
        ' Signs in as KT-U1 at hospital KT-H1 with doctor KT-D1. Rows seeded for KT-H2, such as
        ' camp KT-C2, rack KT-R2 and outlet KT-PH4, are the ones expected absent.
        Using client = app.SignedInClient("KT-U1", "KT-H1", "KT-D1")
            ' The search words are typed in lower case (ktdose, ktnurse) against upper-case names,
            ' so these look-ups match regardless of case.
            Dim answer As String = app.Ask(client, reqType, query)
            ' Worked values in the expectations: Laundry-GetItems gives 7 from outlet KT-OU2's 10
            ' and -3, ignoring the main store's 50, with 6.00 as the required quantity.
            ' Laundry-LoadItems gives 25.00 from the main store's 40 and -15.
            ' Bbank_BloodComponents adds BCN_EXPLIMIT 35 days to 01/03/2026, giving 05/04/2026.
            ' ST-GetMedicineListForDI shows 20.00 from batch quantities 12 and 8.
            ' Laundry-DocNumbers keeps only the 07/03/2026 document and shows its number before
            ' the "/".
            Assert.Contains(expected, answer)
            ' The check is skipped when absent is empty, because every string contains "" and
            ' DoesNotContain would always fail.
            If absent <> "" Then Assert.DoesNotContain(absent, answer)
        End Using
    End Sub

End Class

''' <summary>The rules and branches under the blood bank, laundry, diet and signature jobs.</summary>
<Collection("App")>
Public Class ServiceDeptRuleTests

    ''' <summary>
    ''' Same shared fixture; bags and settings inserted here stay for later cases, which is why
    ''' several seeds are guarded by NOT EXISTS.
    ''' </summary>
    Private ReadOnly app As AppFixture

    ''' <summary>
    ''' xUnit supplies the collection fixture here.
    ''' </summary>
    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    ''' <summary>Inserts a bag of component KT-BC8 in stock at the hospital, expiring in ten days.</summary>
    Private Sub AddBag(ByVal bagNo As String, ByVal hoCode As String, ByVal bloodGroup As String, ByVal rack As String, ByVal assignedTo As String)
        ' Component KT-BC8 is inserted only if missing, so AddBag can be called from several tests
        ' and cases without adding it twice.
        app.Sql("INSERT INTO BB_COMPONENT (BC_CODE,BCC_COMPONENTNAME) SELECT 'KT-BC8','KTBAG CELLS' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM BB_COMPONENT WHERE BC_CODE = 'KT-BC8')")
        ' @p0 to @p4 bind bagNo, hoCode, bloodGroup, rack and assignedTo in order. Every bag gets
        ' serial 4, type KT-RT8, volume 350, lot LOT9, status 'S', rescreen 'Y' and expiry ten
        ' days after the database's current date. Its segment is "SEG-" followed by the bag
        ' number, as the screening test expects (SEG-KTSCR-1).
        app.Sql("INSERT INTO BB_COMPONENT_STOCK (BCSD_FINALBAGNO,BCSN_BAGSLNO,MH_CODE,BC_CODE,BRT_TYPECODE,BG_CODE,BCSD_BLOODVOLUME,BCSD_SEGMENTNO,BCSD_LOTNO,BBRC_RACKID,BCSH_EXPIRYDATE,BCSD_STATUS,BCSD_ASSIGNEDREQ,BCSC_RESCREEN) " &
                "VALUES (@p0,4,@p1,'KT-BC8','KT-RT8',@p2,350,'SEG-' || @p0,'LOT9',@p3,DATE_ADD(CURDATE(), INTERVAL 10 DAY),'S',@p4,'Y')", bagNo, hoCode, bloodGroup, rack, assignedTo)
    End Sub

    ''' <summary>
    ''' The component bag search reads the rights of the request: the component asked (or all with
    ''' the component right and all components asked), the blood group (or the compatible
    ''' cross-matches with the cross-match right), the bags assigned to the request or the free
    ''' ones, and the mandatory rack of the blood bank's settings.
    ''' </summary>
    <Theory>
    <InlineData("CrossMatchRights=N&ComponentRights=N&allComponent=N&assignedComponent=N", "N", "KTBAG-A1", "KTBAG-B1")>
    <InlineData("CrossMatchRights=Y&ComponentRights=N&allComponent=N&assignedComponent=N", "N", "KTBAG-B1", "KTBAG-A1")>
    <InlineData("CrossMatchRights=N&ComponentRights=Y&allComponent=Y&assignedComponent=N", "N", "KTBAG-C1", "KTBAG-B1")>
    <InlineData("CrossMatchRights=N&ComponentRights=Y&allComponent=N&assignedComponent=N", "N", "KTBAG-A1", "KTBAG-C1")>
    <InlineData("CrossMatchRights=N&ComponentRights=N&allComponent=N&assignedComponent=Y", "N", "KTBAG-D1", "KTBAG-A1")>
    <InlineData("CrossMatchRights=N&ComponentRights=N&allComponent=N&assignedComponent=N", "Y", "KTBAG-A1", "KTBAG-E1")>
    Public Sub ComponentBagSearchReadsTheRights(ByVal rights As String, ByVal rackMandatory As String, ByVal expected As String, ByVal absent As String)
        ' Rack KT-R8 at hospital KT-H3 serves as a seed-once marker. The block runs only when this
        ' guarded insert answers 1, so the first case of the theory seeds the bags and the later
        ' cases reuse them.
        If app.Sql("INSERT INTO BB_RACK (BBRC_RACKID,BBRC_RACKNAME,MH_CODE) SELECT 'KT-R8','KTRACK EIGHT','KT-H3' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM BB_RACK WHERE BBRC_RACKID = 'KT-R8')") = 1 Then
            ' KT-BG8 is the group the request asks for; KT-BG9 is the other group, used by bag B1.
            app.Sql("INSERT INTO BLOOD_GROUP (BLOODGROUPCODE,BGRPNAME,BGC_ALIAS) VALUES ('KT-BG8','KT B POSITIVE','KTB+'),('KT-BG9','KT AB NEGATIVE','KTAB-')")
            app.Sql("INSERT INTO BB_COMPONENT (BC_CODE,BCC_COMPONENTNAME) VALUES ('KT-BC9','KTBAG PLATELETS')")
            ' A1 is the plain match: requested group, rack set, not assigned.
            AddBag("KTBAG-A1", "KT-H3", "KT-BG8", "KT-R8", Nothing)
            ' B1 has the other group, so it appears only through the cross-match right.
            AddBag("KTBAG-B1", "KT-H3", "KT-BG9", "KT-R8", Nothing)
            ' D1 is assigned to request KT-RQ8 and is expected only when assignedComponent=Y.
            AddBag("KTBAG-D1", "KT-H3", "KT-BG8", "KT-R8", "KT-RQ8")
            ' E1 has no rack and is the bag dropped when the rack is mandatory.
            AddBag("KTBAG-E1", "KT-H3", "KT-BG8", Nothing, Nothing)
            ' C1 starts as KT-BC8 and is moved to another component just below.
            AddBag("KTBAG-C1", "KT-H3", "KT-BG8", "KT-R8", Nothing)
            ' With component KT-BC9, C1 is found only when both ComponentRights and allComponent
            ' are Y. With ComponentRights=Y but allComponent=N it stays absent.
            app.Sql("UPDATE BB_COMPONENT_STOCK SET BC_CODE = 'KT-BC9' WHERE BCSD_FINALBAGNO = 'KTBAG-C1'")
            ' Cross-match results for KT-RQ8 are 'C' for B1 and 'I' for A1. Under
            ' CrossMatchRights=Y the case expects B1 listed and A1 absent, although A1 has the
            ' requested group.
            app.Sql("INSERT INTO BB_CROSSMATCH (BRQ_CODE,BCSD_FINALBAGNO,BCMC_RESULT) VALUES ('KT-RQ8','KTBAG-B1','C'),('KT-RQ8','KTBAG-A1','I')")
            ' The request asks for component KT-BC8 of type KT-RT8, 2 pints, at KT-H3.
            app.Sql("INSERT INTO BB_REQUEST_DETAIL (BRQ_CODE,BC_CODE,BRT_TYPECODE,BRQN_PINTS,MH_CODE) VALUES ('KT-RQ8','KT-BC8','KT-RT8',2,'KT-H3')")
        End If
        ' Only the rack-mandatory case marks BB_Rack as mandatory on the bleeding-details screen
        ' of module BB.
        If rackMandatory = "Y" Then app.Sql("INSERT INTO MANDATORY_FIELD (MDC_MODULE,MDC_SCREEN,MDC_FIELD) VALUES ('BB','ENTERBLEEDINGDETAILS','BB_Rack')")
        ' The delete sits in Finally so that the mandatory rack never leaks into later cases or
        ' tests, even when an assertion fails.
        Try
            ' Signs in at KT-H3, the hospital that owns the seeded bags and rack.
            Using client = app.SignedInClient("KT-U1", "KT-H3", "KT-D1")
                ' Component, type, request and group stay fixed, and only the rights flags differ
                ' between cases. The word ktbag matches every bag number seeded here.
                Dim answer As String = app.Ask(client, "Bbank_ComponentBagNos", "sWord=ktbag&ComponentCode=KT-BC8&TypeCode=KT-RT8&RequestCode=KT-RQ8&BloodGroup=KT-BG8&" & rights)
                ' Formatted dd/MM/yyyy with the invariant culture, so today plus ten days prints
                ' the way the answer writes AddBag's expiry.
                Dim expiry As String = Date.Today.AddDays(10).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                ' The bag number is expected as both the first and the second argument of the
                ' call.
                Assert.Contains("InsertComponentBloodBagNos('" & expected & "','" & expected & "','", answer)
                Assert.Contains("','2','" & expiry & "','", answer)
                ' Quoting the absent bag number makes the check match a whole argument, not a
                ' fragment of other text.
                Assert.DoesNotContain("'" & absent & "'", answer)
            End Using
        Finally
            ' Runs for every case; when no row was inserted it removes nothing.
            app.Sql("DELETE FROM MANDATORY_FIELD WHERE MDC_MODULE = 'BB' AND MDC_SCREEN = 'ENTERBLEEDINGDETAILS'")
        End Try
    End Sub

    ''' <summary>
    ''' Only bags of the requested status are listed. KTNUM-2 is moved to 'I', so Status=S drops it.
    ''' Hospital KT-H4 keeps these bags apart from the other tests' bags.
    ''' </summary>
    <Fact>
    Public Sub BagNumbersListTheBagsOfTheStatusWithDaysToExpiry()
        AddBag("KTNUM-1", "KT-H4", Nothing, Nothing, Nothing)
        AddBag("KTNUM-2", "KT-H4", Nothing, Nothing, Nothing)
        app.Sql("UPDATE BB_COMPONENT_STOCK SET BCSD_STATUS = 'I' WHERE BCSD_FINALBAGNO = 'KTNUM-2'")
        Using client = app.SignedInClient("KT-U1", "KT-H4", "KT-D1")
            Dim answer As String = app.Ask(client, "Bbank_BagNumbers", "sWord=ktnum&Status=S")
            Dim expiry As String = Date.Today.AddDays(10).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            ' The expected call holds the volume 350.00, the component name KTBAG CELLS, the
            ' expiry date and '10' days left, all from AddBag's values.
            Assert.Contains("InsertBagNumbers('KTNUM-1', '350.00', 'KTBAG CELLS','" & expiry & "','10');", answer)
            Assert.DoesNotContain("KTNUM-2", answer)
        End Using
    End Sub

    ''' <summary>
    ''' Two screenings of one bag give a total of 2 and the later date. 2026-02-07 beats 2026-01-05
    ''' and is printed as 07/02/2026.
    ''' </summary>
    <Fact>
    Public Sub BagsForScreeningCarryTheirLastScreening()
        AddBag("KTSCR-1", "KT-H5", Nothing, "KT-R5", Nothing)
        app.Sql("INSERT INTO BB_SCREENING (BCSD_FINALBAGNO,MH_CODE,BBS_DATE) VALUES ('KTSCR-1','KT-H5','2026-01-05'),('KTSCR-1','KT-H5','2026-02-07')")
        Using client = app.SignedInClient("KT-U1", "KT-H5", "KT-D1")
            Dim answer As String = app.Ask(client, "Bbank_BagsForScreening", "RackID=KT-R5&Category=&sWord=ktscr")
            ' Segment SEG-KTSCR-1 and lot LOT9 come straight from AddBag.
            Assert.Contains("InsertScreeingBags('KTSCR-1','SEG-KTSCR-1','LOT9',", answer)
            Assert.Contains("'Total Screening(s) : 2\u003cbr\u003e\u003cbr\u003eLast Screen Date : 07/02/2026');", answer)
        End Using
    End Sub

    ''' <summary>The blood bank lists only the marked technicians when its settings say so.</summary>
    <Theory>
    <InlineData("KT-H6", "KT-LT1", "")>
    <InlineData("KT-H7", "KT-LT1", "KT-LT2")>
    Public Sub LabTechniciansFollowTheSetting(ByVal hoCode As String, ByVal expected As String, ByVal absent As String)
        ' Guarded inserts let both cases share the same two technicians.
        app.Sql("INSERT INTO LAB_TECHNICIAN (LT_CODE,LTC_DESC,LTC_BBMARKED) SELECT 'KT-LT1','KTTECH MARKED','Y' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM LAB_TECHNICIAN WHERE LT_CODE = 'KT-LT1')")
        app.Sql("INSERT INTO LAB_TECHNICIAN (LT_CODE,LTC_DESC,LTC_BBMARKED) SELECT 'KT-LT2','KTTECH PLAIN','N' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM LAB_TECHNICIAN WHERE LT_CODE = 'KT-LT2')")
        ' Only KT-H7 gets a settings row with BBP_SHOWMARKEDTECH 'Y'. KT-H6 has none and lists the
        ' plain technician KT-LT2 too.
        app.Sql("INSERT INTO BB_PARAM_SETTINGS (MH_CODE,BBP_SHOWMARKEDTECH) SELECT 'KT-H7','Y' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM BB_PARAM_SETTINGS WHERE MH_CODE = 'KT-H7')")
        Using client = app.SignedInClient("KT-U1", hoCode, "KT-D1")
            Dim answer As String = app.Ask(client, "Bbank_LabTechs", "sWord=kttech")
            Assert.Contains("InsertlabTechs('" & expected & "','KTTECH MARKED')", answer)
            ' On a single line: with no absent code, the plain technician must be listed;
            ' otherwise it must be missing.
            If absent = "" Then Assert.Contains("InsertlabTechs('KT-LT2','KTTECH PLAIN')", answer) Else Assert.DoesNotContain(absent, answer)
        End Using
    End Sub

    ''' <summary>The signature stored for the doctor (general or for investigations), else the placeholder image.</summary>
    <Theory>
    <InlineData("EMR-GetDocSignature", "KT-D20", "G", "KT-SIGN-GENERAL")>
    <InlineData("EMR-GetDocSignatureforInvst", "KT-D20", "I", "KT-SIGN-INVEST")>
    <InlineData("EMR-GetDocSignature", "KT-D21", "I", "")>
    Public Sub SignatureIsTheStoredImageElseThePlaceholder(ByVal reqType As String, ByVal doCode As String, ByVal kind As String, ByVal stored As String)
        ' The insert is keyed on doctor and type, and @p0 and @p1 are reused in the guard. For
        ' KT-D21 it stores "KT-SIGN-OTHER" under type 'I'. The general-signature request for that
        ' doctor must ignore it and answer the placeholder.
        app.Sql("INSERT INTO DOCTOR_SIGNATURE (DO_CODE,DSC_TYPE,SIG) SELECT @p0, @p1, @p2 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM DOCTOR_SIGNATURE WHERE DO_CODE = @p0 AND DSC_TYPE = @p1)",
                doCode, kind, Text.Encoding.ASCII.GetBytes(If(stored = "", "KT-SIGN-OTHER", stored)))
        Using client = app.SignedInClient("KT-U1", "KT-H1", "KT-D1")
            ' The image bytes are read with the client itself rather than app.Ask. Blocking on
            ' .Result keeps the test synchronous.
            Dim answer As Byte() = client.GetByteArrayAsync("src/AjaxRequest.aspx?ReqType=" & reqType & "&Docode=" & doCode).Result
            If stored <> "" Then
                ' The stored text is compared after an ASCII round trip, byte for byte with what
                ' was inserted.
                Assert.Equal(stored, Text.Encoding.ASCII.GetString(answer))
            Else
                ' With nothing stored for the type, the answer must equal the file
                ' src/img/NoImage16.png under the fixture root, byte for byte.
                Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(app.Root, "src", "img", "NoImage16.png")), answer)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The stock register sums the laundry's movements by item and location: the main store, each
    ''' department, nursing station, theatre and other outlet; one location kind when outlet names it.
    ''' </summary>
    <Fact>
    Public Sub StockRegisterSumsTheMovements()
        ' KT-DP31 gives the one-department request below a location of its own. Its name starts
        ' like KTREG DEPT's, which the negative check has to allow for.
        app.Sql("INSERT INTO DEPARTMENT (DP_CODE,DPC_DESC) VALUES ('KT-DP30','KTREG DEPT'),('KT-DP31','KTREG DEPT TWO')")
        app.Sql("INSERT INTO OUTLET (OU_CODE,OUC_DESC,OUC_TYPE,MH_CODE) VALUES ('KT-OU30','KTREG WARD','N','KT-H1'),('KT-OU31','KTREG THEATRE','T','KT-H1'),('KT-OU32','KTREG CANTEEN','C','KT-H1')")
        app.Sql("INSERT INTO LL_ITEM (ITEMCODE,ITEMNAME,ITEM_TYPE) VALUES ('KT-LI30','KTREG SHEET','0'),('KT-LI31','KTREG UNIFORM','1')")
        ' Expected sums: main store sheet 100-40=60 and uniform 12-5=7; department KT-DP30 sheet
        ' 25-7=18; ward uniform 5; theatre sheet 9; canteen sheet 4-1=3; KT-DP31 sheet 15.
        ' ITEM_TYPE '0' prints as Others and '1' as Uniform.
        app.Sql("INSERT INTO LL_STOCK_MOVEMENT (ITEMCODE,LLM_LOCTYPE,LLM_LOCCODE,LLN_QTY,LLM_DATE) VALUES " &
                "('KT-LI30','M',NULL,100,'2026-03-01'),('KT-LI30','M',NULL,-40,'2026-03-02'),('KT-LI30','D','KT-DP30',25,'2026-03-02'),('KT-LI30','D','KT-DP30',-7,'2026-03-03')," &
                "('KT-LI30','D','KT-DP31',15,'2026-03-02'),('KT-LI31','M',NULL,12,'2026-03-01'),('KT-LI31','M',NULL,-5,'2026-03-02'),('KT-LI31','N','KT-OU30',5,'2026-03-02')," &
                "('KT-LI30','T','KT-OU31',9,'2026-03-04'),('KT-LI30','C','KT-OU32',4,'2026-03-04'),('KT-LI30','C','KT-OU32',-1,'2026-03-05')")
        ' Builds an item row exactly as the register writes it, with cells split by vbLf and the
        ' quantity right-aligned.
        Dim row As Func(Of String, String, Integer, String) = Function(item, kind, qty) "<td>" & item & "</td>" & vbLf & "<td>" & kind & "</td>" & vbLf & "<td align='right'>" & qty & "</td>"
        ' Builds a location heading row, keeping the two spaces before class exactly as the answer
        ' has them.
        Dim heading As Func(Of String, String) = Function(name) "<td  class='TAL' colspan='4'> <b>" & name & "</b></td>"
        Using client = app.SignedInClient("KT-U1", "KT-H1", "KT-D1")
            ' Asked with no query, the register covers every location kind.
            Dim full As String = app.Ask(client, "LaundryStockRegister")
            Assert.Contains("LINEN & LAUNDRY MAIN STORE", full)
            Assert.Contains(row("KTREG SHEET", "Others", 60), full)
            Assert.Contains(row("KTREG UNIFORM", "Uniform", 7), full)
            Assert.Contains(heading("KTREG DEPT"), full)
            ' The same sheet row as the main store's, told apart only by the quantity 18 of
            ' department KT-DP30.
            Assert.Contains(row("KTREG SHEET", "Others", 18), full)
            Assert.Contains(heading("KTREG WARD"), full)
            Assert.Contains(row("KTREG UNIFORM", "Uniform", 5), full)
            Assert.Contains(heading("KTREG THEATRE"), full)
            Assert.Contains(row("KTREG SHEET", "Others", 9), full)
            Assert.Contains(heading("KTREG CANTEEN"), full)
            Assert.Contains(row("KTREG SHEET", "Others", 3), full)
            ' outlet=D with nscode=KT-DP31 restricts the register to that one department.
            Dim dept As String = app.Ask(client, "LaundryStockRegister", "outlet=D&nscode=KT-DP31")
            Assert.Contains("id='tblList1'", dept)
            ' The heading must be followed directly by that department's first row, numbered 1,
            ' with sum 15.
            Assert.Contains(heading("KTREG DEPT TWO") & vbLf & "</tr>" & vbLf & "<tr>" & vbLf & "<td>1</td>" & vbLf & row("KTREG SHEET", "Others", 15), dept)
            ' Matched with its bold tags, because the bare "KTREG DEPT" is also the start of
            ' "KTREG DEPT TWO".
            Assert.DoesNotContain("<b>KTREG DEPT</b>", dept)
            Assert.DoesNotContain("MAIN STORE", dept)
        End Using
    End Sub

    ''' <summary>LD_SetMHCode sets the hospital of the session, which SetLLOUC then reads for its laundry outlets.</summary>
    <Fact>
    Public Sub SetMHCodeChangesTheHospitalThatLaterRequestsRead()
        ' Two linen outlets of type 'U' at different hospitals, one per hospital that the session
        ' uses.
        app.Sql("INSERT INTO OUTLET (OU_CODE,OUC_DESC,OUC_TYPE,MH_CODE) VALUES ('KT-OU40','KTLINEN ONE','U','KT-H1'),('KT-OU41','KTLINEN TWO','U','KT-H9')")
        Using client = app.SignedInClient("KT-U1", "KT-H1", "KT-D1")
            ' Before the switch, KT-H1's outlet is listed.
            Assert.Contains("<Option value=KT-OU40>KTLINEN ONE</Option>", app.Ask(client, "SetLLOUC", "MHCODE=KT-H1"))
            ' Switches the session hospital to KT-H9. The answer of this call is not checked.
            app.Ask(client, "LD_SetMHCode", "MH_Code=KT-H9&CounterCode=KT-OU41&countername=Linen")
            Dim answer As String = app.Ask(client, "SetLLOUC", "MHCODE=KT-H9")
            ' Exact equality: the select placeholder, then only KT-OU41, each option ended by
            ' vbLf. KT-H1's outlet KT-OU40 is gone.
            Assert.Equal("<Option value=0>----Select------</Option>" & vbLf & "<Option value=KT-OU41>KTLINEN TWO</Option>" & vbLf, answer)
        End Using
    End Sub

    ''' <summary>
    ''' Two detail rows share date, group, supply time and diet type. One is approved with food
    ''' KTMILK; the other is stopped with no food. An NPO row starts on 2026-03-03.
    ''' </summary>
    <Fact>
    Public Sub DietSummaryShowsBookingsNpoAndStops()
        app.Sql("INSERT INTO DIET_GROUP (DG_CODE,DGC_DESC) VALUES ('KT-DG5','KTADULT')")
        app.Sql("INSERT INTO DIET_SUPPLY_TIME (CS_CODE,CSC_DESC,DG_CODE) VALUES ('KT-CS50','KTBREAKFAST',NULL)")
        app.Sql("INSERT INTO DIET_TYPE (DT_CODE,DTC_DESC,DTC_ALIAS,CS_CODE) VALUES ('KT-DT50','KTSOFT','KTS',NULL)")
        app.Sql("INSERT INTO FOOD_ITEM (FI_CODE,FIC_DESC) VALUES ('KT-FI50','KTMILK')")
        app.Sql("INSERT INTO DIET_BOOKING (DB_SLNO,PT_NO,IP_NO,DBC_OPIP,DBD_FROMDATE,DBC_TYPE,DBC_CANCEL) VALUES ('KT-DB50','KT-P50','KT-IP50','I','2026-03-02','NORMAL','N')")
        app.Sql("INSERT INTO DIET_BOOKING_DETAIL (DB_SLNO,DBD_DATE,DG_CODE,CS_CODE,DT_CODE,FI_CODE,DBC_STOP,DBC_CANCEL,DBC_APPROVED) VALUES " &
                "('KT-DB50','2026-03-02','KT-DG5','KT-CS50','KT-DT50','KT-FI50','N','N','Y'),('KT-DB50','2026-03-02','KT-DG5','KT-CS50','KT-DT50',NULL,'Y','N',NULL)")
        app.Sql("INSERT INTO NPO_DETAIL (PT_NO,IP_NO,SDC_OPIP,SDD_DATE,SDC_NPO,SDC_RESTART) VALUES ('KT-P50','KT-IP50','I','2026-03-03','Y','N')")
        Using client = app.SignedInClient("KT-U1", "KT-H1", "KT-D1")
            Dim answer As String = app.Ask(client, "DT-LoaddietSummary", "pt_no=KT-P50&VISITIPNO=KT-IP50&OPIP=I")
            ' The date heading prints as 02/03/2026 in dd/MM/yyyy.
            Assert.Contains("font-weight:bold;'> 02/03/2026</td>", answer)
            Assert.Contains("<td colspan='6' class='TableData'   style='font-weight:bold;'>KTADULT</td>", answer)
            ' The approved row shows time, diet type and food, then an empty cell, then "Yes".
            Assert.Contains("<td class='TableData'>KTBREAKFAST</td>" & vbLf & "<td class='TableData'>KTSOFT</td>" & vbLf & "<td class='TableData'>KTMILK</td>" & vbLf & "<td class='TableData'></td>" & vbLf & "<td class='TableData'>Yes</td>", answer)
            ' The stopped row shows "Stopped" followed by "No", matching its unset approval.
            Assert.Contains("<td class='TableData' style='text-align: left;'>Stopped</td>" & vbLf & "<td class='TableData'>No</td>", answer)
            Assert.Contains("<b> &nbsp; NPO STARTED ON :</b> ", answer)
            ' The booking summary lists booking type NORMAL, diet type and supply time, each
            ' padded with spaces.
            Assert.Contains("<td class='TableData'> NORMAL </td>" & vbLf & "<td class='TableData'> KTSOFT </td>" & vbLf & "<td class='TableData'> KTBREAKFAST </td>", answer)
        End Using
    End Sub

    ''' <summary>An admission lists the in-patient diagnoses and the one marked at admission; else the out-patient ones.</summary>
    <Theory>
    <InlineData("KT-IP60", "KTFEVER", "KTCOLD")>
    <InlineData("", "KTCOLD", "KTFEVER")>
    Public Sub DiagnosisListIsOfTheAdmissionOrOutPatient(ByVal ipNo As String, ByVal expected As String, ByVal absent As String)
        ' Admission KT-IP60 is a seed-once guard, so both cases share the doctor and diagnoses.
        ' Its admit diagnosis is stored as "acute fever".
        If app.Sql("INSERT INTO IPADMISS (IP_NO,PT_NO,IPC_ADMITDIAGNOSIS) SELECT 'KT-IP60','KT-P60','acute fever' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM IPADMISS WHERE IP_NO = 'KT-IP60')") = 1 Then
            app.Sql("INSERT INTO DOCTOR (DO_CODE,DOC_NAME) VALUES ('KT-D60','KTDOC DIAG')")
            ' KTFEVER belongs to the admission, with status 1, dated 2026-03-02. KTCOLD has no
            ' IP_NO, status 2, dated 2026-02-02.
            app.Sql("INSERT INTO PATIENT_DIAGNOSIS (PT_NO,IP_NO,DO_CODE,ICD_CODE,PDC_DIAGNOSIS,PDN_STATUS,PDD_DATE) VALUES " &
                    "('KT-P60','KT-IP60','KT-D60','R50','KTFEVER',1,'2026-03-02'),('KT-P60',NULL,'KT-D60','J00','KTCOLD',2,'2026-02-02')")
        End If
        Using client = app.SignedInClient("KT-U1", "KT-H1", "KT-D1")
            Dim answer As String = app.Ask(client, "NS-GetDiagnosisList", "PtNo=KT-P60&IpNo=" & ipNo)
            ' The first row shows the doctor's name and the expected diagnosis; the other
            ' diagnosis must not appear at all.
            Assert.Contains("<tr>" & vbLf & "<td>1</td>" & vbLf & "<td style='white-space:normal'>KTDOC DIAG</td>" & vbLf & "<td style='white-space:normal'>" & expected & "</td>", answer)
            Assert.DoesNotContain(absent, answer)
            If ipNo <> "" Then
                ' Status 1 prints as Primary, with the date in dd/MM/yyyy.
                Assert.Contains("<td style='white-space:normal'>Primary</td>" & vbLf & "<td style='white-space:normal'>02/03/2026</td>", answer)
                ' The admit diagnosis "acute fever" comes back capitalised as "Acute Fever" inside
                ' a textarea.
                Assert.Contains(">Acute Fever</textarea>", answer)
            Else
                ' Status 2 prints as Secondary.
                Assert.Contains("<td style='white-space:normal'>Secondary</td>" & vbLf & "<td style='white-space:normal'>02/02/2026</td>", answer)
                ' Without an admission, no textarea for an admit diagnosis is written.
                Assert.DoesNotContain("textarea", answer)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' A medicine blocked for the patient's age answers Y, when the doctor's setting enables the
    ''' block; an age outside the block, an unknown patient or the setting off answer N.
    ''' </summary>
    <Theory>
    <InlineData("KT-D70", "KT-P70", "Y")>
    <InlineData("KT-D70", "KT-P71", "N")>
    <InlineData("KT-D70", "KT-P79", "N")>
    <InlineData("KT-D71", "KT-P70", "N")>
    Public Sub AgeGroupMedCheckAnswersWhetherTheMedicineIsBlocked(ByVal doCode As String, ByVal ptNo As String, ByVal expected As String)
        ' The guarded settings insert enables the block for KT-D70 only and doubles as the
        ' seed-once marker. KT-D71 has no settings row and so answers N.
        If app.Sql("INSERT INTO DOCTOR_SETTINGS (DO_CODE,EnableAgeGroupMedBlock) SELECT 'KT-D70',1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM DOCTOR_SETTINGS WHERE DO_CODE = 'KT-D70')") = 1 Then
            ' KT-P70 was born 100 days ago, inside the block's 0 to 365 days, so the answer under
            ' KT-D70 is Y.
            app.Sql("INSERT INTO PATIENT (PT_NO,PTD_DOB) VALUES ('KT-P70',DATE_SUB(CURDATE(), INTERVAL 100 DAY))")
            ' KT-P71 has no birth date, only a stored age of 2 years, 3 months and 5 days, which
            ' lies outside the 365-day block and answers N.
            app.Sql("INSERT INTO PATIENT (PT_NO,PTN_YEARAGE,PTN_MONTHAGE,PTN_DAYAGE) VALUES ('KT-P71',2,3,5)")
            app.Sql("INSERT INTO MEDICINE_AGE_BLOCK (IT_CODE,MAB_FROMDAYS,MAB_TODAYS) VALUES ('KT-IT70',0,365)")
        End If
        Using client = app.SignedInClient("KT-U1", "KT-H1", doCode)
            ' Exact equality, so the answer must be the bare letter. Patient KT-P79 is never
            ' inserted and answers N.
            Assert.Equal(expected, app.Ask(client, "EMR-AgeGroupMedCheck", "Pt_No=" & ptNo & "&MedCode=KT-IT70"))
        End Using
    End Sub

    ''' <summary>A mistake that the page code checks for gets the answer the code gives for it.</summary>
    <Theory>
    <InlineData("Laundry-DocNumbers", "type=I&DEPTnsName=KT-DP6&ProcessDate=31/02/2026", "")>
    <InlineData("Laundry-Employees", "DEPTcode=KT-DP99&Filter=nobody", "<font color='red'>No employee exists in selected deparment</font>")>
    <InlineData("ST-GetOutletMedDetails", "MedCode=KT-NONE&OutletCode=KT-OU4&BatchType=", "<span style='color:red'>Batch Not Found<span>")>
    Public Sub MistakeGetsTheAnswerTheCodeGives(ByVal reqType As String, ByVal query As String, ByVal expected As String)
        ' The cases are an impossible date (31/02/2026) that answers empty, a department with no
        ' employees, and an unknown medicine code.
        Using client = app.SignedInClient("KT-U1", "KT-H1", "KT-D1")
            ' Exact equality, so the answer holds the message and nothing else.
            Assert.Equal(expected, app.Ask(client, reqType, query))
        End Using
    End Sub

End Class
