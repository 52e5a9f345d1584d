Namespace Cylaza.Mediware.CAS.Domain

    Public Class OutPatientBLL

        ''' <summary>
        ''' The doctor's empanelled (external) admissions that were in hospital from fromDt to toDt: admitted
        ''' by then and not discharged before (cancelled ones, EAC_STATUS C, left out).
        ''' </summary>
        Public Function GetEmpanelledAdmitList(ByVal doCode As String, ByVal fromDt As Date, ByVal toDt As Date, ByVal value4 As String, ByVal value5 As String) As DataTable
            Return DataHelper.GetTable("SELECT E.EAC_SLNO, E.VS_SLNO AS vsc_slno, E.PT_NO, E.DO_CODE AS do_Code, E.EAC_REFDOCODE, CAST(E.EAD_ENTDATE AS DATE) AS EAD_ENTDATE," &
                " E.EAD_ADMDATE, E.EAD_DISC, E.EAC_BED, NVL(E.EAC_STATUS, 'A') AS EAC_STATUS, NVL(E.ED_SLNO, 0) AS ED_SLNO," &
                " RD.RDC_NAME AS DOC_NAME, RD.RDC_DEPARTMENT AS DPC_DESC, RH.RHC_DESC, " & PatientColumns &
                " FROM EXT_ADMISSION E JOIN PATIENT P ON P.PT_NO = E.PT_NO " & PatientJoins &
                " LEFT JOIN REF_DOCTOR RD ON RD.RD_CODE = E.EAC_REFDOCODE LEFT JOIN REF_HOSPITAL RH ON RH.RH_CODE = RD.RH_CODE" &
                " WHERE E.DO_CODE = @p0 AND NVL(E.EAC_STATUS, 'A') <> 'C' AND NVL(E.EAD_ADMDATE, E.EAD_ENTDATE) < @p2 AND (E.EAD_DISC IS NULL OR E.EAD_DISC >= @p1)" &
                " ORDER BY E.EAD_ADMDATE", doCode, fromDt.Date, toDt.Date.AddDays(1))
        End Function

        ''' <summary>The columns of a patient (PATIENT P, SALUTATION S, NATIONALITY N) that the lists read: name, photo, age, gender, nationality, type, files, infections.</summary>
        Friend Const PatientColumns As String = "P.PTC_PTNAME AS PATIENTNAME, P.PTC_PTNAME AS PTNAME, P.PTC_PHOTO AS PATIENTPHOTO, NVL(S.SAC_ALIAS, '') AS sac_alias," &
            " TIMESTAMPDIFF(YEAR, P.PTD_DOB, SYSDATE) AS PTN_YEARAGE, MOD(TIMESTAMPDIFF(MONTH, P.PTD_DOB, SYSDATE), 12) AS MONTHAGE," &
            " DATEDIFF(SYSDATE, DATE_ADD(P.PTD_DOB, INTERVAL TIMESTAMPDIFF(MONTH, P.PTD_DOB, SYSDATE) MONTH)) AS DAYAGE," &
            " NVL(P.PTC_SEX, '') AS PTC_SEX, P.PTC_MOBILE, P.PTC_LOPHONE AS ptc_lophone, N.NCC_NATION AS Nationality, P.PTTYPE AS pttype," &
            " DECODE(P.PTTYPE, 'VI', 'VIP', 'VV', 'VVIP', 'General') AS PatientType," &
            " CASE WHEN EXISTS (SELECT 1 FROM PATIENT_FILE PF WHERE PF.PT_NO = P.PT_NO) THEN 'Y' ELSE 'N' END AS PTC_SCANNED," &
            " (SELECT MIN(ID.DSC_TYPE) FROM PATIENT_INFECTION PI JOIN INFECTIOUS_DISEASE ID ON ID.DS_CODE = PI.DS_CODE" &
            " WHERE PI.PT_NO = P.PT_NO AND PI.PTD_RELEASEDATE IS NULL) AS InfectStatus"

        ''' <summary>The joins that PatientColumns needs after PATIENT P.</summary>
        Friend Const PatientJoins As String = " LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE LEFT JOIN NATIONALITY N ON N.NC_CODE = P.NC_CODE "

        ''' <summary>
        ''' The progress notes of the patient's empanelled admission by the doctor, oldest first;
        ''' nMax, when above 0, keeps the first nMax of them.
        ''' </summary>
        Public Function GetEmpanelledPatientProgressNotes(ByVal pTNo As String, ByVal eacSlno As String, ByVal docCode As String, ByVal nMax As Integer) As DataTable
            Return DataHelper.GetTable("SELECT ED_SLNO, EDD_DATE, EDC_NOTES FROM EMPANELLED_PROGRESS_NOTES WHERE PT_NO = @p0 AND EAC_SLNO = @p1" &
                If(String.IsNullOrEmpty(docCode), "", " AND DO_CODE = @p2") & " ORDER BY EDD_DATE, ED_SLNO" & If(nMax > 0, " LIMIT " & nMax, ""), pTNo, eacSlno, docCode)
        End Function

        ''' <summary>The doctor's visits from fromDt to toDt that ask for an external admission (VSC_EXTADMN R) not yet made.</summary>
        Public Function GetEmpanelledRequestList(ByVal doCode As String, ByVal fromDt As Date, ByVal toDt As Date, ByVal value4 As String, ByVal value5 As String) As DataTable
            Return DataHelper.GetTable("SELECT V.VS_SLNO AS vsc_slno, V.PT_NO, V.DO_CODE AS do_Code, V.VSD_DATE, V.VSC_STATUS, NVL(V.VSC_FIRST, '') AS vsc_first," &
                " V.VSC_EXTREFDOCODE, V.VSD_EXTADMREQDATE, V.INS_SLNO, V.SCHEMECODE AS SchemeCode, NVL(V.VSC_EMERGENCY, 'N') AS EMERGENCY," &
                " RD.RDC_NAME AS DOC_NAME, RD.RDC_DEPARTMENT AS DPC_DESC, RH.RHC_DESC, " & PatientColumns &
                " FROM VISIT V JOIN PATIENT P ON P.PT_NO = V.PT_NO " & PatientJoins &
                " LEFT JOIN REF_DOCTOR RD ON RD.RD_CODE = V.VSC_EXTREFDOCODE LEFT JOIN REF_HOSPITAL RH ON RH.RH_CODE = RD.RH_CODE" &
                " WHERE V.DO_CODE = @p0 AND V.VSC_EXTADMN = 'R' AND V.VSD_DATE >= @p1 AND V.VSD_DATE < @p2" &
                " AND NOT EXISTS (SELECT 1 FROM EXT_ADMISSION E WHERE E.VS_SLNO = V.VS_SLNO AND NVL(E.EAC_STATUS, 'A') <> 'C')" &
                " ORDER BY V.VSD_DATE", doCode, fromDt.Date, toDt.Date.AddDays(1))
        End Function

        ''' <summary>The insurance queries that wait for the doctor's answer.</summary>
        Public Function GetInsuranceQuery(ByVal callFrom As String, ByVal doCode As String, ByVal value3 As String) As DataTable
            Return DataHelper.GetTable("SELECT IQ_SLNO, PT_NO, DO_CODE, IQC_QUERY FROM INSURANCE_QUERY WHERE DO_CODE = @p0 AND IQC_STATUS = 'P' ORDER BY IQ_SLNO", doCode)
        End Function

        ''' <summary>
        ''' The visits from docLstDate to stToDate of the doctor (all doctors when doCode is empty or
        ''' "All"), with their states, patient, session, appointment and scheme. From the care desk
        ''' (callFrom "CD"), listType "Y" keeps the emergency visits (of the triage category when one is
        ''' given) and "OB" the observation visits.
        ''' </summary>
        Public Function GetOutPatientList(ByVal doCode As String, ByVal docLstDate As Date, ByVal stToDate As Date, ByVal userCode As String, ByVal callFrom As String, ByVal listType As String, ByVal triageCat As String) As DataTable
            Dim sql As String = "SELECT V.VS_SLNO AS vsc_slno, V.PT_NO, V.DO_CODE AS do_code, D.DOC_NAME AS doc_name, V.VSD_DATE, DATE_FORMAT(V.VSD_DATE, '%h:%i %p') AS VISIT," &
                " NVL(V.VSC_STATUS, 'P') AS VSC_STATUS, NVL(V.VSC_RESULTREADY, 'N') AS VSC_RESULTREADY, NVL(V.VSC_RECONSULT, 'N') AS VSC_RECONSULT," &
                " NVL(V.VSC_REOPENSTATUS, 'N') AS vsc_reopenstatus, NVL(V.VSC_FIRST, '') AS VSC_FIRST, V.VSC_ENT AS vsc_ent, V.VSC_MLC, V.VSC_TELECONSULT, V.VSC_TRIAGE, NVL(V.VSC_EXTADMN, '') AS VSC_EXTADMN," &
                " V.VSC_FOLLOWUP, V.VSC_OBSERVATION, V.VSC_OBSERVATION AS Observation, NVL(V.VSC_EMERGENCY, 'N') AS EMERGENCY, V.VSN_SERIALNO, V.VSN_TOKEN AS vsn_token," &
                " V.CS_CODE AS cs_code, C.CSC_DESC, C.CSC_ALIAS AS csc_alias, NVL(V.APBK_SLNO, 0) AS BookingNo, A.APBK_APPFROM AS AppointmentTime," &
                " DATE_FORMAT(A.APBK_APPFROM, '%h:%i %p') AS vsd_apptime, V.VSD_CONSULTSTART AS ConsultStartTime, V.VSC_ROOM AS CRC_DESC, V.VSC_ROOM AS Room," &
                " V.VSC_OBSBED AS BedDesc, V.INS_SLNO, V.SCHEMECODE AS SchemeCode, SC.SCHEMENAME AS SchemeName, NVL(DS.CONSULTTYPE, 'N') AS consultType," &
                " (SELECT COUNT(*) FROM DOC_PATIENT_REMARKS R WHERE R.PT_NO = V.PT_NO AND R.DO_CODE = V.DO_CODE) AS DrRemarksCnt, " & PatientColumns &
                " FROM VISIT V JOIN PATIENT P ON P.PT_NO = V.PT_NO " & PatientJoins &
                " JOIN DOCTOR D ON D.DO_CODE = V.DO_CODE LEFT JOIN CLINIC_SESSION C ON C.CS_CODE = V.CS_CODE" &
                " LEFT JOIN APPOINTMENT A ON A.APBK_SLNO = V.APBK_SLNO AND A.APBK_LOCALHOSPITALCODE = V.VS_MHCODE" &
                " LEFT JOIN SCHEME SC ON SC.SCHEMECODE = V.SCHEMECODE LEFT JOIN DOCTOR_SETTINGS DS ON DS.DO_CODE = V.DO_CODE" &
                " WHERE V.VSD_DATE >= @p1 AND V.VSD_DATE < @p2 AND (@p0 = '' OR @p0 = 'All' OR V.DO_CODE = @p0)"
            If callFrom = "CD" AndAlso listType = "Y" Then
                sql &= " AND V.VSC_EMERGENCY = 'Y' AND (@p3 = '' OR V.VSC_TRIAGE = @p3)"
            ElseIf callFrom = "CD" AndAlso listType = "OB" Then
                sql &= " AND V.VSC_OBSERVATION IN ('Y', 'D')"
            End If
            Return DataHelper.GetTable(sql & " ORDER BY V.VSD_DATE", If(doCode, ""), docLstDate.Date, stToDate.Date.AddDays(1), If(triageCat, ""))
        End Function

        ''' <summary>The pending requests of the hospital to stop a consultation on the day sDate (dd/MM/yyyy).</summary>
        Public Function GetStopConsultationDet(ByVal hoCode As Object, ByVal sDate As String) As DataTable
            Return DataHelper.GetTable("SELECT SC_SLNO, DO_CODE, PT_NO, SCD_DATE FROM OP_STOP_CONSULT_REQUEST WHERE MH_CODE = @p0 AND SCC_STATUS = 'P' " &
                "AND SCD_DATE >= TO_DATE(@p1, 'dd/MM/yyyy') AND SCD_DATE < TO_DATE(@p1, 'dd/MM/yyyy') + INTERVAL 1 DAY ORDER BY SC_SLNO", hoCode, sDate)
        End Function

    End Class

End Namespace
