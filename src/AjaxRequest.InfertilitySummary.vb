Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.IO
Imports System.String
Imports System.Text
Imports System.Web
Imports System.Globalization
Imports System.Data.OleDb
Imports SautinSoft.RtfToHtml

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "EMR"
    ''' <summary>
    ''' Builds the infertility summary HTML for a patient and doctor. The EntryFrom request value
    ''' picks the source: DSEARCH takes a FromD–ToD range, VIEWALL takes the same range query
    ''' without dates, and anything else takes the single visit named by VisitNo and opnkey. Each
    ''' returned row adds obstetric, pain/clot, examination, semen, remarks and follicular panels
    ''' for its visit, followed by a fixed block of history, examination and advice fields. With
    ''' sFrom equal to ANT the markup is returned; otherwise it is written to the response and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function EMR_InfertilitySummary(ByVal ptno As String, ByVal VisitNo As String, ByVal opnkey As String, ByVal docode As String, Optional ByVal sFrom As String = "") As String
        Dim objInfertiliy As InfertilityBLL = New InfertilityBLL()
        Dim dtInfertility, dtObst, dtSem As New DataTable
        Dim objObstBll As New PatientBLL
        Dim objGen As New GenFunction
        Dim objcriteria As New Criteria
        Dim objDocDto As New DoctorDto
        Dim strPain, strClot, strFollicle As String
        Dim objDocBll As New DoctorBLL()
        Dim ObjAppointBLL As New Domain.AppointmentBLL
        Dim strOldString As String = ""
        Dim strOdporder As String = ""
        Dim strOdp0 As String = ""
        Dim sbInfertility As New StringBuilder("")
        Dim iCnt As Integer = 1
        Dim dtmHOU As New Date
        Dim dtVisit As String
        Dim dtmFromD, dtmToD As Date
        ' BMI_Height holds the square of the height in metres, not a height. Both values are
        ' recalculated for each visit in the clinical evaluation part of the loop.
        Dim BMI_Height As Double
        Dim BMI As Double
        Try
            ' Date-search mode parses FromD and ToD as dd/MM/yyyy into dtmFromD and dtmToD. The
            ' parse results are not checked before the range query runs, so whatever ConvertToDate
            ' leaves in the two dates is what the query receives.
            If Request.Item("EntryFrom") = "DSEARCH" Then
                objGen.ConvertToDate(Request.Item("FromD"), dtmFromD, "dd/MM/yyyy")
                objGen.ConvertToDate(Request.Item("ToD"), dtmToD, "dd/MM/yyyy")
                dtInfertility = objInfertiliy.GetInfertilityDatabyDate(ptno, dtmFromD, dtmToD, docode)

            ElseIf Request.Item("EntryFrom") = "VIEWALL" Then
                ' View-all mode calls the same range query as date search, but passes Nothing for
                ' both date arguments instead of parsed dates.
                dtInfertility = objInfertiliy.GetInfertilityDatabyDate(ptno, Nothing, Nothing, docode)
            Else
                ' Default mode uses the visit number and opnkey passed in as arguments. Because
                ' the loop only overwrites them in the two range modes, these same values feed the
                ' semen and obstetric lookups for every row returned here.
                dtInfertility = objInfertiliy.GetInfertilityData(ptno, VisitNo, opnkey, docode)
            End If
            ' With no rows, all rendering is skipped and control goes to the empty-result handling
            ' in the Else branch at the end of this block.
            If dtInfertility.Rows.Count > 0 Then
                ' The INFERTILITY heading is added only when an ANT caller embeds the summary.
                ' Direct callers get the table without it.
                If sFrom = "ANT" Then
                    sbInfertility.AppendLine("<div class='SubText'>INFERTILITY</div>")
                End If
                Dim cnt As Integer = 0
                ' This is the outer table for the whole summary. Every visit appends rows to it,
                ' and it is closed once after the loop.
                sbInfertility.AppendLine("<table style='width:100%;margin-top:5px;'>")
                For cnt = 0 To dtInfertility.Rows.Count - 1
                    ' In the two multi-visit modes, each row can be a different visit. Its
                    ' VSD_DATE is printed as a heading row, and VisitNo and opnkey are overwritten
                    ' from VSC_SLNO and OPN_KEY. The semen and obstetric lookups that follow read
                    ' these variables, so this assignment must stay before them. The parameters
                    ' are ByVal, so the caller's values do not change.
                    If Request.Item("EntryFrom") = "DSEARCH" Or Request.Item("EntryFrom") = "VIEWALL" Then
                        ' The visit date is formatted dd/MM/yyyy with the invariant culture, so
                        ' the separator does not follow the server culture.
                        sbInfertility.AppendLine("<tr><td><div class='SubText'>" & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("VSD_DATE")), "", CDate(dtInfertility.Rows(cnt).Item("VSD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</div></td></tr>")
                        VisitNo = CStr(dtInfertility.Rows(cnt).Item("VSC_SLNO"))
                        opnkey = CStr(dtInfertility.Rows(cnt).Item("OPN_KEY"))
                    End If
                    'Semen Data
                    dtSem = objInfertiliy.GetSemen_Data(ptno, VisitNo, opnkey, docode)
                    ' Semen and obstetric rows have just been fetched for the current visit. This
                    ' div is opened before any panel and is closed after the follicular study,
                    ' together with the enclosing cell and row.
                    sbInfertility.AppendLine("<div style='margin-top:2px;'>")
                    'Obst Data
                    dtObst = objInfertiliy.GetObst_Data(ptno, VisitNo, opnkey, docode)
                    ' The obstetric history panel is emitted only when the visit has obstetric
                    ' rows. It has an empty first heading over the P-number column, followed by
                    ' eight labelled columns.
                    If dtObst.Rows.Count > 0 Then
                        sbInfertility.AppendLine("<tr><td>")
                        sbInfertility.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        ' The h4 carries the maximize icon with the DocMaximize class. The
                        ' untitled panels below reuse the same heading markup with only the icon.
                        sbInfertility.AppendLine("<h4>Obst H/O" & " <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        sbInfertility.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        sbInfertility.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;margin-top:0px;border-spacing:0;'>")
                        sbInfertility.AppendLine("<tr>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & " Spontaneous Conception" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Treated" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "UPT" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & " Scan" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & " D & C" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Live Birth" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & " Gender" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & " Age" & "</b></td>")
                        sbInfertility.AppendLine("</tr>")
                        For Each dr As DataRow In dtObst.Rows
                            sbInfertility.AppendLine("<tr style='height:25px;'>")
                            ' The first cell prefixes OBST_SLNO with P, so a value of 2 shows as
                            ' P2, and it stays empty when the number is null. The remaining eight
                            ' cells are HTML-encoded text; a null value converts to an empty
                            ' string.
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(dr("OBST_SLNO")), "", "P" & dr("OBST_SLNO")) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("OBST_SPONTANIOUS").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("OBST_TREATED").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("OBST_UPT").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("OBST_SCAN").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("OBST_DC").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("OBST_LBIRTH").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("OBST_SEX").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("OBST_AGE").ToString()) & " </td>")
                            sbInfertility.AppendLine("</tr>")
                        Next
                        ' Closes the obstetric table, both panel divs, and the cell and row opened
                        ' for this panel.
                        sbInfertility.AppendLine("</table></div></div></td></tr>")
                    End If

                    ' The pain and clot panel opens when either value is present, and an identical
                    ' test after both blocks closes it. The two conditions must stay the same, or
                    ' the opening and closing tags stop matching.
                    If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_PAIN")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_CLOT")) Then
                        sbInfertility.AppendLine("<tr><td><div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        sbInfertility.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        sbInfertility.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    End If
                    ' IN_PAIN is a one-letter code: L becomes +, N becomes ++, H becomes +++, S
                    ' becomes Spasmodic and C becomes Congestive.
                    If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_PAIN")) Then
                        If dtInfertility.Rows(cnt).Item("IN_PAIN").ToString = "L" Then
                            strPain = "+"
                        ElseIf dtInfertility.Rows(cnt).Item("IN_PAIN").ToString = "N" Then
                            strPain = "++"
                        ElseIf dtInfertility.Rows(cnt).Item("IN_PAIN").ToString = "H" Then
                            strPain = "+++"
                        ElseIf dtInfertility.Rows(cnt).Item("IN_PAIN").ToString = "S" Then
                            strPain = "Spasmodic"
                        ElseIf dtInfertility.Rows(cnt).Item("IN_PAIN").ToString = "C" Then
                            strPain = "Congestive"
                        End If
                        ' Pain is written as a subtitle div followed directly by the mapped text,
                        ' not inside a table.
                        sbInfertility.AppendLine("<div class='PrintSubTitle'>Pain</div>" & strPain & "")
                    End If
                    ' IN_CLOT uses a different scale from pain: L becomes --, N becomes +, H
                    ' becomes ++ and S becomes +++. The clot entry begins with a line break so it
                    ' sits below the pain entry in the same panel.
                    If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_CLOT")) Then
                        If dtInfertility.Rows(cnt).Item("IN_CLOT").ToString = "L" Then
                            strClot = "--"
                        ElseIf dtInfertility.Rows(cnt).Item("IN_CLOT").ToString = "N" Then
                            strClot = "+"
                        ElseIf dtInfertility.Rows(cnt).Item("IN_CLOT").ToString = "H" Then
                            strClot = "++"
                        ElseIf dtInfertility.Rows(cnt).Item("IN_CLOT").ToString = "S" Then
                            strClot = "+++"
                        End If
                        sbInfertility.AppendLine("<br/><div class='PrintSubTitle'>Clot</div>" & strClot & "")
                    End If
                    If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_PAIN")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_CLOT")) Then
                        ' Closes the pain and clot panel using the same either-present test that
                        ' opened it.
                        sbInfertility.AppendLine("</div></div></td></tr>")
                    End If

                    ' The examination panel opens when any of six fields is present: infertility
                    ' type, laparoscopy date, hysteroscopy cavity, galactorrhea, hirsutism or
                    ' baseline scan. Each section inside then checks its own field, and the
                    ' panel's table and divs are closed at the end of this same block.
                    If Not IsDBNull(dtInfertility.Rows(cnt).Item("INFERTILITY")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_DATE")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_HYS_CAVITY")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_GALACTORHEA")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_HIRSUITISM")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_SCAN")) Then
                        sbInfertility.AppendLine("<tr><td>")
                        sbInfertility.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        sbInfertility.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        sbInfertility.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        ' A three-column table of label, colon and value holds every section of
                        ' this panel. Full-width rows with colspan 3 carry the subtitles and
                        ' single-line sections.
                        sbInfertility.AppendLine("<table class='TableData  TableDataHover' style='width:100%;margin-top:10px;'>")
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("INFERTILITY")) Then
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("INFERTILITY")) Then
                                Dim strinfer As String = ""
                                ' Only the code P reads as Primary; any other non-null value is
                                ' shown as Secondary.
                                If dtInfertility.Rows(cnt).Item("INFERTILITY") = "P" Then
                                    strinfer = "Primary"
                                Else
                                    strinfer = "Secondary"
                                End If
                                sbInfertility.AppendLine("<tr><td style='vertical-align:top;'>Infertility</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & strinfer & "</td></tr>")
                            End If
                            ' The Married for, Trying for, LMP and medical history rows sit inside
                            ' the infertility-type check. They are not shown for a visit whose
                            ' INFERTILITY is null, even when these fields hold data.
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_MYEAR")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_MMONTH")) Then
                                ' Years and months are each added only when present. For example,
                                ' IN_MYEAR 3 with a null IN_MMONTH prints "3 Years " with no month
                                ' part, and both present gives "3 Years 6 Months".
                                sbInfertility.AppendLine("<tr><td style='width:25%;'>Married for </td><td>:</td><td>" & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_MYEAR")), "", dtInfertility.Rows(cnt).Item("IN_MYEAR") & " Years ") & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_MMONTH")), "", dtInfertility.Rows(cnt).Item("IN_MMONTH") & " Months") & "</td></tr>")
                            End If
                            ' Trying for follows the same rule as Married for, using the IN_TYEAR
                            ' and IN_TMONTH columns.
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_TYEAR")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_TMONTH")) Then
                                sbInfertility.AppendLine("<tr><td>Trying for </td><td>:</td><td>" & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_TYEAR")), "", dtInfertility.Rows(cnt).Item("IN_TYEAR") & " Years ") & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_TMONTH")), "", dtInfertility.Rows(cnt).Item("IN_TMONTH") & " Months") & "</td></tr>")
                            End If
                            ' LMP is shown as dd/MM/yyyy with the invariant culture, and only when
                            ' the date is present.
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LMPDATE")) Then
                                sbInfertility.AppendLine("<tr><td>L M P </td><td>:</td><td>" & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_LMPDATE")), "", CDate(dtInfertility.Rows(cnt).Item("IN_LMPDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</td></tr>")
                            End If

                            'medical history
                            If dtInfertility.Rows(cnt).Item("IN_PRESS").ToString = "Y" Or dtInfertility.Rows(cnt).Item("IN_DM").ToString = "Y" Or dtInfertility.Rows(cnt).Item("IN_DB").ToString = "Y" Or dtInfertility.Rows(cnt).Item("IN_THYROID").ToString = "Y" Or dtInfertility.Rows(cnt).Item("IN_ILLNESS").ToString = "Y" Then
                                ' The Medical History subheading appears if any of the five flags
                                ' is Y. A null flag becomes an empty string through ToString and
                                ' counts as not set.
                                sbInfertility.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Medical History</div></td></tr>")
                            End If
                            If dtInfertility.Rows(cnt).Item("IN_PRESS").ToString = "Y" Then
                                ' This row appears only when the flag is Y, so the IIf always
                                ' yields Yes. The encoded detail, when present, is appended after
                                ' a dash, for example "Yes - on treatment". The DM, T B and
                                ' Thyroid rows below repeat the same pattern with their own
                                ' columns.
                                sbInfertility.AppendLine("<tr><td>Pressure</td><td>:</td><td>" & IIf(dtInfertility.Rows(cnt).Item("IN_PRESS").ToString = "Y", "Yes", "No") & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_PRESSDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_PRESSDATA").ToString())) & "</td></tr>")
                            End If
                            If dtInfertility.Rows(cnt).Item("IN_DM").ToString = "Y" Then
                                sbInfertility.AppendLine("<tr><td>DM</td><td>:</td><td>" & IIf(dtInfertility.Rows(cnt).Item("IN_DM").ToString = "Y", "Yes", "No") & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_DMDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_DMDATA").ToString())) & "</td></tr>")
                            End If
                            If dtInfertility.Rows(cnt).Item("IN_DB").ToString = "Y" Then
                                sbInfertility.AppendLine("<tr><td>T B</td><td>:</td><td>" & IIf(dtInfertility.Rows(cnt).Item("IN_DB").ToString = "Y", "Yes", "No") & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_DBDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_DBDATA").ToString())) & "</td></tr>")
                            End If
                            If dtInfertility.Rows(cnt).Item("IN_THYROID").ToString = "Y" Then
                                sbInfertility.AppendLine("<tr><td>Thyroid</td><td>:</td><td>" & IIf(dtInfertility.Rows(cnt).Item("IN_THYROID").ToString = "Y", "Yes", "No") & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_THYROIDDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_THYROIDDATA").ToString())) & "</td></tr>")
                            End If
                            ' Other illness is tested for null first and then compared with Y. Its
                            ' detail cell wraps long text and is top-aligned with the label.
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_ILLNESS")) Then
                                If dtInfertility.Rows(cnt).Item("IN_ILLNESS") = "Y" Then
                                    sbInfertility.AppendLine("<tr><td style='vertical-align:top;'>Other medical Illness</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & IIf(dtInfertility.Rows(cnt).Item("IN_ILLNESS").ToString = "Y", "Yes", "No") & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_ILLNESSDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_ILLNESSDATA").ToString())) & "</td></tr>")
                                End If
                            End If


                        End If
                        ' The laparoscopy section is keyed on its date. The uterus, ovary,
                        ' cystectomy, LOD, tube, adhesion, endometriosis and other rows are
                        ' considered only when that date is present.
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_DATE")) Then
                            'LAPRASCOPY
                            sbInfertility.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Laparoscopy</div></td></tr>")
                            ' The date has already been tested as present, so it is formatted
                            ' dd/MM/yyyy with the invariant culture.
                            sbInfertility.AppendLine("<tr><td>Date</td><td>:</td><td>" & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_DATE")), "", CDate(dtInfertility.Rows(cnt).Item("IN_LAP_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</td></tr>")
                            ' The uterus and both ovaries print their encoded value, then their
                            ' detail column after a dash when the detail is not null. For example,
                            ' "Normal - mobile".
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_UTRUS")) Then
                                sbInfertility.AppendLine("<tr><td>Uterus</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_UTRUS").ToString()) & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_UTRUSDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_UTRUSDATA").ToString())) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_ROVARY")) Then
                                sbInfertility.AppendLine("<tr><td>Right Overy</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_ROVARY").ToString()) & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_ROVARYDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_ROVARYDATA").ToString())) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_LOVARY")) Then
                                sbInfertility.AppendLine("<tr><td>Left Overy</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_LOVARY").ToString()) & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_LOVARYDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_LOVARYDATA").ToString())) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_CYSTECTOMY")) Then
                                ' Cystectomy, the tubes, adhesion and endometriosis each print one
                                ' encoded value with no detail column.
                                sbInfertility.AppendLine("<tr><td>Cystectomy</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_CYSTECTOMY").ToString()) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_LOD")) Then
                                ' LOD prints Yes for Y and No for any other non-null value.
                                sbInfertility.AppendLine("<tr><td>L O D</td><td>:</td><td>" & IIf(dtInfertility.Rows(cnt).Item("IN_LAP_LOD").ToString = "Y", "Yes", "No") & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_RTUBE")) Then
                                sbInfertility.AppendLine("<tr><td>Right Tube </td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_RTUBE").ToString()) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_LTUBE")) Then
                                sbInfertility.AppendLine("<tr><td>Left Tube </td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_LTUBE").ToString()) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_ADHESION")) Then
                                sbInfertility.AppendLine("<tr><td>Adhesion</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_ADHESION").ToString()) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_LAP_ENDOMETRIOSIS")) Then
                                sbInfertility.AppendLine("<tr><td>Endometriosis</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_LAP_ENDOMETRIOSIS").ToString()) & "</td></tr>")
                            End If
                            ' IFC_SURLSOTHER supplies the free-text Other row of the laparoscopy
                            ' section, with wrapping for long text.
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFC_SURLSOTHER")) Then
                                sbInfertility.AppendLine("<tr><td style='vertical-align:top;'>Other</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFC_SURLSOTHER").ToString()) & "</td></tr>")
                            End If
                        End If

                        ' The hysteroscopy line joins the cavity value and IN_HYS_CAVITYDATA with
                        ' a dash. The data column is not null-checked; a null converts to an empty
                        ' string, so the line then ends with the dash.
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_HYS_CAVITY")) Then
                            'HYSTROSCOPY
                            sbInfertility.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Hysteroscopy</div></td></tr>")
                            sbInfertility.AppendLine("<tr><td colspan='3'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_HYS_CAVITY").ToString()) & " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_HYS_CAVITYDATA").ToString()) & "</td></tr>")

                        End If
                        ' Galactorrhea and hirsutism each print their encoded value as a single
                        ' full-width line under their own subheading.
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_GALACTORHEA")) Then
                            'GALACTORHEA
                            sbInfertility.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Galactorrhea</div></td></tr>")
                            sbInfertility.AppendLine("<tr><td colspan='3'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_GALACTORHEA").ToString()) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_HIRSUITISM")) Then
                            'HIRSUITISM
                            sbInfertility.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Hirsutism</div></td></tr>")
                            sbInfertility.AppendLine("<tr><td colspan='3'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_HIRSUITISM").ToString()) & "</td></tr>")
                        End If
                        ' The baseline scan section is keyed on IN_BAS_SCAN, and the same value is
                        ' then printed as the Base Line row. The uterus and ovary rows add their
                        ' detail columns after a dash, using the column names exactly as the query
                        ' returns them.
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_SCAN")) Then
                            'BASELINE SCAN
                            sbInfertility.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Baseline Scan</div></td></tr>")

                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_SCAN")) Then
                                sbInfertility.AppendLine("<tr><td>Base Line </td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_BAS_SCAN").ToString()) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_UTRUS")) Then
                                sbInfertility.AppendLine("<tr><td>Uterus</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_BAS_UTRUS").ToString()) & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_UTRYSDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_BAS_UTRYSDATA").ToString())) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_ROVARY")) Then
                                sbInfertility.AppendLine("<tr><td>Right Overy</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_BAS_ROVARY").ToString()) & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_ROVARYDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_BAS_ROVARYDATA").ToString())) & "</td></tr>")
                            End If
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_LOVARY")) Then
                                sbInfertility.AppendLine("<tr><td>Left Overy</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_BAS_LOVARY").ToString()) & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_BAS_LOVARYDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_BAS_LOVARYDATA").ToString())) & "</td></tr>")
                            End If
                            ' IFC_SURBSOTHER supplies the free-text Others row of the baseline
                            ' section.
                            If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFC_SURBSOTHER")) Then
                                sbInfertility.AppendLine("<tr><td style='vertical-align:top;'>Others</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFC_SURBSOTHER").ToString()) & "</td></tr>")
                            End If
                        End If
                        ' Closes the examination panel's table and both divs, plus the cell and
                        ' row opened with it.
                        sbInfertility.AppendLine("</table></div></div></td></tr>")

                    End If
                    ' The semen analysis panel lists every row fetched for this visit in a
                    ' twelve-column table, in the order GetSemen_Data returns them.
                    If dtSem.Rows.Count > 0 Then
                        sbInfertility.AppendLine("<tr><td>")
                        sbInfertility.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        sbInfertility.AppendLine("<h4>Semen Analysis" & "<img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        sbInfertility.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        sbInfertility.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;margin-top:0px;border-spacing:0;'>")
                        sbInfertility.AppendLine("<tr>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Sl#" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Date" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Volume" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Viscosity" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & " Total sperm count" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Active Motile" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Sluggish Motile" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Dead" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "PUS" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "RBC" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Normal" & "</b></td>")
                        sbInfertility.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>" & "Abnormal" & "</b></td>")
                        sbInfertility.AppendLine("</tr>")
                        For Each dr As DataRow In dtSem.Rows
                            sbInfertility.AppendLine("<tr style='height:25px;'>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISN_SLNO").ToString()) & " </td>")
                            ' ISD_DATE is formatted dd/MM/yyyy with the invariant culture.
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(dr("ISD_DATE")), "", CDate(dr("ISD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISC_VOLUME").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISC_VISCOSITY").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISC_TOTSPERMCNT").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISN_ACTIVEMOT").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISN_SLUGGMOT").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISN_DEAD").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISC_PUS").ToString()) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & HttpUtility.HtmlEncode(dr("ISC_RBC").ToString()) & " </td>")
                            ' The normal and abnormal values go through Val, which keeps only the
                            ' leading number. So 45% prints as 45, text without a leading digit
                            ' prints as 0, and a null value prints empty.
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(dr("ISN_NORMAL")), "", Val(dr("ISN_NORMAL").ToString())) & " </td>")
                            sbInfertility.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(dr("ISN_ABNORMAL")), "", Val(dr("ISN_ABNORMAL").ToString())) & " </td>")
                            sbInfertility.AppendLine("</tr>")
                        Next
                        sbInfertility.AppendLine("</table></div></div></td></tr>")
                    End If

                    ' The remarks and morphology panel opens when either field is present. Its
                    ' closing tags are added inside the same block.
                    If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_SEMREMARKS")) Or Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_MORPHOLOGY")) Then
                        sbInfertility.AppendLine("<tr><td>")
                        sbInfertility.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        sbInfertility.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        sbInfertility.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        ' Remarks and morphology are subtitle divs followed by encoded text, not
                        ' table rows.
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_SEMREMARKS")) Then
                            sbInfertility.AppendLine("<div class='PrintSubTitle'>Remarks</div>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_SEMREMARKS").ToString()) & "")
                        End If
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IN_MORPHOLOGY")) Then
                            ' Morphology appends its detail column after a dash when present, for
                            ' example "Abnormal - head defects".
                            sbInfertility.AppendLine("<div class='PrintSubTitle'>Morphology</div>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_MORPHOLOGY").ToString()) & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IN_MORPHOLOGYDATA")), "", " - " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IN_MORPHOLOGYDATA").ToString())) & "")

                        End If
                        sbInfertility.AppendLine("</div></div></tr></td>")
                    End If

                    ' The follicular study panel is keyed on IFD_FSDATE. Its date row is always
                    ' printed, while the day, endometrium, ovary, plan and remarks rows appear
                    ' only when their values are present.
                    If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFD_FSDATE")) Then
                        sbInfertility.AppendLine("<tr><td>")
                        sbInfertility.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        sbInfertility.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        sbInfertility.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        sbInfertility.AppendLine("<div class='PrintSubTitle'>Follicular Study</div>")
                        sbInfertility.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                        sbInfertility.AppendLine("<tr><td style='width:25%;'>Date</td><td>:</td><td>" & IIf(IsDBNull(dtInfertility.Rows(cnt).Item("IFD_FSDATE")), "", CDate(dtInfertility.Rows(cnt).Item("IFD_FSDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</td></tr>")
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFN_FSDAY")) Then
                            sbInfertility.AppendLine("<tr><td>Day</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFN_FSDAY").ToString()) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFN_FSENDOM")) Then
                            ' Endometrium joins the measurement and IFC_FSUNIT with a space, so 8
                            ' and mm print as "8 mm". The unit is not null-checked and prints
                            ' empty when it is missing.
                            sbInfertility.AppendLine("<tr><td>Endometrium</td><td>:</td><td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFN_FSENDOM").ToString()) & " " & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFC_FSUNIT").ToString()) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFC_FSROV")) Then
                            ' The ovary, plan-of-management and remarks rows wrap long text and
                            ' keep their labels top-aligned.
                            sbInfertility.AppendLine("<tr><td style='vertical-align:top;'>Right Overy</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFC_FSROV").ToString()) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFC_FSLOV")) Then
                            sbInfertility.AppendLine("<tr><td style='vertical-align:top;'>Left Overy</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFC_FSLOV").ToString()) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFC_FSPOM")) Then
                            sbInfertility.AppendLine("<tr><td style='vertical-align:top;'>Plan of management</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFC_FSPOM").ToString()) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtInfertility.Rows(cnt).Item("IFC_FSREMARKS")) Then
                            sbInfertility.AppendLine("<tr><td style='vertical-align:top;'>Remarks</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt).Item("IFC_FSREMARKS").ToString()) & "</td></tr>")
                        End If
                        ' Closes the follicular table and its two divs; no cell or row close is
                        ' added here.
                        sbInfertility.AppendLine("</table></div></div>")
                    End If

                    ' Closes the div opened right after the visit's data was fetched, then the
                    ' cell and row that enclose it.
                    sbInfertility.AppendLine("</div>")
                    sbInfertility.AppendLine("</td></tr>")
                    ' The detail block is assembled as a plain string for each visit and appended
                    ' once. Unlike the panels above, it is written for every row whether or not
                    ' its fields hold data. Text fields are HTML-encoded, while the P, L, A and E
                    ' counts, weight and height are inserted as they are.
                    Dim sbTemp As String = ""

                    ' The block opens its own row and cell and a padded div with id
                    ' divInfertility. When there are several visits, each one repeats that id.
                    sbTemp = sbTemp & "<tr><td>"
                    sbTemp = sbTemp & "   <div id='divInfertility' style='width: 100%; padding: 10px;"
                    sbTemp = sbTemp & "                       box-sizing: border-box;'>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Chief Complaints"
                    sbTemp = sbTemp & "                               </td>"
                    ' Null text fields become empty cells, because DBNull converts to an empty
                    ' string before encoding.
                    sbTemp = sbTemp & "                               <td style='width: 80%;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_CHIEFCOMPLAINT").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Married Life"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_MARRIEDLIFR").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Medical History"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_MEDICALHISTORY").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Surgical History"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_SURGICALHISTORY").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Previous Infertility Treatment"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_PREVTREATMENT").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <div class='SubText'>"
                    ' Each section uses a SubText heading followed by a label-value table whose
                    ' first column is 20% wide.
                    sbTemp = sbTemp & "                           MENSTRUAL HISTORY</div>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   LMP"
                    sbTemp = sbTemp & "                               </td>"
                    ' LMP and PMP go through GetDateString as dd/MM/yyyy only when present; a null
                    ' date gives an empty cell.
                    If Not IsDBNull(dtInfertility.Rows(cnt)("IFD_LMP")) Then
                        sbTemp = sbTemp & "                               <td>" & objGen.GetDateString(CDate(dtInfertility.Rows(cnt)("IFD_LMP")), "dd/MM/yyyy") & "</td>"
                    Else
                        sbTemp = sbTemp & "                               <td></td>"
                    End If
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   PMP"
                    sbTemp = sbTemp & "                               </td>"
                    If Not IsDBNull(dtInfertility.Rows(cnt)("IFD_PMP")) Then
                        sbTemp = sbTemp & "                               <td>" & objGen.GetDateString(CDate(dtInfertility.Rows(cnt)("IFD_PMP")), "dd/MM/yyyy") & "</td>"
                    Else
                        sbTemp = sbTemp & "                               <td></td>"
                    End If
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <div class='SubText'>"
                    sbTemp = sbTemp & "                           CYCLES</div>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>" & IIf(dtInfertility.Rows(cnt)("IFC_CYCLE").ToString() = "R", "Regular", IIf(dtInfertility.Rows(cnt)("IFC_CYCLE").ToString() = "I", "Irregular", "")) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Remarks"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_CYCLEREMARKS").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <div class='SubText'>"
                    sbTemp = sbTemp & "                           OBSTETRICS HISTORY</div>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   P"
                    sbTemp = sbTemp & "                               </td>"
                    ' The parity counts P, L, A and E are written as ToString returns them,
                    ' without encoding.
                    sbTemp = sbTemp & "                               <td>" & dtInfertility.Rows(cnt)("IFN_P").ToString() & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   L"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & dtInfertility.Rows(cnt)("IFN_L").ToString() & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   A"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & dtInfertility.Rows(cnt)("IFN_A").ToString() & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   E"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & dtInfertility.Rows(cnt)("IFN_E").ToString() & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    ' LCB, family history and drug history sit in a separate table with no
                    ' heading, directly after the obstetric counts.
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   LCB"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_LCB").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Family History"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_FAMILYHISTORY").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Drug History"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_DRUGHISTORY").ToString()) & " </td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <div class='SubText'>"
                    sbTemp = sbTemp & "                           DETAILS OF HUSBAND</div>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Age"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IN_HUSAGE").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Smoking"
                    sbTemp = sbTemp & "                               </td>"
                    ' Smoking code Y shows Yes, N shows No, and any other value leaves the cell
                    ' blank.
                    sbTemp = sbTemp & "                               <td>" & IIf(dtInfertility.Rows(cnt)("IFC_SMOKING").ToString() = "Y", "Yes", IIf(dtInfertility.Rows(cnt)("IFC_SMOKING").ToString() = "N", "No", "")) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Remarks"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_INFERTREMARKS").ToString()) & " </td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Alcoholic"
                    sbTemp = sbTemp & "                               </td>"
                    ' Alcohol code A shows Alcoholic, N shows Non-Alcoholic and O shows
                    ' Occasional; other values print nothing.
                    sbTemp = sbTemp & "                               <td>" & IIf(dtInfertility.Rows(cnt)("IFC_ALCOHOLIC").ToString() = "A", "Alcoholic", IIf(dtInfertility.Rows(cnt)("IFC_ALCOHOLIC").ToString() = "N", "Non-Alcoholic", IIf(dtInfertility.Rows(cnt)("IFC_ALCOHOLIC").ToString() = "O", "Occasional", ""))) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Past Medical History"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_PASTMEDHISTORY").ToString()) & " </td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Past Surgical History"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_PASTSURGHISTORY").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <div class='SubText'>"
                    sbTemp = sbTemp & "                           SEXUAL FUNCTION</div>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Dyspareunia"
                    sbTemp = sbTemp & "                               </td>"
                    ' Dyspareunia, coital dysfunction and knowledge of fertile period share one
                    ' mapping: A shows Absent, P shows Present, and anything else is blank.
                    sbTemp = sbTemp & "                               <td>" & IIf(dtInfertility.Rows(cnt)("IFC_DYSPAREUNIA").ToString() = "A", "Absent", IIf(dtInfertility.Rows(cnt)("IFC_DYSPAREUNIA").ToString() = "P", "Present", "")) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Coital dysfunction"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & IIf(dtInfertility.Rows(cnt)("IFC_COITALDYSINFUNCTION").ToString() = "A", "Absent", IIf(dtInfertility.Rows(cnt)("IFC_COITALDYSINFUNCTION").ToString() = "P", "Present", "")) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Knowledge of fertile period"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & IIf(dtInfertility.Rows(cnt)("IFC_KNOWLEDGE").ToString() = "A", "Absent", IIf(dtInfertility.Rows(cnt)("IFC_KNOWLEDGE").ToString() = "P", "Present", "")) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <div class='SubText'>"
                    sbTemp = sbTemp & "                           CLINICAL EVALUATION</div>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Weight"
                    sbTemp = sbTemp & "                               </td>"
                    ' Weight and height are printed raw with fixed kg and cm labels. The same
                    ' column values feed the BMI calculation below.
                    sbTemp = sbTemp & "                               <td style='width: 10%;'>" & dtInfertility.Rows(cnt)("IFN_WEIGHT").ToString() & " kg</td>"
                    sbTemp = sbTemp & "                               <td style='width: 15%;'>"
                    sbTemp = sbTemp & "                                   Height "
                    sbTemp = sbTemp & "                                   " & dtInfertility.Rows(cnt)("IFN_HEIGHT").ToString() & " cm"
                    sbTemp = sbTemp & "                               </td>"
                    'BMI Calculation
                    BMI = 0
                    ' BMI is reset to 0 just above, so a visit missing weight or height shows 0.00
                    ' rather than an earlier visit's figure. Both statements after Then belong to
                    ' the single-line If. Val reads the leading number, the height in centimetres
                    ' is divided by 100 and squared, and the weight is divided by that square.
                    ' Example: 60 kg and 160 cm give 1.6 × 1.6 = 2.56, then 60 / 2.56 = 23.4375.
                    If Val(dtInfertility.Rows(cnt)("IFN_WEIGHT").ToString()) > 0 And Val(dtInfertility.Rows(cnt)("IFN_HEIGHT").ToString()) > 0 Then BMI_Height = Val(dtInfertility.Rows(cnt)("IFN_HEIGHT").ToString()) / 100 * (Val(dtInfertility.Rows(cnt)("IFN_HEIGHT").ToString()) / 100) : BMI = Val(dtInfertility.Rows(cnt)("IFN_WEIGHT").ToString()) / (BMI_Height)
                    sbTemp = sbTemp & "                               <td style='width: 55%;'>"
                    sbTemp = sbTemp & "                                   BMI"
                    ' FormatNumber rounds to two decimals using the current culture, so 23.4375
                    ' prints as 23.44.
                    sbTemp = sbTemp & "                                   " & FormatNumber(BMI, 2) & " (kg/m<sup>2</sup>)"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   General Examination"
                    sbTemp = sbTemp & "                               </td>"
                    ' General, breast and abdominal examination follow the BMI row as encoded free
                    ' text.
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_GENERALEXAM").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Breast Examination"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_BREASTEXAM").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Abdominal Examination"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_ABDOMINALEXAM").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <div class='SubText'>"
                    sbTemp = sbTemp & "                           LOCAL EXAMINATION</div>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   SUI"
                    sbTemp = sbTemp & "                               </td>"
                    ' SUI uses the same A/P mapping as the sexual function fields.
                    sbTemp = sbTemp & "                               <td>" & IIf(dtInfertility.Rows(cnt)("IFC_SUI").ToString() = "A", "Absent", IIf(dtInfertility.Rows(cnt)("IFC_SUI").ToString() = "P", "Present", "")) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Remarks"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_LOCALREMARKS").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Vulva"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_VULVA").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Vagina"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_VAGINA").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Per Speculum"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_PERSPECULUM").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Per Vaginal Examination"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_PERVIGINALEXAM").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <div class='SubText'>"
                    sbTemp = sbTemp & "                           INVESTIGATIONS</div>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    ' Investigations are laid out three to a row: blood, urine and USG, then semen
                    ' analysis and HSG, with two empty cells filling the second row.
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Blood"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_BLOOD").ToString()) & "</td>"
                    sbTemp = sbTemp & "                               <td style='width: 10%; text-align: right;'>"
                    sbTemp = sbTemp & "                                   Urine"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_URINE").ToString()) & "</td>"
                    sbTemp = sbTemp & "                               <td style='width: 10%; text-align: right;'>"
                    sbTemp = sbTemp & "                                   USG"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_USG").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Semen Analysis"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_SEMEN").ToString()) & "</td>"
                    sbTemp = sbTemp & "                               <td style='width: 10%; text-align: right;'>"
                    sbTemp = sbTemp & "                                   HSG"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_HSG").ToString()) & "</td>"
                    sbTemp = sbTemp & "                               <td style='width: 10%;'>"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                       <table style='width: 100%;'>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Diagnsosis"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_DISGNOSIS").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Nutritional Status"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>"
                    ' Nutritional status and therapeutic diet are nested tables whose single row
                    ' gets one cell for each flag set to Y.
                    sbTemp = sbTemp & "                                   <table style='width: 100%;' class='CommonTable' cellspacing='0' cellpadding='5'>"
                    sbTemp = sbTemp & "                                       <tr>"
                    ' Each nutritional flag set to Y adds its own cell, in this fixed order. When
                    ' none is set, the inner row stays empty.
                    If dtInfertility.Rows(cnt)("IFC_WELLBUILT").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Well Built</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_UNDERWEIGHT").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Under Weight</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_OVERWEIGHT").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Over Weight</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_OBESE").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Obese</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_MORBIDOBESE").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Morbid Obese</td>"
                    End If
                    sbTemp = sbTemp & "                                       </tr>"
                    sbTemp = sbTemp & "                                   </table>"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Therapeutic Diet"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   <table style='width: 100%;' class='CommonTable' cellspacing='0' cellpadding='5'>"
                    sbTemp = sbTemp & "                                       <tr>"
                    ' Therapeutic diets follow the same pattern as nutritional status, with one
                    ' cell for each diet flag that equals Y.
                    If dtInfertility.Rows(cnt)("IFC_DIABETICDIET").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Diabetic Diet</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_PCODIET").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> PCOS Diet</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_IRONRICH").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Iron Rich Diet</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_LOWSODIUM").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Low Sodium Diet</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_LOWCHOLESTROL").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'> Low Cholestrol</td>"
                    End If
                    If dtInfertility.Rows(cnt)("IFC_HIGHPROTEIN").ToString() = "Y" Then
                        sbTemp = sbTemp & "                                           <td style='width: 15%;'>High Protein Diet</td>"
                    End If
                    sbTemp = sbTemp & "                                       </tr>"
                    sbTemp = sbTemp & "                                   </table>"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td style='width: 20%;'>"
                    sbTemp = sbTemp & "                                   Advice"
                    sbTemp = sbTemp & "                               </td>"
                    ' Advice and follow-up are the last two rows of the block, both encoded free
                    ' text.
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_ADVICE").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                           <tr>"
                    sbTemp = sbTemp & "                               <td>"
                    sbTemp = sbTemp & "                                   Follow up"
                    sbTemp = sbTemp & "                               </td>"
                    sbTemp = sbTemp & "                               <td>" & HttpUtility.HtmlEncode(dtInfertility.Rows(cnt)("IFC_FOLLOWUP").ToString()) & "</td>"
                    sbTemp = sbTemp & "                           </tr>"
                    sbTemp = sbTemp & "                       </table>"
                    sbTemp = sbTemp & "                   </div>"
                    sbTemp = sbTemp & "</td></tr>"
                    ' The finished detail block for this visit is appended to the summary as one
                    ' line.
                    sbInfertility.AppendLine(sbTemp)
                Next
                ' Closes the outer table after all visits.
                sbInfertility.AppendLine("</table>")
            Else
                ' With no rows, an ANT caller gets an empty string and no heading. Any other
                ' caller gets a no-data message written to the response, and the function returns
                ' Nothing.
                If sFrom = "ANT" Then
                    Return ""
                Else
                    sbInfertility.AppendLine("<div id='divNoData'>There is no Infertility Summary available.</div>")
                    Response.Write(sbInfertility.ToString())
                    Exit Function
                End If
            End If
            ' Embedded callers receive the markup as the return value. Otherwise it is written to
            ' the response and nothing is returned.
            If sFrom = "ANT" Then
                Return sbInfertility.ToString()
            Else
                Response.Write(sbInfertility.ToString())
            End If
        Catch ex As Exception
            ' On any failure the partial markup is dropped. The exception is logged with the
            ' method name and raw URL, and a failure message is written to the response even for
            ' ANT callers, who then get Nothing back.
            Dim objGenLog As New GenFunction
            objGenLog.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load EMR_Infertilitysummary .")
        End Try
    End Function

#End Region
End Class
