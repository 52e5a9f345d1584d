' Builds the laser hair removal section of a patient's medical record as an HTML fragment and
' writes it straight into the response of an AJAX page request. The single method runs three
' business-layer queries in order: the laser treatment record, the medicines taken, and the
' treatment sessions. Each query is passed the doctor, patient, visit, the session's HoCode value
' and an optional operation key. All markup is collected in a StringBuilder and written once at
' the end, so a failure midway is logged and answered with a fixed message instead of half-built
' HTML.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.HttpServerUtility
Imports System.Web.Mail
Imports System.Web.HttpContext
Imports System.Text
Imports System.Globalization
Imports CylazaFx40.Sysatro.Security
Imports System.Web.UI
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.Script.Serialization
Imports System.Web.HttpApplicationState

Partial Public Class AjaxRequest : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes HTML into Response instead of returning a value. An empty OpnKey (the default) takes
    ''' the first branch and passes "" as the key to every query. Any other value takes the second
    ''' branch and is forwarded unchanged. Both branches render the same fields and differ only in
    ''' how the General Information and Medication blocks are laid out.
    ''' </summary>
    Private Sub EMR_LoadLaserHairRemoval(sPatientNo As String, sDoctor As String, visitno As String, Optional OpnKey As String = "")
        Dim objFun As New ClassDbFunctions
        Dim objGen As New GenFunction
        Dim ObjEMRItemBLL As New Cylaza.Mediware.CAS.Domain.EMRItemBLL()
        Dim dtLaser As New DataTable()
        Dim strHtml As New StringBuilder()
        Dim strstring As New StringBuilder()
        Dim objHospitalSettingsDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto()
        Dim objSettingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL()
        Dim objVitalsBLL As New Cylaza.Mediware.CAS.Domain.VitalsBLL()

        Dim dt As New DataTable()
        Dim oBLL As New DynBLL
        Dim dt33 As New DataTable()
        Dim count As Integer = 0

        Dim objDoctorBLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL()
        Dim objGeneric As New GenFunction()
        Dim dtHistory As New DataTable
        Dim dtTreatment As New DataTable

        Try


            objHospitalSettingsDto = objSettingsBLL.GetHospitalSettings()
            Dim Details As String = String.Empty
            Dim sbContent As New StringBuilder()
            Dim sbInheritData As New StringBuilder()

            ' Chooses the branch. The two branches repeat the same rendering, so a field added or
            ' renamed in one has to be changed in the other too.
            If OpnKey = "" Then
                ' Only the first row of this table is ever read. Extra rows are ignored.
                dtHistory = objDoctorBLL.GetLaserTreatmentDetails(sDoctor, sPatientNo, visitno, Session("HoCode"), "")

                ' Two cases count as no data: zero rows, or a first row whose OPN_KEY column
                ' exists but holds DBNull. Both write the divNoData placeholder and leave at once,
                ' so the later queries are never run.
                If dtHistory.Rows.Count = 0 Then
                    strHtml.AppendLine("<div id='divNoData'>There is no Laser Hair removal details available.</div>")
                    Response.Write(strHtml.ToString())
                    Exit Sub
                Else
                    If dtHistory.Columns.Contains("OPN_KEY") Then
                        If IsDBNull(dtHistory.Rows(0).Item("OPN_KEY")) Then
                            strHtml.AppendLine("<div id='divNoData'>There is no Laser Hair removal details available.</div>")
                            Response.Write(strHtml.ToString())
                            Exit Sub
                        End If
                    End If
                End If

                ' CDate throws if LHRT_DATE is DBNull. The exception is caught below and turned
                ' into the failure message. The invariant culture keeps the output identical on
                ' any server, and "hh ... tt" gives a 12-hour clock, so 14:05:09 renders as
                ' 02:05:09 PM.
                sbInheritData.AppendLine("<h3 class='SubText' > " & CDate(dtHistory.Rows(0).Item("LHRT_DATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & "</h3>")
                sbContent.AppendLine("<div class='clear'/>")
                ' Opens the outer bordered div and table. Both are closed after the General
                ' Information block, before the Treatment section is added.
                sbContent.AppendLine("<div class='FLM10 LGBorder'>")
                sbContent.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")

                ' IIf evaluates both of its arguments, so the encoding expression runs even when
                ' the column is DBNull. That is harmless because DBNull.ToString returns an empty
                ' string. The heading row is added only when a value exists, so a DBNull field
                ' drops both its heading and its body.
                Details = IIf(IsDBNull(dtHistory.Rows(0).Item("EARLIER_SESSION")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtHistory.Rows(0).Item("EARLIER_SESSION").ToString()) & "</td></tr>")
                ' Empty stays empty here only for DBNull. A non-null empty string still produces
                ' an empty body row, so the heading is shown.
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Earlier Session Taken</td></tr>")
                    sbContent.AppendLine(Details)
                End If

                Details = String.Empty
                Details = IIf(IsDBNull(dtHistory.Rows(0).Item("LAST_SESSION")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtHistory.Rows(0).Item("LAST_SESSION").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Last Session Taken</td></tr>")
                    sbContent.AppendLine(Details)
                End If

                Details = String.Empty
                Details = IIf(IsDBNull(dtHistory.Rows(0).Item("HERPES_SIMPLEX")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtHistory.Rows(0).Item("HERPES_SIMPLEX").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Herpes Simplex</td></tr>")
                    sbContent.AppendLine(Details)
                End If

                Details = String.Empty
                Details = IIf(IsDBNull(dtHistory.Rows(0).Item("EPILEPSY")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtHistory.Rows(0).Item("EPILEPSY").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Epilepsy</td></tr>")
                    sbContent.AppendLine(Details)
                End If

                Details = String.Empty
                Details = IIf(IsDBNull(dtHistory.Rows(0).Item("KELOIDAL_TENDANCY")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtHistory.Rows(0).Item("KELOIDAL_TENDANCY").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Keloidal Tendency</td></tr>")
                    sbContent.AppendLine(Details)
                End If


                ' Details is reused from here on to collect the two-column rows of the General
                ' Information table.
                Details = String.Empty
                Dim str As String = String.Empty

                ' Only the exact string "Y" gives Yes. DBNull, "N", a lowercase "y" or any other
                ' value gives No.
                If Not (IsDBNull(dtHistory.Rows(0).Item("PREGNENT"))) AndAlso dtHistory.Rows(0).Item("PREGNENT").ToString() = "Y" Then
                    str = "Yes"
                Else
                    str = "No"
                End If
                ' str always ends up as Yes or No, so this check always passes and the row is
                ' always added. The same holds for the Bleeding, Psoriasis and Diabetes rows that
                ' follow.
                If str <> String.Empty Then
                    Details = Details + "<tr><td>Pregnancy:</td><td><b>" & str & "</b></td></tr>"
                End If

                str = String.Empty
                If Not (IsDBNull(dtHistory.Rows(0).Item("ABNORMAL_BLEEDING"))) AndAlso dtHistory.Rows(0).Item("ABNORMAL_BLEEDING").ToString() = "Y" Then
                    str = "Yes"
                Else
                    str = "No"
                End If
                If str <> String.Empty Then
                    Details = Details + "<tr><td>Bleeding Abnormality:</td><td><b>" & str & "</b></td></tr>"
                End If

                str = String.Empty
                If Not (IsDBNull(dtHistory.Rows(0).Item("PSORIASIS"))) AndAlso dtHistory.Rows(0).Item("PSORIASIS").ToString() = "Y" Then
                    str = "Yes"
                Else
                    str = "No"
                End If
                If str <> String.Empty Then
                    Details = Details + "<tr><td>Psoriasis:</td><td><b>" & str & "</b></td></tr>"

                End If

                str = String.Empty
                ' Three-way mapping: "Y" gives Stable, "N" gives UnStable, and DBNull or anything
                ' else gives None.
                If Not (IsDBNull(dtHistory.Rows(0).Item("DIABETES"))) Then
                    If (dtHistory.Rows(0).Item("DIABETES").ToString() = "Y") Then
                        str = "Stable"
                    ElseIf (dtHistory.Rows(0).Item("DIABETES").ToString() = "N") Then
                        str = "UnStable"
                    Else
                        str = "None"
                    End If
                Else
                    str = "None"
                End If


                If str <> String.Empty Then
                    Details = Details + "<tr><td>H/O Diabetes :</td><td><b>" & str & "</b></td></tr>"
                End If
                Dim StrMedTaken As String = String.Empty
                ' Same argument list as the history query, so the medicine rows belong to the same
                ' doctor, patient, visit and HoCode.
                Dim dtTaken As DataTable = objDoctorBLL.GetMedicineTaken(sDoctor, sPatientNo, visitno, Session("HoCode"), "")
                ' The header row is added before the OPN_KEY check. Any non-empty result therefore
                ' leaves StrMedTaken non-empty, and the Medication heading and box appear even
                ' when no medicine row follows.
                If dtTaken.Rows.Count > 0 Then
                    StrMedTaken &= "<tr><td class='TableHead' style='width:10%;'  >Slno</td>"
                    StrMedTaken &= "<td class='TableHead' style='width:90%;'>Medicine</td></tr>"

                    ' A DBNull OPN_KEY in the first row is treated as no medicine data. The jump
                    ' skips the item rows and keeps only the header built above.
                    If dtTaken.Columns.Contains("OPN_KEY") Then
                        If IsDBNull(dtTaken.Rows(0).Item("OPN_KEY")) Then
                            GoTo Terminate
                        End If
                    End If
                    ' CopyToDataTable throws when the selection has no rows, so the count check
                    ' must come first. If nothing is marked 'Y', only the header row remains.
                    If dtTaken.Select("MED_TAKEN='Y'").Count > 0 Then
                        ' dtTaken is replaced by the filtered copy, so i below indexes only the
                        ' taken medicines.
                        dtTaken = dtTaken.Select("MED_TAKEN='Y'").CopyToDataTable
                        For i = 0 To dtTaken.Rows.Count - 1
                            ' & binds looser than +, so i + 1 is added first and then joined. With
                            ' i = 0 the serial cell reads "1", giving 1-based numbering regardless
                            ' of the source order.
                            StrMedTaken &= "<tr><td>" & i + 1 & "</td>"
                            StrMedTaken &= "<td>" & HttpUtility.HtmlEncode(dtTaken.Rows(i).Item("MED_DESC").ToString) & "</td></tr>"
                        Next
                    End If

                End If
' Jump target for the DBNull OPN_KEY case above. Rendering of the General Information block
' resumes here.
Terminate:
                ' Details always holds the four flag rows at this point, so this block is always
                ' rendered in this branch.
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td class='PrintSubTitle' style='text-transform: capitalize !important;'><span>General Information</span>")
                    ' In this branch the Medication title is an inline span in the same title
                    ' cell, offset by a left margin. It lines up over the second of the two
                    ' side-by-side boxes.
                    If StrMedTaken <> String.Empty Then
                        sbContent.AppendLine("<span style='margin-left: 31%;'>Medication (in last 6 months)</span>")
                    End If
                    sbContent.AppendLine("</td></tr>")

                    ' The flag table and the medicine table share one cell, as two W40 boxes
                    ' placed next to each other.
                    sbContent.AppendLine("<tr><td><div class='W40 FLM10 LGBorder'  style='margin-top:2px;'><table>" & Details & "</table></div>")
                    If StrMedTaken <> String.Empty Then
                        sbContent.AppendLine("<div class='W40 FLM10 LGBorder'  style='margin-top:2px;'><table style='width:99%;'>" & StrMedTaken & "</table></div>")
                    End If
                    sbContent.AppendLine("  </td></tr>")
                End If

                ' Closes the outer table and div opened at the start of the branch. The Treatment
                ' section below sits outside them as its own bordered div.
                sbContent.AppendLine("</table>")
                sbContent.AppendLine("</div>")



                Dim StrData As String = String.Empty

                ' Each row becomes one table line. Slno is taken from the data as given and is not
                ' renumbered here.
                Dim dtData As DataTable = objDoctorBLL.GetTreatmentDetails(sDoctor, sPatientNo, visitno, Session("HoCode"), "")
                ' With no rows the whole Treatment section, title included, is left out.
                If dtData.Rows.Count > 0 Then
                    StrData &= "<tr><td class='TableHead' style='width:3%;'  >Slno</td>"
                    StrData &= "<td class='TableHead' style='width:7%;'>Date</td>"
                    StrData &= "<td class='TableHead' style='width:10%;'>Fluence</td>"
                    StrData &= "<td class='TableHead' style='width:10%;'>Pulse Width</td>"
                    StrData &= "<td class='TableHead' style='width:20%;'>Treatment Area</td>"
                    StrData &= "<td class='TableHead' style='width:20%;'>Side Effects</td>"
                    StrData &= "<td class='TableHead' style='width:30%;'>Remarks</td></tr>"

                    ' The header is always emitted when rows exist. Body rows are skipped only
                    ' when the column exists and the first row's OPN_KEY is DBNull, which yields a
                    ' header-only table.
                    If Not (dtData.Columns.Contains("OPN_KEY") AndAlso IsDBNull(dtData.Rows(0).Item("OPN_KEY"))) Then
                        For i = 0 To dtData.Rows.Count - 1
                            ' Every cell value is HTML-encoded, so stored text cannot inject
                            ' markup into the page.
                            StrData &= "<tr><td style='width:3%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("Slno").ToString) & "</td>"
                            ' TrDate is turned into a string by concatenation rather than
                            ' ToString. Its text therefore follows however the query shaped the
                            ' value, with no formatting applied here.
                            StrData &= "<td style='width:7%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(String.Empty & dtData.Rows(i).Item("TrDate")) & "</td>"
                            StrData &= "<td style='width:10%;    vertical-align: top;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("Fluence").ToString) & "</td>"
                            StrData &= "<td style='width:10%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("PulseWidth").ToString) & "</td>"
                            StrData &= "<td style='width:20%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("Treatmentarea").ToString) & "</td>"
                            StrData &= "<td style='width:20%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("SideEffect").ToString) & "</td>"
                            ' Remarks sit inside a div with word-break and hidden overflow, so a
                            ' long unbroken remark cannot widen the table past its 30% column.
                            StrData &= "<td style='width:30%;    vertical-align: top;white-space: normal;word-break: break-word;'><div style=' width: 90%;max-width: 90%;overflow: hidden;text-overflow: ellipsis;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("Remark").ToString) & "</div></td></tr>"
                        Next
                    End If

                    ' The Treatment section is appended after the outer table has closed, making
                    ' it a sibling block rather than a nested one.
                    sbContent.AppendLine("<div class='FLM10 LGBorder'>")
                    sbContent.AppendLine("<span class='PrintSubTitle' style='text-transform: capitalize !important;'>Treatment</span>")
                    sbContent.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>" & StrData)
                    sbContent.AppendLine("</table>")
                    sbContent.AppendLine("</div>")
                End If

            Else
                ' Second branch: the supplied OpnKey is passed through, and the same no-data rules
                ' apply as in the first branch.
                dtTreatment = objDoctorBLL.GetLaserTreatmentDetails(sDoctor, sPatientNo, visitno, Session("HoCode"), OpnKey)

                If dtTreatment.Rows.Count = 0 Then
                    strHtml.AppendLine("<div id='divNoData'>There is no Laser Hair removal details available.</div>")
                    Response.Write(strHtml.ToString())
                    Exit Sub
                Else
                    ' Same rule as above: a first row with a DBNull OPN_KEY counts as no record
                    ' and ends the request with the placeholder.
                    If dtTreatment.Columns.Contains("OPN_KEY") Then
                        If IsDBNull(dtTreatment.Rows(0).Item("OPN_KEY")) Then
                            strHtml.AppendLine("<div id='divNoData'>There is no Laser Hair removal details available.</div>")
                            Response.Write(strHtml.ToString())
                            Exit Sub
                        End If
                    End If
                End If

                ' Same invariant-culture 12-hour format as the first branch. A DBNull LHRT_DATE
                ' throws into the Catch.
                sbInheritData.AppendLine("<h3 class='SubText' > " & CDate(dtTreatment.Rows(0).Item("LHRT_DATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & "</h3>")
                sbContent.AppendLine("<div class='clear'/>")
                sbContent.AppendLine("<div class='FLM10 LGBorder'>")
                sbContent.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")

                ' Free-text fields use the same rules as before: DBNull drops both heading and
                ' body, and other values are encoded with their whitespace preserved by pre-wrap.
                Details = IIf(IsDBNull(dtTreatment.Rows(0).Item("EARLIER_SESSION")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtTreatment.Rows(0).Item("EARLIER_SESSION").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Earlier Session Taken</td></tr>")
                    sbContent.AppendLine(Details)
                End If

                Details = String.Empty
                Details = IIf(IsDBNull(dtTreatment.Rows(0).Item("LAST_SESSION")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtTreatment.Rows(0).Item("LAST_SESSION").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Last Session Taken</td></tr>")
                    sbContent.AppendLine(Details)
                End If

                Details = String.Empty
                Details = IIf(IsDBNull(dtTreatment.Rows(0).Item("HERPES_SIMPLEX")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtTreatment.Rows(0).Item("HERPES_SIMPLEX").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Herpes Simplex</td></tr>")
                    sbContent.AppendLine(Details)
                End If

                Details = String.Empty
                Details = IIf(IsDBNull(dtTreatment.Rows(0).Item("EPILEPSY")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtTreatment.Rows(0).Item("EPILEPSY").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Epilepsy</td></tr>")
                    sbContent.AppendLine(Details)
                End If


                Details = String.Empty
                Details = IIf(IsDBNull(dtTreatment.Rows(0).Item("KELOIDAL_TENDANCY")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtTreatment.Rows(0).Item("KELOIDAL_TENDANCY").ToString()) & "</td></tr>")
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>H/O Keloidal Tendency</td></tr>")
                    sbContent.AppendLine(Details)
                End If


                Details = String.Empty
                Dim str As String = String.Empty

                ' Yes only for the exact string "Y"; DBNull or any other value gives No. The flag
                ' rows are therefore always present, as in the first branch.
                If Not (IsDBNull(dtTreatment.Rows(0).Item("PREGNENT"))) AndAlso dtTreatment.Rows(0).Item("PREGNENT").ToString() = "Y" Then
                    str = "Yes"
                Else
                    str = "No"
                End If
                If str <> String.Empty Then
                    Details = Details + "<tr><td>Pregnancy:</td><td><b>" & str & "</b></td></tr>"
                End If

                str = String.Empty
                If Not (IsDBNull(dtTreatment.Rows(0).Item("ABNORMAL_BLEEDING"))) AndAlso dtTreatment.Rows(0).Item("ABNORMAL_BLEEDING").ToString() = "Y" Then
                    str = "Yes"
                Else
                    str = "No"
                End If
                If str <> String.Empty Then
                    Details = Details + "<tr><td>Bleeding Abnormality:</td><td><b>" & str & "</b></td></tr>"
                End If

                str = String.Empty
                If Not (IsDBNull(dtTreatment.Rows(0).Item("PSORIASIS"))) AndAlso dtTreatment.Rows(0).Item("PSORIASIS").ToString() = "Y" Then
                    str = "Yes"
                Else
                    str = "No"
                End If
                If str <> String.Empty Then
                    Details = Details + "<tr><td>Psoriasis:</td><td><b>" & str & "</b></td></tr>"
                End If

                str = String.Empty
                ' Same mapping: "Y" gives Stable, "N" gives UnStable, and DBNull or anything else
                ' gives None.
                If Not (IsDBNull(dtTreatment.Rows(0).Item("DIABETES"))) Then
                    If (dtTreatment.Rows(0).Item("DIABETES").ToString() = "Y") Then
                        str = "Stable"
                    ElseIf (dtTreatment.Rows(0).Item("DIABETES").ToString() = "N") Then
                        str = "UnStable"
                    Else
                        str = "None"
                    End If
                Else
                    str = "None"
                End If

                If str <> String.Empty Then
                    Details = Details + "<tr><td>H/O Diabetes :</td><td><b>" & str & "</b></td></tr>"
                End If
                Dim StrMedTaken As String = String.Empty
                ' The medicine query gets the same OpnKey as the record query, so both describe
                ' the same operation.
                Dim dtTaken As DataTable = objDoctorBLL.GetMedicineTaken(sDoctor, sPatientNo, visitno, Session("HoCode"), OpnKey)
                If dtTaken.Rows.Count > 0 Then
                    StrMedTaken &= "<tr><td class='TableHead' style='width:10%;'  >Slno</td>"
                    StrMedTaken &= "<td class='TableHead' style='width:90%;'>Medicine</td></tr>"

                    ' A DBNull OPN_KEY jumps past the item rows and leaves only the header in
                    ' StrMedTaken.
                    If dtTaken.Columns.Contains("OPN_KEY") Then
                        If IsDBNull(dtTaken.Rows(0).Item("OPN_KEY")) Then
                            GoTo Term
                        End If
                    End If
                    ' The count guard prevents CopyToDataTable from throwing on an empty
                    ' selection.
                    If dtTaken.Select("MED_TAKEN='Y'").Count > 0 Then
                        dtTaken = dtTaken.Select("MED_TAKEN='Y'").CopyToDataTable
                        For i = 0 To dtTaken.Rows.Count - 1
                            StrMedTaken &= "<tr><td>" & i + 1 & "</td>"
                            StrMedTaken &= "<td>" & HttpUtility.HtmlEncode(dtTaken.Rows(i).Item("MED_DESC").ToString) & "</td></tr>"
                        Next
                    End If

                End If
' Jump target for the DBNull OPN_KEY case in this branch.
Term:
                ' Layout differs from the first branch. General Information gets its own title row
                ' and box, and Medication follows in separate rows underneath rather than beside
                ' it.
                If Details <> String.Empty Then
                    sbContent.AppendLine("<tr><td class='PrintSubTitle' style='text-transform: capitalize !important;'><span>General Information</span></td></tr>")
                    sbContent.AppendLine("<tr><td><div class='W40 FLM10 TSDashBoard LGBorder ' style='margin-top:2px;'><table >" & Details & "</table></div></td></tr>")
                    If StrMedTaken <> String.Empty Then
                        ' Shown whenever StrMedTaken is non-empty, which includes the header-only
                        ' case.
                        sbContent.AppendLine("<tr><td  class='PrintSubTitle' style='text-transform: capitalize !important;'>Medication (in last 6 months)</td></tr>")
                        sbContent.AppendLine("<tr><td><div class='W40  LGBorder '  style='margin-top:2px;'><table style='width:99%;' class='TableData FS11 TableDataHover'>" & StrMedTaken & "</table></div>")
                        sbContent.AppendLine("  </td></tr>")
                    End If
                End If

                ' Closes the outer table and div, so the Treatment section is again a separate
                ' block.
                sbContent.AppendLine("</table>")
                sbContent.AppendLine("</div>")

                Dim StrData As String = String.Empty

                ' Treatment rows are fetched with the same OpnKey as the record and medicine
                ' queries.
                Dim dtData As DataTable = objDoctorBLL.GetTreatmentDetails(sDoctor, sPatientNo, visitno, Session("HoCode"), OpnKey)
                If dtData.Rows.Count > 0 Then
                    StrData &= "<tr><td class='TableHead' style='width:3%;'  >Slno</td>"
                    StrData &= "<td class='TableHead' style='width:7%;'>Date</td>"
                    StrData &= "<td class='TableHead' style='width:10%;'>Fluence</td>"
                    StrData &= "<td class='TableHead' style='width:10%;'>Pulse Width</td>"
                    StrData &= "<td class='TableHead' style='width:20%;'>Treatment Area</td>"
                    StrData &= "<td class='TableHead' style='width:20%;'>Side Effects</td>"
                    StrData &= "<td class='TableHead' style='width:30%;'>Remarks</td></tr>"

                    ' The body rows are skipped only when the first row carries a DBNull OPN_KEY.
                    ' The header is still rendered.
                    If Not (dtData.Columns.Contains("OPN_KEY") AndAlso IsDBNull(dtData.Rows(0).Item("OPN_KEY"))) Then
                        For i = 0 To dtData.Rows.Count - 1
                            StrData &= "<tr><td style='width:3%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("Slno").ToString) & "</td>"
                            StrData &= "<td style='width:7%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(String.Empty & dtData.Rows(i).Item("TrDate")) & "</td>"
                            StrData &= "<td style='width:10%;    vertical-align: top;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("Fluence").ToString) & "</td>"
                            StrData &= "<td style='width:10%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("PulseWidth").ToString) & "</td>"
                            StrData &= "<td style='width:20%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("Treatmentarea").ToString) & "</td>"
                            StrData &= "<td style='width:20%;    vertical-align: top;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("SideEffect").ToString) & "</td>"
                            StrData &= "<td style='width:30%;    vertical-align: top;white-space: normal;word-break: break-word;'><div style=' width: 90%;max-width: 90%;overflow: hidden;text-overflow: ellipsis;'>" & HttpUtility.HtmlEncode(dtData.Rows(i).Item("Remark").ToString) & "</div></td></tr>"
                        Next
                    End If

                    ' The section is added only when the query returned rows, matching the first
                    ' branch.
                    sbContent.AppendLine("<div class='FLM10 LGBorder'>")
                    sbContent.AppendLine("<span class='PrintSubTitle' style='text-transform: capitalize !important;'>Treatment</span>")
                    sbContent.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>" & StrData)
                    sbContent.AppendLine("</table>")
                    sbContent.AppendLine("</div>")
                End If
            End If

            ' The only write of the built content. Since nothing reaches Response before this
            ' line, an exception thrown earlier leaves just the failure text from the Catch.
            Response.Write(sbContent.ToString())
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, so a failure can be traced back to the calling request.
            objGeneric.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The client receives this fixed text in place of the HTML fragment and has to
            ' recognise it to tell failure apart from content.
            Response.Write("Failed to load EMR_LoadLaserHairRemovalSummary .")
        End Try
    End Sub

End Class
