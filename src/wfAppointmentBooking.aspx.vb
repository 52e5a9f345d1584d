Imports System.Text
Imports System.Web.Services
Imports System.Web.Script.Services
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Reflection
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.IO
Imports System.Web.UI
Imports System.Web
Imports System.Xml.Serialization
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Data.DataTableExtensions

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    'Appointment Out-Patient Dashboard Lists
    Private Sub EMR_GetOp_App_List(DoCode As String, Screen As String, FromDate As String, Optional ToDate As String = "", Optional CallFrom As String = "")
        ' GenFn is declared before the Try because the Catch block needs it for logging. The rest
        ' of the method uses it for parsing the incoming dates, turning stored times into local
        ' display times and formatting dates as strings.
        Dim GenFn As New GenFunction
        Dim OPBLL As New OutPatientBLL
        Dim AppBLL As New AppointmentBLL
        Dim PostSurgAppBLL As New PostponeSurgeryScheduleBLL
        Dim dtApp As New DataTable
        Dim dtOp As New DataTable
        Dim Dorow As DataRow
        ' sbDefault gathers the whole HTML fragment: the appointment table or the two outpatient
        ' tables, then the summary panel. Nothing is sent until the single Response.Write at the
        ' end, so an exception part-way means none of this markup reaches the client.
        Dim sbDefault As New Text.StringBuilder
        Dim FrDt As New Date
        Dim ToDt As New Date
        Dim HspDto As New HospitalSettingsDto
        Dim DocSettDto As New DoctorSettingsDto
        ' NewApp is a running row counter. It supplies the 1-based Sl# value of each row, and a
        ' zero value after a loop adds the "no rows" placeholder row. It is set back to 0 before
        ' each outpatient table, so every table numbers its rows from 1.
        Dim NewApp As Integer = 0
        ' CapbkslnoInfo is a scratch string shared by every list. In the App list it holds data
        ' attributes. In the Op lists it first holds the Info icon markup and then the row's data
        ' attributes. It is cleared at the end of each row so nothing carries into the next row.
        Dim CapbkslnoInfo As String = ""
        Dim PhysBll As New PhysiotherapyBLL
        ' PatYAge holds the coloured year, month and day fragments of one patient's age. It is
        ' reset before each row is built, so an age part missing on one row never shows a value
        ' from the previous row.
        Dim PatYAge As String
        Dim SettBLL As New SettingsBLL
        Dim Rfbll As New ReferenceBLL
        Dim InvBLL As New InvestigationBLL
        Dim DocBll As New DoctorBLL
        Dim DoDto As New DoctorSettingsDto
        Try
            ' An empty FromDate falls back to today. So does a FromDate that ConvertToDate rejects
            ' by returning False with the dd/MM/yyyy pattern, so the lists never run on an
            ' unparsed date.
            If FromDate = "" Then
                FrDt = Date.Today
            ElseIf GenFn.ConvertToDate(FromDate, FrDt, "dd/MM/yyyy") = False Then
                FrDt = Date.Today
            End If
            ' ToDate is settled after FrDt because it falls back to FrDt, not to today. A call
            ' with only FromDate, or with a ToDate that does not parse, therefore covers a single
            ' day.
            If ToDate = "" Then
                ToDt = FrDt
            ElseIf GenFn.ConvertToDate(ToDate, ToDt, "dd/MM/yyyy") = False Then
                ToDt = FrDt
            End If
            'GET DOCTOR SETTINGS
            DocSettDto = SettBLL.GetDoctorSettings(DoCode)
            ' Both data tables are fetched whatever Screen is, because the summary panel at the
            ' end counts rows in both. dtApp also feeds the appointment-notes icon in the Op
            ' lists. The hospital comes from Session("HoCode").
            dtApp = AppBLL.GetAppointmentDetails(Session("HoCode"), DoCode, FrDt, ToDt)
            ' The four trailing empty strings pass blank extra filters, so dtOp holds every visit
            ' of the doctor in the date range. Both Op tables and the visit counts in the summary
            ' select from it.
            dtOp = OPBLL.GetOutPatientList(DoCode, FrDt, ToDt, "", "", "", "")

            ' HspDto.AppointmentMode picks time slots or tokens. The App screen tests for 0 and
            ' treats every other value as token mode. The Op screen tests for 1 and treats every
            ' other value as slot mode. Only 0 and 1 therefore behave the same way in both
            ' screens.
            HspDto = SettBLL.GetHospitalSettings()
            ' Screen chooses which list is rendered. Any value other than "App" or "Op" skips both
            ' cases and writes only the summary panel that follows the Select.
            Select Case Screen
                Case "App"
                    ' The App screen renders one table of the doctor's bookings in the range.
                    ' Every conditional header below has a matching conditional cell in the row
                    ' loop, so a change to one side must be made to the other or the columns
                    ' shift.
                    sbDefault.AppendLine(" <div id='DivDashBoardApp' class='LGShadow'>")

                    sbDefault.AppendLine("    <h1>Today's Appointments List</h1>")
                    sbDefault.AppendLine("        <div id='DivAppList'>")
                    sbDefault.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblAppointment'>  ")
                    sbDefault.AppendLine("    <thead>")
                    sbDefault.AppendLine("      <tr> ")
                    sbDefault.AppendLine("        <th align='center'>Sl#</th>  ")
                    ' In slot mode the second column shows the slot start time; in token mode it
                    ' shows the booking token. The row loop makes the same choice at the same
                    ' position.
                    If HspDto.AppointmentMode = 0 Then
                        sbDefault.AppendLine("        <th>Slot Time</th> ")
                    Else
                        sbDefault.AppendLine("        <th>Token No</th> ")
                    End If
                    sbDefault.AppendLine("        <th>Patient ID</th>")
                    sbDefault.AppendLine("        <th>Patient Name</th>  ")
                    sbDefault.AppendLine("        <th>Age/Gender</th>     ")
                    sbDefault.AppendLine("        <th>Type</th>        ")
                    sbDefault.AppendLine("        <th>Nationality</th> ")
                    sbDefault.AppendLine("        <th>Info</th>        ")
                    sbDefault.AppendLine("        <th>Status</th>      ")

                    ' The same mode switch decides between the App.Time and Session columns. Each
                    ' row mirrors it when it appends its appointment-time or session cell.
                    If HspDto.AppointmentMode = 0 Then
                        sbDefault.AppendLine("        <th>App.Time</th>      ")
                    Else
                        sbDefault.AppendLine("        <th>Session</th>      ")
                    End If
                    sbDefault.AppendLine("        <th>Mobile</th>  ")
                    sbDefault.AppendLine("        <th>Resi-Phone</th>  ")
                    ' This narrow unnamed header covers the Save Visit button cell. Each row also
                    ' appends one more hidden cell with the PLink icon, which has no header of its
                    ' own.
                    sbDefault.AppendLine("        <th style='width:1px'>&nbsp;</th>    ")
                    sbDefault.AppendLine("      </tr>                ")
                    sbDefault.AppendLine("     </thead>              ")
                    sbDefault.AppendLine("     <tbody>")
                    ' AppEmr holds the row's status legend, AppEmrStr its Info icons, and
                    ' AppEmrCmd the column to sort by. The first two are cleared at the start of
                    ' every row.
                    Dim AppEmr = ""
                    Dim AppEmrStr = ""
                    Dim AppEmrCmd = ""
                    Dim DrowSelect() As DataRow
                    ' Rows are sorted by slot start time in slot mode and by token number in token
                    ' mode, so the order matches what the second column shows.
                    If HspDto.AppointmentMode = 0 Then
                        AppEmrCmd = "ApBk_AppFrom" ' Appointment Time
                    Else
                        AppEmrCmd = "ApBk_AppToken" ' Token
                    End If

                    ' An empty filter string selects every appointment row. The second argument is
                    ' only a sort expression and sorts ascending by default, so the earliest slot
                    ' or the lowest token comes first.
                    DrowSelect = dtApp.Select("", AppEmrCmd)
                    For Each Dorow In DrowSelect
                        NewApp = NewApp + 1
                        sbDefault.AppendLine("<tr style='cursor:default'>")
                        ' The Sl# cell is the display position from NewApp, not the booking
                        ' serial, so it restarts at 1 on every call.
                        sbDefault.AppendLine("<td>" & NewApp & "</td>")
                        If HspDto.AppointmentMode = 0 Then
                            If Not IsDBNull(Dorow("ApBk_AppFrom")) Then
                                ' The slot start is passed through GenFn.GetLocalTime with a
                                ' 12-hour pattern. A null slot still appends an empty cell, so the
                                ' column count per row stays fixed.
                                sbDefault.AppendLine("<td>" & GenFn.GetLocalTime(CDate(Dorow("ApBk_AppFrom")), "hh:mm tt") & "</td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        Else
                            sbDefault.AppendLine("<td>" & Dorow("ApBk_AppToken") & "</td>")
                        End If
                        ' A null patient number marks a booking for someone not yet registered,
                        ' and its Patient ID cell reads "New". The Type column below makes a
                        ' similar test.
                        If IsDBNull(Dorow("ApBk_PtNo")) Then
                            sbDefault.AppendLine("<td>New</td>")
                        Else
                            sbDefault.AppendLine("<td>" & Dorow("ApBk_PtNo") & "</td>")
                        End If
                        ' The patient name is free text, so it is HTML-encoded before it is placed
                        ' in the markup.
                        sbDefault.AppendLine("<td class='PInfoTd' style='font-weight:bold;cursor:pointer;'><span class='spnPatientName' style='max-width: 200px !important;'>" & HttpUtility.HtmlEncode(Convert.ToString(Dorow("ApBk_PtName"))) & "</span></td>")
                        sbDefault.AppendLine("</td>")
                        AppEmr = ""
                        AppEmrStr = ""
                        PatYAge = ""
                        ' Each age part is added only when it is non-null and above zero. Example:
                        ' YEARAGE 2, MONTHAGE 3 and DAYAGE 0 give "2Y 3M ", each number in an
                        ' orangered span. An infant with only DAYAGE 12 gives "12D".
                        If Not IsDBNull(Dorow("YEARAGE")) AndAlso Dorow("YEARAGE") > 0 Then
                            PatYAge = "<span style='color:orangered;'>" & Dorow("YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(Dorow("MONTHAGE")) AndAlso Dorow("MONTHAGE") > 0 Then
                            PatYAge += "<span style='color:orangered;'>" & Dorow("MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(Dorow("DAYAGE")) AndAlso Dorow("DAYAGE") > 0 Then
                            PatYAge += "<span style='color:orangered;'>" & Dorow("DAYAGE") & "</span>" & "D"
                        End If
                        ' The slash is added only when some age part was written and SEX is not
                        ' null. A row with no age shows just the encoded sex, and a row with an
                        ' age but null sex shows just the age.
                        If PatYAge <> "" And Not IsDBNull(Dorow("SEX")) Then
                            PatYAge += "/"
                        End If
                        sbDefault.AppendLine("<td>" & PatYAge & HttpUtility.HtmlEncode(Convert.ToString(Dorow("SEX"))) & "</td>")

                        ' Type reads "Revisit" when ApBK_PtNo is non-null and non-empty, otherwise
                        ' "New". The inner IIf turns DBNull into "" first, so the outer comparison
                        ' never sees a null.
                        sbDefault.AppendLine("<td>" & IIf(IIf(IsDBNull(Dorow("ApBK_PtNo")) = True, "", Dorow("ApBK_PtNo")) <> "", "Revisit", "New") & "</td>")
                        sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(Dorow("Nationality"))) & "</td>")
                        ' The confirmed tick is shown only for bookings that are confirmed and not
                        ' cancelled. AppEmrStr is then built in a fixed order: confirmed,
                        ' teleconsultation, VIP or VVIP, infection flag.
                        If Dorow("APBK_APPCONFIRM") = "Y" AndAlso Dorow("ApBk_AppCancel") = "N" Then
                            AppEmrStr = "<img src='../Img/Confirm.png' class='Confirmed' title='Confirmed'>"
                        End If

                        ' Each nullable flag column is tested with IsDBNull before its value is
                        ' compared, so missing flags simply add nothing.
                        If Not IsDBNull(Dorow("ADC_TELECONSULT")) Then
                            If Dorow("ADC_TELECONSULT") = "Y" Then
                                AppEmrStr = AppEmrStr & "<img src='../Img/Tele-medicine.png' title='Teleconsultation'/>"
                            End If

                        End If

                        ' A pttype of "VI" adds the VIP badge and "VV" the VVIP badge. Any other
                        ' value adds no badge.
                        If Not IsDBNull(Dorow("pttype")) Then
                            If Dorow("pttype") = "VI" Then
                                AppEmrStr = AppEmrStr & "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf Dorow("pttype") = "VV" Then
                                AppEmrStr = AppEmrStr & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If

                        End If
                        Dim ins As String = ""
                        ' An InfectStatus of "VL" adds the vulnerable badge and "CN" the
                        ' contagious badge. Both put the patient number in data-infdisptno, which
                        ' stays empty for an unregistered booking.
                        If Not IsDBNull(Dorow("InfectStatus")) Then
                            Dim Disppno As String = ""
                            If Not IsDBNull(Dorow("ApBk_PtNo")) Then
                                Disppno = Dorow("ApBk_PtNo")
                            End If
                            If Dorow("InfectStatus") = "VL" Then
                                AppEmrStr = AppEmrStr & "<img id='imgalert' class='Vulnerable InfectionFlag' data-infdisptno='" + Disppno.ToString + "' src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If
                            If Dorow("InfectStatus") = "CN" Then
                                AppEmrStr = AppEmrStr & "<img id='imgalert ' class='Vulnerable Contagious InfectionFlag' data-infdisptno='" + Disppno.ToString + "' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If
                        sbDefault.AppendLine("<td>" & AppEmrStr & "</td>")
                        ' Status order: an arrived booking shows Result Ready first, then
                        ' Re-Consult, then its visit status code. A booking not marked arrived
                        ' shows Cancelled when ApBk_AppCancel is "Y", otherwise Reserved.
                        If Dorow("APBK_APPARRIVALMARK") = "Y" Then
                            If Dorow("VSC_RESULTREADY") = "Y" Then
                                AppEmr = "<div class='RowLegend' style='background-color: #990099; color:#FFFFFF'>Result Ready</div>"
                            ElseIf Dorow("VSC_RECONSULT") = "Y" Then
                                AppEmr = "<div class='RowLegend' style='background-color: #F97777; color:#000000'>Re-Consult</div>"
                            Else
                                ' VSC_STATUS codes map to legends: P Arrived, A Pre-Consulted, B
                                ' Pre-Consulting, S BeingSeen, C or V Consulted, O Completed, R
                                ' Reopened, Q Completed with a "(C)" tag. Any other code falls
                                ' back to Reserved.
                                Select Case Dorow("VSC_STATUS")
                                    Case "P"
                                        AppEmr = "<div class='Arrived RowLegend'>Arrived</div>"
                                    Case "A"
                                        AppEmr = "<div class='Pre-Consult RowLegend'>Pre-Consulted</div>"
                                    Case "B"
                                        AppEmr = "<div class='RowLegend' style='background-color:rgb(139, 215, 139);'>Pre-Consulting</div>"
                                    Case "S"
                                        ' When the caller is "Dietary", a visit being seen gets no
                                        ' legend. AppEmr stays empty and the Status cell is
                                        ' written blank.
                                        If CallFrom <> "Dietary" Then
                                            AppEmr = "<div class='BeingSeen RowLegend'>BeingSeen</div>"
                                        End If
                                    Case "C", "V"
                                        AppEmr = "<div class='Consulted RowLegend'>Consulted</div>"
                                    Case "O"
                                        AppEmr = "<div class='Completed RowLegend'>Completed</div>"
                                    Case "R"
                                        AppEmr = "<div class='Reopen RowLegend'>Reopened</div>"
                                    Case "Q"
                                        AppEmr = "<div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(C)</div>"
                                    Case Else
                                        AppEmr = "<div class='Reserved RowLegend'>Reserved</div>"
                                End Select
                            End If
                        ElseIf Dorow("ApBk_AppCancel") = "Y" Then
                            ' The Cancelled legend carries the booking serial, the patient number
                            ' (empty for an unregistered booking) and the doctor code as data
                            ' attributes. They are built in CapbkslnoInfo, which the hidden PLink
                            ' cell at the end of the row reuses.
                            CapbkslnoInfo = "data-Capbkslno='" & Dorow("APBK_SLNO") & "' "
                            If IsDBNull(Dorow("ApBk_PtNo")) Or Dorow("ApBk_PtNo").ToString.Trim = "" Then
                                CapbkslnoInfo = CapbkslnoInfo + "data-ptno='' "
                            Else
                                CapbkslnoInfo = CapbkslnoInfo + "data-ptno='" & Dorow("ApBk_PtNo") & "' "
                            End If
                            CapbkslnoInfo = CapbkslnoInfo + "data-docode='" & Dorow("APBK_DOCTORCODE") & "' "
                            AppEmr = "<div " & CapbkslnoInfo & " class='Cancelled RowLegend CancelledAppointNotes'>Cancelled</div>"
                        Else
                            AppEmr = "<div class='Reserved RowLegend'>Reserved</div>"
                        End If
                        sbDefault.AppendLine("<td>" & AppEmr & "</td>")
                        ' In slot mode AppointmentTime is formatted with the invariant culture, so
                        ' the AM/PM designator does not depend on the server culture. Unlike the
                        ' slot column, it is not passed through GetLocalTime.
                        If HspDto.AppointmentMode = 0 Then
                            If Not IsDBNull(Dorow("AppointmentTime")) Then
                                Dim AppoinmentDtTimeLocal As DateTime
                                AppoinmentDtTimeLocal = CDate(Dorow("AppointmentTime"))
                                sbDefault.AppendLine("<td>" & AppoinmentDtTimeLocal.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        Else
                            ' In token mode the Session value is title-cased by StrConv, so
                            ' "MORNING" or "morning" both display as "Morning".
                            sbDefault.AppendLine("<td>" & StrConv(Dorow("Session").ToString, VbStrConv.ProperCase) & "</td>")
                        End If
                        ' Mobile and home-phone values are HTML-encoded. A null home phone still
                        ' appends an empty cell so the column layout holds.
                        sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(Dorow("ApBk_PtMobile"))) & "</td>")
                        If Not IsDBNull(Dorow("ptc_lophone")) Then
                            sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(Dorow("ptc_lophone"))) & "</td>")
                        Else
                            sbDefault.AppendLine("<td></td>")
                        End If
                        ' The Save Visit button appears only for a booking dated today that is not
                        ' yet marked arrived and not cancelled. The date test compares dd/MM/yyyy
                        ' strings, so the time of day in APBK_APPDATE is ignored.
                        If Not IsDBNull(Dorow("APBK_APPDATE")) Then
                            If (Dorow("APBK_APPARRIVALMARK") <> "Y" And GenFn.GetDateString(CDate(Dorow("APBK_APPDATE")), "dd/MM/yyyy") = GenFn.GetDateString(Date.Today, "dd/MM/yyyy")) AndAlso Dorow("ApBk_AppCancel") = "N" Then
                                ' For the Save Visit button CapbkslnoInfo is rebuilt from scratch
                                ' with the booking serial, patient number, doctor code, SERIALNO
                                ' and booking date. The same attributes also end up on the hidden
                                ' PLink icon of this row.
                                CapbkslnoInfo = "data-apbkslno='" & Dorow("APBK_SLNO") & "' "
                                If IsDBNull(Dorow("ApBk_PtNo")) Or Dorow("ApBk_PtNo").ToString.Trim = "" Then
                                    CapbkslnoInfo = CapbkslnoInfo + "data-ptno='' "
                                Else
                                    CapbkslnoInfo = CapbkslnoInfo + "data-ptno='" & Dorow("ApBk_PtNo") & "' "
                                End If
                                CapbkslnoInfo = CapbkslnoInfo + "data-docode='" & Dorow("APBK_DOCTORCODE") & "' "
                                CapbkslnoInfo = CapbkslnoInfo + "data-SerialNo='" & Dorow("SERIALNO") & "' "
                                CapbkslnoInfo = CapbkslnoInfo + "data-appdate='" & GenFn.GetDateString(CDate(Dorow("APBK_APPDATE")), "dd/MM/yyyy") & "' "
                                sbDefault.AppendLine("<td><input type='button' id='btnArrived'  value='Save Visit' " & CapbkslnoInfo & " class='NewButton' style='display:block' /></td>")
                            Else
                                ' On any other row the patient number is appended to whatever
                                ' CapbkslnoInfo already holds: the Cancelled attributes for a
                                ' cancelled booking, or nothing for the rest. The action cell is
                                ' left blank.
                                If IsDBNull(Dorow("ApBk_PtNo")) Or Dorow("ApBk_PtNo").ToString.Trim = "" Then
                                    CapbkslnoInfo = CapbkslnoInfo + "data-ptno='' "
                                Else
                                    CapbkslnoInfo = CapbkslnoInfo + "data-ptno='" & Dorow("ApBk_PtNo") & "' "
                                End If
                                sbDefault.AppendLine("<td>&nbsp;</td>")
                            End If
                        Else
                            sbDefault.AppendLine("<td>&nbsp;</td>")
                        End If
                        ' The hidden last cell holds a PLink icon carrying the row's accumulated
                        ' data attributes. CapbkslnoInfo is cleared straight after so the next row
                        ' starts with no attributes.
                        sbDefault.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " & CapbkslnoInfo & " title='View Patient Record'></td>")
                        CapbkslnoInfo = ""
                        sbDefault.AppendLine("</tr>")
                    Next
                    ' When the range has no appointments, a single placeholder row spanning the
                    ' table is written instead.
                    If NewApp = 0 Then
                        sbDefault.AppendLine("<tr style='cursor:default'>")
                        sbDefault.AppendLine("<td colspan='12' style='text-align:center'>No appointment for today !</td>")
                        sbDefault.AppendLine("</tr>")
                    End If
                    sbDefault.AppendLine("        </tbody></table>")
                    sbDefault.AppendLine("    </div>")
                    sbDefault.AppendLine("    <input type='button' id='btnNewApp' value='Manage Appointments' class='NewButton'/>")
                    sbDefault.AppendLine(" </div>")


                ' The Op screen renders a "Waiting Outpatients" table and a "Consulted
                ' Outpatients" table, both taken from dtOp. Casualty doctors get extra Triage and
                ' Change Doctor columns.
                Case "Op"

                    Dim dset As DataTable = New DataTable
                    Dim dsetTriage As DataTable = New DataTable
                    Dim dtTriage As DataTable = New DataTable
                    Dim CasetObj As CASettingsBLL = New CASettingsBLL()
                    Dim IsCasualDocBusiness As Boolean = False
                    Dim IsCasualDoctor As Boolean = False
                    Dim CaDocBusiness As DoctorBLL = New DoctorBLL
                    Dim IsCasualDisplay As String = "N"

                    ' IsCasualDisplay ("Y" or "N") records whether DoCode is a casualty doctor. It
                    ' turns on the Triage column and the loading of colour data, while
                    ' IsCasualDocBusiness separately controls the Change Doctor column.
                    IsCasualDoctor = CaDocBusiness.CheckCasualtyDoctor(DoCode)
                    IsCasualDisplay = IIf(IsCasualDoctor, "Y", "N")

                    ' IsCasualDocBusiness ends True only when DoCode is non-empty, FrDt is today,
                    ' the doctor is a casualty doctor, and the user's default-doctor row exists
                    ' with a non-null DO_CODE different from DoCode. Example: casualty doctor D2
                    ' viewed today by a user whose default is D1 gives True. A user whose default
                    ' is D2, or who has no default row, gets False.
                    If Not String.IsNullOrEmpty(DoCode) And FrDt = System.DateTime.Now.Date Then
                        IsCasualDocBusiness = IsCasualDoctor

                        Dim dtDefDoc As DataTable = New DataTable
                        dtDefDoc = New DoctorBLL().GetUserDefaultDoctor(Session("UserCode"))
                        If dtDefDoc.Rows.Count > 0 Then
                            If Not IsDBNull(dtDefDoc.Rows(0)("DO_CODE")) Then
                                If DoCode = dtDefDoc.Rows(0)("DO_CODE") Then
                                    IsCasualDocBusiness = False
                                End If
                            Else
                                IsCasualDocBusiness = False
                            End If
                        Else
                            IsCasualDocBusiness = False
                        End If

                    End If
                    ' The colour and triage master tables are loaded only for a casualty doctor.
                    ' Otherwise dset and dsetTriage stay empty, and the triage branches below are
                    ' never reached because they test the same flag.
                    If IsCasualDisplay = "Y" Then
                        dset = CasetObj.LoadColor("")
                        dsetTriage = CasetObj.LoadTriageMaster("")
                    End If

                    ' DoDto reloads the same doctor's settings. The Op code reads it for
                    ' ConsultType, DispToken and the token-display fields, and reads DocSettDto
                    ' for the other switches. In the App screen DoDto is never loaded, so the
                    ' summary's ConsultType test sees a freshly constructed DoctorSettingsDto.
                    DoDto = SettBLL.GetDoctorSettings(DoCode)

                    sbDefault.AppendLine("<div id='DivDashBoardOP' class='LGShadow'>")
                    sbDefault.AppendLine("   <h1>Waiting Outpatients <img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'> </h1>")
                    sbDefault.AppendLine("   " & vbTab & "<div id='DivOutPatListPending'>")
                    sbDefault.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                    sbDefault.AppendLine("    <thead>")
                    sbDefault.AppendLine("      <tr>")
                    sbDefault.AppendLine("        <th align='center'>Sl#</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Patient Name</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Age/Gender</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Type</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Nationality</th>")
                    ' Each optional header here has a matching conditional cell in the row loop:
                    ' Patient Type, Doctor, second App Time, Room, the action columns and Triage.
                    ' Changing one side without the other shifts every later column.
                    If HspDto.ShowPatientTypeInList = "Y" Then sbDefault.AppendLine("        <th style= 'text-align:left;'>Patient Type</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Contacts</th>")

                    ' The Doctor column appears only when the session's DocName is "All", so that
                    ' rows of several doctors can be told apart.
                    If Session("DocName") <> "" AndAlso Session("DocName") = "All" Then
                        sbDefault.AppendLine("    <th>Doctor</th>")
                    End If


                    sbDefault.AppendLine("        <th>Token</th>")
                    If HspDto.AppointmentMode = 1 Then
                        sbDefault.AppendLine("        <th>Session</th>")
                    Else
                        sbDefault.AppendLine("        <th>App Time</th>")
                    End If
                    ' In token mode a computed appointment-time column is added when the doctor
                    ' setting is "Y" (a time for every row) or "A" (a time only for rows that came
                    ' from a booking).
                    If HspDto.AppointmentMode = 1 And (DocSettDto.ShowAppointmentTimeinPatList = "Y" Or DocSettDto.ShowAppointmentTimeinPatList = "A") Then
                        sbDefault.AppendLine("        <th>App Time</th>")
                    End If
                    sbDefault.AppendLine("        <th style='text-align: left;'>Arrival Time</th>")

                    If DocSettDto.ExternalReferrence = "Y" Then
                        sbDefault.AppendLine("        <th style='text-align: left;'>Room</th>")
                    End If
                    sbDefault.AppendLine("        <th style='text-align: left;'>Info</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Status</th>")

                    ' This column holds the Start Consultation (eye) button. It is left out for
                    ' "Dietary" callers, and the row loop applies the same condition.
                    If CallFrom <> "Dietary" Then
                        sbDefault.AppendLine("        <th style='width:1px'>&nbsp;</th>")
                    End If

                    If DocSettDto.ExternalReferrence = "Y" AndAlso CallFrom <> "Dietary" Then
                        sbDefault.AppendLine("        <th style='text-align: left;'></th>")
                    End If

                    If IsCasualDocBusiness Then
                        sbDefault.AppendLine("        <th>&nbsp;</th>")
                    End If

                    If IsCasualDisplay = "Y" Then
                        sbDefault.AppendLine("        <th>Triage</th>")
                    End If

                    sbDefault.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    sbDefault.AppendLine("      </tr>")
                    sbDefault.AppendLine("     </thead>")
                    sbDefault.AppendLine("     <tbody>")
                    NewApp = 0
                    Dim SqlWhere As String = ""

                    ' Despite its name, SqlWhere is passed as the sort argument of Select. When
                    ' OrderByToken is not "Y" it stays empty, and rows keep the order in which the
                    ' DataTable holds them.
                    If DocSettDto.OrderByToken = "Y" Then
                        If HspDto.AppointmentMode = 1 Then
                            SqlWhere = "vsn_token ASC"
                        Else
                            SqlWhere = "VSN_SERIALNO ASC"
                        End If

                    End If



                    Dim DRow As DataRow

                    Dim drWait As DataRow()
                    ' The waiting list takes visits in statuses A, P, B, S, Q and R, completed
                    ' visits (O) whose reopen status is R, and any visit whose result is ready or
                    ' that is flagged for re-consult, whatever its status.
                    drWait = dtOp.Select("VSC_STATUS in ('A','P','B','S','Q','R') or VSC_RESULTREADY ='Y' or VSC_RECONSULT='Y' or (VSC_STATUS='O' and vsc_reopenstatus='R')", SqlWhere)

                    For Each DRow In drWait
                        Dim OutPatientFlag As Boolean = False
                        NewApp = NewApp + 1
                        ' Each row carries the requested doctor code. The per-visit identity
                        ' attributes go on the triage and hidden PLink cells built later in the
                        ' row.
                        sbDefault.AppendLine("<tr data-docode='" & DoCode & "'>")
                        sbDefault.AppendLine("<td>" & NewApp & "</td>")
                        sbDefault.AppendLine("<td>" & DRow("PT_NO") & "</td>")
                        sbDefault.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        ' Without a stored photo a placeholder image is shown. With one, the
                        ' HTML-encoded file name is appended to HspDto.WebImagePath plus
                        ' "/PatientPhoto/".
                        If IsDBNull(DRow("PATIENTPHOTO")) Then
                            sbDefault.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            sbDefault.AppendLine("<img src='" + HspDto.WebImagePath + "/PatientPhoto/" & HttpUtility.HtmlEncode(Convert.ToString(DRow("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        ' The title alias has its dots removed and ". " added back, so "Mr." and
                        ' "Mr" both render as "Mr. " before the name. The whole combined string is
                        ' HTML-encoded.
                        sbDefault.AppendLine("<span class='spnPatientName'>" & HttpUtility.HtmlEncode(DRow("sac_alias").ToString.Replace(".", "") & ". " & Convert.ToString(DRow("PATIENTNAME"))) & "</span></td>")

                        ' Patient year, month, day age and gender
                        PatYAge = ""
                        ' OutPatientFlag starts True and becomes False when any age part is
                        ' present but zero. When it stays True the gender text is wrapped in a
                        ' truncating span with the full text as its tooltip; otherwise it is
                        ' written plain. Example: 35Y with MONTHAGE 0 gives False.
                        OutPatientFlag = True
                        If Not IsDBNull(DRow("PTN_YEARAGE")) Then
                            If DRow("PTN_YEARAGE") > 0 Then
                                PatYAge = "<span style='color:orangered;'>" & DRow("PTN_YEARAGE") & "</span>" & "Y "
                            Else
                                OutPatientFlag = False
                            End If
                        End If
                        If Not IsDBNull(DRow("MONTHAGE")) Then
                            If DRow("MONTHAGE") > 0 Then
                                PatYAge = PatYAge & "<span style='color:orangered;'>" & DRow("MONTHAGE") & "</span>" & "M "
                            Else
                                OutPatientFlag = False
                            End If
                        End If
                        If Not IsDBNull(DRow("DAYAGE")) Then
                            If DRow("DAYAGE") > 0 Then
                                PatYAge = PatYAge & "<span style='color:orangered;'>" & DRow("DAYAGE") & "</span>" & "D"
                            Else
                                OutPatientFlag = False
                            End If
                        End If
                        If OutPatientFlag = True Then
                            sbDefault.AppendLine("<td>" & PatYAge & " / " & "<span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:45px;overflow: hidden; vertical-align: middle;' title='" & GetGender(DRow("PTC_SEX")) & "'>" & GetGender(DRow("PTC_SEX")) & "<span></td>")
                        Else
                            sbDefault.AppendLine("<td>" & PatYAge & " / " & GetGender(DRow("PTC_SEX")) & "</td>")
                        End If

                        ' With ConsultType "Y", a VSC_FIRST of "N" or "F" reads New and any other
                        ' value Old. Otherwise a vsc_ent of "N" reads New and anything else Old. A
                        ' null in the column that is used gives an empty cell.
                        If DoDto.ConsultType = "Y" Then
                            If Not IsDBNull(DRow("VSC_FIRST")) Then
                                sbDefault.AppendLine("<td>" & IIf(DRow("VSC_FIRST") = "N", "New", IIf(DRow("VSC_FIRST") = "F", "New", "Old")) & "</td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        ElseIf Not IsDBNull(DRow("vsc_ent")) Then
                            sbDefault.AppendLine("<td>" & IIf(DRow("vsc_ent") = "N", "New", "Old") & "</td>")
                        Else
                            sbDefault.AppendLine("<td></td>")
                        End If
                        sbDefault.AppendLine("<td title='" & HttpUtility.HtmlEncode(Convert.ToString(DRow("Nationality"))) & "'><span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:65px;overflow: hidden; vertical-align: middle;'>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("Nationality"))) & "</span></td>")
                        If HspDto.ShowPatientTypeInList = "Y" Then
                            If Not IsDBNull(DRow("PatientType")) Then
                                sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("PatientType"))) & "</td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        End If
                        sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("PTC_MOBILE"))) & "</td>")
                        If Session("DocName") <> "" AndAlso Session("DocName") = "All" Then
                            sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("doc_name"))) & "</td>")
                        End If

                        ' The Token cell shows VSN_SERIALNO in slot mode and vsn_token in token
                        ' mode. With DispToken "Y" a clickable display icon precedes the number:
                        ' the TV icon when TokenDispTV is "Y", otherwise the megaphone.
                        If HspDto.AppointmentMode <> 1 Then
                            If DoDto.DispToken = "Y" Then
                                If DocSettDto.TokenDispTV = "Y" Then
                                    sbDefault.AppendLine("<td class='Tokendisp'><img id='imgBtnToken' runat='server' src='../tv/img/Display.png' onclick='toggleDropList();' alt='' title='TV Display' class='NewButton' style='padding: 0px; cursor: pointer; width: 21px; height: 19px; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >" & DRow("VSN_SERIALNO") & "</span></td>")
                                Else
                                    sbDefault.AppendLine("<td class='Tokendisp'><img id='imgBtnToken' runat='server' src='../Img/Megaphone.png' onclick='toggleDropList();' alt='' title='Token Display' class='NewButton' style='padding: 0px; cursor: pointer; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >" & DRow("VSN_SERIALNO") & "</span></td>")
                                End If

                            Else
                                sbDefault.AppendLine("<td>" & DRow("VSN_SERIALNO") & "</td>")
                            End If
                        ElseIf HspDto.AppointmentMode = 1 Then
                            If DoDto.DispToken = "Y" Then
                                If DocSettDto.TokenDispTV = "Y" Then
                                    sbDefault.AppendLine("<td class='Tokendisp' ><img id='imgBtnToken' runat='server' src='../tv/img/Display.png' onclick='toggleDropList();' alt='' title='TV Display' class='NewButton' style='padding: 0px; cursor: pointer; width: 21px; height: 19px; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >" & DRow("vsn_token") & "</span></td>")
                                Else
                                    sbDefault.AppendLine("<td class='Tokendisp'><img id='imgBtnToken' runat='server' src='../Img/Megaphone.png' onclick='toggleDropList();' alt='' title='Token Display' class='NewButton' style='padding: 0px; cursor: pointer; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >" & DRow("vsn_token") & "</span></td>")
                                End If
                            Else
                                sbDefault.AppendLine("<td>" & DRow("vsn_token") & "</td>")
                            End If
                        End If
                        ' Token mode shows the session alias with its description as tooltip. Slot
                        ' mode shows AppointmentTime in the invariant culture, or a blank cell
                        ' when it is null.
                        If HspDto.AppointmentMode = 1 Then
                            sbDefault.AppendLine("<td title='" & HttpUtility.HtmlEncode(Convert.ToString(DRow("CSC_DESC"))) & "'>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("csc_alias"))) & "</td>")
                        Else
                            If Not IsDBNull(DRow("AppointmentTime")) Then
                                Dim AppoinmentDtTimeLocal As DateTime
                                AppoinmentDtTimeLocal = CDate(DRow("AppointmentTime"))
                                sbDefault.AppendLine("<td>" & AppoinmentDtTimeLocal.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        End If
                        ' The estimated time in token mode is the session start plus (token − 1) ×
                        ' slot length. Example: a 09:00 AM start, an SSN_DURATION of 10 and token
                        ' 4 give 09:30 AM. The settings are fetched separately for every row by
                        ' doctor, hospital and session code.
                        If HspDto.AppointmentMode = 1 And (DocSettDto.ShowAppointmentTimeinPatList = "Y" Or DocSettDto.ShowAppointmentTimeinPatList = "A") Then
                            Dim dtSett As DataTable = New DataTable
                            dtSett = AppBLL.GetDocTokenSettings(DRow("do_code"), Session("HoCode"), DRow("cs_code"))
                            Dim SSN_Duration As Integer = 0
                            Dim ConSetNomStartTime As String = ""
                            Dim ConsultStartTimeLocal As DateTime

                            If dtSett.Rows.Count > 0 Then
                                ' Val reads leading digits and returns 0 for text that is not
                                ' numeric. A missing or non-numeric duration therefore gives 0,
                                ' and the SSN_Duration test below writes a blank cell instead of a
                                ' time.
                                SSN_Duration = CInt(Val(dtSett.Rows(0)("SSN_DURATION").ToString))
                                ' A doctor-specific DOD_CON_STARTDT takes precedence over the
                                ' session's CSN_STIME. The chosen value is formatted and parsed
                                ' back through the same dd/MM/yyyy hh:mm tt pattern before the
                                ' offset is added.
                                If Not IsDBNull(dtSett.Rows(0)("DOD_CON_STARTDT")) Then
                                    ConSetNomStartTime = GenFn.GetDateString(CDate(dtSett.Rows(0)("DOD_CON_STARTDT")), "dd/MM/yyyy hh:mm tt")
                                ElseIf Not IsDBNull(dtSett.Rows(0)("CSN_STIME")) Then
                                    ConSetNomStartTime = GenFn.GetDateString(CDate(dtSett.Rows(0)("CSN_STIME")), "dd/MM/yyyy hh:mm tt")
                                End If
                                GenFn.ConvertToDate(ConSetNomStartTime, ConsultStartTimeLocal, "dd/MM/yyyy hh:mm tt")
                                If SSN_Duration <> 0 Then
                                    ConsultStartTimeLocal = ConsultStartTimeLocal.AddMinutes((DRow("vsn_token") - 1) * SSN_Duration)
                                    ' With the setting "A", only visits with a non-null, non-zero
                                    ' BookingNo show the estimated time. Visits without a booking
                                    ' get a blank cell.
                                    If DocSettDto.ShowAppointmentTimeinPatList = "A" Then
                                        If Not IsDBNull(DRow("BookingNo")) Then
                                            If DRow("BookingNo") <> 0 Then
                                                sbDefault.AppendLine("<td>" & GenFn.GetDateString(ConsultStartTimeLocal, "hh:mm tt") & "</td>")
                                            Else
                                                sbDefault.AppendLine("<td></td>")
                                            End If

                                        Else
                                            sbDefault.AppendLine("<td></td>")
                                        End If
                                    Else
                                        sbDefault.AppendLine("<td>" & GenFn.GetDateString(ConsultStartTimeLocal, "hh:mm tt") & "</td>")
                                    End If
                                Else
                                    sbDefault.AppendLine("<td></td>")
                                End If
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        End If

                        ' The arrival time is VSD_DATE passed through GetLocalTime and shown with
                        ' seconds. It is blank when VSD_DATE is null.
                        If Not IsDBNull(DRow("VSD_DATE")) Then
                            sbDefault.AppendLine("<td>" & GenFn.GetLocalTime(CDate(DRow("VSD_DATE")), "hh:mm:ss tt") & "</td>")
                        Else
                            sbDefault.AppendLine("<td></td>")
                        End If
                        If DocSettDto.ExternalReferrence = "Y" Then
                            sbDefault.AppendLine("<td title='" & HttpUtility.HtmlEncode(Convert.ToString(DRow("CRC_DESC"))) & "'><span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:45px;overflow: hidden; vertical-align: middle;'>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("CRC_DESC"))) & "</span></td>")
                        End If


                        ' CapbkslnoInfo now gathers the Info icons. After the Info cell is
                        ' written, it is overwritten with the row's data attributes.
                        CapbkslnoInfo = ""
                        Dim AppoinmentNotes As String = ""

                        ' Appointment notes are looked up only for visits linked to a booking, by
                        ' matching both patient number and booking serial in dtApp. A null
                        ' BookingNo gives an empty array and skips the lookup. The Length check
                        ' matters because CopyToDataTable throws on an empty row set.
                        Dim dr() As DataRow = If(IsDBNull(DRow("BookingNo")), New DataRow() {}, dtApp.Select("ApBk_PtNo = '" & DRow("PT_NO") & "' and ApbK_SLNO=" & DRow("BookingNo") & ""))
                        If dr.Length > 0 Then

                            Dim dtAppoint As DataTable = New DataTable
                            dtAppoint = dtApp.Select("ApBk_PtNo = '" & DRow("PT_NO") & "' and ApbK_SLNO=" & DRow("BookingNo") & "").CopyToDataTable
                            ' The notes icon is added only when the matched booking has remarks.
                            ' It carries the patient number and the booking serial as data
                            ' attributes.
                            If Not IsDBNull(dtAppoint.Rows(0)("ApBk_PtNo")) AndAlso Not IsDBNull(dtAppoint.Rows(0)("ApBk_AppRemarks")) Then
                                AppoinmentNotes = dtAppoint.Rows(0)("ApBk_PtNo")
                                CapbkslnoInfo &= "<img id='imgNotes' src='../img/Letters.png' class='AppointNotes' data-infdisptno='" + AppoinmentNotes.ToString + "' data-bkslno='" & DRow("BookingNo") & "'>"
                            End If
                        End If

                        ' Info icons are appended in a fixed order: notes, VIP or VVIP, insurance
                        ' or scheme, emergency, observation, discharged, MLC, reference,
                        ' appointment, teleconsultation, attachment, follow-up, doctor remarks,
                        ' infection.
                        If Not IsDBNull(DRow("pttype")) Then
                            If DRow("pttype") = "VI" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf DRow("pttype") = "VV" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If
                        ' An insured visit (non-null INS_SLNO) gets the insurance badge. The
                        ' scheme badge appears only when there is no insurance row but SchemeCode
                        ' is set. Both tooltips encode the scheme name.
                        If Not IsDBNull(DRow("INS_SLNO")) Then
                            CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/umbrella.png' title='Insured : " & HttpUtility.HtmlEncode(DRow("SchemeName").ToString) & "'/>"

                        ElseIf Not IsDBNull(DRow("SchemeCode")) Then
                            CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/scheme.png' title='Scheme : " & HttpUtility.HtmlEncode(DRow("schemename").ToString) & "' />"
                        End If
                        If DRow("EMERGENCY").ToString = "Y" Then
                            CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Emergency.png' title='Emergency'/>"
                        End If

                        ' An Observation value of "Y" adds the observation badge and "D" the
                        ' discharged badge. Other values add neither.
                        If Not IsDBNull(DRow("Observation")) Then
                            If DRow("Observation").ToString = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Observation.png' title='Observation' data-observation='Y'/>"
                            End If
                        End If


                        If Not IsDBNull(DRow("Observation")) Then
                            If DRow("Observation").ToString = "D" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Discharg.png' title='Discharged' />"

                            End If
                        End If
                        If Not IsDBNull(DRow("VSC_MLC")) Then
                            If DRow("VSC_MLC").ToString = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/MLC.png' title='MLC' data-MLC='Y'>"
                            End If
                        End If


                        ' A vsc_ent of "C" adds a reference icon that carries the patient and
                        ' visit numbers as data attributes.
                        If Not IsDBNull(DRow("vsc_ent")) Then
                            If DRow("vsc_ent") = "C" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img class='imgRefOP' src='../img/Reference.png' data-ptno='" & DRow("pt_no") & "' data-visitno='" & DRow("vsc_slno") & "' />"
                            End If
                        End If

                        If Not IsDBNull(DRow("BookingNo")) Then
                            If DRow("BookingNo") <> 0 Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Appointment.png' title='Appointment' style='width:16px;height:16px;' />"
                            End If
                        End If

                        If Not IsDBNull(DRow("VSC_TELECONSULT")) Then
                            If DRow("VSC_TELECONSULT") = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Tele-medicine.png' title='Teleconsultation' />"
                            End If
                        End If

                        If Not IsDBNull(DRow("PTC_SCANNED")) Then
                            If DRow("PTC_SCANNED").ToString = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Attach.png' title='Attached File' />"
                            End If
                        End If

                        If Not IsDBNull(DRow("VSC_FOLLOWUP")) Then
                            If DRow("VSC_FOLLOWUP").ToString = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/followup.png' title='FollowUp'/>"
                            End If
                        End If

                        ' The remarks badge appears only when the hospital enables doctor-wise
                        ' remarks and DrRemarksCnt is above zero.
                        If HspDto.Docwisepatremarks = "Y" Then
                            If DRow("DrRemarksCnt") > 0 Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Remarks.png' title='Doctor Remarks'/>"
                            End If

                        End If

                        If Not IsDBNull(DRow("InfectStatus")) Then
                            Dim Disppno As String = ""
                            If Not IsDBNull(DRow("PT_NO")) Then
                                Disppno = DRow("PT_NO")
                            End If
                            If DRow("InfectStatus") = "VL" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img id='imgalert' class='Vulnerable InfectionFlag'  data-infdisptno='" + Disppno.ToString + "' src='../img/Diseases.png' alt='alert img' width='16px' />"
                            End If

                            If DRow("InfectStatus") = "CN" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img id='imgalert' class='Vulnerable Contagious InfectionFlag'  data-infdisptno='" + Disppno.ToString + "' src='../img/Diseases.png' alt='alert img' width='16px' />"
                            End If
                        End If
                        sbDefault.AppendLine("<td>" & CapbkslnoInfo & "</td>")

                        ' Status order: Result Ready, then Re-Consult, then VSC_STATUS. O renders
                        ' Completed with "(R)" and Q renders Completed with "(C)". Codes without a
                        ' case still write an empty cell, so the column count holds.
                        If DRow("VSC_RESULTREADY") = "Y" Then
                            sbDefault.AppendLine("<td><div class='RowLegend' style='background-color: #990099; color:#FFFFFF'>Result Ready</div></td>")

                        ElseIf DRow("VSC_RECONSULT") = "Y" Then
                            sbDefault.AppendLine("<td><div class='RowLegend' style='background-color: #F97777; color:#000000'>Re-Consult</div></td>")
                        Else
                            Select Case DRow("VSC_STATUS")
                                Case "P"
                                    sbDefault.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")

                                Case "R"
                                    sbDefault.AppendLine("<td><div class='Reopen RowLegend'>Reopened</div></td>")

                                Case "Q"
                                    sbDefault.AppendLine("<td style='width:85px;'><div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(C)</div></td>")

                                Case "A"
                                    sbDefault.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consulted</div></td>")

                                Case "B"
                                    sbDefault.AppendLine("<td><div class='RowLegend' style='background-color:rgb(139, 215, 139);'>Pre-Consulting</div></td>")
                                Case "O"
                                    sbDefault.AppendLine("<td><div class='Completed RowLegend'>Completed</div><div style='width: 86px;' class='VisitReopen'>(R)</div></td>")
                                Case "S"
                                    If CallFrom <> "Dietary" Then
                                        sbDefault.AppendLine("<td><div class='BeingSeen RowLegend'>BeingSeen</div></td>")
                                    Else
                                        sbDefault.AppendLine("<td></td>")
                                    End If
                                Case Else
                                    sbDefault.AppendLine("<td></td>")
                            End Select
                        End If

                        ' The eye button is offered only for visits in A, P or B that are not
                        ' flagged for re-consult. Other rows get an empty cell, which keeps them
                        ' aligned with the header shown to non-"Dietary" callers.
                        If CallFrom <> "Dietary" Then
                            If (DRow("VSC_STATUS") = "A" Or DRow("VSC_STATUS") = "P" Or DRow("VSC_STATUS") = "B") And DRow("VSC_RECONSULT") <> "Y" Then
                                sbDefault.AppendLine("<td class='ClsBeingSeen'><img src='../img/eye.png' class='NewButton' id='imgBeingSeen' style='width: 15px;margin-top: 0px;padding: 1px;' title='Start Consultation'></td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        End If
                        ' A VSC_EXTADMN of R, A or D renders the button with the Reffered class.
                        ' Any other value renders the same icon with the OpReferr class.
                        If DocSettDto.ExternalReferrence = "Y" AndAlso CallFrom <> "Dietary" Then
                            Select Case DRow("VSC_EXTADMN")
                                Case "R", "A", "D"
                                    sbDefault.AppendLine("<td class='ExtAdmin'><div id='Referred' style='width:13px;padding-top: 0px;padding-left: 1px;' title='External admission req.' class='Reffered  NewButton'><img src='../img/External.png' /></div></td>")
                                Case Else

                                    sbDefault.AppendLine("<td class='ExtAdmin'><div id='OutPatient'style='width:13px;padding-top: 0px;padding-left: 1px;'  title='External admission req.' class='OpReferr  NewButton'><img src='../img/External.png' /></div> </td>")
                            End Select
                        End If

                        ' CapbkslnoInfo is rebuilt as the row's data attributes: visit number,
                        ' patient number, encoded display name, doctor code and status. The triage
                        ' div and the hidden PLink icon both reuse this string.
                        CapbkslnoInfo = "data-visitno='" & DRow("vsc_slno") & "' " & "data-ptno='" & DRow("PT_NO") & "' " & "data-ptname='" & HttpUtility.HtmlEncode(DRow("sac_alias").ToString.Replace(".", "") & ". " & Convert.ToString(DRow("PATIENTNAME"))) & "' " & "data-docode='" & DRow("do_Code") & "' " & "data-status='" & DRow("VSC_STATUS") & "' "

                        ' data-reconsult is written when the result is ready or the visit is
                        ' flagged for re-consult. Status O also writes data-reconsult 'Y'.
                        If DRow("VSC_RESULTREADY") = "Y" Then
                            CapbkslnoInfo = CapbkslnoInfo + "data-reconsult='" & DRow("VSC_RESULTREADY") & "' "
                        ElseIf DRow("VSC_RECONSULT") = "Y" Then
                            CapbkslnoInfo = CapbkslnoInfo + "data-reconsult='" & DRow("VSC_RECONSULT") & "' "
                        End If


                        If DRow("VSC_STATUS") = "O" Then
                            CapbkslnoInfo = CapbkslnoInfo + "data-reconsult='Y' "
                        End If

                        If Not IsDBNull(DRow("VSD_DATE")) Then
                            CapbkslnoInfo = CapbkslnoInfo & "data-visitdate='" & GenFn.GetDateString(CDate(DRow("VSD_DATE")), "dd/MM/yyyy") & "' "
                        End If

                        ' data-beingseen mirrors the doctor's chkBeingSeenOpt setting and gives Y
                        ' when it is "Y", otherwise N.
                        If DocSettDto.chkBeingSeenOpt = "Y" Then
                            CapbkslnoInfo = CapbkslnoInfo + "data-beingseen = Y "
                        Else
                            CapbkslnoInfo = CapbkslnoInfo + "data-beingseen = N "
                        End If

                        ' The Observation and MLC attributes are written only when their columns
                        ' are non-null. Any non-blank Observation value, including "D", becomes
                        ' 'Y'.
                        If Not IsDBNull(DRow("Observation")) Then
                            If DRow("Observation").ToString.Trim <> "" Then
                                CapbkslnoInfo = CapbkslnoInfo + "data-Observation='Y' "
                            Else
                                CapbkslnoInfo = CapbkslnoInfo + "data-Observation='' "
                            End If
                        End If
                        If Not IsDBNull(DRow("VSC_MLC")) Then
                            If DRow("VSC_MLC").ToString.Trim = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo + "data-MLC='Y' "
                            Else
                                CapbkslnoInfo = CapbkslnoInfo + "data-MLC='' "
                            End If
                        End If

                        ' Only a visit whose vsc_first is exactly "R[IP]" carries its visit number
                        ' in data-cvslno. Every other row gets an empty value.
                        If DRow("vsc_first").ToString = "R[IP]" Then
                            CapbkslnoInfo = CapbkslnoInfo + "data-cvslno='" & DRow("vsc_slno") & "' "
                        Else
                            CapbkslnoInfo = CapbkslnoInfo + "data-cvslno='' "
                        End If
                        ' The token-display attributes are added only when DispToken is "Y": the
                        ' token number (empty when null), the doctor's WithPtno and WithPtName
                        ' values, and, for a year age above zero, the gender text followed by the
                        ' year age and " Y".
                        If DoDto.DispToken = "Y" Then
                            If Not IsDBNull(DRow("vsn_token")) Then
                                CapbkslnoInfo = CapbkslnoInfo & "data-token='" & DRow("vsn_token") & "' "
                            Else
                                CapbkslnoInfo = CapbkslnoInfo & "data-token='' "
                            End If
                            CapbkslnoInfo = CapbkslnoInfo + "data-Dispptno= '" & DoDto.WithPtno + " '"
                            CapbkslnoInfo = CapbkslnoInfo + "data-Dispptname= '" & DoDto.WithPtName + "'"


                            If Not IsDBNull(DRow("PTN_YEARAGE")) Then
                                If DRow("PTN_YEARAGE") > 0 Then
                                    CapbkslnoInfo = CapbkslnoInfo + " data-GenderAge='" & GetGender(DRow("PTC_SEX")) & DRow("PTN_YEARAGE") & " Y'"
                                End If
                            End If

                        End If


                        ' The Change Doctor button is offered for visits in P, A or B while the
                        ' casualty-business condition holds. Other rows get an empty cell in that
                        ' column.
                        If IsCasualDocBusiness Then
                            If DRow("VSC_STATUS") = "P" Or DRow("VSC_STATUS") = "A" Or DRow("VSC_STATUS") = "B" Then
                                sbDefault.AppendLine("<td class='DocChange'><img class='NewButton OpReferr RowLegend ChangeDocLegend' title='Change Doctor' src='../img/ChangeDr.png' style='min-width: 16px;margin-top: -1px;padding: 1px;' /></td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        End If
                        ' dtTriage is cleared and reset on every row, so a colour matched on the
                        ' previous row cannot be reused when this row has no match. The row's
                        ' VSC_TRIAGE, or "" when it is null, is matched against TSC_DEFAULT in the
                        ' colour table.
                        If IsCasualDisplay = "Y" Then
                            dtTriage.Clear()
                            dtTriage.Reset()
                            Dim defaultColor As String = ""
                            defaultColor = IIf(IsDBNull(DRow("VSC_TRIAGE")), "", DRow("VSC_TRIAGE"))
                            If dset.Select("TSC_DEFAULT='" & defaultColor & "'", "").Length > 0 Then
                                dtTriage = dset.Select("TSC_DEFAULT='" & defaultColor & "'", "").CopyToDataTable
                            End If


                            ' When the triage master has rows, the colour comes from the first
                            ' column of the first matching colour row, and an unset triage or no
                            ' match gives an empty cell. With an empty master, the fixed classes
                            ' TriageI, TriageO, TriageW, TriageD and TriageE are used instead.
                            If dsetTriage.Rows.Count > 0 Then

                                If dtTriage.Rows.Count > 0 And defaultColor <> "" Then
                                    sbDefault.AppendLine("<td><div id='divTriage' class='TriageSet'" & CapbkslnoInfo & "style='background-color:" & dtTriage.Rows(0)(0) & ";'></div>" & " </td>")
                                Else
                                    sbDefault.AppendLine("<td></td>")
                                End If
                            Else
                                Select Case IIf(IsDBNull(DRow("VSC_TRIAGE")), "", DRow("VSC_TRIAGE"))
                                    Case "I"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageI'" & CapbkslnoInfo & "></div> </td>")
                                    Case "O"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageO'" & CapbkslnoInfo & "></div> </td>")
                                    Case "W"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageW'" & CapbkslnoInfo & "></div> </td>")
                                    Case "D"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageD'" & CapbkslnoInfo & "></div> </td>")
                                    Case "E"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageE'" & CapbkslnoInfo & "></div> </td>")
                                    Case Else
                                        sbDefault.AppendLine("<td></td>")
                                End Select
                            End If
                        End If


                        ' The hidden PLink cell receives the row's data attributes. CapbkslnoInfo
                        ' is then cleared before the next row.
                        sbDefault.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " & CapbkslnoInfo & " title='View Patient Record'></td>")
                        CapbkslnoInfo = ""
                        sbDefault.AppendLine("</tr>")
                    Next
                    ' When no visit is waiting, one placeholder row is written instead of the
                    ' table rows.
                    If NewApp = 0 Then
                        sbDefault.AppendLine("<tr>")
                        sbDefault.AppendLine("<td colspan='17' style='text-align:center'>No patient waiting for visit !</td>")
                        sbDefault.AppendLine("</tr>")
                    End If
                    sbDefault.AppendLine("        </tbody></table>")
                    sbDefault.AppendLine("    </div>")
                    ' The second table lists consulted visits. It uses the same column switches
                    ' plus a Consultation Time column, and has no eye or Change Doctor column.
                    sbDefault.AppendLine("   <h1>Consulted Outpatients <img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                    sbDefault.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted'>")
                    sbDefault.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpCompleted'>")
                    sbDefault.AppendLine("    <thead>")
                    sbDefault.AppendLine("      <tr>")
                    sbDefault.AppendLine("        <th align='center'>Sl#</th>")

                    sbDefault.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Patient Name</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Age/Gender</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Type</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Nationality</th>")
                    If HspDto.ShowPatientTypeInList = "Y" Then sbDefault.AppendLine("        <th style='text-align:left;'>Patient Type</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Contacts</th>")

                    If Session("DocName") <> "" AndAlso Session("DocName") = "All" Then
                        sbDefault.AppendLine("    <th>Doctor</th>")
                    End If

                    sbDefault.AppendLine("        <th>Token</th>")
                    If HspDto.AppointmentMode = 1 Then
                        sbDefault.AppendLine("        <th>Session</th>")
                    Else
                        sbDefault.AppendLine("        <th>App Time</th>")
                    End If

                    If HspDto.AppointmentMode = 1 And (DocSettDto.ShowAppointmentTimeinPatList = "Y" Or DocSettDto.ShowAppointmentTimeinPatList = "A") Then
                        sbDefault.AppendLine("        <th>App Time</th>")
                    End If
                    sbDefault.AppendLine("        <th style='text-align: left;'>Arrival Time</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Consultation Time</th>")

                    If DocSettDto.ExternalReferrence = "Y" Then
                        sbDefault.AppendLine("        <th style='text-align: left;'>Room</th>")
                    End If
                    sbDefault.AppendLine("        <th style='text-align: left;'>Info</th>")
                    sbDefault.AppendLine("        <th style='text-align: left;'>Status</th>")

                    ' This action column is present even for "Dietary" callers. Every consulted
                    ' row writes an empty cell for it.
                    sbDefault.AppendLine("        <th width='5%'>&nbsp;</th>")

                    If DocSettDto.ExternalReferrence = "Y" AndAlso CallFrom <> "Dietary" Then
                        sbDefault.AppendLine("        <th style='text-align: left;'></th>")
                    End If

                    If IsCasualDisplay = "Y" Then
                        sbDefault.AppendLine("        <th>Triage</th>")
                    End If

                    sbDefault.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    sbDefault.AppendLine("      </tr>")
                    sbDefault.AppendLine("     </thead>")
                    sbDefault.AppendLine("     <tbody>")
                    NewApp = 0
                    Dim drCompleted As DataRow()
                    ' The consulted list takes statuses V, C and O without a result-ready,
                    ' re-consult or reopen-R flag. A V or C visit with either of the first two
                    ' flags, or an O visit with reopen status R, is listed as waiting instead. The
                    ' newest consultation comes first.
                    drCompleted = dtOp.Select("VSC_STATUS in ('V','C','O') and  VSC_RESULTREADY <>'Y' and VSC_RECONSULT <>'Y' and vsc_reopenstatus<>'R'", "ConsultStartTime desc")
                    Dim DRowComplt As DataRow
                    For Each DRowComplt In drCompleted
                        Dim Situation As Boolean = False
                        NewApp = NewApp + 1
                        sbDefault.AppendLine("<tr>")
                        sbDefault.AppendLine("<td>" & NewApp & "</td>")

                        sbDefault.AppendLine("<td>" & DRowComplt("PT_NO") & "</td>")
                        sbDefault.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(DRowComplt("PATIENTPHOTO")) Then
                            sbDefault.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            sbDefault.AppendLine("<img src='" + HspDto.WebImagePath + "/PatientPhoto/" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        sbDefault.AppendLine("<span class='spnPatientName'>" & HttpUtility.HtmlEncode(DRowComplt("sac_alias").ToString.Replace(".", "") & ". " & Convert.ToString(DRowComplt("PATIENTNAME"))) & "</span></td>")

                        ' Patient year, month, day age and gender
                        PatYAge = ""
                        Situation = True
                        If Not IsDBNull(DRowComplt("PTN_YEARAGE")) Then
                            If DRowComplt("PTN_YEARAGE") > 0 Then
                                PatYAge = "<span style='color:orangered;'>" & DRowComplt("PTN_YEARAGE") & "</span>" & "Y "
                            Else
                                Situation = False
                            End If
                        End If
                        If Not IsDBNull(DRowComplt("MONTHAGE")) Then
                            If DRowComplt("MONTHAGE") > 0 Then
                                PatYAge = PatYAge & "<span style='color:orangered;'>" & DRowComplt("MONTHAGE") & "</span>" & "M "
                            Else
                                Situation = False
                            End If

                        End If
                        If Not IsDBNull(DRowComplt("DAYAGE")) Then
                            If DRowComplt("DAYAGE") > 0 Then
                                PatYAge = PatYAge & "<span style='color:orangered;'>" & DRowComplt("DAYAGE") & "</span>" & "D"
                            Else
                                Situation = False
                            End If
                        End If
                        If Situation = True Then
                            sbDefault.AppendLine("<td>" & PatYAge & " / " & "<span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:45px;overflow: hidden; vertical-align: middle;' title='" & GetGender(DRowComplt("PTC_SEX")) & "'>" & GetGender(DRowComplt("PTC_SEX")) & "<span></td>")
                        Else
                            sbDefault.AppendLine("<td>" & PatYAge & " / " & GetGender(DRowComplt("PTC_SEX")) & "</td>")
                        End If

                        If DoDto.ConsultType = "Y" Then
                            If Not IsDBNull(DRowComplt("VSC_FIRST")) Then
                                sbDefault.AppendLine("<td>" & IIf(DRowComplt("VSC_FIRST") = "N", "New", IIf(DRowComplt("VSC_FIRST") = "F", "New", "Old")) & "</td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        ElseIf Not IsDBNull(DRowComplt("vsc_ent")) Then
                            sbDefault.AppendLine("<td>" & IIf(DRowComplt("vsc_ent") = "N", "New", "Old") & "</td>")
                        Else
                            sbDefault.AppendLine("<td></td>")
                        End If
                        sbDefault.AppendLine("<td title='" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("Nationality"))) & "'><span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:65px;overflow: hidden; vertical-align: middle;'>" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("Nationality"))) & "</span></td>")
                        If HspDto.ShowPatientTypeInList = "Y" Then
                            If Not IsDBNull(DRowComplt("PatientType")) Then
                                sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("PatientType"))) & "</td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        End If

                        sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("PTC_MOBILE"))) & "</td>")
                        If Session("DocName") <> "" AndAlso Session("DocName") = "All" Then
                            sbDefault.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("doc_name"))) & "</td>")
                        End If


                        ' In this table the token is always plain text, with no display icon.
                        ' Token mode shows vsn_token and the session alias. Slot mode shows
                        ' VSN_SERIALNO and the appointment time.
                        If HspDto.AppointmentMode = 1 Then
                            sbDefault.AppendLine("<td>" & DRowComplt("vsn_token") & "</td>")
                            sbDefault.AppendLine("<td title='" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("CSC_DESC"))) & "'>" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("csc_alias"))) & "</td>")

                        Else
                            sbDefault.AppendLine("<td>" & DRowComplt("VSN_SERIALNO") & "</td>")
                            If Not IsDBNull(DRowComplt("AppointmentTime")) Then
                                Dim AppoinmentDtTimeLocal As DateTime
                                AppoinmentDtTimeLocal = CDate(DRowComplt("AppointmentTime"))
                                sbDefault.AppendLine("<td>" & AppoinmentDtTimeLocal.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        End If
                        ' The estimated appointment time is computed exactly as in the waiting
                        ' table: session start plus (token − 1) × slot length. It is shown only
                        ' under the same "Y" or "A" rules.
                        If HspDto.AppointmentMode = 1 And (DocSettDto.ShowAppointmentTimeinPatList = "Y" Or DocSettDto.ShowAppointmentTimeinPatList = "A") Then
                            Dim dtSett As DataTable = New DataTable
                            dtSett = AppBLL.GetDocTokenSettings(DRowComplt("do_code"), Session("HoCode"), DRowComplt("cs_code"))
                            Dim SSN_Duration As Integer = 0
                            Dim ConSetNomStartTime As String = ""
                            Dim ConsultStartTimeLocal As DateTime
                            If dtSett.Rows.Count > 0 Then
                                SSN_Duration = CInt(Val(dtSett.Rows(0)("SSN_DURATION").ToString))
                                If Not IsDBNull(dtSett.Rows(0)("DOD_CON_STARTDT")) Then
                                    ConSetNomStartTime = GenFn.GetDateString(CDate(dtSett.Rows(0)("DOD_CON_STARTDT")), "dd/MM/yyyy hh:mm tt")
                                ElseIf Not IsDBNull(dtSett.Rows(0)("CSN_STIME")) Then
                                    ConSetNomStartTime = GenFn.GetDateString(CDate(dtSett.Rows(0)("CSN_STIME")), "dd/MM/yyyy hh:mm tt")
                                End If
                                GenFn.ConvertToDate(ConSetNomStartTime, ConsultStartTimeLocal, "dd/MM/yyyy hh:mm tt")
                                If SSN_Duration <> 0 Then
                                    ConsultStartTimeLocal = ConsultStartTimeLocal.AddMinutes((DRowComplt("vsn_token") - 1) * SSN_Duration)
                                    If DocSettDto.ShowAppointmentTimeinPatList = "A" Then
                                        If Not IsDBNull(DRowComplt("BookingNo")) Then
                                            If DRowComplt("BookingNo") <> 0 Then
                                                sbDefault.AppendLine("<td>" & GenFn.GetDateString(ConsultStartTimeLocal, "hh:mm tt") & "</td>")
                                            Else
                                                sbDefault.AppendLine("<td></td>")
                                            End If

                                        Else
                                            sbDefault.AppendLine("<td></td>")
                                        End If
                                    Else
                                        sbDefault.AppendLine("<td>" & GenFn.GetDateString(ConsultStartTimeLocal, "hh:mm tt") & "</td>")
                                    End If

                                Else
                                    sbDefault.AppendLine("<td></td>")
                                End If
                            Else
                                sbDefault.AppendLine("<td></td>")
                            End If
                        End If

                        If Not IsDBNull(DRowComplt("VSD_DATE")) Then
                            sbDefault.AppendLine("<td>" & GenFn.GetLocalTime(CDate(DRowComplt("VSD_DATE")), "hh:mm:ss tt") & "</td>")
                        Else
                            sbDefault.AppendLine("<td></td>")
                        End If
                        ' The consultation time comes from ConsultStartTime, passed through
                        ' GetLocalTime. It is blank when ConsultStartTime is null.
                        If Not IsDBNull(DRowComplt("ConsultStartTime")) Then
                            Dim ConsultStartTimeLocal As DateTime
                            ConsultStartTimeLocal = CDate(DRowComplt("ConsultStartTime"))
                            sbDefault.AppendLine("<td>" & GenFn.GetLocalTime(ConsultStartTimeLocal, "hh:mm:ss tt") & "</td>")
                        Else
                            sbDefault.AppendLine("<td>&nbsp;</td>")
                        End If
                        If DocSettDto.ExternalReferrence = "Y" Then
                            sbDefault.AppendLine("<td title='" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("CRC_DESC"))) & "'><span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:45px;overflow: hidden; vertical-align: middle;'>" & HttpUtility.HtmlEncode(Convert.ToString(DRowComplt("CRC_DESC"))) & "</span></td>")
                        End If

                        CapbkslnoInfo = ""
                        Dim AppoinmentNotes As String = ""
                        ' In this table the notes lookup matches on patient number alone, and the
                        ' first matching appointment row decides whether the icon appears. The
                        ' icon's data-bkslno takes the visit's BookingNo.
                        Dim dr() As DataRow = dtApp.Select("ApBk_PtNo = '" & DRowComplt("PT_NO") & "'")
                        If dr.Length > 0 Then
                            Dim dtAppoint As DataTable = New DataTable
                            dtAppoint = dtApp.Select("ApBk_PtNo = '" & DRowComplt("PT_NO") & "'").CopyToDataTable
                            If Not IsDBNull(dtAppoint.Rows(0)("ApBk_PtNo")) AndAlso Not IsDBNull(dtAppoint.Rows(0)("ApBk_AppRemarks")) Then
                                AppoinmentNotes = dtAppoint.Rows(0)("ApBk_PtNo")
                                CapbkslnoInfo &= "<img id='imgNotes' class='AppointNotes'  data-infdisptno='" + AppoinmentNotes.ToString + "' data-bkslno='" & DRowComplt("BookingNo") & "' src='../img/Letters.png' >"
                            End If
                        End If

                        If Not IsDBNull(DRowComplt("pttype")) Then
                            If DRowComplt("pttype") = "VI" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf DRowComplt("pttype") = "VV" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If

                        If Not IsDBNull(DRowComplt("INS_SLNO")) Then
                            CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/umbrella.png' title='Insured : " & HttpUtility.HtmlEncode(DRowComplt("SchemeName").ToString) & "'/>"

                        ElseIf Not IsDBNull(DRowComplt("SchemeCode")) Then
                            CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/scheme.png' title='Scheme : " & HttpUtility.HtmlEncode(DRowComplt("schemename").ToString) & "'/>"
                        End If

                        If DRowComplt("EMERGENCY").ToString = "Y" Then
                            CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Emergency.png' title='Emergency'/>"
                        End If

                        If Not IsDBNull(DRowComplt("Observation")) Then
                            If DRowComplt("Observation").ToString = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Observation.png' title='Observation'  data-observation='Y'/>"
                            End If
                        End If
                        If Not IsDBNull(DRowComplt("Observation")) Then
                            If DRowComplt("Observation").ToString = "D" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Discharg.png' title='Discharged' />"

                            End If
                        End If

                        If Not IsDBNull(DRowComplt("VSC_MLC")) Then
                            If DRowComplt("VSC_MLC").ToString = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/MLC.png' title='MLC' data-MLC='Y'>"
                            End If
                        End If
                        If Not IsDBNull(DRowComplt("vsc_ent")) Then
                            If DRowComplt("vsc_ent") = "C" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img class='imgRefOP' src='../img/Reference.png' data-ptno='" & DRowComplt("pt_no") & "' data-visitno='" & DRowComplt("vsc_slno") & "' />"
                            End If
                        End If
                        If Not IsDBNull(DRowComplt("BookingNo")) Then
                            If DRowComplt("BookingNo") <> 0 Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Appointment.png' title='Appointment' style='width:16px;height:16px;' />"
                            End If
                        End If

                        If Not IsDBNull(DRowComplt("VSC_TELECONSULT")) Then
                            If DRowComplt("VSC_TELECONSULT") = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Tele-medicine.png' title='Teleconsultation'  />"
                            End If
                        End If
                        If Not IsDBNull(DRowComplt("PTC_SCANNED")) Then
                            If DRowComplt("PTC_SCANNED").ToString = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Attach.png' title='Attached File' />"
                            End If
                        End If

                        If Not IsDBNull(DRowComplt("VSC_FOLLOWUP")) Then
                            If DRowComplt("VSC_FOLLOWUP").ToString = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/followup.png' title='FollowUp'/>"
                            End If
                        End If

                        If HspDto.Docwisepatremarks = "Y" Then
                            If DRowComplt("DrRemarksCnt") > 0 Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img src='../Img/Remarks.png' title='Doctor Remarks'/>"
                            End If
                        End If

                        If Not IsDBNull(DRowComplt("InfectStatus")) Then
                            Dim Disppno As String = ""
                            If Not IsDBNull(DRowComplt("PT_NO")) Then
                                Disppno = DRowComplt("PT_NO")
                            End If

                            If DRowComplt("InfectStatus") = "VL" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img id='imgalert' class='Vulnerable InfectionFlag' data-infdisptno='" + Disppno.ToString + "' src='../img/Diseases.png' alt='alert img' width='16px' />"
                            End If

                            If DRowComplt("InfectStatus") = "CN" Then
                                CapbkslnoInfo = CapbkslnoInfo & "<img id='imgalert' class='Vulnerable Contagious InfectionFlag' data-infdisptno='" + Disppno.ToString + "' src='../img/Diseases.png' alt='alert img' width='16px' />"
                            End If
                        End If
                        sbDefault.AppendLine("<td>" & CapbkslnoInfo & "</td>")
                        ' When vsc_reopenstatus is "C", a "(C)" tag is appended after the status
                        ' legend.
                        Dim Reopen As String = ""
                        If DRowComplt("vsc_reopenstatus") = "C" Then
                            Reopen = "<div class='VisitReopen' style='width: 86px;'>(C)</div>"
                        End If
                        ' A C visit is shown as Consulted only when VSC_RECONSULT is "N". A V
                        ' visit is always shown as Consulted, and an O visit as Completed.
                        Select Case DRowComplt("VSC_STATUS")
                            Case "C", "V"
                                If (DRowComplt("VSC_STATUS") = "C" AndAlso DRowComplt("VSC_RECONSULT") = "N") Or DRowComplt("VSC_STATUS") = "V" Then
                                    sbDefault.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div>" & Reopen & "</td>")
                                End If
                            Case "O"
                                sbDefault.AppendLine("<td><div class='Completed RowLegend'>Completed</div>" & Reopen & "</td>")
                            Case Else
                                sbDefault.AppendLine("<td></td>")
                        End Select
                        ' This empty cell fills the fixed action column declared in the header.
                        sbDefault.AppendLine("<td></td>")

                        If DocSettDto.ExternalReferrence = "Y" AndAlso CallFrom <> "Dietary" Then
                            Select Case DRowComplt("VSC_EXTADMN")
                                Case "R", "A", "D"
                                    sbDefault.AppendLine("<td class='ExtAdmin'><div id='Referred' style='width:13px;padding-top: 0px;padding-left: 1px;' title='External admission req.' class='Reffered  NewButton'><img src='../img/External.png' /></div></td>")
                                Case Else

                                    sbDefault.AppendLine("<td class='ExtAdmin'><div id='Referred' style='width:13px;padding-top: 0px;padding-left: 1px;' title='External admission req.' class='OpReferr  NewButton'><img src='../img/External.png' /></div> </td>")
                            End Select
                        End If
                        ' Consulted rows carry a smaller attribute set: visit number, patient
                        ' number, doctor code, visit date (empty when null), observation, MLC and
                        ' cvslno. They carry no name, status or token attributes.
                        CapbkslnoInfo = "data-visitno='" & DRowComplt("vsc_slno") & "' "
                        CapbkslnoInfo = CapbkslnoInfo + "data-ptno='" & DRowComplt("PT_NO") & "' "
                        CapbkslnoInfo = CapbkslnoInfo + "data-docode='" & DRowComplt("do_Code") & "' "
                        If Not IsDBNull(DRowComplt("VSD_DATE")) Then
                            CapbkslnoInfo = CapbkslnoInfo & "data-visitdate='" & GenFn.GetDateString(CDate(DRowComplt("VSD_DATE")), "dd/MM/yyyy") & "' "
                        Else
                            CapbkslnoInfo = CapbkslnoInfo & "data-visitdate='' "
                        End If

                        If Not IsDBNull(DRowComplt("Observation")) Then
                            If DRowComplt("Observation").ToString.Trim <> "" Then
                                CapbkslnoInfo = CapbkslnoInfo + "data-Observation='Y' "
                            Else
                                CapbkslnoInfo = CapbkslnoInfo + "data-Observation='' "
                            End If
                        End If
                        If Not IsDBNull(DRowComplt("VSC_MLC")) Then
                            If DRowComplt("VSC_MLC").ToString.Trim = "Y" Then
                                CapbkslnoInfo = CapbkslnoInfo + "data-MLC='Y' "
                            Else
                                CapbkslnoInfo = CapbkslnoInfo + "data-MLC='' "
                            End If
                        End If

                        If DRowComplt("vsc_first") = "R[IP]" Then
                            CapbkslnoInfo = CapbkslnoInfo + "data-cvslno='" & DRowComplt("vsc_slno") & "' "
                        Else

                            CapbkslnoInfo = CapbkslnoInfo + "data-cvslno='' "

                        End If
                        ' Triage is rendered with the same colour-table and fixed-class logic as
                        ' in the waiting table, and dtTriage is again reset on every row.
                        If IsCasualDisplay = "Y" Then
                            dtTriage.Clear()
                            dtTriage.Reset()
                            Dim defaultColor As String = ""
                            defaultColor = IIf(IsDBNull(DRowComplt("VSC_TRIAGE")), "", DRowComplt("VSC_TRIAGE"))
                            If dset.Select("TSC_DEFAULT='" & defaultColor & "'", "").Length > 0 Then
                                dtTriage = dset.Select("TSC_DEFAULT='" & defaultColor & "'", "").CopyToDataTable
                            End If


                            If dsetTriage.Rows.Count > 0 Then

                                If dtTriage.Rows.Count > 0 And defaultColor <> "" Then
                                    sbDefault.AppendLine("<td><div id='divTriage' class='TriageSet'" & CapbkslnoInfo & "style='background-color:" & dtTriage.Rows(0)(0) & ";'></div>" & " </td>")
                                Else
                                    sbDefault.AppendLine("<td></td>")
                                End If
                            Else
                                Select Case IIf(IsDBNull(DRowComplt("VSC_TRIAGE")), "", DRowComplt("VSC_TRIAGE"))
                                    Case "I"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageI'" & CapbkslnoInfo & "></div> </td>")
                                    Case "O"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageO'" & CapbkslnoInfo & "></div> </td>")
                                    Case "W"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageW'" & CapbkslnoInfo & "></div> </td>")
                                    Case "D"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageD'" & CapbkslnoInfo & "></div> </td>")
                                    Case "E"
                                        sbDefault.AppendLine("<td><div id='divTriage' class='TriageE'" & CapbkslnoInfo & "></div> </td>")
                                    Case Else
                                        sbDefault.AppendLine("<td></td>")
                                End Select
                            End If
                        End If


                        sbDefault.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " & CapbkslnoInfo & " title='View Patient Record'></td>")
                        CapbkslnoInfo = ""
                        sbDefault.AppendLine("</tr>")
                    Next
                    ' When no visit has been consulted in the range, one placeholder row is
                    ' written.
                    If NewApp = 0 Then
                        sbDefault.AppendLine("<tr>")
                        sbDefault.AppendLine("<td colspan='17' style='text-align:center'>No patients consulted yet for today !</td>")
                        sbDefault.AppendLine("</tr>")
                    End If
                    sbDefault.AppendLine("        </tbody></table>")
                    sbDefault.AppendLine("    </div>")
                    sbDefault.AppendLine(" </div>")

            End Select

            ' Summary info
            Dim GrpCount As Integer
            Dim Imgsrc As String = ""

            sbDefault.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
            sbDefault.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
            sbDefault.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            sbDefault.AppendLine("      <!-- Summary Values and Notes -->                               ")
            sbDefault.AppendLine("     <div class='SummaryMain'>                                        ")
            ' The three appointment counts are skipped for "Dietary" callers. They count over the
            ' whole dtApp range, whichever screen was rendered.
            If CallFrom <> "Dietary" Then
                ' Example: ten bookings, two of them cancelled and five confirmed but not
                ' cancelled, give 8 appointments, 5 confirmed and 2 cancelled.
                GrpCount = dtApp.Select("[ApBk_AppCancel]='N'").Length
                sbDefault.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & GrpCount & "</div>")
                sbDefault.AppendLine("         <div class='SummaryNote'>Today's Appointments</div>          ")
                sbDefault.AppendLine("     </div>")
                GrpCount = dtApp.Select("[ApBk_AppConfirm]='Y' and [ApBk_AppCancel]='N'").Length
                sbDefault.AppendLine("     <div class='SummaryMain'>                                        ")
                sbDefault.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & GrpCount & "</div>")
                sbDefault.AppendLine("         <div class='SummaryNote'>Confirmed Appointments</div>        ")
                sbDefault.AppendLine("     </div>")
                GrpCount = dtApp.Select("[ApBk_AppCancel]='Y'").Length
                sbDefault.AppendLine("      <div class='SummaryMain'>                                       ")
                sbDefault.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & GrpCount & "</div> ")
                sbDefault.AppendLine("         <div class='SummaryNote'>Cancelled Appointments</div>        ")
                sbDefault.AppendLine("     </div>  ")
            End If


            ' This count goes by status alone, so a C visit flagged for re-consult is counted as
            ' consulted here even though it is listed in the waiting table.
            GrpCount = dtOp.Select("VSC_STATUS in ('V','C','O')").Length
            sbDefault.AppendLine("     <div class='SummaryMain'>                                        ")
            sbDefault.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & GrpCount & "</div>")
            sbDefault.AppendLine("         <div class='SummaryNote'>Consulted Patients</div>              ")
            sbDefault.AppendLine("     </div>")


            ' This count also goes by status alone. Visits that reach the waiting table only
            ' through result-ready, re-consult or O with reopen R are not counted here.
            GrpCount = dtOp.Select("VSC_STATUS in ('A','P','B','S','R','Q')").Length
            sbDefault.AppendLine("     <div class='SummaryMain'>                                        ")
            sbDefault.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & GrpCount & "</div>")
            sbDefault.AppendLine("         <div class='SummaryNote'>Waiting Out-Patients</div>           ")
            sbDefault.AppendLine("     </div> ")
            If CallFrom <> "Dietary" Then
                Dim NewPat As Integer
                ' With ConsultType "Y", new patients are the visits whose VSC_FIRST is not "R", so
                ' a value such as "R[IP]" is counted. Otherwise they are the visits whose vsc_ent
                ' is "N".
                If DoDto.ConsultType = "Y" Then
                    NewPat = dtOp.Select("VSC_FIRST not in ('R')").Length
                Else
                    NewPat = dtOp.Select("vsc_ent='N'").Length
                End If
                sbDefault.AppendLine("     <div class='SummaryMain'>                                        ")
                sbDefault.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & NewPat & "</div> ")
                sbDefault.AppendLine("         <div class='SummaryNote'>New Patients</div>                  ")
                sbDefault.AppendLine("     </div>")
            End If
            ' Select() with no filter returns every row, so this is the total number of visits in
            ' the range, whatever their status.
            GrpCount = dtOp.Select().Length
            sbDefault.AppendLine("     <div class='SummaryMain'>                                        ")
            sbDefault.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & GrpCount & "</div>")
            sbDefault.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Out-Patients</b></div>  ")
            sbDefault.AppendLine("     </div>")
            sbDefault.AppendLine(" </div> ")

            ' The finished fragment is written to the response in one call. The method returns
            ' nothing, so the caller receives the HTML only through the response.
            Response.Write(sbDefault.ToString)

        Catch ex As Exception
            ' An exception is logged with the method name, its message and the raw request URL,
            ' then swallowed. Because the write comes last, a failure anywhere leaves no markup
            ' from this method in the response.
            GenFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
