Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatientBLL

        ''' <summary>The beds that an admission holds now (its own and its bystanders'), with ward and room type.</summary>
        Public Function GetBedDetailsOfPatientByIpNo(ByVal iPNO As String) As DataTable
            Return DataHelper.GetTable("SELECT R.BD_CODE, R.IP_NO, R.PT_NO, R.RMC_OCCUPBY, B.RT_CODE, B.BDC_NO AS BED_NO, T.RC_CODE AS Room_CategoryCode, " &
                "NVL(T.RTC_ALIAS, T.RTC_DESC) AS Room_TypeAlias, N.NSC_DESC AS Ward " &
                "FROM RMALL R JOIN BED B ON B.BD_CODE = R.BD_CODE LEFT JOIN ROOM_TYPE T ON T.RT_CODE = B.RT_CODE " &
                "LEFT JOIN NURSING_STATION N ON N.NS_CODE = B.NS_CODE " &
                "WHERE R.IP_NO = @p0 AND R.RMD_RELESEDATE IS NULL ORDER BY R.RMA_SLNO", iPNO)
        End Function

        ''' <summary>
        ''' The beds of the outlet's nursing stations with their room and room type. strCondition is the
        ''' given SQL that the page builds (" AND ..." on BED, ROOMTYPE, NURSTATION, RMALL, IPADMISS).
        ''' </summary>
        Public Function GetBedStatus(ByVal outletCode As String, ByVal strCondition As String, ByVal value3 As String) As DataTable
            Return DataHelper.GetTable("SELECT BED.BD_CODE, BED.BDC_NO, BED.BDC_OCCUP, BED.BDN_OCCNO, BED.BDC_VIPBED, BED.REQ_STATUS, BED.RT_CODE, " &
                "ROOMTYPE.RTC_DESC, ROOMTYPE.RC_CODE, ROOMTYPE.RTC_BEDRELEASEFROM, ROOM.RMC_DESC, NURSTATION.NS_CODE " &
                "FROM BED JOIN NURSING_STATION NURSTATION ON NURSTATION.NS_CODE = BED.NS_CODE " &
                "JOIN ROOM_TYPE ROOMTYPE ON ROOMTYPE.RT_CODE = BED.RT_CODE LEFT JOIN ROOM ON ROOM.RM_CODE = BED.RM_CODE " &
                "WHERE NURSTATION.OU_CODE = @p0 " & strCondition & " ORDER BY ROOMTYPE.RTC_DESC, BED.BDC_NO", outletCode)
        End Function

        ''' <summary>The procedure categories of a lab whose name holds the word.</summary>
        Public Function GetCategoryListByLabCode(ByVal labCode As String, ByVal searchval As String) As DataTable
            Return DataHelper.GetTable("SELECT PC_CODE, PCC_DESC, PCC_TYPE FROM PROCEDURE_CATEGORY WHERE OU_CODE = @p0 AND UPPER(PCC_DESC) LIKE @p1 ORDER BY PCC_DESC",
                labCode, "%" & If(searchval, "").ToUpper() & "%")
        End Function

        Public Function GetDischargeRequestDetails(ByVal ipno As String) As DataTable
            ' The latest discharge request of the admission.
            Return DataHelper.GetTable("SELECT DISCH_REASON, REQ_DATE, DISCHARGE_DATE FROM DISCHARGE_REQUEST WHERE IP_NO = @p0 ORDER BY REQ_DATE DESC", ipno & "")
        End Function

        ''' <summary>
        ''' The doctor's in-patients admitted by dtToDate that are still in or were discharged within the
        ''' last dichargeHours hours, in the nursing station nsCode when one is given; refSearch "REF"
        ''' adds those referred to the doctor (CV_SLNO) and those the doctor transferred to another (TR_SLNO).
        ''' </summary>
        Public Function GetEMRInPatientList(ByVal doCode As String, ByVal dtToDate As Date, ByVal nsCode As String, ByVal refSearch As String, ByVal dichargeHours As Object, ByVal value6 As String) As DataTable
            Return DataHelper.GetTable(InPatientSelect &
                " LEFT JOIN IP_REFERENCE CV ON CV.IP_NO = I.IP_NO AND CV.REF_DOCODE = @p0" &
                " LEFT JOIN IP_TRANSFER TR ON TR.IP_NO = I.IP_NO AND TR.FROM_DOCODE = @p0" &
                " WHERE (NVL(I.IPC_STATUS, 'N') = 'N' OR I.IPD_DISC >= @p1) AND I.IPD_DATE <= @p2 AND (@p3 = '' OR B.NS_CODE = @p3)" &
                " AND (I.DO_CODE = @p0 OR (@p4 = 'REF' AND (CV.CV_SLNO IS NOT NULL OR TR.TR_SLNO IS NOT NULL)))" &
                " ORDER BY I.IPD_DATE",
                doCode, Date.Now.AddHours(-Val(dichargeHours & "")), dtToDate, If(nsCode, ""), If(refSearch, ""))
        End Function

        ''' <summary>
        ''' The in-patient rows the lists read (IPADMISS I with patient, doctor, current bed B and its
        ''' nursing station, scheme, diagnoses, theatre bookings and the doctor's (@p0) rounds today);
        ''' the query adds its IP_REFERENCE CV and IP_TRANSFER TR joins and its conditions.
        ''' </summary>
        Friend Const InPatientSelect As String = "SELECT I.IP_NO, I.PT_NO, I.DO_CODE AS DoCode, D.DOC_NAME AS Doc_Name, I.IPD_DATE, I.IPD_DISC," &
            " CASE WHEN NVL(I.IPC_STATUS, 'N') = 'N' THEN NULL ELSE I.IPC_STATUS END AS ipc_status, I.INS_SLNO, I.SCHEMECODE AS SC_CODE, SC.SCHEMENAME AS SchemeName," &
            " NVL(I.IPC_DISCHARGEREQ, 'N') AS IPC_DICREQSTATUS, NVL(I.IPC_DISSUMSTATUS, 'N') AS Dissumstatus, B.BDC_NO, NVL(NS.NSC_DESC, '') AS Nurstation," &
            " (SELECT GROUP_CONCAT(PD.PDC_DIAGNOSIS ORDER BY PD.PDN_STATUS SEPARATOR ', ') FROM PATIENT_DIAGNOSIS PD WHERE PD.IP_NO = I.IP_NO) AS DIAGNOSIS," &
            " I.IPC_ADMITDIAGNOSIS AS OTHDIAGNOSIS, CV.CV_SLNO, CV.CVC_CLOSE AS cvc_close, TR.TR_SLNO," &
            " CASE WHEN EXISTS (SELECT 1 FROM THEATRE_BOOKING T WHERE T.IP_NO = I.IP_NO AND NVL(T.TB_CANCEL, 'N') = 'N' AND T.TBD_DATE > SYSDATE) THEN 'PREOP'" &
            " WHEN EXISTS (SELECT 1 FROM THEATRE_BOOKING T WHERE T.IP_NO = I.IP_NO AND NVL(T.TB_CANCEL, 'N') = 'N') THEN 'POSTOP' END AS OprStatus," &
            " (SELECT COUNT(*) FROM IP_ROUNDS RD WHERE RD.IP_NO = I.IP_NO AND RD.DO_CODE = @p0 AND RD.IRD_DATE >= CURDATE()) AS RoundsCnt," &
            " TIMESTAMPDIFF(YEAR, P.PTD_DOB, SYSDATE) AS PTN_YEARAGE, MOD(TIMESTAMPDIFF(MONTH, P.PTD_DOB, SYSDATE), 12) AS PTN_MONTHAGE," &
            " DATEDIFF(SYSDATE, DATE_ADD(P.PTD_DOB, INTERVAL TIMESTAMPDIFF(MONTH, P.PTD_DOB, SYSDATE) MONTH)) AS PTN_DAYAGE, N.NCC_NATION AS PTC_NATIONALITY," &
            " P.PTC_PTNAME AS PTNAME, P.PTC_PHOTO AS PATIENTPHOTO, NVL(S.SAC_ALIAS, '') AS sac_alias, NVL(P.PTC_SEX, '') AS PTC_SEX, P.PTTYPE AS pttype," &
            " CASE WHEN EXISTS (SELECT 1 FROM PATIENT_FILE PF WHERE PF.PT_NO = P.PT_NO) THEN 'Y' ELSE 'N' END AS PTC_SCANNED," &
            " NVL(I.IPC_INFECTSTATUS, (SELECT MIN(ID.DSC_TYPE) FROM PATIENT_INFECTION PI JOIN INFECTIOUS_DISEASE ID ON ID.DS_CODE = PI.DS_CODE" &
            " WHERE PI.PT_NO = P.PT_NO AND PI.PTD_RELEASEDATE IS NULL)) AS InfectStatus" &
            " FROM IPADMISS I JOIN PATIENT P ON P.PT_NO = I.PT_NO" & OutPatientBLL.PatientJoins &
            " LEFT JOIN DOCTOR D ON D.DO_CODE = I.DO_CODE LEFT JOIN SCHEME SC ON SC.SCHEMECODE = I.SCHEMECODE" &
            " LEFT JOIN RMALL R ON R.IP_NO = I.IP_NO AND R.RMD_RELESEDATE IS NULL AND NVL(R.RMC_OCCUPBY, 'P') = 'P'" &
            " LEFT JOIN BED B ON B.BD_CODE = R.BD_CODE LEFT JOIN NURSING_STATION NS ON NS.NS_CODE = B.NS_CODE"

        ''' <summary>
        ''' The admissions on the beds of the outlet's nursing stations (of nSCode alone when it is given),
        ''' one row each with patient, bed, doctor and the flags the lists show. Discharged patients come
        ''' only when dISCHARGEDPATIENTS is true, and then those discharged since dgtimelimit (all when it
        ''' is Date.MinValue). value10 "BS" (bed status) gives a row for every bed held now, bystanders' too.
        ''' </summary>
        Public Function GetInPatientList(ByVal outletCode As String, ByVal nSCode As String, ByVal dISCHARGEDPATIENTS As Object, ByVal dgtimelimit As Date, ByVal value5 As Boolean, ByVal value6 As String, ByVal value7 As String, ByVal value8 As String, ByVal value9 As Boolean, ByVal value10 As String) As DataTable
            Dim values As New List(Of Object) From {outletCode}
            Dim sql As String = "SELECT I.IP_NO, I.PT_NO, I.DO_CODE, I.IPD_DATE, I.IPD_DISC AS DISCDATE, I.IPC_CURSTATUS, " &
                "(SELECT MAX(DB.DMC_SLNO) FROM DISCHARGE_BILL DB WHERE DB.IP_NO = I.IP_NO AND DB.DMC_CANCEL = 'N') AS DMC_SLNO, " &
                "(SELECT MAX(DB.DMN_PASSISSUE) FROM DISCHARGE_BILL DB WHERE DB.IP_NO = I.IP_NO AND DB.DMC_CANCEL = 'N') AS Passissue, " &
                "R.BD_CODE, B.RT_CODE, R.RMC_OCCUPBY AS Rmc_Occupby, P.PTC_PHOTO AS PATIENTPHOTO, P.PTC_PTNAME AS PatientName, " &
                "P.PTN_YEARAGE, P.PTN_MONTHAGE, P.PTN_DAYAGE, P.PTC_SEX, P.PTTYPE AS pttype, RM.RMC_DESC, B.BDC_NO AS BedNo, " &
                "D.DOC_NAME AS DoctorName, I.IPC_REASON AS Reason, I.IPC_INFECTSTATUS AS InfectStatus, I.IPC_DRUGGIVEN AS drugGiven, " &
                "I.IPC_DISCHARGEREQ AS IsDischargeReq, I.IPC_SPECIALCARE AS specialcare, I.INS_SLNO, I.CU_CODE AS Cu_code, C.CUC_NAME AS CuC_name, " &
                "(SELECT COUNT(*) FROM SURGERY_REQUEST S WHERE S.IP_NO = I.IP_NO) AS SurgeryReqcount, I.PKC_STATUS AS Pkc_Status, " &
                "I.IPC_MLC AS Ipc_Mlc, I.IPC_PRECAUTIONALERT AS IsPrecautionAlert, N.NS_CODE " &
                "FROM IPADMISS I JOIN RMALL R ON R.IP_NO = I.IP_NO JOIN BED B ON B.BD_CODE = R.BD_CODE " &
                "JOIN NURSING_STATION N ON N.NS_CODE = B.NS_CODE LEFT JOIN ROOM RM ON RM.RM_CODE = B.RM_CODE " &
                "LEFT JOIN PATIENT P ON P.PT_NO = I.PT_NO LEFT JOIN DOCTOR D ON D.DO_CODE = I.DO_CODE " &
                "LEFT JOIN CUSTOMER C ON C.CU_CODE = I.CU_CODE WHERE N.OU_CODE = @p0"
            If Not String.IsNullOrEmpty(nSCode) Then
                values.Add(nSCode)
                sql &= " AND N.NS_CODE = @p" & (values.Count - 1)
            End If
            If value10 = "BS" Then
                sql &= " AND R.RMD_RELESEDATE IS NULL"
            Else
                sql &= " AND R.RMA_SLNO = (SELECT MAX(X.RMA_SLNO) FROM RMALL X WHERE X.IP_NO = I.IP_NO AND X.RMC_OCCUPBY = 'P')"
            End If
            If IsTrue(dISCHARGEDPATIENTS) Then
                If dgtimelimit <> Date.MinValue Then
                    values.Add(dgtimelimit)
                    sql &= " AND (I.IPD_DISC IS NULL OR I.IPD_DISC >= @p" & (values.Count - 1) & ")"
                End If
            Else
                sql &= " AND I.IPD_DISC IS NULL"
            End If
            Return DataHelper.GetTable(sql & " ORDER BY I.IPD_DATE, I.IP_NO", values.ToArray())
        End Function

        Private Shared Function IsTrue(ByVal value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return False
            Dim s As String = value.ToString().Trim().ToUpper()
            Return s = "TRUE" OrElse s = "Y" OrElse s = "1"
        End Function

        ''' <summary>The diagnoses marked for the patient in admissions, the latest first.</summary>
        Public Function GetNSDiagnosisList(ByVal ptNo As String) As DataTable
            Return DiagnosisList(ptNo, "NVL(P.IP_NO, '') <> ''")
        End Function

        ''' <summary>The diagnoses marked for the patient out of admission, the latest first.</summary>
        Public Function GetNSOPDiagnosisList(ByVal ptNo As String) As DataTable
            Return DiagnosisList(ptNo, "NVL(P.IP_NO, '') = ''")
        End Function

        ''' <summary>The requests of the hospital to shift an in-patient to the outlet ouCode, in the status (P requested, Y arrived).</summary>
        Public Function GetPendingShiftRequests(ByVal hoCode As String, ByVal ouCode As String, ByVal status As String) As DataTable
            Return DataHelper.GetTable("SELECT SR_SLNO, IP_NO, SRD_DATE FROM SHIFT_REQUEST WHERE MH_CODE = @p0 AND OU_CODE = @p1 AND SRC_STATUS = @p2 ORDER BY SR_SLNO", hoCode, ouCode, status)
        End Function

        ''' <summary>
        ''' Active procedures whose name, alias or CPT code holds the word, of the category catCode and the
        ''' lab labCode when given, with the hospital's rate and COVEREDPROC set when the scheme resCode covers it.
        ''' </summary>
        Public Function GetProcedureList(ByVal catCode As String, ByVal labCode As String, ByVal searchVal As String, ByVal hocodeIs As String, ByVal priceClass As String, ByVal doCode As String, ByVal favChkd As Boolean, ByVal consultType As String, ByVal resCode As String, ByVal repCode As String) As DataTable
            Dim values As New List(Of Object) From {"%" & If(searchVal, "").ToUpper() & "%", hocodeIs, If(resCode, "")}
            Dim sql As String = "SELECT P.PD_CODE, P.PDC_DESC, P.PDC_ALIAS, P.PDC_CPTCODE AS CPT_CODE, P.PPC_CODE, P.PPC_COLOR AS Ppc_Color, P.PDC_PICKUPBY, " &
                "C.PCC_TYPE, P.PDC_REPTYPE AS REPORTTYPE, (SELECT MAX(R.PDN_RATE) FROM PROCEDURE_RATE R WHERE R.PD_CODE = P.PD_CODE AND R.MH_CODE = @p1) AS Amount, " &
                "(SELECT MAX(S.PD_CODE) FROM SCHEME_PROCEDURE S WHERE S.PD_CODE = P.PD_CODE AND S.SCHEMECODE = @p2) AS COVEREDPROC " &
                "FROM PROCEDURES P LEFT JOIN PROCEDURE_CATEGORY C ON C.PC_CODE = P.PC_CODE " &
                "WHERE NVL(P.PDC_STATUS, 'Y') = 'Y' AND (UPPER(P.PDC_DESC) LIKE @p0 OR UPPER(NVL(P.PDC_ALIAS, ' ')) LIKE @p0 OR UPPER(NVL(P.PDC_CPTCODE, ' ')) LIKE @p0)"
            If Not String.IsNullOrEmpty(catCode) Then
                values.Add(catCode)
                sql &= " AND P.PC_CODE = @p" & (values.Count - 1)
            End If
            If Not String.IsNullOrEmpty(labCode) Then
                values.Add(labCode)
                sql &= " AND C.OU_CODE = @p" & (values.Count - 1)
            End If
            Return DataHelper.GetTable(sql & " ORDER BY P.PDC_DESC", values.ToArray())
        End Function

        ''' <summary>The procedure pick-up times whose name holds the word.</summary>
        Public Function GetProcedureTime(ByVal searchval As String) As DataTable
            Return DataHelper.GetTable("SELECT PP_CODE, PPC_DESC, PPC_TIME FROM PROC_PICKUP_TIME WHERE UPPER(PPC_DESC) LIKE @p0 ORDER BY PPC_DESC",
                "%" & If(searchval, "").ToUpper() & "%")
        End Function

        ''' <summary>The closed relieve requests of the outlet's patients (searchText in the name or ID).</summary>
        Public Function GetRelieveRequestCloseList(ByVal outletCode As String, ByVal searchText As String) As DataTable
            Return RelieveRequests(outletCode, searchText, "C")
        End Function

        ''' <summary>The pending relieve requests of the outlet's patients (searchText in the name or ID).</summary>
        Public Function GetRelieveRequestList(ByVal outletCode As String, ByVal searchText As String) As DataTable
            Return RelieveRequests(outletCode, searchText, "P")
        End Function

        Private Function RelieveRequests(ByVal outletCode As String, ByVal searchText As String, ByVal status As String) As DataTable
            Return DataHelper.GetTable("SELECT Q.IRC_SLNO AS IPC_SLNO, Q.IP_NO, Q.PT_NO, Q.IRD_DATE, Q.IRD_CLOSEDATE, Q.IRC_REMARKS, Q.IRC_CLOSEREMARKS, " &
                "(SELECT MAX(DB.DMD_DATE) FROM DISCHARGE_BILL DB WHERE DB.IP_NO = Q.IP_NO AND DB.DMC_CANCEL = 'N') AS DMD_DATE, " &
                "I.IPD_DATE, R.BD_CODE, B.RT_CODE, NVL(P.PTC_PTNAME, Q.PTC_PTNAME) AS PatientName, P.PTN_YEARAGE, P.PTN_MONTHAGE, P.PTN_DAYAGE, " &
                "P.PTC_SEX, RM.RMC_DESC, B.BDC_NO AS BedNo, D.DOC_NAME " &
                "FROM IP_RELIEVE_REQUEST Q JOIN IPADMISS I ON I.IP_NO = Q.IP_NO JOIN RMALL R ON R.IP_NO = Q.IP_NO " &
                "AND R.RMA_SLNO = (SELECT MAX(X.RMA_SLNO) FROM RMALL X WHERE X.IP_NO = Q.IP_NO AND X.RMC_OCCUPBY = 'P') " &
                "JOIN BED B ON B.BD_CODE = R.BD_CODE JOIN NURSING_STATION N ON N.NS_CODE = B.NS_CODE " &
                "LEFT JOIN ROOM RM ON RM.RM_CODE = B.RM_CODE LEFT JOIN PATIENT P ON P.PT_NO = Q.PT_NO LEFT JOIN DOCTOR D ON D.DO_CODE = I.DO_CODE " &
                "WHERE N.OU_CODE = @p0 AND Q.IRC_STATUS = @p1 AND (UPPER(NVL(P.PTC_PTNAME, Q.PTC_PTNAME)) LIKE @p2 OR UPPER(Q.PT_NO) LIKE @p2) " &
                "ORDER BY Q.IRD_DATE", outletCode, status, "%" & If(searchText, "").ToUpper() & "%")
        End Function

        ''' <summary>The allotments that hold the bed now.</summary>
        Public Function GetRmallDetails(ByVal value1 As String) As DataTable
            Return DataHelper.GetTable("SELECT RMA_SLNO, BD_CODE, IP_NO, PT_NO, RT_CODE, RMD_ALLOTDATE, RMC_OCCUPBY FROM RMALL WHERE BD_CODE = @p0 AND RMD_RELESEDATE IS NULL", value1)
        End Function

        ''' <summary>The patient's admission on the day of ipDate (IP_NO, IPD_DATE, DOC_NAME of its doctor), the latest that day.</summary>
        Public Function GetAdmissionOnDate(ByVal pt_no As String, ByVal ipDate As Date) As DataTable
            Return DataHelper.GetTable("SELECT A.IP_NO, A.IPD_DATE, D.DOC_NAME FROM IPADMISS A LEFT JOIN DOCTOR D ON D.DO_CODE = A.DO_CODE WHERE A.PT_NO = @p0 AND A.IPD_DATE >= @p1 AND A.IPD_DATE < @p2 ORDER BY A.IPD_DATE DESC LIMIT 1", pt_no, ipDate.Date, ipDate.Date.AddDays(1))
        End Function

        ''' <summary>"Y" when the in-patient stay's data came from the old system (IPADMISS.IPC_MIGRATED), else "N".</summary>
        Public Function IsMigratedData(ByVal pt_no As String, ByVal ipno As String) As String
            Dim flag As Object = DataHelper.GetScalar("SELECT IPC_MIGRATED FROM IPADMISS WHERE PT_NO = @p0 AND IP_NO = @p1", pt_no, ipno)
            If flag Is Nothing OrElse IsDBNull(flag) Then Return "N"
            Return CStr(flag)
        End Function

        ''' <summary>Closes the admission's relieve request seriano with the remarks, at closeDate (now when it is Date.MinValue or empty).</summary>
        Public Sub RelieveRequestClose(ByVal ip_no As String, ByVal seriano As String, ByVal rRRemarks As String, ByVal minValue As Object)
            Dim closeDate As Date = Date.Now
            If minValue IsNot Nothing AndAlso TypeOf minValue Is Date AndAlso CDate(minValue) <> Date.MinValue Then closeDate = CDate(minValue)
            DataHelper.Execute("UPDATE IP_RELIEVE_REQUEST SET IRC_STATUS = 'C', IRD_CLOSEDATE = @p0, IRC_CLOSEREMARKS = @p1 WHERE IP_NO = @p2 AND IRC_SLNO = @p3",
                closeDate, rRRemarks, ip_no, seriano)
        End Sub

        ''' <summary>
        ''' Beds whose number, room type or ward holds the word; value2 "A" keeps the available ones,
        ''' nsCode and rtCode (when given) the ward and the room type.
        ''' </summary>
        Public Function SearchRoom(ByVal search_Code As String, Optional ByVal value2 As String = "", Optional ByVal nsCode As String = "", Optional ByVal value4 As Object = Nothing, Optional ByVal rtCode As String = "") As DataTable
            Dim values As New List(Of Object) From {"%" & If(search_Code, "").ToUpper() & "%"}
            Dim sql As String = "SELECT B.BD_CODE, B.BDC_NO AS Bed_Number, B.BDC_SHAREDBED, B.BDC_OCCUP, B.BDC_VIPBED, B.BDC_ALLOWCATGCHANGE, " &
                "T.RC_CODE AS Room_Category, B.RT_CODE AS Room_TypeCode, T.RTC_DESC AS Room_Type, NVL(T.RTC_ICU, 'N') AS ICU, " &
                "RM.RMC_SHAREDROOMTYPE, N.NSC_DESC AS Ward " &
                "FROM BED B JOIN ROOM_TYPE T ON T.RT_CODE = B.RT_CODE LEFT JOIN NURSING_STATION N ON N.NS_CODE = B.NS_CODE " &
                "LEFT JOIN ROOM RM ON RM.RM_CODE = B.RM_CODE " &
                "WHERE (UPPER(B.BDC_NO) LIKE @p0 OR UPPER(T.RTC_DESC) LIKE @p0 OR UPPER(N.NSC_DESC) LIKE @p0)"
            If value2 = "A" Then sql &= " AND B.BDC_OCCUP = 'A' AND NVL(B.REQ_STATUS, 'N') <> 'H'"
            If Not String.IsNullOrEmpty(nsCode) Then
                values.Add(nsCode)
                sql &= " AND B.NS_CODE = @p" & (values.Count - 1)
            End If
            If Not String.IsNullOrEmpty(rtCode) Then
                values.Add(rtCode)
                sql &= " AND B.RT_CODE = @p" & (values.Count - 1)
            End If
            Return DataHelper.GetTable(sql & " ORDER BY B.BDC_NO", values.ToArray())
        End Function

        ''' <summary>The room categories of the hospital (ROOM_CATEGORY) whose name holds search_Code.</summary>
        Public Function SearchRoomCategory(ByVal search_Code As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT RC_CODE AS Room_CategoryCode, RCC_DESC AS Room_CategoryName FROM ROOM_CATEGORY " &
                "WHERE MH_CODE = @p0 AND RCC_DESC LIKE @p1 ORDER BY RCC_DESC", hoCode, "%" & search_Code & "%")
        End Function

        ''' <summary>The room types of the hospital (ROOM_TYPE) whose name holds search_Code, with their room category (ROOM_CATEGORY).</summary>
        Public Function SearchRoomType(ByVal search_Code As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT T.RT_CODE AS Room_TypeCode, T.RTC_DESC AS Room_TypeName, T.RC_CODE AS Room_CategoryCode, NVL(C.RCC_DESC, '') AS Room_CategoryName, " &
                "T.RTC_ICU AS ICU, T.RMC_COMMONOCCUPTYPE FROM ROOM_TYPE T LEFT JOIN ROOM_CATEGORY C ON C.RC_CODE = T.RC_CODE " &
                "WHERE T.MH_CODE = @p0 AND T.RTC_DESC LIKE @p1 ORDER BY T.RTC_DESC", hoCode, "%" & search_Code & "%")
        End Function

        Private Function DiagnosisList(ByVal ptNo As String, ByVal sKind As String) As DataTable
            Return DataHelper.GetTable("SELECT D.DOC_NAME AS DOCNAME, P.PDC_DIAGNOSIS AS DIAGNOSIS, P.ICD_CODE, P.PDN_STATUS AS STATUS, P.PDD_DATE AS VSD_DATE " &
                "FROM PATIENT_DIAGNOSIS P LEFT JOIN DOCTOR D ON D.DO_CODE = P.DO_CODE WHERE P.PT_NO = @p0 AND " & sKind & " ORDER BY P.PDD_DATE DESC",
                SqlText.Str(ptNo))
        End Function

    End Class

End Namespace
