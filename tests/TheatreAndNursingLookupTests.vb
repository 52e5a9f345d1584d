''' <summary>The clinical look-ups: OP notes masters, anaesthesia, equipment, salutations, sessions, menus.</summary>
<Collection("App")>
Public Class TheatreAndNursingLookupTests

    Private ReadOnly app As AppFixture

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    ''' <summary>Each look-up lists the rows it keeps, as the link (or row) its page builds, and not the others.</summary>
    <Theory>
    <InlineData("EMR_Anaesthasia", "INSERT INTO ANAESTHESIA_TYPE (AN_CODE, ANC_DESC) VALUES ('H-AN1', 'HANAESGEN')", "Word=HANAES&TblFrom=Y", "InsertAnaesthasia('HANAESGEN','H-AN1');", "H-AS")>
    <InlineData("EMR_Anaesthasia", "INSERT INTO ANAESTHESIA_SERVICE (AS_CODE, AS_DESC) VALUES ('H-AS1', 'HANSERVA')", "Word=HANSERV&ctrlId=txtA", "InsertAnaesthasia('HANSERVA','txtA','H-AS1');", "H-AN")>
    <InlineData("EMR-GetWoundClosure", "INSERT INTO WOUND_CLOSURE (WO_CODE, WO_DESC, DP_CODE) VALUES ('H-WO1', 'HWOUNDA', 'H-DP7'), ('H-WO2', 'HWOUNDB', 'H-DP8')", "Word=HWOUND&Dept=H-DP7", "InsertWoundClosure('HWOUNDA','H-WO1');", "H-WO2")>
    <InlineData("EMR-GetStutureMaterial", "INSERT INTO SUTURE_MATERIAL (SM_CODE, SM_DESC, DP_CODE, SM_STATUS) VALUES ('H-SM1', 'HSUTUREA', 'H-DP7', 'Y'), ('H-SM2', 'HSUTUREB', 'H-DP7', 'N')", "Word=HSUTURE&Dept=H-DP7", "InsertStutureMaterial('HSUTUREA','H-SM1');", "H-SM2")>
    <InlineData("EMR-GetImplants", "INSERT INTO IMPLANT (IMPLANT_CODE, IMPLANT_DESC, IMPLANT_STATUS) VALUES ('H-IM1', 'HIMPLANTA', 'Y'), ('H-IM2', 'HIMPLANTB', 'N')", "Word=HIMPLANT", "InsertImplants('HIMPLANTA','H-IM1');", "H-IM2")>
    <InlineData("EMR-GetOPNotesTemplate", "INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC) VALUES ('H-ODP1', 'HOPDEPT'); INSERT INTO SPECIALITY (SP_CODE, SPC_DESC, DP_CODE) VALUES ('H-OSP1', 'HOPSPEC', 'H-ODP1'); INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('H-OD1', 'HOPSURGEON', 'H-OSP1'); INSERT INTO OPNOTE_TEMPLATE (OT_SLNO, OPDESC, OTC_TYPE, DP_CODE) VALUES (9301, 'HOPTEMPLATEA', 'T', 'H-ODP1'), (9302, 'HOPTEMPLATEB', 'T', 'H-ODP2')", "Type=T&SurCode=H-OD1", "<td>HOPTEMPLATEA</td>", "HOPTEMPLATEB")>
    <InlineData("EMR-GetPreviousOpNotes", "INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('H-OD2', 'HOPDOCTOR'); INSERT INTO OPERATION_NOTES (OTNOTE_CODE, PT_NO, DO_CODE, OPIP, OTD_DATE) VALUES ('H-OT1', 'H-PT1', 'H-OD2', 'IP', '2026-11-02 09:00:00'), ('H-OT2', 'H-PT1', 'H-OD2', 'OP', NOW())", "pt_no=H-PT1&DoCode=H-OD2&OPIP=IP", "InsertOPNotes('HOPDOCTOR','H-OT1');"">02/11/2026 HOPDOCTOR</a>", "H-OT2")>
    <InlineData("NS-GetEquipments", "INSERT INTO EQUIPMENT (EQ_CODE, EQ_NAME, MH_CODE) VALUES ('H-EQ1', 'HEQUIPA', 'H-HO1'), ('H-EQ2', 'HEQUIPB', 'H-HO2')", "Word=HEQUIP", "InsertEquipments('HEQUIPA','H-EQ1');", "H-EQ2")>
    <InlineData("NS-GetSalutationList", "INSERT INTO SALUTATION (SA_CODE, SAC_ALIAS, SAN_ORDER) VALUES ('H-SA1', 'HSALMR', 1)", "Filter=HSAL&UserCode=H-U1", "InsertSalutation('HSALMR','H-SA1');", "H-SA2")>
    <InlineData("NS-GetCallStatus", "INSERT INTO DOCTOR_CALL_STATUS (CALLSTATUS) VALUES ('HCALLATTENDED')", "Word=HCALL&Status=txtSt", "InsertStatus('HCALLATTENDED','txtSt');", "H-")>
    <InlineData("EMR_Physession", "INSERT INTO PHYSIO_SESSION (PSN_SLNO, PSC_DESC) VALUES (9001, 'HPHYSESA')", "Word=HPHYSESA", "InsertSession('HPHYSESA','9001');", "9002")>
    <InlineData("EMR_Physession", "INSERT INTO PHYSIO_SESSION (PSN_SLNO, PSC_DESC) VALUES (9002, 'HPHYSESB')", "Word=HPHYSESB&ctrlId=txtP", "InsertSession('HPHYSESB','txtP','9002');""><span style='color:red'>HPHYSESB</span>", "9001")>
    <InlineData("EMR-DiagnosisPOA", "INSERT INTO POA_MASTER (PA_CODE, PAC_DESC) VALUES ('H9', 'HPOADESC yes'), ('H8', 'HPOAOTHER no')", "Word=H9%20-%20HPOA", "InsertPOA('H9','HPOADESC yes','','','','');", "H8")>
    <InlineData("EMR-GetSubMenuList", "INSERT INTO WEB_SUBMENU (NMAIN_MENU, SUBMENU_NAME, CMODULE) VALUES (9101, 'HSUBMENUA', 'HMOD'), (9102, 'HSUBMENUB', 'HOTHER')", "Module=HMOD&Word=HSUB", "InsertSubMenu('HSUBMENUA','9101');", "9102")>
    <InlineData("EMR-GetWebMenuList", "INSERT INTO WEB_MENU (NSUBMENU_ID, NSUBMENU_NAME, NMAIN_MENU, CMODULE) VALUES (9201, 'HWEBMENUA', 9111, 'HMOD'), (9202, 'HWEBMENUB', 9112, 'HMOD')", "Module=HMOD&SubMenuId=9111&Word=HWEB", "InsertWebMenu('HWEBMENUA','9201');", "9202")>
    Public Sub LookupListsTheRowsItKeeps(ByVal reqType As String, ByVal insertSql As String, ByVal query As String, ByVal expected As String, ByVal absent As String)
        ' Each case plants its own H-prefixed rows before asking; where it inserts two, the second
        ' breaks the filter under test, such as wound closure H-WO2 in department H-DP8 while the
        ' query asks for H-DP7, or suture H-SM2 and implant H-IM2 with status N.
        app.Sql(insertSql)
        ' The session arguments also filter: NS-GetEquipments sends only Word=HEQUIP yet must
        ' return H-EQ1 (H-HO1) and not H-EQ2 (H-HO2), matching the second argument here.
        Using client = app.SignedInClient("H-U1", "H-HO1", "H-D1")
            ' When the query carries ctrlId, the control id becomes an extra argument of the
            ' insert call, e.g. InsertSession('HPHYSESB','txtP','9002') against
            ' InsertSession('HPHYSESA','9001'); in the anaesthesia pair, TblFrom=Y is expected to
            ' read ANAESTHESIA_TYPE and its absence ANAESTHESIA_SERVICE, each case checking that
            ' the other table's codes stay out.
            Dim answer As String = app.Ask(client, reqType, query)
            ' Doubled quotes in the expected strings are VB escapes, so cases such as the previous
            ' OP notes also check the text after the onclick attribute closes, there the note date
            ' shown day first before the doctor's name.
            Assert.Contains(expected, answer)
            ' Some absent markers, like H-SA2 and H-, are never inserted; for the rest, OP
            ' templates must drop HOPTEMPLATEB of department H-ODP2 since the surgeon's speciality
            ' sits in H-ODP1, previous notes drop the OP row when OPIP=IP, and menus drop rows of
            ' another module or main menu.
            Assert.DoesNotContain(absent, answer)
        End Using
    End Sub

    <Fact>
    Public Sub MenuListsSayWhenNothingMatches()
        Using client = app.SignedInClient("H-U1", "H-HO1", "H-D1")
            ' A module with no rows yields the No Data Found text from both menu look-ups rather
            ' than an empty answer.
            Assert.Contains("No Data Found", app.Ask(client, "EMR-GetSubMenuList", "Module=HNOMODULE&Word=X"))
            Assert.Contains("No Data Found", app.Ask(client, "EMR-GetWebMenuList", "Module=HNOMODULE&SubMenuId=1&Word=X"))
        End Using
    End Sub

    <Fact>
    Public Sub IcdListListsTheCodesBeginningWithTheFilterAndTheFavouritesWhenAsked()
        ' HZ91 and HZ92 share the HZ9 prefix of the filter; HX91 does not.
        app.Sql("INSERT INTO ICD (IC_CODE, ICC_DESC, ICC_VERSION) VALUES ('HZ91', 'HICDDESCONE', ''), ('HZ92', 'HICDDESCTWO', ''), ('HX91', 'HICDOTHER', '')")
        ' Only HZ92 is a favourite of doctor H-ICD1, which the second request uses.
        app.Sql("INSERT INTO ICD_FAV (DO_CODE, IC_CODE, ICC_VERSION) VALUES ('H-ICD1', 'HZ92', '')")
        Using client = app.SignedInClient("H-U1", "H-HO1", "H-D1")
            Dim answer As String = app.Ask(client, "EMR-GetICDList", "DoCode=H-ICD1&Favourite=false&Filter=HZ9")
            Assert.Contains("InsertICD('HZ91', 'HICDDESCONE');"">", answer)
            ' The matched prefix is wrapped in a red span and the rest of the code follows it.
            Assert.Contains("<span style='color:red'>HZ9</span>1", answer)
            Assert.DoesNotContain("HX91", answer)
            ' Favourite=true limits the list to the doctor's favourites, and ctrlId adds a third
            ' argument to InsertICD.
            Dim favourites As String = app.Ask(client, "EMR-GetICDList", "DoCode=H-ICD1&Favourite=true&Filter=HZ9&ctrlId=txtI")
            Assert.Contains("InsertICD('HZ92', 'HICDDESCTWO', 'txtI');", favourites)
            Assert.DoesNotContain("HZ91", favourites)
        End Using
    End Sub

End Class
