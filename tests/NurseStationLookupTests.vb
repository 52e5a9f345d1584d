''' <summary>The nurse station's look-ups (group J): each lists the rows that hold the word.</summary>
<Collection("App")>
Public Class NurseStationLookupTests

    ''' <summary>
    ''' The one AppFixture that xUnit shares across the "App" collection. Each test here inserts its
    ''' rows through it, signs in through it and sends requests through it, so nothing is set up per
    ''' test beyond what the test itself inserts.
    ''' </summary>
    Private ReadOnly app As AppFixture

    ''' <summary>
    ''' xUnit builds a new instance of this class for every test and passes in the collection's
    ''' fixture, so every test sees the same fixture object.
    ''' </summary>
    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    ''' <summary>Inserts the rows (statements split by ";;"), asks the request type and finds the entry built from them.</summary>
    <Theory>
    <InlineData("NS-GetVisitList", "VisWord=j%20consult", "INSERT INTO VISIT_TYPE (VS_CODE, VSC_DESC, VSC_CONSULT) VALUES ('J-VS1', 'J CONSULTATION VISIT', 'Y')", "InsertVisitDesc('J CONSULTATION VISIT','J-VS1','Y');")>
    <InlineData("NS-GetEquipProcedureList", "Word=j%20ecg", "INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_ALIAS, PDC_EQUIPMENT, PDC_HOUR, PDC_MINHOUR) VALUES ('J-PR1', 'J ECG MONITOR', 'JECG', 'Y', '2', '1')", "InsertProForEquipment('J ECG MONITOR','J-PR1','2','1','N');")>
    <InlineData("NS-GetMultiProcedureList", "Word=j%20xray", "INSERT INTO TAX (TX_CODE, TXC_DESC, TXN_SALPER) VALUES ('J-TX1', 'J GST', 5);;INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_ALIAS, TX_CODE) VALUES ('J-PR2', 'J XRAY CHEST', 'JXR', 'J-TX1');;INSERT INTO PROCEDURE_RATE VALUES ('J-PR2', 'H1', 150)", "InsertProForMultiple('J XRAY CHEST','J-PR2','150.00','N','JXR','','','','','N','J GST','','5.00','','J-TX1','');")>
    <InlineData("NS-GetDiscountAuthority", "Word=j%20chief", "INSERT INTO DISCOUNTAUTHORITY VALUES ('J-DA1', 'J CHIEF')", "InsertDiscAuth('J CHIEF','J-DA1');")>
    <InlineData("NS-GetDiscountCategory", "Word=j%20staff", "INSERT INTO DISCOUNT_CATEGORY VALUES ('J-DC1', 'J STAFF DISCOUNT')", "InsertDiscCateg('J STAFF DISCOUNT','J-DC1');")>
    <InlineData("NS-GetProcedureList", "CatCode=J-PC1&oucode=J-LAB1&searchval=j%20cbc&shortnm=Y&DoCode=&favChkd=false&ConsultType=O&HoCode=H1", "INSERT INTO PROCEDURE_CATEGORY VALUES ('J-PC1', 'J HAEMATOLOGY', 'LAB', 'J-LAB1');;INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_ALIAS, PC_CODE, PDC_CPTCODE) VALUES ('J-PR3', 'J CBC', 'JCBC', 'J-PC1', '85025');;INSERT INTO PROCEDURE_RATE VALUES ('J-PR3', 'H1', 200)", "InsertProcList('J CBC (JCBC)','J-PR3','','','LAB','','200.00','85025','');")>
    <InlineData("NS-GetNurseProcedureList", "OuCode=J-OU1&searchval=j%20dressing", "INSERT INTO PROCEDURES (PD_CODE, PDC_DESC, PDC_ALIAS, PDC_NURSEPROC) VALUES ('J-PR4', 'J DRESSING', 'JDRS', 'Y')", "InsertProcList('J DRESSING (JDRS)','J-PR4');")>
    <InlineData("NS-GetProcedureTime", "searchval=j%20morning", "INSERT INTO PROC_PICKUP_TIME VALUES ('J-PP1', 'J MORNING PICKUP', '08:00')", "InsertPickupTime('J MORNING PICKUP','J-PP1','08:00');")>
    <InlineData("NS-GetCategoryList", "labCode=J-LAB2&searchval=micro", "INSERT INTO PROCEDURE_CATEGORY VALUES ('J-PC2', 'J MICROBIOLOGY', 'LAB', 'J-LAB2')", "InsertProcData('J MICROBIOLOGY','J-PC2');")>
    <InlineData("NS-GetMedicineList", "PharmCode=J-PH1&searchval=j%20paracetamol&GenCode=&LooseStatus=N", "INSERT INTO GENERIC VALUES ('J-CM1', 'J PARACETAMOL', 'N');;INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, ITC_ALIAS, CM_CODE) VALUES ('J-IT1', 'J PARACETAMOL 500', 'JPCM', 'J-CM1');;INSERT INTO PHARMACY VALUES ('J-PH1', 'J PHARMACY ONE', 'J-OUP1');;INSERT INTO ITEM_BATCH_STOCK (OU_CODE, IT_CODE, ITC_BATCHNO, ITN_QTY, ITN_MRP) VALUES ('J-OUP1', 'J-IT1', 'B1', 10, 2.5)", "InsertMedicines('J PARACETAMOL 500','J-IT1','J PARACETAMOL','J-CM1','2.50', 'N', '0.00','','0.00','0.00');""><span style='color:red'>J PARACETAMOL</span> 500(<span style='color:red'>J PARACETAMOL</span>)<span style='color:gray;margin-left: 7px;'>(JPCM)</span>  <span style=''>( Stock: 10.00 )</span>")>
    <InlineData("NS-GetMedicineIV", "Filter=normal%20saline", "INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, ITC_IVFLUID) VALUES ('J-IT2', 'J NORMAL SALINE', 'Y')", "InsertMedicines('J NORMAL SALINE','J-IT2');")>
    <InlineData("NS-GetActiveDoctorList", "Word=j%20kumar&DpCode=J-DP1", "INSERT INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('J-SP1', 'J CARDIOLOGY', 'J-DP1');;INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC) VALUES ('J-DP1', 'J MEDICINE');;INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE, DOC_STATUS) VALUES ('J-D2', 'J KUMAR', 'J-SP1', 'Y')", "InsertDoctor('J KUMAR','J-D2');")>
    <InlineData("EMR-GetTemplategroup", "Word=j%20disch&CallFrom=J-EMR&type=J-T", "INSERT INTO TEMPLATE_TYPE (TTN_CODE, TTC_DESC, TTC_UNIQUEID, TTC_CALLFROM, TTC_TYPE) VALUES (9101, 'J DISCHARGE NOTES', 'J-UID1', 'J-EMR', 'J-T')", "InsertTemplateType('J DISCHARGE NOTES','J-UID1','9101');")>
    <InlineData("Laundry-Departments", "Filter=j%20laundry", "INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC) VALUES ('J-DP9', 'J LAUNDRY DEPT')", "InsertDepartments('J-DP9','J LAUNDRY DEPT');")>
    <InlineData("Laundry-GetDEPT_NSnames", "type=N&Filter=j%20east&senderName=txtWard", "INSERT INTO OUTLET (OU_CODE, OUC_DESC, OUC_TYPE) VALUES ('J-OU9', 'J EAST WING', 'N')", "InsertDepartmentNursingStation('J-OU9','J EAST WING','txtWard');")>
    <InlineData("NS-GetPharmacy", "Word=j%20main&PharmCode=J-PH9", "INSERT INTO PHARMACY VALUES ('J-PH9', 'J MAIN PHARMACY', 'J-OU8')", "title='Default Refund Pharmacy'")>
    <InlineData("EMR-GetCheckListMastPage", "Word=j%20fall", "INSERT INTO CHECKLIST (CK_CODE, CKL_NAME) VALUES ('J-CK1', 'J FALL RISK')", "InsertCheckListMast('J%20FALL%20RISK','J-CK1');")>
    <InlineData("NS-GetBagNumber", "Word=J-BAG1&Pt_No=J-P9&IpNo=", "INSERT INTO BB_COMPONENT_STOCK (BCSD_FINALBAGNO, BC_CODE, PT_NO, IP_NO, MH_CODE) VALUES ('J-BAG1', 'J-BC1', 'J-P9', 'J-IP9', 'H1')", "InsertBagDetails('J-BAG1');")>
    <InlineData("NS-LoadBloodComponent", "sWord=j%20packed", "INSERT INTO BB_COMPONENT (BC_CODE, BCC_COMPONENTNAME) VALUES ('J-BC1', 'J PACKED CELLS')", "InsertBloodComponents('J-BC1','J PACKED CELLS');")>
    <InlineData("NS-LoadBloodBankDetails", "sWord=J-BAG2&Pt_No=J-P9&IpNo=J-IP9", "INSERT INTO BB_COMPONENT_STOCK (BCSD_FINALBAGNO, BC_CODE, BG_CODE, PT_NO, IP_NO, MH_CODE) VALUES ('J-BAG2', 'J-BC1', 'O+', 'J-P9', 'J-IP9', 'H1')", "','','','O+');"">")>
    <InlineData("NS-GetMedication", "ptno=J-P8&Filter=j%20amox", "INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC) VALUES ('J-IT4', 'J AMOXICILLIN');;INSERT INTO PHARMACY_BILL (BMC_SLNO, BM_NO, PT_NO) VALUES ('J-BMC8', 'J-BM8', 'J-P8');;INSERT INTO PHARMACY_BILL_ITEM (BMC_SLNO, IT_CODE, ITN_QTY) VALUES ('J-BMC8', 'J-IT4', 1)", "InsertMedication('J AMOXICILLIN','J-IT4');")>
    <InlineData("NS-GetExtraFoodTypeList", "searchval=orange%20juice&DgCode=&CsCode=", "INSERT INTO FOOD_ITEM (FI_CODE, FIC_DESC, FIC_ALIAS) VALUES ('J-FI1', 'J ORANGE JUICE', 'JOJ')", "InsertExtraFoodTypeList('J ORANGE JUICE','J-FI1','")>
    <InlineData("NS-GetInOutItemList", "sWord=j%20urine&InOutType=O", "INSERT INTO INOUT_ITEM (IT_NO, ITEM, INC_TYPE) VALUES ('J-IO1', 'J URINE', 'O')", "InsertInOutList('J URINE','J-IO1','N');")>
    <InlineData("NS-GetInOutItemListByField", "sWord=j%20oral&sField=FIFTHIN&sInOutKey=J-K1", "INSERT INTO INOUT_ITEM (IT_NO, ITEM, INC_TYPE, INC_FIELD, INC_KEY) VALUES ('J-IO2', 'J ORAL FLUID', 'I', 'FIRSTIN', 'J-K1')", "InsertInOutList('J ORAL FLUID','J-IO2','FIFTHIN');")>
    <InlineData("NS-GetFrequency", "Filter=j%20twice", "INSERT INTO DOSAGE_FREQUENCY (DS_CODE, DSC_ALIAS, FM_CODE, DSN_QTY, DSC_FIRSTDOSE) VALUES ('J-DS1', 'J TWICE DAILY', 'J-FM1', 2, '08:00')", "InsertFrequency('J TWICE DAILY','J-FM1','J-DS1','2.00','08:00');")>
    <InlineData("NS-ProceudreFrequencyList", "Filter=j%20hourly", "INSERT INTO FREQUENCY (FM_CODE, FMC_DESC) VALUES ('J-FM2', 'J HOURLY')", "InsertProcedureFrequency('J HOURLY','J-FM2');")>
    <InlineData("NS_GetAnesthesiaType", "Word=j%20spinal", "INSERT INTO ANAESTHESIA_TYPE (AN_CODE, ANC_DESC) VALUES ('J-AN1', 'J SPINAL')", "InsertAnestesiaType('J SPINAL','J-AN1');")>
    <InlineData("NS_getUnit", "Word=j%20mg", "INSERT INTO UNIT (UT_CODE, UTC_DESC) VALUES ('J-UT1', 'J MG')", "InsertUnit('J MG','J-UT1');")>
    <InlineData("NS-GetDeliveryType", "Word=j%20caesar", "INSERT INTO DELIVERY_TYPE VALUES ('J-DT1', 'J CAESAREAN')", "InsertDeliveryType('J CAESAREAN','J-DT1');")>
    <InlineData("NS-GetDietGroupCombList", "searchval=j%20soft&DgCode=J-DG1&CsCode=J-CS1", "INSERT INTO DIET_SUPPLY_TIME (CS_CODE, CSC_DESC, DG_CODE) VALUES ('J-CS1', 'J BREAKFAST', 'J-DG1');;INSERT INTO DIET_TYPE (DT_CODE, DTC_DESC, DTC_ALIAS, CS_CODE) VALUES ('J-DT9', 'J SOFT DIET', 'JSD', 'J-CS1')", "InsertDietTypeList('J SOFT DIET','J-DT9');")>
    <InlineData("NS-NursingstationList", "searchval=j%20south&Outlet=J-OU7&RtCode=", "INSERT INTO NURSING_STATION (NS_CODE, NSC_DESC, OU_CODE) VALUES ('J-NS7', 'J SOUTH WARD', 'J-OU7')", "InsertNSList('J SOUTH WARD','J-NS7');")>
    <InlineData("PHY_GetProcedures", "AllProcedure=Y&DoCode=D1&sWord=j%20ultra", "INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES ('J-PR5', 'J ULTRASOUND THERAPY')", "InsertProcedure('J ULTRASOUND THERAPY','J-PR5');")>
    <InlineData("PHY_GetProcedures", "PhysioCode=J-PHY1&PsnNo=2&sWord=j%20wax&Resultdate=", "INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES ('J-PR6', 'J WAX BATH');;INSERT INTO PHYSIO_PROCEDURE (PHYSIOCODE, PD_CODE, PSN_NO) VALUES ('J-PHY1', 'J-PR6', 2)", "InsertProcedure('J WAX BATH','J-PR6');")>
    <InlineData("PHY_GetPhysioTherapist", "", "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DOC_PHYSIO) VALUES ('J-D5', 'J PHYSIO DOC', 'Y')", "<li data-docode=J-D5 data-docname='J PHYSIO DOC'>")>
    <InlineData("PHY_GetPhysioEquipments", "", "INSERT INTO EQUIPMENT (EQ_CODE, EQ_NAME, EQ_TYPE) VALUES ('J-EQ1', 'J TENS MACHINE', 'PHYSIO')", "<li data-eqcode=J-EQ1 data-eqname='J Tens Machine'>")>
    <InlineData("NS-GetDoctorListVerbal", "DoCode=J-D6&Word=j%20verbal", "INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('J-D6', 'J VERBAL DOC')", "InsertDoctor('J VERBAL DOC','J-D6');")>
    <InlineData("RAD-GetRemarks", "Word=j%20handle", "INSERT INTO REMARKS_MASTER VALUES ('J-RK1', 'J HANDLE WITH CARE')", "InsertRemarks('J HANDLE WITH CARE','J-RK1');")>
    Public Sub LookupListsTheRowsThatHoldTheWord(ByVal reqType As String, ByVal query As String, ByVal rows As String, ByVal expected As String)
        ' Rows run in the order written, which matters where one row refers to another. In the
        ' multi-procedure case, the TAX row 'J-TX1' goes in before the procedure that names it,
        ' and the rate row comes last. RemoveEmptyEntries drops any empty piece, so a single
        ' statement with no ";;" runs once and a trailing ";;" adds no blank statement.
        For Each statement As String In rows.Split(New String() {";;"}, StringSplitOptions.RemoveEmptyEntries)
            ' Each piece is handed to the fixture as one statement; a failing insert throws here,
            ' before any request is made.
            app.Sql(statement)
        Next
        ' Signs in only after the rows exist, and disposes the client once the single answer has
        ' been checked.
        Using client = app.SignedInClient()
            ' Assert.Contains is a substring check, so "expected" may be a fragment, such as the
            ' tail "','','','O+');\">" or a title attribute. Several cases expect stored numbers
            ' with two decimals (a rate of 150 as '150.00', an MRP of 2.5 as '2.50'). The
            ' InOut-by-field case expects the requested sField 'FIFTHIN' rather than the row's
            ' stored 'FIRSTIN'.
            Assert.Contains(expected, app.Ask(client, reqType, query))
        End Using
    End Sub

    ''' <summary>
    ''' One pharmacy bill with one line for the item; the answer must list that bill as a table row
    ''' and carry hidden fields for it.
    ''' </summary>
    <Fact>
    Public Sub MedItemwiseBillListsTheBillsOfTheItem()
        ' The item's description comes back later in the hidden 'hdnitdesc' field, so it must
        ' match the expected text exactly.
        app.Sql("INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC) VALUES ('J-IT3', 'J CETIRIZINE 10MG')")
        ' Positional insert. The second value, 'J WARD PHARMACY', is the name expected in the last
        ' asserted cell, linked from the bill through PH_CODE 'J-PH3'.
        app.Sql("INSERT INTO PHARMACY VALUES ('J-PH3', 'J WARD PHARMACY', 'J-OUP3')")
        ' The bill links the inpatient number and pharmacy that the request and the table row use.
        ' BMC_SLNO is the key the bill line joins on and that the hidden field echoes.
        app.Sql("INSERT INTO PHARMACY_BILL (BMC_SLNO, BM_NO, BMD_DATE, IP_NO, PH_CODE, BMC_CACR, BMC_BILLTYPE) VALUES ('J-BMC3', 'J-BM3', '2026-03-04 09:05:00', 'J-IP000003', 'J-PH3', 'CR', 'J-IP BILL')")
        ' The bill line ties the item to bill 'J-BMC3' and gives the batch and expiry that appear
        ' in the row.
        app.Sql("INSERT INTO PHARMACY_BILL_ITEM (BMC_SLNO, IT_CODE, ITC_BATCHNO, ITD_EXPDATE, ITN_QTY) VALUES ('J-BMC3', 'J-IT3', 'J-BT3', '2027-05-31', 2)")
        Using client = app.SignedInClient()
            ' ip_no and itcode match the inserted bill and item. Both pharmacy outlet codes are
            ' sent empty.
            Dim answer As String = app.Ask(client, "NS_GetMedItemwiseBill", "ip_no=J-IP000003&itcode=J-IT3&PharmOuCode=&PharmDefaultOuCode=")
            ' Cells in order: running number 1, bill number, bill date-time, bill type, batch,
            ' expiry, pharmacy name. The stored ISO date-time must come back day/month/year on a
            ' 12-hour clock with AM/PM, and the expiry as day/month/year with no time.
            Assert.Contains("<tr><td style='white-space:initial'>1</td><td style='white-space:initial'>J-BM3</td><td style='white-space:initial'>04/03/2026 09:05:00 AM</td><td style='white-space:initial'>J-IP BILL</td><td style='white-space:initial'>J-BT3</td><td style='white-space:initial'>31/05/2027</td><td style='white-space:initial'>J WARD PHARMACY</td>", answer)
            ' The bill's serial key is echoed in a double-quoted hidden input, separate from the
            ' visible bill number 'J-BM3'.
            Assert.Contains("<input type='hidden' id='hdnIbmcslno' value=""J-BMC3"" />", answer)
            Assert.Contains("<input type='hidden' id='hdnitdesc' value=""J CETIRIZINE 10MG"" />", answer)
        End Using
    End Sub

    ''' <summary>
    ''' Two beds in the same ward and room type, one available and one occupied, show how AllBed
    ''' filters the search.
    ''' </summary>
    <Fact>
    Public Sub BedTypeSearchListsTheBedsOfTheWord()
        ' The ward description is expected as the second cell of the bed's row.
        app.Sql("INSERT INTO NURSING_STATION (NS_CODE, NSC_DESC, OU_CODE) VALUES ('J-NS9', 'J West Ward', 'J-OU6')")
        ' RTC_ICU 'Y' and RC_CODE 'J-RC9' are expected back as data-ICU and data-roomcategory on
        ' the bed cell.
        app.Sql("INSERT INTO ROOM_TYPE (RT_CODE, RTC_DESC, RC_CODE, RTC_ICU) VALUES ('J-RT9', 'J Suite', 'J-RC9', 'Y')")
        ' Available ('A') and flagged VIP; it is the only bed expected in the first answer.
        app.Sql("INSERT INTO BED (BD_CODE, BDC_NO, RT_CODE, NS_CODE, BDC_OCCUP, BDC_VIPBED) VALUES ('J-B9', 'J901A', 'J-RT9', 'J-NS9', 'A', 'Y')")
        ' Occupied ('O'), so it should appear only when AllBed is 'Y'.
        app.Sql("INSERT INTO BED (BD_CODE, BDC_NO, RT_CODE, NS_CODE, BDC_OCCUP) VALUES ('J-B10', 'J901B', 'J-RT9', 'J-NS9', 'O')")
        Using client = app.SignedInClient()
            ' "J901" is a prefix of both bed numbers, so the word alone would match both beds.
            Dim answer As String = app.Ask(client, "NS-BedTypeSearch", "Seach_Data=J901&callfrom=&ptno=&AllBed=N&NsCode=J-NS9")
            ' The room type cell is expected as the description followed by two spaces, and
            ' shared-bed and category-change flags as 'N'.
            Assert.Contains("<td data-bedcode='J-B9' data-sharedbed='N' data-multioccup='' data-roomcategory='J-RC9' data-roomtype='J-RT9' data-ShareZero='' data-ICU='Y' data-CATGCHNGE='N' data-SHAREDROOMTYPE=''>J901A</td><td>J West Ward</td><td>J Suite  </td>", answer)
            ' The VIP legend is expected when the only bed listed carries the VIP flag.
            Assert.Contains("<div id='viplegend' class='VIP'>VIP</div>", answer)
            ' AllBed "N" keeps the available beds only.
            Assert.DoesNotContain("J-B10", answer)
            ' With AllBed "Y", the same word also lists the occupied bed.
            Assert.Contains("J-B10", app.Ask(client, "NS-BedTypeSearch", "Seach_Data=J901&callfrom=&ptno=&AllBed=Y&NsCode=J-NS9"))
            ' A word that matches no bed gives a message instead of rows.
            Assert.Contains("No bed/room found on search", app.Ask(client, "NS-BedTypeSearch", "Seach_Data=J-NOSUCHBED&callfrom=&ptno=&AllBed=Y&NsCode=J-NS9"))
        End Using
    End Sub

    ''' <summary>
    ''' The same request gives different beds depending on the hospital code signed in with, which
    ''' selects the IP_PARAMETERS row.
    ''' </summary>
    <Fact>
    Public Sub BedAllocationForAVipFollowsTheHospitalsMultipleOccupancy()
        app.Sql("INSERT INTO NURSING_STATION (NS_CODE, NSC_DESC, OU_CODE) VALUES ('J-NSV', 'J Vip Ward', 'J-OUV')")
        app.Sql("INSERT INTO ROOM_TYPE (RT_CODE, RTC_DESC, RC_CODE) VALUES ('J-RTV', 'J Royal', 'J-RCV')")
        ' The shared bed is occupied and the other is free; both match the word "JV0".
        app.Sql("INSERT INTO BED (BD_CODE, BDC_NO, RT_CODE, NS_CODE, BDC_OCCUP, BDC_SHAREDBED) VALUES ('J-BV1', 'JV01', 'J-RTV', 'J-NSV', 'O', 'Y'), ('J-BV2', 'JV02', 'J-RTV', 'J-NSV', 'A', 'N')")
        ' The occupied shared bed is held by a patient ('P'), not by the VIP patient being
        ' allocated.
        app.Sql("INSERT INTO RMALL (BD_CODE, IP_NO, PT_NO, RMC_OCCUPBY) VALUES ('J-BV1', 'J-IPV0', 'J-PV0', 'P')")
        ' PTTYPE 'VI' marks the patient sent as ptno in the query.
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTTYPE) VALUES ('J-PV1', 'J Vip', 'VI')")
        ' One parameter row per hospital code: 'J-HV' with IPC_BED 'Y' and 'J-HN' with 'N'.
        app.Sql("INSERT INTO IP_PARAMETERS (MH_CODE, IPC_BED) VALUES ('J-HV', 'Y'), ('J-HN', 'N')")
        ' Shared by both sign-ins so that only the hospital code differs. callfrom=BEDALLOC and
        ' AllBed is left empty.
        Dim query As String = "Seach_Data=JV0&callfrom=BEDALLOC&ptno=J-PV1&AllBed=&NsCode=J-NSV"
        ' Under the 'Y' hospital, the occupied shared bed is offered with data-multioccup and
        ' data-ShareZero both 'Y'.
        Using client = app.SignedInClient(hoCode:="J-HV")
            Dim answer As String = app.Ask(client, "NS-BedTypeSearch", query)
            Assert.Contains("<td data-bedcode='J-BV1' data-sharedbed='Y' data-multioccup='Y' data-roomcategory='J-RCV' data-roomtype='J-RTV' data-ShareZero='Y'", answer)
            ' The shared bed ends with the "S" marker and the occupied-bed icon.
            Assert.Contains("<b class='SharedBed' style='float:left;'>S</b><img src='../img/Admit.png' style='float:left;right: 48px;' title='Occupied Bed'></img> </td></tr>", answer)
        End Using
        ' Under the 'N' hospital, only the free bed is offered, with data-multioccup 'N', and the
        ' occupied shared bed is absent.
        Using client = app.SignedInClient(hoCode:="J-HN")
            Dim answer As String = app.Ask(client, "NS-BedTypeSearch", query)
            Assert.Contains("<td data-bedcode='J-BV2' data-sharedbed='N' data-multioccup='N'", answer)
            Assert.DoesNotContain("J-BV1", answer)
        End Using
    End Sub

    ''' <summary>
    ''' Both beds belong to the same admission. Only the one held by a bystander should be listed
    ''' for release.
    ''' </summary>
    <Fact>
    Public Sub BedReleaseByStanderBedsListsTheBystandersBeds()
        app.Sql("INSERT INTO NURSING_STATION (NS_CODE, NSC_DESC, OU_CODE) VALUES ('J-NS8', 'J Rose Ward', 'J-OU5')")
        ' RTC_ALIAS 'J TWIN' is what the third cell shows, not the longer description.
        app.Sql("INSERT INTO ROOM_TYPE (RT_CODE, RTC_DESC, RTC_ALIAS, RC_CODE) VALUES ('J-RT8', 'J Twin Room', 'J TWIN', 'J-RC8')")
        app.Sql("INSERT INTO BED (BD_CODE, BDC_NO, RT_CODE, NS_CODE, BDC_OCCUP) VALUES ('J-B81', 'J801A', 'J-RT8', 'J-NS8', 'O'), ('J-B82', 'J801B', 'J-RT8', 'J-NS8', 'O')")
        ' Occupied-by 'P' for the patient's bed and 'B' for the bystander's. The assertions expect
        ' only the 'B' bed.
        app.Sql("INSERT INTO RMALL (BD_CODE, IP_NO, PT_NO, RMC_OCCUPBY) VALUES ('J-B81', 'J-IP8', 'J-P8', 'P'), ('J-B82', 'J-IP8', 'J-P8', 'B')")
        Using client = app.SignedInClient()
            ' Seach_Data is empty, so the beds are chosen by IPNO and ptno alone.
            Dim answer As String = app.Ask(client, "NS-BedReleaseByStanderBeds", "IPNO=J-IP8&Seach_Data=&ptno=J-P8")
            Assert.Contains("<td data-bedcode='J-B82' data-roomcategory='J-RC8' data-roomtype='J-RT8'>J801B</td><td>J Rose Ward</td><td>J TWIN</td>", answer)
            Assert.DoesNotContain("J-B81", answer)
        End Using
    End Sub

    ''' <summary>
    ''' One physiotherapy request with a diagnosis and one procedure session. A visit day inside the
    ''' request's period shows them, and a day after the period shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PhysioResultShowsTheRequestOfTheDay()
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('J-D7', 'J REQUESTER')")
        ' Positional insert: code, patient, requesting doctor, visit, start date, end date and
        ' treatment text. The start date and treatment are asserted below.
        app.Sql("INSERT INTO PHYSIOTHERAPY VALUES ('J-PHY2', 'J-P7', 'J-D7', 'J-VS77', '2026-02-01', '2026-02-10', 'J heat therapy')")
        ' Diagnosis name and remark, expected as "name(remark)".
        app.Sql("INSERT INTO PHYSIO_DIAGNOSIS VALUES ('J-PHY2', 'J-Low back pain', 'acute')")
        app.Sql("INSERT INTO PROCEDURES (PD_CODE, PDC_DESC) VALUES ('J-PR7', 'J-IFT')")
        ' One session row with remark '10min', hence "J-IFT(10min)," and a count of 1.
        app.Sql("INSERT INTO PHYSIO_PROCEDURE (PHYSIOCODE, PD_CODE, PSN_NO, PPD_DATE, PHY_REMARKS) VALUES ('J-PHY2', 'J-PR7', 1, '2026-02-05', '10min')")
        Using client = app.SignedInClient()
            ' VisitDate is day/month/year and falls between the request's start and end dates.
            Dim answer As String = app.Ask(client, "LoadPhysioResultofpatient", "PT_NO=J-P7&VisitDate=05/02/2026&DoCode=D1")
            ' The requesting doctor's name is expected with a "Dr." prefix.
            Assert.Contains("Requested Doctor:</td><td><b>Dr.J REQUESTER</b>", answer)
            ' The stored ISO start date must come back as day/month/year.
            Assert.Contains("Start Date:</td><td><b>01/02/2026</b>", answer)
            Assert.Contains("$('#txtTreatment').html('J heat therapy');", answer)
            ' VB strings have no escapes, so "\r\n" here means the literal backslash characters in
            ' the script, after a space.
            Assert.Contains("$('#txtDiagnosis').text('J-Low back pain(acute) \r\n');", answer)
            ' Each procedure is written as "name(remark)," with a trailing comma, even when there
            ' is only one.
            Assert.Contains("$('#txtProcedures').html('J-IFT(10min),');", answer)
            ' The hidden count equals the number of procedure sessions: one row gives '1'.
            Assert.Contains("$('#hidphysiocnt').val('1');", answer)
            ' A day outside the request's period finds nothing.
            Assert.Equal("", app.Ask(client, "LoadPhysioResultofpatient", "PT_NO=J-P7&VisitDate=05/03/2026&DoCode=D1"))
        End Using
    End Sub

End Class
