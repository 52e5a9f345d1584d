Namespace Cylaza.Mediware.CAS.Domain

    Public Class VitalsBLL

        ''' <summary>The names of the pain characters whose codes nchCodes holds (comma separated), joined by commas.</summary>
        Public Function GetNursesCharacterAssessment(ByVal nchCodes As String) As Object
            Dim names As New List(Of String)
            For Each code As String In If(nchCodes, "").Split(","c)
                If code.Trim() = "" Then Continue For
                Dim name As Object = DataHelper.GetScalar("SELECT NCH_DESC FROM NURSES_PAIN_CHARACTER WHERE NCH_CODE = @p0", code.Trim())
                If name IsNot Nothing AndAlso Not IsDBNull(name) Then names.Add(CStr(name))
            Next
            Return String.Join(", ", names)
        End Function

        ''' <summary>
        ''' The nurses' assessments of the patient entered on the day of entryDate for the doctor sDoctor in the
        ''' hospital mhcode (an empty doctor or hospital: any), oldest first, with the name of the user who entered each (USC_NAME).
        ''' </summary>
        Public Function GetNursesEntry(ByVal pt_no As String, ByVal entryDate As Date, ByVal sDoctor As String, ByVal mhcode As String) As DataTable
            Return DataHelper.GetTable("SELECT A.*, U.USC_NAME FROM NURSES_ASSESSMENT A LEFT JOIN USERS U ON U.US_CODE = A.US_CODE WHERE A.PT_NO = @p0 AND A.ENT_DATE >= @p1 AND A.ENT_DATE < @p2 AND (NVL(@p3, '') = '' OR A.DO_CODE = @p3) AND (NVL(@p4, '') = '' OR A.MH_CODE = @p4) ORDER BY A.ENT_DATE, A.NA_SLNO", pt_no, entryDate.Date, entryDate.Date.AddDays(1), sDoctor, mhcode)
        End Function

        ''' <summary>The functional assessment rows of a nurses' assessment (SLNO, NC_DESC category, NF_SCORE, NF_DESC).</summary>
        Public Function GetNursesFunctionalAssessment(ByVal naCode As Object, ByVal naSlno As Object) As DataTable
            Return DataHelper.GetTable("SELECT ROW_NUMBER() OVER (ORDER BY NF_SLNO) AS SLNO, NC_DESC, NF_SCORE, NF_DESC FROM NURSES_FUNCTIONAL WHERE NA_CODE = @p0 AND NA_SLNO = @p1 ORDER BY NF_SLNO", naCode, naSlno)
        End Function

        ''' <summary>The pain rows of a nurses' assessment.</summary>
        Public Function GetNursesPainAssessment(ByVal naCode As Object, ByVal naSlno As Object) As DataTable
            Return DataHelper.GetTable("SELECT NP_LOCATION, NP_INTENSITY, NCH_CODE, NP_FREQ, NP_DURATION, NP_RADIATION FROM NURSES_PAIN WHERE NA_CODE = @p0 AND NA_SLNO = @p1 ORDER BY NP_SLNO", naCode, naSlno)
        End Function

        ''' <summary>The nursing report lines of a nurses' assessment (NRD_DATE as dd/MM/yyyy hh:mm AM, NRC_DESC, USC_NAME), oldest first.</summary>
        Public Function GetNursesReport(ByVal naCode As Object, ByVal naSlno As Object) As DataTable
            Return DataHelper.GetTable("SELECT TO_CHAR(R.NRD_DATE, 'DD/MM/YYYY HH:MI AM') AS NRD_DATE, R.NRC_DESC, U.USC_NAME FROM NURSES_REPORT R LEFT JOIN USERS U ON U.US_CODE = R.US_CODE WHERE R.NA_CODE = @p0 AND R.NA_SLNO = @p1 ORDER BY R.NRD_DATE, R.NR_RSLNO", naCode, naSlno)
        End Function

        ''' <summary>The out-patient vital signs readings of the patient, the latest first, each with the panic ranges of its hospital (0: none).</summary>
        Public Function RetrieveVitalsPanicAlert(ByVal ptNo As String) As DataTable
            Return DataHelper.GetTable(VitalsWithPanicSql() & " WHERE V.PT_NO = @p0 AND V.OPIP = 'O' ORDER BY V.VSD_DATE DESC, V.VS_SLNO DESC", ptNo)
        End Function

        ''' <summary>
        ''' The vital signs readings of the in-patient stay visitNo, the latest first, each with the panic
        ''' ranges of its hospital (0: none); a vital not taken is 0, as the summaries that read every vital take it.
        ''' </summary>
        Public Function RetrieveVitalsPanicAlertIP(ByVal visitNo As String) As DataTable
            Dim dt As DataTable = DataHelper.GetTable(VitalsWithPanicSql() & " WHERE V.VISIT_NO = @p0 AND V.OPIP = 'I' ORDER BY V.VSD_DATE DESC, V.VS_SLNO DESC", visitNo)
            For Each row As DataRow In dt.Rows
                For Each col As DataColumn In dt.Columns
                    If col.DataType Is GetType(Decimal) AndAlso IsDBNull(row(col)) Then row(col) = 0D
                Next
            Next
            Return dt
        End Function

        Private Shared ReadOnly PanicColumns() As String = {"TEMP", "PULSE", "RESP", "SBP", "DBP", "WEIGHT", "HEIGHT", "HR", "HEADC", "BIRTHWEIGHT", "WAISTC", "HIPC", "MIDARM", "HEADNECKC", "SPO2", "CRT", "BLOODGLUCOSE", "PAINSCORE"}

        Private Shared Function VitalsWithPanicSql() As String
            Dim sql As New Text.StringBuilder("SELECT V.*")
            For Each name As String In PanicColumns
                sql.Append(", NVL(P." & name & "_PANIC_MIN, 0) AS " & name & "_PANIC_MIN, NVL(P." & name & "_PANIC_MAX, 0) AS " & name & "_PANIC_MAX")
            Next
            sql.Append(", NVL(P.VNN_EWSPANIC_MIN, 0) AS VNN_EWSPANIC_MIN, NVL(P.VNN_EWSPANIC_MAX, 0) AS VNN_EWSPANIC_MAX")
            Return sql.ToString() & " FROM VITALS V LEFT JOIN VITALS_PANIC P ON P.MH_CODE = V.MH_CODE"
        End Function

    End Class

End Namespace
