Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Data
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.IO.MemoryStream
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Text
Imports System.Math
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lists department heads for Spcode filtered by sFilter. Each entry's href calls
    ''' InsertHeadOfDepartment with code, name, mobile, email, qualification and registration
    ''' number, plus the control id when given. Every value passes through JsArg.
    ''' </summary>
    Private Sub EMR_GetHeadofDepartment(ByVal Spcode As String, ByVal sFilter As String)
        Dim objGenFunction As New GenFunction
        Dim objBLL As New DoctorBLL
        Dim dtDoct As New DataTable
        Dim Html As New StringBuilder
        Try

            Dim sCtrlID As String = ""
            dtDoct = objBLL.EMR_GetDepartmentHead(Spcode, sFilter)

            ' ctrlId is copied only when the request has it. An empty value is treated the same as
            ' a missing one by the IsNullOrEmpty test below.
            If Not IsNothing(Request("ctrlId")) Then
                sCtrlID = Request("ctrlId")
            End If
            If dtDoct.Rows.Count > 0 Then
                Html.AppendLine("<Ul>")
            End If

            Dim nIndex As Integer = Nothing
            Dim arr() As String = Nothing
            Dim ResultString As String = ""

            For Each dr As DataRow In dtDoct.Rows
                ' sFilter is split on single spaces and each word is highlighted separately, so
                ' "ravi kumar" marks both words. Repeated spaces produce empty pieces, which the
                ' Length check skips.
                arr = sFilter.Split(New Char() {" "c})
                ResultString = dr("DOC_NAME").ToString

                For nIndex = 0 To arr.Count - 1
                    If arr(nIndex).Length > 0 Then
                        ' Matches are marked with the plain-text template "<<{0}>>" rather than
                        ' markup so the whole name can be HTML-encoded afterwards.
                        ResultString = GenFunction.HighlightWord(ResultString, arr(nIndex), "<<{0}>>")
                    End If
                Next
                ' Encoding before inserting markup keeps any angle brackets or ampersands in the
                ' name literal. Only the encoded marker pairs then become the red span. For
                ' example, "<<RAV>>I" encodes to "&lt;&lt;RAV&gt;&gt;I" and ends as "<span
                ' style='color:red'>RAV</span>I".
                ResultString = HttpUtility.HtmlEncode(ResultString)
                ResultString = ResultString.Replace("&lt;&lt;", "<span style='color:red'>")
                ResultString = ResultString.Replace("&gt;&gt;", "</span>")

                If Not String.IsNullOrEmpty(sCtrlID) Then
                    Html.AppendLine("<li><a href=""javascript:InsertHeadOfDepartment('" & JsArg(dr("DO_CODE").ToString().Trim()) & "','" & JsArg(dr("DOC_NAME").ToString().Trim()) & "','" & JsArg(dr("DOC_MOBILE").ToString().Trim()) & "','" & JsArg(dr("DOC_EMAIL").ToString().Trim()) & "','" & JsArg(dr("DOC_QUAL").ToString().Trim()) & "','" & JsArg(dr("DOC_REGNO").ToString().Trim()) & "','" & JsArg(sCtrlID) & "');"">" & ResultString & "</a></li>")
                Else
                    Html.AppendLine("<li><a href=""javascript:InsertHeadOfDepartment('" & JsArg(dr("DO_CODE").ToString().Trim()) & "','" & JsArg(dr("DOC_NAME").ToString().Trim()) & "','" & JsArg(dr("DOC_MOBILE").ToString().Trim()) & "','" & JsArg(dr("DOC_EMAIL").ToString().Trim()) & "','" & JsArg(dr("DOC_QUAL").ToString().Trim()) & "','" & JsArg(dr("DOC_REGNO").ToString().Trim()) & "');"">" & ResultString & "</a></li>")
                End If
            Next
            If dtDoct.Rows.Count > 0 Then
                Html.AppendLine("</Ul>")
            End If
            Response.Write(Html.ToString())
        Catch ex As Exception
        Finally
            dtDoct.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Lists blood bank discard reasons matching sWord. Each entry calls InsertDiscardReason with
    ''' RSC_DESC and RS_CODE, and an empty result writes nothing.
    ''' </summary>
    Private Sub GetDiscardReason(ByVal sWord As String)
        Dim objFunc As New GenFunction
        Dim objBloodBankBLL As New BloodBankBLL
        Dim DtTable As DataTable = New DataTable
        Dim sResult As New StringBuilder

        Try
            DtTable = objBloodBankBLL.GetDiscardReason(sWord)

            ' Nothing as an Integer is 0, so this test is Rows.Count > 0.
            If DtTable.Rows.Count > Nothing Then
                sResult.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In DtTable.Rows
                sResult.AppendLine("<li><a href=""javascript:InsertDiscardReason('" & dr("RSC_DESC") & "','" & dr("RS_CODE") & "');"">" & GenFunction.HighlightWord(dr("RSC_DESC").ToString(), sWord, "") & "</a></li>")
            Next
            If DtTable.Rows.Count > Nothing Then
                sResult.AppendLine("</Ul>")
            End If

            Response.Write(sResult.ToString())

        Catch ex As Exception
            ' Failures are logged with the method name and the raw URL. The response stays empty
            ' because the write happens last.
            objFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes select options for outlets of type "U" belonging to the HoCode held in session, which
    ''' LD_SetMHCode stores. If that key is absent, Trim yields an empty string. A
    ''' "----Select------" option with value 0 always comes first, so the dropdown is never empty.
    ''' </summary>
    Sub SetLaundryOutlets(ByVal mhcode As String)
        Dim dtOutlets As New DataTable
        Dim objBLL As New TheaterBLL
        Dim ORHtml As New StringBuilder

        dtOutlets = objBLL.Getoutlets("U", Trim(Session("HoCode")))
        ORHtml.AppendLine("<Option value=" & 0 & ">----Select------</Option>")
        If dtOutlets.Rows.Count > 0 Then
            For Each drrow As DataRow In dtOutlets.Rows
                ORHtml.AppendLine("<Option value=" & drrow("OU_CODE").ToString & ">" & drrow("OUC_DESC").ToString & "</Option>")
            Next
        End If
        ' Response.Write receives the StringBuilder itself and writes its ToString text.
        Response.Write(ORHtml)

    End Sub

    ''' <summary>
    ''' Session.Add overwrites any existing entry with the same key. Calling this again therefore
    ''' replaces HoCode, OutletCode and OutletName for later requests in the session, such as
    ''' SetLaundryOutlets. It returns MHCode unchanged.
    ''' </summary>
    Private Function LD_SetMHCode(ByVal MHCode As String, ByVal CNRCode As String, ByVal countername As String) As String

        Session.Add("HoCode", MHCode)
        Session.Add("OutletCode", CNRCode)
        Session.Add("OutletName", countername)
        LD_SetMHCode = MHCode

    End Function

    ''' <summary>
    ''' Builds up to three sections for one patient visit: a diet details table, an NPO event list
    ''' and a stop diet table. Each section appears only when its lookup returns rows, and the
    ''' result is written to the response. There is no exception handling here, so lookup failures
    ''' propagate to the caller.
    ''' </summary>
    Private Sub DT_LoadDietSummary(ByVal sPatientNo As String, ByVal VisitIpNo As String, ByVal OPIP As String)

        Dim ClassDbFunctions As New ClassDbFunctions
        Dim objEmrBLL As New EMRItemBLL
        Dim DietSummaryHTML As New StringBuilder
        Dim objDiagnosisBLL As DiagnosisBLL
        Dim OpDto As NPODto
        Dim dtNpo As New DataTable
        Dim dtDietStop As DataTable
        Dim OpConsultdto As New OpConsultDto
        Dim opbl As New OpConsultBLL
        Dim Diethtml As New StringBuilder
        Dim settingsDto As New HospitalSettingsDto
        Dim settingsbl As New SettingsBLL
        Dim DynBll As New DynBLL
        Dim dtdiet, dtDietSupply As New DataTable
        Dim InPatDietBookingDto As New InPatDietBookingDto
        Dim InPatDietBookingBLL As New InPatDietBookingBLL
        Dim dtDietItems As New DataTable
        Dim InPatDietBookingBLL1 As New InPatDietBookingBLL
        Dim objGenFunc As New GenFunction
        Dim brec As Boolean
        InPatDietBookingDto.PatientNo = sPatientNo
        InPatDietBookingDto.InPatNo = VisitIpNo
        ' Each diet master row is one booking keyed by DietSlno. Its supply rows come from a
        ' separate LoadDietDetails call inside the loop.
        dtdiet = InPatDietBookingBLL.LoadDietmasterDetails(InPatDietBookingDto)
        Dim berectrl As Boolean
        Dim Bookeddate, compdate As Date
        If dtdiet IsNot Nothing AndAlso dtdiet.Rows.Count > 0 Then
            DietSummaryHTML.AppendLine("<div class='SubText'> DIET DETAILS </div><br />")
            DietSummaryHTML.AppendLine("<table id='tblDiet' class='TableData FS12 TableDataHover' style='width:100%;' cellspacing='0' cellpadding='5'>")

            DietSummaryHTML.AppendLine("<tr>")
            DietSummaryHTML.AppendLine("<th class='TableHead' style='font-weight:bold;text-align: left;line-height: 20px;'>Date</th>")
            DietSummaryHTML.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Sl#</th>")
            DietSummaryHTML.AppendLine("<th class='TableHead'  style='font-weight:bold;width:25%;text-align: left;line-height: 20px;'>Diet Group</th>")
            DietSummaryHTML.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Supply Time</th>")
            DietSummaryHTML.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Diet Type</th>")
            DietSummaryHTML.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Extra food</th>")
            DietSummaryHTML.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Status</th>")
            DietSummaryHTML.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Approved</th>")
            DietSummaryHTML.AppendLine("</tr>")
            ' The serial i runs across every supply row of every booking and is not reset per
            ' booking. SetDate holds the previous row's DG_CODE to spot group changes. setdietslno
            ' holds the previous booking's DIETSLNO so the date header prints once per booking.
            Dim i As Integer = 1
            Dim SetDate As String = ""
            Dim SetmessageDate As Date
            Dim classname As String = ""
            Dim setsc_code As String = ""
            Dim setdietslno As String = ""
            For Each ddr As DataRow In dtdiet.Rows
                dtDietSupply = InPatDietBookingBLL.LoadDietDetails(ddr("DietSlno"))
                If dtDietSupply IsNot Nothing AndAlso dtDietSupply.Rows.Count > 0 Then
                    For Each ddrs As DataRow In dtDietSupply.Rows
                        ' A date header is written for the first dated supply row of each new
                        ' booking. Later rows in the same booking get only a group header, and
                        ' only when DG_CODE changes. Groups A, A, B under one booking give date
                        ' plus group A, two rows, a group B header, then the last row.
                        If Not IsDBNull(ddrs("DBDDATE")) AndAlso setdietslno <> ddr("DIETSLNO") Then
                            DietSummaryHTML.AppendLine("<tr class='DataRow'>")
                            DietSummaryHTML.AppendLine("<td class='TableData'   style='background-color:rgb(234, 225, 232);font-weight:bold;'> " & IIf(IsDBNull(ddrs("DBDDATE")), "", ddrs("DBDDATE")) & "</td>")
                            ' NPO details are reloaded for every date header. The loop writes a
                            ' status cell for the first NPO entry whose date equals the booking's
                            ' from-date.
                            dtNpo = InPatDietBookingBLL1.LoadNpoDetails(sPatientNo, VisitIpNo, OPIP)
                            If dtNpo.Rows.Count > 0 Then
                                For Each npr As DataRow In dtNpo.Rows
                                    If Not IsDBNull(npr("SDD_DATE")) Then
                                        ' Both dates are passed through a dd/MM/yyyy string and
                                        ' parsed back, so the comparison works at day precision
                                        ' and ignores time parts.
                                        Dim stmp As String = objGenFunc.GetDateString(npr("SDD_DATE"), "dd/MM/yyyy")
                                        objGenFunc.ConvertToDate(stmp, SetmessageDate, "dd/MM/yyyy")
                                        Dim stmpdate As String = objGenFunc.GetDateString(ddr("BOOKEDFROMDATE"), "dd/MM/yyyy")
                                        objGenFunc.ConvertToDate(stmpdate, Bookeddate, "dd/MM/yyyy")


                                        If Bookeddate = SetmessageDate Then
                                            ' For a cancelled booking ("C"), SDC_NPO "Y" shows NPO
                                            ' STARTED and "F" shows NO FOOD STARTED. For an active
                                            ' booking ("N"), SDC_RESTART "Y" shows STOPPED. Exit
                                            ' For keeps it to one status per header, and same-date
                                            ' entries with other flags are passed over.
                                            If ddr("DBC_CANCEL") = "C" AndAlso (npr("SDC_NPO") = "Y" Or npr("SDC_NPO") = "F") Then
                                                If npr("SDC_NPO") = "Y" Then
                                                    DietSummaryHTML.AppendLine("<td colspan='6' >&nbsp; <span style=color:red;font-weight:bold;>NPO  STARTED</span></td>")
                                                ElseIf npr("SDC_NPO") = "F" Then
                                                    DietSummaryHTML.AppendLine("<td colspan='6' >&nbsp; <span style=color:red;font-weight:bold;>NO FOOD STARTED</span></td>")
                                                End If

                                                Exit For
                                            ElseIf ddr("DBC_CANCEL") = "N" AndAlso npr("SDC_RESTART") = "Y" Then
                                                DietSummaryHTML.AppendLine("<td colspan='6' >&nbsp; <span style=color:red;font-weight:bold;>STOPPED</span></td>")
                                                Exit For
                                            End If

                                        End If

                                    End If
                                Next
                            End If
                            ' The trailing empty cell is added whether or not a status cell was
                            ' written above.
                            DietSummaryHTML.AppendLine("<td colspan='7' ></td>")
                            DietSummaryHTML.AppendLine("</tr>")
                            If Not IsDBNull(ddrs("DGC_DESC")) Then
                                DietSummaryHTML.AppendLine("<tr class='DataRow'>")
                                DietSummaryHTML.AppendLine("<td></td>")
                                DietSummaryHTML.AppendLine("<td></td>")
                                DietSummaryHTML.AppendLine("<td colspan='6' class='TableData'   style='font-weight:bold;'>" & IIf(IsDBNull(ddrs("DGC_DESC")), "", ddrs("DGC_DESC")) & "</td>")
                                DietSummaryHTML.AppendLine("</tr>")
                            End If

                        ElseIf Not IsDBNull(ddrs("dg_code")) AndAlso SetDate <> ddrs("dg_code") Then

                            DietSummaryHTML.AppendLine("<tr class='DataRow'>")
                            DietSummaryHTML.AppendLine("<td></td>")
                            DietSummaryHTML.AppendLine("<td></td>")
                            DietSummaryHTML.AppendLine("<td colspan='6' class='TableData'   style='font-weight:bold;'>" & IIf(IsDBNull(ddrs("DGC_DESC")), "", ddrs("DGC_DESC")) & "</td>")
                            DietSummaryHTML.AppendLine("</tr>")
                        End If
                        ' Each supply row leaves the date and group columns blank. It then shows
                        ' the serial, supply time (csc_desc), diet type (dtc_desc) and extra food
                        ' (fic_desc), following the header order.
                        DietSummaryHTML.AppendLine("<tr class='DataRow'>")
                        DietSummaryHTML.AppendLine("<td></td>")
                        DietSummaryHTML.AppendLine("<td class='TableData'><label id='IndxClass'>" & i & "</label></td>")
                        DietSummaryHTML.AppendLine("<td></td>")
                        DietSummaryHTML.AppendLine("<td class='TableData'>" & IIf(IsDBNull(ddrs("csc_desc")), "", ddrs("csc_desc")) & "</td>")
                        DietSummaryHTML.AppendLine("<td class='TableData'>" & IIf(IsDBNull(ddrs("dtc_desc")), "", ddrs("dtc_desc")) & "</td>")
                        DietSummaryHTML.AppendLine("<td class='TableData'>" & IIf(IsDBNull(ddrs("fic_desc")), "", ddrs("fic_desc")) & "</td>")
                        ' DBC_STOP "Y" takes precedence over DBC_CANCEL "C", so a row that is both
                        ' stopped and cancelled shows Stopped.
                        If ddrs("DBC_STOP") = "Y" Then
                            DietSummaryHTML.AppendLine("<td class='TableData' style='text-align: left;'>Stopped</td>")
                        ElseIf ddrs("DBC_CANCEL") = "C" Then
                            DietSummaryHTML.AppendLine("<td class='TableData' style='text-align: left;'>Cancelled</td>")
                        Else
                            DietSummaryHTML.AppendLine("<td class='TableData'></td>")
                        End If
                        ' A null Approved value is shown as No, the same as any value other than
                        ' "Y".
                        If Not IsDBNull(ddrs("Approved")) Then
                            If ddrs("Approved") = "Y" Then
                                DietSummaryHTML.AppendLine("<td class='TableData'>Yes</td>")
                            Else
                                DietSummaryHTML.AppendLine("<td class='TableData'>No</td>")
                            End If


                        Else
                            DietSummaryHTML.AppendLine("<td class='TableData'>No</td>")
                        End If

                        DietSummaryHTML.AppendLine("</tr>")
                        i = i + 1
                        ' These values carry into the next row's header decisions. A null DG_CODE
                        ' becomes "", so a following row with a real group code still gets its
                        ' group header.
                        SetDate = IIf(IsDBNull(ddrs("DG_CODE")), "", ddrs("DG_CODE"))
                        classname = IIf(IsDBNull(ddrs("DBDDATE")), "", ddrs("DBDDATE"))
                        setsc_code = IIf(IsDBNull(ddrs("CS_CODE")), "", ddrs("CS_CODE"))
                        setdietslno = IIf(IsDBNull(ddr("DIETSLNO")), "", ddr("DIETSLNO"))
                    Next
                End If
            Next
            DietSummaryHTML.AppendLine("</table>")
        End If
        OpDto = New NPODto
        objDiagnosisBLL = New DiagnosisBLL
        brec = False
        ' The NPO section loads its data independently of the diet table, so it can appear even
        ' when the visit has no diet bookings.
        dtNpo = InPatDietBookingBLL1.LoadNpoDetails(sPatientNo, VisitIpNo, OPIP)
        Dim t As Integer = 1
        If dtNpo.Rows.Count > 0 Then
            DietSummaryHTML.AppendLine("<div class='SubText'> NPO DETAILS </div><br />")
            DietSummaryHTML.AppendLine("<div style='font-weight: bold;'>")


            For Each dsr As DataRow In dtNpo.Rows

                DietSummaryHTML.AppendLine(" </br>")
                ' One NPO row can print both a start line and a stop line when SDC_NPO and
                ' SDC_RESTART are both "Y". SDD_DATE is written as returned, without reformatting.
                If Not IsDBNull(dsr("SDC_NPO")) Then
                    If dsr("SDC_NPO") = "Y" Then
                        DietSummaryHTML.AppendLine("<b> &nbsp; NPO STARTED ON :</b> " & dsr("SDD_DATE"))
                        DietSummaryHTML.AppendLine(" </br>")
                    End If
                End If
                If Not IsDBNull(dsr("SDC_RESTART")) Then
                    If dsr("SDC_RESTART") = "Y" Then
                        DietSummaryHTML.AppendLine("<b> &nbsp; NPO STOPPED ON :</b> " & dsr("SDD_DATE"))
                        DietSummaryHTML.AppendLine(" </br>")
                    End If
                End If
            Next

            DietSummaryHTML.AppendLine("</div>")
        End If
        Dim dtstopDiet As New DataTable
        ' Stop diet rows are numbered from 1 via st. Each row writes the serial, DBD_DATE,
        ' DBC_TYPE, DTC_DESC and CSC_DESC, then a trailing empty cell. Null columns become empty
        ' cells.
        dtstopDiet = InPatDietBookingBLL1.LoadDietStopDetails(sPatientNo, VisitIpNo, OPIP)
        Dim st As Integer = 1
        If dtstopDiet.Rows.Count > 0 Then
            DietSummaryHTML.AppendLine("<div class='SubText'> STOP DIET DETAILS </div><br />")
            DietSummaryHTML.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
            DietSummaryHTML.AppendLine("<tr>")
            DietSummaryHTML.AppendLine("<td class='TableHead'><b>Sl#</b></td>")
            DietSummaryHTML.AppendLine("<td class='TableHead'><b>Booking Date</b></td>")
            DietSummaryHTML.AppendLine("<td class='TableHead'><b>Type</b></td>")
            DietSummaryHTML.AppendLine("<td class='TableHead'><b>Diet Type</b></td>")
            DietSummaryHTML.AppendLine("<td class='TableHead'><b>Supply Time</b></td>")
            DietSummaryHTML.AppendLine("</tr>")
            st = 0
            For Each str As DataRow In dtstopDiet.Rows
                st = st + 1
                DietSummaryHTML.AppendLine("<tr>")
                DietSummaryHTML.AppendLine("<td class='TableData'>" & st & "</td>")
                DietSummaryHTML.AppendLine("<td class='TableData'>")
                If Not IsDBNull(str("DBD_DATE")) Then
                    DietSummaryHTML.AppendLine(str("DBD_DATE"))
                End If
                DietSummaryHTML.AppendLine("</td>")
                If Not IsDBNull(str("DBC_TYPE")) Then
                    DietSummaryHTML.AppendLine("<td class='TableData'> " & str("DBC_TYPE") & " </td>")
                Else
                    DietSummaryHTML.AppendLine("<td class='TableData'></td>")
                End If
                If Not IsDBNull(str("DTC_DESC")) Then
                    DietSummaryHTML.AppendLine("<td class='TableData'> " & str("DTC_DESC") & " </td>")
                Else
                    DietSummaryHTML.AppendLine("<td class='TableData'></td>")
                End If
                If Not IsDBNull(str("CSC_DESC")) Then
                    DietSummaryHTML.AppendLine("<td class='TableData'> " & str("CSC_DESC") & " </td>")
                Else
                    DietSummaryHTML.AppendLine("<td class='TableData'></td>")
                End If
                DietSummaryHTML.AppendLine("<td class='TableData'>")
                DietSummaryHTML.AppendLine("</td>")
                DietSummaryHTML.AppendLine("</tr>")
            Next
            DietSummaryHTML.AppendLine("</table>")

            DietSummaryHTML.AppendLine("</div>")
        End If
        ' The summary is written once at the end, so nothing reaches the response until every
        ' section has been built.
        Response.Write(DietSummaryHTML.ToString())

    End Sub

End Class
