' Builds two kinds of AJAX reply for appointment screens, writing plain text or an HTML fragment
' straight into the page response. CopyAppointmentRadio loads a booking by serial, changes its
' equipment and start/end times, and saves it as a new booking; in move mode it also cancels the
' original. It replies "1" on success or an error sentence. The two GetAppointmentInfo methods
' load a dialysis or physio appointment together with the doctor, patient and user tables. They
' work out an age string from the date of birth and emit a tooltip block using the same markup and
' CSS classes.
Imports Microsoft.VisualBasic
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports System.Globalization
Imports System.Drawing
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.UI.Page
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.Mail

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Copies or moves the booking nAppBlockSlno to a new date and time slot and equipment.
    ''' sNewAppTime is expected as "start - durationInMinutes", for example "09:30 - 45", which
    ''' gives a start of 09:30 and an end of 10:15. Any exception, including a malformed time
    ''' string, ends in the Catch and writes an error text instead of "1".
    ''' </summary>
    Private Sub CopyAppointmentRadio(ByVal nAppBlockSlno As Long, ByVal AppBKLhcode As String, ByVal EquipmentCode As String, ByVal sNewAppDate As String, ByVal sNewAppTime As String, ByVal nNewToken As Integer, ByVal sNewScheduleSerial As String, ByVal sMode As String)
        Try
            Dim objCssdBLL As New CssdBLL
            Dim objCSSDbookingSaveDto As New CSSDbookingSaveDto
            Dim objCSSDbookingSaveDtoOld As New CSSDbookingSaveDto
            Dim objGen As New GenFunction
            Dim sTmpStartTime As String
            Dim sTmpDate As String
            Dim dtAppDate As DateTime = New DateTime()
            Dim dtTmp As DateTime = New DateTime()
            Dim dtStartTime As DateTime = New DateTime()
            Dim dtEndTime As DateTime = New DateTime()
            Dim sNewAppDateTime As String
            Dim sEndAppDateTime As String
            Dim strNextTime As String

            objGen.ConvertToDate(sNewAppDate, dtAppDate, "dd/MM/yyyy")
            ' Start and end both come from the part before "-"; only the end is then pushed
            ' forward by the duration.
            objGen.ConvertToTime(sNewAppTime.Split("-")(0).Trim, dtStartTime, "HH:mm")
            objGen.ConvertToTime(sNewAppTime.Split("-")(0).Trim, dtEndTime, "HH:mm")
            ' The text after "-" is converted implicitly to a number of minutes. If there is no
            ' "-", the index raises and control goes to the Catch.
            dtEndTime = dtEndTime.AddMinutes(sNewAppTime.Split("-")(1).Trim)

            ' These are 12-hour strings such as "09:30 AM" and "10:15 AM", built with the
            ' invariant culture so the AM/PM designator does not depend on the server culture.
            sTmpStartTime = dtStartTime.ToString("hh:mm tt", CultureInfo.InvariantCulture)
            strNextTime = dtEndTime.ToString("hh:mm tt", CultureInfo.InvariantCulture)

            ' The date part comes from VB's default Date-to-string conversion under the current
            ' culture. CDate at 62-63 parses these strings back under that same culture to get the
            ' full start and end DateTimes.
            sNewAppDateTime = dtAppDate & " " & sTmpStartTime
            sEndAppDateTime = dtAppDate & " " & strNextTime

            sTmpDate = dtStartTime.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)

            If sTmpDate = "" Then
                dtTmp = Date.Today
            Else
                If objGen.ConvertToDate(sTmpDate, dtTmp, "dd/MM/yyyy") = False Then
                    dtTmp = Date.Today
                End If
            End If

            ' The booking's other fields are taken from the existing record, so the new booking
            ' repeats them and only equipment and times differ.
            objCSSDbookingSaveDto = objCssdBLL.GetAppointmentDetailsDto(nAppBlockSlno)
            If sMode = "X" Then
                ' In move mode a second fetch gives the cancel call its own DTO, separate from
                ' objCSSDbookingSaveDto, whose equipment and times are overwritten below.
                objCSSDbookingSaveDtoOld = objCssdBLL.GetAppointmentDetailsDto(nAppBlockSlno)
            End If
            objCSSDbookingSaveDto.Equipment = EquipmentCode
            objCSSDbookingSaveDto.startTime = CDate(sNewAppDateTime)
            objCSSDbookingSaveDto.endTime = CDate(sEndAppDateTime)
            ' "X" means move and any other mode means copy. A move cancels the original once the
            ' new booking is saved.
            If sMode = "X" Then
                ' Setting Slno explicitly makes the cancel target the original booking serial
                ' passed in by the caller.
                objCSSDbookingSaveDtoOld.Slno = nAppBlockSlno
                objCSSDbookingSaveDtoOld.Remarks = "Cancelled Against Move"
                ' If this save throws, the cancel on the next line is never reached, so a failed
                ' move leaves the original booking in place.
                objCssdBLL.SaveCSSDbooking(objCSSDbookingSaveDto, "")
                objCssdBLL.CancelCSSDAppoinment(objCSSDbookingSaveDtoOld)
            Else
                objCssdBLL.SaveCSSDbooking(objCSSDbookingSaveDto, "")
            End If
            ' The caller tells success from failure by this exact "1"; every failure text starts
            ' with "Cannot".
            Response.Write("1") 'Successfully Copied 
        Catch ex As Exception
            If sMode = "X" Then
                Response.Write("Cannot Move Appoinment. " & ex.Message)
            Else
                Response.Write("Cannot Copy Appoinment. " & ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes an HTML tooltip for a dialysis appointment. It shows the doctor of the first linked
    ''' visit, the patient's name, number, age and sex, the booked times, the contact details, and
    ''' when the booking was created and edited.
    ''' </summary>
    Private Sub GetAppointmentInfoDialysis(ByVal Bkslno As Long, ByVal lhcode As String, ByVal SlotSerial As String)
        Dim objDto As New DialAppoinment
        Dim objBll As New DialysisBLL
        Dim sInfo As String
        Dim dtBlockSlot As New DataTable
        Dim dtVisit As DataTable
        Dim dtDoctor As DataTable
        Dim dtDTPT As DataTable
        Dim dtArrivalTime As DateTime
        Dim sDocName As String = "", sDocSpeci As String = ""
        Dim objDoctor As New DoctorBLL
        Dim strYear As Integer = 0
        Dim strMonth As Integer = 0
        Dim strDay As Integer = 0
        Dim objPatient As New PatientBLL
        Dim objUser As New UserProfileBLL
        Dim ageStr As String = ""
        Dim dobStr As String

        objDto = objBll.GetAppoinmentDTO(Bkslno)
        ' Visits are found through the appointment's DV_SLNO; only row 0 is used, for its doctor
        ' code.
        dtVisit = objBll.GetDialysisVisits(objDto.DV_SLNO, "")

        ' Loads the whole doctor table with blank filters and searches it in memory. A DO_CODE
        ' with no matching row makes the (0) index throw.
        dtDoctor = objDoctor.GetDatatable("", "", "", "")
        If dtVisit.Rows.Count > 0 Then
            sDocName = dtDoctor.Select("[DoCode]='" & dtVisit.Rows(0).Item("DO_CODE") & "'")(0).Item("DOCNAME")
            sDocSpeci = dtDoctor.Select("[DoCode]='" & dtVisit.Rows(0).Item("DO_CODE") & "'")(0).Item("DocSpeciality")
        End If

        dtDTPT = New DataTable
        ' With no patient number the table stays empty, so the date of birth below falls back to
        ' the value stored on the appointment.
        If objDto.PT_NO <> "" Then
            dtDTPT = objPatient.GetPatientById(objDto.PT_NO, "", "", "", "")
        End If
        Dim dtUser As DataTable
        dtUser = objUser.GetDatatable("")
        Dim Userby As Object
        ' The editor name comes from the logged-in user in Session, not from the appointment
        ' record. That session user must exist in the user table or the (0) index throws.
        Userby = dtUser.Select("[UserCode]='" & Session("UserCode") & "'")(0).Item("UserName")

        ' Despite its name, dtArrivalTime holds the date of birth. A DBNull birth date becomes
        ' today, which makes the day difference zero and skips the whole age block, leaving ageStr
        ' empty.
        If (dtDTPT IsNot Nothing) AndAlso (dtDTPT.Rows.Count > 0) Then
            dtArrivalTime = If(IsDBNull(dtDTPT.Rows(0).Item("PTD_DOB")), Date.Today, dtDTPT.Rows(0).Item("PTD_DOB"))
        Else
            dtArrivalTime = If(IsDBNull(objDto.DBD_PTDOB), Date.Today, objDto.DBD_PTDOB)
        End If

        If DateDiff(DateInterval.Day, dtArrivalTime, Date.Today) <> 0 Then
            ' DateDiff by Year counts calendar-year boundaries, so it overshoots by one year
            ' before this year's birthday. For example, with a birthday on 20 Nov and today 10
            ' Mar: the month difference is 3-11 = -8, which becomes one year less and 4 months.
            ' The day difference from 20 Mar is then -10, which becomes 3 months, counted from 20
            ' Feb, which is 18 days in a non-leap year.
            strYear = DateDiff(DateInterval.Year, dtArrivalTime, Date.Today)
            strMonth = DateDiff(DateInterval.Month, dtArrivalTime.AddYears(strYear), Date.Today)
            If strMonth < 0 Then
                strYear = strYear - 1
                strMonth = 12 + strMonth
            End If

            strDay = DateDiff(DateInterval.Day, dtArrivalTime.AddYears(strYear).AddMonths(strMonth), Date.Today)
            If strDay < 0 Then
                strMonth = strMonth - 1
                ' Borrowing a month can take the month count below zero, for example when the year
                ' correction left it at 0. In that case a year is borrowed as well.
                If strMonth < 0 Then
                    strYear = strYear - 1
                    strMonth = strMonth + 12
                End If
                strDay = DateDiff(DateInterval.Day, dtArrivalTime.AddYears(strYear).AddMonths(strMonth), Date.Today)
            End If
            dobStr = ""
            ' The birth date is shown when the patient row has a real PTD_DOB, or when there is no
            ' patient row at all. A patient row whose DOB is DBNull gets only the age text.
            If (dtDTPT IsNot Nothing) AndAlso (dtDTPT.Rows.Count > 0) Then
                If Not IsDBNull(dtDTPT.Rows(0).Item("PTD_DOB")) Then
                    dobStr = dtArrivalTime.ToString("dd MMM yyyy") & " - "
                End If
            Else
                dobStr = dtArrivalTime.ToString("dd MMM yyyy") & " - "
            End If

            ageStr = ""
            ' Zero parts are left out, so an age of exactly 2 years reads "2 Years ".
            If strYear > 0 Then
                ageStr = strYear & " Years "
            End If
            If strMonth > 0 Then
                ageStr = ageStr & strMonth & " Months "
            End If
            If strDay > 0 Then
                ageStr = ageStr & strDay & " Days "
            End If
        End If
        ' The markup is built by string concatenation. Free-text values are HtmlEncoded, while
        ' numbers, dates and fixed strings are inserted as they are.
        sInfo = "        <div style='padding:5px; background-color:white;'>         "
        sInfo = sInfo & "        <div id='" & Bkslno & "' class='ToolTipDiv' style='background-color:white'> "
        sInfo = sInfo & "        <div style='line-height:22px;'> "

        sInfo = sInfo & "        <h1 class='tDoctor'>Dr." & HttpUtility.HtmlEncode(sDocName) & "</h1><br/> "
        sInfo = sInfo & "        <h2 class='tSpeciality'>" & HttpUtility.HtmlEncode(sDocSpeci) & "</h2>  "
        ' Each icon appears only for a trimmed "Y" flag. The negative top margin lifts it beside
        ' the doctor heading.
        If objDto.DBC_CONFIRM.ToString().Trim = "Y" Then
            sInfo = sInfo & " <img src='img/confirm.png' border='0' class='Confirmed' title='Appointment Confirmed' style='float:right;margin-top: -29px;'>"
        End If
        If objDto.DBC_MARK.ToString().Trim = "Y" Then
            sInfo = sInfo & "<img src='img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' style='float:right;margin-top: -29px;'>"
        End If
        sInfo = sInfo & "</div>       <div id='tSlotDiv'> "
        sInfo = sInfo & "                <h1 class='tPatientName'>" & HttpUtility.HtmlEncode(Trim(objDto.DBC_PTNAME))
        If (objDto.PT_NO.ToString().Trim.Length > 0) Then
            sInfo = sInfo & "<br/>" & HttpUtility.HtmlEncode(Convert.ToString(objDto.PT_NO))
        End If

        sInfo = sInfo & "</h1> "
        ' The age line needs at least one nonzero part, so a birth date of today, or an unknown
        ' one, hides both the age and the sex.
        If ageStr.Length > 0 Then
            sInfo = sInfo & "                <h1 class='tAge'>" & dobStr & ageStr & ", " & HttpUtility.HtmlEncode(Convert.ToString(objDto.DBC_PTSEX)) & "</h1> "
        End If
        sInfo = sInfo & "                <h1 class='tTime'>" & objDto.DBD_BOOKFRMTIME.ToString("HH:mm", CultureInfo.InvariantCulture) & " To " & objDto.DBD_BOOKTOTIME.ToString("HH:mm", CultureInfo.InvariantCulture) & "</h1> "
        ' The booking date uses VB's default Date-to-string conversion, so its format follows the
        ' server culture.
        sInfo = sInfo & "                <h2 class='tDate'>" & objDto.DBD_BOOKDATE & "</h2> "

        ' The mobile test uses the untrimmed length as a Boolean, so a mobile of only spaces still
        ' opens this section, even though the check at 198 then prints nothing for it.
        If (Len(Trim(objDto.DBC_PTADD1)) > 0 Or Len(Trim(objDto.DBC_PTEMAIL)) > 0 Or Len(objDto.DBC_PTMOBILE)) Then
            sInfo = sInfo & "                <hr/><br/> "
            If Len(Trim(objDto.DBC_PTADD1)) > 0 Then
                sInfo = sInfo & "                <h3 class='tAddress'>" & HttpUtility.HtmlEncode(Trim(objDto.DBC_PTADD1 & "")) & "</h3><br/> "
            End If
            If Len(Trim(objDto.DBC_PTEMAIL)) > 0 Then
                sInfo = sInfo & "                <h3 class='tAddress'>" & HttpUtility.HtmlEncode(objDto.DBC_PTEMAIL.ToString.ToLower) & "</h3><br/>    "
            End If

            If Len(Trim(objDto.DBC_PTMOBILE)) > 0 Then
                sInfo = sInfo & "                <h3 class='tAddress'>" & HttpUtility.HtmlEncode(Convert.ToString(objDto.DBC_PTMOBILE)) & "</h3><br/>    "
            End If
        End If
        sInfo = sInfo & "                <hr/><br/> "
        If Not (IsDBNull(objDto.DBD_ENTDATE)) Then

            sInfo = sInfo & "                <h3 class='tAddress'>Created On:" & objDto.DBD_ENTDATE.ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture) & "</h3><br/> "
        End If
        If Not (IsDBNull(objDto.DBD_EDITDATE)) Then
            ' The editor shown is the session user resolved at 119.
            sInfo = sInfo & "                <h3 class='tAddress'>Last Edited On:" & CDate(objDto.DBD_EDITDATE).ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture) & "  By " & HttpUtility.HtmlEncode(Convert.ToString(Userby)) & "</h3><br/> "
        End If
        sInfo = sInfo & "            </div> "

        sInfo = sInfo & "        </div> "

        sInfo = sInfo & "        </div> "
        ' The whole fragment goes out in one write, with no surrounding page markup.
        Response.Write(sInfo)
    End Sub
    ''' <summary>
    ''' Writes the same tooltip layout for a physio appointment. Here the doctor comes from the
    ''' appointment's own DoCode and the editor from its UserCode. The booking date has a fixed
    ''' format, and an unset edit date still shows the editor.
    ''' </summary>
    Private Sub GetAppointmentInfoPhysio(ByVal Bkslno As Long, ByVal lhcode As String, ByVal SlotSerial As String)
        Dim objDto As New PhysioDTO
        Dim objBll As New PhysioBLL
        Dim sInfo As String
        Dim dtBlockSlot As New DataTable
        Dim dtArrivalTime As DateTime
        Dim sDocName As String = "", sDocSpeci As String = ""
        Dim dtDoctorName As DataTable
        Dim objDoctor As New DoctorBLL
        Dim strYear As Integer = 0
        Dim strMonth As Integer = 0
        Dim strDay As Integer = 0
        Dim objPatient As New PatientBLL
        Dim objUser As New UserProfileBLL
        Dim ageStr As String = ""
        Dim dobStr As String

        objDto = objBll.GetAppoinmentDTO(Bkslno)

        dtDoctorName = objDoctor.GetDatatable("", "", "", "")
        ' An empty DoCode skips the lookup and leaves the heading as just "Dr.". A code with no
        ' match makes the (0) index throw.
        If objDto.DoCode <> "" Then
            sDocName = dtDoctorName.Select("[DoCode]='" & objDto.DoCode & "'")(0).Item("DOCNAME")
            sDocSpeci = dtDoctorName.Select("[DoCode]='" & objDto.DoCode & "'")(0).Item("DocSpeciality")
        End If

        Dim dtDTPT As DataTable
        dtDTPT = New DataTable
        If objDto.PatientNo <> "" Then
            dtDTPT = objPatient.GetPatientById(objDto.PatientNo, "", "", "", "")
        End If
        Dim dtUser As DataTable
        dtUser = objUser.GetDatatable("")
        Dim Userby As Object
        ' The user code must be present in the user table; otherwise the (0) index throws before
        ' any output is written.
        Userby = dtUser.Select("[UserCode]='" & objDto.UserCode & "'")(0).Item("UserName")

        If (dtDTPT IsNot Nothing) AndAlso (dtDTPT.Rows.Count > 0) Then
            dtArrivalTime = If(IsDBNull(dtDTPT.Rows(0).Item("PTD_DOB")), Date.Today, dtDTPT.Rows(0).Item("PTD_DOB"))
        Else
            dtArrivalTime = If(IsDBNull(objDto.DOB), Date.Today, objDto.DOB)
        End If

        ' The age arithmetic is the same as in the dialysis method; see the worked example there.
        If DateDiff(DateInterval.Day, dtArrivalTime, Date.Today) <> 0 Then
            strYear = DateDiff(DateInterval.Year, dtArrivalTime, Date.Today)
            strMonth = DateDiff(DateInterval.Month, dtArrivalTime.AddYears(strYear), Date.Today)
            If strMonth < 0 Then
                strYear = strYear - 1
                strMonth = 12 + strMonth
            End If

            strDay = DateDiff(DateInterval.Day, dtArrivalTime.AddYears(strYear).AddMonths(strMonth), Date.Today)
            If strDay < 0 Then
                strMonth = strMonth - 1
                If strMonth < 0 Then
                    strYear = strYear - 1
                    strMonth = strMonth + 12
                End If
                strDay = DateDiff(DateInterval.Day, dtArrivalTime.AddYears(strYear).AddMonths(strMonth), Date.Today)
            End If
            dobStr = ""
            If (dtDTPT IsNot Nothing) AndAlso (dtDTPT.Rows.Count > 0) Then
                If Not IsDBNull(dtDTPT.Rows(0).Item("PTD_DOB")) Then
                    dobStr = dtArrivalTime.ToString("dd MMM yyyy") & " - "
                End If
            Else
                dobStr = dtArrivalTime.ToString("dd MMM yyyy") & " - "
            End If

            ageStr = ""
            If strYear > 0 Then
                ageStr = strYear & " Years "
            End If
            If strMonth > 0 Then
                ageStr = ageStr & strMonth & " Months "
            End If
            If strDay > 0 Then
                ageStr = ageStr & strDay & " Days "
            End If
        End If
        sInfo = "        <div style='padding:5px; background-color:white;'>         "
        sInfo = sInfo & "        <div id='" & Bkslno & "' class='ToolTipDiv' style='background-color:white'> "
        sInfo = sInfo & "        <div style='line-height:22px;'> "

        sInfo = sInfo & "        <h1 class='tDoctor'>Dr." & HttpUtility.HtmlEncode(sDocName) & "</h1><br/> "
        sInfo = sInfo & "        <h2 class='tSpeciality'>" & HttpUtility.HtmlEncode(sDocSpeci) & "</h2>  "
        If objDto.PTC_CONFIRM.ToString().Trim = "Y" Then
            sInfo = sInfo & " <img src='img/confirm.png' border='0' class='Confirmed' title='Appointment Confirmed' style='float:right;margin-top: -29px;'>"
        End If
        If objDto.PTC_MARK.ToString().Trim = "Y" Then
            sInfo = sInfo & "<img src='img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' style='float:right;margin-top: -29px;'>"
        End If
        sInfo = sInfo & "</div>       <div id='tSlotDiv'> "
        sInfo = sInfo & "                <h1 class='tPatientName'>" & HttpUtility.HtmlEncode(Trim(objDto.PatientName))
        If (objDto.PatientNo.ToString().Trim.Length > 0) Then
            sInfo = sInfo & "<br/>" & HttpUtility.HtmlEncode(Convert.ToString(objDto.PatientNo))
        End If

        sInfo = sInfo & "</h1> "

        If ageStr.Length > 0 Then
            sInfo = sInfo & "                <h1 class='tAge'>" & dobStr & ageStr & ", " & HttpUtility.HtmlEncode(Convert.ToString(objDto.Gender)) & "</h1> "
        End If
        sInfo = sInfo & "                <h1 class='tTime'>" & objDto.FromTime.ToString("HH:mm", CultureInfo.InvariantCulture) & " To " & objDto.ToTime.ToString("HH:mm", CultureInfo.InvariantCulture) & "</h1> "

        ' Unlike the dialysis version, the date here is fixed to dd/MM/yyyy in the invariant
        ' culture.
        sInfo = sInfo & "                <h2 class='tDate'>" & objDto.BookDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</h2> "

        If (Len(Trim(objDto.Address1)) > 0 Or Len(Trim(objDto.Email)) > 0 Or Len(objDto.Mobile)) Then
            sInfo = sInfo & "                <hr/><br/> "
            If Len(Trim(objDto.Address1)) > 0 Then
                sInfo = sInfo & "                <h3 class='tAddress'>" & HttpUtility.HtmlEncode(Trim(objDto.Address1 & "")) & "</h3><br/> "
            End If
            If Len(Trim(objDto.Email)) > 0 Then
                sInfo = sInfo & "                <h3 class='tAddress'>" & HttpUtility.HtmlEncode(objDto.Email.ToString.ToLower) & "</h3><br/>    "
            End If
            If Len(Trim(objDto.Mobile)) > 0 Then
                sInfo = sInfo & "                <h3 class='tAddress'>" & HttpUtility.HtmlEncode(Convert.ToString(objDto.Mobile)) & "</h3><br/>    "
            End If

        End If
        sInfo = sInfo & "                <hr/><br/> "
        If Not (IsDBNull(objDto.EntryDate)) Then

            sInfo = sInfo & "                <h3 class='tAddress'>Created On:" & objDto.EntryDate.ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture) & "</h3><br/> "
        End If
        If Not (IsDBNull(objDto.EditDate)) Then
            ' An EditDate equal to Nothing, the type's default value, prints the editor without a
            ' timestamp rather than a meaningless default date.
            If (objDto.EditDate = Nothing) Then
                sInfo = sInfo & "                <h3 class='tAddress'>Last Edited By " & HttpUtility.HtmlEncode(Convert.ToString(Userby)) & "</h3><br/> "
            Else
                sInfo = sInfo & "                <h3 class='tAddress'>Last Edited On:" & objDto.EditDate.ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture) & "  By " & HttpUtility.HtmlEncode(Convert.ToString(Userby)) & "</h3><br/> "
            End If
        End If
        sInfo = sInfo & "            </div> "

        sInfo = sInfo & "        </div> "

        sInfo = sInfo & "        </div> "
        Response.Write(sInfo)
    End Sub


End Class
