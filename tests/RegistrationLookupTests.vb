''' <summary>The registration look-ups: nationality, state, religion, insurance, occupation...</summary>
<Collection("App")>
Public Class RegistrationLookupTests

    ''' <summary>
    ''' Shared fixture that xUnit hands to every class in the "App" collection; no test here deletes
    ''' its rows, so each case seeds its own codes and search words (H-NC1, HNATIONAA and so on) to
    ''' keep rows from other cases out of its answer.
    ''' </summary>
    Private ReadOnly app As AppFixture

    ''' <summary>
    ''' xUnit passes the collection fixture in through this constructor.
    ''' </summary>
    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    ''' <summary>Each look-up lists the rows whose name holds the typed word, as the link its page script takes.</summary>
    <Theory>
    <InlineData("EMR_GetNationality", "INSERT INTO NATIONALITY (NC_CODE, NCC_NATION) VALUES ('H-NC1', 'HNATIONAA')", "sWord=HNATIONA", "InsertNationality('H-NC1','HNATIONAA');")>
    <InlineData("EMR_GetFNationality", "INSERT INTO NATIONALITY (NC_CODE, NCC_NATION) VALUES ('H-NC2', 'HFNATIONB')", "sWord=HFNATION", "InsertFNationality('H-NC2','HFNATIONB');")>
    <InlineData("EMR_GetDistrict", "INSERT INTO DISTRICT (DISTRICTCODE, DISTRICT) VALUES ('H-DS1', 'HDISTRICTA')", "sWord=HDISTRIC", "InsertDistEmirates('HDISTRICTA','H-DS1');")>
    <InlineData("EMR_GetCity", "INSERT INTO REGION (RG_CODE, RGC_DESC) VALUES ('H-RG1', 'HCITYA')", "sWord=HCITY", "InsertCity('HCITYA','H-RG1');")>
    <InlineData("EMR_GetState", "INSERT INTO STATE (ST_CODE, ST_DESC, NC_CODE) VALUES ('H-ST1', 'HSTATEA', 'H-NC8')", "sWord=HSTATEA", "InsertState('HSTATEA','H-ST1');")>
    <InlineData("BB_GetState", "INSERT INTO STATE (ST_CODE, ST_DESC, NC_CODE) VALUES ('H-ST2', 'HSTATEB', 'H-NC9')", "sWord=HSTATE&NC_CODE=H-NC9", "InsertState('H-ST2','HSTATEB','H-NC9');")>
    <InlineData("TV_GetState", "INSERT INTO STATE (ST_CODE, ST_DESC) VALUES ('H-ST3', 'HSTATEC')", "sWord=HSTATEC&Ctrl=txtS", "InsertState('HSTATEC','H-ST3','txtS');")>
    <InlineData("EMR_GetReligion", "INSERT INTO RELIGION (RELIGIONCODE, RELIGION) VALUES ('H-RL1', 'HRELIGIONA')", "sWord=HRELIGION&Orderby=RELIGIONCODE", "InsertReligion('HRELIGIONA','H-RL1');")>
    <InlineData("EMR_GetOrganisation", "INSERT INTO ORGANISATION (ORGANISATIONCODE, ORGANISATION) VALUES ('H-OR1', 'HORGANA')", "sWord=HORGANA", "InsertOrganisation('HORGANA','H-OR1');")>
    <InlineData("EMR_GetBloodGroup", "INSERT INTO BLOOD_GROUP (BLOODGROUPCODE, BGRPNAME) VALUES ('H-BG1', 'HBGROUPA')", "sWord=HBGROUP", "InsertBloodGroup('HBGROUPA','H-BG1');")>
    <InlineData("EMR_GetSourceInfo", "INSERT INTO SOURCE_INFORMATION (SORCEINFOCODE, SORCEINFORMATION) VALUES ('H-SI1', 'HSOURCEA')", "sWord=HSOURCE", "InsertSourceInfo('HSOURCEA','H-SI1');")>
    <InlineData("EMR_GetRelations", "INSERT INTO RELATION (RELATIONCODE, RELATIONSHIP) VALUES ('H-RE1', 'HRELATIONA')", "sWord=HRELATION&Ctrl=txtR", "InsertRelation('H-RE1','HRELATIONA','txtR');")>
    <InlineData("EMR_GetTPAName", "INSERT INTO SCHEME (SCHEMECODE, SCHEMENAME) VALUES ('H-SC2', 'HSCHEMEB'); INSERT INTO TPA (TP_CODE, TPA_NAME, TPASCHEMECODE) VALUES ('H-TP1', 'HTPAA', 'H-SC2')", "sWord=HTPA", "InsertTPAName('H-TP1','HTPAA','HSCHEMEB','H-SC2');")>
    <InlineData("EMR_GetPolicyName", "INSERT INTO POLICY (POLICYCODE, POLICYNAME, IN_CODE) VALUES ('H-PO1', 'HPOLICYA', 'H-IN7'); INSERT INTO POLICY (POLICYCODE, POLICYNAME, IN_CODE) VALUES ('H-PO2', 'HPOLICYB', 'H-IN8')", "sWord=HPOLICY&INSCODE=H-IN7", "<Ul>" & vbLf & "<li><a href=""javascript:InsertPolicyName('H-PO1','HPOLICYA');""><span style='color:red'>HPOLICY</span>A</a></li>" & vbLf & "</Ul>")>
    <InlineData("EMR_GetinOrganisation", "INSERT INTO ORGANISATION (ORGANISATIONCODE, ORGANISATION, ORG_INSURANCE) VALUES ('H-OR2', 'HINSORGA', 'Y')", "sWord=HINSORG", "InsertinOrganisation('H-OR2','HINSORGA');")>
    <InlineData("EMR_GetInsurance", "INSERT INTO INSURANCE (IN_CODE, INC_DESC) VALUES ('H-IN1', 'HINSURERA')", "sWord=HINSURERA", "InsertInsurance('H-IN1','HINSURERA');")>
    <InlineData("IPAdmSrch_InsuranceList", "INSERT INTO INSURANCE (IN_CODE, INC_DESC) VALUES ('H-IN2', 'HINSURERB')", "sWord=HINSURERB", "InsertSearchInsurance('H-IN2','HINSURERB');")>
    <InlineData("EMR_GetScheme", "INSERT INTO SCHEME (SCHEMECODE, SCHEMENAME) VALUES ('H-SC1', 'HSCHEMEA')", "sWord=HSCHEMEA", "InsertScheme('H-SC1','HSCHEMEA');")>
    <InlineData("EMR_GetOccupation", "INSERT INTO OCCUPATION (OCCUPATIONCODE, OCCUPATIONNAME) VALUES ('H-OC1', 'HOCCUPA')", "sWord=HOCCUPA", "Insertoccupation('H-OC1','HOCCUPA');")>
    <InlineData("EMR_GetMaritalStatus", "INSERT INTO MARITAL_STATUS (MARITALSTATUSCODE, MARITALSTATUS) VALUES ('H-MS1', 'HMARITALA')", "sWord=HMARITAL", "InsertMaritalStatus('HMARITALA','H-MS1');")>
    <InlineData("EMR-LoadCertificate", "INSERT INTO MED_CATEGORY (MEDCATCODE, MEDCATDESC) VALUES ('H-MC1', 'HMEDCATA')", "PT_NO=hmedcata", "InsertMedCategory('HMEDCATA','H-MC1');")>
    <InlineData("EMR-GetMedCategory", "INSERT INTO MED_CATEGORY (MEDCATCODE, MEDCATDESC) VALUES ('H-MC2', 'HMEDCATB')", "Word=HMEDCATB", "InsertMedCategory('HMEDCATB','H-MC2');")>
    <InlineData("EMR-Past_Personal_History", "INSERT INTO OCCUPATION (OCCUPATIONCODE, OCCUPATIONNAME) VALUES ('H-OC2', 'HOCCUPB')", "Filter=HOCCUPB&objId=txtOccupation", "InsertValue('HOCCUPB','H-OC2','txtOccupation');")>
    <InlineData("EMR-Past_Personal_History", "INSERT INTO MEDICAL_DICTIONARY (MDC_WORD) VALUES ('hwordalpha')", "Filter=hwordalp&objId=txtNotesOnPersonal", "InsertValue('hwordalpha','','txtNotesOnPersonal');")>
    <InlineData("EMR-Family_History", "INSERT INTO MEDICAL_DICTIONARY (MDC_WORD) VALUES ('hwordbeta')", "Filter=hwordbe&objId=txtF", "InsertValue('hwordbeta','txtF');")>
    Public Sub LookupListsTheMatchingRows(ByVal reqType As String, ByVal insertSql As String, ByVal query As String, ByVal expected As String)
        ' The whole insertSql goes through one call, including the TPA and policy cases that hold
        ' two statements joined by ";".
        app.Sql(insertSql)
        ' Signs in with the fixture's default user, hospital and doctor.
        Using client = app.SignedInClient()
            ' Only containment is checked, so the answer may hold other rows. In the policy case
            ' the expected text is the complete <Ul> list with H-PO1 alone, so H-PO2 of insurer
            ' H-IN8 must be filtered out by INSCODE=H-IN7. The typed part of the name appears
            ' inside a red span, as in HPOLICY followed by A. The med-category case types
            ' "hmedcata" in lower case and still expects HMEDCATA, so that look-up matches
            ' regardless of case.
            Assert.Contains(expected, app.Ask(client, reqType, query))
        End Using
    End Sub

    ''' <summary>
    ''' A nationality whose NCC_STATUS is 'N' is left out. Because no other row holds HOLDNATION,
    ''' the answer is the red spnError message rather than a list.
    ''' </summary>
    <Fact>
    Public Sub NationalityListsActiveNationsOnlyAndSaysWhenNoneMatches()
        app.Sql("INSERT INTO NATIONALITY (NC_CODE, NCC_NATION, NCC_STATUS) VALUES ('H-NC3', 'HOLDNATIONA', 'N')")
        Using client = app.SignedInClient()
            Dim answer As String = app.Ask(client, "EMR_GetNationality", "sWord=HOLDNATION")
            Assert.DoesNotContain("H-NC3", answer)
            ' The message is matched with its full span markup, id and style included.
            Assert.Contains("<span id='spnError' style='color:red'>No item found. Please choose from list.</span>", answer)
        End Using
    End Sub

    ''' <summary>
    ''' BB_GetState lists state H-ST4, even though its STC_STATUS is 'N', when NC_CODE names its
    ''' nation H-NC7. The same word without NC_CODE answers "No Data Available".
    ''' </summary>
    <Fact>
    Public Sub StateOfANationListsItsInactiveStatesAndSaysWhenNoneMatches()
        app.Sql("INSERT INTO STATE (ST_CODE, ST_DESC, NC_CODE, STC_STATUS) VALUES ('H-ST4', 'HOLDSTATEA', 'H-NC7', 'N')")
        Using client = app.SignedInClient()
            ' The expected call carries code, name and nation, in that order.
            Assert.Contains("InsertState('H-ST4','HOLDSTATEA','H-NC7');", app.Ask(client, "BB_GetState", "sWord=HOLDSTATE&NC_CODE=H-NC7"))
            Assert.Contains("No Data Available", app.Ask(client, "BB_GetState", "sWord=HOLDSTATE"))
        End Using
    End Sub

End Class
