Namespace Cylaza.Mediware.CAS.Domain

    Public Class DoctorBLL

        ''' <summary>Whether the doctor works in casualty (DOC_CASUALTY Y).</summary>
        Public Function CheckCasualtyDoctor(ByVal doCode As String) As Boolean
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM DOCTOR WHERE DO_CODE = @p0 AND DOC_CASUALTY = 'Y'", doCode)) > 0
        End Function

        ''' <summary>
        ''' The departments that have an active doctor, whose name holds the filter, by name;
        ''' favourite "Y" keeps the favourite departments only.
        ''' </summary>
        Public Function EMR_GetDepartment(ByVal sFilter As String, ByVal favourite As String) As DataTable
            Return DataHelper.GetTable("SELECT D.DP_CODE, D.DPC_DESC FROM DEPARTMENT D WHERE D.DPC_DESC LIKE @p0" &
                " AND EXISTS (SELECT 1 FROM DOCTOR A JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE WHERE S.DP_CODE = D.DP_CODE AND A.DOC_STATUS = 'Y')" &
                If(favourite = "Y", " AND D.DPC_FAVOURITE = 'Y'", "") & " ORDER BY D.DPC_DESC", "%" & sFilter & "%")
        End Function

        ''' <summary>The doctors marked heads of department (of the speciality, when given) whose name holds sFilter.</summary>
        Public Function EMR_GetDepartmentHead(ByVal spcode As String, ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE, DOC_NAME, DOC_MOBILE, DOC_EMAIL, DOC_QUAL, DOC_REGNO FROM DOCTOR WHERE NVL(DOC_HOD, 'N') = 'Y' " &
                "AND (@p0 = '' OR SP_CODE = @p0) AND UPPER(DOC_NAME) LIKE @p1 ORDER BY DOC_NAME", SqlText.Str(spcode), SqlText.LikeWord(sFilter))
        End Function

        ''' <summary>The specialities of a department (all when dpcode is empty) whose name contains the filter.</summary>
        Public Function EMR_GetSpeciality(ByVal dpcode As String, ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT SP_CODE, SPC_DESC FROM SPECIALITY WHERE (NVL(@p0, '') = '' OR DP_CODE = @p0) AND UPPER(SPC_DESC) LIKE '%' || UPPER(NVL(@p1, '')) || '%' ORDER BY SPC_DESC", dpcode, sFilter)
        End Function

        ''' <summary>All departments whose name holds the filter, by name.</summary>
        Public Function GetAllDepartment(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT DP_CODE, DPC_DESC FROM DEPARTMENT WHERE DPC_DESC LIKE @p0 ORDER BY DPC_DESC", "%" & sFilter & "%")
        End Function

        ''' <summary>
        ''' The departments whose name holds the filter and that have an active doctor of the
        ''' hospital (VW_DOCTOR), by name.
        ''' </summary>
        Public Function GetAllDepartmentListRefReq(ByVal sFilter As String, ByVal mhCode As String) As DataTable
            Return DataHelper.GetTable("SELECT D.DP_CODE, D.DPC_DESC FROM DEPARTMENT D WHERE D.DPC_DESC LIKE @p0" &
                " AND EXISTS (SELECT 1 FROM DOCTOR A JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE JOIN VW_DOCTOR V ON V.DO_CODE = A.DO_CODE" &
                " WHERE S.DP_CODE = D.DP_CODE AND A.DOC_STATUS = 'Y' AND V.MH_CODE = @p1) ORDER BY D.DPC_DESC", "%" & sFilter & "%", mhCode)
        End Function

        ''' <summary>The active doctors of the speciality of the given doctor whose name contains the word.</summary>
        Public Function GetAllDoctorsfromSpeciality(ByVal doCode As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT D.DO_CODE, D.DOC_NAME FROM DOCTOR D WHERE D.SP_CODE = (SELECT S.SP_CODE FROM DOCTOR S WHERE S.DO_CODE = @p0) AND NVL(D.DOC_STATUS, 'Y') = 'Y' AND UPPER(D.DOC_NAME) LIKE '%' || UPPER(NVL(@p1, '')) || '%' ORDER BY D.DOC_NAME", doCode, sWord)
        End Function

        ''' <summary>
        ''' The doctors that the given where-clause keeps (DOCTOR A, SPECIALITY S, DEPARTMENT D),
        ''' with their speciality and department and Active "Yes"/"No"; a hospital keeps the
        ''' doctors of that hospital (VW_DOCTOR), a visit type those of that visit type, and
        ''' favourite "Y" the favourite doctors.
        ''' </summary>
        Public Function GetDatatable(ByVal lWhere As String, Optional ByVal hoCode As String = "", Optional ByVal vstType As String = "", Optional ByVal favourite As String = "") As DataTable
            Dim conditions As New List(Of String)
            If Not String.IsNullOrEmpty(lWhere) AndAlso lWhere.Trim() <> "" Then conditions.Add("(" & lWhere & ")")
            If Not String.IsNullOrEmpty(hoCode) Then conditions.Add("EXISTS (SELECT 1 FROM VW_DOCTOR V WHERE V.DO_CODE = A.DO_CODE AND V.MH_CODE = @p0)")
            If Not String.IsNullOrEmpty(vstType) Then conditions.Add("A.DOC_VISITTYPE = @p1")
            If favourite = "Y" Then conditions.Add("A.DOC_FAVOURITE = 'Y'")
            Return DataHelper.GetTable("SELECT A.DO_CODE AS DoCode, A.DOC_NAME AS DocName, A.DOC_PHONE AS DocPhone, A.DOC_MOBILE AS DocMobile," &
                " A.SP_CODE, S.SPC_DESC AS DocSpeciality, D.DP_CODE AS DepartmentCode, D.DPC_DESC, DECODE(A.DOC_STATUS, 'Y', 'Yes', 'No') AS Active" &
                " FROM DOCTOR A LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE LEFT JOIN DEPARTMENT D ON D.DP_CODE = S.DP_CODE" &
                If(conditions.Count = 0, "", " WHERE " & String.Join(" AND ", conditions)) & " ORDER BY A.DOC_NAME", hoCode, vstType)
        End Function

        ''' <summary>
        ''' The doctor and the other doctors of his department, the doctor first (Spec_code is a
        ''' doctor's speciality); include "N" leaves out the inactive ones.
        ''' </summary>
        Public Function GetDeptDoctors(ByVal docode As String, Optional ByVal value2 As Object = Nothing, Optional ByVal includeInactive As String = "") As DataTable
            Return DataHelper.GetTable("SELECT A.DO_CODE AS Do_Code, A.DOC_NAME AS Doc_Name, A.SP_CODE AS Spec_code, S.DP_CODE AS Dp_Code" &
                " FROM DOCTOR A JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE" &
                " WHERE S.DP_CODE = (SELECT S2.DP_CODE FROM DOCTOR A2 JOIN SPECIALITY S2 ON S2.SP_CODE = A2.SP_CODE WHERE A2.DO_CODE = @p0)" &
                If(includeInactive = "N", " AND (A.DOC_STATUS = 'Y' OR A.DO_CODE = @p0)", "") &
                " ORDER BY DECODE(A.DO_CODE, @p0, 0, 1), A.DOC_NAME", docode)
        End Function

        ''' <summary>
        ''' The active doctors that the given conditions keep (" AND ..." on DOCTOR, SPECIALITY and
        ''' DEPARTMENT), by name.
        ''' </summary>
        Public Function GetDeptWiseAvailDoctors(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT DOCTOR.DO_CODE AS DoCode, DOCTOR.DOC_NAME AS DocName, DEPARTMENT.DP_CODE, DEPARTMENT.DPC_DESC" &
                " FROM DOCTOR, SPECIALITY, DEPARTMENT WHERE SPECIALITY.SP_CODE = DOCTOR.SP_CODE AND DEPARTMENT.DP_CODE = SPECIALITY.DP_CODE" &
                " AND DOCTOR.DOC_STATUS = 'Y' " & sFilter & " ORDER BY DOCTOR.DOC_NAME")
        End Function

        Public Function GetDeptWiseAvailDoctorsRefReq(ByVal sFilter As String, ByVal mhCode As String, ByVal refReqdate As Date) As DataTable
            ' As GetDeptWiseAvailDoctors, of the hospital, with whether the day is a leave day (DOCLEAVE)
            ' or a non-consulting day (VW_DOCTOR.DOC_NONCON) of each doctor.
            Dim sDay As String = refReqdate.ToString("ddd", Globalization.CultureInfo.InvariantCulture).ToUpper()
            Return DataHelper.GetTable("SELECT DOCTOR.DO_CODE AS DoCode, DOCTOR.DOC_NAME AS DocName, department.DPC_DESC AS DepartmentName, " &
                "CASE WHEN EXISTS (SELECT 1 FROM DOCLEAVE L WHERE L.DO_CODE = DOCTOR.DO_CODE AND L.DO_DATE = @p1 AND L.DOC_MHCODE = @p0) THEN 'Y' ELSE 'N' END AS LeaveDay, " &
                "CASE WHEN EXISTS (SELECT 1 FROM VW_DOCTOR V WHERE V.DO_CODE = DOCTOR.DO_CODE AND V.MH_CODE = @p0 AND UPPER(V.DOC_NONCON) LIKE CONCAT('%', @p2, '%')) THEN 'Y' ELSE 'N' END AS NonConsultDay " &
                "FROM DOCTOR JOIN SPECIALITY ON SPECIALITY.SP_CODE = DOCTOR.SP_CODE JOIN DEPARTMENT department ON department.DP_CODE = SPECIALITY.DP_CODE " &
                "WHERE NVL(DOCTOR.DOC_STATUS, 'Y') = 'Y' AND (@p0 = '' OR EXISTS (SELECT 1 FROM VW_DOCTOR V WHERE V.DO_CODE = DOCTOR.DO_CODE AND V.MH_CODE = @p0)) " & sFilter & " ORDER BY DOCTOR.DOC_NAME",
                mhCode & "", refReqdate.Date, sDay)
        End Function

        ''' <summary>The doctors among sDoctors (a comma list) that have token sessions, by name.</summary>
        Public Function GetDoctorHaveAppCession(ByVal sDoctors As String) As List(Of DoctorDto)
            Return ToDoctors(DataHelper.GetTable("SELECT A.DO_CODE, A.DOC_NAME, NVL(S.SPC_DESC, '') AS SPC_DESC FROM DOCTOR A LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE" &
                " WHERE FIND_IN_SET(A.DO_CODE, @p0) > 0 AND EXISTS (SELECT 1 FROM DOCTOR_SESSION T WHERE T.DO_CODE = A.DO_CODE)" &
                " ORDER BY A.DOC_NAME", AppointmentBLL.CodeList(sDoctors)))
        End Function

        Private Shared Function ToDoctors(ByVal dt As DataTable) As List(Of DoctorDto)
            Dim list As New List(Of DoctorDto)
            For Each r As DataRow In dt.Rows
                list.Add(New DoctorDto With {.DoCode = r("DO_CODE").ToString(), .DocName = r("DOC_NAME").ToString(), .Speciality = r("SPC_DESC").ToString()})
            Next
            Return list
        End Function

        ''' <summary>The column of a DoctorDto field (or a column named as it is) for Criteria.</summary>
        Private Shared Function ColumnOf(ByVal sField As String) As String
            Select Case sField.ToUpper()
                Case "DOCODE", "DO_CODE" : Return "A.DO_CODE"
                Case "DOCNAME", "DOC_NAME" : Return "A.DOC_NAME"
                Case "SPECIALITY" : Return "S.SPC_DESC"
                Case Else : Return sField
            End Select
        End Function

        ''' <summary>The doctor's signature image (kind G) as the column sig.</summary>
        Public Function GetDoctorSignature(ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT SIG FROM DOCTOR_SIGNATURE WHERE DO_CODE = @p0 AND DSC_TYPE = 'G'", SqlText.Str(docode))
        End Function

        ''' <summary>The doctor's signature image for investigation reports (kind I) as the column sig.</summary>
        Public Function GetDoctorSignatureforInvst(ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT SIG FROM DOCTOR_SIGNATURE WHERE DO_CODE = @p0 AND DSC_TYPE = 'I'", SqlText.Str(docode))
        End Function

        ''' <summary>The doctor's speciality code; "" when the doctor is unknown.</summary>
        Public Function GetDoctorSpeciality(ByVal doCode As String) As String
            Dim value As Object = DataHelper.GetScalar("SELECT SP_CODE FROM DOCTOR WHERE DO_CODE = @p0", doCode)
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString()
        End Function

        ''' <summary>The house surgeons whose name contains the word.</summary>
        Public Function GetHouseSurgeons(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT HS_CODE, HSC_DESC FROM HOUSE_SURGEON WHERE UPPER(HSC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY HSC_DESC", sWord)
        End Function

        ''' <summary>The laser treatment areas (LASER_TREATMENT) that the given conditions (" AND ..." on its columns) choose.</summary>
        Public Function GetLaserTreatment(ByVal objcriteria As String) As DataTable
            Return DataHelper.GetTable("SELECT LT_CODE, LT_DESC, DP_CODE FROM LASER_TREATMENT WHERE 1 = 1 " & objcriteria & " ORDER BY LT_DESC")
        End Function

        ''' <summary>
        ''' The laser hair removal assessment of the consultation opnKey, or (opnKey empty) the latest of the doctor's
        ''' visit visitno of the patient, with its OPN_KEY.
        ''' </summary>
        Public Function GetLaserTreatmentDetails(ByVal sDoctor As String, ByVal sPatientNo As String, ByVal visitno As String, ByVal hoCode As Object, ByVal opnKey As String) As DataTable
            Return DataHelper.GetTable("SELECT L.* FROM LASER_HAIR_REMOVAL L WHERE L.PT_NO = @p0 AND " & LaserKeyCondition(opnKey) & " ORDER BY L.LHRT_DATE DESC, L.LHR_SLNO DESC LIMIT 1", sPatientNo, sDoctor, visitno, Val(opnKey))
        End Function

        ''' <summary>The medicines asked about at the laser assessment of the consultation opnKey (or of the doctor's latest for the visit): OPN_KEY, MED_DESC, MED_TAKEN.</summary>
        Public Function GetMedicineTaken(ByVal sDoctor As String, ByVal sPatientNo As String, ByVal visitno As String, ByVal hoCode As Object, ByVal opnKey As String) As DataTable
            Return DataHelper.GetTable("SELECT M.OPN_KEY, M.MED_DESC, M.MED_TAKEN FROM LASER_MEDICINE_TAKEN M WHERE M.OPN_KEY = (" & LaserKeySql(opnKey) & ") ORDER BY M.LMT_SLNO", sPatientNo, sDoctor, visitno, Val(opnKey))
        End Function

        ''' <summary>The doctor's consultation (OPN_KEY) of the patient's visit, the latest first.</summary>
        Public Function GetOpnKey(ByVal doCode As String, ByVal ptno As String, ByVal visitno As String, ByVal hoCode As Object) As DataTable
            Return DataHelper.GetTable("SELECT OPN_KEY FROM OPCONSULT WHERE DO_CODE = @p0 AND PT_NO = @p1 AND VISIT_NO = @p2 ORDER BY OPN_KEY DESC", doCode, ptno, visitno)
        End Function

        ''' <summary>The laser side effects (LASER_SIDEEFFECT) that the given conditions ("AND ..." on its columns) choose.</summary>
        Public Function GetSideEffects(ByVal objcriteria As String) As DataTable
            Return DataHelper.GetTable("SELECT LS_CODE, LS_DESC, DP_CODE FROM LASER_SIDEEFFECT WHERE 1 = 1 " & objcriteria & " ORDER BY LS_DESC")
        End Function

        ''' <summary>
        ''' The laser sessions of the consultation opnKey (or of the doctor's latest laser assessment for the visit):
        ''' OPN_KEY, Slno, TrDate (dd/MM/yyyy), Fluence, PulseWidth, Treatmentarea, SideEffect, Remark.
        ''' </summary>
        Public Function GetTreatmentDetails(ByVal sDoctor As String, ByVal sPatientNo As String, ByVal visitno As String, ByVal hoCode As Object, ByVal opnKey As String) As DataTable
            Return DataHelper.GetTable("SELECT T.OPN_KEY, ROW_NUMBER() OVER (ORDER BY T.TRDATE, T.LTD_SLNO) AS Slno, TO_CHAR(T.TRDATE, 'DD/MM/YYYY') AS TrDate, T.FLUENCE AS Fluence, T.PULSEWIDTH AS PulseWidth, A.LT_DESC AS Treatmentarea, S.LS_DESC AS SideEffect, T.REMARK AS Remark FROM LASER_TREATMENT_DETAIL T LEFT JOIN LASER_TREATMENT A ON A.LT_CODE = T.LT_CODE LEFT JOIN LASER_SIDEEFFECT S ON S.LS_CODE = T.LS_CODE WHERE T.OPN_KEY = (" & LaserKeySql(opnKey) & ") ORDER BY T.TRDATE, T.LTD_SLNO", sPatientNo, sDoctor, visitno, Val(opnKey))
        End Function

        ' The laser assessment of the consultation (@p3) when opnKey is given, else the doctor's (@p1) for the visit (@p2); patient @p0.
        Private Shared Function LaserKeyCondition(ByVal opnKey As String) As String
            If Val(opnKey) > 0 Then Return "L.OPN_KEY = @p3"
            Return "L.DO_CODE = @p1 AND L.VISIT_NO = @p2"
        End Function

        Private Shared Function LaserKeySql(ByVal opnKey As String) As String
            Return "SELECT L.OPN_KEY FROM LASER_HAIR_REMOVAL L WHERE L.PT_NO = @p0 AND " & LaserKeyCondition(opnKey) & " ORDER BY L.LHRT_DATE DESC, L.LHR_SLNO DESC LIMIT 1"
        End Function

        ''' <summary>The doctor the user works for by default (DO_CODE of the user's row).</summary>
        Public Function GetUserDefaultDoctor(ByVal userCode As Object) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE FROM USERS WHERE US_CODE = @p0", CStr(userCode))
        End Function

        ''' <summary>The active doctors the user works for (USER_DOCTOR), in the hospital when one is given, whose name holds the word.</summary>
        Public Function GetUserWiseDoctors(ByVal userCode As String, ByVal sWord As String, ByVal multiHospitalCode As String) As DataTable
            Return DataHelper.GetTable("SELECT DISTINCT A.DO_CODE AS DoCode, A.DOC_NAME AS DocName FROM USER_DOCTOR U JOIN DOCTOR A ON A.DO_CODE = U.DO_CODE" &
                " WHERE U.US_CODE = @p0 AND A.DOC_STATUS = 'Y' AND A.DOC_NAME LIKE @p1" &
                If(String.IsNullOrEmpty(multiHospitalCode), "", " AND U.MH_CODE = @p2") & " ORDER BY A.DOC_NAME", userCode, "%" & sWord & "%", multiHospitalCode)
        End Function

        ''' <summary>The doctors that the criteria select (fields DoCode, DocName, Speciality or columns of DOCTOR A), by name.</summary>
        Public Function Retrieve(ByVal objCriteria As Criteria) As List(Of DoctorDto)
            Dim values As New List(Of Object)
            Dim where As String = objCriteria.ToSql(AddressOf ColumnOf, values)
            Return ToDoctors(DataHelper.GetTable("SELECT A.DO_CODE, A.DOC_NAME, NVL(S.SPC_DESC, '') AS SPC_DESC FROM DOCTOR A LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE" &
                If(where.Trim() = "", "", " WHERE " & where) & " ORDER BY A.DOC_NAME", values.ToArray()))
        End Function

        ''' <summary>
        ''' The doctors that the criteria select (fields DoCode, DocName, Active or columns of DOCTOR A),
        ''' with their speciality; hoCode, when given, keeps those who consult at that hospital (VW_DOCTOR).
        ''' </summary>
        Public Function RetrieveAsDt(ByVal objcriteria As Criteria, ByVal hoCode As String) As DataTable
            Dim values As New List(Of Object)
            values.Add(If(hoCode, ""))
            Dim where As String = objcriteria.ToSql(AddressOf DtColumnOf, values)
            Return DataHelper.GetTable("SELECT A.DO_CODE AS DoCode, A.DOC_NAME AS DocName, NVL(S.SPC_DESC, '') AS DocSpeciality, A.DOC_REGNO AS DocRegNo FROM DOCTOR A " &
                "LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE WHERE (@p0 = '' OR A.DO_CODE IN (SELECT DO_CODE FROM VW_DOCTOR WHERE MH_CODE = @p0))" &
                If(where.Trim() = "", "", " AND (" & where & ")") & " ORDER BY A.DOC_NAME", values.ToArray())
        End Function

        ''' <summary>The column of DOCTOR A that a criteria field of RetrieveAsDt names.</summary>
        Private Shared Function DtColumnOf(ByVal sField As String) As String
            Select Case sField.ToUpper()
                Case "DOCODE" : Return "A.DO_CODE"
                Case "DOCNAME" : Return "A.DOC_NAME"
                Case "ACTIVE" : Return "A.DOC_STATUS"
                Case Else : Return "A." & sField
            End Select
        End Function

    End Class

End Namespace
