' Builds the HTML for a care-desk dashboard of out-patient visits and writes it straight into the
' page response, answering an Ajax request. One method turns the date strings into a range and
' fetches the visit rows for that range from OutPatientBLL once. It then filters that same
' DataTable several times: once for the waiting table, once for the consulted table, and again for
' each summary count. PageCode picks one of three layouts (ERLIST, OBLIST or the default), which
' changes headings, trailing columns and the per-row action cell. ERLIST also loads colour and
' triage master tables that drive each row's triage cell. Output is built in a StringBuilder and
' written only at the end, so an exception writes nothing and is only logged.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services

Imports System.Data
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Text
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "CareDesk GP"

    ''' <summary>
    ''' Renders the dashboard for the doctor in DoCode over FromDate..ToDate. Only a Screen of "Op"
    ''' produces the waiting and consulted tables; any other value yields just the summary panel.
    ''' OBLIST overrides Screen to "Op". UserCode is trimmed before use, so it must not be Nothing.
    ''' TriageCat is passed on only for ERLIST.
    ''' </summary>
    Private Sub CD_GetCareDeskpatients(ByVal DoCode As String, ByVal Screen As String, ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal UserCode As String = "", Optional ByVal PageCode As String = "", Optional ByVal TriageCat As String = "")
        Dim GenFun As New GenFunction
        Dim OutPatientBLL As New OutPatientBLL
        Dim AppointmentBLL As New AppointmentBLL
        Dim OutPatientList As New DataTable
        Dim strContent As New StringBuilder
        Dim DocLstDate As DateTime
        Dim TokenNo As Integer
        Dim datastat As New DoctorSettingsDto
        Dim strNewStatus As String
        Dim stToDate As DateTime
        Dim SettingsBLL As New SettingsBLL
        Dim HoSettings As New HospitalSettingsDto
        Dim ReferenceBLL As New ReferenceBLL
        Dim InvesBLL As New InvestigationBLL
        Dim DocBll As New DoctorBLL
        Dim DocinPat As New DataTable
        Dim CASettingsBLL As New CASettingsBLL
        Dim clrtbl As New DataTable
        Dim dtTriageDetl As New DataTable
        Dim dtTriageMaster As New DataTable
        Dim Patientinfo As String = ""
        Dim Disease As String
        ' TokenNo is reused as the running row number of each table and, after each loop, as the
        ' test for an empty table.
        TokenNo = 0
        Try
            ' An empty or unparsable FromDate falls back to today. Parsing is day-first
            ' (dd/MM/yyyy), so the first two digits are always read as the day.
            If FromDate = "" Then
                DocLstDate = Date.Today
            Else
                If Not GenFun.ConvertToDate(FromDate, DocLstDate, "dd/MM/yyyy") Then
                    DocLstDate = Date.Today
                End If
            End If
            ' An empty or unparsable ToDate collapses the range to the single resolved start day.
            ' So with both strings empty, the list covers today only.
            If ToDate = "" Then
                stToDate = DocLstDate
            Else
                If Not GenFun.ConvertToDate(ToDate, stToDate, "dd/MM/yyyy") Then
                    stToDate = DocLstDate
                End If
            End If

            ' The three fetches differ only in their last two arguments: "Y" plus TriageCat for
            ' ERLIST, "OB" plus an empty string for OBLIST, and two empty strings otherwise. "CD"
            ' is passed in every case.
            If PageCode = "ERLIST" Then
                OutPatientList = OutPatientBLL.GetOutPatientList(DoCode, DocLstDate, stToDate, UserCode.Trim, "CD", "Y", TriageCat)
            ElseIf PageCode = "OBLIST" Then
                OutPatientList = OutPatientBLL.GetOutPatientList(DoCode, DocLstDate, stToDate, UserCode.Trim, "CD", "OB", "")
                ' Forcing Screen here means the observation list always renders its tables,
                ' whatever Screen the caller sent.
                Screen = "Op"
            Else
                OutPatientList = OutPatientBLL.GetOutPatientList(DoCode, DocLstDate, stToDate, UserCode.Trim, "CD", "", "")
            End If

            ' Hospital settings are read once and reused for every row: AppointmentMode decides
            ' the Token column and WebImagePath prefixes patient photo URLs.
            HoSettings = SettingsBLL.GetHospitalSettings()

            ' The colour and triage master tables are filled only for ERLIST. For other pages they
            ' stay as empty new DataTables, which is harmless because only the ERLIST branch of
            ' each row reads them.
            If PageCode = "ERLIST" Then
                clrtbl = CASettingsBLL.LoadColor("")
                dtTriageMaster = CASettingsBLL.LoadTriageMaster("")

            End If
            ' "Op" is the only case handled. Any other Screen value skips straight to the summary
            ' panel.
            Select Case Screen
                Case "Op"
                    ' This outer div wraps both the waiting and the consulted sections. It is
                    ' closed only after the consulted table.
                    strContent.AppendLine("<div id='DivDashBoardOP' class='LGShadow'>")
                    If PageCode = "ERLIST" Then
                        strContent.AppendLine("<h1>Waiting Out-Patients <img id='btnMaxMinPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                    ElseIf PageCode = "OBLIST" Then
                        strContent.AppendLine("   <h1>Observations <img id='btnMaxMinPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                    Else
                        strContent.AppendLine("   <h1>Waiting Out-Patients <img id='btnMaxMinPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                        ' The Manage Appointments button appears only on the default page, not on
                        ' the ER or observation lists.
                        strContent.AppendLine("<input type='button' id='btnNewApp' style='left:28%;' value='Manage Appointments' class='NewButton'/>")
                    End If
                    strContent.AppendLine("   " & vbTab & "<div id='DivOutPatListPending'>")
                    strContent.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                    strContent.AppendLine("    <thead>")
                    strContent.AppendLine("      <tr>")
                    strContent.AppendLine("        <th align='center'>Sl#</th>")
                    strContent.AppendLine("        <th>Patient ID</th>")
                    strContent.AppendLine("        <th>Patient Name</th>")
                    strContent.AppendLine("        <th>Age/Gender</th>")
                    strContent.AppendLine("        <th>Type</th>")
                    strContent.AppendLine("        <th>Nationality</th>")
                    strContent.AppendLine("        <th>Contacts</th>")
                    ' The Doctor column appears when the session DocName is "All" or DoCode is
                    ' "All". The row loop repeats exactly this test, so each header lines up with
                    ' its cells.
                    If (Session("DocName") <> "" AndAlso Session("DocName") = "All") Or DoCode = "All" Then
                        strContent.AppendLine("    <th>Doctor</th>")
                    End If
                    ' The Token column exists only in token appointment mode. The same check
                    ' guards the per-row token cell.
                    If HoSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.APPToken Then
                        strContent.AppendLine("        <th>Token</th>")
                    End If
                    strContent.AppendLine("        <th>App Time</th>")
                    strContent.AppendLine("        <th  style='text-align:left;'>Arrival Time</th>")
                    strContent.AppendLine("        <th>Info</th>")
                    strContent.AppendLine("        <th>Status</th>")
                    ' The trailing columns depend on PageCode: Triage and Observation for ERLIST,
                    ' Room and Bed for OBLIST, and one blank action column otherwise. Each row's
                    ' final cells follow the same three-way split.
                    If PageCode = "ERLIST" Then
                        strContent.AppendLine("<th>Triage</th>")
                        strContent.AppendLine("<th>Observation</th>")
                    ElseIf PageCode = "OBLIST" Then
                        strContent.AppendLine("        <th>Room</th>")
                        strContent.AppendLine("        <th>Bed</th>")
                    Else
                        strContent.AppendLine("<th>&nbsp;</th>")
                    End If
                    strContent.AppendLine("      </tr>")
                    strContent.AppendLine("     </thead>")
                    strContent.AppendLine("     <tbody>")
                    ' The counter is reset so the waiting table numbers its rows from 1.
                    TokenNo = 0
                    ' The waiting table takes rows whose status is V, A, P, B, S, R or Q, plus any
                    ' row flagged result-ready whatever its status, plus completed (O) rows whose
                    ' reopen status is R. No sort is given, so rows keep the order of the fetched
                    ' table.
                    For Each Drow As DataRow In OutPatientList.Select("VSC_STATUS in ('V','A','P','B','S','R','Q') or VSC_RESULTREADY ='Y' or (VSC_STATUS='O' and vsc_reopenstatus='R')")
                        TokenNo = TokenNo + 1
                        strContent.AppendLine("<tr>")
                        ' The serial cell gets a per-row id built from the running count. For
                        ' example, the third listed row gets id tdindxid_3.
                        strContent.AppendLine("<td id='tdindxid_" & TokenNo & "'>" & TokenNo & "</td>")
                        ' The patient ID cell is classed VistPnt for S, C and O and PendingPnt for
                        ' V, A, P and B. NewPnt is added when VSC_FIRST is not "R". Any other
                        ' status, such as R or Q, gets an unclassed cell.
                        If Drow("VSC_STATUS") = "S" Or Drow("VSC_STATUS") = "C" Or Drow("VSC_STATUS") = "O" Then
                            If Drow("VSC_FIRST") <> "R" Then
                                strContent.AppendLine("<td class='VistPnt NewPnt'>" & HtmlText(Drow("PT_NO")) & "</td>")
                            Else
                                strContent.AppendLine("<td class='VistPnt'>" & HtmlText(Drow("PT_NO")) & "</td>")
                            End If
                        ElseIf Drow("VSC_STATUS") = "V" Or Drow("VSC_STATUS") = "A" Or Drow("VSC_STATUS") = "P" Or Drow("VSC_STATUS") = "B" Then
                            If Drow("VSC_FIRST") <> "R" Then
                                strContent.AppendLine("<td class='PendingPnt NewPnt'>" & HtmlText(Drow("PT_NO")) & "</td>")
                            Else
                                strContent.AppendLine("<td class='PendingPnt'>" & HtmlText(Drow("PT_NO")) & "</td>")
                            End If
                        Else
                            strContent.AppendLine("<td>" & HtmlText(Drow("PT_NO")) & "</td>")
                        End If
                        strContent.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        ' With no photo file name the generic nophoto image is used. Otherwise the
                        ' URL is WebImagePath, then /PatientPhoto/, then the stored file name.
                        If IsDBNull(Drow("PATIENTPHOTO")) Then
                            strContent.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            strContent.AppendLine("<img src='" & HoSettings.WebImagePath & "/PatientPhoto/" & HtmlText(Drow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        ' Dots are stripped from the alias before ". " is appended. For example,
                        ' an alias of "Mr." becomes "Mr", and the cell reads "Mr. " followed by
                        ' the patient name.
                        strContent.AppendLine("<span class='spnPatientName'>" & HtmlText(Drow("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(Drow("PATIENTNAME")) & "</span></td>")
                        ' Each age part is added only when it is non-null and above zero. For
                        ' example, 2 years, 0 months and 5 days gives 2Y 5D. When all three parts
                        ' are zero or null, the cell shows only " / " and the gender.
                        Dim Age As String = ""
                        If Not IsDBNull(Drow("PTN_YEARAGE")) Then If Drow("PTN_YEARAGE") > 0 Then Age = "<span style='color:orangered;'>" & Drow("PTN_YEARAGE") & "</span>" & "Y "
                        If Not IsDBNull(Drow("MONTHAGE")) Then If Drow("MONTHAGE") > 0 Then Age += "<span style='color:orangered;'>" & Drow("MONTHAGE") & "</span>" & "M "
                        If Not IsDBNull(Drow("DAYAGE")) Then If Drow("DAYAGE") > 0 Then Age += "<span style='color:orangered;'>" & Drow("DAYAGE") & "</span>" & "D"
                        ' GetGender is applied to PTC_SEX twice, once for the tooltip and once for
                        ' the visible text.
                        strContent.AppendLine("<td title='" & GetGender(Drow("PTC_SEX")) & "'><span  style='width: auto; display: inline-block;text-overflow: ellipsis; max-width: 122px;overflow: hidden;vertical-align: middle;'>" & Age & " / " & GetGender(Drow("PTC_SEX")) & "</span></td>")

                        ' When consultType is "Y", the Type column comes from VSC_FIRST (N or F
                        ' show New, anything else Old). Otherwise it comes from vsc_ent (only N
                        ' shows New). A null flag leaves the cell empty.
                        If Drow("consultType") = "Y" Then
                            If Not IsDBNull(Drow("VSC_FIRST")) Then

                                strContent.AppendLine("<td>" & IIf(Drow("VSC_FIRST") = "N" OrElse Drow("VSC_FIRST") = "F", "New", "Old") & "</td>")
                            Else
                                strContent.AppendLine("<td></td>")
                            End If

                        Else
                            If Not IsDBNull(Drow("vsc_ent")) Then

                                strContent.AppendLine("<td>" & IIf(Drow("vsc_ent") = "N", "New", "Old") & "</td>")
                            Else
                                strContent.AppendLine("<td></td>")
                            End If

                        End If

                        ' The nationality is clipped visually at 85px with an ellipsis. The full
                        ' value stays in the title tooltip.
                        strContent.AppendLine("<td title='" & HtmlText(Drow("Nationality")) & "'><span  style='width: auto; display: inline-block;text-overflow: ellipsis; max-width: 85px;overflow: hidden;vertical-align: middle;'>" & HtmlText(Drow("Nationality")) & "</span></td>")
                        strContent.AppendLine("<td>" & HtmlText(Drow("PTC_MOBILE")) & "")
                        If (Session("DocName") <> "" AndAlso Session("DocName") = "All") Or DoCode = "All" Then
                            ' The doctor name is proper-cased with StrConv and prefixed "Dr." for
                            ' both tooltip and text.
                            strContent.AppendLine("<td><span class='spnPatientName' title='Dr." & HtmlText(StrConv(Drow("doc_name"), vbProperCase)) & "'>Dr." & HtmlText(StrConv(Drow("doc_name"), vbProperCase)) & "</span></td>")
                        End If
                        If HoSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.APPToken Then
                            strContent.AppendLine("<td>" & HtmlText(Drow("vsn_token")) & "</td>")
                        End If
                        ' A null appointment time gives an empty cell so the column count stays
                        ' the same.
                        If Not IsDBNull(Drow("vsd_apptime")) Then
                            strContent.AppendLine("<td>" & HtmlText(Drow("vsd_apptime")) & "</td>")
                        Else
                            strContent.AppendLine("<td></td>")

                        End If
                        ' VISIT fills the column headed Arrival Time.
                        strContent.AppendLine("<td>" & HtmlText(Drow("VISIT")) & "</td>")
                        ' Patientinfo first collects the info icons for this row. Later it is
                        ' overwritten with the data-attribute string used by the action cells,
                        ' then cleared at the end of the row.
                        Patientinfo = ""
                        ' Insurance and scheme are exclusive: when INS_SLNO is present the scheme
                        ' icon is never shown. All later icons are appended.
                        If Not IsDBNull(Drow("INS_SLNO")) Then
                            Patientinfo = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(Drow("SchemeCode")) Then
                            Patientinfo = "<img src='../Img/scheme.png' title='Scheme'>"
                        End If
                        If Drow("EMERGENCY").ToString = "Y" Then
                            Patientinfo += "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If
                        If Drow("VSC_MLC").ToString = "Y" Then
                            Patientinfo += "<img src='../Img/MLC.png' title='MLC'>"
                        End If
                        If Not IsDBNull(Drow("vsc_ent")) Then
                            If Drow("vsc_ent") = "C" Then
                                ' For vsc_ent "C", the reference icon carries the patient and
                                ' visit numbers as data attributes, so client script can act on
                                ' this visit.
                                Patientinfo += "<img class='imgRefOP' src='../img/Reference.png' data-ptno='" & HtmlText(Drow("pt_no")) & "' data-visitno='" & HtmlText(Drow("vsc_slno")) & "'/>"
                            End If
                        End If

                        If Not IsDBNull(Drow("pttype")) Then
                            ' Only the pttype values VI and VV add an icon. Null or other values
                            ' add nothing.
                            If Drow("pttype") = "VI" Then
                                Patientinfo += "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf Drow("pttype") = "VV" Then
                                Patientinfo += "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If

                        If Not IsDBNull(Drow("VSC_FOLLOWUP")) Then
                            If Drow("VSC_FOLLOWUP") = "Y" Then
                                Patientinfo += "<img src='../Img/followup.png' title='FollowUp'/>"
                            End If
                        End If

                        If Not IsDBNull(Drow("VSC_TELECONSULT")) Then
                            If Drow("VSC_TELECONSULT") = "Y" Then
                                Patientinfo += "<img src='../Img/Tele-medicine.png' title='Teleconsultation'/>"
                            End If
                        End If

                        ' An infection flag is built only for InfectStatus VL or CN. CN adds the
                        ' Contagious class to the same markup, and any other value leaves
                        ' InfectionIcon empty. InfectDisease holds the patient number used for
                        ' data-infdisptno.
                        Dim InfectionIcon As String = ""
                        If Not IsDBNull(Drow("InfectStatus")) Then
                            Dim InfectDisease As String = ""
                            If Not IsDBNull(Drow("PT_NO")) Then
                                InfectDisease = Drow("PT_NO")
                            End If
                            If Drow("InfectStatus") = "VL" Then
                                InfectionIcon = "<div class='InfectionFlag' data-infdisptno='" & HtmlText(InfectDisease) & "' style='display: inline-block;'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If
                            If Drow("InfectStatus") = "CN" Then
                                InfectionIcon = "<div class='InfectionFlag' data-infdisptno='" & HtmlText(InfectDisease) & "' style='display: inline-block;'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If

                        Patientinfo += InfectionIcon
                        ' On the observation page the info cell is classed by VSC_OBSERVATION: Y
                        ' gives ObservPnts and D gives DischPnts. Other pages use an unclassed
                        ' cell.
                        If PageCode = "OBLIST" Then
                            If Drow("VSC_OBSERVATION") = "Y" Then
                                strContent.AppendLine("<td class='ObservPnts'>" & Patientinfo & "</td>")
                            ElseIf Drow("VSC_OBSERVATION") = "D" Then
                                strContent.AppendLine("<td class='DischPnts'>" & Patientinfo & "</td>")
                            Else
                                strContent.AppendLine("<td>" & Patientinfo & "</td>")
                            End If
                        Else
                            strContent.AppendLine("<td>" & Patientinfo & "</td>")
                        End If

                        ' A result-ready row always shows the Result Ready legend, whatever its
                        ' visit status.
                        If Drow("VSC_RESULTREADY") = "Y" Then
                            strContent.AppendLine("<td><div class='RowLegend' style='background-color: #990099; color:#FFFFFF'>Result Ready</div></td>")
                        Else
                            ' vsStaOb is "D" when the observation flag is D, so a discharged
                            ' observation shows Discharged instead of its visit status. If reading
                            ' or comparing VSC_OBSERVATION throws, the raw VSC_STATUS is used
                            ' instead.
                            Dim vsStaOb As String = ""
                            Try
                                If Drow("VSC_OBSERVATION") = "D" Then
                                    vsStaOb = "D"
                                Else
                                    vsStaOb = Drow("VSC_STATUS")
                                End If
                            Catch ex As Exception
                                vsStaOb = Drow("VSC_STATUS")
                            End Try

                            ' Statuses map to legends: V and P both show Arrived. O appears here
                            ' only through the reopened branch of the row filter, so it shows
                            ' Completed with an (R) marker. Q and any unlisted code fall to an
                            ' empty cell.
                            Select Case vsStaOb
                                Case "V", "P"
                                    strContent.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                                Case "A"
                                    strContent.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consulted</div></td>")
                                Case "B"
                                    strContent.AppendLine("<td><div class='RowLegend' style='background-color:rgb(139, 215, 139);'>Pre-Consulting</div></td>")
                                Case "S"
                                    strContent.AppendLine("<td><div class='BeingSeen RowLegend'>BeingSeen</div></td>")
                                Case "D"
                                    strContent.AppendLine("<td><div class='Discharged RowLegend'>Discharged</div></td>")
                                Case "R"
                                    strContent.AppendLine("<td><div class='Reopen RowLegend'>Reopened</div></td>")
                                Case "O"
                                    strContent.AppendLine("<td><div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(R)</div></td>")
                                Case Else
                                    strContent.AppendLine("<td></td>")
                            End Select
                        End If

                        ' These hidden inputs repeat the visit number, patient, doctor, visit
                        ' date, visit time and status inside each row for client-side script. The
                        ' same ids recur on every row.
                        strContent.AppendLine("<input type='hidden' id='hiddata_visitno' value='" & HtmlText(Drow("vsc_slno")) & "' />")
                        strContent.AppendLine("<input type='hidden' id='hiddata_ptno'  value='" & HtmlText(Drow("PT_NO")) & "' />")
                        ' VSD_DATE is formatted twice through GenFun.GetDateString: as a
                        ' dd/MM/yyyy date here and as a 12-hour hh:mm:ss tt time in the next
                        ' input.
                        strContent.AppendLine("<input type='hidden' id='hiddata_docode' value='" & HtmlText(Drow("do_Code")) & "' /><input type='hidden' value='" & GenFun.GetDateString(Drow("VSD_DATE"), "dd/MM/yyyy") & "' runat='server' id='hiddata_visitdate' />")
                        strContent.AppendLine("<input type='hidden' id='hiddata_visitTime' value='" & GenFun.GetDateString(Drow("VSD_DATE"), "hh:mm:ss tt") & "' />")
                        strContent.AppendLine("<input type='hidden' id='hiddata_visitstatus' value='" & HtmlText(Drow("VSC_STATUS")) & "' /></td>")

                        ' Patientinfo now becomes an attribute string such as data-visitno='…'
                        ' data-ptno='…' data-docode='…'. The date and status attributes are added
                        ' only when those columns are not null. The string is spliced into the
                        ' triage, OM and link elements below.
                        Patientinfo = "data-visitno='" & HtmlText(Drow("vsc_slno")) & "' "
                        Patientinfo += "data-ptno='" & HtmlText(Drow("PT_NO")) & "' "
                        Patientinfo += "data-docode='" & HtmlText(Drow("do_Code")) & "' "
                        If Not IsDBNull(Drow("VSD_DATE")) Then Patientinfo = Patientinfo & "data-visitdate='" & GenFun.GetDateString(Drow("VSD_DATE"), "dd/MM/yyyy") & "' "
                        If Not IsDBNull(Drow("VSC_STATUS")) Then Patientinfo += "data-visitstatus='" & HtmlText(Drow("VSC_STATUS")) & "'"

                        If PageCode = "ERLIST" Then

                            ' Clear followed by Reset removes both the previous row's data and its
                            ' schema. If no colour row matches this row's triage, the table stays
                            ' empty and the Rows.Count check below fails.
                            dtTriageDetl.Clear()
                            dtTriageDetl.Reset()
                            ' A null triage code becomes an empty string, which both the colour
                            ' filter and the fallback Select Case treat as no triage.
                            Dim TriageId As String = IIf(IsDBNull(Drow("VSC_TRIAGE")), "", Drow("VSC_TRIAGE"))
                            ' The colour table is searched for TSC_DEFAULT equal to the triage
                            ' code. The length check comes first because CopyToDataTable throws on
                            ' an empty set of rows.
                            If clrtbl.Select("TSC_DEFAULT='" & TriageId & "'", "").Length > 0 Then
                                dtTriageDetl = clrtbl.Select("TSC_DEFAULT='" & TriageId & "'", "").CopyToDataTable()
                            End If

                            ' When the triage master has rows, the badge colour is the first
                            ' column of the first matching colour row, applied as an inline
                            ' background. Otherwise a fixed CSS class is chosen from the triage
                            ' letter.
                            If dtTriageMaster.Rows.Count > 0 Then
                                If dtTriageDetl.Rows.Count > 0 And TriageId <> "" Then
                                    strContent.AppendLine("<td><div id='divTriage' class='RowLegend'" & Patientinfo & "style='background-color:" & dtTriageDetl.Rows(0)(0) & ";Width:21px;Height:10px;'></div>" & " </td>")
                                Else
                                    strContent.AppendLine("<td></td>")
                                End If
                            Else
                                Select Case IIf(IsDBNull(Drow("VSC_TRIAGE")), "", Drow("VSC_TRIAGE"))
                                    Case "I"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageI RowLegend'" & Patientinfo & "></div> </td>")
                                    Case "O"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageO RowLegend'" & Patientinfo & "></div> </td>")
                                    Case "W"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageW RowLegend'" & Patientinfo & "></div> </td>")
                                    Case "D"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageD RowLegend'" & Patientinfo & "></div> </td>")
                                    Case "E"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageE RowLegend'" & Patientinfo & "></div> </td>")
                                    Case Else
                                        strContent.AppendLine("<td></td>")
                                End Select
                            End If

                            ' The OM badge carries the same visit data attributes, so the
                            ' Observation column can act on this visit.
                            strContent.AppendLine("<td class='ExtAdmin' style=''><div id='OutPatient' style='width:20px;' class='OpReferr RowLegend' " & Patientinfo & ">OM</div> </td>")
                        ElseIf PageCode = "OBLIST" Then
                            ' The observation page shows Room and BedDesc. The bed is also kept in
                            ' a hidden input, and a hidden OpReferr image carries the visit
                            ' attributes.
                            strContent.AppendLine("<td>" & HtmlText(Drow("Room")) & "</td>")
                            strContent.AppendLine("<td>" & HtmlText(Drow("BedDesc")) & "")
                            strContent.AppendLine("<input type='hidden' id='hiddata_Bed' runat='server' value='" & HtmlText(Drow("BedDesc")) & "' />")
                            strContent.AppendLine("<img src='' class='OpReferr' " & Patientinfo & " style='display:none;'></td>")
                        Else
                            ' On the default page the last cell holds a hidden search icon (PLink)
                            ' carrying the visit attributes for opening the patient record.
                            strContent.AppendLine("<td><img src='../Img/ico-search2.png' class='PLink' " & Patientinfo & " title='View Patient Record' style='display:none;'></td>")
                        End If
                        ' Clearing Patientinfo keeps this row's attributes from leaking into the
                        ' next row's info icons.
                        Patientinfo = ""
                        strContent.AppendLine("</tr>")
                    Next
                    ' When no rows passed the filter, one row with a message spans the table. The
                    ' colspan is fixed per page: 15 for ERLIST, 14 otherwise.
                    If TokenNo = 0 Then
                        strContent.AppendLine("<tr>")
                        If PageCode = "OBLIST" Then
                            strContent.AppendLine("<td colspan='14' style='text-align:center'>No patient in observation !</td>")
                        ElseIf PageCode = "ERLIST" Then
                            strContent.AppendLine("<td colspan='15' style='text-align:center'>No patient waiting for visit !</td>")
                        Else
                            strContent.AppendLine("<td colspan='14' style='text-align:center'>No patient waiting for visit !</td>")
                        End If
                        strContent.AppendLine("</tr>")
                    End If
                    strContent.AppendLine("        </tbody></table>")
                    strContent.AppendLine("    </div>")
                    ' The second section lists consulted visits. Its heading text depends only on
                    ' whether this is the observation page.
                    If PageCode = "OBLIST" Then
                        strContent.AppendLine("   <h1>Consulted Observations <img id='btnMaxMinCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                    Else
                        strContent.AppendLine("   <h1>Consulted Out-Patients <img id='btnMaxMinCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                    End If
                    strContent.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted'>")
                    strContent.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpCompleted'>")
                    strContent.AppendLine("    <thead>")
                    strContent.AppendLine("      <tr>")
                    strContent.AppendLine("        <th align='center'>Sl#</th>")
                    strContent.AppendLine("        <th>Patient ID</th>")
                    strContent.AppendLine("        <th>Patient Name</th>")
                    strContent.AppendLine("        <th>Age/Gender</th>")
                    strContent.AppendLine("        <th>Type</th>")
                    strContent.AppendLine("        <th>Nationality</th>")
                    strContent.AppendLine("        <th>Contacts</th>")
                    ' Unlike the waiting table, this header and its matching row cell test only
                    ' the session DocName, not DoCode.
                    If Session("DocName") <> "" AndAlso Session("DocName") = "All" Then strContent.AppendLine("    <th>Doctor</th>")
                    If HoSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.APPToken Then
                        strContent.AppendLine("        <th>Token</th>")
                    End If
                    strContent.AppendLine("        <th>App Time</th>")
                    strContent.AppendLine("        <th>Arrival Time</th>")
                    ' The consulted table adds a Consult Time column after Arrival Time.
                    strContent.AppendLine("        <th>Consult Time</th>")
                    strContent.AppendLine("        <th>Info</th>")
                    strContent.AppendLine("        <th>Status</th>")

                    If PageCode = "ERLIST" Then
                        strContent.AppendLine("<th>Triage</th>")
                        strContent.AppendLine("<th>Observation</th>")
                    ElseIf PageCode = "OBLIST" Then
                        strContent.AppendLine("        <th>Room No</th>")
                        strContent.AppendLine("        <th>Bed No</th>")
                    Else
                        strContent.AppendLine("<th>&nbsp;</th>")
                    End If
                    strContent.AppendLine("      </tr>")
                    strContent.AppendLine("     </thead>")
                    strContent.AppendLine("     <tbody>")
                    TokenNo = 0
                    ' Consulted rows are those with status C or O that are not result-ready and
                    ' not reopened with status R. This makes them the complement of those branches
                    ' of the waiting filter. Rows are sorted by ConsultStartTime descending, so
                    ' the most recent consultation comes first.
                    For Each Drow As DataRow In OutPatientList.Select("VSC_STATUS in ('C','O') and  VSC_RESULTREADY <>'Y' and vsc_reopenstatus<>'R'   ", "ConsultStartTime desc")
                        TokenNo = TokenNo + 1
                        strContent.AppendLine("<tr>")
                        ' Here the serial cell has no id and the patient ID cell has no status
                        ' class, unlike the waiting table.
                        strContent.AppendLine("<td>" & TokenNo & "</td>")
                        strContent.AppendLine("<td>" & HtmlText(Drow("PT_NO")) & "</td>")
                        strContent.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(Drow("PATIENTPHOTO")) Then
                            strContent.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            strContent.AppendLine("<img src='" & HoSettings.WebImagePath & "/PatientPhoto/" & HtmlText(Drow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        strContent.AppendLine("<span class='spnPatientName'>" & HtmlText(Drow("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(Drow("PATIENTNAME")) & "</span></td>")
                        Dim Age As String = ""
                        If Not IsDBNull(Drow("PTN_YEARAGE")) Then If Drow("PTN_YEARAGE") > 0 Then Age = "<span style='color:orangered;'>" & Drow("PTN_YEARAGE") & "</span>" & "Y "
                        If Not IsDBNull(Drow("MONTHAGE")) Then If Drow("MONTHAGE") > 0 Then Age += "<span style='color:orangered;'>" & Drow("MONTHAGE") & "</span>" & "M "
                        If Not IsDBNull(Drow("DAYAGE")) Then If Drow("DAYAGE") > 0 Then Age += "<span style='color:orangered;'>" & Drow("DAYAGE") & "</span>" & "D"
                        strContent.AppendLine("<td title='" & GetGender(Drow("PTC_SEX")) & "'><span  style='width: auto; display: inline-block;text-overflow: ellipsis; max-width: 122px;overflow: hidden;vertical-align: middle;'>" & Age & " / " & GetGender(Drow("PTC_SEX")) & "</span></td>")


                        If Drow("consultType") = "Y" Then
                            If Not IsDBNull(Drow("VSC_FIRST")) Then
                                strContent.AppendLine("<td>" & IIf(Drow("VSC_FIRST") = "N" OrElse Drow("VSC_FIRST") = "F", "New", "Old") & "</td>")
                            Else
                                strContent.AppendLine("<td></td>")
                            End If

                        Else
                            If Not IsDBNull(Drow("vsc_ent")) Then
                                strContent.AppendLine("<td>" & IIf(Drow("vsc_ent") = "N", "New", "Old") & "</td>")
                            Else
                                strContent.AppendLine("<td></td>")
                            End If

                        End If


                        strContent.AppendLine("<td title='" & HtmlText(Drow("Nationality")) & "'><span  style='width: auto; display: inline-block;text-overflow: ellipsis; max-width: 85px;overflow: hidden;vertical-align: middle;'>" & HtmlText(Drow("Nationality")) & "</span></td>")
                        strContent.AppendLine("<td>" & HtmlText(Drow("PTC_MOBILE")) & "")
                        If Session("DocName") <> "" AndAlso Session("DocName") = "All" Then
                            strContent.AppendLine("<td><span class='spnPatientName' title='Dr." & HtmlText(StrConv(Drow("doc_name"), vbProperCase)) & "'>Dr." & HtmlText(StrConv(Drow("doc_name"), vbProperCase)) & "</span></td>")
                        End If
                        If HoSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.APPToken Then
                            strContent.AppendLine("<td>" & HtmlText(Drow("vsn_token")) & "</td>")
                        End If
                        If Not IsDBNull(Drow("vsd_apptime")) Then
                            strContent.AppendLine("<td>" & HtmlText(Drow("vsd_apptime")) & "</td>")
                        Else
                            strContent.AppendLine("<td></td>")
                        End If
                        strContent.AppendLine("<td>" & HtmlText(Drow("VISIT")) & "</td>")
                        If Not IsDBNull(Drow("ConsultStartTime")) Then
                            ' The consult start is shown as a 12-hour time using the invariant
                            ' culture, so the suffix is always AM or PM. For example, 14:05:09
                            ' renders as 02:05:09 PM.
                            Dim startTime As DateTime = CDate(Drow("ConsultStartTime"))
                            strContent.AppendLine("<td>" & startTime.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                        Else
                            strContent.AppendLine("<td>&nbsp;</td>")
                        End If

                        ' The info icons follow the waiting-table rules, except that the MLC and
                        ' reference icons are not produced here.
                        Patientinfo = ""
                        If Not IsDBNull(Drow("INS_SLNO")) Then
                            Patientinfo = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(Drow("SchemeCode")) Then
                            Patientinfo = "<img src='../Img/scheme.png' title='Scheme'>"
                        End If
                        If Drow("EMERGENCY").ToString = "Y" Then
                            Patientinfo += "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If

                        If Not IsDBNull(Drow("pttype")) Then
                            If Drow("pttype") = "VI" Then
                                Patientinfo += "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf Drow("pttype") = "VV" Then
                                Patientinfo += "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If
                        If Not IsDBNull(Drow("VSC_FOLLOWUP")) Then
                            If Drow("VSC_FOLLOWUP") = "Y" Then
                                Patientinfo += "<img src='../Img/followup.png' title='FollowUp'/>"
                            End If
                        End If

                        If Not IsDBNull(Drow("VSC_TELECONSULT")) Then
                            If Drow("VSC_TELECONSULT") = "Y" Then
                                Patientinfo += "<img src='../Img/Tele-medicine.png' title='Teleconsultation'/>"
                            End If
                        End If

                        Dim InfectionIcon As String = ""
                        If Not IsDBNull(Drow("InfectStatus")) Then
                            Dim InfectDisease As String = ""
                            If Not IsDBNull(Drow("PT_NO")) Then
                                InfectDisease = Drow("PT_NO")
                            End If
                            If Drow("InfectStatus") = "VL" Then
                                InfectionIcon = "<div class='InfectionFlag' data-infdisptno='" & HtmlText(InfectDisease) & "' style='display: inline-block;'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If
                            If Drow("InfectStatus") = "CN" Then
                                InfectionIcon = "<div class='InfectionFlag' data-infdisptno='" & HtmlText(InfectDisease) & "' style='display: inline-block;'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If
                        ' The info icons and the infection flag share one cell on this table.
                        strContent.AppendLine("<td>" & Patientinfo & InfectionIcon & "</td>")

                        Dim REOVist As String = ""
                        ' A reopen status of C adds a (C) marker beneath the status legend.
                        If Drow("vsc_reopenstatus") = "C" Then REOVist = "<div class='VisitReopen' style='width: 86px;'>(C)</div>"
                        ' Given the row filter, only C (Consulted) and O (Completed) are expected
                        ' here. Anything else gives an empty cell.
                        Select Case Drow("VSC_STATUS")
                            Case "C"
                                strContent.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div>" & REOVist & "</td>")
                            Case "O"
                                strContent.AppendLine("<td><div class='Completed RowLegend'>Completed</div>" & REOVist & "</td>")
                            Case Else
                                strContent.AppendLine("<td></td>")
                        End Select

                        strContent.AppendLine("<input type='hidden' id='hiddata_visitno'  value='" & HtmlText(Drow("vsc_slno")) & "' />")
                        strContent.AppendLine("<input type='hidden' id='hiddata_visitTime' value='" & GenFun.GetDateString(Drow("VSD_DATE"), "hh:mm:ss tt") & "' />")
                        strContent.AppendLine("<input type='hidden' id='hiddata_ptno' value='" & HtmlText(Drow("PT_NO")) & "' />")
                        strContent.AppendLine("<input type='hidden' id='hiddata_docode' value='" & HtmlText(Drow("do_Code")) & "' /><input type='hidden' value='" & GenFun.GetDateString(Drow("VSD_DATE"), "dd/MM/yyyy") & "' runat='server' id='hiddata_visitdate' />")
                        strContent.AppendLine("<input type='hidden' id='hiddata_visitstatus' value='" & HtmlText(Drow("VSC_STATUS")) & "' /></td>")
                        ' The attribute string is rebuilt for this row. Unlike the waiting table,
                        ' a null visit date still emits an empty data-visitdate attribute.
                        Patientinfo = "data-visitno='" & HtmlText(Drow("vsc_slno")) & "' "
                        Patientinfo += "data-ptno='" & HtmlText(Drow("PT_NO")) & "' "
                        Patientinfo += "data-docode='" & HtmlText(Drow("do_Code")) & "'"
                        If Not IsDBNull(Drow("VSD_DATE")) Then
                            Patientinfo += "data-visitdate='" & GenFun.GetDateString(Drow("VSD_DATE"), "dd/MM/yyyy") & "' "
                        Else
                            Patientinfo += "data-visitdate='' "
                        End If
                        If Not IsDBNull(Drow("VSC_STATUS")) Then
                            Patientinfo += "data-visitstatus='" & HtmlText(Drow("VSC_STATUS")) & "'"
                        End If

                        ' Triage rendering repeats the waiting-table logic: clear and reset the
                        ' per-row colour table, match on TSC_DEFAULT, then use either the inline
                        ' colour or the fixed triage class.
                        If PageCode = "ERLIST" Then
                            dtTriageDetl.Clear()
                            dtTriageDetl.Reset()
                            Dim TriageId As String = IIf(IsDBNull(Drow("VSC_TRIAGE")), "", Drow("VSC_TRIAGE"))
                            If clrtbl.Select("TSC_DEFAULT='" & TriageId & "'", "").Length > 0 Then
                                dtTriageDetl = clrtbl.Select("TSC_DEFAULT='" & TriageId & "'", "").CopyToDataTable()
                            End If

                            If dtTriageMaster.Rows.Count > 0 Then
                                If dtTriageDetl.Rows.Count > 0 And TriageId <> "" Then
                                    strContent.AppendLine("<td><div id='divTriage' class='RowLegend'" & Patientinfo & "style='background-color:" & dtTriageDetl.Rows(0)(0) & ";Width:21px;Height:10px;'></div>" & " </td>")
                                Else
                                    strContent.AppendLine("<td></td>")
                                End If
                            Else

                                Select Case IIf(IsDBNull(Drow("VSC_TRIAGE")), "", Drow("VSC_TRIAGE"))
                                    Case "I"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageI RowLegend'" & Patientinfo & "></div> </td>")
                                    Case "O"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageO RowLegend'" & Patientinfo & "></div> </td>")
                                    Case "W"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageW RowLegend'" & Patientinfo & "></div> </td>")
                                    Case "D"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageD RowLegend'" & Patientinfo & "></div> </td>")
                                    Case "E"
                                        strContent.AppendLine("<td><div id='divTriage' class='TriageE RowLegend'" & Patientinfo & "></div> </td>")
                                    Case Else
                                        strContent.AppendLine("<td></td>")
                                End Select
                            End If

                            ' The OM badge again carries the visit attributes for the Observation
                            ' column.
                            strContent.AppendLine("<td class='ExtAdmin' style=''><div id='OutPatient' style='width:20px;' class='OpReferr RowLegend' " & Patientinfo & ">OM</div> </td>")
                        ElseIf PageCode = "OBLIST" Then
                            strContent.AppendLine("<td>" & HtmlText(Drow("Room")) & "</td>")
                            strContent.AppendLine("<td>" & HtmlText(Drow("BedDesc")) & "")
                            strContent.AppendLine("<input type='hidden' id='hiddata_Bed' runat='server' value='" & HtmlText(Drow("BedDesc")) & "' />")
                            strContent.AppendLine("<img src='' class='OpReferr' " & Patientinfo & " style='display:none;'></td>")
                        Else
                            strContent.AppendLine("<td><img src='../Img/ico-search2.png' class='PLink' " & Patientinfo & " title='View Patient Record' style='display:none;'></td>")
                        End If
                        Patientinfo = ""
                        strContent.AppendLine("</tr>")

                    Next
                    ' The empty-table message spans 16 columns on ERLIST and 14 on the other
                    ' pages.
                    If TokenNo = 0 Then
                        strContent.AppendLine("<tr>")
                        If PageCode = "OBLIST" Then
                            strContent.AppendLine("<td colspan='14' style='text-align:center'>No patients consulted yet from observation !</td>")
                        ElseIf PageCode = "ERLIST" Then
                            strContent.AppendLine("<td colspan='16' style='text-align:center'>No patients consulted yet for today !</td>")
                        Else
                            strContent.AppendLine("<td colspan='14' style='text-align:center'>No patients consulted yet for today !</td>")
                        End If
                        strContent.AppendLine("</tr>")
                    End If
                    strContent.AppendLine("        </tbody></table>")
                    strContent.AppendLine("    </div>")
                    strContent.AppendLine(" </div>")

            End Select

            Disease = ""
            ' The summary panel is written for every Screen value, after any tables, and always
            ' counts over the whole fetched list.
            strContent.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
            strContent.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>     ")
            strContent.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            strContent.AppendLine("      <!-- Summary Values and Notes -->                               ")
            strContent.AppendLine("     <div class='SummaryMain'>                                        ")
            ' The observation page counts VSC_OBSERVATION Y as observation patients and D as
            ' discharged patients.
            If PageCode = "OBLIST" Then
                Dim OBPnts As Integer
                OBPnts = OutPatientList.Select("VSC_OBSERVATION in ('Y')").Count
                strContent.AppendLine("     <div class='SummaryMain  '>                                        ")
                strContent.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp OBPnts'>" & OBPnts & "</div>")
                strContent.AppendLine("         <div class='SummaryNote smryGrp OBPnts'>Observation Patients</div>              ")
                strContent.AppendLine("     </div>")
                OBPnts = OutPatientList.Select("VSC_OBSERVATION in ('D')").Count
                strContent.AppendLine("     <div class='SummaryMain '>                                        ")
                strContent.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp DisPnts'>" & OBPnts & "</div>")
                strContent.AppendLine("         <div class='SummaryNote smryGrp DisPnts'>Discharged Patients</div>           ")
                strContent.AppendLine("     </div> ")
                ' Select() with no filter returns every row, so the total equals the full fetched
                ' list, including rows shown in neither table.
                OBPnts = OutPatientList.Select().Count
                strContent.AppendLine("     <div class='SummaryMain' id='TotalP'>                                        ")
                strContent.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & OBPnts & "</div>")
                strContent.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Patients</b></div>  ")
                strContent.AppendLine("     </div>")
            Else
                Dim SumValue As Integer
                ' Other pages count V, A, P and B as waiting and S, C and O as consulted. These
                ' counts do not follow the table filters: for example, an S row is listed in the
                ' waiting table but counted as consulted, and R or Q rows are in neither count.
                SumValue = OutPatientList.Select("VSC_STATUS in ('V','A','P','B')").Count
                strContent.AppendLine("     <div class='SummaryMain '>                                        ")
                strContent.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp PendingPnts'>" & SumValue & "</div>")
                strContent.AppendLine("         <div class='SummaryNote smryGrp PendingPnts'>Waiting Out-Patients</div>           ")
                strContent.AppendLine("     </div> ")
                SumValue = OutPatientList.Select("VSC_STATUS in ('S','C','O')").Count
                strContent.AppendLine("     <div class='SummaryMain  '>                                        ")
                strContent.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp VistedPnts'>" & SumValue & "</div>")
                strContent.AppendLine("         <div class='SummaryNote smryGrp VistedPnts'>Consulted Out-Patients</div>              ")
                strContent.AppendLine("     </div>")
                ' New Patients counts every row whose VSC_FIRST is not R, regardless of status.
                SumValue = OutPatientList.Select("VSC_FIRST not in ('R')").Count
                strContent.AppendLine("     <div class='SummaryMain  '>                                        ")
                strContent.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp NewPnts'>" & SumValue & "</div> ")
                strContent.AppendLine("         <div class='SummaryNote smryGrp NewPnts'>New Patients</div>                  ")
                strContent.AppendLine("     </div>")
                SumValue = OutPatientList.Select().Count
                strContent.AppendLine("     <div class='SummaryMain' id='TotalP'>                                        ")
                strContent.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SumValue & "</div>")
                strContent.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Out-Patients</b></div>  ")
                strContent.AppendLine("     </div>")
            End If
            strContent.AppendLine(" </div> ")
            ' The whole markup is written to the response in one call. Nothing reaches the client
            ' if any earlier step threw.
            Response.Write(strContent.ToString)

        Catch ex As Exception
            ' Failures are logged with the method name, exception message and request URL, then
            ' swallowed, so the Ajax caller receives no dashboard markup from this method.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , " & "Exception: " & ex.Message & " " & "Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
