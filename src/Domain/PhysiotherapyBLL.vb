Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysiotherapyBLL

        ''' <summary>The patient's physiotherapy request whose period holds the day, with the count of its procedures on that day.</summary>
        Public Function GetPhysiodetailsofpatient(ByVal pT_NO As String, ByVal dVisitDate As Date, ByVal doCode As String) As DataTable
            Return DataHelper.GetTable("SELECT P.PHYSIOCODE, (SELECT COUNT(*) FROM PHYSIO_PROCEDURE X WHERE X.PHYSIOCODE = P.PHYSIOCODE AND DATE(X.PPD_DATE) = DATE(@p1)) AS PHYCNT " &
                "FROM PHYSIOTHERAPY P WHERE P.PT_NO = @p0 AND DATE(@p1) BETWEEN DATE(P.PHY_STARTDATE) AND DATE(NVL(P.PHY_ENDDATE, @p1)) ORDER BY P.PHY_STARTDATE DESC", pT_NO, dVisitDate.Date)
        End Function

        ''' <summary>"P" when the doctor is a physiotherapist (DOCTOR.DOC_PHYSIO Y), else "".</summary>
        Public Function GetPhysioDocType(ByVal doCode As String) As String
            Return If(CStr(DataHelper.GetScalar("SELECT DOC_PHYSIO FROM DOCTOR WHERE DO_CODE = @p0", doCode) & "") = "Y", "P", "")
        End Function

        ''' <summary>The diagnoses of the physiotherapy request.</summary>
        Public Function GetPhysioTherapyDiagnosis(ByVal physioCode As String) As DataTable
            Return DataHelper.GetTable("SELECT PHYSIOCODE, DIAG_DESC, PDC_REMARKS FROM PHYSIO_DIAGNOSIS WHERE PHYSIOCODE = @p0", physioCode)
        End Function

        ''' <summary>The physiotherapy equipments (EQUIPMENT of type PHYSIO).</summary>
        Public Function GetPhysioTherapyEquipments() As DataTable
            Return DataHelper.GetTable("SELECT EQ_CODE, EQ_NAME FROM EQUIPMENT WHERE EQ_TYPE = 'PHYSIO' ORDER BY EQ_NAME")
        End Function

        ''' <summary>
        ''' The procedures of the physiotherapy request whose name holds the word: of the session psnNo
        ''' when it is above 0 and of the day doDate (or undated) when it is given.
        ''' </summary>
        Public Function GetPhysioTherapyProcedures(ByVal physioCode As String, ByVal doDate As Date, ByVal psnNo As Object, ByVal sWord As String, ByVal pt_No As String, ByVal oPIP As String) As DataTable
            Dim values As New List(Of Object) From {physioCode, "%" & If(sWord, "").ToUpper() & "%"}
            Dim sql As String = "SELECT X.PHYSIOCODE, X.PD_CODE, P.PDC_DESC, X.PHY_REMARKS, X.PSN_NO, X.PPD_DATE FROM PHYSIO_PROCEDURE X JOIN PROCEDURES P ON P.PD_CODE = X.PD_CODE " &
                "WHERE X.PHYSIOCODE = @p0 AND UPPER(P.PDC_DESC) LIKE @p1"
            If Val(If(psnNo, 0).ToString()) > 0 Then
                values.Add(CInt(Val(psnNo.ToString())))
                sql &= " AND X.PSN_NO = @p" & (values.Count - 1)
            End If
            If doDate <> Date.MinValue Then
                values.Add(doDate.Date)
                sql &= " AND (X.PPD_DATE IS NULL OR DATE(X.PPD_DATE) = @p" & (values.Count - 1) & ")"
            End If
            Return DataHelper.GetTable(sql & " ORDER BY P.PDC_DESC", values.ToArray())
        End Function

        ''' <summary>
        ''' The physiotherapy request with its patient (Pt_No, SAC_ALIAS, PTC_PTNAME, PTN_YEARAGE/MONTHAGE/DAYAGE, SEX) and
        ''' requesting doctor (DO_CODE, DOC_NAME): VSC_SLNO, Phy_StartDate, Phy_EndDate, TREATMENT.
        ''' </summary>
        Public Function Physiotherapy(ByVal physioCode As String) As DataTable
            Return DataHelper.GetTable("SELECT P.PHYSIOCODE, P.PT_NO, P.DO_CODE, D.DOC_NAME, P.VSC_SLNO, P.PHY_STARTDATE AS Phy_StartDate, P.PHY_ENDDATE AS Phy_EndDate, P.TREATMENT, " &
                "S.SAC_ALIAS, T.PTC_PTNAME, T.PTN_YEARAGE, T.PTN_MONTHAGE, T.PTN_DAYAGE, DECODE(T.PTC_SEX, 'M', 'Male', 'F', 'Female', T.PTC_SEX) AS SEX " &
                "FROM PHYSIOTHERAPY P LEFT JOIN DOCTOR D ON D.DO_CODE = P.DO_CODE LEFT JOIN PATIENT T ON T.PT_NO = P.PT_NO LEFT JOIN SALUTATION S ON S.SA_CODE = T.SA_CODE WHERE P.PHYSIOCODE = @p0", physioCode)
        End Function

        ''' <summary>
        ''' The active physiotherapists whose name holds the word, by name; with a user, the
        ''' physiotherapists that user works for (USER_DOCTOR).
        ''' </summary>
        Public Function PhysioTherapyDoctors(Optional ByVal sWord As String = "", Optional ByVal sUsercode As String = "") As DataTable
            Return DataHelper.GetTable("SELECT A.DO_CODE, A.DOC_NAME FROM DOCTOR A WHERE A.DOC_STATUS = 'Y' AND A.DOC_PHYSIO = 'Y' AND A.DOC_NAME LIKE @p0" &
                If(String.IsNullOrEmpty(sUsercode), "", " AND EXISTS (SELECT 1 FROM USER_DOCTOR U WHERE U.DO_CODE = A.DO_CODE AND U.US_CODE = @p1)") &
                " ORDER BY A.DOC_NAME", "%" & sWord & "%", sUsercode)
        End Function

        ''' <summary>
        ''' The physiotherapy procedures of the doctor's requests dated from fromDate to toDate that
        ''' have no result yet; duplicate is N on the first row of each patient.
        ''' </summary>
        Public Function PhysiotherapyPendingList(ByVal doCode As String, ByVal value2 As String, ByVal value3 As String, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal value9 As String) As DataTable
            Return DataHelper.GetTable("SELECT P.PHYSIOCODE, P.PT_NO, PP.PD_CODE, PP.PPD_DATE, CASE WHEN ROW_NUMBER() OVER (PARTITION BY P.PT_NO ORDER BY PP.PPD_DATE, PP.PSN_NO) = 1 THEN 'N' ELSE 'Y' END AS DUPLICATE " &
                "FROM PHYSIOTHERAPY P JOIN PHYSIO_PROCEDURE PP ON PP.PHYSIOCODE = P.PHYSIOCODE WHERE P.DO_CODE = @p0 AND PP.PPD_RESULTDATE IS NULL AND PP.PPD_DATE >= @p1 AND PP.PPD_DATE < @p2 ORDER BY P.PT_NO, PP.PPD_DATE",
                doCode, fromDate.Date, toDate.Date.AddDays(1))
        End Function

        ''' <summary>The results of the request's sessions (PHY_RESULTDATE, sessioncode, SESSIONDESC, PDC_DESC, SRESULT, ADVICE) by day and session.</summary>
        Public Function PhysioTherapyResult(ByVal physioCode As String) As DataTable
            Return DataHelper.GetTable("SELECT R.PHY_RESULTDATE, R.SESSIONCODE AS sessioncode, R.SESSIONDESC, P.PDC_DESC, R.SRESULT, R.ADVICE FROM PHYSIO_RESULT R LEFT JOIN PROCEDURES P ON P.PD_CODE = R.PD_CODE WHERE R.PHYSIOCODE = @p0 ORDER BY R.PHY_RESULTDATE, R.SESSIONCODE, R.PR_SLNO", physioCode)
        End Function

    End Class

End Namespace
