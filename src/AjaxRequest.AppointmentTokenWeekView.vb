Imports System.Globalization
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Core
Imports System.Text
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.Mail
Imports System.Data.OleDb
Imports System.Web.Script.Serialization
Imports System.Net.Mail
Imports System.Web


Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Functions"
    ''' <summary>
    ''' Writes a seven-day token grid for the doctor code in sDoctors to the response. Each day is
    ''' one column, and each session row from the token settings lists tokens 1 to SSN_ADVBOOK as
    ''' blocked, booked or free cells. The summary and paging inputs follow. Appointments and blocks
    ''' are fetched once for the whole week and filtered per day by date string. Leave is fetched
    ''' per day.
    ''' </summary>
    Private Sub AppToken_WeekView(ByVal Hospital As String, ByVal sDate As String, ByVal sDoctors As String, Optional ByVal nCurrentPage As Int32 = 0)
        ' This is set once any day draws a session, and it is not reset per day. Once True, later
        ' days in the same call also skip the "No Token Settings" message.
        Dim IsDoctHavetokenSettings As Boolean
        Dim dDate As Date
        Dim dtHolidays As DataTable
        Dim dtNonConsultDays As DataTable
        Dim dtAppointments As DataTable
        Dim objAppDo As AppointmentBLL
        Dim gf As GenFunction = New GenFunction
        Dim objDocToken As ScheduleBLL = New ScheduleBLL
        Dim objPSB As DataTable
        Dim objDoctorBlockingBLL As AppBlockBLL
        Dim dtAppBlock As DataTable
        Dim dtDoctorsLeave As DataTable
        Dim objDoctorDtoList As List(Of DoctorDto)
        Dim sDocToken As StringBuilder
        objPSB = New DataTable()
        dtHolidays = New DataTable()
        ' This is the index of the last day, so the day loop runs 0 To 6 and draws seven columns,
        ' and one page moves the grid by nMaxSlots + 1 = 7 days.
        Dim nMaxSlots As Integer = 6
        objAppDo = New AppointmentBLL()
        dtAppointments = New DataTable()
        objDoctorBlockingBLL = New AppBlockBLL()
        dtAppBlock = New DataTable()
        dtNonConsultDays = New DataTable()
        objDoctorDtoList = New List(Of DoctorDto)
        sDocToken = New StringBuilder()
        Dim i As Int32
        Dim BlockSlots As Integer

        ' This is the pixel height of one token. A block cell is drawn this tall per token it
        ' covers, e.g. a three-token block is 25 * 3 = 75px high.
        Dim SlierUpto As Int32 = 25
        Dim fr As Int64 = 0
        Dim to1 As Int64 = 0
        Dim sBgndCls As String = ""
        Dim sImg As String = ""

        ' This is the running number printed on free cells. It restarts at 1 for each day and
        ' again after each session header, then grows by a block's token count or by 1 per booked
        ' or free cell.
        Dim ListAdded As Integer = 0
        Dim t As Integer = 0
        Dim appblockerType As String = ""
        ' This is recomputed per day only when the holiday table has rows. Otherwise it keeps its
        ' starting False.
        Dim IsDocHoliday As Boolean = False
        ' This is True while the current session has a leave row. It is cleared after every
        ' session, so leave never carries into the next session or day.
        Dim IsDoct As Boolean = False
        Dim appblockType As String = ""
        Dim DoccolorTitle As String = ""

        Dim EditScreenRights As UserRightsDto = New UserRightsDto()
        Dim up As UserProfileBLL = New UserProfileBLL()
        Dim BLKSRights As UserRightsDto = New UserRightsDto()
        Dim RegScrRights As UserRightsDto = New UserRightsDto()
        Dim VisitScrRights As UserRightsDto = New UserRightsDto()
        Dim iGraceTime As Int32 = 0
        iGraceTime = System.Configuration.ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS")
        If IsNothing(iGraceTime) Then iGraceTime = 0
        ' Negative settings are clamped to 0. A day gets edit, new-slot or unblock classes only
        ' when it is on or after today plus this many days. With 1, today's cells stay read-only.
        If iGraceTime < 0 Then iGraceTime = 0
        Try
            ' These rights use the Hospital argument as passed, before it is replaced by the
            ' session hospital below. Only their Add, Edit and Delete flags are read later.
            EditScreenRights = up.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
            BLKSRights = up.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
            RegScrRights = up.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
            VisitScrRights = up.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)

            Dim isAuthCancelVisit As Boolean = False
            Dim AuthCount As Int32 = (New LabResultBLL).GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
            ' A positive count allows the CancelVisit class on arrived appointments that have a
            ' patient number.
            If AuthCount > 0 Then
                isAuthCancelVisit = True
            End If

            ' An empty or unparsable sDate falls back to today. The week starts on that exact day,
            ' not on a Sunday or the 1st.
            If sDate = "" Then
                dDate = Date.Today
            ElseIf Not gf.ConvertToDate(sDate, dDate, "dd/MM/yyyy") Then
                dDate = Date.Today
            End If

            ' Only the value 1 turns on the approximate token times in titles, text and
            ' data-approxtime attributes.
            Dim ShowApproxDuration As Int32 = 0
            ShowApproxDuration = System.Configuration.ConfigurationManager.AppSettings("ShowApproximateDurationInCAS")
            If IsNothing(ShowApproxDuration) Then ShowApproxDuration = 0
            ' The page moves the start in whole weeks, e.g. a start on the 10th with page 2
            ' becomes the 24th.
            dDate = dDate.AddDays(nCurrentPage * (nMaxSlots + 1))
            ' From here on every lookup uses the session hospital, whatever was passed in.
            Hospital = Session("HoCode")
            dtHolidays = objAppDo.GetHospitalHolidays(Hospital)
            dtNonConsultDays = objAppDo.GetNonConsultingDays(sDoctors, Hospital)
            ' Each returned row is one session, and every day column draws all of them that pass
            ' the consultation check.
            objPSB = objAppDo.GetDocTokenSettings(sDoctors, Hospital, "")
            ' The range covers the seven drawn days, dDate to dDate + 6, so per-day filters never
            ' need another query.
            dtAppointments = objAppDo.GetAppointmentAsDt(sDoctors, dDate, dDate.AddDays(nMaxSlots), Session("HoCode"))
            dtAppBlock = objDoctorBlockingBLL.GetAppSlotBlockingForDoctor(Hospital, sDoctors, dDate, dDate.AddDays(nMaxSlots))
            sDocToken.Append("<div style='width:100%; overflow:auto'>")

            For i = 0 To nMaxSlots
                ListAdded = 1
                ' Leave is read per day, and it is matched to a session by doctor and session code
                ' below.
                dtDoctorsLeave = New AppointmentBLL().GetDoctorsLeaveFortheDay(sDoctors, dDate.AddDays(i), Session("HoCode"))
                ' Each column gets an equal integer share of the width, Int(100 / 7) = 14%.
                sDocToken.Append("<div class='divDocOuter' style='width:" + Int(100 / (nMaxSlots + 1)).ToString() + "%'>")
                sDocToken.AppendLine("<div  class='DoctorHead'>" & dDate.AddDays(i).ToString("dddd, dd MMM yyyy", CultureInfo.InvariantCulture) & "</div>")
                If Not IsNothing(dtHolidays) Then
                    If dtHolidays.Rows.Count > 0 Then
                        Dim ll() As DataRow
                        ' Unlike the other filters, this one concatenates the date in its default
                        ' string form rather than a fixed dd/MM/yyyy format.
                        ll = dtHolidays.Select("[HOD_DATE]='" & dDate.AddDays(i) & "'")
                        If ll.Count > 0 Then
                            IsDocHoliday = True
                            DoccolorTitle = If(IsDBNull(ll(0)("HOC_DESC")) = False, ll(0)("HOC_DESC"), "")
                        Else
                            IsDocHoliday = False
                        End If
                    End If

                End If

                ' A holiday column shows only the banner and description, and no sessions are
                ' drawn for it.
                If IsDocHoliday = True Then

                    sDocToken.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:87%;' id='Doc01Div'>")
                    sDocToken.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;padding-left: 7px;'> Hospital Holiday </div>")
                    sDocToken.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;'> " & HttpUtility.HtmlEncode(DoccolorTitle) & " </div>")
                    sDocToken.AppendLine("    </div>")

                    ' This extra close ends the divDocOuter opened for the day. The non-holiday
                    ' branch closes it after its own DocDiv.
                    sDocToken.AppendLine("    </div>")
                Else
                    sDocToken.AppendLine("    <div class='DocDiv' id='DocDiv" & i + 1 & "'>")

                    ' All token-setting rows are walked for each non-holiday day.
                    For Each dr As DataRow In objPSB.Select()
                        ' The check is passed the doctor, date and non-consulting days but not the
                        ' current row, so it only decides whether this day shows sessions at all.
                        If DoctorHaveConsultation(sDoctors, dDate.AddDays(i), Hospital, dtNonConsultDays) Then
                            IsDoctHavetokenSettings = True
                            Dim stBlocker As String = ""
                            ' With "Y", a session on leave still lists its tokens under the leave
                            ' banner, and the banner uses the red style.
                            stBlocker = System.Configuration.ConfigurationManager.AppSettings("CheckAppointment")
                            ' The token counter restarts for each session, so numbering begins at
                            ' 1 per session.
                            t = 0


                            sDocToken.AppendLine("<div class='WCPer green' style='float:left;' title='" & HttpUtility.HtmlEncode(dr("CSC_DESC") & "") & "'>" & HttpUtility.HtmlEncode(dr("CSC_DESC") & "") & "</div>")

                            ListAdded = 1

                            If dtDoctorsLeave.Rows.Count > 0 Then
                                Dim l1() As DataRow
                                ' Only the first matching leave row is read for its remarks.
                                l1 = dtDoctorsLeave.Select("[DO_CODE]='" & sDoctors & "' AND [CS_CODE]='" & dr("CS_CODE") & "'")
                                If l1.Count > 0 Then
                                    IsDoct = True
                                    appblockerType = l1(0)("DOC_REMARKS").ToString()

                                End If
                            End If

                            If IsDoct = True Then

                                If stBlocker = "Y" Then
                                    sDocToken.AppendLine("    <div class='AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:97%;color:red;font-size:15px;font-weight:bold;' id='Doc01Div'>")
                                Else
                                    sDocToken.AppendLine("    <div class='DocDiv AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:97%;color:black;font-size:15px;font-weight:bold;height:35px;' id='Doc01Div'>")
                                End If

                                sDocToken.AppendLine("Doctor on Leave")
                                sDocToken.AppendLine("    </div>")

                            End If
                            ' Tokens are drawn when the session has no leave, or when the setting
                            ' asks for them anyway. In that case IsDoct stays True, so no new or
                            ' edit classes are added to those cells.
                            If IsDoct = False Or stBlocker = "Y" Then

                                ' The counter is increased before use, so tokens run 1 through
                                ' SSN_ADVBOOK inclusive.
                                While (t < dr("SSN_ADVBOOK"))
                                    Dim sFilter As String = ""
                                    t = t + 1
                                    ' A block matches when token t lies within its APN_FROMTOKEN
                                    ' to APN_TOTOKEN range for this day, doctor and session.
                                    sFilter = "[DATESTRING]='" & dDate.AddDays(i).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and [AB_DoctorCode]='" & dr("DO_CODE") & "' and "
                                    sFilter = sFilter & " " & t & " >=  [APN_FROMTOKEN] and "
                                    sFilter = sFilter & " " & t & " <= [APN_TOTOKEN] and [AB_SessionCode]='" & dr("cs_code") & "'"
                                    Dim Appt() As DataRow = dtAppBlock.Select(sFilter)
                                    If Appt.Count > 0 Then
                                        ' A block is drawn once, at its last token. For a block of
                                        ' 3–5, tokens 3 and 4 emit nothing, and token 5 emits one
                                        ' cell covering three tokens.
                                        If t = Val(Appt(0)("APN_TOTOKEN") & "") Then
                                            Dim totaltokens As Int32 = Val(Appt(0)("APN_TOTOKEN") & "") - Val(Appt(0)("APN_FROMTOKEN") & "")
                                            ' Both ends count, so 3–5 gives 5 − 3 + 1 = 3 tokens.
                                            BlockSlots = totaltokens + 1
                                            sBgndCls = " data-date='" & dDate.AddDays(i).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                                            sBgndCls = sBgndCls & " data-slot='" & t & "'"
                                            sBgndCls = sBgndCls & " data-mode='B'"
                                            sBgndCls = sBgndCls & " data-app='" & Appt(0)("APBLK_NO") & "'"
                                            sBgndCls = sBgndCls & " id='divSlot" & dDate.AddDays(i).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & t & "'"
                                            sBgndCls = sBgndCls & " data-token='" & Val(Appt(0)("APN_FROMTOKEN") & "") & "'"
                                            sBgndCls = sBgndCls & " data-totoken='" & Val(Appt(0)("APN_TOTOKEN") & "") & "'"
                                            sBgndCls = sBgndCls & " data-session='" & dr("cs_code") & "'"
                                            sBgndCls = sBgndCls & " style='height:" & SlierUpto * BlockSlots & "px;text-align:center;white-space: normal;word-break: break-word;'"

                                            appblockType = "appblock WCPer "
                                            ' The unblock action is offered only with delete
                                            ' rights on the blocking screen, and only for days on
                                            ' or after today plus the grace days.
                                            If BLKSRights.Delete Then
                                                If dDate.AddDays(i) >= Date.Today.AddDays(iGraceTime) Then
                                                    appblockType = appblockType & " UnBlockEvent"
                                                End If
                                            End If

                                            sDocToken.AppendLine("<div " & sBgndCls & " class='" & appblockType & "'>" & "<span class='AppTime'>" & Val(Appt(0)("APN_FROMTOKEN") & "") & " - " & Val(Appt(0)("APN_TOTOKEN") & "") & "</span>" & " - " & HttpUtility.HtmlEncode(Appt(0)("AB_BlockRemarks") & ""))

                                            sDocToken.AppendLine("</div>")
                                            ' Adding the whole range keeps the running number on
                                            ' later free cells in step with the tokens the block
                                            ' hid.
                                            ListAdded = ListAdded + BlockSlots
                                        End If
                                        ' This clears the attributes for the next token, including
                                        ' the block tokens that drew nothing.
                                        sBgndCls = ""

                                    Else
                                        ' Only an uncancelled booking with exactly this token,
                                        ' session, doctor and date counts. Standby bookings are
                                        ' not filtered out, and the first matching row is the one
                                        ' shown.
                                        sFilter = "[ApBk_CAppDate]='" & dDate.AddDays(i).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and [ApBk_DoctorCode]='" & dr("DO_CODE") & "' and  [ApBk_AppCancel]='N' and "
                                        sFilter = sFilter & " [APBK_SESSIONCODE]='" & dr("cs_code") & "' and [APBK_APPTOKEN]=" & t

                                        Dim Appts() As DataRow = dtAppointments.Select(sFilter)
                                        If Appts.Count > 0 Then
                                            sBgndCls = "data-date='" & dDate.AddDays(i).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                                            sBgndCls = sBgndCls & " data-doc='" & dr("DO_CODE") & "'"
                                            sBgndCls = sBgndCls & " data-mode='A'"
                                            sBgndCls = sBgndCls & " data-session='" & dr("cs_code") & "'"
                                            sBgndCls = sBgndCls & " id='divSlot" & dDate.AddDays(i).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dr("cs_code") & t & i & "'"
                                            sBgndCls = sBgndCls & " data-token='" & t & "'"
                                            sBgndCls = sBgndCls & " data-app='" & Appts(0)("ApBk_SLNO") & "'"
                                            sBgndCls = sBgndCls & " data-tooltip='" & Appts(0)("ApBk_SLNO") & "'"
                                            sBgndCls = sBgndCls & " data-Lh='" & Appts(0)("ApBk_LocalHospitalCode") & "'"
                                            sBgndCls = sBgndCls & " id='divSlot" & dDate.AddDays(i).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dr("cs_code") & t & i & "'"
                                            sBgndCls = sBgndCls & " data-token='" & t & "'"
                                            ' Null remarks add no data-Remarks attribute, and
                                            ' blank remarks add an empty one.
                                            If Not IsDBNull(Appts(0)("ApBk_AppRemarks")) Then
                                                If Len(Trim(Appts(0)("ApBk_AppRemarks"))) > 0 Then

                                                    sBgndCls = sBgndCls & " data-Remarks='" & HttpUtility.HtmlEncode(Appts(0)("ApBk_AppRemarks").ToString()) & "'"
                                                Else
                                                    sBgndCls = sBgndCls & " data-Remarks=''"
                                                End If

                                            End If
                                            ' Null patient numbers add no data-ptno attribute, and
                                            ' blank ones add an empty one.
                                            If Not IsDBNull(Appts(0)("ApBk_PtNo")) Then
                                                If Len(Trim(Appts(0)("ApBk_PtNo"))) > 0 Then
                                                    sBgndCls = sBgndCls & " data-ptno='" & Appts(0)("ApBk_PtNo") & "'"
                                                Else
                                                    sBgndCls = sBgndCls + " data-ptno=''"
                                                End If

                                            End If

                                            ' The title attribute is opened here and left open so
                                            ' that the approximate time and remarks can be
                                            ' appended. It is closed by the quote added further
                                            ' down.
                                            sBgndCls = sBgndCls & " title='" & t & " - " & HttpUtility.HtmlEncode(StrConv(Appts(0)("ApBk_PtName") & "", VbStrConv.ProperCase))

                                            ' The approximate time is the session start plus (t −
                                            ' 1) session durations, e.g. a 09:00 start, 10-minute
                                            ' duration and token 4 give 09:30. DOD_CON_STARTDT is
                                            ' used when present, otherwise CSN_STIME.
                                            If ShowApproxDuration = 1 Then
                                                Dim ApboDuration As Integer = 0
                                                Dim Dod_Con_startdtString As String = ""
                                                Dim approxTime As Date

                                                If Not IsDBNull(dr("SSN_DURATION")) Then
                                                    ApboDuration = dr("SSN_DURATION")
                                                Else
                                                    ApboDuration = 0
                                                End If
                                                If Not IsDBNull(dr("DOD_CON_STARTDT")) Then
                                                    Dod_Con_startdtString = gf.GetDateString(dr("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                Else
                                                    If Not IsDBNull(dr("CSN_STIME")) Then
                                                        Dod_Con_startdtString = gf.GetDateString(dr("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                    End If

                                                End If
                                                gf.ConvertToDate(Dod_Con_startdtString, approxTime, "dd/MM/yyyy hh:mm tt")
                                                ' A zero or null duration adds no time to the title.
                                                If ApboDuration <> 0 Then
                                                    approxTime = approxTime.AddMinutes((t - 1) * ApboDuration)
                                                    sBgndCls = sBgndCls & "(" & gf.GetDateString(approxTime, "hh:mm tt") & ")"
                                                End If
                                            End If

                                            appblockType = "AppEditSlot app WCPer"
                                            If Appts(0)("ADC_TELECONSULT") = "Y" Then
                                                appblockType = appblockType + " AppTeleConsult"
                                            End If
                                            If Not IsDBNull(Appts(0)("ApBk_AppRemarks")) Then
                                                If Len(Trim(Appts(0)("ApBk_AppRemarks"))) > 0 Then
                                                    sBgndCls = sBgndCls & " [ " & HttpUtility.HtmlEncode(Appts(0)("ApBk_AppRemarks").ToString()) & " ]"
                                                    ' Remarks containing "D-Visit" anywhere add the
                                                    ' NoButtons class.
                                                    If InStr(Appts(0)("ApBk_AppRemarks"), "D-Visit") Then
                                                        appblockType = appblockType + " NoButtons"
                                                    End If

                                                End If
                                            End If

                                            ' This closes the title attribute opened above.
                                            sBgndCls = sBgndCls & "' "

                                            sImg = ""
                                            ' The arrival icon takes precedence over the
                                            ' confirmation icon, so a booking that is both only
                                            ' shows as arrived.
                                            If Appts(0)("ApBk_AppArrivalMark") = "Y" Then
                                                sImg = "<img src='img/Arrived.png' border='0'  class='Arrived' />"
                                                ' An arrived booking with no patient number gets
                                                ' NoCancel. With a patient number, only authorised
                                                ' users get CancelVisit, and only when AppType is
                                                ' not "D".
                                                If IsDBNull(Appts(0)("ApBk_PtNo")) = True Or Appts(0)("ApBk_PtNo").ToString.Trim = "" Then
                                                    appblockType = appblockType + " NoCancel "
                                                Else
                                                    If isAuthCancelVisit AndAlso Not Appts(0)("AppType") = "D" Then
                                                        appblockType = appblockType + " NoCancel CancelVisit "
                                                    End If
                                                End If

                                            ElseIf Appts(0)("ApBk_AppConfirm") = "Y" Then
                                                sImg = "<img src='img/confirm.png' border='0'  class='Confirmed' />"

                                            End If

                                            ' The follow-up, teleconsult, phone, new-patient and
                                            ' VIP icons are added independently, so one cell can
                                            ' show several of them.
                                            If Appts(0)("VSC_FOLLOWUP") = "Y" Then
                                                sImg = sImg & "<img src='Img/followup.png' border='0'  class='FollowUP' />"

                                            End If
                                            If Appts(0)("ADC_TELECONSULT") = "Y" Then
                                                sImg = sImg & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"

                                            End If

                                            If Appts(0)("ADC_APPTYPE").ToString() = "P" Then
                                                sImg = sImg & "<img src='Img/Phone.png' title='Phone Booking' border='0'   class='PhoneBook' />"
                                            End If

                                            If IsDBNull(Appts(0)("ApBk_PtNo")) = True Or Appts(0)("ApBk_PtNo").ToString.Trim = "" Then
                                                sImg = sImg & "<img src='img/add_fd.png' border='0'  class='NewPatient' />"
                                            End If
                                            If Not IsDBNull(Appts(0)("pttype")) Then

                                                If Appts(0)("pttype") = "VI" Then
                                                    sImg = sImg & "<img src='img/vip.png' border='0' style='' class='ImgVIP' />"
                                                ElseIf (Appts(0)("pttype") = "VV") Then
                                                    sImg = sImg & "<img src='img/vvip.png' border='0' style='' class='ImgVVIP' />"
                                                End If

                                            End If
                                            ' WP bookings add no badge. PP and MM add a small
                                            ' lettered badge before the text.
                                            If Not IsDBNull(Appts(0)("APBK_APPFROMMODULE")) Then
                                                If Appts(0)("APBK_APPFROMMODULE") = "WP" Then

                                                ElseIf Appts(0)("APBK_APPFROMMODULE") = "PP" Then
                                                    sImg = sImg & " <div title='Appointment from Patient Portal' style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                ElseIf Appts(0)("APBK_APPFROMMODULE") = "MM" Then
                                                    sImg = sImg & " <div title='Appointment from Manorama' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                End If
                                            End If

                                            ' The visible text is the token number, then the
                                            ' patient name in proper case.
                                            sImg = sImg & "<span class='AppTime'>" & t & "</span> - "
                                            sImg = sImg & HttpUtility.HtmlEncode(StrConv(Appts(0)("ApBk_PtName") & "", VbStrConv.ProperCase))
                                            ' This repeats the title's approximate-time
                                            ' calculation, this time to show the time in the cell
                                            ' text.
                                            If ShowApproxDuration = 1 Then
                                                Dim ApboDuration As Integer = 0
                                                Dim Dod_Con_startdtString As String = ""
                                                Dim approxTime As Date
                                                If Not IsDBNull(dr("SSN_DURATION")) Then
                                                    ApboDuration = dr("SSN_DURATION")
                                                Else
                                                    ApboDuration = 0
                                                End If
                                                If Not IsDBNull(dr("DOD_CON_STARTDT")) Then
                                                    Dod_Con_startdtString = gf.GetDateString(dr("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                Else
                                                    If Not IsDBNull(dr("CSN_STIME")) Then
                                                        Dod_Con_startdtString = gf.GetDateString(dr("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                    End If
                                                End If
                                                gf.ConvertToDate(Dod_Con_startdtString, approxTime, "dd/MM/yyyy hh:mm tt")
                                                If ApboDuration <> 0 Then
                                                    approxTime = approxTime.AddMinutes((t - 1) * ApboDuration)
                                                    sImg = sImg & "(" & gf.GetDateString(approxTime, "hh:mm tt") & ")"
                                                End If
                                            End If
                                            If Not IsDBNull(Appts(0)("ApBk_AppRemarks")) Then
                                                If Len(Trim(Appts(0)("ApBk_AppRemarks"))) > 0 Then
                                                    sImg = sImg & " [ " & HttpUtility.HtmlEncode(Appts(0)("ApBk_AppRemarks").ToString()) & " ]"
                                                End If
                                            End If

                                            ' Edit actions are added only to bookings not yet
                                            ' marked arrived. The booking's session must not be on
                                            ' leave, the user needs edit rights, and the day must
                                            ' be on or after today plus the grace days.
                                            If Appts(0)("ApBk_AppArrivalMark") = "N" Then

                                                If EditScreenRights.Edit = True And IsDoct = False Then

                                                    If dDate.AddDays(i) >= Date.Today.AddDays(iGraceTime) Then
                                                        appblockType = appblockType & " EditEvent"

                                                        ' With a patient number the cell can open a visit,
                                                        ' otherwise a registration. Either class is added
                                                        ' only on the day exactly equal to today plus the
                                                        ' grace days.
                                                        If Not IsDBNull(Appts(0)("APBK_PTNO")) Then
                                                            If VisitScrRights.Edit Then
                                                                If dDate.Date.AddDays(i) = DateTime.Now.Date.AddDays(iGraceTime) Then
                                                                    appblockType = appblockType + " NewVisitEdit"
                                                                End If
                                                            End If
                                                        Else
                                                            If RegScrRights.Add Then
                                                                If dDate.Date.AddDays(i) = DateTime.Now.Date.AddDays(iGraceTime) Then
                                                                    appblockType = appblockType + " NewRegistration"
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If


                                            ' This third calculation feeds data-approxtime. With a
                                            ' zero duration, the attribute carries the unshifted
                                            ' session start.
                                            If ShowApproxDuration = 1 Then
                                                Dim ApboDuration As Integer = 0
                                                Dim Dod_Con_startdtString As String = ""
                                                Dim approxTime As Date
                                                If Not IsDBNull(dr("SSN_DURATION")) Then
                                                    ApboDuration = dr("SSN_DURATION")
                                                Else
                                                    ApboDuration = 0
                                                End If
                                                If Not IsDBNull(dr("DOD_CON_STARTDT")) Then
                                                    Dod_Con_startdtString = gf.GetDateString(dr("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                Else
                                                    If Not IsDBNull(dr("CSN_STIME")) Then
                                                        Dod_Con_startdtString = gf.GetDateString(dr("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                    End If

                                                End If

                                                gf.ConvertToDate(Dod_Con_startdtString, approxTime, "dd/MM/yyyy hh:mm tt")
                                                If ApboDuration <> 0 Then
                                                    approxTime = approxTime.AddMinutes((t - 1) * ApboDuration)
                                                End If
                                                ' Tokens below SSN_ADVSTART get the "P" marker, e.g.
                                                ' with 4, tokens 1 to 3 are marked.
                                                If t < dr("SSN_ADVSTART") Then
                                                    sDocToken.AppendLine("<div class='" & appblockType & "'  " & sBgndCls & " data-approxtime='" & gf.GetDateString(approxTime, "hh:mm tt") & "'>" & sImg & "")
                                                    sDocToken.AppendLine("<div class='Priority '>P</div>")
                                                    sDocToken.AppendLine("</div>")
                                                Else
                                                    sDocToken.AppendLine("<div class='" & appblockType & "'  " & sBgndCls & " data-approxtime='" & gf.GetDateString(approxTime, "hh:mm tt") & "'>" & sImg & "")
                                                    sDocToken.AppendLine("</div>")
                                                End If
                                            ElseIf t < dr("SSN_ADVSTART") Then
                                                sDocToken.AppendLine("<div class='" & appblockType & "'  " & sBgndCls & ">" & sImg & "")
                                                sDocToken.AppendLine("<div class='Priority '>P</div>")
                                                sDocToken.AppendLine("</div>")
                                            Else
                                                sDocToken.AppendLine("<div class='" & appblockType & "'  " & sBgndCls & ">" & sImg & "")
                                                sDocToken.AppendLine("</div>")
                                            End If
                                            ' A booked token takes one step of the running number.
                                            ListAdded = ListAdded + 1

                                        Else
                                            ' A free token carries mode F and its token number,
                                            ' with no appointment number.
                                            sBgndCls = "data-date='" & dDate.AddDays(i).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                                            sBgndCls = sBgndCls & " data-doc='" & dr("DO_CODE") & "'"
                                            sBgndCls = sBgndCls & " data-mode='F'"
                                            sBgndCls = sBgndCls & " data-session='" & dr("cs_code") & "'"
                                            sBgndCls = sBgndCls & " id='divSlot" & dDate.AddDays(i).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dr("cs_code") & t & i & "'"
                                            sBgndCls = sBgndCls & " data-token='" & t & "'"

                                            appblockType = "AppNewSlot gray WCPer "
                                            ' A free token can be booked only with add rights, no
                                            ' leave on the session and a day on or after today
                                            ' plus the grace days. Registration is offered only on
                                            ' the day exactly at that limit.
                                            If EditScreenRights.Add = True And IsDoct = False Then
                                                If dDate.AddDays(i) >= Date.Today.AddDays(iGraceTime) Then
                                                    appblockType = appblockType + " NewEvent"
                                                    If RegScrRights.Add Then
                                                        If dDate.Date.AddDays(i) = DateTime.Now.Date.AddDays(iGraceTime) Then
                                                            appblockType = appblockType + " NewRegistration"
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If ShowApproxDuration = 1 Then
                                                Dim ApboDuration As Integer = 0
                                                Dim Dod_Con_startdtString As String = ""
                                                Dim approxTime As Date
                                                If Not IsDBNull(dr("SSN_DURATION")) Then
                                                    ApboDuration = dr("SSN_DURATION")
                                                Else
                                                    ApboDuration = 0
                                                End If
                                                If Not IsDBNull(dr("DOD_CON_STARTDT")) Then
                                                    Dod_Con_startdtString = gf.GetDateString(dr("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                Else
                                                    If Not IsDBNull(dr("CSN_STIME")) Then
                                                        Dod_Con_startdtString = gf.GetDateString(dr("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                    End If

                                                End If
                                                gf.ConvertToDate(Dod_Con_startdtString, approxTime, "dd/MM/yyyy hh:mm tt")
                                                If ApboDuration <> 0 Then
                                                    approxTime = approxTime.AddMinutes((t - 1) * ApboDuration)
                                                End If
                                                If t < dr("SSN_ADVSTART") Then
                                                    ' The cell div is left open here so that the
                                                    ' priority marker, time and running number are
                                                    ' written inside it. It is closed after the running
                                                    ' number.
                                                    sDocToken.AppendLine("<div class='" & appblockType & "'  " & sBgndCls & " data-approxtime='" & gf.GetDateString(approxTime, "hh:mm tt") & "'>" & t & "")
                                                    sDocToken.AppendLine("<div class='Priority '>P</div>")
                                                Else
                                                    sDocToken.AppendLine("<div class='" & appblockType & "'  " & sBgndCls & " data-approxtime='" & gf.GetDateString(approxTime, "hh:mm tt") & "'>" & t & "")
                                                End If

                                                ' The grey time is shown only when a duration is
                                                ' set.
                                                If ApboDuration <> 0 Then
                                                    sDocToken.AppendLine("<span style='color:#DCD2D2;'>(" & gf.GetDateString(approxTime, "hh:mm tt") & ")</span>")
                                                End If
                                            Else
                                                If t < dr("SSN_ADVSTART") Then
                                                    sDocToken.AppendLine("<div class='" & appblockType & "'  " & sBgndCls & ">" & t & "")
                                                    sDocToken.AppendLine("<div class='Priority '>P</div>")
                                                Else
                                                    sDocToken.AppendLine("<div class='" & appblockType & "'  " & sBgndCls & ">" & t & "")
                                                End If

                                            End If
                                            ' The running number is shown on free cells only,
                                            ' after the token number.
                                            sDocToken.AppendLine("<span style='float:left;color:#DCD2D2;'>" & ListAdded & "</span>")
                                            sDocToken.AppendLine("</div>")
                                            ' A free token takes one step of the running number.
                                            ListAdded = ListAdded + 1

                                        End If
                                    End If

                                End While
                            End If
                            ' This clears leave for the next session. It is also cleared when the
                            ' consultation check fails, because IsDoct is only ever set inside
                            ' that branch.
                            IsDoct = False
                        End If
                    Next

                    sDocToken.AppendLine("<div class='WCPer' style='height:35px;float:left;'>&nbsp;</div>")
                    ' This message appears only while no session has yet been drawn in this call.
                    If Not IsDoctHavetokenSettings Then

                        sDocToken.AppendLine("    <div class='DocDiv' style='text-align: center;width: 100%;height: 467px;background-color: rgba(250, 248, 207, 0.619608);white-space: normal;padding: 8px;' id='Doc01Div'>")
                        sDocToken.AppendLine("No Token Settings found for this Doctor.")
                        sDocToken.AppendLine("    </div>")
                    End If


                    ' These close the DocDiv and the day's divDocOuter.
                    sDocToken.AppendLine("    </div>")
                    sDocToken.AppendLine("</div>")
                End If
            Next

            ' The summary covers the same seven days as the grid. The hidden date is the shifted
            ' start, so the client can page from it.
            sDocToken.AppendLine(FillAppSummary(dtAppointments, dDate, dDate.AddDays(nMaxSlots), sDoctors))
            sDocToken.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            sDocToken.AppendLine("<input type='hidden' id='txtCurDate' value='" & dDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'/>")
            sDocToken.AppendLine("</div>")
            ' The HTML is sent only once it is complete.
            Response.Write(sDocToken.ToString)

        Catch ex As Exception
            ' On failure the exception is only logged, and this method writes nothing to the
            ' response.
            gf.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally

        End Try
    End Sub

#End Region
End Class
