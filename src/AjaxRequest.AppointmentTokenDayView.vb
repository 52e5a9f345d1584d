' Builds the appointment token day view for one date as HTML and writes it to the response, as
' part of the AjaxRequest page. AppToken_DayView first loads the user's rights, each doctor's
' session token settings, slot blocks, appointments, leaves, non-consulting days and hospital
' holidays. It then shows either a holiday banner or, for each consulting doctor on the current
' page, the sessions one by one and the tokens one by one. Each token becomes part of a blocked
' range, a booked appointment or a free slot, with CSS classes set by the user's rights and the
' grace-day setting, and with data attributes for client script. An appointment summary and hidden
' paging fields are added, and the whole buffer is written once at the end.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.Text
Imports System.Web.Script.Serialization
Imports System
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS.Core
Imports System.Net.Mime.MediaTypeNames

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders one day for the doctors in sDoctors. nCurrentPage is zero-based and nDisplayCount is
    ''' the number of doctor columns per page. The markup goes straight to Response, and nothing is
    ''' returned. bShowScheduledDoctors is accepted but not read in this method.
    ''' </summary>
    Private Sub AppToken_DayView(Hospital As String, sDate As String, sDoctors As String, Optional nCurrentPage As Integer = 0, Optional nDisplayCount As Integer = 7, Optional ByVal bShowScheduledDoctors As Boolean = True)
        Dim oGenFunction As New GenFunction
        Dim sb As New System.Text.StringBuilder
        Dim oScheduleBLL As New ScheduleBLL
        Dim oAppointBLL As New AppointmentBLL
        Dim dtDoctorTokenSettings As New DataTable
        Dim dtAppointments As New DataTable
        Dim dtHospitalHolidays As New DataTable
        Dim objUserRightsDto As UserRightsDto
        Dim objNewRegUserRightsDto As UserRightsDto
        Dim objVisitEntryUserRightsDto As UserRightsDto
        Dim objAppSlotBlockingUserRightsDto As UserRightsDto
        Dim objUserProfileDAL As UserProfileBLL
        Dim colDoctors As New List(Of DoctorDto)
        Dim objDoctorBLL As New DoctorBLL()
        Dim objAppSlotBlockingDoctor As New AppBlockBLL
        Dim dtAppBlock As New DataTable
        Dim dtNonConsultingDays As New DataTable
        Dim ldHolidayDate As Date
        Dim AppDate As String = ""
        Dim nTotalDoctors As Integer = 0
        Dim nDoctorCount As Integer = 0
        Dim bPrevCon As Boolean = False
        Dim nToken As Integer = 0
        Dim nStartToken As Integer = 1
        ' Pixel height of one token row. A blocked range is drawn as one div whose height is this
        ' value times the number of tokens it covers.
        Dim nWidth As Integer = 25
        ' Set when the current doctor has a leave row for the current session. It is cleared at
        ' the end of each session so it cannot carry over to the next one.
        Dim bLeaveFound As Boolean = False
        Dim bHolidayFound As Boolean
        Dim sLeaveRemarks As String = ""
        Dim sTitle As String = ""
        ' Number of days after today before slots become editable or unblockable. Only dates on or
        ' after today plus this value get the action classes.
        Dim nGracetime As Integer
        Dim nAppCount As Integer = 0
        Dim nSTokens As Integer
        ' nSTokens is the span of a blocked range (to minus from) and nDTokens is that span plus
        ' one, the count of tokens it covers.
        Dim nDTokens As Integer

        ' Three separate time holders are used, one for each place the approximate slot time is
        ' worked out: the tooltip, the visible text and the data attribute.
        Dim nStartH As Date
        Dim nStartH1 As Date
        Dim nStartH2 As Date
        Dim nTokenTime As Date


        objUserRightsDto = New UserRightsDto
        objUserProfileDAL = New UserProfileBLL
        objAppSlotBlockingUserRightsDto = New UserRightsDto
        objNewRegUserRightsDto = New UserRightsDto
        objVisitEntryUserRightsDto = New UserRightsDto

        ' A negative grace value from configuration is clamped to zero below, so the earliest
        ' editable date is never before today.
        nGracetime = Configuration.ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS")
        If IsNothing(nGracetime) Then
            nGracetime = 0
        End If
        If nGracetime < 0 Then
            nGracetime = 0
        End If

        Try
            ' Rights are looked up with the hospital passed in by the caller, before Hospital is
            ' replaced by the session value further down. Their Add, Edit and Delete flags control
            ' which action classes the slots get.
            objUserRightsDto = objUserProfileDAL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
            objAppSlotBlockingUserRightsDto = objUserProfileDAL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
            objNewRegUserRightsDto = objUserProfileDAL.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
            objVisitEntryUserRightsDto = objUserProfileDAL.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)

            Dim bCancelVisitRights As Boolean = False
            ' Any positive count of the ALLOW_CANCEL_VISIT right lets arrived appointments with a
            ' patient number get the CancelVisit class.
            Dim nAllowCancelVisitCount As Integer = (New LabResultBLL).GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
            If (nAllowCancelVisitCount > 0) Then
                bCancelVisitRights = True
            End If

            nDisplayCount = nDisplayCount

            ' An empty date, or one that does not parse as dd/MM/yyyy, falls back to today.
            ' ldHolidayDate is the single day shown in every query and attribute below.
            If sDate = "" Then
                ldHolidayDate = Date.Today
            Else
                If oGenFunction.ConvertToDate(sDate, ldHolidayDate, "dd/MM/yyyy") = False Then
                    ldHolidayDate = Date.Today
                End If
            End If
            ' From here on every data query uses the session's hospital code, not the argument.
            Hospital = Session("HoCode")

            dtDoctorTokenSettings = oAppointBLL.GetDocTokenSettings(sDoctors, Hospital, "") 'gets the slot details

            ' Blocks and appointments are fetched for just the one day, passed as both the start
            ' and the end of the range.
            dtAppBlock = objAppSlotBlockingDoctor.GetAppSlotBlockingForDoctor(Hospital, sDoctors, ldHolidayDate, ldHolidayDate)
            dtAppointments = oAppointBLL.GetAppointmentAsDt(sDoctors, ldHolidayDate, ldHolidayDate, Session("HoCode"))
            dtNonConsultingDays = oAppointBLL.GetNonConsultingDays(sDoctors, Hospital)

            Dim nShowApproxDuration As Integer = 0
            ' A value of 1 turns on approximate clock times for each token. Any other value leaves
            ' them out.
            nShowApproxDuration = Configuration.ConfigurationManager.AppSettings("ShowApproximateDurationInCAS")
            If IsNothing(nShowApproxDuration) Then
                nShowApproxDuration = 0
            End If

            'get the doctor names
            colDoctors = objDoctorBLL.GetDoctorHaveAppCession(sDoctors)
            Dim dtDoctorLeaves As DataTable
            dtDoctorLeaves = oAppointBLL.GetDoctorsLeaveFortheDay(sDoctors, ldHolidayDate, Session("HoCode"))
            ' nDoctorCount counts every doctor returned, including any who do not consult that
            ' day. It drives the column width and the page count, while nTotalDoctors counts only
            ' the doctors actually shown.
            nDoctorCount = colDoctors.Count

            dtHospitalHolidays = oAppointBLL.GetHospitalHolidays(Hospital)
            Dim dTempdt1 As Date

            sb.Append("<div style='width:100%; overflow:auto'>")
            ' Each holiday date is formatted to dd/MM/yyyy and parsed back, so only the calendar
            ' date is compared with the shown day. The first match supplies the banner text.
            If Not IsNothing(dtHospitalHolidays) AndAlso dtHospitalHolidays.Rows.Count > 0 Then
                For Each drA As DataRow In dtHospitalHolidays.Rows
                    AppDate = oGenFunction.GetDateString(drA.Item("HOD_DATE"), "dd/MM/yyyy") 'format the date to dd/MM/yyyy
                    oGenFunction.ConvertToDate(AppDate, dTempdt1, "dd/MM/yyyy")
                    If ldHolidayDate = dTempdt1 Then
                        bHolidayFound = True
                        sTitle = If(IsDBNull(drA.Item("HOC_DESC")) = False, drA.Item("HOC_DESC"), "")
                        Exit For
                    End If
                Next
            End If

            ' On a hospital holiday the banner replaces the whole doctor grid, but the summary and
            ' the hidden paging fields are still added below.
            If bHolidayFound AndAlso bHolidayFound = True Then
                sb.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:98%' id='Doc01Div'>")
                sb.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 2em;'> Hospital Holiday </div>")
                sb.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 3em;'> " & System.Web.HttpUtility.HtmlEncode(Convert.ToString(sTitle)) & " </div>")
                sb.AppendLine("    </div>")
                sb.AppendLine("    </div>")
            Else
                Dim bCheckAppointment As String = ""
                ' When CheckAppointment is "Y", the token slots of a doctor on leave are still
                ' drawn under the leave banner. They get no Add or Edit classes, because those
                ' need bLeaveFound to be False.
                bCheckAppointment = Configuration.ConfigurationManager.AppSettings("CheckAppointment")
                nTotalDoctors = 0
                '***Display list of doctors
                For Each Doc As DoctorDto In colDoctors
                    ' Doctors for whom DoctorHaveConsultation returns False on this date are
                    ' skipped before counting, so they take no place in the paging.
                    If DoctorHaveConsultation(Doc.DoCode, ldHolidayDate, Hospital, dtNonConsultingDays) = False Then
                        Continue For
                    End If

                    nTotalDoctors = nTotalDoctors + 1
                    ' Only the doctors whose one-based position falls in this page's window are
                    ' drawn. For example, page 1 with 7 per page shows positions 8 to 14, while
                    ' the doctors outside the window are only counted.
                    If nTotalDoctors >= nCurrentPage * nDisplayCount + 1 And nTotalDoctors < nCurrentPage * nDisplayCount + 1 + nDisplayCount Then

                        ' nAppCount is assigned here but not read again in this method.
                        nAppCount = If(nDoctorCount < nDisplayCount, nDoctorCount, nDisplayCount)

                        ' Column width splits 100% over the smaller of nDoctorCount and
                        ' nDisplayCount, truncated with Int. For example, 3 doctors and 7 per page
                        ' give 33% each, while 10 doctors and 7 per page give 14%.
                        sb.Append("<div class='divDocOuter' style='width:" & If(nDoctorCount < nDisplayCount, Int(100 / nDoctorCount), Int(100 / nDisplayCount)) & "%'>")

                        ' The doctor name and speciality are put into proper case and
                        ' HTML-encoded. They are used both as the hover title and as the visible
                        ' header, and data-doc carries the doctor code.
                        sb.AppendLine("<div title='" & System.Web.HttpUtility.HtmlEncode("Dr. " & StrConv(Doc.DocName.Trim & " (" & Doc.Speciality.Trim, vbProperCase) & ")") & "' class='DoctorHead' data-doc='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(Doc.DoCode)) & "'>" & System.Web.HttpUtility.HtmlEncode("Dr. " & StrConv(Doc.DocName.Trim & " (" & Doc.Speciality.Trim, vbProperCase) & ")") & "</div>")

                        sb.AppendLine("    <div class='DocDiv' id='DocDiv" & Convert.ToString(nTotalDoctors) & "'>")

                        bPrevCon = False
                        Dim nsum As Integer = 0
                        ' Each token-settings row for this doctor is one consulting session,
                        ' sorted by DOC_NAME. Finding at least one row sets bPrevCon, which
                        ' suppresses the "No Token Settings" message.
                        For Each dr As DataRow In dtDoctorTokenSettings.Select("[DO_CODE]='" & Doc.DoCode & "'", "[DOC_NAME]")
                            bPrevCon = True
                            nsum = nsum + 1
                            nToken = 0
                            sb.AppendLine("<div class='WCPer green' style='float:left;' title='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dr.Item("CSC_DESC"))) & "'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dr.Item("CSC_DESC"))) & "</div>")
                            nStartToken = 1
                            ' The leave lookup matches both the doctor and this session code, so a
                            ' doctor can be on leave for one session and available in another.
                            ' Only the first matching row's remarks are kept.
                            If dtDoctorLeaves.Rows.Count > 0 Then
                                Dim sQuery As String
                                sQuery = "[DO_CODE]='" & Doc.DoCode & "' AND [CS_CODE]='" & dr.Item("CS_CODE") & "'"
                                Dim dr1() As DataRow
                                dr1 = dtDoctorLeaves.Select(sQuery)
                                If dr1.Count > 0 Then
                                    bLeaveFound = True
                                    sLeaveRemarks = dr1(0)("DOC_REMARKS").ToString()
                                End If
                            End If

                            ' The leave banner uses a taller variant with a fixed 35px height when
                            ' the slots will still be drawn beneath it.
                            If bLeaveFound Then
                                If bCheckAppointment = "Y" Then
                                    sb.AppendLine("    <div class='AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%;color:Red;font-size:15px;font-weight:bold;height:35px;' id='Doc01Div'>")
                                Else
                                    sb.AppendLine("    <div class='DocDiv AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%;color:Red;font-size:15px;font-weight:bold;' id='Doc01Div'>")
                                End If
                                sb.AppendLine("Doctor on Leave")
                                sb.AppendLine("    </div>")
                            End If

                            If bLeaveFound = False Or bCheckAppointment = "Y" Then
                                ' Tokens run from 1 up to SSN_ADVBOOK for the session. Each pass
                                ' handles exactly one token number, even when a blocked range
                                ' covers several.
                                While nToken < dr.Item("SSN_ADVBOOK")

                                    nToken = nToken + 1
                                    Dim sKey As String = ""
                                    ' This filter finds a block for this doctor and session whose
                                    ' from–to token range contains the current token. The token
                                    ' number is written as a literal on the left of each
                                    ' comparison.
                                    sKey = "[AB_DoctorCode]='" & Doc.DoCode & "' and "
                                    sKey = sKey & " " & nToken & " >=  [APN_FROMTOKEN] and "
                                    sKey = sKey & " " & nToken & " <= [APN_TOTOKEN] and [AB_SessionCode]='" & dr.Item("cs_code") & "'"
                                    Dim dr1() As DataRow
                                    Dim sBlockedby As String

                                    dr1 = dtAppBlock.Select(sKey) 'checks whether the session is blocked
                                    If dr1.Count > 0 Then
                                        ' A blocked range is drawn only once, when the loop
                                        ' reaches its last token, so the tokens before it produce
                                        ' no markup. Val of an empty string gives 0 for a DBNull
                                        ' column. For example, a block from 3 to 5 is drawn at
                                        ' token 5 with nDTokens = 3 and a height of 75px.
                                        If nToken = Val("" & dr1(0).Item("APN_TOTOKEN") & "") Then
                                            nSTokens = Val("" & dr1(0).Item("APN_TOTOKEN") & "") - Val("" & dr1(0).Item("APN_FROMTOKEN") & "")
                                            nDTokens = nSTokens + 1

                                            ' data-mode B marks a block, and data-app carries the
                                            ' block number for client-side unblocking.
                                            sBlockedby = " data-date='" & ldHolidayDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                            sBlockedby = sBlockedby & " data-slot='" & nToken & "'"
                                            sBlockedby = sBlockedby & " data-mode='B'"

                                            sBlockedby = sBlockedby & " data-app='" & dr1(0).Item("APBLK_NO") & "'"
                                            sBlockedby = sBlockedby & " id='divSlot" & ldHolidayDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & nToken & nTotalDoctors & "'"
                                            sBlockedby = sBlockedby & " data-token='" & Val("" & dr1(0).Item("APN_FROMTOKEN") & "") & "'"
                                            sBlockedby = sBlockedby & " data-totoken='" & Val("" & dr1(0).Item("APN_TOTOKEN") & "") & "'"
                                            sBlockedby = sBlockedby & " data-session='" & dr.Item("cs_code") & "'"
                                            sBlockedby = sBlockedby & " style='height:" & nWidth * nDTokens & "px;text-align:center;white-space: normal;word-break: break-word;'"

                                            Dim sClassName As String = ""

                                            sClassName = "appblock WCPer "
                                            ' UnBlockEvent needs the slot-blocking Delete right
                                            ' and a date at least grace days ahead. For example,
                                            ' with a grace of 2 days and today the 10th, only the
                                            ' 12th and later qualify.
                                            If objAppSlotBlockingUserRightsDto.Delete Then
                                                If ldHolidayDate >= Date.Today.AddDays(nGracetime) Then
                                                    sClassName = sClassName & " UnBlockEvent"

                                                End If

                                            End If

                                            sb.AppendLine("<div " & sBlockedby & " class='" & sClassName & "'>" & "<span class='AppTime'>" & Val("" & dr1(0).Item("APN_FROMTOKEN") & "") & " - " & Val("" & dr1(0).Item("APN_TOTOKEN") & "") & "</span> - " & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dr1(0).Item("AB_BlockRemarks"))) & "</div>")

                                            sb.AppendLine("</div>")
                                            ' The running serial advances by the number of tokens
                                            ' the block covered, keeping it in step with the token
                                            ' count.
                                            nStartToken = nStartToken + nDTokens
                                        End If
                                        sBlockedby = ""
                                    Else
                                        Dim drTemp() As DataRow

                                        ' Only non-cancelled appointments (ApBk_AppCancel = 'N')
                                        ' for this doctor, session and exact token match. Only the
                                        ' first matching row is shown.
                                        sKey = "[ApBk_DoctorCode]='" & Doc.DoCode & "' and  [ApBk_AppCancel]='N' and "
                                        sKey = sKey & " [APBK_SESSIONCODE]='" & dr.Item("cs_code") & "' and [APBK_APPTOKEN]=" & nToken
                                        drTemp = dtAppointments.Select(sKey)    'gets all the appointments by filtering the date, doccode
                                        If drTemp.Count > 0 Then

                                            ' data-mode A marks a booked slot. The element id
                                            ' combines the date, session code, token and the
                                            ' doctor's position on the page, so it stays distinct
                                            ' across doctors and sessions.
                                            sBlockedby = "data-date='" & ldHolidayDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                            sBlockedby = sBlockedby & " data-doc='" & dr.Item("DO_CODE") & "'"
                                            sBlockedby = sBlockedby & " data-mode='A'"
                                            sBlockedby = sBlockedby & " data-session='" & dr.Item("cs_code") & "'"
                                            sBlockedby = sBlockedby & " id='divSlot" & ldHolidayDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dr.Item("cs_code") & nToken & nTotalDoctors & "'"
                                            sBlockedby = sBlockedby & " data-token='" & nToken & "'"
                                            sBlockedby = sBlockedby & " data-app='" & drTemp(0).Item("ApBk_SLNO") & "'"
                                            sBlockedby = sBlockedby & " data-tooltip='" & drTemp(0).Item("ApBk_SLNO") & "'"
                                            sBlockedby = sBlockedby & " data-Lh='" & drTemp(0).Item("ApBk_LocalHospitalCode") & "'"
                                            sBlockedby = sBlockedby & " id='divSlot" & ldHolidayDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dr.Item("cs_code") & nToken & nTotalDoctors & "'"
                                            sBlockedby = sBlockedby & " data-token='" & nToken & "'"
                                            ' data-Remarks and data-ptno are written only when the
                                            ' column is not DBNull. A blank value gives an empty
                                            ' attribute.
                                            If Not IsDBNull(drTemp(0).Item("ApBk_AppRemarks")) Then
                                                If Len(Trim(drTemp(0).Item("ApBk_AppRemarks"))) > 0 Then
                                                    sBlockedby = sBlockedby & " data-Remarks='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(drTemp(0).Item("ApBk_AppRemarks"))) & "'"
                                                Else
                                                    sBlockedby = sBlockedby & " data-Remarks=''"
                                                End If
                                            End If
                                            If Not IsDBNull(drTemp(0).Item("ApBk_PtNo")) Then
                                                If Len(Trim(drTemp(0).Item("ApBk_PtNo"))) > 0 Then
                                                    sBlockedby = sBlockedby & " data-ptno='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(drTemp(0).Item("ApBk_PtNo"))) & "'"
                                                Else
                                                    sBlockedby = sBlockedby & " data-ptno=''"
                                                End If
                                            End If
                                            ' This opens the title attribute. Everything appended
                                            ' to sBlockedby until the closing quote becomes part
                                            ' of the tooltip: token, patient number, name,
                                            ' address, the optional time and the remarks.
                                            sBlockedby = sBlockedby & " title='" & nToken & " - " & System.Web.HttpUtility.HtmlEncode(drTemp(0).Item("ApBk_PtNo").ToString()) & " - " & System.Web.HttpUtility.HtmlEncode(StrConv(drTemp(0).Item("ApBk_PtName") & "", vbProperCase))
                                            sBlockedby = sBlockedby & " " & System.Web.HttpUtility.HtmlEncode(StrConv(drTemp(0).Item("APBK_PTADDRESS").ToString, vbProperCase)) & ""
                                            ' The approximate time is the session start
                                            ' (DOD_CON_STARTDT, or else CSN_STIME) plus (token −
                                            ' 1) × SSN_DURATION minutes. For example, a 09:00
                                            ' start with 10-minute slots puts token 4 at 09:30. A
                                            ' duration of zero or null adds no time.
                                            If nShowApproxDuration = 1 Then
                                                Dim nSlotTime As Integer = 0
                                                Dim dSTime As String = ""
                                                If Not IsDBNull(dr.Item("SSN_DURATION")) Then
                                                    nSlotTime = dr.Item("SSN_DURATION")
                                                Else
                                                    nSlotTime = 0
                                                End If
                                                If Not IsDBNull(dr.Item("DOD_CON_STARTDT")) Then
                                                    dSTime = oGenFunction.GetDateString(dr.Item("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(dr.Item("CSN_STIME")) Then
                                                    dSTime = oGenFunction.GetDateString(dr.Item("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If
                                                oGenFunction.ConvertToDate(dSTime, nStartH, "dd/MM/yyyy hh:mm tt")
                                                If nSlotTime <> 0 Then
                                                    nStartH = nStartH.AddMinutes((nToken - 1) * nSlotTime)
                                                    sBlockedby = sBlockedby & "(" & oGenFunction.GetDateString(nStartH, "hh:mm tt") & ")"
                                                End If
                                            End If


                                            Dim StrIcons As String = ""
                                            Dim sClassName As String = "AppEditSlot app WCPer"
                                            ' Teleconsult bookings get an extra class as well as
                                            ' the teleconsult icon added further down.
                                            If drTemp(0).Item("ADC_TELECONSULT") = "Y" Then
                                                sClassName = sClassName & " AppTeleConsult"
                                            End If
                                            If Not IsDBNull(drTemp(0).Item("ApBk_AppRemarks")) Then
                                                If Len(Trim(drTemp(0).Item("ApBk_AppRemarks"))) > 0 Then
                                                    sBlockedby = sBlockedby & " [ " & System.Web.HttpUtility.HtmlEncode(Convert.ToString(drTemp(0).Item("ApBk_AppRemarks"))) & " ]"
                                                    ' An appointment of AppType D that has non-blank
                                                    ' remarks gets NoButtons.
                                                    If drTemp(0).Item("AppType") = "D" Then
                                                        sClassName = sClassName & " NoButtons"
                                                    End If
                                                End If
                                            End If
                                            ' This closes the title attribute opened above, so
                                            ' nothing after this line reaches the tooltip.
                                            sBlockedby = sBlockedby & "' "

                                            ' An arrived appointment shows the arrival icon. With
                                            ' no patient number it gets NoCancel. With a patient
                                            ' number, cancel-visit rights and an AppType other
                                            ' than D, it gets NoCancel CancelVisit. The confirmed
                                            ' icon is shown only when the appointment has not
                                            ' arrived.
                                            If drTemp(0).Item("ApBk_AppArrivalMark") = "Y" Then
                                                StrIcons = "<img src='img/Arrived.png' border='0'  class='Arrived' />"

                                                If IsDBNull(drTemp(0).Item("ApBk_PtNo")) Or drTemp(0).Item("ApBk_PtNo").ToString.Trim = "" Then
                                                    sClassName = sClassName & " NoCancel "
                                                ElseIf bCancelVisitRights = True AndAlso Not drTemp(0).Item("AppType") = "D" Then
                                                    sClassName = sClassName & " NoCancel CancelVisit "
                                                End If
                                            ElseIf drTemp(0).Item("ApBk_AppConfirm") = "Y" Then
                                                StrIcons = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                            End If

                                            If drTemp(0).Item("VSC_FOLLOWUP") = "Y" Then 'Follow UP
                                                StrIcons = StrIcons & "<img src='Img/followup.png' border='0'  class='FollowUP'  />"
                                            End If

                                            If drTemp(0).Item("ADC_TELECONSULT") = "Y" Then
                                                StrIcons = StrIcons & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                            End If

                                            If drTemp(0).Item("ADC_APPTYPE").ToString = "P" Then
                                                StrIcons = StrIcons & "<img src='Img/Phone.png' title='Phone Booking' border='0'   class='PhoneBook' />"
                                            End If

                                            If drTemp(0).Item("ADC_CONSULTFEE") = "Y" Then
                                                StrIcons = StrIcons & "<img src='Img/FullRefund.png' border='0'  class='FeeCollected' style='margin-top: 5px;float:left;' />"
                                            End If
                                            ' A booking without a patient number gets the
                                            ' NewPatient icon, which tells unregistered bookings
                                            ' apart from registered ones.
                                            If IsDBNull(drTemp(0).Item("ApBk_PtNo")) Or drTemp(0).Item("ApBk_PtNo").ToString.Trim = "" Then
                                                StrIcons = StrIcons & "<img src='img/add_fd.png' border='0'  class='NewPatient' />"
                                            End If

                                            If Not IsDBNull(drTemp(0).Item("pttype")) Then
                                                If drTemp(0).Item("pttype") = "VI" Then
                                                    StrIcons = StrIcons & "<img src='img/vip.png' border='0' style='' class='ImgVIP' />"
                                                ElseIf drTemp(0).Item("pttype") = "VV" Then
                                                    StrIcons = StrIcons & "<img src='img/vvip.png' border='0' style='' class='ImgVVIP' />"
                                                End If
                                            End If

                                            ' The source module sets a badge: WP adds nothing,
                                            ' while PP and MM each add their own labelled badge.
                                            If Not IsDBNull(drTemp(0).Item("APBK_APPFROMMODULE")) Then
                                                If drTemp(0).Item("APBK_APPFROMMODULE") = "WP" Then
                                                ElseIf drTemp(0).Item("APBK_APPFROMMODULE") = "PP" Then
                                                    StrIcons = StrIcons & " <div title='Appointment from Patient Portal' style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                ElseIf drTemp(0).Item("APBK_APPFROMMODULE") = "MM" Then
                                                    StrIcons = StrIcons & " <div title='Appointment from Manorama' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                End If
                                            End If
                                            ' The visible text is built as: token, then the
                                            ' patient number in bold if present, then the name in
                                            ' proper case.
                                            StrIcons = StrIcons & "<span class='AppTime'>" & nToken & "</span> - "
                                            If drTemp(0).Item("ApBk_PtNo").ToString <> "" Then
                                                StrIcons = StrIcons & "<span class='Apptno' style='font-weight:bold;'> " & System.Web.HttpUtility.HtmlEncode(drTemp(0).Item("ApBk_PtNo").ToString()) & "</span> : "
                                            End If
                                            StrIcons = StrIcons & System.Web.HttpUtility.HtmlEncode(StrConv(drTemp(0).Item("ApBk_PtName"), vbProperCase))
                                            ' The address is added to the visible text only when
                                            ' fewer than four columns are shown, where the columns
                                            ' are wide enough for it.
                                            If nDisplayCount < 4 Then
                                                StrIcons = StrIcons & "<span class='ApAddress'>, " & System.Web.HttpUtility.HtmlEncode(StrConv(drTemp(0).Item("APBK_PTADDRESS").ToString, vbProperCase)) & "</span>"
                                            End If

                                            ' The same start-plus-offset time as in the tooltip is
                                            ' added to the visible text.
                                            If nShowApproxDuration = 1 Then
                                                Dim nSlotTime1 As Integer = 0
                                                Dim dSTime1 As String = ""
                                                If Not IsDBNull(dr.Item("SSN_DURATION")) Then
                                                    nSlotTime1 = dr.Item("SSN_DURATION")
                                                Else
                                                    nSlotTime1 = 0
                                                End If
                                                If Not IsDBNull(dr.Item("DOD_CON_STARTDT")) Then
                                                    dSTime1 = oGenFunction.GetDateString(dr.Item("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(dr.Item("CSN_STIME")) Then
                                                    dSTime1 = oGenFunction.GetDateString(dr.Item("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If
                                                oGenFunction.ConvertToDate(dSTime1, nStartH1, "dd/MM/yyyy hh:mm tt")
                                                If nSlotTime1 <> 0 Then
                                                    nStartH1 = nStartH1.AddMinutes((nToken - 1) * nSlotTime1)
                                                    StrIcons = StrIcons & "(" & oGenFunction.GetDateString(nStartH1, "hh:mm tt") & ")"
                                                End If
                                            End If

                                            If Not IsDBNull(drTemp(0).Item("ApBk_AppRemarks")) Then
                                                If Len(Trim(drTemp(0).Item("ApBk_AppRemarks"))) > 0 Then
                                                    StrIcons = StrIcons & " [ " & System.Web.HttpUtility.HtmlEncode(Convert.ToString(drTemp(0).Item("ApBk_AppRemarks"))) & " ]"
                                                End If
                                            End If

                                            ' Only appointments not marked as arrived can be
                                            ' edited. That also needs the Appointment Entry Edit
                                            ' right, no leave for the session, and a date at least
                                            ' grace days ahead.
                                            If drTemp(0).Item("ApBk_AppArrivalMark") = "N" Then
                                                If objUserRightsDto.Edit = True And bLeaveFound = False Then
                                                    If ldHolidayDate >= Date.Today.AddDays(nGracetime) Then
                                                        sClassName = sClassName & " EditEvent"
                                                        ' For an appointment with a patient number,
                                                        ' NewVisitEdit is added only on the exact date of
                                                        ' today plus grace, and only with the Visit Entry
                                                        ' Edit right. Without a patient number,
                                                        ' NewRegistration needs the New Registration Add
                                                        ' right on that same date.
                                                        If Not IsDBNull(drTemp(0).Item("APBK_PTNO")) Then
                                                            If objVisitEntryUserRightsDto.Edit = True Then
                                                                If ldHolidayDate.Date = Date.Now.Date.AddDays(nGracetime) Then
                                                                    sClassName = sClassName & " NewVisitEdit"
                                                                End If
                                                            End If
                                                        Else
                                                            If objNewRegUserRightsDto.Add = True Then
                                                                If ldHolidayDate.Date = Date.Now.Date.AddDays(nGracetime) Then
                                                                    sClassName = sClassName & " NewRegistration"
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' data-approxtime is emitted only when the duration is
                                            ' non-zero. Tokens below SSN_ADVSTART also get a
                                            ' nested "P" marker. For example, with SSN_ADVSTART =
                                            ' 6, tokens 1 to 5 are marked.
                                            If nShowApproxDuration = 1 Then
                                                Dim nSlotTime As Integer = 0
                                                Dim dSTime As String = ""
                                                If Not IsDBNull(dr.Item("SSN_DURATION")) Then
                                                    nSlotTime = dr.Item("SSN_DURATION")
                                                Else
                                                    nSlotTime = 0
                                                End If
                                                If Not IsDBNull(dr.Item("DOD_CON_STARTDT")) Then
                                                    dSTime = oGenFunction.GetDateString(dr.Item("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(dr.Item("CSN_STIME")) Then
                                                    dSTime = oGenFunction.GetDateString(dr.Item("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If
                                                oGenFunction.ConvertToDate(dSTime, nStartH2, "dd/MM/yyyy hh:mm tt")
                                                If nSlotTime <> 0 Then
                                                    nStartH2 = nStartH2.AddMinutes((nToken - 1) * nSlotTime)
                                                    If nToken < dr.Item("SSN_ADVSTART") Then
                                                        sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & " data-approxtime='" & oGenFunction.GetDateString(nStartH2, "hh:mm tt") & "'>" & StrIcons & "")
                                                        sb.AppendLine("<div class='Priority '>P</div>")
                                                        sb.AppendLine("</div>")
                                                    Else
                                                        sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & " data-approxtime='" & oGenFunction.GetDateString(nStartH2, "hh:mm tt") & "'>" & StrIcons & "")
                                                        sb.AppendLine("</div>")
                                                    End If
                                                Else
                                                    If nToken < dr.Item("SSN_ADVSTART") Then
                                                        sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & ">" & StrIcons & "")
                                                        sb.AppendLine("<div class='Priority '>P</div>")
                                                        sb.AppendLine("</div>")
                                                    Else
                                                        sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & ">" & StrIcons & "")
                                                        sb.AppendLine("</div>")
                                                    End If

                                                End If

                                            Else
                                                If nToken < dr.Item("SSN_ADVSTART") Then
                                                    sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & ">" & StrIcons & "")
                                                    sb.AppendLine("<div class='Priority '>P</div>")
                                                    sb.AppendLine("</div>")
                                                Else
                                                    sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & ">" & StrIcons & "")
                                                    sb.AppendLine("</div>")
                                                End If

                                            End If


                                            ' A booked token moves the running serial on by one.
                                            nStartToken = nStartToken + 1
                                        Else
                                            ' data-mode F marks a free slot. data-SerialNo carries
                                            ' the running serial, which counts the tokens already
                                            ' handled in this session, blocked ranges included.
                                            sBlockedby = "data-date='" & ldHolidayDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                            sBlockedby = sBlockedby & " data-doc='" & dr.Item("DO_CODE") & "'"
                                            sBlockedby = sBlockedby & " data-mode='F'"
                                            sBlockedby = sBlockedby & " data-session='" & dr.Item("cs_code") & "'"
                                            sBlockedby = sBlockedby & " id='divSlot" & ldHolidayDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dr.Item("cs_code") & nToken & nTotalDoctors & "'"
                                            sBlockedby = sBlockedby & " data-token='" & nToken & "'"
                                            sBlockedby = sBlockedby & " data-SerialNo='" & nStartToken & "'"

                                            Dim sClassName As String = ""

                                            sClassName = "AppNewSlot gray WCPer "
                                            ' NewEvent needs the Appointment Entry Add right, no
                                            ' leave for the session, and a date at least grace
                                            ' days ahead. NewRegistration is added on top only on
                                            ' the exact date of today plus grace and with the New
                                            ' Registration Add right.
                                            If objUserRightsDto.Add = True And bLeaveFound = False Then
                                                If ldHolidayDate >= Date.Today.AddDays(nGracetime) Then
                                                    sClassName = sClassName & " NewEvent"
                                                    If objNewRegUserRightsDto.Add = True Then
                                                        If ldHolidayDate.Date = Date.Now.Date.AddDays(nGracetime) Then
                                                            sClassName = sClassName & " NewRegistration"
                                                        End If
                                                    End If
                                                End If
                                            End If


                                            If nShowApproxDuration = 1 Then
                                                Dim nSlotTime As Integer = 0
                                                Dim dSTime As String = ""
                                                If Not IsDBNull(dr.Item("SSN_DURATION")) Then
                                                    nSlotTime = dr.Item("SSN_DURATION")
                                                Else
                                                    nSlotTime = 0
                                                End If
                                                If Not IsDBNull(dr.Item("DOD_CON_STARTDT")) Then
                                                    dSTime = oGenFunction.GetDateString(dr.Item("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(dr.Item("CSN_STIME")) Then
                                                    dSTime = oGenFunction.GetDateString(dr.Item("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If
                                                ' For a free slot the time is still written to
                                                ' data-approxtime even when the duration is zero, in
                                                ' which case it is the session start itself. The
                                                ' visible grey time span appears only for a non-zero
                                                ' duration.
                                                oGenFunction.ConvertToDate(dSTime, nTokenTime, "dd/MM/yyyy hh:mm tt")
                                                If nSlotTime <> 0 Then
                                                    nTokenTime = nTokenTime.AddMinutes((nToken - 1) * nSlotTime)
                                                End If

                                                ' As with booked slots, tokens numbered below
                                                ' SSN_ADVSTART carry the priority "P" marker.
                                                If nToken < dr.Item("SSN_ADVSTART") Then
                                                    sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & " data-approxtime='" & oGenFunction.GetDateString(nTokenTime, "hh:mm tt") & "'>" & nToken & "")
                                                    sb.AppendLine("<div class='Priority '>P</div>")
                                                Else
                                                    sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & " data-approxtime='" & oGenFunction.GetDateString(nTokenTime, "hh:mm tt") & "'>" & nToken & "")
                                                End If

                                                If nSlotTime <> 0 Then
                                                    sb.AppendLine("<span class='spnApproxTimeCAS' style='color:#DCD2D2;'>(" & oGenFunction.GetDateString(nTokenTime, "hh:mm tt") & ")</span>")
                                                End If
                                            Else
                                                If nToken < dr.Item("SSN_ADVSTART") Then
                                                    sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & ">" & nToken & "")
                                                    sb.AppendLine("<div class='Priority '>P</div>")
                                                Else
                                                    sb.AppendLine("<div class='" & sClassName & "'  " & sBlockedby & ">" & nToken & "")
                                                End If
                                            End If

                                            ' The serial number is shown faintly on the left of
                                            ' the free slot, next to the token number.
                                            sb.AppendLine("<span style='float:left;color:#DCD2D2;'>" & nStartToken & "</span>")

                                            sb.AppendLine("</div>")
                                            nStartToken = nStartToken + 1
                                        End If

                                    End If

                                End While
                            End If
                            ' The leave flag is reset after each session, so the next session of
                            ' the same doctor is checked on its own.
                            bLeaveFound = False
                        Next
                        ' A fixed-height spacer is added after the last session of each doctor
                        ' column.
                        sb.AppendLine("<div class='WCPer' style='height:35px;float:left;'>&nbsp;</div>")

                        ' A doctor with no token-settings rows gets a placeholder message in place
                        ' of slots.
                        If bPrevCon = False Then
                            sb.AppendLine("    <div class='DocDiv' style='text-align: center;width: 100%;height: 467px;background-color: rgba(250, 248, 207, 0.619608);white-space: normal;padding: 8px;' id='Doc01Div'>")
                            sb.AppendLine("No Token Settings found for this Doctor.")
                            sb.AppendLine("    </div>")
                        End If
                        bPrevCon = False
                        sb.AppendLine("    </div>")
                        sb.AppendLine("</div>")

                    End If

                Next
                ' When a specific doctor list was asked for (anything but "-1") and no doctors
                ' came back, the "no token settings" message is shown once for the whole view.
                If Not sDoctors = "-1" Then
                    If Not colDoctors.Count = 0 Then
                    Else
                        If Not bPrevCon = True Then
                            sb.AppendLine("    <div class='DocDiv' style='text-align: center;width: 100%;height: 467px;background-color: rgba(250, 248, 207, 0.619608);white-space: normal;padding: 8px;' id='Doc01Div'>")
                            sb.AppendLine("No Token Settings found for this Doctor.")
                            sb.AppendLine("    </div>")
                        End If
                    End If
                End If

            End If

            ' FillAppSummary receives the same appointment table and the one-day range, and its
            ' markup is added after the grid.
            sb.AppendLine(FillAppSummary(dtAppointments, ldHolidayDate, ldHolidayDate, sDoctors))

            sb.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            ' The last zero-based page index is ceiling(nDoctorCount / nDisplayCount) − 1. For
            ' example, 10 doctors at 7 per page give ceiling(1.43) − 1 = 1, so pages 0 and 1.
            sb.AppendLine("<input type='hidden' id='txtPageCount' value='" & Math.Ceiling(CDbl(nDoctorCount / CDbl(nDisplayCount))) - 1 & "'/>")
            ' The shown date goes in an invariant dd/MM/yyyy format, so client script can send it
            ' back unchanged for the next request.
            sb.AppendLine("<input type='hidden' id='txtCurDate' value='" & ldHolidayDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'/>")

            sb.AppendLine("</div>")
            ' The whole view is written in one call, as the last step of the Try. If anything
            ' fails earlier, this method writes none of the grid.
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' Failures are only logged, with the method name, the message and the raw request URL.
            ' The exception is not rethrown, so the caller gets no markup from this method.
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
End Class
