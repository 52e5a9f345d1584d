Imports System.Globalization
Imports System.Web
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads the appointment for Bkslno and uses its DoCode, PatientNo and UserCode to pick rows
    ''' from the doctor, patient and user tables. It then works out the patient's age and writes one
    ''' HTML tooltip fragment straight to the response, with nothing returned to the caller.
    ''' </summary>
    Private Sub GetAppointmentInfoRadio(ByVal Bkslno As Int64, ByVal lhcode As String, ByVal SlotSerial As String)
        Dim sbr As New System.Text.StringBuilder
        Dim objradio As New RadiologyDTO
        Dim objRadioBLL As New CssdBLL
        Dim dtdoctor As New DataTable
        Dim dtDrDetails As DataTable
        Dim dobDate As Date

        Dim objDrBLL As New DoctorBLL

        Dim docname As String, docSpeciality As String
        Dim dtpatient As DataTable, dtUserName As DataTable
        Dim diffyear As Integer = 0, diffMonth As Integer
        Dim diffDays As Integer = 0

        Dim objPatientBLL As New PatientBLL, objUserBLL As New UserProfileBLL
        Dim Strage As String = ""
        Dim strDob As String = Nothing

        docname = ""
        docSpeciality = ""

        ' Every later lookup keys off fields of this DTO, so it must be loaded before the doctor,
        ' patient and user tables are searched.
        objradio = objRadioBLL.GetAppoinmentDTO(Bkslno)
        ' The doctor table is fetched once and filtered in memory by the appointment's DoCode
        ' below, rather than being queried for one code.
        dtDrDetails = objDrBLL.GetDatatable("", "", "", "")

        Dim dr() As DataRow = Nothing
        ' With an empty DoCode or no matching row, docname and docSpeciality stay "", so the
        ' heading renders as just "Dr.".
        If objradio.DoCode <> "" Then
            dr = dtDrDetails.Select("[DoCode]='" & objradio.DoCode & "'")
            If dr.Count > 0 Then
                docname = CType(dr(0)("DOCNAME"), String)
                docSpeciality = CType(dr(0)("DocSpeciality"), String)
            End If
        End If
        'get patient information
        dtpatient = New DataTable
        ' The patient record is only fetched when the appointment has a patient number; otherwise
        ' dtpatient stays an empty table, which sends the DOB choice below to the DTO's own DOB.
        If objradio.PatientNo <> "" Then dtpatient = objPatientBLL.GetPatientById(objradio.PatientNo, "", "", "", "")

        'get user name
        dtUserName = objUserBLL.GetDatatable("")
        ' When no user row matches UserCode, LockedBy becomes "", so the "By" text on the edit
        ' line is blank.
        Dim drUser() As DataRow = dtUserName.Select("[UserCode]='" & objradio.UserCode & "'")
        Dim LockedBy As Object = If(drUser.Length > 0, drUser(0)("UserName"), "")

        ' DOB precedence: the patient record's PTD_DOB first, otherwise the DTO's DOB; a DBNull in
        ' either case becomes today.
        If (dtpatient IsNot Nothing) AndAlso (dtpatient.Rows.Count > 0) Then
            dobDate = If(IsDBNull(dtpatient.Rows(0)("PTD_DOB")), Date.Today, dtpatient.Rows(0)("PTD_DOB"))
        Else
            dobDate = If(IsDBNull(objradio.DOB), Date.Today, objradio.DOB)
        End If
        ' A DOB equal to today, which includes both DBNull fallbacks, skips the whole age block,
        ' so Strage stays empty and the age heading is not written.
        If (DateDiff(Microsoft.VisualBasic.DateInterval.Day, dobDate, Date.Today) <> 0) Then
            ' DateDiff by Year counts calendar-year boundaries, so it overshoots by one before
            ' this year's birthday; the month step corrects that. Example: DOB 20 Nov 2000, today
            ' 10 Mar 2024 gives 24 years, then months from 20 Nov 2024 = -8, so 23 years and 4
            ' months.
            diffyear = DateDiff(Microsoft.VisualBasic.DateInterval.Year, dobDate, Date.Today)
            diffMonth = DateDiff(Microsoft.VisualBasic.DateInterval.Month, dobDate.AddYears(diffyear), Date.Today)
            If (diffMonth < 0) Then
                diffyear = diffyear - 1
                diffMonth = 12 + (diffMonth)
            End If

            ' Continuing the example, days from 20 Mar 2024 to 10 Mar 2024 = -10, so one month is
            ' borrowed and days are recounted from 20 Feb 2024, giving 19 in a leap year. The
            ' result is 23 years, 3 months, 19 days.
            diffDays = DateDiff(Microsoft.VisualBasic.DateInterval.Day, (dobDate.AddYears(diffyear)).AddMonths(diffMonth), Date.Today)
            If (diffDays < 0) Then
                diffMonth = diffMonth - 1
                ' The month can only go below zero here when it was 0 before the borrow; a year is
                ' borrowed instead, so -1 becomes 11.
                If (diffMonth < 0) Then
                    diffyear = diffyear - 1
                    diffMonth = diffMonth + 12
                End If
                diffDays = DateDiff(Microsoft.VisualBasic.DateInterval.Day, (dobDate.AddYears(diffyear)).AddMonths(diffMonth), Date.Today)
            End If

            strDob = ""
            ' On the patient-record path the date prefix is shown only for a real PTD_DOB. On the
            ' DTO path it is shown whenever this block runs, because a DBNull DOB there already
            ' skipped the block.
            If (dtpatient IsNot Nothing) AndAlso (dtpatient.Rows.Count > 0) Then
                If Not IsDBNull(dtpatient.Rows(0)("PTD_DOB")) Then
                    strDob = dobDate.ToString("dd MMM yyyy") & " - "
                End If
            Else
                strDob = dobDate.ToString("dd MMM yyyy") & " - "
            End If

            Strage = ""
            ' Zero parts are dropped, for example 0 years, 5 months, 0 days gives "5 Months ". The
            ' trailing spaces stay in the text.
            If diffyear > 0 Then Strage = diffyear & " Years "
            If diffMonth > 0 Then Strage = Strage & diffMonth & " Months "
            If diffDays > 0 Then Strage = Strage & diffDays & " Days "
        End If

        sbr.Append("        <div style='padding:5px; background-color:white;'>         ")

        ' The tooltip container's id is the booking serial, so each appointment's fragment has a
        ' distinct id.
        sbr.Append("        <div id='" & Bkslno & "' class='ToolTipDiv' style='background-color:white'> ")
        sbr.Append("        <div style='line-height:22px;'> ")
        sbr.Append("        <h1 class='tDoctor'>Dr." & docname & "</h1><br/> ")
        sbr.Append("        <h2 class='tSpeciality'>" & docSpeciality & "</h2>  ")

        ' The confirmed icon appears only when PTC_CONFIRM trims to "Y", and the arrived icon only
        ' when PTC_MARK does. Both float right with a negative top margin beside the doctor
        ' heading.
        Select Case (objradio.PTC_CONFIRM.ToString.Trim)
            Case "Y"
                sbr.Append(" <img src='img/confirm.png' border='0' class='Confirmed' title='Appointment Confirmed' style='float:right;margin-top: -29px;'>")
        End Select

        If objradio.PTC_MARK.ToString.Trim = "Y" Then
            sbr.Append("<img src='img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' style='float:right;margin-top: -29px;'>")
        End If

        ' This closes the doctor header block and opens the slot details block, which the closing
        ' tags at the end of the method balance.
        sbr.Append("</div>       <div id='tSlotDiv'> ")
        sbr.Append("                <h1 class='tPatientName'>" & Trim(objradio.PatientName))
        If objradio.PatientNo.ToString.Trim.Length > 0 Then
            sbr.Append("<br/>" & objradio.PatientNo)
        End If
        sbr.Append("</h1> ")

        ' The age line is written only when Strage is non-empty, as "<dob> - <age>, <gender>", for
        ' example "20 Nov 2000 - 23 Years 3 Months 19 Days , M". The DOB format uses the current
        ' culture, while the times and dates below use the invariant culture.
        If Strage.Length > 0 Then
            sbr.Append("                <h1 class='tAge'>" & strDob & Strage & ", " & objradio.Gender & "</h1> ")
        End If

        sbr.Append("                <h1 class='tTime'>" & (objradio.FromTime.ToString("HH:mm", CultureInfo.InvariantCulture)) & " To " & (objradio.ToTime.ToString("HH:mm", CultureInfo.InvariantCulture)) & "</h1> ")

        'extra infor
        sbr.Append("                <h2 class='tDate'>" & (objradio.BookDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</h2> ")

        ' Address, email and mobile each get their own line only when they are non-blank after
        ' trimming. Email is lower-cased.
        If ((Len(Trim(objradio.Address1)) > 0 Or Len(Trim(objradio.Email)) > 0) = True) Or Len(objradio.Mobile) Then
            sbr.Append("                <hr/><br/> ")
            If Len(Trim(objradio.Address1)) > 0 Then sbr.Append("                <h3 class='tAddress'>" & Trim(objradio.Address1 & "") & "</h3><br/> ")
            If Len(Trim(objradio.Email)) > 0 Then sbr.Append("                <h3 class='tAddress'>" & objradio.Email.ToString.ToLower & "</h3><br/>    ")
            If Len(Trim(objradio.Mobile)) > 0 Then sbr.Append("                <h3 class='tAddress'>" & objradio.Mobile & "</h3><br/>    ")
        End If
        ' A second separator is always written, whether or not the contact block appeared.
        sbr.Append("                <hr/><br/> ")

        If Not IsDBNull(objradio.EntryDate) Then
            sbr.Append("                <h3 class='tAddress'>Created On:" & (objradio.EntryDate.ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture)) & "</h3><br/> ")
        End If

        ' EditDate goes through CDate before formatting, and the editing user's name from the user
        ' table is appended to the line.
        If Not IsDBNull(objradio.EditDate) Then
            sbr.Append("                <h3 class='tAddress'>Last Edited On:" & (CDate(objradio.EditDate).ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture)) & "  By " & LockedBy & "</h3><br/> ")
        End If

        sbr.Append("            </div> ")
        sbr.Append("        </div> ")

        sbr.Append("        </div> ")

        ' The fragment is written with a single Response.Write after it is fully built, so an
        ' exception earlier in the method writes none of it.
        Response.Write(sbr.ToString)
    End Sub

    ''' <summary>
    ''' This is the same tooltip as the radiology version, with the same age arithmetic and markup.
    ''' The differences are the AyurvedaBLL appointment DTO, a doctor table scoped to the session's
    ''' HoCode, and an edit line that handles an unset EditDate.
    ''' </summary>
    Private Sub GetAppointmentInfoAyurveda(ByVal Bkslno As Int64, ByVal lhcode As String, ByVal SlotSerial As String)
        Dim sbr As New System.Text.StringBuilder
        Dim objAyrevdaDTO As New AyurvedaDto
        Dim objAyreveda As New AyurvedaBLL

        Dim dobDate As Date
        Dim diffyear As Integer = 0, diffMonth As Integer, diffDays As Integer
        Dim Strage As String = ""
        Dim strDob As String = Nothing

        Dim dtPatientDetails As New DataTable
        Dim objPatBLL As New PatientBLL
        Dim objUserBLL As New UserProfileBLL

        Dim dtDrDetails As DataTable
        Dim objDrBLL As New DoctorBLL
        Dim docname As String, docSpeciality As String
        Dim dtpatient As DataTable, dtUserName As DataTable

        docname = ""
        docSpeciality = ""
        diffDays = 0 : diffMonth = 0
        objAyrevdaDTO = objAyreveda.GetAppoinmentDTO(Bkslno)
        ' This depends on Session("HoCode") being set for the request; the doctor lookup below
        ' only sees doctors returned for that value.
        dtDrDetails = New AyurvedaBLL().GetDatatableAyur(Session("HoCode"), "")

        'get DR details
        If objAyrevdaDTO.DoCode <> "" Then
            ' The same filter is evaluated up to three times; the first call confirms a match
            ' exists before row 0 is read.
            If dtDrDetails.Select("[DoCode]='" & objAyrevdaDTO.DoCode & "'").Count > 0 Then
                docname = CType(dtDrDetails.Select("[DoCode]='" & objAyrevdaDTO.DoCode & "'")(0)("DOCNAME"), String)
                docSpeciality = CType(dtDrDetails.Select("[DoCode]='" & objAyrevdaDTO.DoCode & "'")(0)("DocSpeciality"), String)
            End If
        End If

        'get patient information
        dtpatient = New DataTable
        If objAyrevdaDTO.PatientNo <> "" Then dtpatient = objPatBLL.GetPatientById(objAyrevdaDTO.PatientNo, "", "", "", "")

        'get user name
        dtUserName = objUserBLL.GetDatatable("")
        Dim drUser() As DataRow = dtUserName.Select("[UserCode]='" & objAyrevdaDTO.UserCode & "'")
        Dim LockedBy As Object = If(drUser.Length > 0, drUser(0)("UserName"), "")
        If (dtpatient IsNot Nothing) AndAlso (dtpatient.Rows.Count > 0) Then
            dobDate = If(IsDBNull(dtpatient.Rows(0)("PTD_DOB")), Date.Today, dtpatient.Rows(0)("PTD_DOB"))
        Else
            dobDate = If(IsDBNull(objAyrevdaDTO.DOB), Date.Today, objAyrevdaDTO.DOB)
        End If
        ' The age is derived exactly as in the radiology tooltip, including the year and month
        ' borrowing when the month or day difference comes out negative.
        If (DateDiff(Microsoft.VisualBasic.DateInterval.Day, dobDate, Date.Today) <> 0) Then
            diffyear = DateDiff(Microsoft.VisualBasic.DateInterval.Year, dobDate, Date.Today)
            diffMonth = DateDiff(Microsoft.VisualBasic.DateInterval.Month, dobDate.AddYears(diffyear), Date.Today)
            If (diffMonth < 0) Then
                diffyear = diffyear - 1
                diffMonth = 12 + (diffMonth)
            End If
            diffDays = DateDiff(Microsoft.VisualBasic.DateInterval.Day, (dobDate.AddYears(diffyear)).AddMonths(diffMonth), Date.Today)
            If (diffDays < 0) Then
                diffMonth = diffMonth - 1
                If (diffMonth < 0) Then
                    diffyear = diffyear - 1
                    diffMonth = diffMonth + 12
                End If
                diffDays = DateDiff(Microsoft.VisualBasic.DateInterval.Day, (dobDate.AddYears(diffyear)).AddMonths(diffMonth), Date.Today)
            End If

            strDob = ""
            If (dtpatient IsNot Nothing) AndAlso (dtpatient.Rows.Count > 0) Then
                If Not IsDBNull(dtpatient.Rows(0)("PTD_DOB")) Then
                    strDob = dobDate.ToString("dd MMM yyyy") & " - "
                End If
            Else
                strDob = dobDate.ToString("dd MMM yyyy") & " - "
            End If

            Strage = ""
            If diffyear > 0 Then Strage = diffyear & " Years "
            If diffMonth > 0 Then Strage = Strage & diffMonth & " Months "
            If diffDays > 0 Then Strage = Strage & diffDays & " Days "
        End If

        sbr.Append("        <div style='padding:5px; background-color:white;'>         ")

        sbr.Append("        <div id='" & Bkslno & "' class='ToolTipDiv' style='background-color:white'> ")
        sbr.Append("        <div style='line-height:22px;'> ")
        sbr.Append("        <h1 class='tDoctor'>Dr." & docname & "</h1><br/> ")
        sbr.Append("        <h2 class='tSpeciality'>" & docSpeciality & "</h2>  ")

        Select Case (objAyrevdaDTO.PTC_CONFIRM.ToString.Trim)
            Case "Y"
                sbr.Append(" <img src='img/confirm.png' border='0' class='Confirmed' title='Appointment Confirmed' style='float:right;margin-top: -29px;'>")
        End Select

        If objAyrevdaDTO.PTC_MARK.ToString.Trim = "Y" Then
            sbr.Append("<img src='img/Arrived.png' border='0' class='Arrived' title='Patient Arrived' style='float:right;margin-top: -29px;'>")
        End If

        sbr.Append("</div>       <div id='tSlotDiv'> ")
        sbr.Append("                <h1 class='tPatientName'>" & Trim(objAyrevdaDTO.PatientName))
        If objAyrevdaDTO.PatientNo.ToString.Trim.Length > 0 Then
            sbr.Append("<br/>" & objAyrevdaDTO.PatientNo)
        End If
        sbr.Append("</h1> ")

        If Strage.Length > 0 Then
            sbr.Append("                <h1 class='tAge'>" & strDob & Strage & ", " & objAyrevdaDTO.Gender & "</h1> ")
        End If

        sbr.Append("                <h1 class='tTime'>" & (objAyrevdaDTO.FromTime.ToString("HH:mm", CultureInfo.InvariantCulture)) & " To " & (objAyrevdaDTO.ToTime.ToString("HH:mm", CultureInfo.InvariantCulture)) & "</h1> ")

        'extra infor
        sbr.Append("                <h2 class='tDate'>" & (objAyrevdaDTO.BookDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</h2> ")

        If ((Len(Trim(objAyrevdaDTO.Address1)) > 0 Or Len(Trim(objAyrevdaDTO.Email)) > 0) = True) Or Len(objAyrevdaDTO.Mobile) Then
            sbr.Append("                <hr/><br/> ")
            If Len(Trim(objAyrevdaDTO.Address1)) > 0 Then sbr.Append("                <h3 class='tAddress'>" & Trim(objAyrevdaDTO.Address1 & "") & "</h3><br/> ")
            If Len(Trim(objAyrevdaDTO.Email)) > 0 Then sbr.Append("                <h3 class='tAddress'>" & objAyrevdaDTO.Email.ToString.ToLower & "</h3><br/>    ")
            If Len(Trim(objAyrevdaDTO.Mobile)) > 0 Then sbr.Append("                <h3 class='tAddress'>" & objAyrevdaDTO.Mobile & "</h3><br/>    ")
        End If
        sbr.Append("                <hr/><br/> ")

        If Not IsDBNull(objAyrevdaDTO.EntryDate) Then
            sbr.Append("                <h3 class='tAddress'>Created On:" & (objAyrevdaDTO.EntryDate.ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture)) & "</h3><br/> ")
        End If

        If Not IsDBNull(objAyrevdaDTO.EditDate) Then
            ' An EditDate equal to Nothing, the type's default value, prints only "Last Edited By"
            ' with the user name. A real date prints the timestamp as well.
            If Not objAyrevdaDTO.EditDate = Nothing Then
                sbr.Append("                <h3 class='tAddress'>Last Edited On:" & (objAyrevdaDTO.EditDate.ToString("dd/MM/yyyy hh:mm", CultureInfo.InvariantCulture)) & "  By " & LockedBy & "</h3><br/> ")
            Else
                sbr.Append("                <h3 class='tAddress'>Last Edited By " & LockedBy & "</h3><br/> ")
            End If
        End If

        sbr.Append("            </div> ")
        sbr.Append("        </div> ")

        sbr.Append("        </div> ")

        Response.Write(sbr.ToString)
    End Sub

    ''' <summary>
    ''' Searches room types by Search_Code within the session hospital and writes an HTML table.
    ''' Each row carries the ICU flag, common occupancy type, type code and category code as data
    ''' attributes for the client to read.
    ''' </summary>
    Private Sub NS_RoomTypeSearch(ByVal Search_Code As String)

        Dim _RoomTypeDT As DataTable
        Dim objBLL As New InPatientBLL
        Dim CustID As Integer = 1
        Dim _Str As System.Text.StringBuilder
        ' Session("HoCode") must be present, because ToString is called on it directly.
        _RoomTypeDT = objBLL.SearchRoomType(Search_Code, Session("HoCode").ToString.Trim)

        _Str = New System.Text.StringBuilder
        If _RoomTypeDT.Rows.Count > 0 Then
            _Str.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;' id='TblAutocomplte'>")
            _Str.AppendLine("<tbody>")
            _Str.AppendLine("<tr><td><b>Room Type</b></td><td><b>Admission Category</b></td></tr>")
            For Each _dr As DataRow In _RoomTypeDT.Rows
                ' CustID gives rows tabindex 1, 2, 3 … in result order, restarting at 1 on every
                ' call.
                _Str.AppendLine("<tr class='trclass'tabindex='" & CustID & "'><td data-RtypeICU='" & _dr("ICU").ToString & "' data-COMMONOCCUPTYPE='" & _dr("RMC_COMMONOCCUPTYPE").ToString & "' data-Rtypecode='" & _dr("Room_TypeCode").ToString & "' data-RCatcode='" & _dr("Room_CategoryCode").ToString & "'>" & _dr("Room_TypeName").ToString & "</td><td>" & _dr("Room_CategoryName").ToString & "</td></tr>")
                CustID = CustID + 1
            Next
            _Str.AppendLine("</tbody>")
            _Str.AppendLine("</table>")
        Else
            ' An empty result still writes a table with the same id, TblAutocomplte, so the
            ' response always contains that element.
            _Str.AppendLine("<table  cellspacing='1' border='1px'  id='TblAutocomplte'><tbody><tr><td><b>No RoomType Found on Search</b></td></tr></tbody></table>")
        End If
        Response.Write(_Str.ToString)
    End Sub

    ''' <summary>
    ''' Writes a list of room-category links for Search_Code in the session hospital, highlighting
    ''' sWord in each name. A Nothing sWord is normalised to "" before highlighting.
    ''' </summary>
    Private Sub NS_RoomCategorySearch(ByVal Search_Code As String, ByVal sWord As String)

        Dim dtAll As DataTable = Nothing
        Dim objBLL As New InPatientBLL
        dtAll = New DataTable
        Dim CustID As Integer = 1
        Dim _Str As System.Text.StringBuilder
        dtAll = objBLL.SearchRoomCategory(Search_Code, Session("HoCode").ToString.Trim)
        _Str = New System.Text.StringBuilder
        If sWord = Nothing Then sWord = ""
        ' The list tags are opened and closed only when rows exist; an empty result writes its own
        ' complete "No item found" list, and the loops then add nothing.
        If dtAll.Rows.Count > 0 Then
            _Str.AppendLine("<Ul>")
        End If

        If dtAll.Rows.Count = 0 Then
            _Str.AppendLine("<Ul>")
            _Str.AppendLine("<li><span style='color:red'>No item found</span></li>")
            _Str.AppendLine("</Ul>")
        End If

        ' With a ctrlId in the request, it is passed as the second argument of InsertRoomCategory,
        ' JavaScript-string-encoded and then attribute-encoded. Without it, the call takes two
        ' arguments, name and code.
        If (Request.Item("ctrlId") <> "") Then
            For Each _dr As DataRow In dtAll.Rows()
                _Str.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRoomCategory('" & _dr("Room_CategoryName").ToString.Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request.Item("ctrlId"))) & "','" & _dr("Room_CategoryCode") & "');"">" & GenFunction.HighlightWord(_dr("Room_CategoryName").ToString, sWord, "") & "</a></li>")
            Next
        Else
            For Each _dr As DataRow In dtAll.Rows()
                _Str.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRoomCategory('" & _dr("Room_CategoryName").ToString.Replace("'", "\'") & "','" & _dr("Room_CategoryCode") & "');"">" & GenFunction.HighlightWord(_dr("Room_CategoryName").ToString, sWord, "") & "</a></li>")
            Next
        End If

        If dtAll.Rows.Count > 0 Then
            _Str.AppendLine("</Ul>")
        End If
        Response.Write(_Str.ToString)
    End Sub

    ''' <summary>
    ''' Returns False only when the doctor's DOC_NONCON text for that hospital contains dDate's
    ''' uppercase invariant three-letter day name; otherwise it returns True. Example: a Monday
    ''' gives "MON", and DOC_NONCON "sat,mon" upper-cases to "SAT,MON", so the result is False.
    ''' </summary>
    Private Function DoctorHaveConsultation(ByVal sDoCode As String, ByVal dDate As Date, ByVal sHospital As String, Optional _dtNonConsult As DataTable = Nothing) As Boolean
        Dim objAppBLL As New AppointmentBLL
        Dim objGenFun As New GenFunction
        Dim _strday As String = ""
        Dim _stCon As String = ""
        Dim dtDoc As New DataTable
        Try
            ' If _dtNonConsult is left as Nothing, Select throws, and the catch block logs the
            ' error and returns True.
            Dim drDoc() As DataRow = _dtNonConsult.Select("[DO_CODE]='" & sDoCode & "' AND [MH_CODE]='" & sHospital & "'")
            If drDoc.Count > 0 Then
                ' Only the first matching row's DOC_NONCON is examined.
                dtDoc = drDoc.CopyToDataTable
            End If
            _strday = dDate.ToString("ddd", CultureInfo.InvariantCulture).ToUpper
            ' No matching row or a DBNull DOC_NONCON leaves _stCon empty. IndexOf then finds
            ' nothing, so the doctor counts as consulting.
            If Not IsNothing(dtDoc) Then
                If dtDoc.Rows.Count > 0 Then
                    If Not IsDBNull(dtDoc.Rows(0)("DOC_NONCON")) Then
                        _stCon = dtDoc.Rows(0)("DOC_NONCON").ToString.ToUpper
                    Else
                        _stCon = ""
                    End If
                Else
                    _stCon = ""
                End If
            End If
            ' This is a plain substring test, so the day name matches anywhere in the text,
            ' regardless of separators.
            If _stCon.IndexOf(_strday) >= 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Any failure is treated as the doctor having consultation on that day.
            Return True
        End Try
    End Function
End Class
