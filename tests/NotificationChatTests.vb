Imports System.IO

''' <summary>Group L: chat, the drug database, quality look-ups, notification cards and the module session check.</summary>
<Collection("App")>
Public Class NotificationChatTests

    ''' <summary>
    ''' The class seeds nothing up front. Tests insert the rows they check under codes beginning
    ''' with L, and the theories use their own sign-in codes, so rows of one test do not enter
    ''' another's counts.
    ''' </summary>
    Private ReadOnly app As AppFixture

    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    <Fact>
    Public Sub ChatMessageComesBackInHistoryAndOfflineUntilViewed()
        ' In chat messages, a user is written as the user code followed by the sign-in code; for
        ' example, L-U1 signed in at LH becomes L-U1LH.
        app.Sql("INSERT INTO USERS (US_CODE, USC_NAME) VALUES ('L-U1', 'Lena Sender'), ('L-U2', 'Liam Reader'), ('L-U6', 'Lily Reader')")
        Using client = app.SignedInClient("L-U1", "LH")
            ' A group message: each addressee gets it.
            Assert.Contains("""d"":""", app.PageMethod(client, "SaveChatMessage", "{""_chatMsgDto"":{""msg"":""ward round at 10"",""Uscode"":""L-U1LH"",""ToUsCode"":""L-U2LH,L-U6LH""}}"))
            ' LastChatId 0 asks for history from the start. The history is expected to hold the
            ' message once per addressee, each with its own ToUsCode.
            Dim history As String = app.PageMethod(client, "LoadChatHistory", "{""UserCode"":""L-U1"",""MhCode"":""LH"",""LastChatId"":""0""}")
            Assert.Contains("""FromUserName"":""Lena Sender""", history)
            Assert.Contains("""msg"":""ward round at 10"",""ToUsCode"":""L-U2LH""", history)
            Assert.Contains("""msg"":""ward round at 10"",""ToUsCode"":""L-U6LH""", history)
        End Using
        ' Until it is viewed, each addressee is expected to find the message among their offline
        ' messages.
        Using client = app.SignedInClient("L-U6", "LH")
            Assert.Contains("""msg"":""ward round at 10""", app.PageMethod(client, "LoadOfflineChatMessage", "{""UserCode"":""L-U6"",""MhCode"":""LH""}"))
        End Using
        Using client = app.SignedInClient("L-U2", "LH")
            Assert.Contains("""msg"":""ward round at 10""", app.PageMethod(client, "LoadOfflineChatMessage", "{""UserCode"":""L-U2"",""MhCode"":""LH""}"))
            ' An empty message with Viewed Y from L-U2 to L-U1 is expected to clear L-U2's offline
            ' list to an empty array. L-U6's copy was checked before this, so it plays no part.
            app.PageMethod(client, "SaveChatMessage", "{""_chatMsgDto"":{""msg"":"""",""Viewed"":""Y"",""Uscode"":""L-U2LH"",""ToUsCode"":""L-U1LH""}}")
            Assert.Equal("{""d"":[]}", app.PageMethod(client, "LoadOfflineChatMessage", "{""UserCode"":""L-U2"",""MhCode"":""LH""}"))
        End Using
    End Sub

    <Fact>
    Public Sub ChatSettingsAreSavedAndReadBack()
        ' L-U3 starts with hot key F1 and default N.
        app.Sql("INSERT INTO USERS (US_CODE, USC_NAME, USC_CHATHOTKEY, USC_CHATDISPDEFAULT) VALUES ('L-U3', 'Lara', 'F1', 'N')")
        Using client = app.SignedInClient("L-U3", "LH")
            ' The answer echoes the stored settings. The second call sends no HotKeys and still
            ' expects F8, so an omitted hot key leaves the saved one in place.
            Assert.Equal("{""HotKeys"":""F8"",""Default"":""N""}", app.Ask(client, "SaveChatSettings", "UserCode=L-U3&HotKeys=F8"))
            Assert.Equal("{""HotKeys"":""F8"",""Default"":""N""}", app.Ask(client, "SaveChatSettings", "UserCode=L-U3"))
        End Using
    End Sub

    <Fact>
    Public Sub ActiveUsersListsOthersByGroupAndOnlineState()
        app.Sql("INSERT INTO USER_GROUP (UG_CODE, UGC_NAME) VALUES (901, 'L Nurses')")
        app.Sql("INSERT INTO USERS (US_CODE, USC_NAME, UG_CODE) VALUES ('L-U4', 'Lola Online', 901), ('L-U5', 'Leo D''Souza', 901)")
        ' L-U4 pinged just now and L-U5 an hour ago. Signed in as L-U4, the answer is expected to
        ' show L-U5 as offline and leave out the asking user.
        app.Sql("INSERT INTO USER_LOGIN (US_CODE, MH_CODE, ULC_TERMINAL, ULD_LASTPING) VALUES ('L-U4', 'LH', 'PC-4', NOW()), ('L-U5', 'LH', 'PC-5', NOW() - INTERVAL 1 HOUR)")
        Using client = app.SignedInClient("L-U4", "LH")
            Dim answer As String = Text.RegularExpressions.Regex.Unescape(app.Ask(client, "GetActiveUsers"))
            Assert.Contains("User-Group='901' >L Nurses</td>", answer)
            Assert.Contains("data-uscode='L-U5LH'", answer)
            ' The doubled quote in the SQL stores one apostrophe, which is expected back
            ' HTML-encoded as &#39;.
            Assert.Contains("<div class='divActive ClsOffline'></div><div class='divUserName'>Leo D&#39;Souza</div>", answer)
            Assert.DoesNotContain("Lola Online", answer)
        End Using
    End Sub

    <Fact>
    Public Sub DrugInfoAnswersMappedItemsAndTellsUnmappedAndServiceErrors()
        ' L-M1 has an internal and an external mapping, told apart by DM_EXTERNAL. L-M2 maps to a
        ' code the drug database is expected to fail on. L-M3 has no row, which gives the
        ' not-mapped message rather than the error.
        app.Sql("INSERT INTO DRUGDB_MAPPING (DM_TYPE, DM_ITEMCODE, DM_EXTERNAL, DRUGDBCODE) VALUES ('medicine', 'L-M1', 'N', 'DB-WARF'), ('medicine', 'L-M2', 'N', 'DB-UNKNOWN'), ('medicine', 'L-M1', 'Y', 'DB-AMOX')")
        Using client = app.SignedInClient("L-U1", "LH")
            Assert.Contains("u003eWarfarin\u003c", app.PageMethod(client, "GetDrugInfo", "{""druginfoRequest"":{""requestType"":""medicine"",""requestId"":""L-M1""}}"))
            Assert.Contains("u003eAmoxicillin\u003c", app.PageMethod(client, "GetDrugInfo", "{""druginfoRequest"":{""requestType"":""medicine"",""requestId"":""L-M1"",""externalMedicine"":""Y""}}"))
            Assert.Contains("This item is not mapped with drug database.", app.PageMethod(client, "GetDrugInfo", "{""druginfoRequest"":{""requestType"":""medicine"",""requestId"":""L-M3""}}"))
            Assert.Contains("Error occured while fetching information from drug database", app.PageMethod(client, "GetDrugInfo", "{""druginfoRequest"":{""requestType"":""medicine"",""requestId"":""L-M2""}}"))
        End Using
    End Sub

    <Fact>
    Public Sub DrugInteractionComputesTheInteractionsOfTheMappedGenerics()
        ' Only the aspirin and warfarin pair is expected to interact, as Major, so paracetamol
        ' must not appear. A lone generic gives no interactions, an empty list gets its own
        ' message, and the unmapped L-G9 gets the fetch error.
        app.Sql("INSERT INTO DRUGDB_MAPPING (DM_TYPE, DM_ITEMCODE, DM_EXTERNAL, DRUGDBCODE) VALUES ('generic', 'L-G1', 'N', 'DB-WARF'), ('generic', 'L-G2', 'N', 'DB-ASPI'), ('generic', 'L-G3', 'N', 'DB-PARA')")
        Using client = app.SignedInClient("L-U1", "LH")
            Dim answer As String = app.PageMethod(client, "GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[""L-G1"",""L-G2"",""L-G3""]}}")
            Assert.Contains("Aspirin + Warfarin\u003c/td\u003e\u003ctd\u003eMajor", answer)
            Assert.DoesNotContain("Paracetamol", answer)
            Assert.Contains("No interactions found.", app.PageMethod(client, "GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[""L-G3""]}}"))
            Assert.Contains("There is no drugs provided to check interaction.", app.PageMethod(client, "GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[]}}"))
            Assert.Contains("Error occured while fetching drug interaction from drug database", app.PageMethod(client, "GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[""L-G9""]}}"))
        End Using
    End Sub

    <Fact>
    Public Sub DrugInteractionWarnsOfThePatientsDrugAllergies()
        app.Sql("INSERT INTO DRUGDB_MAPPING (DM_TYPE, DM_ITEMCODE, DM_EXTERNAL, DRUGDBCODE) VALUES ('generic', 'L-G5', 'N', 'DB-AMOX')")
        ' Only these two patients are used here, and only L-P5 gets an allergy row below.
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_SEX, PTN_YEARAGE, PTN_MONTHAGE, PTN_DAYAGE) VALUES ('L-P5', 'F', 40, 0, 0), ('L-P6', 'M', 30, 0, 0)")
        app.Sql("INSERT INTO ALLERGY (PT_NO, ALLERGYTYPE, CM_CODE) VALUES ('L-P5', 'D', 'L-G5')")
        Using client = app.SignedInClient("L-U1", "LH")
            ' The placeholder is filled with String.Replace, not String.Format, because the JSON's
            ' literal braces would make Format throw.
            Dim request As String = "{""druginteractionRequest"":{""genericCodes"":[""L-G5""],""patientProfile"":{""patientId"":""{0}"",""encounterType"":""IP""}}}"
            ' L-P5's drug allergy (type D) is on generic L-G5. The same request therefore yields
            ' an Allergy row for her and no interactions for L-P6.
            Assert.Contains("Amoxicillin\u003c/td\u003e\u003ctd\u003eAllergy", app.PageMethod(client, "GetDrugInteraction", request.Replace("{0}", "L-P5")))
            Assert.Contains("No interactions found.", app.PageMethod(client, "GetDrugInteraction", request.Replace("{0}", "L-P6")))
        End Using
    End Sub

    <Fact>
    Public Sub DrugInteractionWarnsOfTheDiagnosesOfAnOutPatientConsultation()
        app.Sql("INSERT INTO DRUGDB_MAPPING (DM_TYPE, DM_ITEMCODE, DM_EXTERNAL, DRUGDBCODE) VALUES ('generic', 'L-G6', 'N', 'DB-IBUP')")
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_SEX, PTN_YEARAGE, PTN_MONTHAGE, PTN_DAYAGE) VALUES ('L-P7', 'M', 50, 0, 0)")
        app.Sql("INSERT INTO ICD (IC_CODE, ICC_DESC, ICC_VERSION) VALUES ('K26.9', 'L duodenal ulcer', '10')")
        ' The diagnosis is stored against encounter 9401 and doctor L-D9, the same values the
        ' request below sends.
        app.Sql("INSERT INTO PATIENT_DIAGNOSIS (PT_NO, OPN_KEY, DO_CODE, ICD_CODE) VALUES ('L-P7', 9401, 'L-D9', 'K26.9')")
        Using client = app.SignedInClient("L-U1", "LH")
            Dim request As String = "{""druginteractionRequest"":{""genericCodes"":[""L-G6""],""patientProfile"":{""patientId"":""L-P7"",""encounterType"":""{0}"",""encounterID"":""9401"",""doctorCode"":""L-D9""}}}"
            ' With encounter type OP the contraindication on K26.9 is expected. With IP, the same
            ' encounter id gives none.
            Assert.Contains("Ibuprofen\u003c/td\u003e\u003ctd\u003eContraindicated\u003c/td\u003e\u003ctd\u003eDiagnosis K26.9.", app.PageMethod(client, "GetDrugInteraction", request.Replace("{0}", "OP")))
            Assert.Contains("No interactions found.", app.PageMethod(client, "GetDrugInteraction", request.Replace("{0}", "IP")))
        End Using
    End Sub

    <Fact>
    Public Sub DrugDatabaseMethodsTellWhenItIsNotConfigured()
        ' app.Root is the application's folder. The original text is kept so that Finally can
        ' write it back.
        Dim config As String = Path.Combine(app.Root, "Web.config")
        Dim original As String = File.ReadAllText(config)
        Dim info As Func(Of HttpClient, String) = Function(c) app.PageMethod(c, "GetDrugInfo", "{""druginfoRequest"":{""requestType"":""medicine"",""requestId"":""L-M1""}}")
        Try
            ' Only the exact DrugDatabase.AuthID line is blanked. If the file holds it in another
            ' form, Replace changes nothing, and both waits run their full length before the
            ' assertions fail.
            File.WriteAllText(config, original.Replace("<add key=""DrugDatabase.AuthID"" value=""local"" />", "<add key=""DrugDatabase.AuthID"" value="""" />"))
            ' Editing Web.config restarts the application, so AskUntil keeps asking until the
            ' not-configured text comes back or time runs out.
            Assert.Contains("Drug database not configured", AskUntil(info, Function(a) a.Contains("not configured")))
            Assert.Contains("Drug database not configured", AskUntil(Function(c) app.PageMethod(c, "GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[""L-G1""]}}"), Function(a) a.Contains("not configured")))
        Finally
            ' The restore and the wait for a configured answer run even when the assertions fail.
            ' Later drug tests therefore meet neither the blanked key nor a restarting
            ' application.
            File.WriteAllText(config, original)
            AskUntil(info, Function(a) a.Contains("""d"":") AndAlso Not a.Contains("not configured"))
        End Try
    End Sub

    ''' <summary>Asks, signed in anew each time, until the answer is done or two minutes have passed (the application restarts when its Web.config changes).</summary>
    Private Function AskUntil(ByVal ask As Func(Of HttpClient, String), ByVal done As Func(Of String, Boolean)) As String
        ' Starts empty, so a caller gets "" if no request ever succeeds.
        Dim answer As String = ""
        ' 240 tries with a 500 ms pause give about 120 seconds of waiting, plus the time the
        ' requests take.
        For i As Integer = 1 To 240
            ' A failed request, such as one made during the restart, is swallowed, and answer
            ' keeps the last value that came back. That value is returned even if done never held,
            ' so the caller's assertion shows it.
            Try
                Using client = app.SignedInClient("L-U1", "LH")
                    answer = ask(client)
                End Using
                ' A done answer leaves the loop at once, before the pause.
                If done(answer) Then Exit For
            Catch
            End Try
            Threading.Thread.Sleep(500)
        Next
        Return answer
    End Function

    <Theory>
    <InlineData("INSERT INTO SALUTATION (SA_CODE, SAC_ALIAS, SAN_ORDER) VALUES ('L-S1', 'LDR.', 1)", "OP_RPSalutation", "searchval=ldr&orderby=Rank", "InsertSalutation('LDR.','L-S1');")>
    <InlineData("INSERT INTO ADMISSION_HISTORY_TEMPLATE VALUES ('L Fever', 'None', 'QID', 'Soft', 'Bed rest, patient''s chair')", "EMR-GetAdmissionhistTemplate", "Word=l fev", "InsertTemplate('L Fever','None','QID','Soft','Bed rest, patient\u0027s chair');")>
    <InlineData("INSERT INTO ANAESTHESIA_REGIONAL VALUES ('L-R1', 'L Spinal block, Tuohy''s needle', 'T')", "EMR-GetRegionalAnasthesia", "Word=spinal&Type=T", "InsertRegionalTechnique('L-R1','L Spinal block, Tuohy\u0027s needle');")>
    <InlineData("INSERT INTO ANAESTHESIA_REGIONAL VALUES ('L-R2', 'L Bupivacaine 0.5% ''heavy''', 'M')", "EMR-GetRegionalAnasthesia", "Word=bupi&Type=M", "InsertRegionalMedication('L-R2','L Bupivacaine 0.5\u0025 \u0027heavy\u0027');")>
    <InlineData("INSERT INTO ANAESTHESIA_AIRWAY VALUES ('L-A1', 'L Laryngeal mask, child''s')", "EMR-GetAnasthesiaAirway", "Word=laryn", "InsertAirway('L-A1','L Laryngeal mask, child\u0027s');"">L <span style='color:red'>Laryn</span>geal mask, child&#39;s</a>")>
    <InlineData("INSERT INTO ANAESTHESIA_IVACCESS VALUES ('L-V1', 'L Central line, surgeon''s choice')", "EMR-GetAnasthesiaIVAccess", "Word=central", "InsertIVAccess('L-V1','L Central line, surgeon\u0027s choice');")>
    <InlineData("INSERT INTO INCIDENT_CATEGORY VALUES ('L-C1', 'L Medication error')", "Quality-IncidentCategory", "Word=medication", "InsertIncidentcategory('L-C1','L Medication error');")>
    <InlineData("INSERT INTO INCIDENT_TYPE VALUES ('L-T1', 'L Wrong dose', 'L-C2')", "Quality-IncidentType", "Code=L-C2&Word=dose", "InsertIncidentType('L-T1','L Wrong dose','L-C2','L Drug event');")>
    <InlineData("INSERT INTO HOSPITAL_LOCATION VALUES ('L-H1', 'L Ward 3')", "Quality-LoadLocation", "Word=ward 3", "InsertLocation('L Ward 3','L-H1');")>
    <InlineData("INSERT INTO HOSPITAL_LOCATION VALUES ('L-H2', 'L Ward 4')", "Quality-LoadLocation", "Word=ward 4&ctrlId=txtLoc", "InsertLocation('L Ward 4','txtLoc','L-H2');")>
    Public Sub LookUpListsTheRowsThatHoldTheWord(ByVal rows As String, ByVal reqType As String, ByVal query As String, ByVal expected As String)
        ' The IncidentType row needs category L-C2, whose name "L Drug event" is expected as the
        ' last argument of the insert call.
        If reqType = "Quality-IncidentType" Then app.Sql("INSERT INTO INCIDENT_CATEGORY VALUES ('L-C2', 'L Drug event')")
        app.Sql(rows)
        Using client = app.SignedInClient("L-U1", "LH")
            Assert.Contains(expected, app.Ask(client, reqType, query))
            ' "zzq" goes right after the first "=", making a search word no row holds; for
            ' example, searchval=ldr&orderby=Rank becomes searchval=zzqldr&orderby=Rank, and the
            ' answer must be empty.
            Assert.Equal("", app.Ask(client, reqType, query.Insert(query.IndexOf("="c) + 1, "zzq")))
        End Using
    End Sub

    <Theory>
    <InlineData("INSERT INTO OP_STOP_CONSULT_REQUEST (MH_CODE, DO_CODE, SCD_DATE, SCC_STATUS) VALUES ('LO1', 'L-D1', NOW(), 'P')", "LO1", "OP_GetNotifications", "docode=L-D1", "LO9", "", "DivOPStopConsult", 1)>
    <InlineData("INSERT INTO VISIT_REQUISITION (PT_NO, MH_CODE, VRC_MODULE, VRC_STATUS) VALUES ('L-P1', 'LO2', 'OP', 'V'), ('L-P2', 'LO2', 'OP', 'V')", "LO2", "OP_GetNotifications", "docode=L-D1", "LO9", "", "DivOPVisitReq", 2)>
    <InlineData("INSERT INTO APPOINTMENT_REQUEST (APRC_PTNAME, APRC_STATUS, APRD_DATE, APBK_LOCALHOSPITALCODE) VALUES ('L Patient', 'P', NOW(), 'LC1')", "LC1", "CAS_GetNotifications", "AppDate=", "LC9", "", "DivPendingRequest", 1)>
    <InlineData("INSERT INTO THEATRE_POSTPONE_REQUEST (TB_SLNO, MH_CODE, TPC_STATUS) VALUES (1, 'LT1', 'P')", "LT1", "TH_GetNotifications", "MhCode=LT1&ShowPostponeRequests=Y", "LT1", "MhCode=LT1&ShowPostponeRequests=N", "DivPostponerequestNew", 1)>
    <InlineData("INSERT INTO THEATRE_RELEASE_REQUEST (TB_SLNO, MH_CODE, TRC_STATUS) VALUES (1, 'LT2', 'P')", "LT2", "TH_GetNotifications", "MhCode=LT2&ShowReleaseRequests=Y", "LT2", "MhCode=LT9&ShowReleaseRequests=Y", "DivpatreleaseRequest1", 1)>
    <InlineData("INSERT INTO CSSD_RECALL (IT_CODE, PMC_BATCHNO, RKC_REQFROM, RKC_STATUS) VALUES ('L-K1', 'B1', 'TH', 'P')", "LT3", "TH_GetNotifications", "MhCode=LT3&ShowRecalledKits=Y", "LT3", "MhCode=LT3&ShowRecalledKits=N", "DivRecallKitsNew", 1)>
    <InlineData("INSERT INTO THEATRE_BOOKING (TB_SLNO, MH_CODE, TBD_DATE, TBD_ENDDATE, TBC_APPROVED) VALUES (9101, 'LT4', NOW() + INTERVAL 1 DAY, NOW() + INTERVAL 26 HOUR, 'Y'), (9102, 'LT4', NOW() + INTERVAL 25 HOUR, NOW() + INTERVAL 27 HOUR, 'Y'), (9103, 'LT4', NOW() + INTERVAL 30 HOUR, NOW() + INTERVAL 31 HOUR, 'Y'); " &
        "INSERT INTO THEATRE_RESOURCE (TB_SLNO, TBC_TYPE, DO_CODE) VALUES (9101, 'SR', 'L-D7'), (9102, 'SR', 'L-D7'), (9103, 'SR', 'L-D7')", "LT4", "TH_GetNotifications", "MhCode=LT4&ShowResourceOverlapping=Y", "LT4", "MhCode=LT4&ShowResourceOverlapping=N", "DivResourceOverlapping1", 2)>
    <InlineData("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, BMD_DATE, PD_CODE, MH_CODE, TSC_ABNORMAL, TSC_PANIC) VALUES ('L-S1', 1, 'L-P1', NOW(), 'L-PD1', 'LR1', 'Y', 'N'), ('L-S1', 2, 'L-P1', NOW(), 'L-PD2', 'LR1', 'Y', 'Y')", "LR1", "LR_GetNotifications", "", "LR9", "", "DivAbnormalAlerts", 2)>
    <InlineData("", "LP1", "PA_GetNotifications", "From=PA&VsdDate=01/01/2026", "LP1", "From=OP&VsdDate=01/01/2026", "PendingVerbalApproval", 0)>
    <InlineData("", "LP1", "DL_GetNotifications", "From=DL&VsdDate=01/01/2026", "LP1", "From=OP&VsdDate=01/01/2026", "DialysisRequestView1", 0)>
    Public Sub NotificationCardShowsItsCount(ByVal rows As String, ByVal hoCode As String, ByVal reqType As String, ByVal shownQuery As String, ByVal hiddenHoCode As String, ByVal hiddenQuery As String, ByVal cardId As String, ByVal count As Integer)
        ' The PA and DL rows insert nothing and still expect their card, with count 0.
        If rows <> "" Then app.Sql(rows)
        Using client = app.SignedInClient("L-U1", hoCode)
            ' In the overlap row, bookings 9101 (24 to 26 hours ahead) and 9102 (25 to 27) share
            ' surgeon L-D7 and overlap, while 9103 (30 to 31) does not. This gives a count of 2.
            Assert.Matches("<div id ='" & cardId & "' class='NotificationCard'[^>]* data-count='" & count & "'", app.Ask(client, reqType, shownQuery))
        End Using
        ' The card must vanish under another sign-in code, or, in the theatre and PA/DL rows,
        ' under a query that turns it off. An empty hiddenQuery reuses the shown query, so only
        ' the sign-in code differs.
        Using client = app.SignedInClient("L-U1", hiddenHoCode)
            Assert.DoesNotContain("id ='" & cardId & "'", app.Ask(client, reqType, If(hiddenQuery = "", shownQuery, hiddenQuery)))
        End Using
    End Sub

    <Theory>
    <InlineData("LD", "WASHINGSENDAPPROVAL", "INSERT INTO LL_WASHING_REQUEST (MH_CODE, WRD_DATE, WRC_STATUS) VALUES ('LL1', NOW(), 'P')", "LD_GetNotifications", "Div_IDWashingRequests", 1)>
    <InlineData("QA", "NEWINCIDENTPOPUP", "INSERT INTO INCIDENT_REPORT (IRD_DATE, INDSTATUS) VALUES (NOW(), 'E'), (NOW() - INTERVAL 2 DAY, 'E'), (NOW() - INTERVAL 9 DAY, 'E')", "Quality-GetNotifications", "NewIncident", 2)>
    <InlineData("QA", "PENDINCIDENTPOPUP", "INSERT INTO INCIDENT_REPORT (IRD_DATE, INDSTATUS, IRC_CONCERNEDHOD) VALUES (NOW(), 'E', 'L-R1'), (NOW(), 'C', 'L-R1')", "Quality-GetNotifications", "PendingIncidents", 1)>
    Public Sub NotificationCardNeedsTheMenuRight(ByVal moduleCode As String, ByVal uniqueId As String, ByVal rows As String, ByVal reqType As String, ByVal cardId As String, ByVal count As Integer)
        ' VB's Mod keeps the sign of the hash, so Abs brings the remainder into 0 to 899 and the
        ' menu id into 9000 to 9899, derived from the unique id.
        Dim menuId As Integer = 9000 + Math.Abs(uniqueId.GetHashCode() Mod 900)
        app.Sql("INSERT INTO MENU (MENU_ID, CMENU_UNIQUEID, CMENU_MODULE, CMENU_TYPE, MENUGROUPID, MENUNAME) VALUES (@p0, @p1, @p2, 'S', 1, @p1)", menuId, uniqueId, moduleCode)
        ' Only L-R1 at LL1 is given the menu. L-R2 has no USER_MENU row and is expected to get an
        ' empty answer.
        app.Sql("INSERT INTO USER_MENU (US_CODE, MH_CODE, MENU_ID) VALUES ('L-R1', 'LL1', @p0)", menuId)
        ' The new-incident rows are 0, 2 and 9 days old, and the card is expected to count 2, so
        ' the nine-day-old one falls outside. The pending card counts the E incident of HOD L-R1
        ' but not the C one.
        app.Sql(rows)
        Using client = app.SignedInClient("L-R1", "LL1")
            Assert.Matches("<div id ='" & cardId & "' class='NotificationCard'[^>]* data-count='" & count & "'", app.Ask(client, reqType))
        End Using
        Using client = app.SignedInClient("L-R2", "LL1")
            Assert.Equal("", app.Ask(client, reqType))
        End Using
    End Sub

    ''' <summary>The regex of a notification card with its count.</summary>
    Private Shared Function Card(ByVal cardId As String, ByVal count As Integer) As String
        ' [^>]* lets other attributes come between class and data-count but keeps the match inside
        ' one tag. cardId goes in unescaped, so card ids must hold no regex metacharacters.
        Return "<div id ='" & cardId & "' class='NotificationCard'[^>]* data-count='" & count & "'"
    End Function

    <Fact>
    Public Sub EmrNotificationsOfTheOutPatientDesk()
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DOC_SURGEON, DOC_PHYSIO) VALUES ('L-D2', 'L Doctor', 'Y', 'Y')")
        ' Three rows in two samples: L-S2 has two abnormal rows, one of them panic, and L-S3 has
        ' one outside row. This gives Abnormal 2, Panic 1, Outside 1 and InvestigationResultView
        ' 2, which equals the number of samples.
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, TSC_ABNORMAL, TSC_PANIC, TSC_OUTSIDE) VALUES " &
                "('L-S2', 1, 'L-P2', 'L-D2', NOW(), 'L-PD1', 'Y', 'Y', 'N'), ('L-S2', 2, 'L-P2', 'L-D2', NOW(), 'L-PD2', 'Y', 'N', 'N'), ('L-S3', 1, 'L-P3', 'L-D2', NOW(), 'L-PD3', 'N', 'N', 'Y')")
        app.Sql("INSERT INTO PHYSIOTHERAPY (PHYSIOCODE, PT_NO, DO_CODE) VALUES ('L-PH1', 'L-P2', 'L-D2')")
        ' Two procedures under one physio code are expected to count as one PhysioResultView.
        app.Sql("INSERT INTO PHYSIO_PROCEDURE (PHYSIOCODE, PD_CODE, PSN_NO, PPD_DATE) VALUES ('L-PH1', 'L-PD4', 1, NOW()), ('L-PH1', 'L-PD5', 2, NOW())")
        app.Sql("INSERT INTO THEATRE_BOOKING (TB_SLNO, MH_CODE, TBD_DATE, TBD_ENDDATE, TBC_APPROVED) VALUES (9201, 'LH', NOW(), NOW(), 'Y')")
        ' The surgeon resource of today's approved booking is itself unapproved (TRC_APPROVED N),
        ' which gives DivEMRSurgery 1.
        app.Sql("INSERT INTO THEATRE_RESOURCE (TB_SLNO, TBC_TYPE, DO_CODE, TRC_APPROVED) VALUES (9201, 'SR', 'L-D2', 'N')")
        ' Only the unapproved brought drug counts, so DivEMRDrugList is 1; both pending medicine
        ' approvals count, giving 2.
        app.Sql("INSERT INTO BROUGHT_DRUG (PT_NO, DO_CODE, BDC_MODULE, BDC_APPROVED) VALUES ('L-P2', 'L-D2', 'WE', 'N'), ('L-P3', 'L-D2', 'WE', 'Y')")
        app.Sql("INSERT INTO INSURANCE_QUERY (PT_NO, DO_CODE, IQC_STATUS) VALUES ('L-P2', 'L-D2', 'P')")
        app.Sql("INSERT INTO MEDICINE_APPROVAL (DO_CODE, PT_NO, MAC_STATUS) VALUES ('L-D2', 'L-P2', 'P'), ('L-D2', 'L-P3', 'P')")
        Using client = app.SignedInClient("L-U1", "LH", "L-D2")
            ' VsdDate is today in dd/MM/yyyy, written with the invariant culture so the slashes
            ' stay whatever the machine's culture.
            Dim answer As String = app.Ask(client, "EMR_GetNotifications", "docode=L-D2&From=OP&Consultation=Y&VsdDate=" & Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
            Assert.Matches(Card("DivEMRAbnormal", 2), answer)
            Assert.Matches(Card("DivEMRPanic", 1), answer)
            Assert.Matches(Card("InvestigationResultView", 2), answer)
            Assert.Matches(Card("PhysioResultView", 1), answer)
            Assert.Matches(Card("DivEMROutside", 1), answer)
            Assert.Matches(Card("DivEMRSurgery", 1), answer)
            Assert.Matches(Card("DivEMRDrugList", 1), answer)
            Assert.Matches(Card("InsQuery", 1), answer)
            Assert.Matches(Card("PendingMedicineApproval", 2), answer)
        End Using
    End Sub

    <Fact>
    Public Sub EmrNotificationsOfTheInPatientDeskWithReferencePatients()
        ' Only the unapproved verbal order counts. Of the three unmarked past drug schedules, the
        ' two of L-D3 make DrugScheduleStatus 2; the one of L-D9 is left out.
        app.Sql("INSERT INTO VERBAL_ORDER (DO_CODE, PT_NO, VOC_APPROVED) VALUES ('L-D3', 'L-P4', 'N'), ('L-D3', 'L-P4', 'Y')")
        app.Sql("INSERT INTO DRUG_SCHEDULE (DO_CODE, PT_NO, DSD_DATE, DSC_MARKED) VALUES ('L-D3', 'L-P4', NOW() - INTERVAL 1 HOUR, 'N'), ('L-D3', 'L-P4', NOW() - INTERVAL 2 HOUR, 'N'), ('L-D9', 'L-P4', NOW() - INTERVAL 1 HOUR, 'N')")
        app.Sql("INSERT INTO USER_DOCTOR (US_CODE, DO_CODE, MH_CODE) VALUES ('L-U6', 'L-D3', 'LH')")
        app.Sql("INSERT INTO PATIENT (PT_NO, PTC_PTNAME) VALUES ('L-P4', 'L Referred')")
        ' The admission is under L-D4. The open reference (CVC_CLOSE N) to L-D3 is what gives
        ' ReferenceList 1.
        app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO, DO_CODE, IPD_DATE, IPC_STATUS, IPC_MHCODE) VALUES ('L-IP1', 'L-P4', 'L-D4', NOW(), 'N', 'LH')")
        app.Sql("INSERT INTO IP_REFERENCE (CV_SLNO, IP_NO, DO_CODE, REF_DOCODE, CVD_DATE, CVC_CLOSE) VALUES (9301, 'L-IP1', 'L-D4', 'L-D3', NOW(), 'N')")
        Using client = app.SignedInClient("L-U6", "LH", "L-D3")
            Dim answer As String = app.Ask(client, "EMR_GetNotifications", "docode=L-D3&From=IP&VsdDate=01/01/2026")
            Assert.Matches(Card("PendingVerbalApproval", 1), answer)
            Assert.Matches(Card("DrugScheduleStatus", 2), answer)
            Assert.Matches(Card("InvestigationResultView", 0), answer)
            Assert.Matches(Card("ReferenceList", 1), answer)
            ' The in-patient desk is expected to have no physio card.
            Assert.DoesNotContain("PhysioResultView", answer)
            ' Each code of the list is a code: one that reads as SQL matches no doctor.
            answer = app.Ask(client, "EMR_GetNotifications", "docode=" & Uri.EscapeDataString("L-D3,ZZ\') OR 1=1 #") & "&From=IP&VsdDate=01/01/2026")
            Assert.Matches(Card("DrugScheduleStatus", 2), answer)
            Assert.Matches(Card("ReferenceList", 1), answer)
        End Using
    End Sub

    <Fact>
    Public Sub EmrNotificationsOfTheNurseStationAndTheOutPatientCounter()
        ' Notifications and sample-rejection notices are switched on for L-OU1.
        app.Sql("INSERT INTO NURSE_PARAM (OU_CODE, ENABLENOTIFICATION, ENABLESAMPLEREJECTNOTIFY) VALUES ('L-OU1', 'Y', 'Y')")
        ' One requisition is today's and one is five days old, and the card is expected to count
        ' 1.
        app.Sql("INSERT INTO MED_REQUISITION (IP_NO, PT_NO, MQD_DATE, MQC_STATUS) VALUES ('L-IP2', 'L-P5', NOW(), 'P'), ('L-IP2', 'L-P5', NOW() - INTERVAL 5 DAY, 'P')")
        ' One shift request is pending (P) and two have arrived (Y). Both cards share the id
        ' PendingShiftRequestView, so the regexes below tell them apart by title.
        app.Sql("INSERT INTO SHIFT_REQUEST (IP_NO, MH_CODE, OU_CODE, SRD_DATE, SRC_STATUS) VALUES ('L-IP2', 'LN', 'L-OU1', NOW(), 'P'), ('L-IP3', 'LN', 'L-OU1', NOW(), 'Y'), ('L-IP4', 'LN', 'L-OU1', NOW(), 'Y')")
        app.Sql("INSERT INTO SAMPLE_REJECTION (PT_NO, OU_CODE, NS_CODE, SJD_DATE) VALUES ('L-P5', 'L-OU1', 'L-NS1', NOW())")
        ' This recall is raised from NS and is expected as DivRecallKits, while the TH recall in
        ' the theatre theory shows as DivRecallKitsNew.
        app.Sql("INSERT INTO CSSD_RECALL (IT_CODE, PMC_BATCHNO, RKC_REQFROM, RKC_STATUS) VALUES ('L-K2', 'B2', 'NS', 'P')")
        app.Sql("INSERT INTO OP_STOP_CONSULT_REQUEST (MH_CODE, DO_CODE, SCD_DATE, SCC_STATUS) VALUES ('LN', 'L-D5', NOW(), 'P')")
        Using client = app.SignedInClient("L-U1", "LN", "L-D5")
            Dim answer As String = app.Ask(client, "EMR_GetNotifications", "docode=L-D5&From=NS&NSCode=L-NS1&OuCode=L-OU1&VsdDate=01/01/2026")
            Assert.Matches(Card("DivNSPendMedReq", 1), answer)
            Assert.Matches("id ='PendingShiftRequestView' class='NotificationCard' title='Requested Shift Request'[^>]* data-count='1'", answer)
            Assert.Matches("id ='PendingShiftRequestView' class='NotificationCard' title='Arrived Shift Request'[^>]* data-count='2'", answer)
            Assert.Matches(Card("SampleRejectedStatus", 1), answer)
            Assert.Matches(Card("InvestigationResultView", 0), answer)
            Assert.Matches(Card("DivRecallKits", 1), answer)
            ' From=OUTPAT on the same sign-in counts the pending stop-consult request of L-D5 at
            ' LN.
            Assert.Matches(Card("DivOPStopConsult", 1), app.Ask(client, "EMR_GetNotifications", "docode=L-D5&From=OUTPAT&VsdDate=01/01/2026"))
        End Using
    End Sub

    <Fact>
    Public Sub CareDeskNotificationsOfTheDoctor()
        app.Sql("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, SP_CODE) VALUES ('L-D8', 'L Physio', 'P')")
        ' L-S8 has one panic row and two outside rows, and L-S9 has neither. The expected counts
        ' are no Abnormal card, Panic 1, Outside 1 and InvestigationResultView 2, one per sample.
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, DO_CODE, BMD_DATE, PD_CODE, TSC_ABNORMAL, TSC_PANIC, TSC_OUTSIDE) VALUES " &
                "('L-S8', 1, 'L-P8', 'L-D8', NOW(), 'L-PD1', 'N', 'Y', 'Y'), ('L-S8', 2, 'L-P8', 'L-D8', NOW(), 'L-PD1', 'N', 'N', 'Y'), ('L-S9', 1, 'L-P8', 'L-D8', NOW(), 'L-PD1', 'N', 'N', 'N')")
        ' Only the P approval counts, while both pending insurance queries count.
        app.Sql("INSERT INTO MEDICINE_APPROVAL (DO_CODE, PT_NO, MAC_STATUS) VALUES ('L-D8', 'L-P8', 'P'), ('L-D8', 'L-P8', 'A')")
        app.Sql("INSERT INTO INSURANCE_QUERY (PT_NO, DO_CODE, IQC_STATUS) VALUES ('L-P8', 'L-D8', 'P'), ('L-P8', 'L-D8', 'P')")
        Using client = app.SignedInClient("L-U1", "LH", "L-D8")
            Dim answer As String = app.Ask(client, "CD_GetNotifications", "DoCode=L-D8&From=CD&VsdDate=")
            Assert.DoesNotContain("DivEMRAbnormal", answer)
            Assert.Matches(Card("DivEMRPanic", 1), answer)
            Assert.Matches(Card("DivEMROutside", 1), answer)
            Assert.Matches(Card("InvestigationResultView", 2), answer)
            Assert.Matches(Card("PendingMedicineApproval", 1), answer)
            ' Cards with nothing to count are still expected, with data-count 0.
            Assert.Matches(Card("DivNurseProcedure", 0), answer)
            Assert.Matches(Card("PhysioResultView", 0), answer)
            Assert.Matches(Card("InsQuery", 2), answer)
        End Using
    End Sub

    <Fact>
    Public Sub NurseStationNotificationsCountTheResultsOfItsPatients()
        ' Patient L-P9 reaches station L-NS2 through BED and RMALL. L-P10 has no bed there, so its
        ' sample L-S12 must not add to the counts.
        app.Sql("INSERT INTO BED (BD_CODE, BDC_NO, NS_CODE) VALUES ('L-B1', 'L1', 'L-NS2')")
        app.Sql("INSERT INTO IPADMISS (IP_NO, PT_NO) VALUES ('L-IP5', 'L-P9')")
        app.Sql("INSERT INTO RMALL (BD_CODE, IP_NO, PT_NO) VALUES ('L-B1', 'L-IP5', 'L-P9')")
        app.Sql("INSERT INTO LAB_RESULT (BMC_SLNO, BMC_CNT, PT_NO, BMD_DATE, PD_CODE, TSC_CHECKED, TSC_ABNORMAL, TSC_PANIC, TSC_OUTSIDE) VALUES " &
                "('L-S10', 1, 'L-P9', NOW(), 'L-PD1', 'Y', 'Y', 'Y', 'N'), ('L-S10', 2, 'L-P9', NOW(), 'L-PD2', 'Y', 'Y', 'N', 'N'), " &
                "('L-S11', 1, 'L-P9', NOW(), 'L-PD3', 'Y', 'N', 'N', 'Y'), ('L-S12', 1, 'L-P10', NOW(), 'L-PD1', 'Y', 'Y', 'Y', 'Y')")
        Using client = app.SignedInClient("L-U1", "LH")
            Dim answer As String = app.Ask(client, "NS_GetNotifications", "From=NS&NS_Code=L-NS2")
            ' ".*?" stops at the first Datacount after the card id. Without Singleline it cannot
            ' cross a line break, so the count must sit on the same line as the id.
            Assert.Matches("id ='DivEMRAbnormal'.*?<span class='Datacount'>2</span>", answer)
            Assert.Matches("id ='DivEMRPanic'.*?<span class='Datacount'>1</span>", answer)
            Assert.Matches("id ='DivEMROutside'.*?<span class='Datacount'>1</span>", answer)
            ' A station with no patients is expected to give an empty answer.
            Assert.Equal("", app.Ask(client, "NS_GetNotifications", "From=NS&NS_Code=L-NS9"))
        End Using
    End Sub

    <Theory>
    <InlineData("", "", "N", "InsertFrequency('L BD','9801','');")>
    <InlineData("", "txtFreq", "N", "InsertFrequency('L BD','9801','txtFreq','');")>
    <InlineData("Y", "", "N", "InsertMultiDosageFrequency('L BD','9801','');")>
    <InlineData("Y", "txtFreq", "Y", "InsertMultiDosageFrequency('L REG','9801','txtFreq','');")>
    Public Sub PrescriptionFrequenciesWriteTheCallOfTheirControl(ByVal multiDosage As String, ByVal controlId As String, ByVal regional As String, ByVal expected As String)
        ' Every row of this theory runs the insert against the same database, so ON DUPLICATE KEY
        ' UPDATE lets the repeats through. MultiDosage=Y selects InsertMultiDosageFrequency,
        ' controlId adds an argument, and PrescRegLang=Y takes the regional alias L REG.
        app.Sql("INSERT INTO DOSAGE_FREQUENCY (DS_CODE, DSC_ALIAS, DSC_REGALIAS) VALUES ('9801', 'L BD', 'L REG') ON DUPLICATE KEY UPDATE DSC_ALIAS = 'L BD'")
        Using client = app.SignedInClient("L-U1", "LH", "L-D9")
            Dim answer As String = app.Ask(client, "EMR_PrescFrequencies", "Filter=L B&MultiDosage=" & multiDosage & "&controlId=" & controlId & "&PrescRegLang=" & regional & "&DoCode=L-D9&bFavourite=True")
            Assert.Contains(expected, answer)
            Assert.StartsWith("<Ul>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub PrescriptionFrequenciesOfTheDoctorsFavourites()
        app.Sql("INSERT INTO DOSAGE_FREQUENCY (DS_CODE, DSC_ALIAS) VALUES ('9802', 'L QID'), ('9803', 'L QDS')")
        ' With bFavourite=False only L-D9's favourite 9802 is expected. With True the search also
        ' covers L QDS, and a filter nothing matches gives an empty answer.
        app.Sql("INSERT INTO FREQUENCY_FAV (DO_CODE, DS_CODE) VALUES ('L-D9', 9802)")
        Using client = app.SignedInClient("L-U1", "LH", "L-D9")
            Dim favourites As String = app.Ask(client, "EMR_PrescFrequencies", "Filter=L Q&DoCode=L-D9&bFavourite=False")
            Assert.Contains("'L QID','9802'", favourites)
            Assert.DoesNotContain("L QDS", favourites)
            Assert.Contains("L QDS", app.Ask(client, "EMR_PrescFrequencies", "Filter=L Q&DoCode=L-D9&bFavourite=True"))
            Assert.Equal("", app.Ask(client, "EMR_PrescFrequencies", "Filter=zzq&DoCode=L-D9&bFavourite=True"))
        End Using
    End Sub

    <Fact>
    Public Sub ComplaintAndExaminationTemplatesOfTheDoctorAndTheirTypes()
        ' Of four templates, the L-CO one has no doctor, the first L-EX one belongs to L-D6 and
        ' the second to L-D7, and the L-OT one is of a type not asked for. Only the first two are
        ' expected, each with its TMC_STATUS as the third argument.
        app.Sql("INSERT INTO TEMPLATE_MASTER (TMC_TYPE, TMC_DESC, TMC_KEYWORD, TMC_STATUS, DO_CODE) VALUES ('L-CO', 'L cough for days', 'LCGH', 'A', NULL), ('L-EX', 'L chest clear', 'LCHS', 'N', 'L-D6'), ('L-EX', 'L chest of another', 'LCHO', 'N', 'L-D7'), ('L-OT', 'L chest other type', 'LCOT', 'N', NULL)")
        Using client = app.SignedInClient("L-U1", "LH", "L-D6")
            ' Type takes a comma-separated list of template types.
            Dim answer As String = app.Ask(client, "EMR-CompaintExamTemplate", "Word=L c&Type=L-CO,L-EX&DoCode=L-D6&From=OP")
            Assert.Contains("InsertEMRTemplate('L cough for days','LCGH','A');", answer)
            Assert.Contains("InsertEMRTemplate('L chest clear','LCHS','N');", answer)
            Assert.DoesNotContain("another", answer)
            Assert.DoesNotContain("other type", answer)
            Assert.Equal("", app.Ask(client, "EMR-CompaintExamTemplate", "Word=zzq&Type=L-CO&DoCode=L-D6&From=OP"))
        End Using
    End Sub

    <Fact>
    Public Sub MedicalDictionaryAndEmrTemplatePageMethodsAnswerTheirWords()
        app.Sql("INSERT INTO MEDICAL_DICTIONARY (MDC_WORD) VALUES ('lmyalgia'), ('lmyopia'), ('lnausea')")
        app.Sql("INSERT INTO TEMPLATE_MASTER (TMC_TYPE, TMC_DESC, TMC_KEYWORD) VALUES ('L-PM', 'L knee swelling', 'LKNEE')")
        Using client = app.SignedInClient("L-U1", "LH", "L-D6")
            Dim words As String = app.PageMethod(client, "MedicalDictionary", "{""paramData"":{""word"":""lmy""}}")
            ' Entries are numbered from 1, with the word as both name and title. lnausea lacks the
            ' prefix lmy and is left out.
            Assert.Equal("{""d"":[{""id"":""1"",""name"":""lmyalgia"",""title"":""lmyalgia"",""description"":""""},{""id"":""2"",""name"":""lmyopia"",""title"":""lmyopia"",""description"":""""}]}", words)
            ' The word #knee finds the template whose description holds "knee". It is answered
            ' with the description as name and the keyword as title.
            Dim templates As String = app.PageMethod(client, "GetEMRTemplate", "{""paramData"":{""Type"":""L-PM"",""word"":""#knee"",""From"":""OP"",""DoCode"":""L-D6""}}")
            Assert.Equal("{""d"":[{""id"":""1"",""name"":""L knee swelling"",""title"":""LKNEE"",""description"":""""}]}", templates)
        End Using
    End Sub

    <Fact>
    Public Sub ModuleSessionCheckComparesTheCounterAndTheUser()
        Using client = app.SignedInClient("L-U1", "LH")
            ' A CurUserCode equal to the signed-in user plus the sign-in code answers "1|";
            ' another user's code answers "2|".
            Assert.Equal("1|", app.Ask(client, "CheckModuleSession", "ModuleCode=NS&CurCode=OU1&CurUserCode=L-U1LH"))
            Assert.Equal("2|", app.Ask(client, "CheckModuleSession", "ModuleCode=NS&CurCode=OU1&CurUserCode=L-U9LH"))
        End Using
    End Sub

End Class
