Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.Services.Protocols


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR ER Discharge Summary"
    Private Sub EMR_ERDischargeSummary(ByVal sPatientNo As String, ByVal sDoctor As String, ByVal visitno As String)
        Dim oDbFunctions As New ClassDbFunctions
        Dim othergenfun As New GenFunction
        Dim dt As New DataTable
        Dim oDiagnosisBll As Cylaza.Mediware.CAS.Domain.DiagnosisBLL
        Dim diagdt As DataTable
        Dim lucount As Integer = 0
        Dim oNurseDt As DataTable
        Dim csb As New StringBuilder
        Dim csl As New StringBuilder
        Dim oSettings As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim oHsettings As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim UserProf As String = ""
        ' Defaults to the time the method starts. It keeps this value whenever there is no
        ' nurse-note row or its ENT_DATE is null, and it is the time passed on to LoadArrivalDate.
        Dim currenttimetouse As DateTime = DateTime.Now
        Dim onsschartingbll As New Cylaza.Mediware.CAS.Domain.DynBLL
        Dim edt As New DataTable
        Dim sData As String = String.Empty
        Dim dtNDDisSum As New Data.DataTable
        Dim ERDischargeSummarygBLL As New Cylaza.Mediware.CAS.Domain.CareDeskBLL
        ' Stays 0 when no ER assessment nurse note exists or its NA_SLNO is null, and this 0 is
        ' then passed to LoadArrivalDate.
        Dim NurseNotesSlno As Integer = 0
        Dim dtarrivaldate As System.Data.DataTable
        Dim sb As New StringBuilder
        Dim arrivaldate As String
        Dim discharge As New StringBuilder
        Try
            oHsettings = oSettings.GetHospitalSettings
            ' Only the first row of this table is ever read below, so extra rows are ignored. The
            ' hospital code comes from the session, not from the method arguments.
            dtNDDisSum = ERDischargeSummarygBLL.loadERDischargeSummary(sDoctor, sPatientNo, visitno, Session("HoCode"))
            ' With no summary row, none of the later queries run and only the "no summary" message
            ' is written.
            If dtNDDisSum.Rows.Count > 0 Then
                ' Only the first nurse-note row of type ERASSESSMENT is read, for its serial
                ' number and entry date.
                oNurseDt = ERDischargeSummarygBLL.GetNurseNotes(sPatientNo, visitno, "ERASSESSMENT")
                If oNurseDt.Rows.Count > 0 Then
                    If Not IsDBNull(oNurseDt.Rows(0)("NA_SLNO")) Then
                        NurseNotesSlno = oNurseDt.Rows(0)("NA_SLNO")
                    End If
                    If Not IsDBNull(oNurseDt.Rows(0)("ENT_DATE")) Then
                        ' The entry date is turned into text in a fixed day/month/year 24-hour
                        ' pattern, and the same pattern is handed to ConvertToDate together with
                        ' currenttimetouse, so both calls must keep matching format strings.
                        arrivaldate = othergenfun.GetDateString(oNurseDt.Rows(0)("ENT_DATE"), "dd/MM/yyyy HH:mm:ss")
                        othergenfun.ConvertToDate(arrivaldate, currenttimetouse, "dd/MM/yyyy HH:mm:ss")
                    End If
                End If
                ' The patient number and doctor code here come from the query string ("pt_no",
                ' "DoCode"), while the visit number is the method argument.
                dtarrivaldate = ERDischargeSummarygBLL.LoadArrivalDate(currenttimetouse, NurseNotesSlno, UserProf, Request("pt_no"), Request("DoCode"), visitno, "ERASSESSMENT")

                ' Three cases share one heading shape. If the arrival row has NAD_ARRIVALTIME,
                ' that time is shown. If the row exists but the time is null, or no row comes
                ' back, the heading falls back to the encoded "visitdate" query value followed by
                ' the server's current clock time. In every case the discharge time is added only
                ' when ODC_DISDATE is not null, and the h3 is always closed.
                If dtarrivaldate IsNot Nothing AndAlso dtarrivaldate.Rows.Count > 0 Then
                    Dim DateAdmissionrow As DataRow = dtarrivaldate.Rows(0)
                    If Not IsDBNull(DateAdmissionrow("NAD_ARRIVALTIME")) Then
                        ' The arrival time goes through GetDateString with the same day/month/year
                        ' 24-hour pattern used for the other dates on this page.
                        sb.AppendLine("<h3 class='SubText' > ER Arrival Date and Time " & othergenfun.GetDateString(DateAdmissionrow("NAD_ARRIVALTIME"), "dd/MM/yyyy HH:mm:ss"))
                        If Not IsDBNull(dtNDDisSum.Rows(0)("ODC_DISDATE")) = True Then
                            ' InvariantCulture fixes the separators and digits, so a discharge at
                            ' 2:05:09 pm always prints its time part as 14:05:09, whatever the
                            ' server culture.
                            sb.AppendLine("&nbsp;&nbsp;&nbsp; Discharge Date and Time " & CType(dtNDDisSum.Rows(0)("ODC_DISDATE"), Date).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        sb.AppendLine("</h3>")
                    Else
                        ' Example: with visitdate given and the server clock at 09:30:00, the
                        ' heading shows the encoded visitdate, a space, then 09:30:00. The time
                        ' part is therefore the time of this request, not of arrival.
                        sb.AppendLine("<h3 class='SubText' > ER Arrival Date and Time " & Server.HtmlEncode(Request("visitdate")) & " " & System.DateTime.Now.ToString("HH:mm:ss"))
                        'Discharge
                        If Not IsDBNull(dtNDDisSum.Rows(0)("ODC_DISDATE")) = True Then
                            sb.AppendLine("&nbsp;&nbsp;&nbsp; Discharge Date and Time " & CType(dtNDDisSum.Rows(0)("ODC_DISDATE"), Date).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
                        End If
                        sb.AppendLine("</h3>")

                    End If
                Else
                    sb.AppendLine("<h3 class='SubText' > ER Arrival Date and Time " & Server.HtmlEncode(Request("visitdate")) & " " & System.DateTime.Now.ToString("HH:mm:ss"))
                    'Discharge
                    If Not IsDBNull(dtNDDisSum.Rows(0)("ODC_DISDATE")) = True Then
                        sb.AppendLine("&nbsp;&nbsp;&nbsp; Discharge Date and Time " & CType(dtNDDisSum.Rows(0)("ODC_DISDATE"), Date).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
                    End If
                    sb.AppendLine("</h3>")
                End If

                ' Everything after the heading goes into one bordered div holding one full-width
                ' table. Each section below adds rows to that table, and both are closed near the
                ' end.
                sb.AppendLine("<div class='clear'></div>")
                sb.AppendLine("<div class='FLM10 LGBorder LGShadow' style='    width: 97.5%;'>")

                sb.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                ' IIf is an ordinary function, so both branches are built before the test. This
                ' works because Convert.ToString returns an empty string for DBNull. Only DBNull
                ' hides the section: an empty but non-null value still produces the heading and an
                ' empty row.
                sData = IIf(IsDBNull(dtNDDisSum.Rows(0)("ODC_ADMISSIONREASON")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(Convert.ToString(dtNDDisSum.Rows(0)("ODC_ADMISSIONREASON"))) & "</td></tr>")
                If sData <> String.Empty Then
                    sb.AppendLine("<tr><td  style='text-transform: capitalize !important;'><span  class='SubText'>Reason for Admission</span></td></tr>")
                    sb.AppendLine(sData)
                End If
                ' sData is reused by every section, so it is reset before each new block. Without
                ' the reset, the previous section's rows would be written again.
                sData = String.Empty
                sData = IIf(IsDBNull(dtNDDisSum.Rows(0)("ODC_COMORBID")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(Convert.ToString(dtNDDisSum.Rows(0)("ODC_COMORBID"))) & "</td></tr>")
                If sData <> String.Empty Then
                    sb.AppendLine("<tr><td  style='text-transform: capitalize !important;'><span  class='SubText'>Co- morbid (s)</span></td></tr>")
                    sb.AppendLine(sData)
                End If
                Dim strdiag As String = String.Empty

                Dim oPres As New Cylaza.Mediware.CAS.Domain.PrescriptionBLL
                Dim oDoctorBLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL
                Dim iOpnNum As Integer = 0
                Dim OpnKeyDt As DataTable
                ' The operation key is looked up with a doctor code, patient number and visit
                ' number taken from the query string ("DoCode", "ptno", "visitno") rather than
                ' from the method arguments.
                OpnKeyDt = oDoctorBLL.GetOpnKey(Request("DoCode"), Request("ptno"), Request("visitno"), Session("HoCode"))
                If OpnKeyDt.Rows.Count > 0 Then
                    If Not IsDBNull(OpnKeyDt.Rows(0)("OPN_KEY")) Then
                        ' Val reads the leading number from the text, so "42x" gives 42 and text
                        ' with no leading digits gives 0. A key of 0 means no infusions or
                        ' medications are loaded below.
                        iOpnNum = Val(OpnKeyDt.Rows(0)("OPN_KEY"))
                    End If
                End If


                oDiagnosisBll = New Cylaza.Mediware.CAS.Domain.DiagnosisBLL
                Dim bSecondaryDiagnosisExists As Boolean = False
                ' The diagnoses are loaded even when iOpnNum is still 0, and the key is passed as
                ' is.
                diagdt = oDiagnosisBll.LoadDiagnosis(sPatientNo, iOpnNum, "", "")
                If diagdt.Rows.Count > 0 Then
                    Dim iDiagRow As Integer = 1

                    ' Sorting by ICD_LEVEL ascending puts level 1 rows before level 2 rows. Every
                    ' level 1 row gets its own "Principal Diagnosis" heading, while the flag makes
                    ' the "Secondary Diagnosis" heading appear once, before the first level 2 row.
                    ' Example: levels 2, 1, 2 become 1, 2, 2 and render Principal, row, Secondary,
                    ' row, row. Rows of any other level get no heading.
                    For Each ly As DataRow In diagdt.Select("", "ICD_LEVEL")

                        If ly("ICD_LEVEL") = 2 And bSecondaryDiagnosisExists = False Then
                            bSecondaryDiagnosisExists = True
                            strdiag += "<div class='SubText'> Secondary Diagnosis </div><br />"
                        ElseIf ly("ICD_LEVEL") = 1 Then
                            strdiag += "<div class='SubText'> Principal Diagnosis </div><br />"
                        End If

                        strdiag += "<article>"
                        ' Only rows whose ICD_TYPE is 1 get the opening bold tag and marker text
                        ' before the code.
                        If ly("ICD_TYPE") = 1 Then
                            strdiag += "<b>? "
                        End If

                        Dim AmdHisDiagDesc As String = ""

                        strdiag = strdiag & ly("ICD_CODE") & "</b> - " & ly("ICD_DESC") & AmdHisDiagDesc & " </article>"
                    Next

                    ' The whole diagnosis list goes into a single cell of the outer table, and its
                    ' headings come from the div elements built above.
                    sb.AppendLine("<tr><td>")
                    sb.AppendLine(strdiag)
                    sb.AppendLine("</td></tr>")
                End If
                sData = String.Empty
                ' Findings follow the same rule as the other free-text sections: the section is
                ' hidden only when the value is DBNull.
                sData = IIf(IsDBNull(dtNDDisSum.Rows(0)("ODC_FINDINGS")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(Convert.ToString(dtNDDisSum.Rows(0)("ODC_FINDINGS"))) & "</td></tr>")
                If sData <> String.Empty Then
                    sb.AppendLine("<tr><td  style='text-transform: capitalize !important;'><span class='SubText'>Significant Findings (Significant History & Physical Exam and Investigation Results)</span> </td></tr>")
                    sb.AppendLine(sData)
                End If
                Dim Infusions As DataTable
                Dim Medications As DataTable
                sData = String.Empty
                ' Both tables start empty, so the Rows.Count checks below still work when iOpnNum
                ' is 0 and no query is made.
                Infusions = New DataTable
                Medications = New DataTable
                If iOpnNum > 0 Then
                    Infusions = oPres.LoadERInfusions(iOpnNum)
                    Medications = oPres.LoadERMedications(iOpnNum)
                End If
                ' The shared "Summary of procedure and Treatment" heading is written once if
                ' either list has rows, and not at all if both are empty.
                If Infusions.Rows.Count > 0 Or Medications.Rows.Count > 0 Then
                    sb.AppendLine("<tr><td style='text-transform: capitalize !important;'><span class='SubText'>Summary of procedure and Treatment</span></td></tr>")
                End If

                'Infusion
                If Infusions.Rows.Count > 0 Then
                    ' The header has ten columns. Each data row below must append exactly ten
                    ' cells in the same order, using a non-breaking-space cell when a value is
                    ' null, or the columns shift.
                    sData = " <tr>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>Date</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>Time</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>Fluid Type</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>INF. Time</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>Additives</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>Doctor</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>Start Time</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>End Time</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>Given by</th>"
                    sData = sData & "<th style='text-align: left;' class='TableHead'>Reviewed By</th>"
                    sData = sData & "</tr>"
                    ' Rows are written in the order LoadERInfusions returns them; no sorting is
                    ' done here.
                    For Each drInfusion As DataRow In Infusions.Rows
                        sData = sData & "<tr>"

                        If Not IsDBNull(drInfusion.Item("OrderDate")) Then
                            sData = sData & "<td style='text-align: left;'>" & drInfusion("OrderDate").ToString & "</td>"
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If
                        If Not IsDBNull(drInfusion.Item("OrderTime")) Then
                            sData = sData & "<td style='text-align: left;'>" & drInfusion("OrderTime").ToString & "</td>"
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If
                        If Not IsDBNull(drInfusion.Item("FluidName")) Then
                            sData = sData & "<td style='text-align: left;'>" & Server.HtmlEncode(drInfusion("FluidName").ToString) & "</td>"
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If
                        If Not IsDBNull(drInfusion.Item("InfTime")) Then
                            sData = sData & "<td style='text-align: left;'>" & Server.HtmlEncode(drInfusion("InfTime").ToString) & "</td>"
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If
                        If Not IsDBNull(drInfusion.Item("Additives")) Then
                            sData = sData & "<td style='text-align: left;'>" & Server.HtmlEncode(drInfusion("Additives").ToString) & "</td>"
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If
                        If Not IsDBNull(drInfusion.Item("OrderedDRName")) Then
                            sData = sData & "<td style='text-align: left;'>" & drInfusion("OrderedDRName").ToString & "</td>"
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If
                        If Not IsDBNull(drInfusion.Item("StartTime")) Then
                            sData = sData & "<td style='text-align: left;'>" & drInfusion("StartTime").ToString & "</td>"
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If
                        If Not IsDBNull(drInfusion.Item("EndTime")) Then
                            sData = sData & "<td style='text-align: left;'>" & drInfusion("EndTime").ToString & "</td>"
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If

                        ' A new lookup object is made for each row, and each row may issue up to
                        ' two user queries, one for GivenBy and one for CheckedBy. A list of n
                        ' rows can therefore cost up to 2n queries.
                        Dim oBLL As New UserProfileBLL
                        Dim oDt As New DataTable
                        If Not IsDBNull(drInfusion.Item("GivenBy")) Then
                            ' The user code is trimmed and its single quotes are doubled so that
                            ' it stays inside the quoted literal of the filter text. If no user
                            ' matches, the cell is left blank rather than showing the code.
                            oDt = oBLL.GetDatatable("A.US_CODE = '" & drInfusion.Item("GivenBy").Trim().Replace("'", "''") & "'")
                            If oDt.Rows.Count > 0 Then
                                sData = sData & "<td style='text-align: left;'>" & oDt.Rows(0).Item("UserName").ToString & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If
                        ' CheckedBy fills the "Reviewed By" column, which follows "Given by" in
                        ' the header.
                        If Not IsDBNull(drInfusion.Item("CheckedBy")) Then
                            oDt = oBLL.GetDatatable("A.US_CODE = '" & drInfusion.Item("CheckedBy").Trim().Replace("'", "''") & "'")
                            If oDt.Rows.Count > 0 Then
                                sData = sData & "<td style='text-align: left;'>" & oDt.Rows(0).Item("UserName").ToString & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                        Else
                            sData = sData & "<td>" & "&nbsp;" & "</td>"
                        End If

                        sData = sData & "</tr>"
                    Next
                    ' The infusion table is nested inside a cell of the outer table, in its own
                    ' bordered div.
                    sb.AppendLine("<tr><td><div class='FLM10 LGBorder LGShadow' style='    width: 97.5%;'>")
                    sb.AppendLine("<span class='SubText' style='text-transform: capitalize !important;'>Infusion Details</span>")
                    sb.AppendLine("<table style='width:100%;'>" & sData)
                    sb.AppendLine("</table>")
                    sb.AppendLine("</div></td></tr>")
                End If

                ' Clears the infusion rows so that the medication block starts from an empty
                ' string.
                sData = String.Empty

                'Medication
                If iOpnNum > 0 Then
                    csb.Clear()
                    If Medications.Rows.Count > 0 Then
                        ' This grid has nine columns, and each medication row must add nine cells
                        ' in header order.
                        sData = " <tr>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Time ordered</th>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Medication</th>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Dose</th>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Unit</th>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Route</th>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Ordered by</th>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Time given</th>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Given by</th>"
                        sData = sData & "<th style='text-align: left;' class='TableHead'>Reviewed by</th>"
                        sData = sData & "</tr>"
                        ' Rows are written in the order LoadERMedications returns them.
                        For Each drMedication As DataRow In Medications.Rows
                            sData = sData & "<tr>"

                            If Not IsDBNull(drMedication.Item("EditTime")) Then
                                ' The "Time ordered" column shows EditTime, formatted with
                                ' InvariantCulture in the fixed day/month/year 24-hour pattern.
                                sData = sData & "<td style='text-align: left;'>" & CType(drMedication.Item("EditTime"), Date).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If

                            If Not IsDBNull(drMedication.Item("FullMedicineName")) Then
                                ' ProperCase capitalises the first letter of each word and lowers
                                ' the rest, so "PARACETAMOL TABLET" shows as "Paracetamol Tablet".
                                sData = sData & "<td style='text-align: left;'>" & StrConv(drMedication.Item("FullMedicineName").ToString, VbStrConv.ProperCase) & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                            If Not IsDBNull(drMedication.Item("Dosage")) Then
                                sData = sData & "<td style='text-align: left;'>" & drMedication.Item("Dosage").ToString & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                            If Not IsDBNull(drMedication.Item("UOM")) Then
                                sData = sData & "<td style='text-align: left;'>" & drMedication.Item("UOM").ToString & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                            If Not IsDBNull(drMedication.Item("Route")) Then
                                sData = sData & "<td style='text-align: left;'>" & drMedication.Item("Route").ToString & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                            If Not IsDBNull(drMedication.Item("OrderedDoc")) Then
                                sData = sData & "<td style='text-align: left;'>" & StrConv(drMedication.Item("OrderedDoc").ToString, VbStrConv.ProperCase) & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                            If Not IsDBNull(drMedication.Item("GivenTime")) Then
                                ' GivenTime is joined without a format string, so a date value
                                ' becomes text through the current culture. Its format can
                                ' therefore differ from the EditTime column.
                                sData = sData & "<td style='text-align: left;'>" & drMedication.Item("GivenTime") & "</td>"
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If

                            Dim oBLL As New UserProfileBLL
                            Dim oDt As New DataTable
                            ' This uses the same lookup as the infusion rows, GivenBy then
                            ' CheckedBy, matching the "Given by" and "Reviewed by" headers.
                            If Not IsDBNull(drMedication.Item("GivenBy")) Then
                                oDt = oBLL.GetDatatable("A.US_CODE = '" & drMedication.Item("GivenBy").Trim().Replace("'", "''") & "'")
                                If oDt.Rows.Count > 0 Then
                                    sData = sData & "<td style='text-align: left;'>" & oDt.Rows(0).Item("UserName").ToString & "</td>"
                                Else
                                    sData = sData & "<td>" & "&nbsp;" & "</td>"
                                End If
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                            If Not IsDBNull(drMedication.Item("CheckedBy")) Then
                                oDt = oBLL.GetDatatable("A.US_CODE = '" & drMedication.Item("CheckedBy").Trim().Replace("'", "''") & "'")
                                If oDt.Rows.Count > 0 Then
                                    sData = sData & "<td style='text-align: left;'>" & oDt.Rows(0).Item("UserName").ToString & "</td>"
                                Else
                                    sData = sData & "<td>" & "&nbsp;" & "</td>"
                                End If
                            Else
                                sData = sData & "<td>" & "&nbsp;" & "</td>"
                            End If
                            sData = sData & "</tr>"
                        Next
                        sb.AppendLine("<tr><td><div class='FLM10 LGBorder LGShadow' style='    width: 97.5%;'>")
                        sb.AppendLine("<span class='SubText' style='text-transform: capitalize !important;'>Medication Details</span>")
                        sb.AppendLine("<table style='width:100%;' >" & sData)
                        sb.AppendLine("</table>")
                        sb.AppendLine("</div></td></tr>")
                    End If
                End If

                sData = String.Empty

                ' Condition on discharge uses the same rule as the earlier free-text sections: it
                ' is hidden only when the value is DBNull.
                sData = IIf(IsDBNull(dtNDDisSum.Rows(0)("ODC_DISCHARGECONDITION")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(Convert.ToString(dtNDDisSum.Rows(0)("ODC_DISCHARGECONDITION"))) & "</td></tr>")
                If sData <> String.Empty Then
                    sb.AppendLine("<tr><td style='text-transform: capitalize !important;'><span class='SubText'> Condition on Discharge</span></td></tr>")
                    sb.AppendLine(sData)
                End If
                sData = String.Empty

                'follow-up appt required:
                Dim stcc As String = String.Empty
                ' The flag maps "Y" to Yes and "N" to No. Any other value, including null, a
                ' lower-case letter or extra spaces, gives NA. stcc is therefore never empty, so
                ' the row below is always written. The three instruction flags that follow use the
                ' same mapping.
                If Not IsDBNull(dtNDDisSum.Rows(0)("ODC_FOLLOWUPAPPREQ")) AndAlso dtNDDisSum.Rows(0)("ODC_FOLLOWUPAPPREQ").ToString = "Y" Then
                    stcc = "Yes"
                ElseIf Not IsDBNull(dtNDDisSum.Rows(0)("ODC_FOLLOWUPAPPREQ")) AndAlso dtNDDisSum.Rows(0)("ODC_FOLLOWUPAPPREQ").ToString = "N" Then
                    stcc = "No"
                Else
                    stcc = "NA"
                End If
                If stcc <> String.Empty Then
                    sData = sData & "<tr><td><b>Follow-up appointment required : </b></td><td><b>" & stcc & "</b></td></tr>"
                End If
                ' This heading row spans both columns of the small two-column table being built in
                ' sData.
                sData = sData & "<tr><td colspan='2'  style='text-transform: capitalize !important;'><span class='SubText'>Discharge Instructions</span></td></tr>"

                'Instructions on medication  
                stcc = String.Empty
                ' Only the exact strings "Y" and "N" are recognised, because the comparison is
                ' case-sensitive.
                If Not IsDBNull(dtNDDisSum.Rows(0)("ODC_MEDICATIONINSTRUCTION")) AndAlso dtNDDisSum.Rows(0)("ODC_MEDICATIONINSTRUCTION").ToString = "Y" Then
                    stcc = "Yes"
                ElseIf Not IsDBNull(dtNDDisSum.Rows(0)("ODC_MEDICATIONINSTRUCTION")) AndAlso dtNDDisSum.Rows(0)("ODC_MEDICATIONINSTRUCTION").ToString = "N" Then
                    stcc = "No"
                Else
                    stcc = "NA"
                End If
                If stcc <> String.Empty Then
                    sData = sData & "<tr><td>Instructions on medication  </td><td><b>" & stcc & "</b></td></tr>"
                End If

                'Instruction on Diet  
                stcc = String.Empty
                If Not IsDBNull(dtNDDisSum.Rows(0)("ODC_DIETINSTRUCTION")) AndAlso dtNDDisSum.Rows(0)("ODC_DIETINSTRUCTION").ToString = "Y" Then
                    stcc = "Yes"
                ElseIf Not IsDBNull(dtNDDisSum.Rows(0)("ODC_DIETINSTRUCTION")) AndAlso dtNDDisSum.Rows(0)("ODC_DIETINSTRUCTION").ToString = "N" Then
                    stcc = "No"
                Else
                    stcc = "NA"
                End If
                If stcc <> String.Empty Then
                    sData = sData & "<tr><td>Instruction on Diet  </td><td><b>" & stcc & "</b></td></tr>"
                End If

                'Home care instructions given  
                stcc = String.Empty
                If Not IsDBNull(dtNDDisSum.Rows(0)("ODC_HOMECAREINSTRUCTION")) AndAlso dtNDDisSum.Rows(0)("ODC_HOMECAREINSTRUCTION").ToString = "Y" Then
                    stcc = "Yes"
                ElseIf Not IsDBNull(dtNDDisSum.Rows(0)("ODC_HOMECAREINSTRUCTION")) AndAlso dtNDDisSum.Rows(0)("ODC_HOMECAREINSTRUCTION").ToString = "N" Then
                    stcc = "No"
                Else
                    stcc = "NA"
                End If
                If stcc <> String.Empty Then
                    sData = sData & "<tr><td>Home care instructions given  </td><td><b>" & stcc & "</b></td></tr>"
                End If

                'Mode of Transportation  
                stcc = String.Empty
                ' Only "1" and "4" have names here. Every other value, null included, shows
                ' "Others".
                If Not IsDBNull(dtNDDisSum.Rows(0)("ODC_TRANSPORTATIONMODE")) AndAlso dtNDDisSum.Rows(0)("ODC_TRANSPORTATIONMODE").ToString = "1" Then
                    stcc = "Own Transport"
                ElseIf Not IsDBNull(dtNDDisSum.Rows(0)("ODC_TRANSPORTATIONMODE")) AndAlso dtNDDisSum.Rows(0)("ODC_TRANSPORTATIONMODE").ToString = "4" Then
                    stcc = "Ambulance"
                Else
                    stcc = "Others"
                End If
                If stcc <> String.Empty Then
                    sData = sData & "<tr><td>Mode of Transportation  </td><td><b>" & stcc & "</b></td></tr>"
                    ' The free-text row for other transport is added whenever that column is not
                    ' null, even when the mode resolved to one of the named values.
                    sData = sData & IIf(IsDBNull(dtNDDisSum.Rows(0)("ODC_Transportationothdesc")), "", "<tr><td></td><td><b>Others:" & Server.HtmlEncode(Convert.ToString(dtNDDisSum.Rows(0)("ODC_Transportationothdesc"))) & "</b></td></tr>")
                End If

                ' At this point sData always holds at least the follow-up row and the heading row,
                ' so this box is always written.
                If sData <> String.Empty Then
                    sb.AppendLine("<tr><td><div class='W40 FLM10 LGBorder LGShadow'><table>" & sData & "</table></div>")
                    sb.AppendLine("  </td></tr>")
                End If


                sData = String.Empty

                'Other Instructions
                sData = IIf(IsDBNull(dtNDDisSum.Rows(0)("ODC_OTHERINSTRUCTION")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & Server.HtmlEncode(Convert.ToString(dtNDDisSum.Rows(0)("ODC_OTHERINSTRUCTION"))) & "</td></tr>")
                ' Other instructions use the same rule: the section is hidden only when the value
                ' is DBNull.
                If sData <> String.Empty Then
                    sb.AppendLine("<tr><td style='text-transform: capitalize !important;'><span class='SubText'>Other Instructions</span></td></tr>")
                    sb.AppendLine(sData)
                End If
                ' Closes the table and div opened at the start of the summary body.
                sb.AppendLine("</table>")
                sb.AppendLine("</div>")

            Else
                ' This message is written in place of the summary when no summary row exists.
                sb.Append("<div class='cssNoContent'>There is no ER Discharge Summary available.</div>")
            End If
            ' The whole fragment is written in one call at the end. An exception anywhere above
            ' therefore leaves nothing from sb in the response.
            Response.Write(sb.ToString)

        Catch ex As Exception
            ' Logs the method name, the exception message and the raw URL, then writes a fixed
            ' failure message so the caller still receives a response body.
            othergenfun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load EMR_DischargeSummary .")
        End Try


    End Sub

#End Region

End Class
