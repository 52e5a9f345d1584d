' Builds, for one doctor code and date range, an HTML fragment for an AJAX caller and writes it
' straight into the page response instead of returning it. EMR_GetEmpanelledRequestList first
' turns the dd/MM/yyyy date text into a range. It then fetches two DataTables from OutPatientBLL
' and loads the hospital settings used for photo paths. When Screen is "EMPL" it renders two
' tables: pending external admission requests, with editable inputs and Admit/Close buttons, and
' external in-patients entered today, with an optional cancel button. Per-row ids end in the row
' number, and the hidden data- attributes carry keys for the client script to read. Failures are
' logged and swallowed.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Configuration
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Web.Services.Protocols
Imports System.Web.Mail
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.Security.Client
Imports System.Text
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders the whole fragment into a single StringBuilder and writes it once at the end. A
    ''' caller that passes only FromDate gets a one-day range, because a blank ToDate collapses onto
    ''' FromDt.
    ''' </summary>
    Private Sub EMR_GetEmpanelledRequestList(ByVal DoCode As String, ByVal Screen As String, ByVal FromDate As String, Optional ByVal ToDate As String = "")
        Dim objGenFunc As New GenFunction
        Dim objOutpatient As New OutPatientBLL
        Dim objAppt = New AppointmentBLL
        Dim dtEmpanelRequested = New DataTable
        Dim dtEmpanelledAdmitlist = New DataTable
        Dim strEmpanelledAdmitlist = New StringBuilder
        Dim objSettingsBLL As New SettingsBLL
        Dim HospitalSettingsDto As New HospitalSettingsDto
        ' Shared by both tables and reset before each one. It is both the visible Sl# value and
        ' the suffix that makes element ids unique, such as txtAdmitDate1 and txtAdmitDate2.
        Dim rowcount As Integer = 0
        Dim FromDt, ToDt As DateTime
        Dim objRef As New ReferenceBLL
        Dim objInvestDtls As New InvestigationBLL
        Dim objDoc As New DoctorBLL
        Dim dtEmpanel = New DataTable
        Dim InsAgeGender As String = ""
        Dim strDate As String = ""
        ' Loop variables for the two tables, declared here so the For Each loops can reuse them.
        Dim dr2 As DataRow
        Dim drow As DataRow
        Try
            ' A blank FromDate means today. Unparsable text also falls back to today rather than
            ' failing the request, so "31/02/2024" silently becomes today's date.
            If FromDate = "" Then
                FromDt = Date.Today
            Else
                ' ConvertToDate is called with the fixed pattern dd/MM/yyyy. A False result is
                ' treated as a failed parse and today is used instead.
                If objGenFunc.ConvertToDate(FromDate, FromDt, "dd/MM/yyyy") = False Then
                    FromDt = Date.Today
                End If
            End If
            ' The range end defaults to the start date, both when it is omitted (the Optional
            ' default "") and when it cannot be parsed. This means ToDt is never left at its
            ' uninitialised value.
            If ToDate = "" Then
                ToDt = FromDt
            Else
                ' Same fixed pattern as FromDate. A bad ToDate falls back to FromDt rather than to
                ' today, so the range stays one day long.
                If objGenFunc.ConvertToDate(ToDate, ToDt, "dd/MM/yyyy") = False Then
                    ToDt = FromDt
                End If
            End If

            ' Both lists are fetched for the same doctor code and date range, with the last two
            ' arguments passed empty. The first table feeds the pending-request section; the
            ' second feeds the in-patient section.
            dtEmpanelRequested = objOutpatient.GetEmpanelledRequestList(DoCode, FromDt, ToDt, "", "")
            dtEmpanelledAdmitlist = objOutpatient.GetEmpanelledAdmitList(DoCode, FromDt, ToDt, "", "")
            ' Loaded once per call because WebImagePath is the base URL for every patient photo in
            ' both tables.
            HospitalSettingsDto = objSettingsBLL.GetHospitalSettings
            ' Only the "EMPL" screen code produces tables. Any other value skips straight to the
            ' closing tag and writes no rows.
            Select Case Screen
                Case "EMPL"
                    ' Outer container for both sections. Its closing tag is appended after the
                    ' Select block.
                    strEmpanelledAdmitlist.AppendLine("<div id='DivDashBoardOP' style='width:98%!important' class='LGShadow'>")
                    ' The maximize image in the heading has an id the client script uses to toggle
                    ' the pending list.
                    strEmpanelledAdmitlist.AppendLine("   <h1>Pending External Admission<img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                    strEmpanelledAdmitlist.AppendLine("   " & vbTab & "<div id='DivOutPatListPending'>")
                    strEmpanelledAdmitlist.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblEmpanelRequest'>")
                    strEmpanelledAdmitlist.AppendLine("    <thead>")
                    strEmpanelledAdmitlist.AppendLine("      <tr>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Sl#</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th style='width:65px' align='left'>Req Date</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th style='width:80px' align='left'>Patient ID</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Patient Name</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Age/Gender</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th style='text-align: left;'>Info</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Admission Date</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Admitted Doctor</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Department</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Hospital</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th>Bed</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Remarks</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Admit</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Close</th>")
                    ' These three extra header cells keep the header at the same seventeen cells
                    ' that every body row emits: fourteen visible cells, the infection flag cell,
                    ' the hidden-inputs cell and the hidden PLink cell.
                    strEmpanelledAdmitlist.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    strEmpanelledAdmitlist.AppendLine("      </tr>")
                    strEmpanelledAdmitlist.AppendLine("     </thead>")
                    strEmpanelledAdmitlist.AppendLine("     <tbody>")
                    rowcount = 0
                    ' Every requested row becomes one table row. Its 1-based serial number also
                    ' suffixes the input and button ids, so the client can pair a clicked Admit
                    ' button with its own row's fields.
                    For Each dr2 In dtEmpanelRequested.Rows
                        rowcount = rowcount + 1

                        strEmpanelledAdmitlist.AppendLine("<tr>")
                        strEmpanelledAdmitlist.AppendLine("<td>" & (rowcount) & "</td>")
                        ' A null request date yields an empty cell rather than a formatted date.
                        If IsDBNull(dr2("VSD_DATE")) = False Then
                            strDate = objGenFunc.GetDateString(dr2("VSD_DATE"), "dd/MM/yyyy")
                        Else

                            strDate = ""
                        End If
                        strEmpanelledAdmitlist.AppendLine("<td>" & strDate & "</td>")
                        ' Database text is HTML-encoded before being embedded in markup or
                        ' attribute values, so characters such as < or ' in a patient ID cannot
                        ' break the generated HTML.
                        strEmpanelledAdmitlist.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr2("PT_NO"))) & "</td>")
                        strEmpanelledAdmitlist.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        ' Patients without a stored photo get the placeholder image. Otherwise the
                        ' stored file name is appended under WebImagePath + "/PatientPhoto/".
                        If IsDBNull(dr2("PATIENTPHOTO")) Then
                            strEmpanelledAdmitlist.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            strEmpanelledAdmitlist.AppendLine("<img src='" & HospitalSettingsDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(Convert.ToString(dr2("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        ' The title alias has its periods stripped before ". " is added, so "Mr."
                        ' and "Mr" both render as "Mr. NAME". A null alias becomes an empty string
                        ' through DBNull.ToString, giving ". NAME".
                        strEmpanelledAdmitlist.AppendLine("<span class='spnPatientName'>" & HttpUtility.HtmlEncode(dr2("sac_alias").ToString.Replace(".", "")) & ". " & HttpUtility.HtmlEncode(Convert.ToString(dr2("PATIENTNAME"))) & "</span></td>")
                        ' Age text is assembled from year, month and day parts, and each part
                        ' appears only when non-null and greater than zero. For example, 2 years,
                        ' 0 months and 5 days renders as "2Y 5D", and an all-zero age leaves the
                        ' text before " / " empty.
                        Dim Yearage As String = ""
                        If IsDBNull(dr2("PTN_YEARAGE")) = False Then
                            If dr2("PTN_YEARAGE") > 0 Then
                                Yearage = "<span style='color:orangered;'>" & dr2("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If
                        If IsDBNull(dr2("MONTHAGE")) = False Then
                            If dr2("MONTHAGE") > 0 Then
                                Yearage = Yearage & "<span style='color:orangered;'>" & dr2("MONTHAGE") & "</span>" & "M "
                            End If
                        End If

                        If IsDBNull(dr2("DAYAGE")) = False Then
                            If dr2("DAYAGE") > 0 Then
                                Yearage = Yearage & "<span style='color:orangered;'>" & dr2("DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        ' Gender is taken from GetGender applied to PTC_SEX and follows the age
                        ' text after a slash.
                        strEmpanelledAdmitlist.AppendLine("<td>" & Yearage & " / " & GetGender(dr2("PTC_SEX")) & "</td>")

                        ' Info cell: an insurance serial takes precedence over a scheme code, so a
                        ' patient with both shows only the umbrella icon. A patient with neither
                        ' gets an empty cell.
                        InsAgeGender = ""
                        If IsDBNull(dr2("INS_SLNO")) = False Then
                            InsAgeGender = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(dr2("SchemeCode")) Then
                            InsAgeGender = "<img src='../Img/scheme.png' title='Scheme'>"
                        End If
                        strEmpanelledAdmitlist.AppendLine("<td>" & InsAgeGender & "</td>")
                        ' The admit date box is prefilled with the requested external admission
                        ' date in 12-hour format, for example "05/03/2024 02:30 PM". When there is
                        ' no request date it starts blank for the user; the Mandatory class marks
                        ' it as required on the client.
                        If IsDBNull(dr2("VSD_EXTADMREQDATE")) = False Then
                            strEmpanelledAdmitlist.AppendLine("<td><input type='text' id='txtAdmitDate" & (rowcount) & "' class='Admitdate Mandatory'  name='txtAdmitDate' value='" & objGenFunc.GetDateString(dr2("VSD_EXTADMREQDATE"), "dd/MM/yyyy hh:mm tt") & "' autocomplete='off'/></td>")
                        Else
                            strEmpanelledAdmitlist.AppendLine("<td><input type='text' id='txtAdmitDate" & (rowcount) & "' class='Admitdate Mandatory'  name='txtAdmitDate' value='' autocomplete='off'/></td>")
                        End If
                        ' The doctor name is prefilled but editable. The department and hospital
                        ' boxes that follow are disabled and only display the stored values.
                        strEmpanelledAdmitlist.AppendLine("<td><input type='text' class='Doctor Mandatory' id='txtDoctorName" & (rowcount) & "' name='txtDoctorName' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("DOC_NAME"))) & "' autocomplete='off'/></td>")
                        strEmpanelledAdmitlist.AppendLine("<td><input type='text' class='Department' id='txtDepartmentName" & (rowcount) & "' name='txtDepartmentName' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("DPC_DESC"))) & "' autocomplete='off' disabled style='background:none;'/></td>")
                        strEmpanelledAdmitlist.AppendLine("<td><input type='text' class='Hospital' id='txtHospitalName" & (rowcount) & "' name='txtHospitalName' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("RHC_DESC"))) & "' autocomplete='off'/ disabled style='background:none;' /></td>")
                        InsAgeGender = ""
                        If IsDBNull(dr2("INS_SLNO")) = False Then
                            InsAgeGender = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(dr2("SchemeCode")) Then
                            InsAgeGender = "<img src='../Img/scheme.png' title='Scheme'>"
                        End If
                        If dr2("EMERGENCY").ToString = "Y" Then
                            InsAgeGender = InsAgeGender & "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If
                        ' Bed number and remarks start empty; the user fills them before pressing
                        ' Admit.
                        strEmpanelledAdmitlist.AppendLine("<td><input type='text' id='txtBedno" & (rowcount) & "' class='BedNo'  name='txtBedno' style='width:70%' autocomplete='off' /></td>")
                        strEmpanelledAdmitlist.AppendLine("<td><input type='text' id='txtEmpRemarks" & (rowcount) & "' class='Remarks' name='txtEmpRemarks' autocomplete='off'/></td>")
                        ' The client script finds the Admit and Close actions by their classes,
                        ' RequestSave and btnRequestCancel. The numbered ids tie each button to
                        ' its row.
                        strEmpanelledAdmitlist.AppendLine("<td><img id='btnRequestSave" & (rowcount) & "' alt='' src='../Img/Admit.png' class='RequestSave NewButton'  title='Admit' style='margin-left: 10px;cursor: pointer;margin-right: 18px;margin-top: 0px;padding: 1px;'></td>")
                        strEmpanelledAdmitlist.AppendLine("<td><img id='imgClear" & (rowcount) & "' alt='' src='../Img/Clear.png' class='btnRequestCancel NewButton'  title='Close Request' style='padding: 2px;cursor: pointer;margin-top: 0px;padding: 1px;'></td>")

                        ' InsAgeGender is reused here to collect the row's key data- attributes.
                        ' They end up on the hidden PLink image in the last cell, where the client
                        ' script reads the visit number, patient number and doctor codes.
                        InsAgeGender = "data-visitno='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("vsc_slno"))) & "' "
                        InsAgeGender = InsAgeGender & "data-ptno='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("PT_NO"))) & "' "
                        InsAgeGender = InsAgeGender & "data-docode='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("do_Code"))) & "' "
                        InsAgeGender = InsAgeGender & "data-refdocode='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("VSC_EXTREFDOCODE"))) & "' "
                        ' The visit date and status attributes are added only when the columns are
                        ' non-null, so client code must tolerate their absence.
                        If IsDBNull(dr2("VSD_DATE")) = False Then
                            InsAgeGender = InsAgeGender & "data-visitdate='" & objGenFunc.GetDateString(dr2("VSD_DATE"), "dd/MM/yyyy") & "' "
                        End If
                        If IsDBNull(dr2("VSC_STATUS")) = False Then
                            InsAgeGender = InsAgeGender & "data-visitstatus='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("VSC_STATUS"))) & "'"
                        End If
                        ' The cvslno attribute carries the visit number only for visits whose
                        ' vsc_first value is exactly "R[IP]". Every other visit gets an empty
                        ' cvslno.
                        If dr2("vsc_first") = "R[IP]" Then
                            InsAgeGender = InsAgeGender & "data-cvslno='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("vsc_slno"))) & "' "
                        Else
                            InsAgeGender = InsAgeGender & "data-cvslno='' "
                        End If
                        ' Infection flag: the code "VL" renders the Vulnerable icon and "CN"
                        ' renders it with the extra Contagious class. Any other code, or a null
                        ' value, leaves the cell empty. The patient number goes into
                        ' data-infdisptno, or an empty string when PT_NO is null.
                        Dim InfectStatus As String = ""
                        If IsDBNull(dr2("InfectStatus")) = False Then
                            Dim aPatientId As String = ""
                            If IsDBNull(dr2("PT_NO")) = False Then
                                aPatientId = dr2("PT_NO")
                            End If
                            If dr2("InfectStatus") = "VL" Then
                                InfectStatus = "<div class='InfectionFlag' data-infdisptno='" & HttpUtility.HtmlEncode(aPatientId) & "'>" & "<img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"

                            End If
                            If dr2("InfectStatus") = "CN" Then
                                InfectStatus = "<div class='InfectionFlag' data-infdisptno='" & HttpUtility.HtmlEncode(aPatientId) & "'>" & "<img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If
                        strEmpanelledAdmitlist.AppendLine("<td style='width:1px'>" & InfectStatus & "</td>")
                        ' The hidden cell holds the external referring doctor code and the raw
                        ' year, month and day age values. This lets the client script submit them
                        ' without parsing the displayed age text.
                        strEmpanelledAdmitlist.AppendLine("<td style='width:1px;display:none'>" & "<input type='hidden' class='hidDoctor' id='hidDoctor" & (rowcount) & "' name='hidDoctor" & (rowcount) & "' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("VSC_EXTREFDOCODE"))) & "'/>")
                        strEmpanelledAdmitlist.AppendLine("<input type='hidden' class='hidDayage' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("DAYAGE"))) & "'  id='hidDayAge' name='hidDayAge'/>")
                        strEmpanelledAdmitlist.AppendLine("<input type='hidden' class='hidMonthAge' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("MONTHAGE"))) & "'  id='hidMonthAge' name='hidMonthAge'/>")
                        strEmpanelledAdmitlist.AppendLine("<input type='hidden' class='hidYearAge' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr2("PTN_YEARAGE"))) & "'  id='hidYearAge' name='hidYearAge'/></td>")
                        strEmpanelledAdmitlist.AppendLine("<td style='display:none'><img src='../Img/ico-search2.png' class='PLink' " & InsAgeGender & " title='View Patient Record'></td>")
                        InsAgeGender = ""
                        strEmpanelledAdmitlist.AppendLine("</tr>")
                    Next
                    ' When the request table has no rows, one placeholder row spanning fourteen
                    ' columns is shown instead.
                    If rowcount = 0 Then
                        strEmpanelledAdmitlist.AppendLine("<tr>")
                        strEmpanelledAdmitlist.AppendLine("<td colspan='14' style='text-align:center;'>External Admission Request Not Found!</td>")
                        strEmpanelledAdmitlist.AppendLine("</tr>")
                    End If
                    strEmpanelledAdmitlist.AppendLine("        </tbody></table>")
                    strEmpanelledAdmitlist.AppendLine("    </div>")
                    ' Second section: external admissions already recorded, with a similar header
                    ' and a maximize toggle of its own.
                    strEmpanelledAdmitlist.AppendLine("   <h1>External In-Patients<img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'> </h1>")
                    strEmpanelledAdmitlist.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted'>")
                    strEmpanelledAdmitlist.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblEmpanelledAdmitlist'>")
                    strEmpanelledAdmitlist.AppendLine("    <thead>")
                    strEmpanelledAdmitlist.AppendLine("      <tr>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Sl#</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Admission Date</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Patient ID</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Patient Name</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Age/Gender</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Bed</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Nationality</th>")
                    strEmpanelledAdmitlist.AppendLine("    <th align='left' title='External Doctor'>Ext. Doctor</th>")
                    strEmpanelledAdmitlist.AppendLine("    <th align='left'>Department</th>")
                    strEmpanelledAdmitlist.AppendLine("    <th align='left'>Hospital</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th align='left'>Status</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th>Cancel</th>")
                    ' Two extra header cells match the infection flag cell and the hidden PLink
                    ' cell, giving fourteen cells per row.
                    strEmpanelledAdmitlist.AppendLine("        <th style='display:none' style='width:1px'>&nbsp;</th>")
                    strEmpanelledAdmitlist.AppendLine("        <th style='display:none'>&nbsp;</th>")
                    strEmpanelledAdmitlist.AppendLine("      </tr>")
                    strEmpanelledAdmitlist.AppendLine("     </thead>")
                    strEmpanelledAdmitlist.AppendLine("     <tbody>")
                    rowcount = 0

                    ' Rows are filtered to those whose EAD_ENTDATE equals today, independent of
                    ' FromDt and ToDt, which only limited the fetch. Date.Today is turned into
                    ' text with the current culture and then parsed by DataTable.Select inside the
                    ' filter expression.
                    For Each drow In dtEmpanelledAdmitlist.Select("EAD_ENTDATE = '" & Date.Today & "'", "")
                        rowcount = rowcount + 1
                        strEmpanelledAdmitlist.AppendLine("<tr>")
                        strEmpanelledAdmitlist.AppendLine("<td>" & (rowcount) & "</td>")
                        ' The admission date is shown with seconds in 12-hour format. A null date
                        ' gives an empty cell.
                        If IsDBNull(drow("EAD_ADMDATE")) = False Then
                            strEmpanelledAdmitlist.AppendLine("<td>" & objGenFunc.GetDateString(drow("EAD_ADMDATE"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                        Else
                            strEmpanelledAdmitlist.AppendLine("<td>" & "" & "</td>")
                        End If

                        strEmpanelledAdmitlist.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("PT_NO"))) & "</td>")
                        strEmpanelledAdmitlist.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(drow("PATIENTPHOTO")) Then
                            strEmpanelledAdmitlist.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            strEmpanelledAdmitlist.AppendLine("<img src='" & HospitalSettingsDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(Convert.ToString(drow("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        strEmpanelledAdmitlist.AppendLine("<span class='spnPatientName'>" & HttpUtility.HtmlEncode(drow("sac_alias").ToString.Replace(".", "")) & ". " & HttpUtility.HtmlEncode(Convert.ToString(drow("PATIENTNAME"))) & "</span></td>")
                        Dim Yearage As String = ""
                        If IsDBNull(drow("PTN_YEARAGE")) = False Then
                            If drow("PTN_YEARAGE") > 0 Then
                                Yearage = "<span style='color:orangered;'>" & drow("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If
                        If IsDBNull(drow("MONTHAGE")) = False Then
                            If drow("MONTHAGE") > 0 Then
                                Yearage = Yearage & "<span style='color:orangered;'>" & drow("MONTHAGE") & "</span>" & "M "
                            End If
                        End If

                        If IsDBNull(drow("DAYAGE")) = False Then
                            If drow("DAYAGE") > 0 Then
                                Yearage = Yearage & "<span style='color:orangered;'>" & drow("DAYAGE") & "</span>" & "D"
                            End If
                        End If
                        strEmpanelledAdmitlist.AppendLine("<td>" & Yearage & " / " & GetGender(drow("PTC_SEX")) & "</td>")
                        ' This table shows stored values as plain encoded text, not inputs,
                        ' because these patients are already admitted.
                        strEmpanelledAdmitlist.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("EAC_BED"))) & "</td>")
                        strEmpanelledAdmitlist.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("Nationality"))) & "</td>")
                        strEmpanelledAdmitlist.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("DOC_NAME"))) & "</td>") 'DOC_NAME
                        strEmpanelledAdmitlist.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("DPC_DESC"))) & "</td>") 'DPC_DESC
                        strEmpanelledAdmitlist.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(drow("RHC_DESC"))) & "</td>") 'RHC_DESC
                        ' Every row in this section is labelled Admitted.
                        strEmpanelledAdmitlist.AppendLine("<td>" & "Admitted" & "</td>")
                        ' The Cancel Admission button appears only when EAD_DISC is null and
                        ' ED_SLNO evaluates to zero through Val. For example, ED_SLNO "12" gives
                        ' 12, so no button is shown. The VB And evaluates both sides.
                        If (IsDBNull(drow("EAD_DISC")) And Val(drow("ED_SLNO")) = 0) = True Then
                            strEmpanelledAdmitlist.AppendLine("<td><img id='btnAdmitCancelled' src='../Img/Clear.png' class='AdmitCancelled NewButton'  title='Cancel Admission' style='padding: 2px;cursor: pointer;margin-top: 0px;padding: 1px;'></td>")
                        Else
                            strEmpanelledAdmitlist.AppendLine("<td>" & "" & "</td>")
                        End If
                        ' Unlike the pending table, cvslno here always equals the visit number.
                        ' The extslno attribute carries the external admission serial the cancel
                        ' action needs.
                        InsAgeGender = "data-visitno='" & HttpUtility.HtmlEncode(Convert.ToString(drow("vsc_slno"))) & "' "
                        InsAgeGender = InsAgeGender & "data-ptno='" & HttpUtility.HtmlEncode(Convert.ToString(drow("PT_NO"))) & "' "
                        InsAgeGender = InsAgeGender & "data-docode='" & HttpUtility.HtmlEncode(Convert.ToString(drow("do_Code"))) & "' "
                        InsAgeGender = InsAgeGender & "data-refdocode='" & HttpUtility.HtmlEncode(Convert.ToString(drow("EAC_REFDOCODE"))) & "' "
                        InsAgeGender = InsAgeGender & "data-extslno='" & HttpUtility.HtmlEncode(Convert.ToString(drow("EAC_SLNO"))) & "' "
                        InsAgeGender = InsAgeGender & "data-cvslno='" & HttpUtility.HtmlEncode(Convert.ToString(drow("vsc_slno"))) & "' "
                        Dim InfectStatus As String = ""
                        ' Same infection flag rules as in the pending table: "VL" gives
                        ' Vulnerable, "CN" gives Vulnerable Contagious, and anything else leaves
                        ' the cell empty.
                        If IsDBNull(drow("InfectStatus")) = False Then
                            Dim aPatientId As String = ""
                            If IsDBNull(drow("PT_NO")) = False Then
                                aPatientId = drow("PT_NO")
                            End If
                            If drow("InfectStatus") = "VL" Then
                                InfectStatus = "<div class='InfectionFlag' data-infdisptno='" & HttpUtility.HtmlEncode(aPatientId) & "'>" & "<img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"

                            End If
                            If drow("InfectStatus") = "CN" Then
                                InfectStatus = "<div class='InfectionFlag' data-infdisptno='" & HttpUtility.HtmlEncode(aPatientId) & "'>" & "<img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If
                        strEmpanelledAdmitlist.AppendLine("<td style='width:1px'>" & InfectStatus & "</td>")
                        strEmpanelledAdmitlist.AppendLine("<td style='display:none'><img src='../Img/ico-search2.png' class='PLink' " & InsAgeGender & " title='View Patient Record'></td>")
                        InsAgeGender = ""
                        strEmpanelledAdmitlist.AppendLine("</tr>")
                    Next
                    ' The empty-state row spans thirteen columns in this table.
                    If rowcount = 0 Then
                        strEmpanelledAdmitlist.AppendLine("<tr>")
                        strEmpanelledAdmitlist.AppendLine("<td colspan='13' style='text-align:center'>External Admission Not Found!</td>")
                        strEmpanelledAdmitlist.AppendLine("</tr>")
                    End If
                    strEmpanelledAdmitlist.AppendLine("        </tbody></table>")
                    strEmpanelledAdmitlist.AppendLine(" </div> ")
            End Select
            ' Closes the outer container opened at the top of the "EMPL" branch.
            strEmpanelledAdmitlist.AppendLine(" </div> ")
            ' The fragment is written only here, so an exception anywhere above means nothing from
            ' this method reaches the response.
            Response.Write(strEmpanelledAdmitlist.ToString)


        Catch ex As Exception
            ' Logs the method name, exception message and raw request URL, then swallows the
            ' exception. The AJAX caller receives no error from this method, only a missing
            ' fragment.
            objGenFunc.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
