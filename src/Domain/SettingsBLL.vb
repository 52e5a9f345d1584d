Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        ''' <summary>
        ''' The users signed in anywhere but userCode, by user group: online ("Y") when their last
        ''' ping is at most five minutes old.
        ''' </summary>
        Public Function GetActiveLoginUsers(ByVal userCode As Object) As DataTable
            Return DataHelper.GetTable("SELECT G.UGC_NAME AS USERGROUP, U.UG_CODE AS GRP_KEY, U.USC_NAME AS USNAME, L.ULC_TERMINAL, U.US_CODE, L.MH_CODE, " &
                "CASE WHEN L.ULD_LASTPING >= NOW() - INTERVAL 5 MINUTE THEN 'Y' ELSE 'N' END AS ONLINESTATUS " &
                "FROM USER_LOGIN L JOIN USERS U ON U.US_CODE = L.US_CODE LEFT JOIN USER_GROUP G ON G.UG_CODE = U.UG_CODE " &
                "WHERE L.US_CODE <> @p0 ORDER BY G.UGC_NAME, U.UG_CODE, U.USC_NAME", userCode)
        End Function

        ''' <summary>Bill counters whose name holds value1, of the outlet value2 when given, with their outlet.</summary>
        Public Function GetBillCounter(ByVal value1 As String, ByVal value2 As String) As DataTable
            If String.IsNullOrEmpty(value2) Then
                Return DataHelper.GetTable("SELECT BC_CODE, BCC_DESC, OU_CODE FROM BILL_COUNTER WHERE UPPER(BCC_DESC) LIKE @p0 ORDER BY BCC_DESC", "%" & If(value1, "").ToUpper() & "%")
            End If
            Return DataHelper.GetTable("SELECT BC_CODE, BCC_DESC, OU_CODE FROM BILL_COUNTER WHERE UPPER(BCC_DESC) LIKE @p0 AND OU_CODE = @p1 ORDER BY BCC_DESC", "%" & If(value1, "").ToUpper() & "%", value2)
        End Function

        ''' <summary>The blood groups whose name holds the word, by name.</summary>
        Public Function GetBloodGroup(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT BLOODGROUPCODE, BGRPNAME FROM BLOOD_GROUP WHERE BGRPNAME LIKE @p0 ORDER BY BGRPNAME", "%" & sWord & "%")
        End Function

        ''' <summary>The districts whose name holds the word, by name.</summary>
        Public Function GetDistrict(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT DISTRICTCODE, DISTRICT FROM DISTRICT WHERE DISTRICT LIKE @p0 ORDER BY DISTRICT", "%" & sWord & "%")
        End Function

        ''' <summary>Whether the doctor's summaries show a patient's "no known allergies" (DOCTOR_SETTINGS.NKA Y).</summary>
        Public Function GetDoctorNKASettings(ByVal doCode As Object) As Boolean
            Dim flag As Object = DataHelper.GetScalar("SELECT NKA FROM DOCTOR_SETTINGS WHERE DO_CODE = @p0", doCode)
            Return flag IsNot Nothing AndAlso Not IsDBNull(flag) AndAlso CStr(flag) = "Y"
        End Function

        ''' <summary>
        ''' The doctor's settings, from the doctor's row of DOCTOR_SETTINGS: each column fills the property of
        ''' DoctorSettingsDto that has its name. A doctor without a row gets the defaults.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal doCode As String) As DoctorSettingsDto
            Return DataHelper.FirstRowAs(Of DoctorSettingsDto)(DataHelper.GetTable("SELECT * FROM DOCTOR_SETTINGS WHERE DO_CODE = @p0", doCode))
        End Function

        ''' <summary>
        ''' The references of the patient to outside hospitals (Vsd_Date, Rhc_Desc, Doc_Name the doctor referred to,
        ''' Comments, Entdoctor who entered it, Ref_Mailsend): sScope "A" all of the patient's, else those of the visit.
        ''' </summary>
        Public Function GetExternalReferenceDetails(ByVal visitNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal sScope As String) As DataTable
            Return DataHelper.GetTable("SELECT TO_CHAR(R.VSD_DATE, 'DD/MM/YYYY') AS Vsd_Date, R.RHC_DESC AS Rhc_Desc, R.REF_DOCNAME AS Doc_Name, R.COMMENTS AS Comments, D.DOC_NAME AS Entdoctor, R.REF_MAILSEND AS Ref_Mailsend FROM EXTERNAL_REFERENCE R LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE WHERE R.PT_NO = @p0 AND (@p1 = 'A' OR R.VISIT_NO = @p2) ORDER BY R.VSD_DATE DESC, R.REF_SLNO DESC", ptNo, sScope, visitNo)
        End Function

        ''' <summary>
        ''' The settings of the hospital, from its row of HOSPITAL_SETTINGS: each column fills the
        ''' property of HospitalSettingsDto that has its name.
        ''' </summary>
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Return DataHelper.FirstRowAs(Of HospitalSettingsDto)(DataHelper.GetTable("SELECT * FROM HOSPITAL_SETTINGS ORDER BY HS_SLNO LIMIT 1"))
        End Function

        ''' <summary>The insurance companies whose name holds the word, by name.</summary>
        Public Function GetInsurance(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT IN_CODE AS InsuranceCode, INC_DESC AS InsuranceName FROM INSURANCE WHERE INC_DESC LIKE @p0 ORDER BY INC_DESC", "%" & sWord & "%")
        End Function

        ''' <summary>The insurance organisations (ORG_INSURANCE 'Y') whose name holds the word, by name.</summary>
        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT ORGANISATIONCODE, ORGANISATION FROM ORGANISATION WHERE ORG_INSURANCE = 'Y' AND ORGANISATION LIKE @p0 ORDER BY ORGANISATION", "%" & sWord & "%")
        End Function

        ''' <summary>The fields made mandatory on the screens of the module, as MDC_SCREEN and MDC_FIELD.</summary>
        Public Function GetMandatoryFieldsForModule(ByVal value1 As String) As DataTable
            Return DataHelper.GetTable("SELECT MDC_SCREEN, MDC_FIELD FROM MANDATORY_FIELD WHERE MDC_MODULE = @p0", SqlText.Str(value1))
        End Function

        ''' <summary>The doctors that the user works for in the hospital (DO_CODE).</summary>
        Public Function GetMarkedDoctors(ByVal userCode As Object, ByVal hoCode As Object, ByVal value3 As String, ByVal value4 As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE FROM USER_DOCTOR WHERE US_CODE = @p0 AND MH_CODE = @p1 ORDER BY DO_CODE", userCode, hoCode)
        End Function

        ''' <summary>
        ''' The nationalities whose name holds the word, by name; status "T" keeps the active ones
        ''' only, and a nation code keeps that nation only.
        ''' </summary>
        Public Function GetNationality(ByVal sWord As String, ByVal sStatus As String, ByVal nC_Code As String) As DataTable
            Return DataHelper.GetTable("SELECT NC_CODE, NCC_NATION FROM NATIONALITY WHERE NCC_NATION LIKE @p0" &
                If(sStatus = "T", " AND NCC_STATUS = 'Y'", "") & If(String.IsNullOrEmpty(nC_Code), "", " AND NC_CODE = @p1") &
                " ORDER BY NCC_NATION", "%" & sWord & "%", nC_Code)
        End Function

        ''' <summary>The organisations whose name holds the word, by name.</summary>
        Public Function GetOrganisation(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT ORGANISATIONCODE AS OrganisationCode, ORGANISATION AS Organisation FROM ORGANISATION WHERE ORGANISATION LIKE @p0 ORDER BY ORGANISATION", "%" & sWord & "%")
        End Function

        ''' <summary>The policies whose name holds the word, of the insurance company when one is given.</summary>
        Public Function GetPolicyMaster(ByVal sWord As String, ByVal inscode As String) As DataTable
            Return DataHelper.GetTable("SELECT POLICYCODE AS PolicyCode, POLICYNAME AS PolicyName FROM POLICY WHERE POLICYNAME LIKE @p0" &
                If(String.IsNullOrEmpty(inscode), "", " AND IN_CODE = @p1") & " ORDER BY POLICYNAME", "%" & sWord & "%", inscode)
        End Function

        ''' <summary>The cities whose name holds the word, by name; status "T" keeps the active ones only.</summary>
        Public Function GetRegion(ByVal sWord As String, ByVal sStatus As String) As DataTable
            Return DataHelper.GetTable("SELECT RG_CODE, RGC_DESC FROM REGION WHERE RGC_DESC LIKE @p0" &
                If(sStatus = "T", " AND RGC_STATUS = 'Y'", "") & " ORDER BY RGC_DESC", "%" & sWord & "%")
        End Function

        ''' <summary>The relationships whose name holds the word, in the order given (by name when none is).</summary>
        Public Function GetRelations(ByVal sWord As String, ByVal orderby As String) As DataTable
            Return DataHelper.GetTable("SELECT RELATIONCODE, RELATIONSHIP FROM RELATION WHERE RELATIONSHIP LIKE @p0 ORDER BY " &
                If(String.IsNullOrEmpty(orderby), "RELATIONSHIP", orderby), "%" & sWord & "%")
        End Function

        ''' <summary>
        ''' The religions whose name holds the word, in the order given (by name when none is);
        ''' status "T" keeps the active ones only.
        ''' </summary>
        Public Function GetReligion(ByVal sWord As String, ByVal sStatus As String, ByVal orderby As String) As DataTable
            Return DataHelper.GetTable("SELECT RELIGIONCODE, RELIGION FROM RELIGION WHERE RELIGION LIKE @p0" &
                If(sStatus = "T", " AND RELIGIONSTATUS = 'Y'", "") & " ORDER BY " &
                If(String.IsNullOrEmpty(orderby), "RELIGION", orderby), "%" & sWord & "%")
        End Function

        ''' <summary>The schemes whose name holds the word, by name.</summary>
        Public Function GetScheme(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SCHEMECODE, SCHEMENAME FROM SCHEME WHERE SCHEMENAME LIKE @p0 ORDER BY SCHEMENAME", "%" & sWord & "%")
        End Function

        ''' <summary>The sources of information whose name holds the word, by name.</summary>
        Public Function GetSourceofInformation(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SORCEINFOCODE AS SorceInfoCode, SORCEINFORMATION AS SorceInformation FROM SOURCE_INFORMATION WHERE SORCEINFORMATION LIKE @p0 ORDER BY SORCEINFORMATION", "%" & sWord & "%")
        End Function

        ''' <summary>
        ''' The states whose name holds the word, by name; status "T" keeps the active ones only,
        ''' and a nation code keeps the states of that nation.
        ''' </summary>
        Public Function GetState(ByVal sWord As String, ByVal sStatus As String, ByVal nC_CODE As String) As DataTable
            Return DataHelper.GetTable("SELECT ST_CODE, ST_DESC, NC_CODE FROM STATE WHERE ST_DESC LIKE @p0" &
                If(sStatus = "T", " AND STC_STATUS = 'Y'", "") & If(String.IsNullOrEmpty(nC_CODE), "", " AND NC_CODE = @p1") &
                " ORDER BY ST_DESC", "%" & sWord & "%", nC_CODE)
        End Function

        ''' <summary>The TPAs whose name holds the word, with the name and code of their scheme, by name.</summary>
        Public Function GetTPA(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT T.TP_CODE AS TPACode, T.TPA_NAME AS TPAName, S.SCHEMENAME AS SCHEME, T.TPASCHEMECODE AS TPASchemeCode" &
                " FROM TPA T LEFT JOIN SCHEME S ON S.SCHEMECODE = T.TPASCHEMECODE WHERE T.TPA_NAME LIKE @p0 ORDER BY T.TPA_NAME", "%" & sWord & "%")
        End Function

        ''' <summary>
        ''' The chat messages to or from userCode in the hospital mhCode: the newest count of them
        ''' before the message lastChatId (or the newest when it is 0), oldest first.
        ''' </summary>
        Public Function LoadChatHistory(ByVal userCode As String, ByVal mhCode As String, ByVal lastChatId As Long, ByVal count As Integer) As DataTable
            Return DataHelper.GetTable("SELECT * FROM (SELECT C.UCC_ID, C.US_CODE, C.MH_CODE, C.UCC_TOUSCODE, C.UCC_MESSAGE, C.UCC_GROUPCHAT, C.UCC_VIEWED, C.UCD_DATE, U.USC_NAME " &
                "FROM USER_CHAT C LEFT JOIN USERS U ON U.US_CODE = C.US_CODE WHERE (C.US_CODE = @p0 OR C.UCC_TOUSCODE = @p0) AND C.MH_CODE = @p1 " &
                "AND (@p2 = 0 OR C.UCC_ID < @p2) ORDER BY C.UCC_ID DESC LIMIT " & count & ") H ORDER BY UCC_ID", userCode, mhCode, lastChatId)
        End Function

        ''' <summary>The messages to userCode in the hospital mhCode that are not viewed yet, oldest first.</summary>
        Public Function LoadOfflineChat(ByVal userCode As String, ByVal mhCode As String) As DataTable
            Return DataHelper.GetTable("SELECT C.UCC_ID, C.US_CODE, C.MH_CODE, C.UCC_TOUSCODE, C.UCC_MESSAGE, C.UCC_GROUPCHAT, C.UCC_VIEWED, C.UCD_DATE, U.USC_NAME " &
                "FROM USER_CHAT C LEFT JOIN USERS U ON U.US_CODE = C.US_CODE WHERE C.UCC_TOUSCODE = @p0 AND C.MH_CODE = @p1 AND C.UCC_VIEWED = 'N' ORDER BY C.UCC_ID", userCode, mhCode)
        End Function

        ''' <summary>
        ''' Saves each message (its user codes carry the hospital's code, Session("HoCode"), at their
        ''' end); one without text marks what its addressee sent to its sender as viewed. The id of
        ''' the last message saved.
        ''' </summary>
        Public Function SaveChatHistory(ByVal objDto As List(Of ElliderChat)) As String
            Dim mhCode As String = CStr(HttpContext.Current.Session("HoCode"))
            Dim lastId As String = ""
            For Each chat As ElliderChat In objDto
                Dim fromCode As String = ChatUserCode(chat.Uscode, mhCode)
                Dim toCode As String = ChatUserCode(chat.ToUsCode, mhCode)
                If String.IsNullOrEmpty(chat.msg) Then
                    DataHelper.Execute("UPDATE USER_CHAT SET UCC_VIEWED = 'Y' WHERE US_CODE = @p0 AND UCC_TOUSCODE = @p1 AND MH_CODE = @p2", toCode, fromCode, mhCode)
                Else
                    DataHelper.Execute("INSERT INTO USER_CHAT (US_CODE, MH_CODE, UCC_TOUSCODE, UCC_MESSAGE, UCC_GROUPCHAT, UCC_VIEWED, UCD_DATE) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, SYSDATE)",
                        fromCode, mhCode, toCode, chat.msg, CStr(chat.GroupChat), If(chat.Viewed = "Y", "Y", "N"))
                    lastId = CStr(DataHelper.GetScalar("SELECT MAX(UCC_ID) FROM USER_CHAT WHERE US_CODE = @p0 AND MH_CODE = @p1", fromCode, mhCode))
                End If
            Next
            Return lastId
        End Function

        ''' <summary>A chat's user code without the hospital's code at its end.</summary>
        Private Shared Function ChatUserCode(ByVal code As String, ByVal mhCode As String) As String
            If code Is Nothing Then Return ""
            If mhCode <> "" AndAlso code.Length > mhCode.Length AndAlso code.EndsWith(mhCode) Then Return code.Substring(0, code.Length - mhCode.Length)
            Return code
        End Function

        ''' <summary>
        ''' Saves the user's chat hot keys and default display where they are given, and answers the
        ''' user's chat settings.
        ''' </summary>
        Public Function SaveChatSettings(ByVal userCode As String, ByVal hotKeys As String, ByVal defaultDisplay As String, ByVal type As String) As DataTable
            DataHelper.Execute("UPDATE USERS SET USC_CHATHOTKEY = NVL(@p1, USC_CHATHOTKEY), USC_CHATDISPDEFAULT = NVL(@p2, USC_CHATDISPDEFAULT) WHERE US_CODE = @p0", userCode, hotKeys, defaultDisplay)
            Return DataHelper.GetTable("SELECT USC_CHATHOTKEY, USC_CHATDISPDEFAULT FROM USERS WHERE US_CODE = @p0", userCode)
        End Function

    End Class

End Namespace
