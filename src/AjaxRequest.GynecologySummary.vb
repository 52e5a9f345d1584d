' Builds a gynecology summary as an HTML fragment and writes it straight to the HTTP response for
' an AJAX caller. The request's EntryFrom value picks the data source: a date-range search, every
' record for the patient, or one visit. Each returned row becomes its own table. Inside it are
' fixed sections: complaints, obstetric history, gynecology history, remarks, history and
' findings, family history and social history. A field row is emitted only when its column is not
' DBNull, and free text is HTML-encoded. Any exception is logged, and a short failure message goes
' out instead of the partial markup.
#Region "Imports"

Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports Cylaza.Mediware.OP.OnlineReports.ClsReports
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data
Imports Cylaza.Mediware.Security
Imports Cylaza.Mediware.CAS.Domain.DoctorBLL
Imports Cylaza.Mediware.CAS.Domain.PatientBLL
Imports SautinSoft
Imports System.IO


#End Region

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


#Region "Gynecology"
    ''' <summary>
    ''' EMR_GynecSummary
    ''' </summary>
    ''' <param name="ptno"></param>
    ''' <param name="VisitNo"></param>
    ''' <param name="opnkey"></param>
    ''' <remarks></remarks>
    Private Sub EMR_GynecSummary(ByVal ptno As String, ByVal VisitNo As String, ByVal opnkey As String, ByVal docode As String)
        ' The same business object serves two calls: the main row fetch below and the per-row
        ' marital status lookup inside the loop.
        Dim _GynecologyBLL As New GynecologyBLL()
        Dim _pGynecologyDt As New DataTable()
        Dim _PatientBLL As New PatientBLL()
        Dim _GenFun As New GenFunction()
        Dim _Conisult As String
        Dim _FDate As String
        Dim _Criteria As New Criteria()
        Dim _DoctorDto As New DoctorDto()
        Dim _DoctorBLL As New DoctorBLL()
        Dim _AppointmentBLL As New AppointmentBLL()
        Dim _result As String = ""

        Dim strsearch As String = ""
        _FDate = ""
        _Conisult = ""
        ' All markup collects here, and nothing reaches the response until the loop has finished.
        ' If an exception is thrown partway through the rows, the half-built HTML is dropped and
        ' the client sees only the failure text from the Catch block.
        Dim _StringBuilder As New System.Text.StringBuilder
        _StringBuilder.Append("")
        Dim iCount As Integer = 1
        ' These start as Nothing, which for Date values in Visual Basic is the type's default
        ' value, not a null reference.
        Dim dtCurrDate As DateTime = Nothing
        Dim ToDate As DateTime = Nothing
        Dim _FromDate As Date = Nothing
        Dim _ToDate As Date = Nothing
        Try
            ' DSEARCH reads the range from the FromD and ToD request values, parsed day-first as
            ' dd/MM/yyyy. "03/04/…" therefore means day 3 of month 4, not month 3.
            If Request("EntryFrom") = "DSEARCH" Then
                ' The parsed values are expected to land in _FromDate and _ToDate. If they do not,
                ' both keep the default Date value they were declared with.
                _GenFun.ConvertToDate(Request("FromD"), _FromDate, "dd/MM/yyyy")
                _GenFun.ConvertToDate(Request("ToD"), _ToDate, "dd/MM/yyyy")
                ' The date-range query is also filtered by the patient number and the doctor code
                ' passed into this method.
                _pGynecologyDt = _GynecologyBLL.GetGynacDataByDate(ptno, _FromDate, _ToDate, docode)
            ElseIf Request("EntryFrom") = "VIEWALL" Then
                ' VIEWALL calls the same date-based method but passes Nothing for both bounds.
                ' Only the patient number and doctor code are given as criteria.
                _pGynecologyDt = _GynecologyBLL.GetGynacDataByDate(ptno, Nothing, Nothing, docode)
            Else
                ' Any other EntryFrom value, including a missing one, falls through to the
                ' single-visit lookup. That lookup is keyed by visit number and opnkey as well as
                ' patient and doctor.
                _pGynecologyDt = _GynecologyBLL.GetGynacData(ptno, VisitNo, opnkey, docode)
            End If

            ' An empty result skips the loop, writes the no-data message and exits before the
            ' final write.
            If _pGynecologyDt.Rows.Count > 0 Then
                ' Every row gets a separate outer table with a 2% top margin. Several visits
                ' returned by a search or view-all request therefore stack vertically, one card
                ' each.
                For i As Integer = 0 To _pGynecologyDt.Rows.Count - 1
                    _StringBuilder.AppendLine("<table style='width:100%;margin-top:2%;'>")
                    ' A date caption is added only in the two multi-record modes, where rows can
                    ' come from different visits. A DBNull VSD_DATE gives an empty caption. The
                    ' invariant culture keeps the dd/MM/yyyy slashes whatever the server's
                    ' regional settings are.
                    If Request("EntryFrom") = "DSEARCH" Or Request("EntryFrom") = "VIEWALL" Then
                        _StringBuilder.AppendLine("<tr><td><div class='SubText'>" & If(IsDBNull(_pGynecologyDt.Rows(i)("VSD_DATE")), "", CDate(_pGynecologyDt.Rows(i)("VSD_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)) & "</div></td></tr>")
                    End If

                    ' This opens the card wrapper, its content div and the inner data table. They
                    ' stay open across every section below and are closed together at the end of
                    ' the row.
                    _StringBuilder.AppendLine("<tr><td><div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                    _StringBuilder.AppendLine("<h4>Gynecology History and complaints <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                    _StringBuilder.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    _StringBuilder.AppendLine("<table class='TableData  TableDataHover' style='width:100%;margin-top:2%;'>")
                    ''Complaint
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("OPC_COMPLAINT")) Then
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Complaint </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("OPC_COMPLAINT")), "", _pGynecologyDt.Rows(i)("OPC_COMPLAINT"))) & "</td></tr>")
                    End If
                    'OutsideInv
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("OPC_OUTSIDEINV")) Then
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>History of Present Complaints </td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("OPC_OUTSIDEINV")), "", _pGynecologyDt.Rows(i)("OPC_OUTSIDEINV"))) & "</td></tr>")
                    End If
                    'PMH
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("CURRMEDI")) Then
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Past Medical History </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("CURRMEDI")), "", _pGynecologyDt.Rows(i)("CURRMEDI"))) & "</td></tr>")
                    End If
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("GYC_FINDINGS")) Then
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Findings </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("GYC_FINDINGS")), "", _pGynecologyDt.Rows(i)("GYC_FINDINGS"))) & "</td></tr>")
                    End If
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("GYC_MEDICINES")) Then
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Medicines </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("GYC_MEDICINES")), "", _pGynecologyDt.Rows(i)("GYC_MEDICINES"))) & "</td></tr>")
                    End If
                    ''Obst History
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("G_VALUE")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("A_VALUE")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("P_VALUE")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("ALIVE")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("OBST_OTHERS")) Then
                        _StringBuilder.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Obst History</div></td></tr>")

                        ' The G, A and P rows use short labels and are left out of the word-wrap
                        ' styling that the free-text rows carry.
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("G_VALUE")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;'>G</td><td>:</td><td>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("G_VALUE")), "", _pGynecologyDt.Rows(i)("G_VALUE"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("A_VALUE")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;'>A</td><td>:</td><td>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("A_VALUE")), "", _pGynecologyDt.Rows(i)("A_VALUE"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("P_VALUE")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;'>P</td><td>:</td><td>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("P_VALUE")), "", _pGynecologyDt.Rows(i)("P_VALUE"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("ALIVE")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;'>Alive</td><td>:</td><td>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("ALIVE")), "", _pGynecologyDt.Rows(i)("ALIVE"))) & "</td></tr>")
                        End If
                        ' OBST_OTHERS is free text, so unlike the short G, A and P values it takes
                        ' the top-aligned, wrapping cell style.
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("OBST_OTHERS")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("OBST_OTHERS")), "", _pGynecologyDt.Rows(i)("OBST_OTHERS"))) & "</td></tr>")
                        End If
                    End If

                    ''Gynec History
                    _StringBuilder.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Gynecology History</div></td></tr>")

                    ' MS_CODE is not shown directly. It is translated through GetMarritalstatus,
                    ' which is called once for the DBNull test and again for the value. A DBNull
                    ' result from that lookup shows as an empty cell.
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("MS_CODE")) Then
                        Dim MSCODE As String = ""
                        MSCODE = IIf(IsDBNull(_GynecologyBLL.GetMarritalstatus(_pGynecologyDt.Rows(i)("MS_CODE"))), "", _GynecologyBLL.GetMarritalstatus(_pGynecologyDt.Rows(i)("MS_CODE")))
                        _StringBuilder.AppendLine("<tr><td style='width:25%;'>Marital Status</td><td>:</td><td>" & HttpUtility.HtmlEncode(MSCODE) & "</td></tr>")
                    End If
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("MENSUS")) Then
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Mensus</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("MENSUS")), "", _pGynecologyDt.Rows(i)("MENSUS"))) & "</td></tr>")
                    End If
                    ' LMP goes through CDate and is printed as a dd/MM/yyyy string in the
                    ' invariant culture. It is a formatted date rather than free text, so it is
                    ' concatenated without HtmlEncode.
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("LMP")) Then
                        _StringBuilder.AppendLine("<tr><td>L M P </td><td>:</td><td>" & IIf(IsDBNull(_pGynecologyDt.Rows(i)("LMP")), "", CDate(_pGynecologyDt.Rows(i)("LMP")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)) & "</td></tr>")
                    End If
                    ' The label reads Contraception, but the value comes from the CONTACEPTION
                    ' column. Any change to the query's column names must keep that exact spelling
                    ' in step with this line.
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("CONTACEPTION")) Then
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Contraception</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("CONTACEPTION")), "", _pGynecologyDt.Rows(i)("CONTACEPTION"))) & "</td></tr>")
                    End If
                    ' PGH_OTHERS is the gynecology-section "Others". Three other sections also
                    ' have an "Others" label, each read from its own column.
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("PGH_OTHERS")) Then
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("PGH_OTHERS")), "", _pGynecologyDt.Rows(i)("PGH_OTHERS"))) & "</td></tr>")
                    End If

                    ' Remarks gets a SubText caption inside the same inner table, not one of the
                    ' blue section headings. The caption and the field row appear together only
                    ' when SPECIAL_COMMENTS has a value.
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("SPECIAL_COMMENTS")) Then
                        _StringBuilder.AppendLine("<tr><td colspan='3'><div class='SubText'>Remarks</div></td></tr>")
                        _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Remarks</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("SPECIAL_COMMENTS")), "", _pGynecologyDt.Rows(i)("SPECIAL_COMMENTS"))) & "</td></tr>")
                    End If

                    ''Hx & F
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("LOCALEXAM")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("PLAN_TREATMENT")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("OTHER_REPORTS")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("US_FINDINGS")) Then
                        _StringBuilder.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>History & Findings</div></td></tr>")

                        If Not IsDBNull(_pGynecologyDt.Rows(i)("LOCALEXAM")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Local Exam</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("LOCALEXAM")), "", _pGynecologyDt.Rows(i)("LOCALEXAM"))) & "</td></tr>")
                        End If
                        'PAsthistory
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("PLAN_TREATMENT")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Past Surgical History</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("PLAN_TREATMENT")), "", _pGynecologyDt.Rows(i)("PLAN_TREATMENT"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("OTHER_REPORTS")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Previous Investigation Reports</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("OTHER_REPORTS")), "", _pGynecologyDt.Rows(i)("OTHER_REPORTS"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("US_FINDINGS")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Ultrasound Findings</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("US_FINDINGS")), "", _pGynecologyDt.Rows(i)("US_FINDINGS"))) & "</td></tr>")
                        End If
                    End If

                    ''FamilyHistory
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("DM")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("HT")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("MALIGNANCY")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("FH_OTHERS")) Then
                        _StringBuilder.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Family History</div></td></tr>")

                        If Not IsDBNull(_pGynecologyDt.Rows(i)("DM")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Diabetes Mellitus</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("DM")), "", _pGynecologyDt.Rows(i)("DM"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("HT")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Hypertension</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("HT")), "", _pGynecologyDt.Rows(i)("HT"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("MALIGNANCY")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Malignancy</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("MALIGNANCY")), "", _pGynecologyDt.Rows(i)("MALIGNANCY"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("FH_OTHERS")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("FH_OTHERS")), "", _pGynecologyDt.Rows(i)("FH_OTHERS"))) & "</td></tr>")
                        End If
                    End If

                    ''SocialHistory
                    If Not IsDBNull(_pGynecologyDt.Rows(i)("BLOOD_DISORDER")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("BLOOD_GROUP")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("RH")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("SMOKING")) Or Not IsDBNull(_pGynecologyDt.Rows(i)("SH_OTHERS")) Then
                        _StringBuilder.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Social History</div></td></tr>")
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("BLOOD_DISORDER")) Then
                            _StringBuilder.AppendLine("<tr><td style='vertical-align:top;'>Blood Disorder</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("BLOOD_DISORDER")), "", _pGynecologyDt.Rows(i)("BLOOD_DISORDER"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("BLOOD_GROUP")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;'>Blood Group</td><td style='vertical-align:top;'>:</td><td>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("BLOOD_GROUP")), "", _pGynecologyDt.Rows(i)("BLOOD_GROUP"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("RH")) Then
                            _StringBuilder.AppendLine("<tr><td style='width:25%;'>Rh</td><td style='vertical-align:top;'>:</td><td>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("RH")), "", _pGynecologyDt.Rows(i)("RH"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("SMOKING")) Then
                            _StringBuilder.AppendLine("<tr><td style='vertical-align:top;'>Smoking</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("SMOKING")), "", _pGynecologyDt.Rows(i)("SMOKING"))) & "</td></tr>")
                        End If
                        If Not IsDBNull(_pGynecologyDt.Rows(i)("SH_OTHERS")) Then
                            _StringBuilder.AppendLine("<tr><td style='vertical-align:top;'>Others</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(_pGynecologyDt.Rows(i)("SH_OTHERS")), "", _pGynecologyDt.Rows(i)("SH_OTHERS"))) & "</td></tr>")
                        End If
                    End If
                    ' This closes, in order, the inner data table, the content div, the card div,
                    ' and the cell and row opened at the card wrapper. The outer per-row table is
                    ' closed next, so the HTML stays balanced for each record.
                    _StringBuilder.AppendLine("</table></div></div></td></tr>")
                    _StringBuilder.AppendLine("</table>")
                Next
            Else
                ' On the no-data path the builder holds only this div. It is written and the
                ' method returns, so the later write is never reached and the response is not
                ' duplicated.
                _StringBuilder.AppendLine("<div id='divNoData'>There is no Gynecology Summary available.</div>")
                Response.Write(_StringBuilder.ToString())
                Exit Sub
            End If
            ' This single write sends the finished fragment for every rendered row at once.
            Response.Write(_StringBuilder.ToString())
        Catch ex As Exception
            ' The log entry records the current method's name, the exception message and the raw
            ' request URL, and passes the exception object itself. The client gets only a fixed
            ' message, with no exception detail.
            Dim _GenFunction As New GenFunction()
            _GenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load EMR_Gynecologysummary .")
        End Try
    End Sub

#End Region

End Class
