Imports System.Globalization

''' <summary>The nurse station's patient lists, bed status, relieve requests and session settings (group J).</summary>
<Collection("App")>
Public Class NurseStationTests

    ''' <summary>
    ''' The one fixture of the xUnit "App" collection, given to the constructor. Every test seeds
    ''' rows and sends requests through it, so each test puts its own prefix on its codes to keep
    ''' its rows apart from those of the other tests.
    ''' </summary>
    Private ReadOnly app As AppFixture

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    ''' <summary>An outlet with a nursing station, a room type and a room; prefix keeps the codes apart.</summary>
    Private Sub Ward(ByVal prefix As String)
        ' The outlet, bed and admission rows all carry hospital code H1. The room type points at
        ' room category J-RC, the category that BedStatusFiltersTheBeds filters on with Rc_Code.
        app.Sql("INSERT INTO OUTLET (OU_CODE, OUC_DESC, OUC_TYPE, MH_CODE) VALUES (@p0, @p1, 'N', 'H1')", prefix & "-OU", prefix & " Outlet")
        app.Sql("INSERT INTO NURSING_STATION (NS_CODE, NSC_DESC, OU_CODE) VALUES (@p0, @p1, @p2)", prefix & "-NS", prefix & " Ward", prefix & "-OU")
        ' The room type's description, the prefix followed by Deluxe, is what the bed status page
        ' shows as the room header.
        app.Sql("INSERT INTO ROOM_TYPE (RT_CODE, RTC_DESC, RC_CODE, RTC_BEDRELEASEFROM) VALUES (@p0, @p1, 'J-RC', 'NS')", prefix & "-RT", prefix & " Deluxe")
        app.Sql("INSERT INTO ROOM (RM_CODE, RMC_DESC, RT_CODE, NS_CODE) VALUES (@p0, @p1, @p2, @p3)", prefix & "-RM", prefix & " Room", prefix & "-RT", prefix & "-NS")
    End Sub

    ''' <summary>
    ''' The bed code is bound twice, as BD_CODE and as BDC_NO. occup goes to BDC_OCCUP and reqStatus
    ''' to REQ_STATUS. If(ns, ...) puts the bed on the ward's own station unless ns is given; for
    ''' example, ns:="J-PN-NS2" moves J-PN-B2 to the second station.
    ''' </summary>
    Private Sub Bed(ByVal prefix As String, ByVal code As String, ByVal occup As String, Optional ByVal reqStatus As String = Nothing, Optional ByVal ns As String = Nothing)
        app.Sql("INSERT INTO BED (BD_CODE, BDC_NO, RM_CODE, RT_CODE, NS_CODE, MH_CODE, BDC_OCCUP, REQ_STATUS) VALUES (@p0, @p0, @p1, @p2, @p3, 'H1', @p4, @p5)",
                code, prefix & "-RM", prefix & "-RT", If(ns, prefix & "-NS"), occup, reqStatus)
    End Sub

    ''' <summary>A patient admitted (discharged when disc is given) and allotted the bed.</summary>
    Private Sub Admit(ByVal ipNo As String, ByVal ptNo As String, ByVal name As String, ByVal bed As String, Optional ByVal by As String = "P", Optional ByVal disc As Object = Nothing, Optional ByVal curStatus As String = Nothing, Optional ByVal released As Object = Nothing)
        ' Every patient is female, aged 34 years and 5 days. The patient list renders this as 34Y
        ' 5D / Female.
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTC_SEX, PTN_YEARAGE, PTN_DAYAGE) VALUES (@p0, @p1, 'F', 34, 5)", ptNo, name)
        ' Each admission has the same fixed admit time, 10:00. The lists print it day first, with
        ' or without the time. disc fills IPD_DISC and curStatus fills IPC_CURSTATUS.
        app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE, IPD_DISC, IPC_CURSTATUS, IPC_MHCODE, IPC_REASON) VALUES (@p0, @p1, 'J-DOC', @p2, @p3, @p4, 'H1', 'J Fever')",
                ipNo, ptNo, New Date(2026, 3, 4, 10, 0, 0), disc, curStatus)
        ' The bed allotment starts at the admit time. released fills the release date. by fills
        ' RMC_OCCUPBY: "P" by default, and "B" where a test wants a bystander occupancy, which bed
        ' status counts under Bystander.
        app.Sql("INSERT INTO RMALL (BD_CODE, IP_NO, PT_NO, RMD_ALLOTDATE, RMD_RELESEDATE, RMC_OCCUPBY) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                bed, ipNo, ptNo, New Date(2026, 3, 4, 10, 0, 0), released, by)
    End Sub

    Private Sub Doctor()
        ' INSERT IGNORE lets every test call Doctor without failing once the J-DOC row already
        ' exists.
        app.Sql("INSERT IGNORE INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('J-DOC', 'J Grey')")
    End Sub

    <Fact>
    Public Sub PatientListShowsTheOutletsAdmissions()
        Doctor()
        Ward("J-PL")
        Bed("J-PL", "J-PL-B1", "O")
        Admit("J-PL-IP1", "J-PL-P1", "J Anna", "J-PL-B1")
        Using client = app.SignedInClient()
            ' The admission is found through the outlet code alone. The ward's bed and room link
            ' it to J-PL-OU.
            Dim answer As String = app.Ask(client, "NS-PatientList", "Ou_Code=J-PL-OU")
            ' The expected markup is matched character for character, including the spacing
            ' between attributes, so it is copied exactly as the page emits it.
            Assert.Contains("<tr style='cursor:default' data-ipno='J-PL-IP1'data-ptno='J-PL-P1' data-docode='J-DOC' data-admitdate='04/03/2026' data-bdcode='J-PL-B1' data-rtcode='J-PL-RT'  >", answer)
            Assert.Contains("<span class='spnPatientName'>J Anna</span></td>", answer)
            Assert.Contains("<td><span style='color:orangered;'>34</span>Y <span style='color:orangered;'>5</span>D / Female</td>", answer)
            ' The cell with class tdPntName holds the room description, not the patient's name.
            Assert.Contains("<td class='tdPntName' style='max-width: 100px;'>J-PL Room</td>", answer)
            Assert.Contains("<td class='tdDoctor'>Dr. J Grey</td>", answer)
            Assert.Contains("<td class='tdReason'>J Fever</td>", answer)
            ' The summary count of 1 is the single admission seeded for this outlet.
            Assert.Contains("<div class='SummaryCount'>1</div>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub PatientListOfANursingStationLeavesTheOthersOut()
        Doctor()
        Ward("J-PN")
        ' A second station in the same outlet. Bed J-PN-B2 is placed on it through the ns
        ' argument.
        app.Sql("INSERT INTO NURSING_STATION (NS_CODE, NSC_DESC, OU_CODE) VALUES ('J-PN-NS2', 'J-PN Ward 2', 'J-PN-OU')")
        Bed("J-PN", "J-PN-B1", "O")
        Bed("J-PN", "J-PN-B2", "O", ns:="J-PN-NS2")
        Admit("J-PN-IP1", "J-PN-P1", "J Ben", "J-PN-B1")
        Admit("J-PN-IP2", "J-PN-P2", "J Cara", "J-PN-B2")
        Using client = app.SignedInClient()
            ' NS_Code narrows the list to one station. The patient on J-PN-NS2 appears, and the
            ' patient on the ward's first station does not.
            Dim answer As String = app.Ask(client, "NS-PatientList-OU-NS", "Ou_Code=J-PN-OU&NS_Code=J-PN-NS2")
            Assert.Contains("J Cara", answer)
            Assert.DoesNotContain("J Ben", answer)
        End Using
    End Sub

    <Fact>
    Public Sub DischargedPatientsShowInsideTheHoursOfTheSetting()
        ' NSDischargePatientToDisplayInHrs is 24 in Web.config.
        Doctor()
        Ward("J-PD")
        ' DISCHARGEDPATIENTS 'Y' in NURSE_PARAM lets this outlet's list include discharged
        ' admissions inside the hours window.
        app.Sql("INSERT INTO NURSE_PARAM (OU_CODE, DISCHARGEDPATIENTS) VALUES ('J-PD-OU', 'Y')")
        Bed("J-PD", "J-PD-B1", "T")
        Bed("J-PD", "J-PD-B2", "A")
        Bed("J-PD", "J-PD-B3", "O")
        ' Discharged 2 hours ago, which is inside the 24-hour window. With its DISCHARGE_BILL row,
        ' this patient's row carries data-dmcslno and the Check Out control.
        Admit("J-PD-IP1", "J-PD-P1", "J Recent", "J-PD-B1", disc:=Date.Now.AddHours(-2), curStatus:="DBC")
        app.Sql("INSERT INTO DISCHARGE_BILL (DMC_SLNO, IP_NO, DMD_DATE) VALUES ('J-PD-DM1', 'J-PD-IP1', NOW())")
        ' Discharged 30 hours ago. That is beyond the 24-hour window, so the patient is left out
        ' of the list.
        Admit("J-PD-IP2", "J-PD-P2", "J Longgone", "J-PD-B2", disc:=Date.Now.AddHours(-30), curStatus:="PCO")
        ' No discharge date is set, so this admission is listed as current and its status shows
        ' under the Reserved legend.
        Admit("J-PD-IP3", "J-PD-P3", "J Staying", "J-PD-B3", curStatus:="DSP")
        Using client = app.SignedInClient()
            Dim answer As String = app.Ask(client, "NS-PatientList", "Ou_Code=J-PD-OU")
            Assert.Contains("J Recent", answer)
            Assert.DoesNotContain("J Longgone", answer)
            ' The DBC status is shown under the Consulted row legend.
            Assert.Contains("<div class='Consulted RowLegend' style='min-width: 64%;'>DBC</div>", answer)
            Assert.Contains("data-dmcslno='J-PD-DM1'", answer)
            Assert.Contains("title='Check Out'", answer)
            Assert.Contains("<div class='Reserved RowLegend' style='min-width: 64%;'>DSP</div>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub CheckOutWaitsForTheGatePassWhereTheHospitalAsksForIt()
        Doctor()
        Ward("J-GP")
        app.Sql("INSERT INTO NURSE_PARAM (OU_CODE, DISCHARGEDPATIENTS) VALUES ('J-GP-OU', 'Y')")
        ' The pass setting is stored for hospital J-GPH. The client signs in with hoCode J-GPH so
        ' that the setting applies to its requests.
        app.Sql("INSERT INTO IP_PARAMETERS (MH_CODE, IPC_PASSISSUE) VALUES ('J-GPH', 'Y')")
        Bed("J-GP", "J-GP-B1", "O")
        Bed("J-GP", "J-GP-B2", "O")
        Admit("J-GP-IP1", "J-GP-P1", "J Pass", "J-GP-B1", curStatus:="DBC")
        Admit("J-GP-IP2", "J-GP-P2", "J Nopass", "J-GP-B2", curStatus:="DBC")
        ' Both admissions have a discharge bill. Only J-GP-DM1 has DMN_PASSISSUE set to 1, so only
        ' its patient should get Check Out.
        app.Sql("INSERT INTO DISCHARGE_BILL (DMC_SLNO, IP_NO, DMD_DATE, DMN_PASSISSUE) VALUES ('J-GP-DM1', 'J-GP-IP1', NOW(), 1), ('J-GP-DM2', 'J-GP-IP2', NOW(), 0)")
        Using client = app.SignedInClient(hoCode:="J-GPH")
            ' Splitting on the opening of each patient row leaves one patient per chunk. Single
            ' then also checks that each name appears in exactly one row.
            Dim rows As String() = app.Ask(client, "NS-PatientList", "Ou_Code=J-GP-OU").Split(New String() {"<tr style='cursor:default'"}, StringSplitOptions.None)
            Assert.Contains("title='Check Out'", rows.Single(Function(r) r.Contains("J Pass")))
            Assert.DoesNotContain("title='Check Out'", rows.Single(Function(r) r.Contains("J Nopass")))
        End Using
    End Sub

    <Fact>
    Public Sub BedStatusTellsEachStateApart()
        Doctor()
        Ward("J-BS")
        ' Each of the eight occupancy codes gets its own bed, named by the code, so the class of
        ' each state can be checked separately.
        Dim states As String() = {"A", "O", "M", "T", "R", "N", "F", "B"}
        For Each s As String In states
            Bed("J-BS", "J-BS-" & s, s)
        Next
        ' This bed has BDC_OCCUP 'A' but REQ_STATUS 'H'. The page gives it the Hold class, not
        ' Available.
        Bed("J-BS", "J-BS-H", "A", "H")
        ' BDC_OCCUP is 'O' here, but the bed's only admission is allotted by "B", so the page
        ' classes it as Bystander rather than occupied.
        Bed("J-BS", "J-BS-Y", "O")
        ' The apostrophe in the name checks the HTML encoding, which turns it into &#39;.
        Admit("J-BS-IP1", "J-BS-P1", "J Dora O'Hara", "J-BS-O")
        Admit("J-BS-IP2", "J-BS-P2", "J Eve", "J-BS-Y", by:="B")
        Using client = app.SignedInClient()
            Dim answer As String = app.Ask(client, "NS-BedStatus", "Ou_Code=J-BS-OU")
            Dim classes As New Dictionary(Of String, String) From {
                {"A", "Available"}, {"O", "occupied"}, {"M", "Multiple"}, {"T", "Discharged"}, {"R", "Renovation"},
                {"N", "NotReady"}, {"F", "Fumigation"}, {"B", "Blocked"}, {"H", "Hold"}, {"Y", "Bystander"}}
            For Each kv In classes
                ' Each state's class appears twice: once in data-statusclass and once in the class
                ' attribute after bedno_clm.
                Assert.Contains("data-bedcode='J-BS-" & kv.Key & "'data-roomcode='J-BS-RT' data-statusclass='" & kv.Value & "' class='bedno_clm " & kv.Value & "' >", answer)
            Next
            Assert.Contains("data-ptno='J-BS-P1' data-ptname='J Dora O&#39;Hara'  data-ipno='J-BS-IP1' data-docode='J-DOC' data-admitdate='04/03/2026'", answer)
            Assert.Contains("<div class='PatDetails' style='display:none' >J-BS-P1   J Dora O&#39;Hara</div>", answer)
            Assert.Contains("<div class='divRoomStatusHeader'>J-BS Deluxe</div>", answer)
            ' Tabs are removed so that only the newline and the spaces are compared. The Bystander
            ' count of 1 matches the single admission allotted by "B".
            Assert.Contains("<div class='SummaryCount'>3</div>" & Environment.NewLine & "         <div class='SummaryNote'>Beds Occupied</div>", answer.Replace(vbTab, ""))
            Assert.Contains("<div class='SummaryCount'>1</div>" & Environment.NewLine & "         <div class='SummaryNote'>Bystander</div>", answer.Replace(vbTab, ""))
        End Using
    End Sub

    <Fact>
    Public Sub BedStatusFiltersTheBeds()
        Doctor()
        Ward("J-BF")
        Bed("J-BF", "J-BF-A", "A")
        Bed("J-BF", "J-BF-H", "A", "H")
        Bed("J-BF", "J-BF-O", "O")
        Bed("J-BF", "J-BF-M", "O")
        Bed("J-BF", "J-BF-S", "O")
        Admit("J-BF-IP1", "J-BF-P1", "J Finn", "J-BF-O")
        Admit("J-BF-IP2", "J-BF-P2", "J Gil", "J-BF-M")
        Admit("J-BF-IP3", "J-BF-P3", "J Hal", "J-BF-M")
        Admit("J-BF-IP4", "J-BF-P4", "J Ian", "J-BF-S", by:="B")
        Using client = app.SignedInClient()
            ' Asks for bed status with a BedOccup filter and joins the bed codes in page order.
            ' The regex takes one character after J-BF-, which fits the five one-letter codes
            ' here. For example, "O" gives "J-BF-O,J-BF-S".
            Dim beds = Function(filter As String)
                           Dim answer As String = app.Ask(client, "NS-BedStatus", "Ou_Code=J-BF-OU&BedOccup=" & filter)
                           Return String.Join(",", Text.RegularExpressions.Regex.Matches(answer, "data-bedcode='(J-BF-.)'").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value))
                       End Function
            ' J-BF-M is occupied but has two current admissions, so it leaves the O list and is
            ' listed under M. The bystander bed S still counts as occupied.
            Assert.Equal("J-BF-O,J-BF-S", beds("O"))
            Assert.Equal("J-BF-M", beds("M"))
            Assert.Equal("J-BF-H", beds("H"))
            ' The held bed keeps BDC_OCCUP 'A', so it is also listed under A.
            Assert.Equal("J-BF-A,J-BF-H", beds("A"))
            ' S: bystanders of admissions not discharged (Oracle SQL: Nvl, Decode, Sysdate, To_Date).
            Assert.Equal("J-BF-S", beds("S"))
            ' A room category narrows the held and the bystander beds too.
            Assert.Equal("J-BF-H", beds("H&Rc_Code=J-RC"))
            ' J-RC2 is a category that no room type seeded here has, so both filters come back
            ' empty.
            Assert.Equal("", beds("H&Rc_Code=J-RC2"))
            Assert.Equal("", beds("S&Rc_Code=J-RC2"))
            ' The setting is restored in Finally, so later tests see 0 even when an assertion in
            ' between fails.
            app.Sql("UPDATE HOSPITAL_SETTINGS SET DichargeHours = 12")
            Try
                Assert.Equal("J-BF-S", beds("S"))
                ' A discharge 20 hours ago lies outside the 12-hour window, so the bystander bed
                ' drops out of S.
                app.Sql("UPDATE IPADMISS SET IPC_STATUS = 'D', IPD_DISC = @p0 WHERE IP_NO = 'J-BF-IP4'", Date.Now.AddHours(-20))
                Assert.Equal("", beds("S"))
            Finally
                app.Sql("UPDATE HOSPITAL_SETTINGS SET DichargeHours = 0")
            End Try
            ' With the setting back at 0 and IP4 discharged, the S filter finds no bed, and the
            ' page answers with its not-available text.
            Assert.Contains("Bed Status Not Avaialbe !", app.Ask(client, "NS-BedStatus", "Ou_Code=J-BF-OU&BedOccup=S"))
        End Using
    End Sub

    <Fact>
    Public Sub RelieveRequestIsRaisedListedClosedAndListedAsCompleted()
        Doctor()
        Ward("J-RR")
        Bed("J-RR", "J-RR-B1", "O")
        Admit("J-RR-IP1", "J-RR-P1", "J Jack O'Neil", "J-RR-B1")
        ' The bill date is listed in the pending request row, in the column before the admit date.
        app.Sql("INSERT INTO DISCHARGE_BILL (DMC_SLNO, IP_NO, DMD_DATE) VALUES ('J-RR-DM1', 'J-RR-IP1', '2026-03-06 11:30:00')")
        Using client = app.SignedInClient()
            ' The request page, asked with no query, carries the remarks box.
            Assert.Contains("<textarea type='text' id='txtRemarks'", app.Ask(client, "NS-RelieveRequest"))
            ' Both close calls share this query and differ only in the remarks appended. %26 keeps
            ' "&" inside the remarks value, and the list later shows it as &amp;.
            Dim request As String = "Ip_no=J-RR-IP1&Pt_no=J-RR-P1&Pt_Name=J%20Jack&DMC_SLNO=J-RR-DM1&BD_CODE=J-RR-B1&RT_CODE=J-RR-RT&RRRemarks="
            ' No request is pending yet for this admission, so this call raises one.
            app.Ask(client, "NS-RelieveRequestClose", request & "relatives%20%26%20friends%20waiting")

            ' The lower-case filter "jack" still finds the patient, whose name has a capital J.
            Dim pending As String = app.Ask(client, "NS-RelieveRequestList", "Ou_Code=J-RR-OU&Filter=jack")
            Assert.Contains("<tr class='RwData' style='cursor:default' data-ipno='J-RR-IP1' data-ptno='J-RR-P1' data-admitdate='04/03/2026 10:00:00' data-bdcode='J-RR-B1' data-rtcode='J-RR-RT'  >", pending)
            Assert.Contains("<td>06/03/2026 11:30:00</td>" & Environment.NewLine & "<td>04/03/2026 10:00:00</td>" & Environment.NewLine & "<td>J-RR-P1</td>", pending)
            Assert.Contains("<td>Dr.J Grey</td>" & Environment.NewLine & "<td style='display:none'>relatives &amp; friends waiting</td>", pending)
            ' A request that is only raised is not in the completed list.
            Assert.DoesNotContain("J-RR-IP1", app.Ask(client, "NS-RelieveRequestCompletedList", "Ou_Code=J-RR-OU&Filter="))
            ' An admission without its date is listed with an empty admit date.
            Bed("J-RR", "J-RR-B2", "O")
            Admit("J-RR-IP2", "J-RR-P2", "J Nil Date", "J-RR-B2")
            app.Sql("UPDATE IPADMISS SET IPD_DATE = NULL WHERE IP_NO = 'J-RR-IP2'")
            ' DMC_SLNO is empty, so there is no bill date. Together with the null admit date, this
            ' gives the two empty cells checked next.
            app.Ask(client, "NS-RelieveRequestClose", "Ip_no=J-RR-IP2&Pt_no=J-RR-P2&Pt_Name=J%20Nil&DMC_SLNO=&BD_CODE=J-RR-B2&RT_CODE=J-RR-RT&RRRemarks=")
            Assert.Contains("<td></td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td>J-RR-P2</td>", app.Ask(client, "NS-RelieveRequestList", "Ou_Code=J-RR-OU&Filter=nil"))
            ' While its request is pending, bed J-RR-B1 shows as Discharged.
            Assert.Contains("data-bedcode='J-RR-B1'data-roomcode='J-RR-RT' data-statusclass='Discharged'", app.Ask(client, "NS-BedStatus", "Ou_Code=J-RR-OU"))

            ' The second call finds the pending request and closes it.
            app.Ask(client, "NS-RelieveRequestClose", request & "gone")
            ' Once closed, the admission leaves the pending list even with an empty filter.
            Assert.DoesNotContain("J-RR-IP1", app.Ask(client, "NS-RelieveRequestList", "Ou_Code=J-RR-OU&Filter="))
            Dim completed As String = app.Ask(client, "NS-RelieveRequestCompletedList", "Ou_Code=J-RR-OU&Filter=J-RR-P1")
            Assert.Contains("data-ipno='J-RR-IP1' data-ptno='J-RR-P1'", completed)
            Assert.Contains("<span class='spnPatientName'>J Jack O&#39;Neil</span>", completed)
            ' Closing the request frees the bed, which now shows as Available.
            Assert.Contains("data-bedcode='J-RR-B1'data-roomcode='J-RR-RT' data-statusclass='Available'", app.Ask(client, "NS-BedStatus", "Ou_Code=J-RR-OU"))
        End Using
    End Sub

    <Fact>
    Public Sub SetOutletSetsTheOutletAndItsPharmacyForLaterRequests()
        app.Sql("INSERT INTO OUTLET (OU_CODE, OUC_DESC, OUC_TYPE) VALUES ('J-SO-OU', 'J Set Outlet', 'N')")
        app.Sql("INSERT INTO NURSE_PARAM (OU_CODE, OU_PHCODE, CN_PHCODE) VALUES ('J-SO-OU', 'J-SO-PH', 'J-SO-CN')")
        Using client = app.SignedInClient()
            ' Before the outlet is set, the module check on the pharmacy pair answers with a reply
            ' starting "1|". After NS_SetOutLet it starts "0|", so setting the outlet also stored
            ' NURSE_PARAM's two pharmacy codes, joined by |.
            Assert.StartsWith("1|", app.Ask(client, "CheckModuleSession", "ModuleCode=PB&CurCode=J-SO-PH|J-SO-CN&CurUserCode="))
            app.Ask(client, "NS_SetOutLet", "Out_Code=J-SO-OU")
            Assert.StartsWith("0|", app.Ask(client, "CheckModuleSession", "ModuleCode=PB&CurCode=J-SO-PH|J-SO-CN&CurUserCode="))
            Assert.StartsWith("0|", app.Ask(client, "CheckModuleSession", "ModuleCode=NS&CurCode=J-SO-OU&CurUserCode="))
        End Using
    End Sub

    <Fact>
    Public Sub SetBillCounterSetsItsOutletForLaterRequests()
        ' Columns by position: the counter code, its description and its outlet. Setting the
        ' counter makes J-BC-OU the session's NS code.
        app.Sql("INSERT INTO BILL_COUNTER VALUES ('J-BC-1', 'J Radiology Counter', 'J-BC-OU')")
        Using client = app.SignedInClient()
            app.Ask(client, "SetBillCounterAndOutLet", "BillCounter=J-BC-1")
            Assert.StartsWith("0|", app.Ask(client, "CheckModuleSession", "ModuleCode=NS&CurCode=J-BC-OU&CurUserCode="))
        End Using
    End Sub

    <Fact>
    Public Sub MedicineListOfAnOutletThatBlocksZeroStockHidesItemsOutOfStock()
        app.Sql("INSERT INTO NURSE_PARAM (OU_CODE, BLOCKZEROSTOCKMEDICINE) VALUES ('J-ZS-OU', 'Y')")
        app.Sql("INSERT INTO GENERIC VALUES ('J-ZS-CM', 'J ZINC SULPHATE', 'N')")
        app.Sql("INSERT INTO ITEM_MASTER (IT_CODE, ITC_DESC, CM_CODE) VALUES ('J-ZS-IT1', 'J ZINC IN STOCK', 'J-ZS-CM'), ('J-ZS-IT2', 'J ZINC OUT OF STOCK', 'J-ZS-CM')")
        ' Both items' stock is held in pharmacy J-ZS-PH, the PharmCode queried. Only J-ZS-IT1 has
        ' any quantity.
        app.Sql("INSERT INTO ITEM_BATCH_STOCK (OU_CODE, IT_CODE, ITN_QTY, ITN_MRP) VALUES ('J-ZS-PH', 'J-ZS-IT1', 4, 1), ('J-ZS-PH', 'J-ZS-IT2', 0, 1)")
        Using client = app.SignedInClient()
            Dim query As String = "PharmCode=J-ZS-PH&searchval=j%20zinc&GenCode=&LooseStatus=N"
            ' No outlet is set yet, so the item with no stock is still listed, marked (No Stock).
            Assert.Contains("(No Stock)", app.Ask(client, "NS-GetMedicineList", query))
            ' J-ZS-OU has BLOCKZEROSTOCKMEDICINE 'Y'. From now on the session's outlet hides items
            ' with no stock.
            app.Ask(client, "NS_SetOutLet", "Out_Code=J-ZS-OU")
            Dim answer As String = app.Ask(client, "NS-GetMedicineList", query)
            Assert.Contains("J ZINC IN STOCK", answer)
            Assert.DoesNotContain("J ZINC OUT OF STOCK", answer)
        End Using
    End Sub

End Class
