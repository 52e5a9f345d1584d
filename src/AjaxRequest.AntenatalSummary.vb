Imports System.Text
Imports System.Web
Imports System.Reflection
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Obstectrics"

    ''' <summary>
    ''' Builds the antenatal summary as one HTML fragment and writes it to the response in a single
    ''' call at the very end. It opens an outer table and appends cards in a fixed order: previous
    ''' pregnancies, diagnosis, antenatal course visits, obstetrics remarks with investigations and
    ''' vaccine dates, ultrasound reports, diet and counseling, the detailed antenatal notes, and a
    ''' gynaecology block. It then closes the table and adds the infertility summary text. Most
    ''' cards appear only when their data exists, so an empty result for one query drops that card
    ''' and leaves the others. DoCode is used only when calling EMR_InfertilitySummary.
    ''' </summary>
    Private Sub LoadAntenatalSummary(PatientNo As String, OPNKey As Integer, Optional DoCode As String = "")
        ' One AntenatalBLL instance serves all four obstetric loads in this method: previous
        ' pregnancies, notes, course visits and remarks. GenFunction supplies the dd/MM/yyyy date
        ' formatting used throughout and the error logging in the Catch block.
        Dim objobsBll As New AntenatalBLL
        Dim locFun As New GenFunction
        ' objDT is reused. It first holds the previous-pregnancy rows and is later reassigned to
        ' the antenatal course rows, so each card must finish reading it before the next
        ' assignment.
        Dim objDT As New DataTable
        Dim htmlstr As New StringBuilder
        ' objDT1 holds the antenatal notes, and only its first row is ever read. That row feeds
        ' the diagnosis lookup, the obstetrics remarks card, the detailed notes card and the
        ' gynaecology block. The empty table created here is replaced as soon as the notes are
        ' loaded.
        Dim objDT1 As New DataTable
        Try
            ' The "SUMMARY" argument and the two Date.MinValue dates are passed to the BLL as they
            ' stand. The rows that come back are rendered in the order the BLL returns them.
            objDT = objobsBll.LoadPrevPregnancyDetails(OPNKey, PatientNo, "SUMMARY", Date.MinValue, Date.MinValue)
            ' This outer table wraps every section and is closed only after the gynaecology block,
            ' just before the infertility summary is fetched. Any new section must be appended
            ' between this opening and that closing tag. Each card is normally wrapped in its own
            ' tr/td pair.
            htmlstr.AppendLine("<table class='W100  LGBorder' style='width:100%;'>")
            ' The null check runs before Rows.Count, so a missing table skips the card instead of
            ' throwing. With zero rows nothing is written for this card, not even its header.
            If objDT IsNot Nothing AndAlso objDT.Rows.Count > 0 Then
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td>")
                ' Every card in this method uses the same markup. It has a TSDashBoard div, an h4
                ' heading with the maximize icon, and a DashContent div holding the content. The
                ' closing tags at the end of each card must match these openings one for one, or
                ' later cards end up nested inside earlier ones.
                htmlstr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                htmlstr.AppendLine("<h4>Previous Pregnancies <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                htmlstr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                htmlstr.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                ' The header row is built from plain td cells. Its ten cells must stay in step
                ' with the ten cells written for each data row below, or values shift under the
                ' wrong headings.
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td class='TableData'>Sl.No</td>")
                htmlstr.AppendLine("<td class='TableData'> Year</td>")
                htmlstr.AppendLine("<td class='TableData'> Gender</td>")
                htmlstr.AppendLine("<td class='TableData'> Gest.age(weeks)</td>")
                htmlstr.AppendLine("<td class='TableData'> Birth wt.(kg)</td>")
                htmlstr.AppendLine("<td class='TableData'> Type of delivery</td>")
                htmlstr.AppendLine("<td class='TableData'> Place of birth</td>")
                htmlstr.AppendLine("<td class='TableData'> Duration</td>")
                htmlstr.AppendLine("<td class='TableData'> Current status</td>")
                htmlstr.AppendLine("<td class='TableData'> Comments</td>")
                htmlstr.AppendLine("</tr>")

                ' The serial number is counted here, starting at 1 and rising by one per row. It
                ' reflects display order rather than any stored key, so three rows are numbered 1,
                ' 2 and 3 whatever their years.
                Dim iSI As Integer = 1
                ' No sorting happens here; the loop follows the row order of the returned table.
                For Each row As DataRow In objDT.Rows
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td class='TableData'>" & iSI & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & row("PP_YEAR") & "</td>")
                    ' The DBNull test must come first so the string comparisons below never run on
                    ' a null value. "F" shows Female and "M" shows Male. Any other code, like a
                    ' null, still writes an empty cell, so the row keeps its ten columns.
                    If Not IsDBNull(row("PP_GENDER")) Then
                        If row("PP_GENDER") = "F" Then
                            htmlstr.AppendLine("<td class='TableData'>Female</td>")
                        ElseIf row("PP_GENDER") = "M" Then
                            htmlstr.AppendLine("<td class='TableData'>Male</td>")
                        Else
                            htmlstr.AppendLine("<td class='TableData'></td>")
                        End If
                    Else
                        htmlstr.AppendLine("<td class='TableData'></td>")
                    End If
                    htmlstr.AppendLine("<td class='TableData'>" & row("PP_GESTAGE") & "</td>")
                    ' Val parses the leading numeric part of the value, and the stored weight is
                    ' shown only when the result is above zero. "2.9" shows 2.9, while "0", "0.00"
                    ' or text with no leading digits all parse to 0 and leave the cell blank. IIf
                    ' evaluates both branches, but neither branch has side effects here.
                    htmlstr.AppendLine("<td class='TableData'>" & IIf(Val(row("PP_BIRTHWT")) > 0, row("PP_BIRTHWT"), "") & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & row("PP_DELTYPE") & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & row("PP_BIRTHPLACE") & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & row("PP_DURATION") & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & row("PPC_CURRSTATUS") & "</td>")
                    ' The free-text comment is passed through HtmlEncode, so markup typed into it
                    ' appears as literal text. ToString turns a DBNull into an empty string before
                    ' encoding. The inline style wraps long unbroken text inside the cell instead
                    ' of widening the table.
                    htmlstr.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & HttpUtility.HtmlEncode(row("PP_COMMENTS").ToString()) & "</td>")
                    htmlstr.AppendLine("</tr>")
                    iSI = iSI + 1
                Next
                ' These closing tags mirror, innermost first, the table, the DashContent div, the
                ' card div, and the cell and row opened at the start of this card.
                htmlstr.AppendLine("</table>")
                htmlstr.AppendLine("</div>")
                htmlstr.AppendLine("</div>")
                htmlstr.AppendLine("</td>")
                htmlstr.AppendLine("</tr>")
            End If
            ' This empties the previous-pregnancy rows before the variable is pointed at the
            ' course table further down.
            objDT.Clear()

            ' The notes are fetched by OPNKey alone, with empty strings and Date.MinValue for the
            ' remaining arguments. PatientNo is not passed here, unlike the course and remarks
            ' loads, which are keyed by patient.
            objDT1 = objobsBll.LoadAntenatalNotes(OPNKey, "", "", Date.MinValue, Date.MinValue, "")
            ' This is the sort flag for the course table, and it defaults to "Y". Request searches
            ' the query string, form, cookies and server variables in turn. Len of a missing value
            ' is 0, so the default holds when the parameter is absent or empty. Any non-empty
            ' value, not only "Y", is passed on unchanged to LoadAntenatalCourse.
            Dim sAscendOrder As String = "Y"
            If Len(Request("sAscendOrder")) > 0 Then sAscendOrder = Request("sAscendOrder")
            ' Rows.Count is read directly on objDT1, so this step relies on LoadAntenatalNotes
            ' returning a table object. Zero rows skip the diagnosis lookup entirely.
            If (objDT1.Rows.Count > 0) Then
                Dim objOpConsult As New OpConsultDto
                Dim objOPconsultBLL As New OpConsultBLL
                ' The consultation is looked up with IP_NO, pt_no and Do_Code from the first notes
                ' row, plus the literal "N". These three columns must exist in the notes result.
                ' Otherwise the DataRow indexer throws and the whole summary ends in the Catch
                ' block.
                objOpConsult = objOPconsultBLL.GetOpConsultation(objDT1.Rows(0)("IP_NO"), objDT1.Rows(0)("pt_no"), objDT1.Rows(0)("Do_Code"), "N")
                ' The diagnosis card appears only when a consultation was found (OpnKey above
                ' zero) and its OtherDiagnosis has text after trimming. A value made only of
                ' spaces counts as empty. AndAlso means the diagnosis text is read only for a
                ' found consultation.
                If objOpConsult.OpnKey > 0 AndAlso objOpConsult.OtherDiagnosis.Trim <> "" Then
                    ' This card is appended directly, without the tr/td pair the other cards use.
                    ' The box-sizing setting keeps its padding inside the declared width.
                    htmlstr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98' style='box-sizing: border-box;'>")
                    htmlstr.AppendLine("<h4>Diagnosis<img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                    ' The diagnosis text is inserted as stored. pre-wrap keeps its line breaks and
                    ' spacing, and break-word wraps long words. The trailing empty string adds
                    ' nothing to the output.
                    htmlstr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;white-space:pre-wrap;word-break:break-word;padding:8px;'>" + objOpConsult.OtherDiagnosis + "")
                    htmlstr.AppendLine("</div>")
                    htmlstr.AppendLine("</div>")
                End If
            End If

            ' Course visits are loaded by PatientNo, with 0 as the first argument, and ordered
            ' according to sAscendOrder. This card is therefore keyed differently from the notes,
            ' which were loaded by OPNKey.
            objDT = objobsBll.LoadAntenatalCourse(0, PatientNo, sAscendOrder)
            ' This is the same null-then-count guard as the previous-pregnancy card: with no rows
            ' there is no card and no header.
            If objDT IsNot Nothing AndAlso objDT.Rows.Count > 0 Then
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td>")
                htmlstr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                htmlstr.AppendLine("<h4>Antenatal Courses<img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                htmlstr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                htmlstr.AppendLine("<table id='tblantcoursesumm' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td class='TableData'>Sl.No</td>")
                htmlstr.AppendLine("<td class='TableData'>Date</td>")
                htmlstr.AppendLine("<td class='TableData'> Weight(Kg)</td>")
                htmlstr.AppendLine("<td class='TableData'> BP</td>")
                htmlstr.AppendLine("<td class='TableData'> Complaints</td>")
                htmlstr.AppendLine("<td class='TableData'> Gest.age(U)</td>")
                ' When Type equals "HIDECOLUMNS", the Gest.age(D) column is left out. A missing
                ' Type, or any other value, includes it. Comparing a String with Nothing in VB
                ' treats Nothing as an empty string, so an empty Type also reaches the Else
                ' branch. Three header tests and three matching cell tests use this rule and must
                ' agree. The full view has 17 columns; HIDECOLUMNS leaves 12.
                If Request("Type") <> Nothing Then
                    If Request("Type") = "HIDECOLUMNS" Then
                    Else
                        htmlstr.AppendLine("<td class='TableData'> Gest.age(D)</td>")
                    End If
                Else
                    htmlstr.AppendLine("<td class='TableData'> Gest.age(D)</td>")
                End If
                ' Fundal height, urine, Hb, presentation and FHS are always shown. Only the
                ' grouped columns around them depend on the Type parameter.
                htmlstr.AppendLine("<td class='TableData'> Fundal Ht(cm)</td>")
                htmlstr.AppendLine("<td class='TableData'> Urine Sug/Pro</td>")
                htmlstr.AppendLine("<td class='TableData'> Hb(gm%)</td>")
                htmlstr.AppendLine("<td class='TableData'> Presentation</td>")
                htmlstr.AppendLine("<td class='TableData'> FHS</td>")
                ' This is the second hideable group: Liquor status and Odema.ft are dropped
                ' together under HIDECOLUMNS.
                If Request("Type") <> Nothing Then
                    If Request("Type") = "HIDECOLUMNS" Then
                    Else
                        htmlstr.AppendLine("<td class='TableData'> Liquor status</td>")
                        htmlstr.AppendLine("<td class='TableData'> Odema.ft</td>")
                    End If
                Else
                    htmlstr.AppendLine("<td class='TableData'> Liquor status</td>")
                    htmlstr.AppendLine("<td class='TableData'> Odema.ft</td>")
                End If
                htmlstr.AppendLine("<td class='TableData'> Return visit</td>")
                ' This is the third hideable group: Signature and High Risk are dropped together
                ' under HIDECOLUMNS.
                If Request("Type") <> Nothing Then
                    If Request("Type") = "HIDECOLUMNS" Then
                    Else
                        htmlstr.AppendLine("<td class='TableData'> Signature</td>")
                        htmlstr.AppendLine("<td class='TableData'> High Risk</td>")
                    End If
                Else
                    htmlstr.AppendLine("<td class='TableData'> Signature</td>")
                    htmlstr.AppendLine("<td class='TableData'> High Risk</td>")
                End If
                htmlstr.AppendLine("<td class='TableData'> Comments</td>")
                htmlstr.AppendLine("</tr>")

                ' Each course visit gets one table row, in returned order. The serial shown comes
                ' from AC_SLNO in the data, not from a local counter as in the previous-pregnancy
                ' and lab remarks tables.
                For Each row As DataRow In objDT.Rows
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td class='TableData'>" & row("AC_SLNO") & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & row("AC_DATE") & "</td>")
                    ' Weight is blanked when Val gives 0, so a stored zero or a non-numeric value
                    ' shows nothing. For example, "58.5" shows 58.5 and "0" shows an empty cell.
                    htmlstr.AppendLine("<td class='TableData'>" & IIf(Val(row("AC_WEIGHT")) = 0, "", row("AC_WEIGHT")) & "</td>")
                    ' IIf with IsDBNull turns a null into an empty cell. Fundal height, urine
                    ' sugar, Hb, presentation and FHS below use the same pattern.
                    htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("AC_BP")), "", row("AC_BP")) & "</td>")
                    ' ToString converts a DBNull complaint to an empty string. The wrapping style
                    ' lets long complaint text break across lines within the cell.
                    htmlstr.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & row("ACC_COMPLAINTS").ToString() & "</td>")
                    htmlstr.AppendLine("<td class='TableData' style='text-align:center;'>" & row("AC_GESTAGEU") & "</td>")
                    ' This mirrors the first header test, so the Gest.age(D) cell is written
                    ' exactly when its header is.
                    If Request("Type") <> Nothing Then
                        If Request("Type") = "HIDECOLUMNS" Then
                        Else
                            htmlstr.AppendLine("<td class='TableData' style='text-align:center;'>" & row("AC_GESTAGE") & "</td>")
                        End If
                    Else
                        htmlstr.AppendLine("<td class='TableData' style='text-align:center;'>" & row("AC_GESTAGE") & "</td>")
                    End If
                    htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("AC_FUNDALHT")), "", row("AC_FUNDALHT")) & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("AC_URINESUG")), "", row("AC_URINESUG")) & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("AC_HB")), "", row("AC_HB")) & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("AC_PRESENTN")), "", row("AC_PRESENTN")) & "</td>")
                    htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(row("AC_FH")), "", row("AC_FH")) & "</td>")
                    ' This mirrors the second header test for the liquor and oedema cells, keeping
                    ' each row the same width as the header.
                    If Request("Type") <> Nothing Then
                        If Request("Type") = "HIDECOLUMNS" Then
                        Else
                            htmlstr.AppendLine("<td class='TableData'>" & row("ACC_LIQUORSTATE") & "</td>")
                            htmlstr.AppendLine("<td class='TableData'>" & row("AC_ODEMAFT") & "</td>")
                        End If
                    Else
                        htmlstr.AppendLine("<td class='TableData'>" & row("ACC_LIQUORSTATE") & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("AC_ODEMAFT") & "</td>")
                    End If
                    htmlstr.AppendLine("<td class='TableData'>" & row("AND_RETVISIT") & "</td>")
                    ' This mirrors the third header test for the signature and high-risk cells.
                    If Request("Type") <> Nothing Then
                        If Request("Type") = "HIDECOLUMNS" Then
                        Else
                            htmlstr.AppendLine("<td class='TableData' style='text-align:center;'>" & row("AC_SIGN") & "</td>")
                            htmlstr.AppendLine("<td class='TableData'>" & row("AC_HRISK") & "</td>")
                        End If
                    Else
                        htmlstr.AppendLine("<td class='TableData' style='text-align:center;'>" & row("AC_SIGN") & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("AC_HRISK") & "</td>")
                    End If
                    htmlstr.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & row("AC_COMM") & "</td>")
                    htmlstr.AppendLine("</tr>")
                Next
                ' These closing tags mirror the table, DashContent div, card div, cell and row
                ' opened for the course card.
                htmlstr.AppendLine("</table>")
                htmlstr.AppendLine("</div>")
                htmlstr.AppendLine("</div>")
                htmlstr.AppendLine("</td>")
                htmlstr.AppendLine("</tr>")
            End If

            ' The course rows are cleared once rendered; objDT is not read again after this point.
            objDT.Clear()

            ' The remarks, ultrasound, diet and counseling block depends on a notes row existing,
            ' even though the lab table inside it is loaded by PatientNo. With no notes row the
            ' whole block is skipped, lab table included.
            If objDT1.Rows.Count > 0 Then
                ' prow is the single notes row that the remarks, USG, diet and counseling sections
                ' read from. Any further rows in objDT1 are ignored.
                Dim prow As DataRow = objDT1.Rows(0)
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td>")
                htmlstr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                htmlstr.AppendLine("<h4>Obstetrics Remarks <img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                htmlstr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                Dim objdt2 As New DataTable
                ' Lab remarks are loaded by PatientNo with 0 as the first argument. Their table is
                ' written only when rows come back, but the investigation table after it is always
                ' written inside this card.
                objdt2 = objobsBll.LoadObstetricsRemarks(0, PatientNo)
                If (objdt2.Rows.Count > 0) Then
                    ' The seventeen header cells here, starting with Sl.No, pair with the
                    ' seventeen cells written for each row below. Adding a test means adding one
                    ' cell in both places.
                    htmlstr.AppendLine("<table id='tblantObtetricsRem' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td class='TableData'>Sl.No</td>")
                    htmlstr.AppendLine("<td class='TableData'> Date</td>")
                    htmlstr.AppendLine("<td class='TableData'> Blood Group</td>")
                    htmlstr.AppendLine("<td class='TableData'> Haemoglobin</td>")
                    htmlstr.AppendLine("<td class='TableData'> Urine</td>")
                    htmlstr.AppendLine("<td class='TableData'> RBS</td>")
                    htmlstr.AppendLine("<td class='TableData'> GCT</td>")
                    htmlstr.AppendLine("<td class='TableData'> GTT</td>")
                    htmlstr.AppendLine("<td class='TableData'> HBSAG</td>")
                    htmlstr.AppendLine("<td class='TableData'> HIV</td>")
                    htmlstr.AppendLine("<td class='TableData'> VRDL</td>")
                    htmlstr.AppendLine("<td class='TableData'> TSH</td>")
                    htmlstr.AppendLine("<td class='TableData'> Platelet</td>")
                    htmlstr.AppendLine("<td class='TableData'> HCV</td>")
                    htmlstr.AppendLine("<td class='TableData'> HBA<sub>1</sub>C</td>")
                    htmlstr.AppendLine("<td class='TableData'> FBS</td>")
                    htmlstr.AppendLine("<td class='TableData'> PPBS</td>")
                    htmlstr.AppendLine("</tr>")
                    ' The counter starts at 0 and is incremented before its cell is written, so
                    ' the first row shows 1.
                    Dim i As Integer = 0
                    For Each row As DataRow In objdt2.Rows
                        htmlstr.AppendLine("<tr>")
                        i = i + 1
                        htmlstr.AppendLine("<td class='TableData'>" & i & "</td>")
                        ' Every value in this row goes through ToString, so a DBNull result shows
                        ' as an empty cell and the row always keeps its seventeen cells.
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORD_Date").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_BloodGroup").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_Haemoglobin").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_Urine").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_RBS").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_GCT").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_GTT").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_HBSAG").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_HIV").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_VRDL").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_TSH").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_Platelet").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_HCV").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_HBA1C").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_FBS").ToString() & "</td>")
                        htmlstr.AppendLine("<td class='TableData'>" & row("ORC_PPBS").ToString() & "</td>")
                        htmlstr.AppendLine("</tr>")
                    Next
                    ' This closes only the lab table. The card stays open for the investigation
                    ' table that follows.
                    htmlstr.AppendLine("</table>")
                End If

                ' This two-column table lists the investigation remarks, the NIPT text and any
                ' recorded vaccine dates. Its first rows set the 15/85 width split that the later
                ' rows follow.
                htmlstr.AppendLine("<table id='tblantinvgst' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td style='width:15%;'>Investigation Remarks :</td>")
                ' The review text is HTML-encoded, so markup in it appears literally. ToString
                ' makes a DBNull an empty string first.
                htmlstr.AppendLine("<td style='width:85%;'>" + HttpUtility.HtmlEncode(prow("ANC_REVIEW").ToString()) + "</td>")
                htmlstr.AppendLine("</tr>")
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td style='width:15%;'>DM/NIPT :</td>")
                htmlstr.AppendLine("<td style='width:85%;'>" + prow("ACC_NIPT").ToString() + "</td>")
                htmlstr.AppendLine("</tr>")

                ' Each vaccine row appears only when its date column is not null. The date is
                ' formatted by GetDateString with the dd/MM/yyyy pattern: two-digit day, two-digit
                ' month and four-digit year. TD2, TDAP, anti-D and Influvac below follow the same
                ' rule, so any subset of the five can appear.
                If Not IsDBNull(prow("AND_TD1")) Then
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td>TD<sub>1</sub></td>")
                    htmlstr.AppendLine("<td>" + locFun.GetDateString(prow("AND_TD1"), "dd/MM/yyyy") + "</td>")
                    htmlstr.AppendLine("</tr>")
                End If
                If Not IsDBNull(prow("AND_TD2")) Then
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td>TD<sub>2</sub></td>")
                    htmlstr.AppendLine("<td>" + locFun.GetDateString(prow("AND_TD2"), "dd/MM/yyyy") + "</td>")
                    htmlstr.AppendLine("</tr>")
                End If

                If Not IsDBNull(prow("AND_TDAP")) Then
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td>TDAP</td>")
                    htmlstr.AppendLine("<td>" + locFun.GetDateString(prow("AND_TDAP"), "dd/MM/yyyy") + "</td>")
                    htmlstr.AppendLine("</tr>")
                End If

                If Not IsDBNull(prow("AND_ANTID")) Then
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td>ANTINATAL ANTI D</td>")
                    htmlstr.AppendLine("<td>" + locFun.GetDateString(prow("AND_ANTID"), "dd/MM/yyyy") + "</td>")
                    htmlstr.AppendLine("</tr>")
                End If

                If Not IsDBNull(prow("AND_INFLUVAC")) Then
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td>INFLUVAC</td>")
                    htmlstr.AppendLine("<td>" + locFun.GetDateString(prow("AND_INFLUVAC"), "dd/MM/yyyy") + "</td>")
                    htmlstr.AppendLine("</tr>")
                End If
                ' This closes the investigation table, the DashContent and card divs, and the cell
                ' and row that opened the Obstetrics Remarks card.
                htmlstr.AppendLine("</table>")
                htmlstr.AppendLine("</div>")
                htmlstr.AppendLine("</div>")
                htmlstr.AppendLine("</td>")
                htmlstr.AppendLine("</tr>")

                ' The USG card appears if at least one of the six report columns has a value. Or
                ' (not OrElse) evaluates all six tests, and IsDBNull has no side effects.
                If Not IsDBNull(prow("ANC_USG1")) Or Not IsDBNull(prow("ANC_USG2")) Or Not IsDBNull(prow("ANC_USG3")) Or Not IsDBNull(prow("ANC_USG4")) Or Not IsDBNull(prow("ANC_USG5")) Or Not IsDBNull(prow("ANC_USG6")) Then
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td>")
                    htmlstr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                    htmlstr.AppendLine("<h4>USG<img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                    htmlstr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    htmlstr.AppendLine("<table id='tblantUSG' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                    ' Inside the card, each numbered report gets its own row, shown only when its
                    ' column is non-null, so gaps are possible. With only USG1 and USG3 filled,
                    ' two rows appear, labelled 1 and 3.
                    If Not IsDBNull(prow("ANC_USG1")) Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td style='width:15%;'>1<sup>st</sup></td>")
                        htmlstr.AppendLine("<td style='width:85%;'>" & prow("ANC_USG1") & "</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    If Not IsDBNull(prow("ANC_USG2")) Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td>2<sup>st</sup></td>")
                        htmlstr.AppendLine("<td>" & prow("ANC_USG2") & "</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    If Not IsDBNull(prow("ANC_USG3")) Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td>3<sup>st</sup></td>")
                        htmlstr.AppendLine("<td>" & prow("ANC_USG3") & "</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    If Not IsDBNull(prow("ANC_USG4")) Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td>4<sup>st</sup></td>")
                        htmlstr.AppendLine("<td>" & prow("ANC_USG4") & "</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    If Not IsDBNull(prow("ANC_USG5")) Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td>5<sup>st</sup></td>")
                        htmlstr.AppendLine("<td>" & prow("ANC_USG5") & "</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    If Not IsDBNull(prow("ANC_USG6")) Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td>6<sup>st</sup></td>")
                        htmlstr.AppendLine("<td>" & prow("ANC_USG6") & "</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                    ' This closes the USG table, its two divs, and its cell and row. These tags
                    ' sit inside the If, so they appear only when the card was opened.
                    htmlstr.AppendLine("</table>")
                    htmlstr.AppendLine("</div>")
                    htmlstr.AppendLine("</div>")
                    htmlstr.AppendLine("</td>")
                    htmlstr.AppendLine("</tr>")
                End If
                ' This row and cell hold both the Therapeutic Diet card and the counseling table.
                ' They are closed after the counseling rows.
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td>")
                ' Diet rows are gathered in a separate builder so the Therapeutic Diet card header
                ' is written only when at least one diet flag is set.
                Dim strdt As New StringBuilder

                ' A diet flag counts only when its text is exactly "Y". ToString turns DBNull into
                ' an empty string, so null, "N" and lowercase "y" all leave the diet out. Eight
                ' flags are checked in this fixed order, which is also their display order.
                If prow("ANC_ANTENATALDIET").ToString() = "Y" Then
                    strdt.AppendLine("<tr>")
                    strdt.AppendLine("<td colspan='2'>Antenatal Diet</td>")
                    strdt.AppendLine("</tr>")
                End If

                If prow("ANC_POSTNATALDIET").ToString() = "Y" Then
                    strdt.AppendLine("<tr>")
                    strdt.AppendLine("<td colspan='2' >Post Natal Diet</td>")
                    strdt.AppendLine("</tr>")
                End If

                If prow("ANC_DIABETICDIET").ToString() = "Y" Then
                    strdt.AppendLine("<tr>")
                    strdt.AppendLine("<td colspan='2'>Diabetic Diet</td>")
                    strdt.AppendLine("</tr>")
                End If

                If prow("ANC_PCOSDIET").ToString() = "Y" Then
                    strdt.AppendLine("<tr>")
                    strdt.AppendLine("<td colspan='2'>PCOS Diet</td>")
                    strdt.AppendLine("</tr>")
                End If

                If prow("ANC_IRONRICHDIET").ToString() = "Y" Then
                    strdt.AppendLine("<tr>")
                    strdt.AppendLine("<td colspan='2'>Iron Rich Diet</td>")
                    strdt.AppendLine("</tr>")
                End If

                If prow("ANC_LOWSODIUM").ToString() = "Y" Then
                    strdt.AppendLine("<tr>")
                    strdt.AppendLine("<td colspan='2'>Low Sodium</td>")
                    strdt.AppendLine("</tr>")
                End If

                If prow("ANC_LOWCHOLESTROL").ToString() = "Y" Then
                    strdt.AppendLine("<tr>")
                    strdt.AppendLine("<td colspan='2'>Low Cholestrol</td>")
                    strdt.AppendLine("</tr>")
                End If

                If prow("ANC_HIGHPROTEIN").ToString() = "Y" Then
                    strdt.AppendLine("<tr>")
                    strdt.AppendLine("<td colspan='2'>High Protein Diet</td>")
                    strdt.AppendLine("</tr>")
                End If

                ' An empty builder means no flag was "Y", so neither the card nor its table is
                ' written. For example, with only iron-rich and low-sodium set, the card has two
                ' rows.
                If strdt.ToString() <> "" Then
                    htmlstr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                    htmlstr.AppendLine("<h4>Therapeutic Diet<img src='../img/maximize16.png' border='0'   class='DocMaximize FLR' title='Maximize View'></h4>")
                    htmlstr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    htmlstr.AppendLine("<table id='tblantTherapeuticDiet' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                    ' The collected rows are copied into the card's table in the order the flags
                    ' were checked.
                    htmlstr.AppendLine(strdt.ToString())
                    htmlstr.AppendLine("</table>")
                    htmlstr.AppendLine("</div>")
                End If

                ' The counseling table is always written, even when both of its rows are skipped,
                ' so an empty table can appear here.
                htmlstr.AppendLine("<table id='tblantConceling' class='TableData  TableDataHover CommonTable' cellspacing='0' cellpadding='5' style='width:100%;'>")
                ' The counseling and follow-up rows each appear only when their column is
                ' non-null. Their text is inserted as stored.
                If Not IsDBNull(prow("ANC_COUNSELING")) Then
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td style='width:15%;'>Counseling</td>")
                    htmlstr.AppendLine("<td style='width:85%;'>" & prow("ANC_COUNSELING") & "</td>")
                    htmlstr.AppendLine("</tr>")
                End If

                ' The follow-up row follows the same non-null rule and the same 15/85 width split
                ' as counseling.
                If Not IsDBNull(prow("ANC_FOLLOWUP")) Then
                    htmlstr.AppendLine("<tr>")
                    htmlstr.AppendLine("<td style='width:15%;'>Review/Follow up </td>")
                    htmlstr.AppendLine("<td style='width:85%;'>" & prow("ANC_FOLLOWUP") & "</td>")
                    htmlstr.AppendLine("</tr>")
                End If
                htmlstr.AppendLine("</table>")
                htmlstr.AppendLine("</div>")
                htmlstr.AppendLine("</td>")
                htmlstr.AppendLine("</tr>")
            End If

            ' The detailed notes card needs a notes row whose LMP is not null. Without an LMP the
            ' whole card is skipped, including the exam, ultrasound and discussion sections, even
            ' if those columns hold data.
            If Not (objDT1 Is Nothing) Then
                If (objDT1.Rows.Count > 0) Then
                    If Not IsDBNull(objDT1.Rows(0)("LMP")) Then
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td>")
                        Dim oRow As DataRow
                        ' oRow is the same first notes row used above as prow.
                        oRow = objDT1.Rows(0)
                        htmlstr.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder  W98'>")
                        htmlstr.AppendLine("<h4>Antenatal Notes<img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        htmlstr.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        ' This is a four-column table: short label/value pairs sit two per row,
                        ' and long values use colspan='3' after their label. The widths set in the
                        ' first data row (18, 14 and 16 percent, with the last cell taking the
                        ' rest) fix the layout for the remaining rows.
                        htmlstr.AppendLine("<table  class=' clsantentaldata TableData  TableDataHover' style='width:100%;' id='tblAntenatal' cellspacing='0' cellpadding='5' >")
                        htmlstr.AppendLine("<tr>")
                        ' Section subheadings are full-width rows spanning all four columns,
                        ' styled inline in blue and bold.
                        htmlstr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>History</td>")
                        htmlstr.AppendLine("</tr>")
                        htmlstr.AppendLine("<tr>")
                        htmlstr.AppendLine("<td style='width:18%;'>LMP</td>")
                        ' LMP is known to be non-null here because of the gate above, so it is
                        ' formatted directly with GetDateString.
                        htmlstr.AppendLine("<td  style='width:14%;'>: " + locFun.GetDateString(oRow("LMP"), "dd/MM/yyyy") + "</td>")
                        ' A DBNull value is not Nothing, so inside this branch the If always takes
                        ' its first arm and formats the date. The null case is handled by the
                        ' Else, which writes the label with an empty value to keep the four-cell
                        ' row shape.
                        If Not IsDBNull(oRow("EDD")) Then
                            htmlstr.AppendLine("<td  style='width:16%;'>EDD by date</td>")
                            htmlstr.AppendLine("<td>: " & If(Not IsNothing(oRow("EDD")), locFun.GetDateString(oRow("EDD"), "dd/MM/yyyy"), oRow("EDD")) & "</td>")
                        Else
                            htmlstr.AppendLine("<td  style='width:16%;'>EDD by date</td>")
                            htmlstr.AppendLine("<td>:</td>")
                        End If
                        htmlstr.AppendLine("</tr>")
                        htmlstr.AppendLine("<tr>")
                        ' US EDD and revised EDD follow the same pattern as EDD. The date is
                        ' formatted when present; otherwise the label is followed by a bare colon,
                        ' so this row always has four cells.
                        If Not IsDBNull(oRow("US")) Then
                            htmlstr.AppendLine("<td>US EDD</td>")
                            htmlstr.AppendLine("<td>: " & If(Not IsNothing(oRow("US")), locFun.GetDateString(oRow("US"), "dd/MM/yyyy"), oRow("US")) & "</td>")
                        Else
                            htmlstr.AppendLine("<td>US EDD</td>")
                            htmlstr.AppendLine("<td>:</td>")
                        End If
                        If Not IsDBNull(oRow("EDD_REVISED")) Then
                            htmlstr.AppendLine("<td>Revised EDD</td>")
                            htmlstr.AppendLine("<td>: " & If(Not IsNothing(oRow("EDD_REVISED")), locFun.GetDateString(oRow("EDD_REVISED"), "dd/MM/yyyy"), oRow("EDD_REVISED")) & "</td>")
                        Else
                            htmlstr.AppendLine("<td>Revised EDD</td>")
                            htmlstr.AppendLine("<td>:</td>")
                        End If
                        htmlstr.AppendLine("</tr>")

                        htmlstr.AppendLine("<tr class='clsNewFormat'>")
                        htmlstr.AppendLine("<td>Menarche Year</td>")
                        ' Menarche and marital years are written without a null check, so this row
                        ' always appears.
                        htmlstr.AppendLine("<td>: " & oRow("ANN_MENARCH") & "</td>")
                        htmlstr.AppendLine("<td>Marital Year</td>")
                        htmlstr.AppendLine("<td>: " & oRow("ANN_MARITAL") & "</td>")
                        htmlstr.AppendLine("</tr>")

                        ' Each history row below appears only when its column is non-null. The
                        ' value spans the three value columns and is inserted as stored.
                        If Not IsDBNull(oRow("ANC_MENSTRUALHIST")) Then
                            htmlstr.AppendLine("<tr  class='clsNewFormat'>")
                            htmlstr.AppendLine("<td>Menstrual History</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_MENSTRUALHIST") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_MARITALHIST")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Marital History</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_MARITALHIST") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_INFERTTREATMENT")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Treatment Infertility</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_INFERTTREATMENT") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_PASTSURGICAL")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Past Surgical</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_PASTSURGICAL") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_FAMILYHIST")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Family History</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_FAMILYHIST") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_CONGENITAL")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Congenital Anomalis - Genetic disorders</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_CONGENITAL") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_ALLERGIES")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Allergies</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_ALLERGIES") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If
                        ' Blood group is stored as a code and shown by its alias. All groups are
                        ' loaded and then filtered with a DataTable.Select expression built from
                        ' the code; a code of 5 gives BG_CODE='5'. If nothing matches, the row is
                        ' omitted. Otherwise the matches are copied to a new table and the first
                        ' row's BGC_Alias is shown. The Select runs twice, once to test and once
                        ' to copy.
                        If Not IsDBNull(oRow("BG_CODE")) Then
                            Dim objBBD As New BloodBankBLL
                            Dim dtBG As New DataTable
                            dtBG = objBBD.GetBloodGroups("")
                            If dtBG.Select("BG_CODE='" & oRow("BG_CODE") & "'", "").Length > 0 Then
                                dtBG = dtBG.Select("BG_CODE='" & oRow("BG_CODE") & "'", "").CopyToDataTable()
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Blood Group</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " + dtBG.Rows(0)("BGC_Alias").ToString + "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If
                        End If

                        ' Previous cycles text is shown as stored when non-null.
                        If Not IsDBNull(oRow("LMP_CYCLE")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Previous cycles</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("LMP_CYCLE") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        ' The row tags are always written, but each of the two label/value pairs
                        ' appears only when non-null. The row can therefore hold zero, two or four
                        ' cells. The live-births/abortions and ectopic/stillbirth rows below work
                        ' the same way.
                        htmlstr.AppendLine("<tr>")

                        If Not IsDBNull(oRow("GRAVIDA")) Then
                            htmlstr.AppendLine("<td>Gravida</td>")
                            htmlstr.AppendLine("<td>: " & oRow("GRAVIDA") & "</td>")
                        End If

                        If Not IsDBNull(oRow("para")) Then
                            htmlstr.AppendLine("<td>Para</td>")
                            htmlstr.AppendLine("<td>: " & oRow("para") & "</td>")
                        End If
                        htmlstr.AppendLine("</tr>")
                        htmlstr.AppendLine("<tr>")
                        If Not IsDBNull(oRow("TOT_LIVE_BIRTH")) Then
                            htmlstr.AppendLine("<td>Total live births</td>")
                            htmlstr.AppendLine("<td>: " & oRow("TOT_LIVE_BIRTH") & "</td>")
                        End If

                        If Not IsDBNull(oRow("TOT_ABORTION")) Then
                            htmlstr.AppendLine("<td>Total abortions</td>")
                            htmlstr.AppendLine("<td>: " & oRow("TOT_ABORTION") & " </td>")
                        End If
                        htmlstr.AppendLine("</tr>")
                        htmlstr.AppendLine("<tr>")
                        If Not IsDBNull(oRow("TOT_ECTOPIC")) Then
                            htmlstr.AppendLine("<td>Total ectopic</td>")
                            htmlstr.AppendLine("<td>: " & oRow("TOT_ECTOPIC") & "</td>")
                        End If

                        If Not IsDBNull(oRow("TOT_STILLBIRTH")) Then
                            htmlstr.AppendLine("<td>Total stillbirths</td>")
                            htmlstr.AppendLine("<td>: " & oRow("TOT_STILLBIRTH") & " </td>")
                        End If
                        htmlstr.AppendLine("</tr>")
                        htmlstr.AppendLine("<tr>")
                        ' Neonatal deaths are hidden when null or zero, so TOT_NEONATAL_DEATH of 0
                        ' leaves the pair out. AndAlso keeps the zero comparison from running on a
                        ' DBNull value. Heaviest weight, total pregnancies and lowest weight below
                        ' use the same rule.
                        If Not IsDBNull(oRow("TOT_NEONATAL_DEATH")) AndAlso oRow("TOT_NEONATAL_DEATH") <> 0 Then
                            htmlstr.AppendLine("<td>Total neonatal deaths</td>")
                            htmlstr.AppendLine("<td>: " & oRow("TOT_NEONATAL_DEATH") & "</td>")
                        End If

                        If Not IsDBNull(oRow("HEAVY_BIRTH_WEIGHT")) AndAlso oRow("HEAVY_BIRTH_WEIGHT") <> 0 Then
                            htmlstr.AppendLine("<td>Heaviest birth weight</td>")
                            ' Weight values get a "kg" suffix with no space, so 3.2 shows as
                            ' "3.2kg".
                            htmlstr.AppendLine("<td>: " & oRow("HEAVY_BIRTH_WEIGHT") & "kg</td>")

                        End If
                        htmlstr.AppendLine("</tr>")
                        htmlstr.AppendLine("<tr>")
                        ' Total pregnancies and lowest birth weight share a row and follow the
                        ' same null-or-zero hiding rule. Lowest weight also gets the kg suffix.
                        If Not IsDBNull(oRow("TOT_PREGNANCY")) AndAlso oRow("TOT_PREGNANCY") <> 0 Then
                            htmlstr.AppendLine("<td>Total pregnancies</td>")
                            htmlstr.AppendLine("<td>: " & oRow("TOT_PREGNANCY") & "</td>")
                        End If

                        If Not IsDBNull(oRow("LOW_BIRTH_WEIGHT")) AndAlso oRow("LOW_BIRTH_WEIGHT") <> 0 Then
                            htmlstr.AppendLine("<td>Lowest birth weight</td>")
                            htmlstr.AppendLine("<td>: " & oRow("LOW_BIRTH_WEIGHT") & "kg</td>")
                        End If
                        htmlstr.AppendLine("</tr>")
                        ' Medical history and the rows after it (anaemia, UTI, TORCH, others,
                        ' micturition, bowels, flow, dysmenorrhoea) each appear only when non-null
                        ' and span three columns.
                        If Not IsDBNull(oRow("ANC_MEDICALHIST")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Medical History</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_MEDICALHIST") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_AANEMIA")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Anaemia</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_AANEMIA") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_UTI")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>UTI</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_UTI") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_TORCHINFEC")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>TORCH Infections</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_TORCHINFEC") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("ANC_OTHERS")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Others</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_OTHERS") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("MICTURITION")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Micturition</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("MICTURITION") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("bowels")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Bowels</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("bowels") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("FLOW")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Flow</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("FLOW") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("DYMENO")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Dysmenorrhoea</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("DYMENO") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("IMB")) Then
                            htmlstr.AppendLine("<tr class='clsNewFormat'>")
                            htmlstr.AppendLine("<td>Inter Menstrual Bleeding</td>")
                            ' Any non-null value other than "Y" shows "No", including an empty
                            ' string. Only a null hides the row. PCB and PMB below use the same
                            ' rule.
                            If oRow("IMB") = "Y" Then
                                htmlstr.AppendLine("<td colspan='3'>: Yes</td>")
                            Else
                                htmlstr.AppendLine("<td colspan='3'>: No</td>")
                            End If
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PCB")) Then
                            htmlstr.AppendLine("<tr class='clsNewFormat'>")
                            htmlstr.AppendLine("<td>Post Coital Bleeding</td>")
                            If oRow("PCB") = "Y" Then
                                htmlstr.AppendLine("<td colspan='3'>: Yes</td>")
                            Else
                                htmlstr.AppendLine("<td colspan='3'>: No</td>")
                            End If
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PMB")) Then
                            htmlstr.AppendLine("<tr class='clsNewFormat'>")
                            htmlstr.AppendLine("<td>Post Menopausal Bleeding</td>")
                            If oRow("PMB") = "Y" Then
                                htmlstr.AppendLine("<td colspan='3'>: Yes</td>")
                            Else
                                htmlstr.AppendLine("<td colspan='3'>: No</td>")
                            End If
                            htmlstr.AppendLine("</tr>")
                        End If

                        ' bisclass is a reusable "section has content" flag. It is reset and
                        ' recomputed before the ultrasound, 36-week assessment and
                        ' discussion-topic sections, so each heading appears only when at least
                        ' one of its rows will.
                        Dim bisclass As Boolean = False

                        htmlstr.AppendLine("<tr>")
                        ' The Physical Exam heading is written unconditionally, so it shows even
                        ' when no exam item is flagged.
                        htmlstr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Physical Exam</td>")
                        htmlstr.AppendLine("</tr>")

                        ' The exam date is inserted without GetDateString. It uses the value's
                        ' default string conversion rather than the dd/MM/yyyy pattern used for
                        ' LMP.
                        If Not IsDBNull(oRow("AND_PHYEXAMDATE")) Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Physical Examination Date</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("AND_PHYEXAMDATE") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        ' An exam item shows only when its flag is "Y", and the row then displays
                        ' its remark column. AndAlso keeps the "Y" comparison from running on
                        ' DBNull. The same rule applies to every physical and pelvic item below.
                        If Not IsDBNull(oRow("PE_HEAD")) AndAlso oRow("PE_HEAD") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Head/Neck/Thyroid</td>")
                            htmlstr.AppendLine("<td colspan='3'>:" & oRow("PE_HEAD_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_ENT")) AndAlso oRow("PE_ENT") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>ENT</td>")
                            htmlstr.AppendLine("<td colspan='3'> :" & oRow("PE_ENT_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_TEETH")) AndAlso oRow("PE_TEETH") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Teeth</td>")
                            htmlstr.AppendLine("<td colspan='3'>:" & oRow("PE_TEETH_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_BREAST")) AndAlso oRow("PE_BREAST") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Breast/Nipple</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("PE_BREAST_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_RESP")) AndAlso oRow("PE_RESP") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Respiratory System</td>")
                            htmlstr.AppendLine("<td colspan='3'>:" & oRow("PE_RESP_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_ABDOMEN")) AndAlso oRow("PE_ABDOMEN") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Abdomen</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("PE_ABDOMEN_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        ' The PE_CYTOLOGY flag and its remark drive the row labelled CVS.
                        If Not IsDBNull(oRow("PE_CYTOLOGY")) AndAlso oRow("PE_CYTOLOGY") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>CVS</td>")
                            htmlstr.AppendLine("<td colspan='3'> :" & oRow("PE_CYTOLOGY_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_NEURO")) AndAlso oRow("PE_NEURO") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Neurology</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("PE_NEURO_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_HEART")) AndAlso oRow("PE_HEART") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Heart/Vascular</td>")
                            htmlstr.AppendLine("<td colspan='3'> :" & oRow("PE_HEART_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If


                        htmlstr.AppendLine("<tr class='clsNewFormat'>")
                        htmlstr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Pelvic Examination</td>")
                        htmlstr.AppendLine("</tr>")
                        ' The Pelvic Examination heading above is also unconditional. Here
                        ' PE_PELVIS and its remark drive the row labelled Vulva.
                        If Not IsDBNull(oRow("PE_PELVIS")) AndAlso oRow("PE_PELVIS") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Vulva</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("PE_PELVIS_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_VAGINA")) AndAlso oRow("PE_VAGINA") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Vagina</td>")
                            htmlstr.AppendLine("<td colspan='3'> :" & oRow("PE_VAGINA_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_FORNICES")) AndAlso oRow("PE_FORNICES") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Fornices</td>")
                            htmlstr.AppendLine("<td colspan='3'>: " & oRow("PE_FORNICES_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_UTERUS")) AndAlso oRow("PE_UTERUS") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Uterus</td>")
                            htmlstr.AppendLine("<td colspan='3'> :" & oRow("PE_UTERUS_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_CERVIX")) AndAlso oRow("PE_CERVIX") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Cervix</td>")
                            htmlstr.AppendLine("<td colspan='3'>:" & oRow("PE_CERVIX_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        If Not IsDBNull(oRow("PE_ADNEXA")) AndAlso oRow("PE_ADNEXA") = "Y" Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td>Adnexa</td>")
                            htmlstr.AppendLine("<td colspan='3'>:" & oRow("PE_ADNEXA_REM") & "</td>")
                            htmlstr.AppendLine("</tr>")
                        End If

                        ' Twenty-three columns are tested, and the heading appears if any of them
                        ' is non-null. Each test matches exactly one detail row below, so the
                        ' heading never appears without at least one row. US_AGEDURATION and
                        ' US_GESTAGEDAYS are not tested because they appear only inside the
                        ' gestational-age row.
                        bisclass = False
                        If Not IsDBNull(oRow("US_DATE")) Then bisclass = True
                        If Not IsDBNull(oRow("US_GESTAGE")) Then bisclass = True
                        If Not IsDBNull(oRow("US_AMNOFLUID")) Then bisclass = True
                        If Not IsDBNull(oRow("US_PRESENTATION")) Then bisclass = True
                        If Not IsDBNull(oRow("ANC_MATURITY")) Then bisclass = True
                        If Not IsDBNull(oRow("US_PLASANTA")) Then bisclass = True
                        If Not IsDBNull(oRow("US_BPD")) Then bisclass = True
                        If Not IsDBNull(oRow("US_FL")) Then bisclass = True
                        If Not IsDBNull(oRow("US_AC")) Then bisclass = True
                        If Not IsDBNull(oRow("US_EFW")) Then bisclass = True
                        If Not IsDBNull(oRow("US_CRL")) Then bisclass = True
                        If Not IsDBNull(oRow("US_PL")) Then bisclass = True
                        If Not IsDBNull(oRow("US_GS")) Then bisclass = True
                        If Not IsDBNull(oRow("US_YS")) Then bisclass = True
                        If Not IsDBNull(oRow("US_NT")) Then bisclass = True
                        If Not IsDBNull(oRow("US_HC")) Then bisclass = True
                        If Not IsDBNull(oRow("US_AFI")) Then bisclass = True
                        If Not IsDBNull(oRow("US_FH")) Then bisclass = True
                        If Not IsDBNull(oRow("ANC_DOPPLER")) Then bisclass = True
                        If Not IsDBNull(oRow("ANC_RATIO")) Then bisclass = True
                        If Not IsDBNull(oRow("ANC_ECTOPIC")) Then bisclass = True
                        If Not IsDBNull(oRow("US_COMMENTS")) Then bisclass = True
                        If Not IsDBNull(oRow("US_GENDER")) Then bisclass = True

                        ' The heading comes first, then each measurement; the order of the checks
                        ' below is the display order.
                        If bisclass Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Ultra Sound</td>")
                            htmlstr.AppendLine("</tr>")

                            If Not IsDBNull(oRow("US_DATE")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Ultra Sound Date</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_DATE") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If


                            If Not IsDBNull(oRow("US_GESTAGE")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Gest age</td>")
                                ' Gestational age is built from three columns separated by spaces,
                                ' followed by " Days". Values 20, W and 3 give ": 20 W 3 Days".
                                ' Only US_GESTAGE is checked for null before this row is written.
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_GESTAGE") & " " & oRow("US_AGEDURATION") & " " & oRow("US_GESTAGEDAYS") & " Days</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_AMNOFLUID")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Amnotic fluid</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_AMNOFLUID") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_PRESENTATION")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Presentations</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_PRESENTATION") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("ANC_MATURITY")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Maturity</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_MATURITY") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_PLASANTA")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Placenta</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_PLASANTA") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If


                            If Not IsDBNull(oRow("US_BPD")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>BPD</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_BPD") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_FL")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>FL</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_FL") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_AC")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>AC</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_AC") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_EFW")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>EFW</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_EFW") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_CRL")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>CRL</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_CRL") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_PL")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>PL</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_PL") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_GS")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>GS</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_GS") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_YS")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>YS</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_YS") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_NT")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>NT</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_NT") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_HC")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>HC</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_HC") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_AFI")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>AFI</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_AFI") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If


                            If Not IsDBNull(oRow("US_FH")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>FH</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("US_FH") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("ANC_DOPPLER")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Doppler</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_DOPPLER") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("ANC_RATIO")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Ratio's</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_RATIO") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("ANC_ECTOPIC")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Ectopic</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("ANC_ECTOPIC") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_COMMENTS")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Comments</td>")
                                ' Ultrasound comments are HTML-encoded and wrapped, so markup
                                ' shows literally and long text breaks inside the cell.
                                htmlstr.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(oRow("US_COMMENTS").ToString()) & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("US_GENDER")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Gender Description</td>")
                                htmlstr.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & oRow("US_GENDER") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If
                        End If

                        ' The 36-week heading depends on four columns, and each of them matches
                        ' one row below.
                        bisclass = False
                        If Not IsDBNull(oRow("DA_ASSESS")) Then bisclass = True
                        If Not IsDBNull(oRow("AND_PELVICASESDATE")) Then bisclass = True
                        If Not IsDBNull(oRow("DA_ANTENOTES")) Then bisclass = True
                        If Not IsDBNull(oRow("DA_GENETIC")) Then bisclass = True

                        If bisclass Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>36 Weeks Delivery Assessment</td>")
                            htmlstr.AppendLine("</tr>")

                            If Not IsDBNull(oRow("DA_ASSESS")) Then
                                Dim strDA_ASSESS As String = ""
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>36-37 weeks delivery assessment</td>")
                                ' The codes map S to Expect SVD, T to Trial of labour and E to
                                ' Elective-CS. Any other non-null value, including an empty
                                ' string, falls through to Repeat-CS.
                                If oRow("DA_ASSESS") = "S" Then
                                    strDA_ASSESS = "Expect SVD"
                                ElseIf oRow("DA_ASSESS") = "T" Then
                                    strDA_ASSESS = "Trial of labour"
                                ElseIf oRow("DA_ASSESS") = "E" Then
                                    strDA_ASSESS = "Elective-CS"
                                Else
                                    strDA_ASSESS = "Repeat-CS"
                                End If

                                htmlstr.AppendLine("<td colspan='3'>: " + strDA_ASSESS + "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            ' The pelvic assessment date is inserted without GetDateString, so it
                            ' appears in the value's default string form.
                            If Not IsDBNull(oRow("AND_PELVICASESDATE")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Pelvic assesssment date</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("AND_PELVICASESDATE") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DA_ANTENOTES")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Antenatal Notes</td>")
                                ' The antenatal notes text is HTML-encoded before insertion. The
                                ' genetic counselling text that follows is inserted as stored.
                                htmlstr.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(oRow("DA_ANTENOTES").ToString()) & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DA_GENETIC")) Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Genetic Counselling</td>")
                                htmlstr.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & oRow("DA_GENETIC") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If
                        End If


                        ' Twenty-five topic flags are tested, and the Discussion Topics heading
                        ' appears if any of them is "Y". The detail checks below repeat each test
                        ' exactly, so the heading never stands alone.
                        bisclass = False

                        If Not IsDBNull(oRow("DT_SMOKE")) AndAlso oRow("DT_SMOKE") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_ALCOHOL")) AndAlso oRow("DT_ALCOHOL") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_DRUG")) AndAlso oRow("DT_DRUG") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_WORKPLAN")) AndAlso oRow("DT_WORKPLAN") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_EXERCISE")) AndAlso oRow("DT_EXERCISE") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_COITUS")) AndAlso oRow("DT_COITUS") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_REST")) AndAlso oRow("DT_REST") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_TRAVEL")) AndAlso oRow("DT_TRAVEL") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_PREMATURE")) AndAlso oRow("DT_PREMATURE") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_PREGNANCY")) AndAlso oRow("DT_PREGNANCY") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_PRENATAL")) AndAlso oRow("DT_PRENATAL") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_DENTAL")) AndAlso oRow("DT_DENTAL") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("ANC_RSKJVD")) AndAlso oRow("ANC_RSKJVD") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_BREASTFEED")) AndAlso oRow("DT_BREASTFEED") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_NUTRITION")) AndAlso oRow("DT_NUTRITION") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_DIET")) AndAlso oRow("DT_DIET") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_BREASTCARE")) AndAlso oRow("DT_BREASTCARE") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_FMCOUNTS")) AndAlso oRow("DT_FMCOUNTS") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_PAINRELIEF")) AndAlso oRow("DT_PAINRELIEF") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_DELIVERYTYPE")) AndAlso oRow("DT_DELIVERYTYPE") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_LABOURSUPP")) AndAlso oRow("DT_LABOURSUPP") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_EARLYDISCHARGE")) AndAlso oRow("DT_EARLYDISCHARGE") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_CIRCUM")) AndAlso oRow("DT_CIRCUM") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("DT_ROOM")) AndAlso oRow("DT_ROOM") = "Y" Then bisclass = True
                        If Not IsDBNull(oRow("ANC_DTOTHER")) AndAlso oRow("ANC_DTOTHER") = "Y" Then bisclass = True

                        If bisclass Then
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td colspan='4' style='color: #2196f3; font-size: larger;font-weight: bold;'>Discussion Topics</td>")
                            htmlstr.AppendLine("</tr>")

                            ' A topic row appears because its flag is "Y", not because a remark
                            ' exists. The text shown comes from the matching remark column, named
                            ' like the flag plus REM.
                            If Not IsDBNull(oRow("DT_SMOKE")) AndAlso oRow("DT_SMOKE") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Smoking</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_SMOKEREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_ALCOHOL")) AndAlso oRow("DT_ALCOHOL") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Alcohol</td>")
                                htmlstr.AppendLine("<td colspan='3'>:" & oRow("DT_ALCOHOLREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_DRUG")) AndAlso oRow("DT_DRUG") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Drug use</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_DRUGREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_WORKPLAN")) AndAlso oRow("DT_WORKPLAN") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Work plan</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_WORKPLANREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_EXERCISE")) AndAlso oRow("DT_EXERCISE") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Exercise</td>")
                                htmlstr.AppendLine("<td colspan='3'> :" & oRow("DT_EXERCISEREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_COITUS")) AndAlso oRow("DT_COITUS") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Coitus</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_COITUSREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_REST")) AndAlso oRow("DT_REST") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Rest</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_RESTREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_TRAVEL")) AndAlso oRow("DT_TRAVEL") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Travel</td>")
                                htmlstr.AppendLine("<td colspan='3'> :" & oRow("DT_TRAVELREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_PREMATURE")) AndAlso oRow("DT_PREMATURE") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Premature labour</td>")
                                htmlstr.AppendLine("<td colspan='3'> :" & oRow("DT_PREMATUREREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_PREGNANCY")) AndAlso oRow("DT_PREGNANCY") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Pregnancy Complications</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_PREGNANCYREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_PRENATAL")) AndAlso oRow("DT_PRENATAL") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Prenatal classes</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_PRENATALREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_DENTAL")) AndAlso oRow("DT_DENTAL") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Dental care</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_DENTALREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            ' ANC_RSKJVD drives the row labelled Risk of IVD, with its remark from
                            ' ANC_RSKJVDREM.
                            If Not IsDBNull(oRow("ANC_RSKJVD")) AndAlso oRow("ANC_RSKJVD") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Risk of IVD</td>")
                                htmlstr.AppendLine("<td colspan='3'> :" & oRow("ANC_RSKJVDREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_BREASTFEED")) AndAlso oRow("DT_BREASTFEED") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Breast feeding</td>")
                                htmlstr.AppendLine("<td colspan='3'>:" & oRow("DT_BREASTFEEDREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_NUTRITION")) AndAlso oRow("DT_NUTRITION") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Nutrition</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_NUTRITIONREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_DIET")) AndAlso oRow("DT_DIET") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Diet</td>")
                                htmlstr.AppendLine("<td colspan='3'> :" & oRow("DT_DIETREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_BREASTCARE")) AndAlso oRow("DT_BREASTCARE") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Breast care</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_BREASTCAREREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_FMCOUNTS")) AndAlso oRow("DT_FMCOUNTS") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>FM Counts</td>")
                                htmlstr.AppendLine("<td colspan='3'> :" & oRow("DT_FMCOUNTSREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_PAINRELIEF")) AndAlso oRow("DT_PAINRELIEF") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Pain relief</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_PAINRELIEFREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_DELIVERYTYPE")) AndAlso oRow("DT_DELIVERYTYPE") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Delivery type</td>")
                                htmlstr.AppendLine("<td colspan='3'> :" & oRow("DT_DELIVERYTYPEREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_LABOURSUPP")) AndAlso oRow("DT_LABOURSUPP") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Labour support</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_LABOURSUPPREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_EARLYDISCHARGE")) AndAlso oRow("DT_EARLYDISCHARGE") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Early discharge</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_EARLYDISCHARGEREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_CIRCUM")) AndAlso oRow("DT_CIRCUM") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Circumcision</td>")
                                htmlstr.AppendLine("<td colspan='3'>:" & oRow("DT_CIRCUMREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(oRow("DT_ROOM")) AndAlso oRow("DT_ROOM") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Room -in</td>")
                                htmlstr.AppendLine("<td colspan='3'>: " & oRow("DT_ROOMREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If


                            ' The Others topic reads its flag from ANC_DTOTHER but its text from
                            ' ANC_DTOTHERSREM.
                            If Not IsDBNull(oRow("ANC_DTOTHER")) AndAlso oRow("ANC_DTOTHER") = "Y" Then
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Others</td>")
                                htmlstr.AppendLine("<td colspan='3'>:" & oRow("ANC_DTOTHERSREM") & "</td>")
                                htmlstr.AppendLine("</tr>")
                            End If
                        End If

                        ' This closes the notes table, the DashContent and card divs, and the cell
                        ' and row that opened the notes card.
                        htmlstr.AppendLine("</table>")
                        htmlstr.AppendLine("</div>")
                        htmlstr.AppendLine("</div>")
                        htmlstr.AppendLine("</td>")
                        htmlstr.AppendLine("</tr>")
                    End If
                End If
            End If

            ' The gynaecology block needs only a notes row, not an LMP, so it can appear even when
            ' the notes card above was skipped. It is built as a separate string and appended to
            ' the main builder in one call.
            If Not (objDT1 Is Nothing) Then
                If (objDT1.Rows.Count > 0) Then
                    Dim oRow As DataRow
                    oRow = objDT1.Rows(0)
                    ' strdatas is built by string concatenation. Each += creates a new string, and
                    ' the leading spaces inside the literals are written into the HTML as they
                    ' stand.
                    Dim strdatas As String = ""
                    strdatas += "<tr>"
                    strdatas += "<td>"
                    ' The SubText heading and the gynaecology container are written whenever a
                    ' notes row exists, even if every field below is blank.
                    strdatas += "                       <div class='SubText'>"
                    strdatas += "                           GYNAECOLOGY</div>"
                    strdatas += "  <div id='divGynaecologyant' style='width: 100%; padding: 10px; box-sizing: border-box;color: black;'>"
                    strdatas += "                  <table style='width: 100%;'>"
                    ' A text field shows only when its trimmed text is non-empty. ToString turns
                    ' DBNull into an empty string, so null and whitespace-only values are both
                    ' skipped. The following fields through Follow up use the same test.
                    If oRow("ANC_GYNBREAST").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Breast"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" & oRow("ANC_GYNBREAST").ToString() & "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNPERABDOMEN").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Per Abdomen"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNPERABDOMEN").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNSUI").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              SUI"
                        strdatas += "                          </td>"
                        ' SUI codes map A to Absent and P to Present. Any other non-blank value
                        ' still shows the row, but with an empty value cell.
                        strdatas += "                          <td>" & IIf(oRow("ANC_GYNSUI").ToString() = "A", "Absent", IIf(oRow("ANC_GYNSUI").ToString() = "P", "Present", "")) & "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNVULVA").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Vulva"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNVULVA").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNVAGINA").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Vagina"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNVAGINA").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNSPECULAUM").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Per Speculum"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNSPECULAUM").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNVIGINALEXAM").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Per Vaginal Examination"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNVIGINALEXAM").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNFORCINES").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Forcines"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNFORCINES").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNDIAGNOSIS").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Diagnosis"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNDIAGNOSIS").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNSPCOMMENTS").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Special Comments"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNSPCOMMENTS").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNADVICE").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Advice"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNADVICE").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    If oRow("ANC_GYNFOLLOWUP").ToString().Trim() <> "" Then
                        strdatas += "                      <tr>"
                        strdatas += "                          <td>"
                        strdatas += "                              Follow up"
                        strdatas += "                          </td>"
                        strdatas += "                          <td>" + oRow("ANC_GYNFOLLOWUP").ToString() + "</td>"
                        strdatas += "                      </tr>"
                    End If
                    ' The Nutrition row is always written. Its inner table holds one cell per flag
                    ' equal to "Y", so with no flags set it shows an empty inner row. Five build
                    ' categories are checked in order.
                    strdatas += "                      <tr>"
                    strdatas += "                          <td>"
                    strdatas += "                              Nutrition"
                    strdatas += "                          </td>"
                    strdatas += "                          <td>"
                    strdatas += "                                   <table style='width: 100%;' class='CommonTable' cellspacing='0' cellpadding='5'>"
                    strdatas += "                                       <tr>"
                    ' Each build flag must be exactly "Y". A DBNull becomes an empty string
                    ' through ToString and is skipped.
                    If oRow("ANC_GYNWELLBUILT").ToString() = "Y" Then
                        strdatas += "                                           <td style='width: 15%;'> Well Built</td>"
                    End If
                    If oRow("ANC_GYNUnderWeight").ToString() = "Y" Then
                        strdatas += "                                           <td style='width: 15%;'> Under Weight</td>"
                    End If
                    If oRow("ANC_GYNOverWeight").ToString() = "Y" Then
                        strdatas += "                                           <td style='width: 15%;'> Over Weight</td>"
                    End If
                    If oRow("ANC_GYNObese").ToString() = "Y" Then
                        strdatas += "                                           <td style='width: 15%;'> Obese</td>"
                    End If
                    If oRow("ANC_GYNMorbidObese").ToString() = "Y" Then
                        strdatas += "                                           <td style='width: 15%;'> Morbid Obese</td>"
                    End If
                    strdatas += "                                       </tr>"
                    strdatas += "                                   </table>"
                    strdatas += "                          </td>"
                    strdatas += "                      </tr>"
                    ' This Therapeutic Diet row reads the ANC_GYN diet flags, a different set of
                    ' columns from the flags behind the earlier Therapeutic Diet card. There are
                    ' eight flags here, each adding one cell when "Y".
                    strdatas += "                      <tr>"
                    strdatas += "                          <td>"
                    strdatas += "                              Therapeutic Diet"
                    strdatas += "                          </td>"
                    strdatas += "                          <td>"
                    strdatas += "                                   <table style='width: 100%;' class='CommonTable' cellspacing='0' cellpadding='5'>"
                    strdatas += "                                       <tr>"
                    If oRow("ANC_GYNDiabeticDiet").ToString() = "Y" Then
                        strdatas += "                                           <td style='padding-right:5px;'> Diabetic Diet</td>"
                    End If
                    If oRow("ANC_GYNIronRich").ToString() = "Y" Then
                        strdatas += "                                           <td style='padding-right:5px;'> Iron Rich Diet</td>"
                    End If
                    If oRow("ANC_GYNRenalDiet").ToString() = "Y" Then
                        strdatas += "                                           <td style='padding-right:5px;'> Renal Diet</td>"
                    End If
                    If oRow("ANC_GYNHighSodium").ToString() = "Y" Then
                        strdatas += "                                           <td style='padding-right:5px;'> High Sodium</td>"
                    End If
                    If oRow("ANC_GYNHighProtein").ToString() = "Y" Then
                        strdatas += "                                           <td style='padding-right:5px;'>High Protein Diet</td>"
                    End If
                    If oRow("ANC_GYNLowFat").ToString() = "Y" Then
                        strdatas += "                                           <td style='padding-right:5px;'> Low Fat Low Cholestrol Diet</td>"
                    End If
                    If oRow("ANC_GYNLowPurine").ToString() = "Y" Then
                        strdatas += "                                           <td style='padding-right:5px;'>Low Purine Diet</td>"
                    End If
                    If oRow("ANC_GYNPCODiet").ToString() = "Y" Then
                        strdatas += "                                           <td style='padding-right:5px;'> PCOS Diet</td>"
                    End If
                    strdatas += "                                       </tr>"
                    strdatas += "                                   </table>"
                    strdatas += "                          </td>"
                    strdatas += "                      </tr>"
                    strdatas += "                  </table>"
                    strdatas += "              </div>"
                    strdatas += "</td>"
                    strdatas += "</tr>"
                    ' The whole gynaecology string is appended in one call, just before the outer
                    ' table is closed.
                    htmlstr.AppendLine(strdatas)
                End If
            End If
            ' This closes the outer table opened at the start of the method; anything appended
            ' after this sits outside it.
            htmlstr.AppendLine("</table>")

            Dim FinalStr As String = ""

            ' The infertility summary is requested with PatientNo, the VisitNo request value,
            ' OPNKey, DoCode and the "ANT" argument. Its string is appended after the closed table
            ' rather than inside it.
            FinalStr = EMR_InfertilitySummary(PatientNo, Request("VisitNo"), OPNKey, DoCode, "ANT")
            ' This is the only write to the response. Nothing is sent until every section has been
            ' built, so a failure anywhere, including inside EMR_InfertilitySummary, leaves the
            ' response without any of this fragment.
            Response.Write(htmlstr.ToString() + FinalStr)
        Catch ex As Exception
            ' The exception is logged with the method name obtained through reflection, its
            ' message and the raw URL, and then swallowed. The caller receives no error, and the
            ' client gets no summary markup from this method.
            locFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
