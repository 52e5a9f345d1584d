Namespace Cylaza.Mediware.CAS.Domain

    Public Class InvestigationBLL

        ' The lab result L is of a patient admitted on a bed of the nursing station @p{0}.
        Private Const InNursingStation As String = "L.PT_NO IN (SELECT I.PT_NO FROM IPADMISS I JOIN RMALL R ON R.IP_NO = I.IP_NO JOIN BED B ON B.BD_CODE = R.BD_CODE WHERE B.NS_CODE = @p{0} AND R.RMD_RELESEDATE IS NULL)"

        Public Function AddRemoveFavourites(ByVal pdCode As String, ByVal doCode As String, ByVal sMode As String, ByVal consultType As String, ByVal coCode As String) As Boolean
            ' Mode "0" adds the investigation to the doctor's favourites (for the consult type and
            ' template); any other mode removes it.
            DataHelper.Execute("DELETE FROM INVESTIGATION_FAV WHERE DO_CODE = @p0 AND PD_CODE = @p1 AND CONSULTTYPE = @p2", doCode & "", pdCode & "", consultType & "")
            If sMode = "0" Then DataHelper.Execute("INSERT INTO INVESTIGATION_FAV (DO_CODE, PD_CODE, CONSULTTYPE, CO_CODE) VALUES (@p0, @p1, @p2, @p3)", doCode & "", pdCode & "", consultType & "", coCode & "")
            Return True
        End Function

        ''' <summary>The procedure groups of a type (all types when value1 is empty) whose name contains the word.</summary>
        Public Function GetGroupwiseProcedures(ByVal value1 As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT PG_CODE, PGC_DESC FROM PROCEDURE_GROUP WHERE (NVL(@p0, '') = '' OR PGC_TYPE = @p0) AND UPPER(PGC_DESC) LIKE '%' || UPPER(NVL(@p1, '')) || '%' ORDER BY PGC_DESC", value1, sWord)
        End Function

        ''' <summary>
        ''' The results of tests done outside (TSC_OUTSIDE Y) dated from fromDate to toDate, of the
        ''' doctor when doCode is given and of the patients in the nursing station nSCode when given.
        ''' </summary>
        Public Function GetOutsideProcedure(ByVal doCode As String, ByVal value2 As String, ByVal value3 As String, ByVal value4 As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal value7 As Integer, ByVal nSCode As String, ByVal callFrom As String) As DataTable
            Return DataHelper.GetTable("SELECT L.PD_CODE, L.PT_NO, L.BMC_SLNO, L.BMD_DATE FROM LAB_RESULT L WHERE L.TSC_OUTSIDE = 'Y' AND L.BMD_DATE >= @p0 AND L.BMD_DATE < @p1 AND (@p2 = '' OR L.DO_CODE = @p2) " &
                "AND (@p3 = '' OR " & String.Format(InNursingStation, 3) & ") ORDER BY L.BMD_DATE",
                fromDate.Date, toDate.Date.AddDays(1), doCode & "", nSCode & "")
        End Function

        ''' <summary>
        ''' The results not viewed yet by the doctor (of all doctors when doCode is empty), of the
        ''' patient ptNo when given and of the patients in the nursing station nsCode when given:
        ''' one row with the abnormal and panic result lines and the results (samples) ready.
        ''' </summary>
        Public Function GetResultAlerts(ByVal doCode As String, ByVal callFrom As String, ByVal pt_no As String, ByVal ns_Code As String, ByVal ouCode As String) As DataTable
            Return DataHelper.GetTable("SELECT NVL(SUM(CASE WHEN TSC_ABNORMAL = 'Y' THEN 1 ELSE 0 END), 0) AS ABNORMAL, NVL(SUM(CASE WHEN TSC_PANIC = 'Y' THEN 1 ELSE 0 END), 0) AS PANIC, " &
                "COUNT(DISTINCT BMC_SLNO) AS RESULT FROM LAB_RESULT L WHERE NVL(L.BMC_DOCVIEWED, 'N') = 'N' AND (@p0 = '' OR L.DO_CODE = @p0) AND (@p1 = '' OR L.PT_NO = @p1) " &
                "AND (@p2 = '' OR " & String.Format(InNursingStation, 2) & ")",
                doCode & "", pt_no & "", ns_Code & "")
        End Function

        ''' <summary>How many lab reports (BMC_SLNO) of the doctor's patients are ready and not yet viewed by the doctor;
        ''' value2, when given, keeps those of one patient.</summary>
        Public Function GetResultCount(ByVal doCode As String, ByVal value2 As String, ByVal value3 As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(DISTINCT BMC_SLNO) FROM LAB_RESULT WHERE DO_CODE = @p0 AND NVL(BMC_DOCVIEWED, 'N') = 'N' AND (NVL(@p1, '') = '' OR PT_NO = @p1)", doCode, value2))
        End Function

        ''' <summary>
        ''' The investigation lines (LAB_RESULT) billed from fromDate to toDate (Date.MinValue: no
        ''' bound), of the doctor and the patient when given, with the names of the procedure
        ''' (PDC_DESC) and of the sub test (SUBPDC_DESC) and the result ("Pending" until there is
        ''' one). Status 1: results still pending (TSC_CHECKED N); 5: abnormal and 6: panic results;
        ''' any other: results ready that the doctor has not viewed. A nursing station keeps the
        ''' patients in its beds now.
        ''' </summary>
        Public Function GetResults(ByVal doCode As String, ByVal pt_no As String, ByVal value3 As String, ByVal value4 As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal status As Integer, ByVal nSCode As String, ByVal value9 As String, ByVal value10 As Object, ByVal value11 As String, ByVal value12 As Object, ByVal value13 As String, ByVal value14 As String) As DataTable
            Dim sStatus As String
            Select Case status
                Case 1 : sStatus = "L.TSC_CHECKED = 'N'"
                Case 5 : sStatus = "L.TSC_CHECKED = 'Y' AND L.TSC_ABNORMAL = 'Y'"
                Case 6 : sStatus = "L.TSC_CHECKED = 'Y' AND L.TSC_PANIC = 'Y'"
                Case Else : sStatus = "L.TSC_CHECKED = 'Y' AND NVL(L.BMC_DOCVIEWED, 'N') = 'N'"
            End Select
            Return DataHelper.GetTable("SELECT L.PD_CODE, L.PT_NO, L.BMC_SLNO, L.BMC_CNT, L.TSC_PDCODESUB, P.PDC_DESC, NVL(SP.PDC_DESC, P.PDC_DESC) AS SUBPDC_DESC," &
                " CASE WHEN L.TSC_CHECKED = 'N' THEN 'Pending' ELSE NVL(L.TSC_RESULT, CAST(L.TSN_RESULT AS CHAR)) END AS RESULT, L.PRD_DATE, L.BMD_DATE, L.TSD_CHECKDATE, L.DO_CODE" &
                " FROM LAB_RESULT L LEFT JOIN PROCEDURES P ON P.PD_CODE = L.PD_CODE LEFT JOIN PROCEDURES SP ON SP.PD_CODE = L.TSC_PDCODESUB" &
                " WHERE " & sStatus &
                If(String.IsNullOrEmpty(doCode), "", " AND L.DO_CODE = @p0") & If(String.IsNullOrEmpty(pt_no), "", " AND L.PT_NO = @p1") &
                If(fromDate = Date.MinValue, "", " AND L.BMD_DATE >= @p2") & If(toDate = Date.MinValue, "", " AND L.BMD_DATE < @p3") &
                If(String.IsNullOrEmpty(nSCode), "", " AND " & String.Format(InNursingStation, 4)) &
                " ORDER BY L.BMD_DATE, L.BMC_SLNO, L.PD_CODE, L.BMC_CNT", doCode, pt_no, fromDate.Date, toDate.Date.AddDays(1), nSCode)
        End Function

        ''' <summary>Nursing procedures whose name or alias holds the word.</summary>
        Public Function LoadNursProcedures(ByVal searchVal As String, ByVal ouCode As String) As DataTable
            Return DataHelper.GetTable("SELECT PD_CODE, PDC_DESC, NVL(PDC_ALIAS, '') AS PDC_ALIAS FROM PROCEDURES WHERE PDC_NURSEPROC = 'Y' AND NVL(PDC_STATUS, 'Y') = 'Y' " &
                "AND (UPPER(PDC_DESC) LIKE @p0 OR UPPER(NVL(PDC_ALIAS, ' ')) LIKE @p0) ORDER BY PDC_DESC", "%" & If(searchVal, "").ToUpper() & "%")
        End Function

        ''' <summary>Active procedures whose name or alias holds the word (value2 "ALL": of every kind; else the physiotherapy ones).</summary>
        Public Function LoadProcedureForFavourite(ByVal doCode As String, ByVal value2 As String, ByVal sWord As String, ByVal value4 As Boolean, ByVal value5 As String, ByVal value6 As String) As DataTable
            Return DataHelper.GetTable("SELECT PD_CODE, PDC_DESC, PDC_ALIAS FROM PROCEDURES WHERE NVL(PDC_STATUS, 'Y') = 'Y' " &
                "AND (UPPER(PDC_DESC) LIKE @p0 OR UPPER(NVL(PDC_ALIAS, ' ')) LIKE @p0)" & If(value2 = "ALL", "", " AND PDC_PHYSIO = 'Y'") & " ORDER BY PDC_DESC",
                "%" & If(sWord, "").ToUpper() & "%")
        End Function

    End Class

End Namespace
