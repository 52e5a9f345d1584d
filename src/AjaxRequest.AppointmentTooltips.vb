' Builds HTML fragments for AJAX callers and writes them straight to the page response.
' GetAppointmentInfo loads the hospital settings and the appointment row through the BLL classes,
' works out the patient's age from the date of birth, and then joins the markup together. Database
' text goes through HtmlText before it is added. GetDateTime writes the server's current time and
' date. Neither method returns a value; each one's only output is Response.Write.
Imports System.IO
Imports System.Data
Imports System.Security.Cryptography
Imports System.Globalization
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core


Partial Class AjaxRequest


    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Reads only the first row of the returned table. If the table is empty, Rows(0) throws before
    ''' any markup is built, so the catch logs it and an empty string is written.
    ''' </summary>
    Private Sub GetAppointmentInfo(ByVal Bkslno As Long, ByVal lhcode As String, ByVal SlotSerial As String)

        Dim Result As String = ""

        Try

            Dim objAppointmentDto As New AppointmentDto

            Dim objAppBll As New AppointmentBLL

            Dim objAppDT As New DataTable
            Dim Years, Months, Days As Integer
            Dim tAge As String
            Dim tAppDob As String = ""
            Dim tRefNo As String
            Dim tApEndDatetime As DateTime
            ' Zero defaults leave tAge empty when the date of birth is today, or is null and falls
            ' back to today.
            Days = 0
            Months = 0
            Years = 0
            tAge = ""


            Dim objHospitalDTO As New HospitalSettingsDto : Dim settingsBLL As New SettingsBLL : objHospitalDTO = settingsBLL.GetHospitalSettings()

            ' The literal "S" is passed through to the BLL unchanged.
            objAppDT = objAppBll.GetAppointmentInfo(Bkslno, lhcode, SlotSerial, "S")


            Dim SlotDuration = objAppBll.GetSheduleSlotDuration(SlotSerial)

            ' The end time is the ApBk_AppTo value plus the slot length, so 10:00 with a 15-minute
            ' slot gives 10:15. It is computed only in slot-based mode, which is also the only
            ' mode in which the time line is shown.
            If objHospitalDTO.AppointmentMode = Cylaza.Mediware.CAS.Core.HospitalSettingsDto.AppointmentModes.SlotBased Then
                tApEndDatetime = CDate(objAppDT.Rows(0).Item("ApBk_AppTo"))
                tApEndDatetime = tApEndDatetime.AddMinutes(SlotDuration)
            End If

            ' A null DOB becomes today, so the day difference below is 0 and both the age and the
            ' DOB text are left out.
            Dim DOB As Date = If(IsDBNull(objAppDT.Rows(0).Item("DOB")), DateTime.Today, objAppDT.Rows(0).Item("DOB"))

            If DateDiff(DateInterval.Day, DOB, DateTime.Today) = 0 Then
            Else
                ' DateDiff by year counts calendar-year boundaries, not completed years, so the
                ' month and day steps correct it. If the birth month is eight months after today's
                ' month, Months comes out as -8. Years then drops by one and Months becomes 4.
                Years = DateDiff(DateInterval.Year, DOB, DateTime.Today)
                Months = DateDiff(DateInterval.Month, DOB.AddYears(Years), DateTime.Today)
                If Months < 0 Then
                    Years = Years - 1
                    Months = 12 + Months
                End If
                ' A negative day count means the birth day of the month is still ahead. One month
                ' is then borrowed, along with a year if Months was 0, and the days are counted
                ' again from the adjusted anniversary.
                Days = DateDiff(DateInterval.Day, DOB.AddYears(Years).AddMonths(Months), DateTime.Today)
                If Days < 0 Then
                    Months = Months - 1
                    If Months < 0 Then
                        Years = Years - 1
                        Months = Months + 12
                    End If
                    Days = DateDiff(DateInterval.Day, DOB.AddYears(Years).AddMonths(Months), DateTime.Today)
                End If
                tAppDob = ""
                If IsDBNull(objAppDT.Rows(0).Item("DOB")) = False Then tAppDob = CType(DOB, Date).ToString("dd MMM yyyy") + " - "

                tAge = ""
                ' Parts equal to zero are left out, so an infant of exactly two months shows only
                ' "2 Months ".
                If Years > 0 Then tAge = CType(Years, String) + " Years "
                If Months > 0 Then tAge = tAge + CType(Months, String) + " Months "
                If Days > 0 Then tAge = tAge + CType(Days, String) + " Days "
            End If

            Result = "        <div style='padding:5px; background-color:white;'>         "
            ' The booking serial becomes the element id, so the caller can find this tooltip in
            ' the page.
            Result = Result + "        <div id='" + CType(Bkslno, String) + "' class='ToolTipDiv' style='background-color:white'> "
            Result += "        <div style='line-height:22px;'> "
            Result = Result & "        <h1 class='tClinicName'>" & HtmlText(objAppDT.Rows(0).Item("AppHospital")) & "</h1><br/> "
            Result = Result & "        <h1 class='tDoctor'>Dr." & HtmlText(objAppDT.Rows(0).Item("DOC_NAme")) & "</h1><br/> "

            Result = Result & "        <h2 class='tSpeciality'>" & HtmlText(objAppDT.Rows(0).Item("SPC_DESC")) & "</h2>  "
            ' Only a trimmed value of exactly "Y" shows the icon; any other value, including
            ' empty, shows nothing.
            If objAppDT.Rows(0).Item("ApBk_AppConfirm").ToString().Trim() = "Y" Then
                Result += " <img src='img/confirm.png' border='0' class='Confirmed' title='Appointment Confirmed' style='float:right;margin-top: -29px;'>"
            End If

            If objAppDT.Rows(0).Item("ApBk_AppArrivalMark").ToString().Trim() = "Y" Then
                Result += "<img src='img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' style='float:right;margin-top: -29px;'>"
            End If
            Result += "</div>       <div id='tSlotDiv'> "

            Result = Result & "                <h1 class='tPatientName'>" & HtmlText(Trim(objAppDT.Rows(0).Item("ApBk_PtName")))
            If objAppDT.Rows(0).Item("ApBk_PtNo").ToString().Trim().Length > 0 Then
                Result = Result & "<br/>" & HtmlText(objAppDT.Rows(0).Item("ApBk_PtNo"))
            End If
            Result = Result & "</h1> "
            ' The DOB, age and sex line appears only when some age part is above zero.
            If tAge.Length > 0 Then
                Result = Result & "                <h1 class='tAge'>" & tAppDob & tAge & ", " & HtmlText(objAppDT.Rows(0).Item("Sex")) & "</h1> "
            End If
            If objHospitalDTO.AppointmentMode = Cylaza.Mediware.CAS.Core.HospitalSettingsDto.AppointmentModes.SlotBased Then
                Result = Result & "                <h1 class='tTime'>" & CType(objAppDT.Rows(0).Item("ApBk_AppFrom"), Date).ToString("HH:mm", CultureInfo.InvariantCulture) & " To " & CType(tApEndDatetime, Date).ToString("HH:mm", CultureInfo.InvariantCulture) & "</h1> "
            End If
            Result = Result & "                <h2 class='tDate'>" & HtmlText(objAppDT.Rows(0).Item("ApBk_CAppDate")) & "</h2> "


            ' Len returns a number that AndAlso treats as a Boolean, so any nonzero trimmed length
            ' counts as present. The DBNull test comes first, so Trim is never called on a null
            ' value.
            If (Not IsDBNull(objAppDT.Rows(0).Item("ApBk_PtAddress"))) AndAlso
                Len(Trim(objAppDT.Rows(0).Item("ApBk_PtAddress"))) Then

                ' tRefNo is reused for the address, email and mobile blocks. All three use the
                ' tAddress class.
                tRefNo = Trim(objAppDT.Rows(0).Item("ApBk_PtAddress") & "")

                Result = Result & "                <h3 class='tAddress'>" & HtmlText(Trim(tRefNo)) & "</h3><br/> "
            End If

            If Not IsDBNull(objAppDT.Rows(0).Item("ApBk_PtEmail")) AndAlso
                Len(Trim(objAppDT.Rows(0).Item("ApBk_PtEmail"))) Then

                tRefNo = Trim(objAppDT.Rows(0).Item("ApBk_PtEmail") & "")

                Result = Result & "                <h3 class='tAddress'>" & HtmlText(Trim(tRefNo)) & "</h3><br/> "
            End If
            If Not IsDBNull(objAppDT.Rows(0).Item("ApBk_PtMobile")) AndAlso
                Len(Trim(objAppDT.Rows(0).Item("ApBk_PtMobile"))) Then

                tRefNo = Trim(objAppDT.Rows(0).Item("ApBk_PtMobile") & "")

                Result = Result & "                <h3 class='tAddress'>" & HtmlText(Trim(tRefNo)) & "</h3><br/> "
            End If

            Result += "                <hr/><br/> "
            ' The "By" part is appended only when CreatedBy is not null. The timestamp uses a
            ' fixed pattern with the invariant culture, so it does not follow the server locale.
            If Not IsDBNull(objAppDT.Rows(0).Item("ApBk_AppCreatedOn")) Then Result = Result & "                <h3 class='tAddress'>Created On:" & CType(objAppDT.Rows(0).Item("ApBk_AppCreatedOn"), Date).ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture) & " " & (If(IsDBNull(objAppDT.Rows(0).Item("CreatedBy")) = False, "By " & HtmlText(CType(objAppDT.Rows(0).Item("CreatedBy"), String)), "")) & "</h3><br/> "
            If Not IsDBNull(objAppDT.Rows(0).Item("EditDate")) Then Result = Result & "                <h3 class='tAddress'>Last Edited On:" & CType(objAppDT.Rows(0).Item("EditDate"), Date).ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture) & "  By " & HtmlText(objAppDT.Rows(0).Item("EditedBy")) & "</h3><br/> "

            Result += "            </div> "

            Result += "        </div> "
            Result += "        </div> "

        Catch ex As Exception
            ' Result is not cleared here, so any markup built before the failure is still written
            ' below.
            Dim ErrFnObj As New GenFunction : ErrFnObj.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

        Response.Write(Result)
    End Sub
    ''' <summary>
    ''' Uses the server's local clock, with a 12-hour AM/PM time and the invariant culture, so month
    ''' and day names are always English.
    ''' </summary>
    Private Sub GetDateTime()



        Dim Result As String = ""

        Result = "<h1 id='TimeDispDiv' class='TimeStyle'>" & DateTime.Now.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</h1>"
        Result += "<h1 id='DateDispDiv' class='TimeStyle'>" & DateTime.Today.ToString("ddd, dd MMM yyyy", CultureInfo.InvariantCulture) & "</h1> "



        Response.Write(Result)
    End Sub

End Class
