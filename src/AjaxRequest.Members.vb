' Members of the page that its request types and lab result code call and that no file of the
' first commit holds.
Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ' Closes the result table of the plain (N, I, X) lab tests that LoadLabResult opened, once it has rows.
    Private Function NIXString(ByVal nCount As Integer) As String
        If nCount > 0 Then Return "</tbody></table></div>"
        Return ""
    End Function

    ' The heading of a lab report (histopathology, culture, ...): the test's print name and the result date,
    ' written once for a test (when the previous line was of another test).
    Private Function Categorize(ByVal PrevPDC_DESC As String, ByVal PrevPD_Code As String, ByVal GroupDesc As Object, ByVal ResultDate As Object, ByVal PrintFlag As Object) As String
        If PrevPDC_DESC = PrevPD_Code Then Return ""
        Dim objGen As New GenFunction
        Return "<div class='Items'>" & HttpUtility.HtmlEncode(Convert.ToString(PrintFlag)) & " <span class='TLabel'>" & objGen.GetDateString(ResultDate, "dd/MM/yyyy hh:mm:ss tt") & "</span></div>"
    End Function

    ' The text of an RTF document (a text that is not RTF stays as it is): bKeepFormat keeps its paragraphs as
    ' HTML line breaks and its bold text as <b>; bPlainText drops every character outside plain ASCII.
    Private Function ConvertRtfToText(ByVal sRtf As String, ByVal bKeepFormat As Boolean, ByVal bPlainText As Boolean) As String
        If sRtf Is Nothing Then Return ""
        If Not sRtf.TrimStart().StartsWith("{\rtf") Then Return sRtf
        Dim sb As New Text.StringBuilder()
        Dim skipDepth As New Stack(Of Boolean)
        Dim skipping As Boolean = False
        Dim bold As Boolean = False
        Dim i As Integer = 0
        While i < sRtf.Length
            Dim c As Char = sRtf(i)
            If c = "{"c Then
                skipDepth.Push(skipping)
                i += 1
                ' Destinations that hold no text: font and colour tables, style sheets, \* groups, pictures.
                Dim rest As String = sRtf.Substring(i, Math.Min(12, sRtf.Length - i))
                If rest.StartsWith("\*") OrElse rest.StartsWith("\fonttbl") OrElse rest.StartsWith("\colortbl") OrElse rest.StartsWith("\stylesheet") OrElse rest.StartsWith("\info") OrElse rest.StartsWith("\pict") Then skipping = True
            ElseIf c = "}"c Then
                skipping = If(skipDepth.Count > 0, skipDepth.Pop(), False)
                i += 1
            ElseIf c = "\"c AndAlso i + 1 < sRtf.Length Then
                Dim n As Char = sRtf(i + 1)
                If n = "\"c OrElse n = "{"c OrElse n = "}"c Then
                    If Not skipping Then sb.Append(n)
                    i += 2
                ElseIf n = "'"c AndAlso i + 3 < sRtf.Length Then
                    If Not skipping Then sb.Append(ChrW(Convert.ToInt32(sRtf.Substring(i + 2, 2), 16)))
                    i += 4
                ElseIf Char.IsLetter(n) Then
                    Dim j As Integer = i + 1
                    While j < sRtf.Length AndAlso Char.IsLetter(sRtf(j))
                        j += 1
                    End While
                    Dim word As String = sRtf.Substring(i + 1, j - i - 1)
                    Dim k As Integer = j
                    If k < sRtf.Length AndAlso sRtf(k) = "-"c Then k += 1
                    While k < sRtf.Length AndAlso Char.IsDigit(sRtf(k))
                        k += 1
                    End While
                    Dim param As String = sRtf.Substring(j, k - j)
                    If k < sRtf.Length AndAlso sRtf(k) = " "c Then k += 1
                    If Not skipping Then
                        Select Case word
                            Case "par", "line"
                                sb.Append(If(bKeepFormat, "<br />", vbCrLf))
                            Case "tab"
                                sb.Append(vbTab)
                            Case "b"
                                If bKeepFormat Then
                                    If param = "0" Then
                                        If bold Then sb.Append("</b>")
                                        bold = False
                                    ElseIf Not bold Then
                                        sb.Append("<b>")
                                        bold = True
                                    End If
                                End If
                            Case "u"
                                If param <> "" Then sb.Append(ChrW(CInt(param) And &HFFFF))
                        End Select
                    End If
                    i = k
                Else
                    i += 2
                End If
            ElseIf c = vbCr OrElse c = vbLf Then
                i += 1
            Else
                If Not skipping Then sb.Append(c)
                i += 1
            End If
        End While
        If bold Then sb.Append("</b>")
        Dim sText As String = sb.ToString().Trim()
        If bPlainText Then sText = New String(sText.Where(Function(ch) AscW(ch) < 128).ToArray())
        Return sText
    End Function

    ' The text with each line break as an HTML line break.
    Private Function NL2BR(ByVal sText As String) As String
        If sText Is Nothing Then Return ""
        Return sText.Replace(vbCrLf, "<br />").Replace(vbLf, "<br />").Replace(vbCr, "<br />")
    End Function

    ' The in-patient treatment summary: the patient's admission on IpDate, its diagnoses, the latest vital signs
    ' of the stay and the treatment summary of the consultation opn_key.
    Private Sub Treatment_Summary(ByVal pt_no As String, ByVal DoCode As String, ByVal opn_key As String, ByVal IpDate As Date)
        Dim objGen As New GenFunction
        Try
            Dim sb As New Text.StringBuilder()
            Dim dtAdmission As DataTable = New InPatientBLL().GetAdmissionOnDate(pt_no, IpDate)
            If dtAdmission.Rows.Count > 0 Then
                Dim ip_no As String = CStr(dtAdmission.Rows(0)("IP_NO"))
                sb.AppendLine("<div class='TSDashBoard W98'>")
                sb.AppendLine("<h4>Admission " & HttpUtility.HtmlEncode(ip_no) & " - " & CDate(dtAdmission.Rows(0)("IPD_DATE")).ToString("dd/MM/yyyy hh:mm tt", Globalization.CultureInfo.InvariantCulture) & If(IsDBNull(dtAdmission.Rows(0)("DOC_NAME")), "", "<label style='float:right;'> By: " & HttpUtility.HtmlEncode(CStr(dtAdmission.Rows(0)("DOC_NAME"))) & "</label>") & "</h4>")
                sb.AppendLine("<div class='DashContent'>")
                Dim dtDiagnosis As DataTable = New IpDiagnosisBLL().LoadDiagnosis(pt_no, opn_key, Nothing, "", ip_no, "")
                If dtDiagnosis.Rows.Count > 0 Then
                    sb.AppendLine("<div class='SubText'>Diagnosis</div>")
                    For Each dr As DataRow In dtDiagnosis.Rows
                        sb.AppendLine("<article>" & If(CInt(dr("ICD_LEVEL")) = 1, "Primary", "Secondary") & ": " & If(CInt(dr("ICD_TYPE")) = 1, "? ", "") & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_CODE"))) & " - " & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_DESC"))) & "</article>")
                    Next
                End If
                Dim dtVitals As DataTable = New VitalsBLL().RetrieveVitalsPanicAlertIP(ip_no)
                If dtVitals.Rows.Count > 0 Then
                    sb.AppendLine("<div class='SubText'>Vital Signs - " & CDate(dtVitals.Rows(0)("VSD_DATE")).ToString("dd/MM/yyyy hh:mm tt", Globalization.CultureInfo.InvariantCulture) & "</div>")
                    sb.AppendLine("<table class='TableData FS11'>" & EMRVitalswithPanicDataColorIndication(dtVitals.Rows(0)) & "</table>")
                End If
                sb.AppendLine("</div>")
                sb.AppendLine("</div>")
            End If
            If Val(opn_key) > 0 Then
                Dim sConsult As String = New OpConsultBLL().EMR_LoadTreatment_Sum(pt_no, DoCode, opn_key, "N", "", "", "", "", "", "", "", "", "", "D", "", "")
                If Not sConsult.Contains("divNoData") Then sb.AppendLine(sConsult)
            End If
            If sb.Length = 0 Then sb.AppendLine("<div id='divNoData'>There is no Treatment Summary available.</div>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load Treatment Summary.")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the doctor's eye examination summary of the patient's visit (of all the patient's
    ''' visits, each under its date, when Type is "ALL"): visual acuity, refraction and intra-ocular
    ''' pressure of each eye and the remarks, each section only when it holds a value.
    ''' </summary>
    Private Sub EMR_EyeExamSummary(ByVal pt_no As String, ByVal DoCode As String, ByVal VisitNo As String, ByVal Type As String)
        Dim sb As New System.Text.StringBuilder
        Try
            Dim dt As DataTable = New EyeExamBLL().GetEyeExam(pt_no, VisitNo, DoCode, Type)
            If dt.Rows.Count = 0 Then
                Response.Write("<div id='divNoData'>There is no Eye Examination Summary available.</div>")
                Exit Sub
            End If
            sb.AppendLine("<table style='width:100%;margin-top:2%;'>")
            For Each dr As DataRow In dt.Rows
                If Type = "ALL" Then sb.AppendLine("<tr><td><div class='SubText'>" & GenFunction.GetDateString(dr("EED_DATE"), "dd/MM/yyyy") & "</div></td></tr>")
                sb.AppendLine("<tr><td><div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                sb.AppendLine("<h4>Eye Examination <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                sb.AppendLine("<table class='TableData  TableDataHover' style='width:100%;margin-top:2%;'>")
                sb.Append(EyeSection(dr, "Visual Acuity", {"Unaided", "VA_UNAIDED", "With Glasses", "VA_GLASSES", "Pin Hole", "VA_PINHOLE", "Near Vision", "NEAR"}))
                sb.Append(EyeSection(dr, "Refraction", {"Sphere", "SPH", "Cylinder", "CYL", "Axis", "AXIS", "Add", "ADD", "Best Corrected VA", "BCVA"}))
                sb.Append(EyeSection(dr, "Intra Ocular Pressure", {"IOP (mm Hg)", "IOP"}))
                If Not IsDBNull(dr("EEC_REMARKS")) Then
                    sb.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Remarks</td><td colspan='2' style='word-wrap:break-word;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dr("EEC_REMARKS").ToString()) & "</td></tr>")
                End If
                sb.AppendLine("</table></div></div></td></tr>")
            Next
            sb.AppendLine("</table>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim oGenFunction As New GenFunction()
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load EMR_EyeExamSummary .")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the doctor's eye examination findings of the patient's visit: the anterior and the
    ''' posterior segment of each eye, the diagnosis and the advice, each only when it holds a value.
    ''' </summary>
    Private Sub EMR_EyeExaminSummary(ByVal pt_no As String, ByVal DoCode As String, ByVal VisitNo As String)
        Dim sb As New System.Text.StringBuilder
        Try
            Dim dt As DataTable = New EyeExamBLL().GetEyeExamination(pt_no, VisitNo, DoCode)
            If dt.Rows.Count = 0 Then
                Response.Write("<div id='divNoData'>There is no Eye Examination Findings available.</div>")
                Exit Sub
            End If
            sb.AppendLine("<table style='width:100%;margin-top:2%;'>")
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<tr><td><div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                sb.AppendLine("<h4>Eye Examination Findings <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                sb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                sb.AppendLine("<table class='TableData  TableDataHover' style='width:100%;margin-top:2%;'>")
                sb.Append(EyeSection(dr, "Anterior Segment", {"Lids", "LIDS", "Conjunctiva", "CONJUNCTIVA", "Cornea", "CORNEA", "Anterior Chamber", "AC", "Iris", "IRIS", "Pupil", "PUPIL", "Lens", "LENS"}))
                sb.Append(EyeSection(dr, "Posterior Segment", {"Vitreous", "VITREOUS", "Optic Disc", "DISC", "Macula", "MACULA", "Vessels", "VESSELS", "Retina", "RETINA"}))
                If Not IsDBNull(dr("EXC_DIAGNOSIS")) Then
                    sb.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Diagnosis</td><td colspan='2' style='word-wrap:break-word;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dr("EXC_DIAGNOSIS").ToString()) & "</td></tr>")
                End If
                If Not IsDBNull(dr("EXC_ADVICE")) Then
                    sb.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Advice</td><td colspan='2' style='word-wrap:break-word;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dr("EXC_ADVICE").ToString()) & "</td></tr>")
                End If
                sb.AppendLine("</table></div></div></td></tr>")
            Next
            sb.AppendLine("</table>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim oGenFunction As New GenFunction()
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load EMR_EyeExaminSummary .")
        End Try
    End Sub

    ''' <summary>
    ''' A section of an eye summary: its heading, a Right Eye / Left Eye header and a row for each
    ''' item (label, column suffix pairs; the columns are RE_ and LE_ with the suffix) that has a
    ''' value in either eye; nothing when no item has one.
    ''' </summary>
    Private Function EyeSection(ByVal dr As DataRow, ByVal sTitle As String, ByVal items As String()) As String
        Dim rows As New System.Text.StringBuilder
        For i As Integer = 0 To items.Length - 2 Step 2
            Dim oRight As Object = dr("RE_" & items(i + 1))
            Dim oLeft As Object = dr("LE_" & items(i + 1))
            If Not IsDBNull(oRight) OrElse Not IsDBNull(oLeft) Then
                rows.AppendLine("<tr><td style='width:25%;'>" & items(i) & "</td><td>" & HttpUtility.HtmlEncode(oRight.ToString()) & "</td><td>" & HttpUtility.HtmlEncode(oLeft.ToString()) & "</td></tr>")
            End If
        Next
        If rows.Length = 0 Then Return ""
        Return "<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>" & sTitle & "</div></td></tr>" & vbCrLf &
            "<tr><td></td><td><b>Right Eye</b></td><td><b>Left Eye</b></td></tr>" & vbCrLf & rows.ToString()
    End Function

End Class
