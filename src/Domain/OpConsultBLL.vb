Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Holds no fields, and each method makes its own DataHelper calls, so one instance can serve
    ''' several calls in any order.
    ''' </summary>
    Public Class OpConsultBLL

        ''' <summary>Drops the claim form file fileid (its file name) of the visit; True when there was one.</summary>
        Public Function DeleteInsClaimForm(ByVal ptno As String, ByVal visitNo As String, ByVal fileid As String) As Boolean
            ' Matches the exact file name within the patient's visit; only a positive row count
            ' gives True, so an unknown name gives False.
            Return DataHelper.Execute("DELETE FROM INS_CLAIM_FORM WHERE PT_NO = @p0 AND VISIT_NO = @p1 AND FILENAME = @p2", ptno, visitNo, fileid) > 0
        End Function

        ''' <summary>
        ''' The treatment summary (HTML) of a consultation: the one of key opn_key, else the doctor's consultation of
        ''' the patient's visit visitSlNo. It shows the vital signs of the visit (all readings when multiVitals is "Y",
        ''' else the latest), the complaints, the examination (not when exmSum is "N"), the diagnoses, the medicines
        ''' prescribed (not when hIDEPRESCRIPTION is "Y"; their names in capitals when prescCapital is "Y") and the advice.
        ''' </summary>
        Public Function EMR_LoadTreatment_Sum(ByVal pt_no As String, ByVal doCode As String, ByVal opn_key As String, ByVal multiVitals As String, ByVal visitSlNo As String, ByVal exmSum As String, ByVal hIDEPRESCRIPTION As String, ByVal visitDate As String, ByVal eX As String, ByVal hospId As String, ByVal from As String, ByVal visitSlno2 As String, ByVal mode As String, ByVal value14 As String, ByVal cmodule As String, ByVal prescCapital As String) As String
            ' The consultation row drives every later section, and its key, visit and text columns
            ' are read from it rather than from the parameters.
            Dim dtConsult As DataTable
            ' Val reads the leading number: "125" looks up key 125 for this patient only, while ""
            ' or "abc" give 0 and fall back to the visit lookup.
            If Val(opn_key) > 0 Then
                dtConsult = DataHelper.GetTable("SELECT C.*, D.DOC_NAME FROM OPCONSULT C LEFT JOIN DOCTOR D ON D.DO_CODE = C.DO_CODE WHERE C.OPN_KEY = @p0 AND C.PT_NO = @p1", CLng(Val(opn_key)), pt_no)
            Else
                ' When the doctor has several consultations in the visit, ORDER BY OPN_KEY DESC
                ' LIMIT 1 keeps the one with the highest key.
                dtConsult = DataHelper.GetTable("SELECT C.*, D.DOC_NAME FROM OPCONSULT C LEFT JOIN DOCTOR D ON D.DO_CODE = C.DO_CODE WHERE C.PT_NO = @p0 AND C.VISIT_NO = @p1 AND C.DO_CODE = @p2 ORDER BY C.OPN_KEY DESC LIMIT 1", pt_no, visitSlNo, doCode)
            End If
            ' Callers always get HTML back; a missing consultation yields this fixed message
            ' instead of an empty string.
            If dtConsult.Rows.Count = 0 Then Return "<div id='divNoData'>There is no Treatment Summary available.</div>"

            Dim consult As DataRow = dtConsult.Rows(0)
            ' Taken from the row, so the diagnosis and prescription queries below get a key on
            ' both lookup paths.
            Dim nOpnKey As Long = CLng(consult("OPN_KEY"))
            Dim sb As New Text.StringBuilder()
            sb.AppendLine("<div class='TSDashBoard W98'>")
            sb.Append("<h4>Treatment Summary")
            ' The invariant culture keeps the slash separators whatever the server culture is.
            If Not IsDBNull(consult("OPD_DATE")) Then sb.Append(" - " & CDate(consult("OPD_DATE")).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
            ' The name is HTML-encoded so characters such as < or & show as text.
            If Not IsDBNull(consult("DOC_NAME")) Then sb.Append("<label style='float:right;'> By: " & HttpUtility.HtmlEncode(CStr(consult("DOC_NAME"))) & "</label>")
            sb.AppendLine("</h4>")
            sb.AppendLine("<div class='DashContent'>")

            ' Uses the consultation's own VISIT_NO, which on the key path may differ from
            ' visitSlNo; only outpatient readings (OPIP 'O') are kept, newest first, so the first
            ' row is the latest.
            Dim dtVitals As DataTable = DataHelper.GetTable("SELECT * FROM VITALS WHERE PT_NO = @p0 AND VISIT_NO = @p1 AND OPIP = 'O' ORDER BY VSD_DATE DESC, VS_SLNO DESC", pt_no, consult("VISIT_NO"))
            If dtVitals.Rows.Count > 0 Then
                sb.AppendLine("<div class='SubText'>Vital Signs</div>")
                sb.AppendLine("<table class='TableData FS11' style='width:100%;'><tr><td class='TableHead'>Date</td><td class='TableHead'>Temperature</td><td class='TableHead'>Pulse</td><td class='TableHead'>Respiration</td><td class='TableHead'>Blood Pressure</td><td class='TableHead'>Weight</td><td class='TableHead'>Height</td><td class='TableHead'>SpO<sub>2</sub></td></tr>")
                For Each dr As DataRow In dtVitals.Rows
                    sb.Append("<tr><td class='TableData'>" & CDate(dr("VSD_DATE")).ToString("dd/MM/yyyy hh:mm tt", Globalization.CultureInfo.InvariantCulture) & "</td>")
                    sb.Append("<td class='TableData'>" & VitalText(dr("TEMPERATURE")) & "</td><td class='TableData'>" & VitalText(dr("PULSE")) & "</td><td class='TableData'>" & VitalText(dr("RESPIRATION")) & "</td>")
                    ' Pressure is shown as "SBP / DBP", so 120 and 80 give "120 / 80"; a blank
                    ' systolic leaves the cell empty even when a diastolic value is recorded.
                    sb.Append("<td class='TableData'>" & If(VitalText(dr("SBP")) = "", "", VitalText(dr("SBP")) & " / " & VitalText(dr("DBP"))) & "</td>")
                    sb.AppendLine("<td class='TableData'>" & VitalText(dr("WEIGHT")) & "</td><td class='TableData'>" & VitalText(dr("HEIGHT")) & "</td><td class='TableData'>" & VitalText(dr("SPO2")) & "</td></tr>")
                    ' Any value other than "Y" stops after the first row, which the descending
                    ' sort makes the latest reading; the table is still closed below.
                    If multiVitals <> "Y" Then Exit For
                Next
                sb.AppendLine("</table>")
            End If

            ' AppendText also drops the heading when the text is null or blank, so empty sections
            ' vanish.
            AppendText(sb, "Chief Complaints", consult("OPC_COMPLAINT"))
            ' Only the exact value "N" hides the examination; Nothing, "" or "n" still show it.
            If exmSum <> "N" Then AppendText(sb, "Examination", consult("OPC_EXAMINATION"))

            ' Diagnoses come from DiagnosisBLL by patient and this consultation's key, with both
            ' remaining arguments empty.
            Dim dtDiagnosis As DataTable = New DiagnosisBLL().LoadDiagnosis(pt_no, nOpnKey, "", "")
            ' The heading appears when there are coded diagnoses or a non-null free-text
            ' diagnosis.
            If dtDiagnosis.Rows.Count > 0 OrElse Not IsDBNull(consult("OPC_OTHERDIAGNOSIS")) Then
                sb.AppendLine("<div class='SubText'>Diagnosis</div>")
                For Each dr As DataRow In dtDiagnosis.Rows
                    ' Level 1 reads "Primary" and any other level "Secondary", and type 1 adds the
                    ' prefix "? ": level 1, type 1 and code A01 give "Primary: ? A01 -
                    ' description".
                    sb.AppendLine("<article>" & If(CInt(dr("ICD_LEVEL")) = 1, "Primary", "Secondary") & ": " & If(CInt(dr("ICD_TYPE")) = 1, "? ", "") & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_CODE"))) & " - " & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_DESC"))) & "</article>")
                Next
                If Not IsDBNull(consult("OPC_OTHERDIAGNOSIS")) Then sb.AppendLine("<article>" & HttpUtility.HtmlEncode(CStr(consult("OPC_OTHERDIAGNOSIS"))) & "</article>")
            End If

            If hIDEPRESCRIPTION <> "Y" Then
                ' The item description falls back to the item code when ITEM_MASTER has no match,
                ' and rows keep their entry order by OPP_SLNO.
                Dim dtPresc As DataTable = DataHelper.GetTable("SELECT NVL(I.ITC_DESC, P.IT_CODE) AS MEDICINE, P.OPP_DOSAGE, P.OPP_FREQUENCY, P.OPP_DURATION, P.OPP_REMARKS FROM OP_PRESCRIPTION P LEFT JOIN ITEM_MASTER I ON I.IT_CODE = P.IT_CODE WHERE P.OPN_KEY = @p0 ORDER BY P.OPP_SLNO", nOpnKey)
                If dtPresc.Rows.Count > 0 Then
                    sb.AppendLine("<div class='SubText'>Prescription</div>")
                    sb.AppendLine("<table class='TableData FS11' style='width:100%;'><tr><td class='TableHead'>Sl#</td><td class='TableHead'>Medicine</td><td class='TableHead'>Dosage</td><td class='TableHead'>Frequency</td><td class='TableHead'>Duration</td><td class='TableHead'>Remarks</td></tr>")
                    ' Running serial for the Sl# column, starting at 1 for the first row shown.
                    Dim n As Integer = 0
                    For Each dr As DataRow In dtPresc.Rows
                        n += 1
                        Dim sMedicine As String = CStr(dr("MEDICINE"))
                        ' The name is capitalised before encoding, so entities such as &amp; are
                        ' not upper-cased.
                        If prescCapital = "Y" Then sMedicine = sMedicine.ToUpper()
                        ' Convert.ToString turns DBNull into "", so a missing dosage or remark
                        ' leaves an empty cell.
                        sb.AppendLine("<tr><td class='TableData'>" & n & "</td><td class='TableData'>" & HttpUtility.HtmlEncode(sMedicine) & "</td><td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("OPP_DOSAGE"))) & "</td><td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("OPP_FREQUENCY"))) & "</td><td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("OPP_DURATION"))) & "</td><td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("OPP_REMARKS"))) & "</td></tr>")
                    Next
                    sb.AppendLine("</table>")
                End If
            End If

            AppendText(sb, "Advice", consult("OPC_ADVICE"))
            sb.AppendLine("</div>")
            sb.AppendLine("</div>")
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Null, zero or non-numeric readings give "", so unrecorded vitals show as blank cells;
        ''' other values keep up to two decimals without trailing zeros, so 98.60 gives "98.6" and
        ''' 72 gives "72".
        ''' </summary>
        Private Shared Function VitalText(ByVal value As Object) As String
            If IsDBNull(value) OrElse Val(value) = 0 Then Return ""
            Return CDec(value).ToString("0.##", Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Shared Sub AppendText(ByVal sb As Text.StringBuilder, ByVal sTitle As String, ByVal value As Object)
            ' Null or whitespace-only text adds nothing, not even the heading.
            If IsDBNull(value) OrElse CStr(value).Trim() = "" Then Return
            sb.AppendLine("<div class='SubText'>" & sTitle & "</div>")
            ' The text is encoded, and pre-wrap keeps its line breaks and spacing, while
            ' break-word stops long words from overflowing the page width.
            sb.AppendLine("<article style='white-space: pre-wrap;word-wrap: break-word;'>" & HttpUtility.HtmlEncode(CStr(value)) & "</article>")
        End Sub

        ''' <summary>Sets the medico-legal case flag (VISIT.VSC_MLC) of the patient's visit: "S" when the visit was found, "F" when not.</summary>
        Public Function EMR_UpdateMLC(ByVal pTNO As String, ByVal vSCSLNO As String, ByVal mLCFLAG As String) As String
            ' n is the row count that DataHelper.Execute returns; VS_SLNO and PT_NO together pick
            ' the visit.
            Dim n As Integer = DataHelper.Execute("UPDATE VISIT SET VSC_MLC = @p0 WHERE PT_NO = @p1 AND VS_SLNO = @p2", mLCFLAG, pTNO, vSCSLNO)
            ' Any positive count gives "S" and zero gives "F"; the flag itself is stored exactly
            ' as given.
            Return If(n > 0, "S", "F")
        End Function

        ''' <summary>The admission history templates whose name holds sWord.</summary>
        Public Function GetAdmissionHistoryTemplate(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT ADMHIST_NAME, ADMHIST_ISOLATION, ADMHIST_VITALSIGNS, ADMHIST_DIET, ADMHIST_ACTIVITY FROM ADMISSION_HISTORY_TEMPLATE " &
                "WHERE UPPER(ADMHIST_NAME) LIKE @p0 ORDER BY ADMHIST_NAME", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The insurance claim form files of the visit, in the order they were uploaded.</summary>
        Public Function GetInsClaimFormList(ByVal patientNo As String, ByVal visitNo As String) As DataTable
            ' The file name breaks ties between files with the same upload date, which keeps the
            ' list order stable.
            Return DataHelper.GetTable("SELECT FILENAME, PDD_DATE FROM INS_CLAIM_FORM WHERE PT_NO = @p0 AND VISIT_NO = @p1 ORDER BY PDD_DATE, FILENAME", patientNo, visitNo)
        End Function

        ''' <summary>The doctor's consultation of the patient's visit (OpnKey, OtherDiagnosis); OpnKey stays empty when there is none.</summary>
        Public Function GetOpConsultation(ByVal visitNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal value4 As String) As OpConsultDto
            Dim dto As New OpConsultDto
            ' As in the fallback of the treatment summary, the highest OPN_KEY of the doctor in
            ' the visit wins.
            Dim dt As DataTable = DataHelper.GetTable("SELECT OPN_KEY, OPC_OTHERDIAGNOSIS FROM OPCONSULT WHERE VISIT_NO = @p0 AND PT_NO = @p1 AND DO_CODE = @p2 ORDER BY OPN_KEY DESC LIMIT 1", visitNo, ptNo, doCode)
            If dt.Rows.Count > 0 Then
                dto.OpnKey = CStr(dt.Rows(0)("OPN_KEY"))
                ' A null free-text diagnosis becomes "", so callers need not test for DBNull.
                dto.OtherDiagnosis = If(IsDBNull(dt.Rows(0)("OPC_OTHERDIAGNOSIS")), "", CStr(dt.Rows(0)("OPC_OTHERDIAGNOSIS")))
            End If
            Return dto
        End Function

        ''' <summary>
        ''' A positive booking number matches that booking alone, while 0 matches bookings on the
        ''' same calendar day as dt, so a dt at 14:30 is compared by its date only; a negative
        ''' number matches neither branch.
        ''' </summary>
        Public Function GetPatientAppointmentNotes(ByVal ptno As String, ByVal dt As Date, ByVal bkslno As Double) As DataTable
            ' The remarks of the patient's booking (by its number, or else on the day).
            Return DataHelper.GetTable("SELECT APBK_PTNO AS PT_NO, APBK_APPREMARKS AS PTC_REMARKS FROM APPOINTMENT WHERE APBK_PTNO = @p0 " &
                "AND ((@p2 > 0 AND APBK_SLNO = @p2) OR (@p2 = 0 AND DATE(APBK_APPDATE) = @p1)) ORDER BY APBK_SLNO DESC", ptno & "", dt.Date, bkslno)
        End Function

        ''' <summary>
        ''' DOCTOR is inner-joined, so references without a DOCTOR row are left out, while
        ''' speciality and hospital are left-joined and may be null. The newest referral comes
        ''' first, and &amp; "" turns a Nothing argument into "".
        ''' </summary>
        Public Function GetReferenceDetails(ByVal ptno As String, ByVal visitNo As String) As DataTable
            ' Who referred the patient in the visit: the doctor, his speciality, the hospital and when.
            Return DataHelper.GetTable("SELECT D.DOC_NAME AS Doctor, S.SPC_DESC AS SpecialityName, H.MHC_NAME AS mhc_desc, R.REF_DATE AS CDate FROM DOCTOR_REFERENCE R " &
                "JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE LEFT JOIN SPECIALITY S ON S.SP_CODE = D.SP_CODE LEFT JOIN MULTI_HOSPITAL H ON H.MH_CODE = R.MH_CODE " &
                "WHERE R.PT_NO = @p0 AND R.VISIT_NO = @p1 ORDER BY R.REF_DATE DESC", ptno & "", visitNo & "")
        End Function

    End Class

End Namespace
