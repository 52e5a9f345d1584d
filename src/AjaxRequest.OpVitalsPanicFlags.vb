' Builds an HTML fragment of table rows listing a patient's vital-sign readings that fall outside
' configured panic limits, for return to an AJAX caller. The page reads its inputs from the
' request: "OPIP" picks the inpatient or outpatient data source, and "VisitNo" or the patient
' number is the key. Each reading is checked against its own min/max columns from the same data
' row, and each hit adds one table row. The row holds the date, the label, the value in red and
' the limits. The caller must supply the surrounding table markup, because only tr/td elements are
' emitted.
#Region "IMPORT"

Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.SessionState
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Drawing.Printing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Net.Mail
Imports System.Math
Imports System.Security.Cryptography
Imports System.IO
Imports System.Web.Configuration


#End Region

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

#Region "Function"



#Region "EMROpVitalsPanicFlag"
    ''' <summary>
    ''' Returns concatenated tr elements, or an empty string when no reading is out of range or when
    ''' any exception occurs. The caller therefore cannot tell "no alerts" apart from "failed" by
    ''' the result alone. The _ptNo argument is used only on the outpatient path; inpatient lookups
    ''' key on the request's VisitNo instead.
    ''' </summary>
    Private Function EMROpVitalsPanicFlag(ByVal _ptNo As String) As String
        ' The helper is created outside the Try so that the Catch block can still use it for
        ' logging.
        Dim gf As New GenFunction
        Try

            Dim ptVitalsBLL As New Cylaza.Mediware.CAS.Domain.VitalsBLL
            Dim vitalsPanicAlert As New DataTable
            Dim objHsDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
            Dim objsettingBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL

            ' Hospital settings are read once per call, and only DefaultUnitOfTemp is used below,
            ' to label temperature rows.
            objHsDto = objsettingBLL.GetHospitalSettings

            Dim strbVitals As New Text.StringBuilder
            ' Only the exact value "IP" selects the inpatient query. Any other value, including a
            ' missing parameter, falls through to the outpatient query by patient number.
            If Request("OPIP") = "IP" Then
                vitalsPanicAlert = ptVitalsBLL.RetrieveVitalsPanicAlertIP(Request("VisitNo"))
            Else
                vitalsPanicAlert = ptVitalsBLL.RetrieveVitalsPanicAlert(_ptNo)
            End If
            ' Zero returned rows short-circuits straight to an empty string. Rows that exist but
            ' contain no out-of-range reading also end as an empty string, since the builder stays
            ' empty.
            If vitalsPanicAlert.Rows.Count > 0 Then

                ' Every data row is scanned independently and may yield several HTML rows. Output
                ' order follows the data rows, and within each data row it follows the fixed order
                ' of the checks below.
                For Each dtRow As DataRow In vitalsPanicAlert.Rows

                    ' The same five-part test guards every vital. The value must be non-null and
                    ' parse to more than zero. Both limits must parse to more than zero, so a zero
                    ' or blank limit disables that check. The value must then lie strictly outside
                    ' the limits. Val reads only the leading number, so non-numeric text counts as
                    ' 0 and is skipped. Example: temperature 39.5 with limits 35 and 38 gives 39.5
                    ' > 38, so the row is flagged. A reading of exactly 38 is not flagged.
                    If Not IsDBNull(dtRow("Temperature")) AndAlso Val(dtRow("Temperature")) > 0 AndAlso Val(dtRow("TEMP_PANIC_MIN")) > 0 AndAlso Val(dtRow("TEMP_PANIC_MAX")) > 0 AndAlso (Val(dtRow("Temperature")) < Val(dtRow("TEMP_PANIC_MIN")) Or Val(dtRow("Temperature")) > Val(dtRow("TEMP_PANIC_MAX"))) Then
                        strbVitals.AppendLine("<tr>")
                        ' Every flagged row starts with the reading's vsd_date formatted
                        ' day/month/year by the shared helper.
                        strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & " </td>")

                        ' Only "C" and "F" produce a label cell. With any other setting the
                        ' temperature row is emitted with three cells instead of four, and later
                        ' cells shift left.
                        If objHsDto.DefaultUnitOfTemp = "C" Then
                            strbVitals.AppendLine("<td> Temp<sup>o</sup>C </td>")
                        ElseIf objHsDto.DefaultUnitOfTemp = "F" Then
                            strbVitals.AppendLine("<td> Temp<sup>o</sup>F </td>")
                        End If

                        ' The raw column value is written unformatted and unencoded, so the cell
                        ' shows whatever text the data source holds, not the number Val parsed.
                        strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("Temperature") & " </td>")
                        ' The limits cell shows the allowed window as the two panic bounds. The
                        ' "<" and ">" characters are written literally into the HTML text.
                        strbVitals.AppendLine("<td >  < " & dtRow("TEMP_PANIC_MIN") & ",  > " & dtRow("TEMP_PANIC_MAX") & "  </td>")
                        strbVitals.AppendLine("</tr>")
                    End If

                    ' Pulse uses the same strict-outside rule. Example: pulse 130 with limits 50
                    ' and 120 is flagged. A pulse of 0 or null is never reported, even when limits
                    ' exist.
                    If Not IsDBNull(dtRow("Pulse")) AndAlso Val(dtRow("Pulse")) > 0 AndAlso Val(dtRow("PULSE_PANIC_MIN")) > 0 AndAlso Val(dtRow("PULSE_PANIC_MAX")) > 0 AndAlso (Val(dtRow("Pulse")) < Val(dtRow("PULSE_PANIC_MIN")) Or Val(dtRow("Pulse")) > Val(dtRow("PULSE_PANIC_MAX"))) Then
                        strbVitals.AppendLine("<tr>")
                        strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & " </td>")
                        strbVitals.AppendLine("<td> Pulse(/min) </td>")
                        strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("Pulse") & " </td>")
                        strbVitals.AppendLine("<td > < " & dtRow("PULSE_PANIC_MIN") & " ,  > " & dtRow("PULSE_PANIC_MAX") & "</td>")
                        strbVitals.AppendLine("</tr>")
                    End If

                    ' Respiration checks are shared by inpatient and outpatient paths, like all
                    ' checks before the OPIP branch.
                    If Not IsDBNull(dtRow("Respiration")) AndAlso Val(dtRow("Respiration")) > 0 AndAlso Val(dtRow("RESP_PANIC_MIN")) > 0 AndAlso Val(dtRow("RESP_PANIC_MAX")) > 0 AndAlso (Val(dtRow("Respiration")) < Val(dtRow("RESP_PANIC_MIN")) Or Val(dtRow("Respiration")) > Val(dtRow("RESP_PANIC_MAX"))) Then

                        strbVitals.AppendLine("<tr>")
                        strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & " </td>")
                        strbVitals.AppendLine("<td> Resp(/min) </td>")
                        strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("Respiration") & " </td>")
                        strbVitals.AppendLine("<td > <" & dtRow("RESP_PANIC_MIN") & " ,  > " & dtRow("RESP_PANIC_MAX") & "</td>")
                        strbVitals.AppendLine("</tr>")
                    End If

                    ' Systolic and diastolic pressure are tested separately. A reading with both
                    ' out of range produces two rows with the same date.
                    If Not IsDBNull(dtRow("SBP")) AndAlso Val(dtRow("SBP")) > 0 AndAlso Val(dtRow("SBP_PANIC_MIN")) > 0 AndAlso Val(dtRow("SBP_PANIC_MAX")) > 0 AndAlso (Val(dtRow("SBP")) < Val(dtRow("SBP_PANIC_MIN")) Or Val(dtRow("SBP")) > Val(dtRow("SBP_PANIC_MAX"))) Then

                        strbVitals.AppendLine("<tr>")
                        strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & " </td>")
                        strbVitals.AppendLine("<td> SBP(mm Hg) </td>")
                        strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("SBP") & " </td>")
                        strbVitals.AppendLine("<td > <" & dtRow("SBP_PANIC_MIN") & " ,  > " & dtRow("SBP_PANIC_MAX") & "</td>")
                        strbVitals.AppendLine("</tr>")
                    End If

                    ' Diastolic pressure is checked against its own DBP_PANIC_* columns,
                    ' independent of the systolic result.
                    If Not IsDBNull(dtRow("DBP")) AndAlso Val(dtRow("DBP")) > 0 AndAlso Val(dtRow("DBP_PANIC_MIN")) > 0 AndAlso Val(dtRow("DBP_PANIC_MAX")) > 0 AndAlso (Val(dtRow("DBP")) < Val(dtRow("DBP_PANIC_MIN")) Or Val(dtRow("DBP")) > Val(dtRow("DBP_PANIC_MAX"))) Then

                        strbVitals.AppendLine("<tr>")
                        strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & " </td>")
                        strbVitals.AppendLine("<td> DBP(mm Hg) </td>")
                        strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("DBP") & " </td>")
                        strbVitals.AppendLine("<td > <" & dtRow("DBP_PANIC_MIN") & " ,  > " & dtRow("DBP_PANIC_MAX") & "</td>")
                        strbVitals.AppendLine("</tr>")
                    End If

                    ' Weight is the first of the body-measurement checks shared by both patient
                    ' types. It uses the same zero-disables-the-check rule.
                    If Not IsDBNull(dtRow("Weight")) AndAlso Val(dtRow("Weight")) > 0 AndAlso Val(dtRow("WEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow("WEIGHT_PANIC_MAX")) > 0 AndAlso (Val(dtRow("Weight")) < Val(dtRow("WEIGHT_PANIC_MIN")) Or Val(dtRow("Weight")) > Val(dtRow("WEIGHT_PANIC_MAX"))) Then

                        strbVitals.AppendLine("<tr>")
                        strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                        strbVitals.AppendLine("<td>Weight(kg)</td>")
                        strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("Weight") & " </td>")
                        strbVitals.AppendLine("<td >  <" & dtRow("WEIGHT_PANIC_MIN") & " ,  > " & dtRow("WEIGHT_PANIC_MAX") & "</td>")
                        strbVitals.AppendLine("</tr>")
                    End If

                    ' Height is the last check run for inpatients. Everything after the OPIP
                    ' branch below applies only to outpatient rows.
                    If Not IsDBNull(dtRow("Height")) AndAlso Val(dtRow("Height")) > 0 AndAlso Val(dtRow("HEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow("HEIGHT_PANIC_MAX")) > 0 AndAlso (Val(dtRow("Height")) < Val(dtRow("HEIGHT_PANIC_MIN")) Or Val(dtRow("Height")) > Val(dtRow("HEIGHT_PANIC_MAX"))) Then

                        strbVitals.AppendLine("<tr>")
                        strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                        strbVitals.AppendLine("<td>Height(cm)</td>")
                        strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("Height") & " </td>")
                        strbVitals.AppendLine("<td >  <" & dtRow("HEIGHT_PANIC_MIN") & " ,  > " & dtRow("HEIGHT_PANIC_MAX") & "</td>")
                        strbVitals.AppendLine("</tr>")
                    End If

                    ' The request parameter is re-read for each data row but is constant for the
                    ' request. Inpatient rows therefore never get the extended checks, even if the
                    ' inpatient query returns those columns.
                    If Request("OPIP") = "IP" Then
                        '' IP Patient only
                    Else

                        '''OP Patirnt only
                        If Not IsDBNull(dtRow("HR")) AndAlso Val(dtRow("HR")) > 0 AndAlso Val(dtRow("HR_PANIC_MIN")) > 0 AndAlso Val(dtRow("HR_PANIC_MAX")) > 0 AndAlso (Val(dtRow("HR")) < Val(dtRow("HR_PANIC_MIN")) Or Val(dtRow("HR")) > Val(dtRow("HR_PANIC_MAX"))) Then

                            ' Outpatient-only checks start here. They read columns that the
                            ' outpatient query must supply, and a missing column throws and ends
                            ' the whole call in the Catch.
                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>HR(/min)</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("HR") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("HR_PANIC_MIN") & " ,  > " & dtRow("HR_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' Head circumference is compared with HEADC_PANIC_MIN/MAX using the same
                        ' strict-outside rule.
                        If Not IsDBNull(dtRow("HEADC")) AndAlso Val(dtRow("HEADC")) > 0 AndAlso Val(dtRow("HEADC_PANIC_MIN")) > 0 AndAlso Val(dtRow("HEADC_PANIC_MAX")) > 0 AndAlso (Val(dtRow("HEADC")) < Val(dtRow("HEADC_PANIC_MIN")) Or Val(dtRow("HEADC")) > Val(dtRow("HEADC_PANIC_MAX"))) Then

                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>Head C (cm)</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("HEADC") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("HEADC_PANIC_MIN") & " ,  > " & dtRow("HEADC_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' Birth weight is compared with BIRTHWEIGHT_PANIC_* limits. Nothing here
                        ' checks the patient's age; only the label text mentions it.
                        If Not IsDBNull(dtRow("BirthWeight")) AndAlso Val(dtRow("BirthWeight")) > 0 AndAlso Val(dtRow("BIRTHWEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow("BIRTHWEIGHT_PANIC_MAX")) > 0 AndAlso (Val(dtRow("BirthWeight")) < Val(dtRow("BIRTHWEIGHT_PANIC_MIN")) Or Val(dtRow("BirthWeight")) > Val(dtRow("BIRTHWEIGHT_PANIC_MAX"))) Then

                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            ' The literal "<" in this label is sent as raw HTML text along with
                            ' the rest of the cell.
                            strbVitals.AppendLine("<td>BW < 3 yrs(kg)</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("BirthWeight") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("BIRTHWEIGHT_PANIC_MIN") & " ,  > " & dtRow("BIRTHWEIGHT_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' Waist circumference is paired with the WAISTC_PANIC_* limit columns.
                        If Not IsDBNull(dtRow("WaistC")) AndAlso Val(dtRow("WaistC")) > 0 AndAlso Val(dtRow("WAISTC_PANIC_MIN")) > 0 AndAlso Val(dtRow("WAISTC_PANIC_MAX")) > 0 AndAlso (Val(dtRow("WaistC")) < Val(dtRow("WAISTC_PANIC_MIN")) Or Val(dtRow("WaistC")) > Val(dtRow("WAISTC_PANIC_MAX"))) Then

                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>WC(cm)</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("WaistC") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("WAISTC_PANIC_MIN") & " ,  > " & dtRow("WAISTC_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' Hip circumference is paired with the HIPC_PANIC_* limit columns.
                        If Not IsDBNull(dtRow("HIPC")) AndAlso Val(dtRow("HIPC")) > 0 AndAlso Val(dtRow("HIPC_PANIC_MIN")) > 0 AndAlso Val(dtRow("HIPC_PANIC_MAX")) > 0 AndAlso (Val(dtRow("HIPC")) < Val(dtRow("HIPC_PANIC_MIN")) Or Val(dtRow("HIPC")) > Val(dtRow("HIPC_PANIC_MAX"))) Then

                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>Hip C(cm)</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("HIPC") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("HIPC_PANIC_MIN") & " ,  > " & dtRow("HIPC_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If


                        ' The value column MIDARMC is paired with limit columns named
                        ' MIDARM_PANIC_*, not MIDARMC_PANIC_*. Renaming either side in the query
                        ' must keep this pairing.
                        If Not IsDBNull(dtRow("MIDARMC")) AndAlso Val(dtRow("MIDARMC")) > 0 AndAlso Val(dtRow("MIDARM_PANIC_MIN")) > 0 AndAlso Val(dtRow("MIDARM_PANIC_MAX")) > 0 AndAlso (Val(dtRow("MIDARMC")) < Val(dtRow("MIDARM_PANIC_MIN")) Or Val(dtRow("MIDARMC")) > Val(dtRow("MIDARM_PANIC_MAX"))) Then

                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>MId-Arm C(cm)</td>")
                            ' This value cell is styled with float:right, while the other checks
                            ' use text-align:right.
                            strbVitals.AppendLine("<td style='color:red;float:right;padding-right:5px'>" & dtRow("MIDARMC") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("MIDARM_PANIC_MIN") & " ,  > " & dtRow("MIDARM_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' Head-neck circumference is paired with the HEADNECKC_PANIC_* limit
                        ' columns.
                        If Not IsDBNull(dtRow("HEADNECKC")) AndAlso Val(dtRow("HEADNECKC")) > 0 AndAlso Val(dtRow("HEADNECKC_PANIC_MIN")) > 0 AndAlso Val(dtRow("HEADNECKC_PANIC_MAX")) > 0 AndAlso (Val(dtRow("HEADNECKC")) < Val(dtRow("HEADNECKC_PANIC_MIN")) Or Val(dtRow("HEADNECKC")) > Val(dtRow("HEADNECKC_PANIC_MAX"))) Then

                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>Head Neck C(cm)</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("HEADNECKC") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("HEADNECKC_PANIC_MIN") & " ,  > " & dtRow("HEADNECKC_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' SpO2 is only flagged when both limits are above zero. Example: SpO2 88
                        ' with limits 92 and 100 gives 88 < 92, so the row is flagged.
                        If Not IsDBNull(dtRow("SPO2")) AndAlso Val(dtRow("SPO2")) > 0 AndAlso Val(dtRow("SPO2_PANIC_MIN")) > 0 AndAlso Val(dtRow("SPO2_PANIC_MAX")) > 0 AndAlso (Val(dtRow("SPO2")) < Val(dtRow("SPO2_PANIC_MIN")) Or Val(dtRow("SPO2")) > Val(dtRow("SPO2_PANIC_MAX"))) Then
                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>SpO<sub>2</sub></td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("SPO2") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("SPO2_PANIC_MIN") & " ,  > " & dtRow("SPO2_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' Capillary refill time follows the same pattern. A CRT of 0 is treated as
                        ' "not recorded" and never reported.
                        If Not IsDBNull(dtRow("CRT")) AndAlso Val(dtRow("CRT")) > 0 AndAlso Val(dtRow("CRT_PANIC_MIN")) > 0 AndAlso Val(dtRow("CRT_PANIC_MAX")) > 0 AndAlso (Val(dtRow("CRT")) < Val(dtRow("CRT_PANIC_MIN")) Or Val(dtRow("CRT")) > Val(dtRow("CRT_PANIC_MAX"))) Then
                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>CRT(sec)</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("CRT") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("CRT_PANIC_MIN") & " ,  > " & dtRow("CRT_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' The glucose value column BGLEVEL is paired with limit columns named
                        ' BLOODGLUCOSE_PANIC_*.
                        If Not IsDBNull(dtRow("BGLEVEL")) AndAlso Val(dtRow("BGLEVEL")) > 0 AndAlso Val(dtRow("BLOODGLUCOSE_PANIC_MIN")) > 0 AndAlso Val(dtRow("BLOODGLUCOSE_PANIC_MAX")) > 0 AndAlso (Val(dtRow("BGLEVEL")) < Val(dtRow("BLOODGLUCOSE_PANIC_MIN")) Or Val(dtRow("BGLEVEL")) > Val(dtRow("BLOODGLUCOSE_PANIC_MAX"))) Then
                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>BG LEVEL (mg/dl)</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("BGLEVEL") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("BLOODGLUCOSE_PANIC_MIN") & " ,  > " & dtRow("BLOODGLUCOSE_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If


                        ' A pain score of 0 is skipped by the greater-than-zero guard, so only
                        ' nonzero scores are ever compared with the limits.
                        If Not IsDBNull(dtRow("PAINSCORE")) AndAlso Val(dtRow("PAINSCORE")) > 0 AndAlso Val(dtRow("PAINSCORE_PANIC_MIN")) > 0 AndAlso Val(dtRow("PAINSCORE_PANIC_MAX")) > 0 AndAlso (Val(dtRow("PAINSCORE")) < Val(dtRow("PAINSCORE_PANIC_MIN")) Or Val(dtRow("PAINSCORE")) > Val(dtRow("PAINSCORE_PANIC_MAX"))) Then
                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>Pain Level</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("PAINSCORE") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("PAINSCORE_PANIC_MIN") & " ,  > " & dtRow("PAINSCORE_PANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                        ' The EWS value is paired with limit columns VNN_EWSPANIC_MIN/MAX, whose
                        ' names differ from the value column.
                        If Not IsDBNull(dtRow("EWS")) AndAlso Val(dtRow("EWS")) > 0 AndAlso Val(dtRow("VNN_EWSPANIC_MIN")) > 0 AndAlso Val(dtRow("VNN_EWSPANIC_MAX")) > 0 AndAlso (Val(dtRow("EWS")) < Val(dtRow("VNN_EWSPANIC_MIN")) Or Val(dtRow("EWS")) > Val(dtRow("VNN_EWSPANIC_MAX"))) Then
                            strbVitals.AppendLine("<tr>")
                            strbVitals.AppendLine("<td>" & gf.GetDateString(dtRow("vsd_date"), "dd/MM/yyyy") & "</td>")
                            strbVitals.AppendLine("<td>EWS</td>")
                            strbVitals.AppendLine("<td style='color:red;text-align:right;padding-right:5px'>" & dtRow("EWS") & " </td>")
                            strbVitals.AppendLine("<td > <" & dtRow("VNN_EWSPANIC_MIN") & " ,  > " & dtRow("VNN_EWSPANIC_MAX") & "</td>")
                            strbVitals.AppendLine("</tr>")
                        End If

                    End If

                Next

                ' The fragment is returned only after every data row has been processed. Nothing
                ' is streamed or returned early.
                Return strbVitals.ToString

            Else
                ' This empty string means the query returned no rows at all.
                Return ""
            End If


        Catch ex As Exception
            ' Failures log the method name, the exception message and the request's raw URL, then
            ' the error is swallowed.
            gf.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' An exception returns an empty string, so partial HTML already built is discarded
            ' rather than returned.
            Return ""
        End Try

    End Function
#End Region


#End Region


End Class
