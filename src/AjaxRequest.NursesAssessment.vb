Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Text
Imports System.Globalization
Imports System.Web


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Methods"

    ''' <summary>
    ''' Builds one HTML fragment for the nurses' assessment view and writes it straight to Response
    ''' instead of returning it. The fragment is built in this order: dynamic-form counts,
    ''' allergies, next of kin, immunizations, then one block per assessment entry for the date in
    ''' Request("EntryDate"), then ER medication and infusion tables. Several inputs come from the
    ''' query string (pt_no, VisitNo, EntryDate, CModule, EntryFrom, DoCode) rather than from the
    ''' parameters, so callers must supply both. Any exception writes only a fixed failure message.
    ''' </summary>
    Private Sub EMR_NursesAssessment(ByVal sPatientNo As String, ByVal sDoctor As String, ByVal sOpnKey As String, ByVal Mhcode As String)
        ' These objects and tables are created up front; the ones that are needed are replaced by
        ' the results of the data-layer calls further down.
        Dim objDbFunctions As New ClassDbFunctions
        Dim Gen As New GenFunction
        Dim EMRDomain As New EMRItemBLL
        Dim dtGetNursesAssessment As New DataTable

        ' Main output buffer. Every section is appended here. It is written to Response once at
        ' the end or at an early exit, and it is cleared when no section produced content.
        Dim StrNursesAssessment As New StringBuilder()
        Dim ReportNursesAssessment As New StringBuilder()
        Dim HospSettings As New HospitalSettingsDto
        Dim objsettings As New SettingsBLL

        Dim domainVitals As New VitalsBLL
        Dim dtPainAssessment As New DataTable
        Dim objdyn As New DynBLL
        Dim dtdyn As New DataTable
        Dim objpatient As New CareDeskBLL
        ' Content flag, either 0 or 1. The allergy section sets it. Inside the entry loop it is
        ' reset for each entry and then restored from iAnyPresent. If it is still 0 at the end,
        ' the buffer is replaced by the "no data" message.
        Dim iDatapresent As Integer = 0
        ' Becomes True only when the entry loop runs at least once. At the end it decides whether
        ' one extra closing div is appended.
        Dim bCheck As Boolean

        Try
            ' Of these settings, only DefaultUnitOfTemp is read below, where it chooses the
            ' temperature unit suffix.
            HospSettings = objsettings.GetHospitalSettings()
            Dim EMRStr As String = String.Empty
            Dim ucapmade As New CareDeskSettingsDto
            Dim objCareDeskSettings As New CareDeskSettingsBLL
            ' Care-desk settings are looked up by the "hocode" session value. PAINSCALE picks the
            ' pain image and marker layout, and MedHistHead and PastMedHistHead override the
            ' medicine-history headings.
            ucapmade = objCareDeskSettings.GetCareDeskSettings(CStr(Session("hocode")))

            'To show Visible Forms
            dtdyn = objdyn.GetDynFormCount(sPatientNo, "O")
            ' Module code placed in each dynamic-form link. It defaults to "CD" and is replaced by
            ' a non-empty CModule query value.
            Dim cmodule As String
            ' The "Report/Treatment" panel is emitted only when the form-count query returns rows.
            ' This panel never sets iDatapresent, so by itself it does not stop the final "no
            ' data" replacement.
            If dtdyn.Rows.Count > 0 Then
                cmodule = "CD"
                ' An absent CModule value is Nothing, and in VB Nothing compares equal to "". So a
                ' missing parameter keeps the default "CD".
                If Request("CModule") <> "" Then
                    cmodule = Request("CModule")
                End If
                StrNursesAssessment.AppendLine("<div class='TSDashBoard ThirtyPerW   W98'>")
                StrNursesAssessment.AppendLine("<h4 >Report/Treatment </h4>")
                StrNursesAssessment.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                StrNursesAssessment.AppendLine("<article>")

                ' One clickable item per form. Rows whose cnt is 0 are skipped, so a form with no
                ' records produces no link.
                For Each row As DataRow In dtdyn.Rows
                    If row("cnt") <> 0 Then
                        ' Query values are URL-encoded and the form name is HTML-encoded. The link
                        ' uses Request("pt_no"), not the sPatientNo parameter. StrConv with
                        ' vbProperCase turns "VITAL SIGNS" into "Vital Signs".
                        StrNursesAssessment.AppendLine("<div class='ClsDyn' data-url='../pr/patientrecord.aspx?pt_no=" & HttpUtility.UrlEncode(CStr(Request("pt_no"))) & "&Ck_Code=" & HttpUtility.UrlEncode(row("Ck_code").ToString()) & "&Page=" & HttpUtility.UrlEncode(cmodule) & "' style='float: left;padding-right: 10px;cursor:pointer;padding-left: 10px;'>" & HttpUtility.HtmlEncode(StrConv(row("CKL_NAME"), vbProperCase)) & "")
                        ' The lines from here to the closing span draw the count as a rounded
                        ' badge. The vendor-prefixed radius lines repeat the same 20px value so
                        ' that older browsers render it the same way.
                        StrNursesAssessment.AppendLine("<span class='SubText' style='border-radius:20px;")
                        StrNursesAssessment.AppendLine("-webkit-border-radius: 20px;")
                        StrNursesAssessment.AppendLine("-moz-border-radius: 20px;")
                        StrNursesAssessment.AppendLine("-o-border-radius:20px;padding: 5px;line-height: 10px;'>")
                        StrNursesAssessment.AppendLine(row("cnt") & "</span> </div>")
                    End If
                Next
                StrNursesAssessment.AppendLine("</article>")
                StrNursesAssessment.AppendLine("</div>")
                StrNursesAssessment.AppendLine("</div>")

            End If

            ' Shared running counter. It is reset before each allergy type group and again before
            ' the immunization rows.
            Dim iCount As Integer = 1

            '--------------------Allergies-----------------
            Dim strAllergy As String
            Dim objAlgDomain As New AllergiesBLL
            Dim dtNewAllergies As New DataTable
            Dim dt As New DataTable
            Dim dtOtherAllergies As DataTable
            ' The three calls query the same patient with the same second argument and differ only
            ' in the type code. "D" rows feed the Drug Allergies list, "X" rows feed the grouped
            ' allergy types, and "" rows supply the free-text or no-known-allergy line.
            dt = objAlgDomain.RetrieveAsDt(sPatientNo, 50, "D")
            dtNewAllergies = objAlgDomain.RetrieveAsDt(sPatientNo, 50, "X")
            dtOtherAllergies = New DataTable
            dtOtherAllergies = objAlgDomain.RetrieveAsDt(sPatientNo, 50, "")
            ' The allergy box appears if any of the three tables has rows. It sets iDatapresent,
            ' so an allergy box alone is enough to keep the final output from being replaced by
            ' the "no data" message.
            If dt.Rows.Count > 0 OrElse dtNewAllergies.Rows.Count > 0 OrElse dtOtherAllergies.Rows.Count > 0 Then
                StrNursesAssessment.AppendLine("<div class='W40 FLM10  '>")
                StrNursesAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle' style='background: rgb(239, 145, 83);color: white !important;padding: 0px 7px 0px 6px !important;'>Allergies</td></tr>")
                iDatapresent = 1
                strAllergy = String.Empty
                ' Each drug allergy line is numbered from 1. The generic name is followed by the
                ' medicine item in parentheses when that column is not null, and the whole text is
                ' proper-cased. For example, "PARACETAMOL" with item "TAB 500" gives
                ' "1.Paracetamol (Tab 500) ".
                For i As Integer = 0 To dt.Rows.Count - 1
                    strAllergy = strAllergy & "<tr><td class='TableData' >" & i + 1 & "." & StrConv(CStr(dt.Rows(i)("GenericName") & IIf(IsDBNull(dt.Rows(i)("MedicineItem")), "", " (" & dt.Rows(i)("MedicineItem") & ") ")), VbStrConv.ProperCase) & ""
                    'Remarks inside the notes
                    If Not IsDBNull(dt.Rows(i)("REMARKS")) Then
                        ' Remarks are appended inside the same cell as a label below the drug
                        ' name, after passing through HtmlText. Null remarks add nothing.
                        strAllergy = strAllergy + "<br /><label style='color:Black;word-break: break-word;'> Remarks :" & HtmlText(dt.Rows(i)("REMARKS")) & "</label>"
                    End If
                    strAllergy += "</td></tr>"
                Next
                ' strAllergy is non-empty only when the "D" table had rows. Without this check, a
                ' box made only of other allergy types would carry an empty "Drug Allergies"
                ' heading.
                If strAllergy <> String.Empty Then
                    StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle'>Drug Allergies</td></tr>")
                    StrNursesAssessment.AppendLine(strAllergy)
                End If
                ' The typed allergies are printed in five fixed passes over the same table, one
                ' per ALLERGYTYPE code, in the order E, F, P, S, O. Rows with any other code are
                ' never printed.
                If dtNewAllergies.Rows.Count > 0 Then

                    '----------------------------------------------Environment -------------------------------------
                    strAllergy = String.Empty
                    ' Numbering restarts at 1 for each type. The heading is taken from the
                    ' ALGYTYPE column of the first matching row, so a type with no rows gets
                    ' neither a heading nor lines.
                    iCount = 1
                    For Each row As DataRow In dtNewAllergies.Rows
                        ' Each matching row adds one numbered, proper-cased OtherAllergy line. The
                        ' rows are collected in strAllergy and appended together after the loop,
                        ' so the heading printed inside the loop comes first.
                        If row("ALLERGYTYPE") = "E" Then
                            If iCount = 1 Then
                                StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle'>" & row("ALGYTYPE") & "</td></tr>")
                            End If
                            strAllergy = strAllergy & "<tr><td class='TableData' >" & iCount & ". " & StrConv(CStr(row("OtherAllergy")), VbStrConv.ProperCase) & "</td></tr>"
                            iCount += 1
                        End If

                    Next
                    StrNursesAssessment.AppendLine(strAllergy)

                    '-------------------------------------------------------Food ------------------------------------------------------------
                    strAllergy = String.Empty
                    ' Same pass as above, for type code "F". The counter is reset first so that
                    ' the heading check fires again.
                    iCount = 1
                    For Each row As DataRow In dtNewAllergies.Rows
                        If row("ALLERGYTYPE") = "F" Then
                            If iCount = 1 Then
                                StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle'>" & row("ALGYTYPE") & "</td></tr>")
                            End If
                            strAllergy = strAllergy & "<tr><td class='TableData' >" & iCount & ". " & StrConv(CStr(row("OtherAllergy")), VbStrConv.ProperCase) & "</td></tr>"
                            iCount += 1
                        End If

                    Next
                    StrNursesAssessment.AppendLine(strAllergy)
                    '---------------------------------------------------------Plants-------------------------------------------------------------------------
                    strAllergy = String.Empty
                    ' Same pass for type code "P".
                    iCount = 1
                    For Each row As DataRow In dtNewAllergies.Rows
                        If row("ALLERGYTYPE") = "P" Then
                            If iCount = 1 Then
                                StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle'>" & row("ALGYTYPE") & "</td></tr>")
                            End If
                            strAllergy = strAllergy & "<tr><td class='TableData' >" & iCount & ". " & StrConv(CStr(row("OtherAllergy")), VbStrConv.ProperCase) & "</td></tr>"
                            iCount += 1
                        End If

                    Next
                    StrNursesAssessment.AppendLine(strAllergy)
                    '-------------------------------------Semi-Medical-------------------------------------------------------------------------------------
                    strAllergy = String.Empty
                    ' Same pass for type code "S".
                    iCount = 1
                    For Each row As DataRow In dtNewAllergies.Rows
                        If row("ALLERGYTYPE") = "S" Then
                            If iCount = 1 Then
                                StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle'>" & row("ALGYTYPE") & "</td></tr>")
                            End If
                            strAllergy = strAllergy & "<tr><td class='TableData' >" & iCount & ". " & StrConv(CStr(row("OtherAllergy")), VbStrConv.ProperCase) & "</td></tr>"
                            iCount += 1
                        End If

                    Next
                    StrNursesAssessment.AppendLine(strAllergy)

                    '--------------------------------------Others---------------------------------------------------------------------------------------------

                    strAllergy = String.Empty
                    ' Same pass for type code "O".
                    iCount = 1
                    For Each row As DataRow In dtNewAllergies.Rows
                        If row("ALLERGYTYPE") = "O" Then
                            If iCount = 1 Then
                                StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle'>" & row("ALGYTYPE") & "</td></tr>")
                            End If
                            strAllergy = strAllergy & "<tr><td class='TableData' >" & iCount & ". " & StrConv(CStr(row("OtherAllergy")), VbStrConv.ProperCase) & "</td></tr>"
                            iCount += 1
                        End If

                    Next
                    StrNursesAssessment.AppendLine(strAllergy)

                End If
                ' Only the first row of the "" result is used, and any further rows are ignored.
                ' The Nothing check guards the Rows access.
                If Not dtOtherAllergies Is Nothing AndAlso dtOtherAllergies.Rows.Count > 0 Then
                    strAllergy = String.Empty
                    ' The comparison is case-insensitive through ToUpper, so "nka" or "Nka" also
                    ' prints "No Known Allergies". Any other value is appended exactly as stored,
                    ' without being wrapped in a table row.
                    If dtOtherAllergies.Rows(0)("OTHERALLERGY").ToString().ToUpper() = "NKA" Then
                        strAllergy = strAllergy & "<tr><td class='TableData' >No Known Allergies</td></tr>"
                    Else
                        strAllergy = strAllergy & dtOtherAllergies.Rows(0)("OTHERALLERGY")
                    End If
                    If strAllergy <> String.Empty Then
                        StrNursesAssessment.AppendLine(strAllergy)
                    End If
                End If
                StrNursesAssessment.AppendLine("</table>")
                StrNursesAssessment.AppendLine("</div>")
            End If

            'Next of kin name and number in patient details.
            Dim dtNextkin As DataTable
            dtNextkin = New DataTable
            ' Next-of-kin details are looked up by the pt_no and VisitNo query values. Only the
            ' first returned row is read.
            dtNextkin = objpatient.GetPatientKinDetails(Request("pt_no"), Request("VisitNo"))
            If dtNextkin.Rows.Count > 0 Then

                StrNursesAssessment.AppendLine("<div class='W40 FLM10  '>")
                StrNursesAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                ' The name and the number are printed independently, each only when its column is
                ' not null. A row with both columns null still produces an empty bordered box.
                If Not IsDBNull(dtNextkin.Rows(0)("ContactPerson")) Then
                    StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle'>Next of Kin</td></tr>")
                    StrNursesAssessment.AppendLine("<tr><td >" & dtNextkin.Rows(0)("ContactPerson") & "</td></tr>")
                End If
                If Not IsDBNull(dtNextkin.Rows(0)("ContactNo")) Then
                    StrNursesAssessment.AppendLine("<tr><td  class='PrintSubTitle'>Next of Kin Mobile#</td></tr>")
                    StrNursesAssessment.AppendLine("<tr><td >" & dtNextkin.Rows(0)("ContactNo") & "</td></tr>")
                End If
                StrNursesAssessment.AppendLine("</table>")
                StrNursesAssessment.AppendLine("</div>")
            End If

            'Getting Immunization
            Dim domImm As New ImmunizationBLL
            Dim dtImm As New DataTable
            ' Immunizations are loaded for the Pt_no query value and the sDoctor parameter.
            ' ASP.NET query lookups ignore case, so "Pt_no" reads the same value as "pt_no". Like
            ' the dynamic-form panel, this section does not set iDatapresent.
            dtImm = domImm.LoadImmunization(Request("Pt_no"), "", False, True, "", sDoctor)
            If dtImm.Rows.Count > 0 Then
                StrNursesAssessment.AppendLine("<div class='TSDashBoard SixtyPerW   W98'>")
                StrNursesAssessment.AppendLine("<h4>Immunization <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                StrNursesAssessment.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                If dtImm.Rows.Count > 0 Then
                    StrNursesAssessment.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    StrNursesAssessment.AppendLine("<tr>")
                    StrNursesAssessment.AppendLine("<td class='TableHead'>Sl#</td>")
                    StrNursesAssessment.AppendLine("<td class='TableHead'>Given Date</td>")
                    StrNursesAssessment.AppendLine("<td class='TableHead'>Vaccine</td>")
                    StrNursesAssessment.AppendLine("<td class='TableHead'>Start Due Date</td>")
                    StrNursesAssessment.AppendLine("<td class='TableHead'>End Due Date</td>")
                    StrNursesAssessment.AppendLine("<td class='TableHead'>Remarks</td>")
                    StrNursesAssessment.AppendLine("</tr>")
                    ' The counter starts at 0 and is incremented before printing, so the first row
                    ' shows 1.
                    iCount = 0
                    For Each row As DataRow In dtImm.Rows
                        iCount = iCount + 1
                        StrNursesAssessment.AppendLine("<tr>")
                        StrNursesAssessment.AppendLine("<td class='TableData'>" & iCount & "</td>")
                        StrNursesAssessment.AppendLine("<td class='TableData'>")
                        ' A null given date leaves the cell empty. A non-null date is converted
                        ' with CStr, so its format follows the server's current culture.
                        If Not IsDBNull(row("given_date")) Then
                            StrNursesAssessment.AppendLine(CStr(row("given_date")))
                        End If
                        StrNursesAssessment.AppendLine("</td>")
                        StrNursesAssessment.AppendLine("<td class='TableData'>")
                        ' Concatenating with "" turns a DBNull value into an empty string under
                        ' VB's & operator, so null vaccine names and remarks print as blank cells
                        ' without a separate null check.
                        StrNursesAssessment.AppendLine(row("VACCINATION") & "")
                        StrNursesAssessment.AppendLine("</td>")
                        StrNursesAssessment.AppendLine("<td class='TableData'>")
                        If Not IsDBNull(row("Due_DATE")) Then
                            StrNursesAssessment.AppendLine(CStr(row("Due_DATE")))
                        End If
                        StrNursesAssessment.AppendLine("</td>")
                        StrNursesAssessment.AppendLine("<td class='TableData'>")
                        If Not IsDBNull(row("END_DueDATE")) Then
                            StrNursesAssessment.AppendLine(CStr(row("END_DueDATE")))
                        End If
                        StrNursesAssessment.AppendLine("</td>")
                        StrNursesAssessment.AppendLine("<td class='TableData'>")
                        StrNursesAssessment.AppendLine(row("given_remarks") & "")
                        StrNursesAssessment.AppendLine("</td>")
                        StrNursesAssessment.AppendLine("</tr>")
                    Next
                    StrNursesAssessment.AppendLine("</table>")
                    StrNursesAssessment.AppendLine("</div>")
                    StrNursesAssessment.AppendLine("</div>")

                End If
            End If

            Dim EntryDate As DateTime
            ' If no EntryDate is supplied, the "no data" message is appended after the sections
            ' already built, and output ends here. The final iDatapresent check and clearing are
            ' skipped, so allergies, kin and immunizations still show above the message. If the
            ' parameter is absent entirely, ToString on Nothing throws, and the Catch writes the
            ' failure text instead.
            If Request("EntryDate").ToString = "" Then
                StrNursesAssessment.AppendLine("<div id='divNoData'>There is no Nurses Assessment available.</div>")
                Response.Write(StrNursesAssessment.ToString())
                Exit Sub
            End If

            ' EntryDate must parse in day-first form, so "07/03/..." means 7 March. If parsing
            ' fails, the entry sections are skipped and only the divChart wrapper is opened.
            If (Gen.ConvertToDate(Request("EntryDate"), EntryDate, "dd/MM/yyyy") = True) Then

                ' Each returned row is one nurses' assessment entry for this patient, date, doctor
                ' and Mhcode. All later per-entry sections read their columns from that row.
                dtGetNursesAssessment = domainVitals.GetNursesEntry(Request("pt_no"), EntryDate, sDoctor, Mhcode)

                ' A valid date with no entries is handled like a missing date: the message is
                ' appended after the earlier sections and the method returns.
                If dtGetNursesAssessment.Rows.Count = 0 Then
                    StrNursesAssessment.AppendLine("<div id='divNoData'>There is no Nurses Assessment available.</div>")
                    Response.Write(StrNursesAssessment.ToString())
                    Exit Sub
                End If
                ' Keeps whether the allergy section produced content, because iDatapresent is
                ' reused as a per-entry flag inside the loop. Once any entry produces content,
                ' this is set to 1.
                Dim iAnyPresent As Integer = iDatapresent
                ' Each entry builds two buffers: Assessment holds the date and author header, and
                ' EntryAssessment holds the section boxes. Both are added to the main output only
                ' if at least one section of that entry set iDatapresent.
                For j As Integer = 0 To dtGetNursesAssessment.Rows.Count - 1
                    iDatapresent = 0
                    Dim EntryAssessment As New StringBuilder()
                    Dim Assessment As New StringBuilder()
                    bCheck = True
                    ' The first header is emitted bare. Later headers are wrapped in a clear:both
                    ' div so each entry starts below the floated boxes of the previous one. The
                    ' time uses a 12-hour clock with the invariant culture, so 14:05:09 becomes
                    ' "02:05:09 PM".
                    If j = 0 Then
                        Assessment.AppendLine("<h3 class='SubText' style='display: block !important;'> " & CDate(dtGetNursesAssessment.Rows(j)("ent_date")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & "<label style='float:right;'> By :" & dtGetNursesAssessment.Rows(j)("USC_NAME").ToString() & "</label></h3>")
                    Else
                        Assessment.AppendLine("<div style='clear:both;'><h3 class='SubText'  style='display: block !important;' > " & CDate(dtGetNursesAssessment.Rows(j)("ent_date")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & "<label style='float:right;'> by :" & dtGetNursesAssessment.Rows(j)("USC_NAME").ToString() & "</label></h3></div>")
                    End If

                    EntryAssessment.AppendLine("<div class='clear'/>")
                    'Nursing assessment
                    Dim EMRNursingNotes As Boolean
                    ' This is True when NURSE_NOTES is null. In that case the whole nursing box
                    ' (chief complaint, notes, histories, general information) is skipped, even
                    ' when the chief complaint or history columns hold text.
                    EMRNursingNotes = IIf(IsDBNull(dtGetNursesAssessment.Rows(j)("NURSE_NOTES")), True, False)
                    If EMRNursingNotes = False Then


                        '--------------------only nursing begin here--------------------------------------------------------------
                        EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")

                        ' The entry counts as having content as soon as nursing notes exist,
                        ' before any row of the box is added.
                        iDatapresent = 1
                        Dim EMRChiefNotes As String
                        ' The free-text fields in this box are HTML-encoded. The pre-wrap style
                        ' keeps the line breaks the nurse typed, and break-word stops long words
                        ' from widening the box.
                        EMRChiefNotes = IIf(IsDBNull(dtGetNursesAssessment.Rows(j)("NAC_COMPLAINT")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & HttpUtility.HtmlEncode(dtGetNursesAssessment.Rows(j)("NAC_COMPLAINT").ToString()) & "</td></tr>")

                        If EMRChiefNotes <> String.Empty Then
                            EntryAssessment.AppendLine("<tr><td  class='PrintSubTitle'>Chief Complaints</td></tr>")
                            EntryAssessment.AppendLine(EMRChiefNotes)
                        End If

                        Dim EMRNursingNotestext As String = String.Empty

                        ' Inside this branch NURSE_NOTES is known to be non-null, so this always
                        ' produces a row, and the null case of the IIf is never taken here.
                        EMRNursingNotestext = IIf(IsDBNull(dtGetNursesAssessment.Rows(j)("NURSE_NOTES")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & HttpUtility.HtmlEncode(dtGetNursesAssessment.Rows(j)("NURSE_NOTES").ToString()) & "</td></tr>")
                        If EMRNursingNotestext <> String.Empty Then
                            EntryAssessment.AppendLine("<tr><td  class='PrintSubTitle'>Nursing Notes</td></tr>")
                            EntryAssessment.AppendLine(EMRNursingNotestext)
                        End If

                        Dim EMRPastHistory As String = String.Empty

                        EMRPastHistory = IIf(IsDBNull(dtGetNursesAssessment.Rows(j)("PASTHISTORY")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & HttpUtility.HtmlEncode(dtGetNursesAssessment.Rows(j)("PASTHISTORY").ToString()) & "</td></tr>")

                        If EMRPastHistory <> String.Empty Then
                            EntryAssessment.AppendLine("<tr><td  class='PrintSubTitle'>Past History</td></tr>")
                            EntryAssessment.AppendLine(EMRPastHistory)
                        End If

                        Dim EMRFamilyHistory As String = String.Empty
                        EMRFamilyHistory = IIf(IsDBNull(dtGetNursesAssessment.Rows(j)("nac_famhistory")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & HttpUtility.HtmlEncode(dtGetNursesAssessment.Rows(j)("nac_famhistory").ToString()) & "</td></tr>")
                        If EMRFamilyHistory <> String.Empty Then
                            EntryAssessment.AppendLine("<tr><td  class='PrintSubTitle'>Family History</td></tr>")
                            EntryAssessment.AppendLine(EMRFamilyHistory)
                        End If

                        Dim EMRGeneralInfo As String = String.Empty
                        Dim EMRModeofArrival As String = String.Empty
                        ' Arrival codes map to fixed labels: A, S, W and C. For "O" the free text
                        ' in OPC_MODE_ARRIVAL is shown. Any other value, including null, leaves
                        ' the mode out.
                        If dtGetNursesAssessment.Rows(j)("MODE_ARRIVAL").ToString() = "A" Then
                            EMRModeofArrival = "Ambulatory"
                        ElseIf dtGetNursesAssessment.Rows(j)("MODE_ARRIVAL").ToString() = "S" Then
                            EMRModeofArrival = "Stretcher"
                        ElseIf dtGetNursesAssessment.Rows(j)("MODE_ARRIVAL").ToString() = "W" Then
                            EMRModeofArrival = "Wheel Chair"
                        ElseIf dtGetNursesAssessment.Rows(j)("MODE_ARRIVAL").ToString() = "C" Then
                            EMRModeofArrival = "Carried"
                        ElseIf dtGetNursesAssessment.Rows(j)("MODE_ARRIVAL").ToString() = "O" Then
                            EMRModeofArrival = dtGetNursesAssessment.Rows(j)("OPC_MODE_ARRIVAL").ToString()
                        Else
                            EMRModeofArrival = String.Empty
                        End If
                        If EMRModeofArrival <> String.Empty Then
                            EMRGeneralInfo = EMRGeneralInfo & "</tr><td>Mode of Arrival:</td><td><b>" & EMRModeofArrival & "</b></td></tr>"
                        End If

                        Dim EMRAccompaniedBy As String = String.Empty
                        ' Companion codes S, P and R map to fixed labels, and "O" shows the
                        ' OPC_ACCOMPANIED text. Anything else omits the row.
                        If dtGetNursesAssessment.Rows(j)("ACCOMPANIED").ToString() = "S" Then
                            EMRAccompaniedBy = "Spouse"
                        ElseIf dtGetNursesAssessment.Rows(j)("ACCOMPANIED").ToString() = "P" Then
                            EMRAccompaniedBy = "Parent"
                        ElseIf dtGetNursesAssessment.Rows(j)("ACCOMPANIED").ToString() = "R" Then
                            EMRAccompaniedBy = "Relative"
                        ElseIf dtGetNursesAssessment.Rows(j)("ACCOMPANIED").ToString() = "O" Then
                            EMRAccompaniedBy = dtGetNursesAssessment.Rows(j)("OPC_ACCOMPANIED").ToString()
                        Else
                            EMRAccompaniedBy = String.Empty
                        End If
                        If EMRAccompaniedBy <> String.Empty Then
                            EMRGeneralInfo = EMRGeneralInfo & "<tr><td>Accompanied By:</td><td><b>" & EMRAccompaniedBy & "</b></td></tr>"
                        End If

                        Dim EMRWaitingInformed As String = String.Empty
                        ' Both Y and N are mapped, but only a "Yes" result adds a row below, so
                        ' "No" and unknown values print nothing.
                        If dtGetNursesAssessment.Rows(j)("NAN_WAITINGINFORMED").ToString() = "Y" Then
                            EMRWaitingInformed = "Yes"
                        ElseIf dtGetNursesAssessment.Rows(j)("NAN_WAITINGINFORMED").ToString() = "N" Then
                            EMRWaitingInformed = "No"
                        Else
                            EMRWaitingInformed = String.Empty
                        End If

                        If EMRWaitingInformed = "Yes" Then
                            EMRGeneralInfo = EMRGeneralInfo & "<tr><td>Waiting Time Informed:</td><td><b>" & EMRWaitingInformed & "</b></td></tr>"
                        End If

                        Dim EMRWaitingTime As String = String.Empty
                        ' Any non-empty waiting time text is shown as stored. A null column gives
                        ' "" through ToString and is omitted.
                        If dtGetNursesAssessment.Rows(j)("NAN_WAITINGTIME").ToString() <> "" Then
                            EMRWaitingTime = dtGetNursesAssessment.Rows(j)("NAN_WAITINGTIME").ToString()
                        Else
                            EMRWaitingTime = String.Empty
                        End If

                        If EMRWaitingTime <> String.Empty Then
                            EMRGeneralInfo = EMRGeneralInfo & "<tr><td>Expected Waiting Time:</td><td><b>" & EMRWaitingTime & "</b></td></tr>"
                        End If

                        ' The general information rows are gathered as label and value pairs, and
                        ' they are emitted as one nested table only if at least one pair was
                        ' produced.
                        If EMRGeneralInfo <> String.Empty Then
                            EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>General Information</td></tr>")
                            EntryAssessment.AppendLine("<tr><td><table>" & EMRGeneralInfo & "</table></td></tr>")
                        End If

                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")


                    End If

                    '-----------------------------------------------------------------------------------------------------------------------------
                    EMRStr = String.Empty
                    ' Every vital below follows the same rule: the row appears only when Val of
                    ' the column is non-zero. Val reads the leading number, so "37.5" gives 37.5,
                    ' while null (""), "0" and non-numeric text give 0 and are hidden. The
                    ' temperature unit is "F" when the hospital setting is "F", and "C" otherwise.
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("Temperature").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Temperature</td><td style=''>    <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("Temperature").ToString() & "</b><sup>o</sup>" & IIf(HospSettings.DefaultUnitOfTemp = "F", "F", "C") & "</td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("OPN_PULSE").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pulse</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("OPN_PULSE").ToString() & "/min </b></td></tr>", "")

                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("OPN_RESPIRATION").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Respiration</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("OPN_RESPIRATION").ToString() & "/min </b></td></tr>", "")
                    ' Blood pressure is controlled by the systolic value alone, and the diastolic
                    ' is printed as stored. For example, 120 and 80 give "120 / 80 mm Hg". A zero
                    ' systolic hides the row even when a diastolic exists.
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("OPN_SBP").ToString()) = 0, "", "<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td style=''>  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("OPN_SBP").ToString() & " / " & dtGetNursesAssessment.Rows(j)("OPN_DBP").ToString() & " mm Hg </b></td></tr>")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("OPN_WEIGHT").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Weight</td><td style=''>  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("OPN_WEIGHT").ToString() & " kg </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("OPN_HEIGHT").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Height</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("OPN_HEIGHT").ToString() & " cm </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("BMI").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>BMI</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("BMI").ToString() & " kg/m<sup>2</sup> </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("NAN_BSA").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>BSA</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("NAN_BSA").ToString() & " m<sup>2</sup> </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("HR").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>HR</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("HR").ToString() & "/min </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("HC").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Circum</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("HC").ToString() & " cm </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("OPN_BIRTHWEIGHT").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Birth Weight</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("OPN_BIRTHWEIGHT").ToString() & " kg </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("WC").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Waist Circum</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("WC").ToString() & " cm </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("HIP_CIRC").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Hip Circum</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("HIP_CIRC").ToString() & " cm </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("MIDARM_CIRC").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Mid-Arm Circum</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("MIDARM_CIRC").ToString() & " cm </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("HEADNECK_CIRC").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Neck Circum</td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("HEADNECK_CIRC").ToString() & " cm </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("SPO2").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>SpO<sub>2</sub></td><td style='' >  <b style='padding-left:0.5cm;'> " & dtGetNursesAssessment.Rows(j)("SPO2").ToString() & " % </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("CRT").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>CRT</td><td style='' >  <b style='padding-left:0.5cm;'>" & dtGetNursesAssessment.Rows(j)("CRT").ToString() & " sec </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("BLOOD_GLUCOSE").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>BG Level</td><td style='' >  <b style='padding-left:0.5cm;'>" & dtGetNursesAssessment.Rows(j)("BLOOD_GLUCOSE").ToString() & " mg/dl </b></td></tr>", "")
                    ' Pain score and EWS are passed through Val and then formatted with "0", so a
                    ' stored 6.6 prints as 7 and 3.0 prints as 3.
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("PAINSCORE_VITAL").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pain Score</td><td style='' >  <b style='padding-left:0.5cm;'>" & Format(Val(dtGetNursesAssessment.Rows(j)("PAINSCORE_VITAL").ToString()), "0") & " </b></td></tr>", "")
                    EMRStr = EMRStr & If(Val(dtGetNursesAssessment.Rows(j)("NAC_EWS").ToString()) <> 0, "<tr><td style='background-color: #E7E4E4;'>EWS</td><td style='' >  <b style='padding-left:0.5cm;'>" & Format(Val(dtGetNursesAssessment.Rows(j)("NAC_EWS").ToString()), "0") & " </b></td></tr>", "")
                    'VITAL INFORMAtion------------------------------------
                    If EMRStr <> String.Empty Then
                        ' The vitals box is built only when at least one vital passed its non-zero
                        ' test. The rows are wrapped in a bordered inner table inside the box.
                        EntryAssessment.AppendLine("<div class='W40 FLM10   '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;'cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr style='height: 26px;'><td  class='PrintSubTitle'>Vitals Information</td></tr>")
                        EntryAssessment.AppendLine("<tr><td><table style='border:1px solid #dcdbdb;' cellspacing='0' cellpadding='5' class='TableData' >" & EMRStr & "<table></td></tr></table>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If
                    ' Cleared so that the string can be reused after the loop for the ER
                    ' medication and infusion tables.
                    EMRStr = String.Empty

                    Dim EMRPSYCHOLOGICAL As String = String.Empty
                    ' Each psychological flag equal to "Y" appends its label followed by a comma.
                    ' The labels are joined in this fixed order, and the trailing character is
                    ' trimmed when the box is printed.
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("CHANGE_BEHAVIOUR").ToString() = "Y", "Change in behaviour,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("HYPERACTIVE").ToString() = "Y", " Hyperactive,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("PSYCHO_NONE").ToString() = "Y", "No problem found,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("WITHDRAWN").ToString() = "Y", " Withdrawn,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("DEPRESSION").ToString() = "Y", " Depression,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("SCHOOL_ANX").ToString() = "Y", " School Anxiety, ", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("NERVOUS").ToString() = "Y", " Nervousness,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("ANX").ToString() = "Y", " Anxiety, ", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("UNCOOP").ToString() = "Y", " Uncooperative,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("ANGRY").ToString() = "Y", " Angry, ", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("AGITATED").ToString() = "Y", " Agitated,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("COMBATIVE").ToString() = "Y", " Combative,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("AGGRESSIVE").ToString() = "Y", " Aggressive,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("COMMUNICATE").ToString() = "Y", " Communicating Well,", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("CRYING").ToString() = "Y", " Crying, ", "")
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("IRRITABLE").ToString() = "Y", " Irritable,", "")
                    ' When the OTHER flag is set, the free text in OPC_PHY_OTHER is used in place
                    ' of a fixed label, followed by a comma.
                    EMRPSYCHOLOGICAL = EMRPSYCHOLOGICAL & IIf(dtGetNursesAssessment.Rows(j)("OTHER").ToString() = "Y", (dtGetNursesAssessment.Rows(j)("OPC_PHY_OTHER").ToString() & ","), "")
                    'Psychological
                    If EMRPSYCHOLOGICAL <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W40 FLM10   '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Psychological</td></tr>")
                        ' The last character is dropped. For example, "Change in behaviour,
                        ' Hyperactive," becomes "Change in behaviour, Hyperactive". This line is
                        ' reached only when the string is non-empty, so Substring always gets a
                        ' length of at least 0.
                        EntryAssessment.AppendLine("<tr><td style='white-space: pre-wrap;' >" & EMRPSYCHOLOGICAL.Substring(0, EMRPSYCHOLOGICAL.Length - 1) & "</td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If
                    EMRPSYCHOLOGICAL = String.Empty
                    'Social
                    '-----------------------------------------------------------------------------------------------------------
                    Dim EMRSOCIAL As String = String.Empty
                    ' Social rows are added only when present. Text fields need a non-empty value,
                    ' count fields need Val non-zero, and yes/no fields need exactly "Y".
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("OPC_LIVING").ToString() <> "", "<tr><td>Living with</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("OPC_LIVING") & "</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("OPC_RELATION").ToString() <> "", "<tr><td>Relationship</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("OPC_RELATION") & "</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(Val(dtGetNursesAssessment.Rows(j)("OPN_NO_PEOPLE").ToString()) <> 0, "<tr><td>No. of people living with</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("OPN_NO_PEOPLE") & "</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("OPC_FATHER").ToString() <> "", "<tr><td>Father's job</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("OPC_FATHER") & "</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("SMOKING").ToString() = "Y", "<tr><td>Smoking</td><td>:<b>Yes</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(Val(dtGetNursesAssessment.Rows(j)("NO_SIG").ToString()) <> 0, "<tr><td>Number of Cigarette/Day</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NO_SIG") & "</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("QUIT").ToString() = "Y", "<tr><td>Quit</td><td>:<b>Yes</b></td></tr>", "")
                    ' The quit date is shown only together with the "Quit: Yes" row, keyed on the
                    ' same QUIT flag. Stopped alcohol and ALCOHOLQUIT_WHEN follow the same
                    ' pattern.
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("QUIT").ToString() = "Y", "<tr><td>When</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("QUIT_WHEN") & "</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("ALCOHOL").ToString() = "Y", "<tr><td>Alcoholic</td><td>:<b>Yes</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(Val(dtGetNursesAssessment.Rows(j)("NO_ALCOHOL").ToString()) <> 0, "<tr><td>Number of ml/Day</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NO_ALCOHOL") & "</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("ALCOHOLQUIT").ToString() = "Y", "<tr><td>Stopped</td><td>:<b>Yes</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("ALCOHOLQUIT").ToString() = "Y", "<tr><td>When</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("ALCOHOLQUIT_WHEN") & "</b></td></tr>", "")
                    ' A null JOB value prints nothing. "Y" prints Employed, and any other non-null
                    ' value prints Unemployed.
                    If Not IsDBNull((dtGetNursesAssessment.Rows(j)("JOB"))) Then
                        If dtGetNursesAssessment.Rows(j)("JOB") = "Y" Then
                            EMRSOCIAL = EMRSOCIAL + "<tr><td>Job</td><td>:<b>Employed</b></td></tr>"
                        Else
                            EMRSOCIAL = EMRSOCIAL + "<tr><td>Job</td><td>:<b>Unemployed</b></td></tr>"
                        End If
                    End If

                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("EDUCATION").ToString() = "Y", "<tr><td>Education Needed</td><td>:<b>Yes</b></td></tr>", "")
                    EMRSOCIAL = EMRSOCIAL & If(dtGetNursesAssessment.Rows(j)("INSURANCE").ToString() = "Y", "<tr><td>Insurance</td><td>:<b>Yes</b></td></tr>", "")
                    '------------------------------------End----------------------------------------------------------

                    If EMRSOCIAL <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Social</td></tr>")
                        EntryAssessment.AppendLine("<tr><td><table>" & EMRSOCIAL & "</table></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If


                    EMRSOCIAL = String.Empty
                    Dim EMRPainAssessment As String = String.Empty
                    'Patient expresses or exhibits presence of pain
                    If dtGetNursesAssessment.Rows(j)("PAIN").ToString() = "Y" Then
                        EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'>Patient expresses or exhibits presence of pain &nbsp&nbsp:Yes</td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("PAIN").ToString() = "N" Then
                        EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'>Patient expresses or exhibits presence of pain &nbsp&nbsp:No</td></tr>"
                    Else
                        EMRPainAssessment = EMRPainAssessment & ""
                    End If
                    ' A non-empty pain score adds the score row and a scale image. The image is
                    ' PainScore.jpg when PAINSCALE is "W" and UPainScore.jpg otherwise, so the
                    ' marker positions below must match the chosen image.
                    If dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() <> "" Then
                        EMRPainAssessment = EMRPainAssessment & "<tr><td>Pain Score:  " & dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() & "</td><td></td></tr>"
                        EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><div align='centre'><img id='imgpainlevels' src=" & IIf(ucapmade.PAINSCALE = "W", "../img/PainScore.jpg", "../img/UPainScore.jpg") & " style='max-width:98%;' /></div></td></tr>"

                        'Pain scale
                        If ucapmade.PAINSCALE = "W" Then
                            If dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "0" Then
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:6%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "2" Then
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:21%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "4" Then
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:36%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "6" Then
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:51%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "8" Then
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:66%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "10" Then
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:80%' disabled /></td></tr>"
                            End If
                            'Face scale
                        Else
                            ' The other scale has one marker position for each score from 0 to 10,
                            ' moving about 6% per step from 19% to 81%. For example, a score of 5
                            ' sits at 50%. Values outside 0 to 10 place no marker.
                            If dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "0" Then '1 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:19%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "1" Then '2 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:25%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "2" Then '3 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:31%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "3" Then '4 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:37%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "4" Then '5 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:44%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "5" Then '6 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:50%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "6" Then '7 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:56%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "7" Then '8 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:63%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "8" Then '9 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:69%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "9" Then '10 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:75%' disabled /></td></tr>"
                            ElseIf dtGetNursesAssessment.Rows(j)("PAIN_SCORE").ToString() = "10" Then '11 face
                                EMRPainAssessment = EMRPainAssessment & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:81%' disabled /></td></tr>"
                            End If
                        End If
                    End If

                    ' Radiation is shown only when flagged "Y". The remark text is used when
                    ' present, and a plain "Yes" otherwise.
                    If dtGetNursesAssessment.Rows(j)("RADIATION").ToString() = "Y" Then
                        EMRPainAssessment = EMRPainAssessment & If(dtGetNursesAssessment.Rows(j)("RADIATION_REMARK").ToString() <> "", "<tr><td>Radiation</td><td>:" & dtGetNursesAssessment.Rows(j)("RADIATION_REMARK") & "</td></tr>", "<tr><td>Radiation</td><td>:Yes</td></tr>")
                    End If
                    ' Records whether the first pain box opened a div. That div is deliberately
                    ' left open so the detailed pain table below can go inside it, and it is
                    ' closed by the detail block or by the Else branch that follows.
                    Dim bPainCheck As Boolean = False
                    'Pain Assessment
                    If EMRPainAssessment <> String.Empty Then
                        bPainCheck = True
                        ' Opens the wider box for pain with no closing div here. Both paths after
                        ' the detail lookup are responsible for closing it.
                        EntryAssessment.AppendLine("<div class='W60 FLM10'>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;'cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Pain Assessment</td></tr>")
                        EntryAssessment.AppendLine("<tr><td><table>" & EMRPainAssessment & "</table></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        iDatapresent = 1
                    End If

                    ' Detailed pain rows are loaded per entry by NA_CODE and NA_slno. The
                    ' DataTable and string variables are reused here, and again later for the
                    ' pediatric and nursing-report tables.
                    dtPainAssessment = domainVitals.GetNursesPainAssessment(dtGetNursesAssessment.Rows(j)("NA_CODE"), dtGetNursesAssessment.Rows(j)("NA_slno"))
                    EMRPainAssessment = String.Empty
                    For i As Integer = 0 To dtPainAssessment.Rows.Count - 1
                        ' Rows are numbered from 1 with the loop index, not with a stored serial
                        ' number.
                        EMRPainAssessment = EMRPainAssessment & "<tr><td class='TableData' >" & i + 1 & " </td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + dtPainAssessment.Rows(i)("NP_LOCATION").ToString() + "</td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + dtPainAssessment.Rows(i)("NP_INTENSITY").ToString() + "</td>"
                        ' The character column makes one extra data-layer call per pain row, using
                        ' that row's NCH_CODE, to fetch a description.
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + domainVitals.GetNursesCharacterAssessment(dtPainAssessment.Rows(i)("NCH_CODE").ToString()).ToString() + "</td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + dtPainAssessment.Rows(i)("NP_FREQ").ToString() + "</td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + dtPainAssessment.Rows(i)("NP_DURATION").ToString() + "</td>"
                        ' A null radiation value still emits an empty cell, so every row keeps
                        ' seven cells to match the header.
                        If Not IsDBNull(dtPainAssessment.Rows(i)("NP_RADIATION")) Then
                            EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + dtPainAssessment.Rows(i)("NP_RADIATION").ToString() + "</td>"
                        Else
                            EMRPainAssessment = EMRPainAssessment & "<td class='TableData'></td>"
                        End If
                        EMRPainAssessment = EMRPainAssessment & "</tr>"
                    Next
                    If EMRPainAssessment <> String.Empty Then
                        ' If no first pain box was opened, the detail table opens its own narrower
                        ' box.
                        If Not bPainCheck Then
                            EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        End If

                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        ' The heading is printed only when no first box was opened. The RADIATION
                        ' test adds nothing extra here, because RADIATION "Y" always fills the
                        ' first box.
                        If dtGetNursesAssessment.Rows(j)("RADIATION").ToString() <> "Y" Then
                            If Not bPainCheck Then
                                EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Pain Assessment</td></tr>")
                            End If

                        End If
                        EntryAssessment.AppendLine("<tr><td><div class='DashContent  ' style='margin-top:0px;' ><table class='TableData FS11 TableDataHover' style='width:100%;table-layout: fixed'>")
                        EntryAssessment.AppendLine("<tr><td class='TableHead' style='width:5%' >Sl#</td><td class='TableHead' style='width:23%;word-wrap: break-word;' >Location</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >Intensity</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >Character</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >Frequency</td><td class='TableHead' style='width:15%;    word-wrap: break-word;'>Duration</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >Radiation</td></tr>")
                        EntryAssessment.AppendLine(EMRPainAssessment & "</table></div></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        ' This closing div ends either the box opened in the first pain block or
                        ' the one opened just above.
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    Else
                        ' If there are no detail rows but the first box was opened, the box still
                        ' has to be closed here. Otherwise every later box of this entry would
                        ' nest inside it.
                        If bPainCheck = True Then
                            EntryAssessment.AppendLine("</div>")
                        End If
                    End If
                    EMRPainAssessment = String.Empty
                    Dim EMRNUTRITIONAL As String = String.Empty

                    ' Nutritional rows follow the same conventions: yes/no flags need exactly "Y",
                    ' and the amount, formula and frequency rows appear whenever their columns are
                    ' not null.
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(dtGetNursesAssessment.Rows(j)("NORMAL_DIET").ToString() = "Y", "<tr><td>Normal Diet</td><td>:<b>Yes</b></td></tr>", "")
                    ' For special diet, the specified text is shown when given, and "Yes"
                    ' otherwise.
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(dtGetNursesAssessment.Rows(j)("SPECIAL_DIET").ToString() = "Y", "<tr><td>Special diet/tube feeding, specify</td><td>:<b>" & IIf(dtGetNursesAssessment.Rows(j)("OPC_SPECIAL_DIET").ToString() <> "", dtGetNursesAssessment.Rows(j)("OPC_SPECIAL_DIET").ToString(), "Yes") & "</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(dtGetNursesAssessment.Rows(j)("BMI_RANGE").ToString() = "Y", "<tr><td>BMI < 8 or > 30</td><td>:<b>Yes</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(dtGetNursesAssessment.Rows(j)("BREAST_FEED").ToString() = "Y", "<tr><td>Breast Feeding</td><td>:<b>Yes</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(dtGetNursesAssessment.Rows(j)("BREAST_FEED").ToString() = "Y", "<tr><td style='padding-left: 25px;' >Frequency</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("BREAST_FREQ") & "</b></td></tr>", "")
                    ' The breast-feeding duration row depends only on the column being non-null,
                    ' not on the BREAST_FEED flag, so it can appear without the feeding row.
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("BREAST_DURATION")), "<tr><td style='padding-left: 25px;' >Duration</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("BREAST_DURATION") & "</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(dtGetNursesAssessment.Rows(j)("BREAST_SOLIDS").ToString() = "Y", "<tr><td>Solids</td><td>:<b>Yes</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(dtGetNursesAssessment.Rows(j)("BOTTLE_FORMULA").ToString() = "Y", "<tr><td>Bottle Feeding</td><td>:<b>Yes</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("BOTTLE_TYPE")), "<tr><td  style='padding-left: 25px;'>Formula</td><td >:<b>" & dtGetNursesAssessment.Rows(j)("BOTTLE_TYPE") & "</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("BOTTLE_AMOUNT")), "<tr><td  style='padding-left: 25px;' >Amount</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("BOTTLE_AMOUNT") & "</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("BOTTLE_FRQ")), "<tr><td  style='padding-left: 25px;'>Frequency</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("BOTTLE_FRQ") & "</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(dtGetNursesAssessment.Rows(j)("TUBE_FEED").ToString() = "Y", "<tr><td>Tube Feeding</td><td>:<b>Yes</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("TUBE_FORMULA")), "<tr><td  style='padding-left: 25px;'>Formula Type</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("TUBE_FORMULA") & "</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("TUBE_AMOUNT")), "<tr><td  style='padding-left: 25px;'>Amount</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("TUBE_AMOUNT") & "</b></td></tr>", "")
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("TUVE_FREQ")), "<tr><td  style='padding-left: 25px;'>Frequency</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("TUVE_FREQ") & "</b></td></tr>", "")
                    ' A non-null food type prints "Vegetarian" for "V". Any other non-null value
                    ' prints "Non-Vegetarian".
                    EMRNUTRITIONAL = EMRNUTRITIONAL & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAC_VEGNONVEG")), "<tr><td>Food Type</td><td>:<b>" & IIf(dtGetNursesAssessment.Rows(j)("NAC_VEGNONVEG") = "V", "Vegetarian", "Non-Vegetarian") & "</b></td></tr>", "")

                    If EMRNUTRITIONAL <> String.Empty Then

                        EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Nutritional Screening</td></tr>")
                        EntryAssessment.AppendLine("<tr><td><table>" & EMRNUTRITIONAL & "</table></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If
                    EMRNUTRITIONAL = String.Empty

                    Dim EMRFUNCTIONAL As String = String.Empty
                    ' Functional flags are collected first. Whether any of them are set decides
                    ' which of the two layouts below builds the Functional Assessment box.
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("SELF_CARE").ToString() = "Y", "<tr><td>Self Caring</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("SUPERVISION").ToString() = "Y", "<tr><td>Needs Supervision/Totally Dependent in</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("FEEDING").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Feeding</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("TOILRTING").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Toileting</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("HYGIENE").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Hygiene</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("AMBUTATION").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Ambulation</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("MUSCULO").ToString() = "Y", "<tr><td>Musculoskeletal</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("DEFORMITIES").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Deformities</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("AMPUTEE").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Amputee</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("CONTRACTA").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Contractures</td><td>:<b>Yes</b></td></tr>", "")
                    EMRFUNCTIONAL = EMRFUNCTIONAL & If(dtGetNursesAssessment.Rows(j)("BEDRIDDEN").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Bedridden</td><td>:<b>Yes</b></td></tr>", "")
                    Dim EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN As String = String.Empty
                    Dim EMRFUNCTIONALASSESMENTASSIST_EQUIP As String = ""
                    ' In this branch at least one functional flag is set. The assistive-device
                    ' rows are built first, and the nutritional and functional change rows are
                    ' placed after them.
                    If EMRFUNCTIONAL <> String.Empty Then
                        EMRFUNCTIONALASSESMENTASSIST_EQUIP = EMRFUNCTIONALASSESMENTASSIST_EQUIP & If(dtGetNursesAssessment.Rows(j)("ASSIST_NONE").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>None</td><td><b></b></td></tr>", "")
                        EMRFUNCTIONALASSESMENTASSIST_EQUIP = EMRFUNCTIONALASSESMENTASSIST_EQUIP & If(dtGetNursesAssessment.Rows(j)("ASSIST_USE").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Uses any Assistive device</td><td>:<b>Yes</b></td></tr>", "")

                        ' The assistive rows are placed first, then the nutrition change row. The
                        ' closing cell tags sit outside the inner If, so they are appended even
                        ' when NUTRI_SCREEN is not "Y". Specify text is added after a comma, so
                        ' "Yes,weight loss" is printed for a specified change.
                        EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = EMRFUNCTIONALASSESMENTASSIST_EQUIP & EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & If(dtGetNursesAssessment.Rows(j)("NUTRI_SCREEN").ToString() = "Y", "<tr><td style='width:20%'>Changes in Nutritonal Status</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:<b>Yes</b>" & If(dtGetNursesAssessment.Rows(j)("NUTRI_SPECIFY").ToString() <> "", "," & dtGetNursesAssessment.Rows(j)("NUTRI_SPECIFY").ToString(), ""), "") & "</td></tr>"
                        EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & If(dtGetNursesAssessment.Rows(j)("FUNCT_SCREEN").ToString() = "Y", "<tr><td style='width:20%'>Changes in Functional Status</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:<b>Yes</b>" & If(dtGetNursesAssessment.Rows(j)("FUNCT_SPECIFY").ToString() <> "", "," & dtGetNursesAssessment.Rows(j)("FUNCT_SPECIFY").ToString(), ""), "") & "</td></tr>"

                        If EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN <> String.Empty Then
                            EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                            EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                            EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Functional Assessment</td></tr>")
                            ' When any assistive row exists, a header row for the equipment is
                            ' added to the end of the functional rows, so it appears just above
                            ' the assistive rows in the combined table.
                            If EMRFUNCTIONALASSESMENTASSIST_EQUIP <> "" Then
                                EMRFUNCTIONAL = EMRFUNCTIONAL & "<tr><td>Uses any Assisting Equipments</td><td></td></tr>"
                            End If

                            EntryAssessment.AppendLine("<tr><td><table>" & EMRFUNCTIONAL & EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & "</table></td></tr>")
                            EntryAssessment.AppendLine("</table>")
                            EntryAssessment.AppendLine("</div>")
                            iDatapresent = 1
                        Else
                            EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                            EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                            EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Functional Assessment</td></tr>")
                            EntryAssessment.AppendLine("<tr><td><table>" & EMRFUNCTIONAL & "</table></td></tr>")

                        End If

                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    Else
                        ' In this branch no functional flag is set, so the box is built from the
                        ' assistive rows and the change rows alone.
                        EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & If(dtGetNursesAssessment.Rows(j)("ASSIST_NONE").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>None</td><td><b></b></td></tr>", "")
                        EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & If(dtGetNursesAssessment.Rows(j)("ASSIST_USE").ToString() = "Y", "<tr><td  style='padding-left: 25px;'>Uses any Assistive Device</td><td>:<b>Yes</b></td></tr>", "")

                        ' With assistive rows present, the equipment header row and those rows are
                        ' printed first. The string is then cleared and rebuilt with the change
                        ' rows, which go into a second nested table in the same box.
                        If EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN <> String.Empty Then
                            EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                            EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                            EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Functional Assessment</td></tr>")
                            EMRFUNCTIONAL = EMRFUNCTIONAL + "<tr><td>Uses any Assistive Equipment</td><td></td></tr>"
                            EntryAssessment.AppendLine("<tr><td><table>" & EMRFUNCTIONAL & EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & "</table></td></tr>")
                            EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = String.Empty

                            EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & If(dtGetNursesAssessment.Rows(j)("NUTRI_SCREEN").ToString() = "Y", "<tr><td  >Changes in Nutritonal Status</td><td>:<b>Yes</b>" & If(dtGetNursesAssessment.Rows(j)("NUTRI_SPECIFY").ToString() <> "", "," & dtGetNursesAssessment.Rows(j)("NUTRI_SPECIFY").ToString(), "") & "</td></tr>", "")
                            EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & If(dtGetNursesAssessment.Rows(j)("FUNCT_SCREEN").ToString() = "Y", "<tr><td  >Changes in Functional Status</td><td>:<b>Yes</b>" & If(dtGetNursesAssessment.Rows(j)("FUNCT_SPECIFY").ToString() <> "", "," & dtGetNursesAssessment.Rows(j)("FUNCT_SPECIFY").ToString(), "") & "</td></tr>", "")
                            If EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN <> String.Empty Then

                                EntryAssessment.AppendLine("<tr><td><table>" & EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & "</table></td  ></tr>")
                            End If
                            iDatapresent = 1

                            EntryAssessment.AppendLine("</table>")
                            EntryAssessment.AppendLine("</div>")
                        Else
                            ' With no assistive rows, the box appears only if a nutritional or
                            ' functional change is flagged. Otherwise the entry gets no Functional
                            ' Assessment box at all.
                            EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & If(dtGetNursesAssessment.Rows(j)("NUTRI_SCREEN").ToString() = "Y", "<tr><td  >Changes in Nutritonal Status</td><td>:<b>Yes</b>" & If(dtGetNursesAssessment.Rows(j)("NUTRI_SPECIFY").ToString() <> "", "," & dtGetNursesAssessment.Rows(j)("NUTRI_SPECIFY").ToString(), "") & "</td></tr>", "")
                            EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN = EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & If(dtGetNursesAssessment.Rows(j)("FUNCT_SCREEN").ToString() = "Y", "<tr><td  >Changes in Functional Status</td><td>:<b>Yes</b>" & If(dtGetNursesAssessment.Rows(j)("FUNCT_SPECIFY").ToString() <> "", "," & dtGetNursesAssessment.Rows(j)("FUNCT_SPECIFY").ToString(), "") & "</td></tr>", "")
                            If EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN <> String.Empty Then
                                EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                                EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                                EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Functional Assessment</td></tr>")
                                EntryAssessment.AppendLine("<tr><td  ><table>" & EMRFUNCTIONALASSESMENTASSIST_EQUIP_SCREEN & "</table></td  ></tr>")

                                iDatapresent = 1
                                EntryAssessment.AppendLine("</table>")
                                EntryAssessment.AppendLine("</div>")
                            End If
                        End If

                    End If
                    ' Pediatric assessment rows are loaded with the same NA_CODE and NA_slno keys.
                    ' The serial number comes from the stored SLNO column rather than a counter,
                    ' so gaps or an unusual order in the data appear as stored.
                    dtPainAssessment = domainVitals.GetNursesFunctionalAssessment(dtGetNursesAssessment.Rows(j)("NA_CODE"), dtGetNursesAssessment.Rows(j)("NA_slno"))
                    EMRPainAssessment = String.Empty
                    For i As Integer = 0 To dtPainAssessment.Rows.Count - 1
                        EMRPainAssessment = EMRPainAssessment & "<tr><td class='TableData' >" & dtPainAssessment.Rows(i)("SLNO").ToString() & " </td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" & dtPainAssessment.Rows(i)("NC_DESC").ToString() & "</td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" & dtPainAssessment.Rows(i)("NF_SCORE").ToString() & "</td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" & dtPainAssessment.Rows(i)("NF_DESC").ToString() & "</td></tr>"
                    Next
                    If EMRPainAssessment <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Assessment-Pediatric</td></tr>")
                        EntryAssessment.AppendLine("<tr><td><div class='DashContent  ' style='margin-top:0px;' ><table class='TableData FS11 TableDataHover' style='width:100%;' >")
                        EntryAssessment.AppendLine("<tr><td class='TableHead' >Sl#</td><td class='TableHead' >Category</td><td class='TableHead' >Score</td><td class='TableHead' >Description </td></tr>")
                        EntryAssessment.AppendLine(EMRPainAssessment & "</table></div></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If

                    Dim Emrpastmedication As String = String.Empty
                    Dim EMRMedicationPrescriptionStr As String = String.Empty
                    ' Current and past medication text is printed as stored without HTML encoding,
                    ' keeping line breaks through pre-wrap.
                    EMRMedicationPrescriptionStr = EMRMedicationPrescriptionStr & If(dtGetNursesAssessment.Rows(j)("MEDICATION").ToString() <> "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & dtGetNursesAssessment.Rows(j)("MEDICATION").ToString() & "</td></tr>", "")
                    Emrpastmedication = Emrpastmedication & If(dtGetNursesAssessment.Rows(j)("NAC_PASTMEDICATION").ToString() <> "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & dtGetNursesAssessment.Rows(j)("NAC_PASTMEDICATION").ToString() & "</td></tr>", "")

                    ' The immunization status adds a row only for Y, N or U. Other values add
                    ' nothing.
                    If dtGetNursesAssessment.Rows(j)("IMMUN_UPTODATE").ToString() = "Y" Then
                        EMRMedicationPrescriptionStr = EMRMedicationPrescriptionStr & "<tr><td  >Immunization Upto Date:<b> Yes</b> </td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("IMMUN_UPTODATE").ToString() = "N" Then
                        EMRMedicationPrescriptionStr = EMRMedicationPrescriptionStr & "<tr><td  >Immunization Upto Date: <b>No</b> </td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("IMMUN_UPTODATE").ToString() = "U" Then
                        EMRMedicationPrescriptionStr = EMRMedicationPrescriptionStr & "<tr><td  >Immunization Upto Date: <b>Unknown</b> </td></tr>"
                    End If

                    ' "Y" prints both the flag and the tetanus date in day-first form. A null
                    ' TETANUS_DATE with "Y" makes CDate throw, which sends control to the Catch.
                    ' "N" prints "Unknown".
                    If dtGetNursesAssessment.Rows(j)("TETANUS").ToString() = "Y" Then
                        EMRMedicationPrescriptionStr = EMRMedicationPrescriptionStr & "<tr><td  >Last Tetanus: <b>Yes</b></td></tr><tr><td  >Tetanus Date :<b>" & CDate(dtGetNursesAssessment.Rows(j)("TETANUS_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</b></td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("TETANUS").ToString() = "N" Then
                        EMRMedicationPrescriptionStr = EMRMedicationPrescriptionStr & "<tr><td  >Last Tetanus:<b>Unknown</b> </td></tr>"
                    End If

                    ' One more "Y" flag column adds a single fixed row to the medicine list.
                    EMRMedicationPrescriptionStr = EMRMedicationPrescriptionStr & If(dtGetNursesAssessment.Rows(j)("VIAGRA").ToString() = "Y", "<tr><td>Viagra use:<b>Yes</b></td><td></td></tr>", "")
                    ' The box appears when either the current or the past medication list has
                    ' content. Both inner tables are written even if one of them is empty.
                    If EMRMedicationPrescriptionStr <> String.Empty Or Emrpastmedication <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")

                        ' The heading text comes from the care-desk setting when it is set and not
                        ' blank after trimming. "Medicine History" is used when the setting is
                        ' blank or the settings object is Nothing.
                        If Not IsNothing(ucapmade) Then
                            If Not String.IsNullOrEmpty(ucapmade.MedHistHead.Trim()) Then
                                EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>" & ucapmade.MedHistHead.Trim() & "</td></tr>")
                            Else
                                EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Medicine History</td></tr>")
                            End If
                        Else
                            EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Medicine History</td></tr>")
                        End If
                        EntryAssessment.AppendLine("<tr><td><table>" & EMRMedicationPrescriptionStr & "</table></td></tr>")

                        ' The past-medication heading is printed only when there is past
                        ' medication and a settings object. The past table itself is written below
                        ' whether or not it is empty.
                        If Not IsNothing(ucapmade) AndAlso Emrpastmedication <> String.Empty Then
                            If Not String.IsNullOrEmpty(ucapmade.PastMedHistHead.Trim()) Then
                                EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>" & ucapmade.PastMedHistHead.Trim() & "</td></tr>")
                            Else

                                EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Past Medicine History</td></tr>")
                            End If
                        End If
                        EntryAssessment.AppendLine("<tr><td><table>" & Emrpastmedication & "</table></td></tr>")

                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If
                    Dim EMRProcedures As String = String.Empty
                    ' Procedures are looked up by NA_slno alone and only when it is not null. Each
                    ' procedure description becomes a numbered row in one nested table.
                    If Not IsDBNull(dtGetNursesAssessment.Rows(j)("NA_slno")) Then
                        Dim dtProc As New DataTable
                        Dim iCounter As Integer = 1
                        dtProc = objpatient.GetNurseProc(dtGetNursesAssessment.Rows(j)("NA_slno"))

                        If Not IsNothing(dtProc) AndAlso dtProc.Rows.Count > 0 Then
                            EMRProcedures = EMRProcedures + "<tr><td colspan='2'>"
                            EMRProcedures = EMRProcedures + "<table style='width:100%' cellspacing='0' cellpadding='5' class='TableData'>"
                            EMRProcedures = EMRProcedures + "<tbody>"
                            For Each drow As DataRow In dtProc.Rows
                                ' Null descriptions are skipped but still advance the counter.
                                ' Descriptions null then "X" print only "2. X".
                                If Not IsDBNull(drow("PDC_DESC")) Then
                                    EMRProcedures = EMRProcedures & "<tr><td style='width:2%'>" & CStr(iCounter) & ".</td><td style='word-wrap:break-word;width:98%;'>" & drow("PDC_DESC") & "</td></tr>"
                                End If
                                iCounter = iCounter + 1
                            Next
                            EMRProcedures = EMRProcedures + "</tbody></table></td></tr>"
                        End If
                    End If

                    If EMRProcedures <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Procedures</td></tr>")
                        EntryAssessment.AppendLine("<tr><td><table style='width:90%;table-layout:fixed;'>" & EMRProcedures & "</table></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If
                    Dim EMRGROWTH_DEVELOPMENT As String = String.Empty

                    ' Each milestone uses code "2" for Met and "3" for Not Met. Any other value,
                    ' including null, leaves the milestone out of the table.
                    If dtGetNursesAssessment.Rows(j)("SOCIAL_SMILE").ToString() = "2" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Social smile (4-8 weeks)</td><td>:Met</td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("SOCIAL_SMILE").ToString() = "3" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Social smile (4-8 weeks)</td><td>:Not Met</td></tr>"
                    End If
                    If dtGetNursesAssessment.Rows(j)("TEETH").ToString() = "2" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Teething start (4-7 months)</td><td>:Met</td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("TEETH").ToString() = "3" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Teething start (4-7 months)</td><td>:Not Met</td></tr>"
                    End If
                    If dtGetNursesAssessment.Rows(j)("SAT").ToString() = "2" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Sat alone unsupported (7-10months)</td><td>:Met</td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("SAT").ToString() = "3" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Sat alone unsupported (7-10months)</td><td>:Not Met</td></tr>"
                    End If
                    If dtGetNursesAssessment.Rows(j)("WALK").ToString() = "2" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Walked alone (12-18 months)</td><td>:Met</td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("WALK").ToString() = "3" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Walked alone (12-18 months)</td><td>:Not Met</td></tr>"
                    End If
                    If dtGetNursesAssessment.Rows(j)("WORDS").ToString() = "2" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Used words (12-18 months)</td><td>:Met</td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("WORDS").ToString() = "3" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Used words (12-18 months)</td><td>:Not Met</td></tr>"
                    End If
                    If dtGetNursesAssessment.Rows(j)("SENTENCE").ToString() = "2" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Used sentences (18-24 months)</td><td>:Met</td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("SENTENCE").ToString() = "3" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Used sentences (18-24 months)</td><td>:Not Met</td></tr>"
                    End If
                    If dtGetNursesAssessment.Rows(j)("TOILET").ToString() = "2" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Toilet training ( 18-24 months)</td><td>:Met</td></tr>"
                    ElseIf dtGetNursesAssessment.Rows(j)("TOILET").ToString() = "3" Then
                        EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & "<tr><td>Toilet training ( 18-24 months)</td><td>:Not Met</td></tr>"
                    End If
                    If EMRGROWTH_DEVELOPMENT <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Growth And Development</td></tr>")
                        ' The milestone table has a bold header row followed by the milestone
                        ' rows. The section is emitted only when at least one milestone is Met or
                        ' Not Met.
                        EntryAssessment.AppendLine("<tr><td><table><tr><td><b>MileStone<b/></td><td><b>Status<b/></td></tr>" & EMRGROWTH_DEVELOPMENT & "</table></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If
                    EMRGROWTH_DEVELOPMENT = String.Empty
                    '--------------------Visit With in 42/75 Hours---------------
                    EMRGROWTH_DEVELOPMENT = EMRGROWTH_DEVELOPMENT & If(dtGetNursesAssessment.Rows(j)("NAC_VisitWithIn42TO75").ToString() = "Y", "<tr><td>Visit Within 42/75 Hours</td><td>:<b>Yes</b></td></tr>", "")
                    If EMRGROWTH_DEVELOPMENT <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W40 FLM10  '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        EntryAssessment.AppendLine("<tr><td><b></b></td><td></td></tr>")
                        EntryAssessment.AppendLine("<tr><td><table>" & EMRGROWTH_DEVELOPMENT & "</table></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If

                    Dim EMRTriageStr As String = ""
                    Dim EMRERStr As String = String.Empty
                    Dim TriageCategory As String = String.Empty
                    Dim RESPIRATION As String
                    Dim TriageDate As Object
                    Dim DateTriage As String

                    TriageDate = dtGetNursesAssessment.Rows(j)("TRIAGE_DATE")
                    DateTriage = dtGetNursesAssessment.Rows(j)("TRIAGE").ToString()

                    ' A non-null triage date is printed in day-first 12-hour form with the
                    ' invariant culture, such as "07/03/... 02:05:09 PM".
                    EMRTriageStr = EMRTriageStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("TRIAGE_DATE")), "<tr><td>Triage Date</td><td>:<b>" & CDate(dtGetNursesAssessment.Rows(j)("TRIAGE_DATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & "</b></td></tr>", "")

                    Dim objSetBL As New CASettingsBLL
                    Dim dtTriage As New DataTable
                    ' The triage name is taken from the triage master table when it has any rows.
                    ' If the master is empty, a fixed mapping of the letter codes is used instead.
                    dtTriage = objSetBL.LoadTriageMaster("")
                    If dtTriage.Rows.Count > 0 Then
                        For Each dRow As DataRow In dtTriage.Rows
                            ' Every master row whose TriageDefault equals the entry's TRIAGE code
                            ' overwrites the category, so with duplicate codes the last matching
                            ' row wins. If no row matches, no category is shown.
                            If dRow("TriageDefault") = dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() Then
                                TriageCategory = dRow("TriageName")
                            End If
                        Next
                    Else
                        If dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "E" Then
                            TriageCategory = "Expectant"
                        ElseIf dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "U" Then
                            TriageCategory = "Urgent"
                        ElseIf dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "L" Then
                            TriageCategory = "Less-urgent"
                        ElseIf dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "N" Then
                            TriageCategory = "Non-urgent"
                        ElseIf dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "I" Then
                            TriageCategory = "Immediate"
                        ElseIf dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "O" Then
                            TriageCategory = "Observation"
                        ElseIf dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "W" Then
                            TriageCategory = "Wait"
                        ElseIf dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "D" Then
                            TriageCategory = "Dismiss"
                        ElseIf dtGetNursesAssessment.Rows(j)("TRIAGE").ToString() = "R" Then
                            TriageCategory = "Resistant"
                        End If
                    End If

                    ' The category row needs both a resolved name and a non-null TRIAGE column.
                    If TriageCategory <> "" Then
                        EMRTriageStr = EMRTriageStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("TRIAGE")), "<tr><td>Triage Category</td><td>:<b>" & TriageCategory & "</b></td></tr>", "")
                    End If

                    RESPIRATION = String.Empty
                    ' Respiration types N, S, L and D map to fixed labels, and "O" shows
                    ' RESP_REMARKS. Other values add nothing.
                    If dtGetNursesAssessment.Rows(j)("RESP_TYPE").ToString() = "N" Then
                        RESPIRATION = "Normal"
                    ElseIf dtGetNursesAssessment.Rows(j)("RESP_TYPE").ToString() = "S" Then
                        RESPIRATION = "Stridor"
                    ElseIf dtGetNursesAssessment.Rows(j)("RESP_TYPE").ToString() = "L" Then
                        RESPIRATION = "Laboured"
                    ElseIf dtGetNursesAssessment.Rows(j)("RESP_TYPE").ToString() = "D" Then
                        RESPIRATION = "Dyspnoea"
                    ElseIf dtGetNursesAssessment.Rows(j)("RESP_TYPE").ToString() = "O" Then
                        RESPIRATION = dtGetNursesAssessment.Rows(j)("RESP_REMARKS").ToString()
                    End If
                    If RESPIRATION <> String.Empty Then
                        EMRTriageStr = EMRTriageStr & "<tr><td>Respiration</td><td>:<b>" & RESPIRATION & "</b></td></tr>"
                    End If
                    ' PEFR is shown with an L/min unit when Val of the column is non-zero.
                    EMRTriageStr = EMRTriageStr & If(Val(dtGetNursesAssessment.Rows(j)("RESP_PEFR").ToString()) <> 0, "<tr><td>PEFR</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("RESP_PEFR") & "</b> L/min</td></tr>", "")

                    ' The ER sub-boxes (respiration, breath sounds, LMP, diabetic care,
                    ' neurological) are collected in EMRERStr as separate divs. All of them are
                    ' later placed inside one "Emergency Registration(ER)" wrapper.
                    If EMRTriageStr <> "" Then
                        EMRERStr = EMRERStr & "<div class='W40 FLM10  '>"
                        EMRERStr = EMRERStr & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        EMRERStr = EMRERStr & "<tr><td class='PrintSubTitle'><b>Respiration</b></td><td></td></tr>"
                        EMRERStr = EMRERStr & "<tr><td><table>" & EMRTriageStr & "</table></td></tr>"
                        EMRERStr = EMRERStr & "</table>"
                        EMRERStr = EMRERStr & "</div>"
                        iDatapresent = 1
                    End If

                    EMRTriageStr = ""
                    ' Breath sounds add a row for the Normal flag and rows for the non-null right
                    ' and left findings, each shown as stored.
                    EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("BREATH_NORMAL").ToString() = "Y", "<tr><td>Normal</td><td>:Yes</td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("BREATH_RIGHT")), "<tr><td>Right</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("BREATH_RIGHT") & "</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("BREATH_LEFT")), "<tr><td>Left</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("BREATH_LEFT") & "</b></td></tr>", "")
                    If EMRTriageStr <> "" Then
                        EMRERStr = EMRERStr & "<div class='W40 FLM10  '>"
                        EMRERStr = EMRERStr & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        EMRERStr = EMRERStr & "<tr><td class='PrintSubTitle'>Breath Sounds</td><td></td></tr>"
                        EMRERStr = EMRERStr & "<tr><td><table>" & EMRTriageStr & "</table></td></tr>"
                        EMRERStr = EMRERStr & "</table>"
                        EMRERStr = EMRERStr & "</div>"
                        iDatapresent = 1
                    End If

                    EMRTriageStr = ""
                    ' LMP details add the date when it is non-null, the pregnancy weeks when Val
                    ' is non-zero, and the remarks when the other flag is "Y".
                    EMRTriageStr = EMRTriageStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("LMP_DATE")), "<tr><td>Date</td><td>:<b>" & CDate(dtGetNursesAssessment.Rows(j)("LMP_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(Val(dtGetNursesAssessment.Rows(j)("LMP_WEEKS").ToString()) <> 0, "<tr><td>Pregnant (Wks)</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("LMP_WEEKS") & "</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("LMP_OTHER").ToString() = "Y", "<tr><td>Other</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("LMP_REMARKS") & "</b></td></tr>", "")
                    If EMRTriageStr <> "" Then
                        EMRERStr = EMRERStr & "<div class='W40 FLM10  '>"
                        EMRERStr = EMRERStr & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        EMRERStr = EMRERStr & "<tr><td class='PrintSubTitle'>LMP Details</td><td></td></tr>"
                        EMRERStr = EMRERStr & "<tr><td><table>" & EMRTriageStr & "</table></td></tr>"
                        EMRERStr = EMRERStr & "</table>"
                        EMRERStr = EMRERStr & "</div>"
                        iDatapresent = 1
                    End If

                    EMRTriageStr = ""
                    ' Each diabetic self-care item is shown when its code has a non-zero Val. The
                    ' matching description column is printed, not the code.
                    EMRTriageStr = EMRTriageStr & If(Val(dtGetNursesAssessment.Rows(j)("BG_CODE").ToString()) <> 0, "<tr><td>BG Meter</td><td style='width:70%;word-wrap: break-word;'>:<b>" & dtGetNursesAssessment.Rows(j)("BG_DESC").ToString() & "</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(Val(dtGetNursesAssessment.Rows(j)("INJ_CODE").ToString()) <> 0, "<tr><td>Inj Device</td><td style='width:70%;word-wrap: break-word;'>:<b>" & dtGetNursesAssessment.Rows(j)("INJ_DESC").ToString() & "</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(Val(dtGetNursesAssessment.Rows(j)("NEE_CODE").ToString()) <> 0, "<tr><td>Needle</td><td style='width:70%;word-wrap: break-word;'>:<b>" & dtGetNursesAssessment.Rows(j)("NEE_DESC").ToString() & "</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(Val(dtGetNursesAssessment.Rows(j)("IN_CODE").ToString()) <> 0, "<tr><td>Infiltrate</td><td style='width:70%;word-wrap: break-word;'>:<b>" & dtGetNursesAssessment.Rows(j)("IN_DESC").ToString() & "</b></td></tr>", "")
                    If EMRTriageStr <> "" Then
                        EMRERStr = EMRERStr & "<div class='W40 FLM10  '>"
                        EMRERStr = EMRERStr & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        EMRERStr = EMRERStr & "<tr><td class='PrintSubTitle'>Diabetic Self Care</td><td></td></tr>"
                        EMRERStr = EMRERStr & "<tr><td><table style='width: 100%;table-layout: fixed;'>" & EMRTriageStr & "</table></td></tr>"
                        EMRERStr = EMRERStr & "</table>"
                        EMRERStr = EMRERStr & "</div>"
                        iDatapresent = 1
                    End If

                    Dim Neuro As String
                    EMRTriageStr = ""
                    ' Responsiveness rows are added for each flag equal to "Y". They come before
                    ' the changes and GCS groups in the neurological box.
                    EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NEURO_ALERT").ToString() = "Y", "<tr><td>Alert</td><td>:<b>Yes</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NEURO_PAIN").ToString() = "Y", "<tr><td>Responds to pain</td><td>:<b>Yes</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NEURO_VOICE").ToString() = "Y", "<tr><td>Responds to voice</td><td>:<b>Yes</b></td></tr>", "")
                    EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NEURO_UNRESPONSE").ToString() = "Y", "<tr><td>Unresponsive</td><td>:<b>Yes</b></td></tr>", "")

                    Neuro = ""
                    ' Neuro is reused as a scratch string. Here it collects the noted changes, and
                    ' the "Changes noted in:" label row is added only if at least one change is
                    ' set.
                    Neuro = Neuro & If(dtGetNursesAssessment.Rows(j)("CHANGE_VISION").ToString() = "Y", "<tr><td>Vision</td><td>:<b>Yes</b></td></tr>", "")
                    Neuro = Neuro & If(dtGetNursesAssessment.Rows(j)("CHANGE_HEARING").ToString() = "Y", "<tr><td>Hearing</td><td>:<b>Yes</b></td></tr>", "")
                    Neuro = Neuro & If(dtGetNursesAssessment.Rows(j)("CHANGE_SPEAKING").ToString() = "Y", "<tr><td>Speaking</td><td>:<b>Yes</b></td></tr>", "")
                    Neuro = Neuro & If(dtGetNursesAssessment.Rows(j)("CHANGE_AMBULATION").ToString() = "Y", "<tr><td>Ambulation</td><td>:<b>Yes</b></td></tr>", "")
                    Neuro = Neuro & If(dtGetNursesAssessment.Rows(j)("CHANGE_OTHER").ToString() = "Y", "<tr><td>Other</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("CHANGE_REMARKS") & "</b></td></tr>", "")
                    If (Neuro.Trim() <> "") Then
                        EMRTriageStr = EMRTriageStr & "<tr><td><b>Changes noted in:</b></td></tr>"
                        EMRTriageStr = EMRTriageStr & Neuro
                    End If

                    Dim GCS As String = ""
                    GCS = String.Empty
                    Neuro = String.Empty
                    ' Eye-opening codes 1 to 4 map to labels, and the row shows the label and the
                    ' code, so "3" prints "To Call - 3". Codes outside 1 to 4 add nothing.
                    If dtGetNursesAssessment.Rows(j)("NAN_EyeOpening").ToString().Trim() = "1" Then
                        Neuro = "None"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_EyeOpening").ToString().Trim() = "2" Then
                        Neuro = "To Pain"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_EyeOpening").ToString().Trim() = "3" Then
                        Neuro = "To Call"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_EyeOpening").ToString().Trim() = "4" Then
                        Neuro = "Spontaneous"
                    End If
                    If Neuro <> "" Then
                        GCS = GCS & If(IsDBNull(dtGetNursesAssessment.Rows(j)("NAN_EyeOpening")), "", "<tr><td>Eye Opening</td><td>:<b>" & Neuro & "</b></td><td><b>-</b></td><td><b>" & dtGetNursesAssessment.Rows(j)("NAN_EyeOpening").ToString().Trim() & "</b></td></tr>")
                    End If

                    Neuro = String.Empty
                    ' Motor response codes 1 to 6 map to labels and print in the same "label -
                    ' code" form.
                    If dtGetNursesAssessment.Rows(j)("NAN_MotorResponse").ToString().Trim() = "1" Then
                        Neuro = "None"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_MotorResponse").ToString().Trim() = "2" Then
                        Neuro = "Deceretrate"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_MotorResponse").ToString().Trim() = "3" Then
                        Neuro = "Decorticate"

                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_MotorResponse").ToString().Trim() = "4" Then
                        Neuro = "Withdrawal To Pain"

                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_MotorResponse").ToString().Trim() = "5" Then
                        Neuro = "Localising Pain"

                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_MotorResponse").ToString().Trim() = "6" Then
                        Neuro = "Obeying"

                    End If
                    If Neuro <> "" Then
                        GCS = GCS & If(IsDBNull(dtGetNursesAssessment.Rows(j)("NAN_MotorResponse")), "", "<tr><td>Motor Response</td><td>:<b>" & Neuro & "</b></td><td><b>-</b></td><td><b>" & dtGetNursesAssessment.Rows(j)("NAN_MotorResponse").ToString().Trim() & "</b></td></tr>")
                    End If

                    Neuro = String.Empty
                    ' Verbal response codes 1 to 5 map to labels in the same form.
                    If dtGetNursesAssessment.Rows(j)("NAN_VerbalResponse").ToString().Trim() = "1" Then
                        Neuro = "None"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_VerbalResponse").ToString().Trim() = "2" Then
                        Neuro = "Incoprehensible Sounds"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_VerbalResponse").ToString().Trim() = "3" Then
                        Neuro = "Inappropriate Words"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_VerbalResponse").ToString().Trim() = "4" Then
                        Neuro = "Withdrawal To Pain"
                    ElseIf dtGetNursesAssessment.Rows(j)("NAN_VerbalResponse").ToString().Trim() = "5" Then
                        Neuro = "Localising Pain"
                    End If
                    If Neuro <> "" Then
                        GCS = GCS & If(IsDBNull(dtGetNursesAssessment.Rows(j)("NAN_VerbalResponse")), "", "<tr><td>Verbal Response</td><td>:<b>" & Neuro & "</b></td><td><b>-</b></td><td><b>" & dtGetNursesAssessment.Rows(j)("NAN_VerbalResponse").ToString().Trim() & "</b></td></tr>")
                    End If

                    ' The total is read from the NEURO_GCS column, not added up from the
                    ' components, and it is shown over 15. For example, 14 prints "14/15", and a
                    ' zero total is hidden.
                    GCS = GCS & If(Val(dtGetNursesAssessment.Rows(j)("NEURO_GCS").ToString()) <> 0, "<tr><td>GCS</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NEURO_GCS") & "/15</b></td></tr>", "")

                    ' The "GCS:" label row is added only when at least one component or the total
                    ' was produced.
                    If GCS <> String.Empty Then
                        EMRTriageStr = EMRTriageStr & "<tr><td><b>GCS:</b></td></tr>"
                        EMRTriageStr = EMRTriageStr & GCS
                    End If

                    If EMRTriageStr <> String.Empty Then
                        EMRERStr = EMRERStr & "<div class='W40 FLM10  '>"
                        EMRERStr = EMRERStr & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        EMRERStr = EMRERStr & "<tr><td class='PrintSubTitle'><b>Neurological Assessment</b></td><td></td></tr>"
                        EMRERStr = EMRERStr & "<tr><td><table>" & EMRTriageStr & "</table></td></tr>"
                        EMRERStr = EMRERStr & "</table>"
                        EMRERStr = EMRERStr & "</div>"
                        iDatapresent = 1
                    End If

                    '------------changes done for CD management on ER registration block----------------
                    If Request("EntryFrom") = "CD" Then
                        If Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAD_AttendDateTime")) Then
                            ' ER timestamps use a 24-hour day-first format, so 14:05 prints
                            ' "07/03/... 14:05", unlike the 12-hour headers above.
                            EMRERStr = EMRERStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAD_AttendDateTime")), "<tr><td>Examined Time</td><td>:<b>" & CDate(dtGetNursesAssessment.Rows(j)("NAD_AttendDateTime")).ToString("dd/MM/yyyy HH:mm", CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        End If

                        If Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAD_INFORMDATE")) Then
                            EMRERStr = EMRERStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAD_INFORMDATE")), "<tr><td>Informed Time</td><td>:<b>" & CDate(dtGetNursesAssessment.Rows(j)("NAD_INFORMDATE")).ToString("dd/MM/yyyy HH:mm", CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        End If

                        Dim objCANewRegBL As New CANewRegistrationBLL
                        Dim dtDocData As New DataTable

                        If Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAC_AttendDocode")) Then
                            ' All doctors are loaded and filtered in memory with DataTable.Select
                            ' on DO_CODE, with the value in quotes. If no doctor matches,
                            ' CopyToDataTable throws, and the whole response becomes the failure
                            ' message from the Catch.
                            dtDocData = objCANewRegBL.GetDoctors("", "CD")
                            dtDocData = dtDocData.Select("DO_CODE='" & dtGetNursesAssessment.Rows(j)("NAC_AttendDocode") & "'").CopyToDataTable
                            If dtDocData.Rows(0)("DOC_NAME") <> "" Then
                            End If

                            If (dtDocData.Rows.Count > 0) Then
                                EMRERStr = EMRERStr & If(Not IsDBNull(dtDocData.Rows(0)("DOC_NAME")), "<tr><td>Doctor</td><td>:<b>" & dtDocData.Rows(0)("DOC_NAME").ToString() & "</b></td></tr>", "")
                            End If
                        End If

                        Dim objNurseBLL As New NurseStationBLL
                        Dim dtTrgNurseDetails As New DataTable
                        Dim dtERRecNurseDetails As New DataTable

                        If Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAC_TRIAGENURSE")) Then
                            ' Triage nurse names are resolved the same way, by filtering the full
                            ' nurse list on NR_SLNO. A code with no matching nurse likewise ends
                            ' in the Catch.
                            dtTrgNurseDetails = objNurseBLL.GetNurses("")
                            dtTrgNurseDetails = dtTrgNurseDetails.Select("NR_SLNO='" & dtGetNursesAssessment.Rows(j)("NAC_TRIAGENURSE") & "'").CopyToDataTable
                            If dtTrgNurseDetails.Rows(0)("NR_NAME") <> "" Then
                            End If

                            If (dtTrgNurseDetails.Rows.Count > 0) Then
                                EMRERStr = EMRERStr & If(Not IsDBNull(dtTrgNurseDetails.Rows(0)("NR_NAME")), "<tr><td>Triage Nurse</td><td>:<b>" & dtTrgNurseDetails.Rows(0)("NR_NAME").ToString() & "</b></td></tr>", "")
                            End If
                        End If

                        If Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAD_TRIAGENURSEDATE")) Then
                            EMRERStr = EMRERStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAD_TRIAGENURSEDATE")), "<tr><td>Time</td><td>:<b>" & CDate(dtGetNursesAssessment.Rows(j)("NAD_TRIAGENURSEDATE")).ToString("dd/MM/yyyy HH:mm", CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        End If

                        If Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAC_ERNURSERECEIVED")) Then
                            ' The receiving ER nurse is resolved with a separate full nurse-list
                            ' load and the same NR_SLNO filter.
                            dtERRecNurseDetails = objNurseBLL.GetNurses("")
                            dtERRecNurseDetails = dtERRecNurseDetails.Select("NR_SLNO='" & dtGetNursesAssessment.Rows(j)("NAC_ERNURSERECEIVED") & "'").CopyToDataTable
                            If dtERRecNurseDetails.Rows(0)("NR_NAME") <> "" Then
                            End If

                            If (dtERRecNurseDetails.Rows.Count > 0) Then
                                EMRERStr = EMRERStr & If(Not IsDBNull(dtERRecNurseDetails.Rows(0)("NR_NAME")), "<tr><td>ER Nurse Received</td><td>:<b>" & dtERRecNurseDetails.Rows(0)("NR_NAME").ToString() & "</b></td></tr>", "")
                            End If
                        End If

                        If Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAD_ERNURSEDATE")) Then
                            EMRERStr = EMRERStr & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAD_ERNURSEDATE")), "<tr><td>Time</td><td>:<b>" & CDate(dtGetNursesAssessment.Rows(j)("NAD_ERNURSEDATE")).ToString("dd/MM/yyyy HH:mm", CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        End If

                        Dim strCDData As String = ""
                        ' FILE_REQUEST is checked for null before comparing, so a null value just
                        ' omits the row.
                        If Not IsDBNull(dtGetNursesAssessment.Rows(j)("FILE_REQUEST")) AndAlso dtGetNursesAssessment.Rows(j)("FILE_REQUEST") = "Y" Then
                            strCDData = strCDData & "<tr><td>File Requested</td><td>:<b>Yes</b></td></tr>"
                        End If
                        strCDData = strCDData & If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("NAC_LOCATION")), "<tr><td>Location</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NAC_LOCATION").ToString() & "</b></td></tr>", "")

                        If strCDData <> "" Then
                            ' The file-request and location rows are placed in their own nested
                            ' table after the other ER rows.
                            EMRERStr = EMRERStr & "<table>" & strCDData & "</table>"
                        End If
                    End If

                    ' The wrapper is added only when at least one ER sub-box or registration row
                    ' was produced.
                    If EMRERStr <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W40 FLM10 '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Emergency Registration(ER)</td></tr>")
                        EntryAssessment.AppendLine("<tr><td><table>" & EMRERStr & "</table></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If
                    EntryAssessment.AppendLine("<div class='clear'/>")

                    EMRTriageStr = String.Empty
                    ' VB's And binds tighter than Or, so this test is true when at least one of
                    ' gravida, abortion, alive or para is neither empty nor "0". The EMRTriageStr
                    ' check always holds, because the string was cleared just before.
                    If EMRTriageStr = String.Empty AndAlso (Not dtGetNursesAssessment.Rows(j)("NAN_GRAVIDA").ToString() = "" And Not dtGetNursesAssessment.Rows(j)("NAN_GRAVIDA").ToString() = "0" Or Not dtGetNursesAssessment.Rows(j)("NAN_ABORTION").ToString() = "" And Not dtGetNursesAssessment.Rows(j)("NAN_ABORTION").ToString() = "0" Or Not dtGetNursesAssessment.Rows(j)("NAC_ALIVE").ToString() = "" And Not dtGetNursesAssessment.Rows(j)("NAC_ALIVE").ToString() = "0" Or Not dtGetNursesAssessment.Rows(j)("NAN_PARA").ToString() = "" And Not dtGetNursesAssessment.Rows(j)("NAN_PARA").ToString() = "0") Then

                        ' The LMP date is printed again in this obstetric box, separately from the
                        ' LMP box inside the ER wrapper.
                        EMRTriageStr = If(Not IsDBNull(dtGetNursesAssessment.Rows(j)("LMP_DATE")), "<tr><td>Date</td><td>:<b>" & CDate(dtGetNursesAssessment.Rows(j)("LMP_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</b></td></tr>", "")

                        ' Para, gravida, abortion and the NAC_ALIVE column each print whenever
                        ' they are non-empty, including a value of "0", once the gate above has
                        ' passed.
                        EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAN_PARA").ToString() <> "", "<tr><td>Para</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NAN_PARA") & "</b></td></tr>", "")
                        EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAN_GRAVIDA").ToString() <> "", "<tr><td>Gravida</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NAN_GRAVIDA") & "</b></td></tr>", "")
                        EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAN_ABORTION").ToString() <> "", "<tr><td>Abortion</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NAN_ABORTION") & "</b></td></tr>", "")
                        EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAC_ALIVE").ToString() <> "", "<tr><td>N/A</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NAC_ALIVE") & "</b></td></tr>", "")
                        If EMRTriageStr <> String.Empty Then
                            EntryAssessment.AppendLine("<div class='W40 FLM10 '>")
                            EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                            EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>LMP Details</td></tr>")
                            EntryAssessment.AppendLine("<tr><td style='padding-top:5px;'><table>" & EMRTriageStr & "</table></td></tr>")
                            EntryAssessment.AppendLine("</table>")
                            EntryAssessment.AppendLine("</div>")
                            iDatapresent = 1
                        End If
                    End If
                    EntryAssessment.AppendLine("<div class='clear'/>")
                    EMRTriageStr = String.Empty

                    EntryAssessment.AppendLine("<div class='clear'/>")
                    EMRTriageStr = String.Empty

                    If EMRTriageStr = String.Empty Then
                        ' Each investigation text (laboratory, radiology, ECG, referral, others)
                        ' is shown as stored when non-empty, with a bold label aligned to the top
                        ' of the row and the text keeping its line breaks.
                        EMRTriageStr = If(dtGetNursesAssessment.Rows(j)("NAC_LAB").ToString() <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>Laboratory</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtGetNursesAssessment.Rows(j)("NAC_LAB") & "</td></tr>", "")
                        EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAC_XRAY").ToString() <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>Radiology</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtGetNursesAssessment.Rows(j)("NAC_XRAY") & "</td></tr>", "")
                        EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAC_ECG").ToString() <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>ECG</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtGetNursesAssessment.Rows(j)("NAC_ECG") & "</td></tr>", "")
                        EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAC_REFERAL").ToString() <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>Refferal</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtGetNursesAssessment.Rows(j)("NAC_REFERAL") & "</td></tr>", "")
                        EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAC_OTHERS").ToString() <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>Others</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtGetNursesAssessment.Rows(j)("NAC_OTHERS") & "</td></tr>", "")
                        If EMRTriageStr <> String.Empty Then
                            EntryAssessment.AppendLine("<div class='W90 FLM10 '>")
                            EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                            EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Investigations</td></tr>")
                            EntryAssessment.AppendLine("<tr><td style='padding-top:5px;'><table>" & EMRTriageStr & "</table></td></tr>")
                            EntryAssessment.AppendLine("</table>")
                            EntryAssessment.AppendLine("</div>")
                            iDatapresent = 1
                        End If
                    End If
                    EntryAssessment.AppendLine("<div class='clear'/>")

                    ' Nursing report rows are loaded by NA_CODE and NA_slno. They are numbered
                    ' from 1 and show the time, note and user columns as stored.
                    dtPainAssessment = domainVitals.GetNursesReport(dtGetNursesAssessment.Rows(j)("NA_CODE"), dtGetNursesAssessment.Rows(j)("NA_slno"))
                    EMRPainAssessment = String.Empty
                    For i As Integer = 0 To dtPainAssessment.Rows.Count - 1
                        EMRPainAssessment = EMRPainAssessment & "<tr><td class='TableData' >" & i + 1 & " </td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + dtPainAssessment.Rows(i)("NRD_DATE").ToString() + "</td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + dtPainAssessment.Rows(i)("NRC_DESC").ToString() + "</td>"
                        EMRPainAssessment = EMRPainAssessment & "<td class='TableData' >" + dtPainAssessment.Rows(i)("USC_NAME").ToString() + "</td>"
                        EMRPainAssessment = EMRPainAssessment & "</tr>"
                    Next
                    If EMRPainAssessment <> String.Empty Then
                        EntryAssessment.AppendLine("<div class='W90 FLM10 '>")
                        EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                        EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Nursing Report</td></tr>")
                        EntryAssessment.AppendLine("<tr><td><div class='DashContent ' style='margin-top:0px;' ><table class='TableData FS11 TableDataHover' style='width:100%;table-layout: fixed'>")
                        EntryAssessment.AppendLine("<tr><td class='TableHead' style='width:5%' >Sl#</td><td class='TableHead' style='width:15%;word-wrap: break-word;' >Time</td><td class='TableHead' style='width:60%;    word-wrap: break-word;' >Nursing Notes</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >User</td></tr>")
                        EntryAssessment.AppendLine(EMRPainAssessment & "</table></div></td></tr>")
                        EntryAssessment.AppendLine("</table>")
                        EntryAssessment.AppendLine("</div>")
                        iDatapresent = 1
                    End If

                    EntryAssessment.AppendLine("<div class='clear'/>")

                    EMRTriageStr = String.Empty
                    If EMRTriageStr = String.Empty Then
                        '-----------extra field follow up information---
                        If (dtGetNursesAssessment.Rows(j)("NAC_LWBS").ToString() = "Y") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td ><div class='SubText'>Left Without Being Seen</div></td></tr>"
                        End If

                        ' A non-empty admission destination starts an Admission group with the
                        ' destination and, when present, the admission time as stored.
                        If (dtGetNursesAssessment.Rows(j)("NAC_ADMISSIONTO").ToString() <> "") Then
                            EMRTriageStr = "<tr><td ><div class='SubText'>Admission</div></td></tr>"
                            EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAC_ADMISSIONTO").ToString() <> "", "<tr><td>Admission To</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NAC_ADMISSIONTO") & "</b></td></tr>", "")
                            EMRTriageStr = EMRTriageStr & If(dtGetNursesAssessment.Rows(j)("NAD_ADMDISTIME").ToString() <> "", "<tr><td>Admission Time</td><td>:<b>" & dtGetNursesAssessment.Rows(j)("NAD_ADMDISTIME") & "</b></td></tr>", "")
                        End If

                        ' Discharge codes map to labels. "Others" is compared as the full word,
                        ' not a single letter, and unknown codes give no destination.
                        If dtGetNursesAssessment.Rows(j)("NAC_DISCHARGETO").ToString() <> "" Then
                            EMRTriageStr = EMRTriageStr + "<tr><td ><div class='SubText'>Discharge</div></td></tr>"
                            Dim DischargeTo As String = String.Empty
                            If dtGetNursesAssessment.Rows(j)("NAC_DISCHARGETO").ToString() = "H" Then
                                DischargeTo = "Home"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_DISCHARGETO").ToString() = "S" Then
                                DischargeTo = "Self"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_DISCHARGETO").ToString() = "O" Then
                                DischargeTo = "Other Hospital"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_DISCHARGETO").ToString() = "R" Then
                                DischargeTo = "Relative"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_DISCHARGETO").ToString() = "A" Then
                                DischargeTo = "Ambulance"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_DISCHARGETO").ToString() = "L" Then
                                DischargeTo = "Left without being seen(LWBS)"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_DISCHARGETO").ToString() = "Others" Then
                                DischargeTo = "Others"
                            Else
                                DischargeTo = String.Empty
                            End If
                            Dim DischargeBy As String = String.Empty
                            ' Discharge-by codes S, R and A map to labels. Other values add
                            ' nothing.
                            If dtGetNursesAssessment.Rows(j)("NAC_ERDISCHARGEBY").ToString() = "S" Then
                                DischargeBy = "Self"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_ERDISCHARGEBY").ToString() = "R" Then
                                DischargeBy = "Relative"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_ERDISCHARGEBY").ToString() = "A" Then
                                DischargeBy = "Ambulance"
                            Else
                                DischargeBy = String.Empty
                            End If
                            If DischargeBy <> String.Empty Then
                                ' When both are known they are joined with a comma, so "H" and "A"
                                ' give "Home, Ambulance". When only the discharge-by value is
                                ' known, it is used alone.
                                DischargeTo = If(DischargeTo <> String.Empty, DischargeTo & ", ", "") & DischargeBy
                            End If

                            If DischargeTo <> String.Empty Then
                                EMRTriageStr = EMRTriageStr & "</tr><td>Discharge To:</td><td><b>" & DischargeTo & "</b></td></tr>"
                            End If
                        End If

                        ' The prescription, sick leave and attested rows each print Yes for "Y"
                        ' and No for "N", and are omitted for any other value.
                        If (dtGetNursesAssessment.Rows(j)("NAC_PRESCRIPTION").ToString() = "Y") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td>Prescription:</td><td><b>Yes</b></td></tr>"
                        ElseIf (dtGetNursesAssessment.Rows(j)("NAC_PRESCRIPTION").ToString() = "N") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td>Prescription:</td><td><b>No</b></td></tr>"
                        End If

                        If (dtGetNursesAssessment.Rows(j)("NAC_SICKLEAVE").ToString() = "Y") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td>Sick Leave:</td><td><b>Yes</b></td></tr>"
                        ElseIf (dtGetNursesAssessment.Rows(j)("NAC_SICKLEAVE").ToString() = "N") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td>Sick Leave:</td><td><b>No</b></td></tr>"
                        End If

                        If (dtGetNursesAssessment.Rows(j)("NAC_ATTESTED").ToString() = "Y") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td>Attested:</td><td><b>Yes</b></td></tr>"
                        ElseIf (dtGetNursesAssessment.Rows(j)("NAC_ATTESTED").ToString() = "N") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td>Attested:</td><td><b>No</b></td></tr>"
                        End If
                        ' The instruction type is looked up only when instructions were given. The
                        ' codes map as H, C, D and W, plus the full word "Others", and unknown
                        ' codes print nothing.
                        If (dtGetNursesAssessment.Rows(j)("NAC_INSTRUCTIONGIVEN").ToString() = "Y") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td>Instruction Given:</td><td><b>Yes</b></td></tr>"
                            Dim instruction As String
                            instruction = String.Empty
                            If dtGetNursesAssessment.Rows(j)("NAC_INSTRUCTIONS").ToString() = "H" Then
                                instruction = "Head Injury"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_INSTRUCTIONS").ToString() = "C" Then
                                instruction = "Cast Care"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_INSTRUCTIONS").ToString() = "D" Then
                                instruction = "Diarrhoea & Vomiting"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_INSTRUCTIONS").ToString() = "W" Then
                                instruction = "Wound Care/ Sutures"
                            ElseIf dtGetNursesAssessment.Rows(j)("NAC_INSTRUCTIONS").ToString() = "Others" Then
                                instruction = "Others"
                            Else
                                instruction = String.Empty
                            End If


                            If instruction <> String.Empty Then
                                EMRTriageStr = EMRTriageStr & "</tr><td>Instructions:</td><td><b>" & instruction & "</b></td></tr>"
                            End If

                        ElseIf (dtGetNursesAssessment.Rows(j)("NAC_INSTRUCTIONGIVEN").ToString() = "N") Then
                            EMRTriageStr = EMRTriageStr + "<tr><td>Instruction Given:</td><td><b>No</b></td></tr>"
                        End If

                        ' The admission and discharge box appears when any of the follow-up rows
                        ' above were produced.
                        If EMRTriageStr <> String.Empty Then
                            EntryAssessment.AppendLine("<div class='W40 FLM10 '>")
                            EntryAssessment.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                            EntryAssessment.AppendLine("<tr><td class='PrintSubTitle'>Admission/ Discharge Details</td></tr>")
                            EntryAssessment.AppendLine("<tr><td style='padding-top:5px;'><table>" & EMRTriageStr & "</table></td></tr>")
                            EntryAssessment.AppendLine("</table>")
                            EntryAssessment.AppendLine("</div>")
                            iDatapresent = 1
                        End If
                    End If

                    ' An entry whose sections all came out empty is dropped completely, including
                    ' its date and author header. Any entry with content marks the whole result as
                    ' non-empty.
                    If iDatapresent = 1 Then
                        StrNursesAssessment.Append(Assessment.ToString() + EntryAssessment.ToString())
                        iAnyPresent = 1
                    End If
                Next
                ' Restores the overall content flag, so allergies or any earlier entry keep the
                ' final "no data" replacement from happening.
                iDatapresent = iAnyPresent
                EMRStr = String.Empty

                'Medication and infusion details for the ER registration screen
                Dim dtOpConsult As New OpConsultDto
                Dim OpConsultBll As New OpConsultBLL()
                ' The consultation is looked up from the VisitNo, pt_no and DoCode query values
                ' with a fixed "N" flag. Its OpnKey drives both ER tables below.
                dtOpConsult = OpConsultBll.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")

                Dim EntryTime As DateTime
                Dim DoctorName As String = ""
                ' The medication header prints EntryTime and DoctorName as they stand after this
                ' call, in the same 12-hour invariant format as the entry headers.
                EMRStr = GetERMedicationsTable(dtOpConsult.OpnKey, EntryTime, DoctorName)
                ' The ER medication and infusion blocks do not set iDatapresent. If nothing else
                ' had content, they are cleared along with everything else before output.
                If EMRStr <> String.Empty Then
                    Dim strerMedication As New StringBuilder()
                    strerMedication.AppendLine("<div style='clear:both;'><h3 class='SubText'>" & EntryTime.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & "<label> By:" + DoctorName + " </label></h3></div>")
                    strerMedication.AppendLine("<div class='W90 FLM10  '>")
                    strerMedication.AppendLine("<div class='PrintSubTitle'>Emergency Medicine Given</div>")
                    strerMedication.AppendLine("<div class='clear'></div><div class='SubText'>Medication Details</div>")
                    strerMedication.AppendLine(EMRStr)
                    strerMedication.AppendLine("</div>")
                    StrNursesAssessment.Append(strerMedication.ToString())
                End If
                EMRStr = ""
                ' The infusion table is requested for the same consultation key with no time and
                ' an empty name. It is placed under its own sub-heading only when non-empty.
                EMRStr = GetERInfusionTable(dtOpConsult.OpnKey, Nothing, "")
                If EMRStr <> String.Empty Then
                    StrNursesAssessment.AppendLine("<div style='clear:both;'/><div class='W90 FLM10  '>")
                    StrNursesAssessment.AppendLine("<div class='SubText'>ER Infusion Details</div>")
                    StrNursesAssessment.AppendLine(EMRStr)
                    StrNursesAssessment.AppendLine("</div>")
                End If

            Else
                '-------------------------------------------------------------'
                StrNursesAssessment.AppendLine("<div class='DashContent' ID='divChart' style='width:auto;'>")
            End If
            StrNursesAssessment.AppendLine("<br /><br /><br />")
            ' The extra closing div is appended only when the entry loop ran at least once. It is
            ' not added when the date failed to parse.
            If bCheck Then StrNursesAssessment.AppendLine("</div>")
            ' If no tracked section had content, everything built so far is discarded, including
            ' the dynamic-form panel, next of kin, immunizations and ER tables, and only the "no
            ' data" message is written.
            If iDatapresent = 0 Then
                StrNursesAssessment.Clear()
                StrNursesAssessment.AppendLine("<div id='divNoData'>There is no Nurses Assessment available.</div>")
            End If
            Response.Write(StrNursesAssessment.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction
            ' The log entry records the method name found through reflection, the exception
            ' message and the raw request URL, together with the exception object.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Nothing from the builder is written on failure. The client receives only this fixed
            ' text, unless an early exit had already written output.
            Response.Write("Failed to load EMR_NursesAssessment .")
        End Try

    End Sub

#End Region

End Class
