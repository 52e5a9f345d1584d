' Builds the in-patient dashboard for a doctor as one HTML fragment and writes it straight to the
' response. The patient rows come from one of two queries, chosen by the request: the
' reference-patient list or the EMR in-patient list. Both are narrowed by the nursing station code
' from the request and the discharge-hours value from hospital settings. Each row is rendered as a
' table row with HTML-encoded values, status icons and data- attributes. Hospital settings decide
' which optional columns appear. Afterwards a summary panel counts the same rows by status, and
' any exception is logged instead of being rendered.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.Security.Domain
Imports System.Web


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR"

    'Function used to create IP List for Incheck
    Private Sub EMR_GetIp_List(ByVal DoCode As String, Optional ByVal SFilter As String = "")
        ' Counts rendered rows so each row gets a sequential Sl# and index id, and so the
        ' empty-list message can be shown when nothing was rendered.
        Dim i As Integer = 0
        Dim Datefx As New GenFunction
        Dim objInpat As New InPatientBLL
        Dim objRef As New ReferenceBLL
        Dim ButtonString As String = ""
        Dim StrOutPat As String
        Dim StrImg As String = ""
        Dim Age As String
        Dim ObjAppt As New AppointmentBLL
        Dim dtInpatPending, dtInpatCompleted As New DataTable
        Dim Ipstr As New StringBuilder
        Dim objset As New SettingsBLL
        Dim ipSett As New HospitalSettingsDto
        Dim objInv As New InvestigationBLL
        Dim objds As New DoctorSettingsDto
        Dim objDoc As New DoctorBLL
        Dim objPhyioBLL As New PhysiotherapyBLL
        Dim drInpat As DataRow


        Try
            ' Loads the settings of the doctor held in session, separately from the DoCode
            ' argument used for the patient queries.
            objds = objset.GetDoctorSettings(Session("DoCode"))
            Dim dtout = Date.Today
            Dim FromDate As DateTime
            ' Builds today's date at the last second of the day, e.g. "05/03/2024 23:59:59" in
            ' fixed dd/MM/yyyy form, so parsing does not depend on the server culture; the result
            ' goes into FromDate for the in-patient query.
            Dim TodStr As String = dtout.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " 23:59:59"
            Datefx.ConvertToDate(TodStr, FromDate, "dd/MM/yyyy HH:mm:ss")

            ' Hospital settings drive the discharge-hours argument, the optional Nursing Station
            ' and Admit Date columns, the age format and the photo base path.
            ipSett = objset.GetHospitalSettings()
            Dim refSearch As String = ""

            ' Request.Item searches query string, form, cookies and server variables; Len of a
            ' missing item is 0, so the ref search text stays empty unless supplied.
            If Len(Request.Item("ref")) > 0 Then
                refSearch = Request.Item("ref")
            End If

            ' Any non-empty RefList value switches to the reference-patient query; otherwise the
            ' normal EMR in-patient list is fetched with today's end-of-day date and the ref
            ' search text.
            If Len(Request.Item("RefList")) > 0 Then
                Dim objRefList As New ReferenceBLL
                dtInpatPending = objRefList.GetReferencePatient(DoCode, Request.Item("nscode"), ipSett.DichargeHours, "N")
            Else
                dtInpatPending = objInpat.GetEMRInPatientList(DoCode, FromDate, Request.Item("nscode"), refSearch, ipSett.DichargeHours, "")
            End If

            Ipstr.AppendLine("<div id='DivDashBoardIP' class='LGShadow'>")
            Ipstr.AppendLine("   <h1>In-Patients </h1>")
            Ipstr.AppendLine("   " & vbTab & "<div id='DivInPatListPending'>")
            Ipstr.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList'>")
            Ipstr.AppendLine("    <thead>")
            Ipstr.AppendLine("      <tr>")

            Ipstr.AppendLine("        <th align='center'>Sl#</th>")
            Ipstr.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
            Ipstr.AppendLine("        <th style='text-align: left;'>Patient Name </th>")
            Ipstr.AppendLine("        <th style='text-align: left;'>Age/Gender</th>")

            ' Header columns must stay in step with the per-row cells below; the Nursing Station
            ' column appears only when the setting is "Y", and the eighth column is either Admit
            ' Date or Nationality.
            If ipSett.ShowNSIplist = "Y" Then
                Ipstr.AppendLine("        <th style='text-align: left;'>Nursing Station</th>")
            End If
            Ipstr.AppendLine("        <th style='text-align: left;'>Bed</th>")
            Ipstr.AppendLine("        <th style='text-align: left;'>Diagnosis</th>")
            If ipSett.ShowAdmitDateInList = "Y" Then
                Ipstr.AppendLine("        <th style='text-align: left;'>Admit Date</th>")
            Else
                Ipstr.AppendLine("        <th style='text-align: left;'>Nationality</th>")
            End If
            Ipstr.AppendLine("        <th>Info</th>")
            Ipstr.AppendLine("        <th style='text-align: left;'>Doctor</th>")
            Ipstr.AppendLine("        <th style='text-align: left;'>Status</th>")
            Ipstr.AppendLine("        <th>&nbsp;</th>")
            Ipstr.AppendLine("        <th style='display:none;'>&nbsp;</th>")
            Ipstr.AppendLine("      </tr>")
            Ipstr.AppendLine("     </thead>")
            Ipstr.AppendLine("     <tbody>")
            i = 0
            For Each drInpat In dtInpatPending.Rows
                Dim bIsFlaged As Boolean = False
                i = i + 1
                ''  SL#
                Ipstr.AppendLine("<tr>")
                ' The index id lets each row's serial cell be addressed individually in the page.
                Ipstr.AppendLine("<td  id='tdindxid_" + i.ToString + "'>" + i.ToString + "</td>")
                ''  PT_NO
                Ipstr.AppendLine("<td>" & HttpUtility.HtmlEncode(drInpat("PT_NO").ToString) & "</td>")
                ''  Patient Name

                Ipstr.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis; max-width:190px;' class='PInfoTd' valign='middle'>")
                ' A missing photo falls back to a placeholder image; otherwise the encoded file
                ' name is appended to the configured web image path under PatientPhoto.
                If IsDBNull(drInpat("PATIENTPHOTO")) Then
                    Ipstr.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    Ipstr.AppendLine("<img src='" + ipSett.WebImagePath + "/PatientPhoto/" & HttpUtility.HtmlEncode(drInpat("PATIENTPHOTO").ToString) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If

                ' Dots are stripped from the salutation alias before ". " is appended, so "Mr."
                ' and "Mr" both render as "Mr. Name".
                Ipstr.AppendLine("<span class='spnPatientName'>" + HttpUtility.HtmlEncode(drInpat("sac_alias").ToString.Replace(".", "")) + ". " & HttpUtility.HtmlEncode(drInpat("PTNAME").ToString) & "</span></td>")

                ' StrImg collects the Info-column icons for this row and is reset each iteration
                ' so icons never carry over between patients.
                StrImg = ""
                If Not IsDBNull(drInpat("pttype")) Then
                    If drInpat("pttype") = "VI" Then
                        StrImg = StrImg & "<img src='../Img/vip.png' title='VIP patient'/>"
                    ElseIf drInpat("pttype") = "VV" Then
                        StrImg = StrImg & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                    End If
                End If

                ' An insurance serial takes precedence over a scheme code; only one of the two
                ' icons is added, and both use SchemeName for the tooltip.
                If Not IsDBNull(drInpat("INS_SLNO")) Then
                    StrImg = StrImg & "<img src='../Img/umbrella.png' title='Insured : " + HttpUtility.HtmlEncode(drInpat("SchemeName").ToString) + "'/>"
                ElseIf Not IsDBNull(drInpat("SC_CODE")) Then
                    StrImg = StrImg & "<img src='../Img/scheme.png' title='Scheme : " + HttpUtility.HtmlEncode(drInpat("SchemeName").ToString) + "'>"
                End If

                ' Operation status is trimmed before comparison, so padded values such as "PREOP
                ' " still match; any other value adds no badge.
                If Not IsDBNull(drInpat("OprStatus")) Then
                    If drInpat("OprStatus").ToString.Trim = "PREOP" Then
                        StrImg = StrImg & "<span class='ClsPreop' title='Pre-OP'>PR</span>"
                    End If
                    If drInpat("OprStatus").ToString.Trim = "POSTOP" Then
                        StrImg = StrImg & "<span class='ClsPostop' title='Post-OP'>PO</span>"
                    End If
                End If

                If drInpat("IPC_DICREQSTATUS") = "Y" Then
                    StrImg = StrImg & "<img id='imgDischargeRequest' class='clsDiscReq' data-ptno='" & HttpUtility.HtmlEncode(drInpat("pt_no").ToString) & "' data-ipno='" & HttpUtility.HtmlEncode(drInpat("ip_no").ToString) & "'  title='Discharge requested' src='../img/DisReq.png' alt='alert img' />"
                End If

                If drInpat("PTC_SCANNED") = "Y" Then
                    StrImg = StrImg & "<img id='imgScannedFiles'   title='Attached File' src='../img/Attach.png' alt='' style='margin-left: 1px;'/>"
                End If

                ' Discharge summary status "A" shows the approved icon and "P" the prepared icon;
                ' any other value shows neither.
                If drInpat("Dissumstatus") = "A" Then
                    StrImg = StrImg & "<img id='imgDSstatus'   title='Discharge Summary Approved' src='../img/Approved.png' alt=''  />"
                ElseIf drInpat("Dissumstatus") = "P" Then
                    StrImg = StrImg & "<img id='imgDSstatus'   title='Discharge Summary Prepared' src='../img/ExamSummary.png' alt=''  />"
                End If

                ButtonString = StrImg
                Age = ""

                ' When the setting is "Y" only the first non-zero unit is shown, otherwise every
                ' non-zero unit; e.g. 2 years, 3 months, 0 days gives "2Y " in the first mode and
                ' "2Y 3M " in the second. Null or zero parts are skipped.
                If ipSett.HideDrHomePageData = "Y" Then
                    If Not IsDBNull(drInpat("PTN_YEARAGE")) AndAlso drInpat("PTN_YEARAGE") > 0 Then
                        Age = "<span style='color:orangered;'>" & drInpat("PTN_YEARAGE") & "</span>" & "Y "
                    End If
                    If Age = "" AndAlso Not IsDBNull(drInpat("PTN_MONTHAGE")) AndAlso drInpat("PTN_MONTHAGE") > 0 Then
                        Age = Age + "<span style='color:orangered;'>" & drInpat("PTN_MONTHAGE") & "</span>" & "M "
                    End If
                    If Age = "" AndAlso Not IsDBNull(drInpat("PTN_DAYAGE")) AndAlso drInpat("PTN_DAYAGE") > 0 Then
                        Age = Age + "<span style='color:orangered;'>" & drInpat("PTN_DAYAGE") & "</span>" & "D"
                    End If
                Else
                    If Not IsDBNull(drInpat("PTN_YEARAGE")) AndAlso drInpat("PTN_YEARAGE") > 0 Then
                        Age = "<span style='color:orangered;'>" & drInpat("PTN_YEARAGE") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(drInpat("PTN_MONTHAGE")) AndAlso drInpat("PTN_MONTHAGE") > 0 Then
                        Age = Age + "<span style='color:orangered;'>" & drInpat("PTN_MONTHAGE") & "</span>" & "M "
                    End If
                    If Not IsDBNull(drInpat("PTN_DAYAGE")) AndAlso drInpat("PTN_DAYAGE") > 0 Then
                        Age = Age + "<span style='color:orangered;'>" & drInpat("PTN_DAYAGE") & "</span>" & "D"
                    End If
                End If

                Ipstr.AppendLine("<td>" + Age + " / " + GetGender(drInpat("PTC_SEX")) + "</td>")

                If ipSett.ShowNSIplist = "Y" Then
                    ' The nursing station name is converted to proper case before encoding, e.g.
                    ' "WARD A" becomes "Ward A".
                    Ipstr.AppendLine("<td>" + HttpUtility.HtmlEncode(StrConv(drInpat("Nurstation"), VbStrConv.ProperCase)) + "</td>")
                End If
                Ipstr.AppendLine("<td>" & HttpUtility.HtmlEncode(drInpat("BDC_NO").ToString) & "</td>")

                'Diagnosis
                StrOutPat = ""
                ' Primary and other diagnosis are joined with a space; when only the other
                ' diagnosis exists the text starts with a space. The same text is used as tooltip
                ' and cell content.
                If Not IsDBNull(drInpat("DIAGNOSIS")) Then
                    StrOutPat = drInpat("DIAGNOSIS")
                End If

                If Not IsDBNull(drInpat("OTHDIAGNOSIS")) Then
                    StrOutPat = StrOutPat + " " & drInpat("OTHDIAGNOSIS")
                End If
                Ipstr.AppendLine("<td class='tdIpDiagnosis' title='" + HttpUtility.HtmlEncode(StrOutPat) + "'>" + HttpUtility.HtmlEncode(StrOutPat) + "</td>")

                ' This cell mirrors the header choice: admit date as dd/MM/yyyy, or nationality,
                ' with an empty cell when the value is null.
                If ipSett.ShowAdmitDateInList = "Y" Then
                    If Not IsDBNull(drInpat("IPD_DATE")) Then
                        Ipstr.AppendLine("<td>" + Datefx.GetDateString(drInpat("IPD_DATE"), "dd/MM/yyyy") + "</td>")
                    Else
                        Ipstr.AppendLine("<td></td>")
                    End If
                Else
                    If Not IsDBNull(drInpat("PTC_NATIONALITY")) Then
                        Ipstr.AppendLine("<td>" & HttpUtility.HtmlEncode(drInpat("PTC_NATIONALITY").ToString) & "</td>")
                    Else
                        Ipstr.AppendLine("<td></td>")
                    End If
                End If


                ' StrOutPat is reused here to build the data- attribute string for the hidden
                ' record link, carrying visit, patient and doctor identifiers.
                StrOutPat = "data-visitno='" & HttpUtility.HtmlEncode(drInpat("IP_NO").ToString) & "' "
                StrOutPat = StrOutPat & "data-ptno='" & HttpUtility.HtmlEncode(drInpat("PT_NO").ToString) & "' "
                StrOutPat = StrOutPat & "data-docode='" & HttpUtility.HtmlEncode(drInpat("DoCode").ToString) & "' "

                'Insurance details
                If Not IsDBNull(drInpat("INS_SLNO")) Then
                    ' As with the icons, insurance serial wins over scheme code, so at most one of
                    ' data-InsSlno or data-ScCode is emitted.
                    StrOutPat = StrOutPat & "data-InsSlno='" & HttpUtility.HtmlEncode(drInpat("INS_SLNO").ToString) & "' "
                ElseIf Not IsDBNull(drInpat("SC_CODE")) Then
                    StrOutPat = StrOutPat & "data-ScCode='" & HttpUtility.HtmlEncode(drInpat("SC_CODE").ToString) & "' "
                End If
                ' Admit date, reference serial and transfer serial are always emitted, as empty
                ' strings when null, so each row has these attributes.
                If Not IsDBNull(drInpat("IPD_DATE")) Then
                    StrOutPat = StrOutPat & "data-Admitdate='" & Datefx.GetDateString(drInpat("IPD_DATE"), "dd/MM/yyyy") & "' "
                Else
                    StrOutPat = StrOutPat & "data-Admitdate='' "
                End If
                ' Reference details
                If Not IsDBNull(drInpat("CV_SLNO")) Then
                    StrOutPat = StrOutPat & "data-CvSlno='" & HttpUtility.HtmlEncode(drInpat("CV_SLNO").ToString) & "' "
                Else
                    StrOutPat = StrOutPat & "data-CvSlno='' "
                End If
                If Not IsDBNull(drInpat("TR_SLNO")) Then
                    StrOutPat = StrOutPat & "data-TrSlno='" & HttpUtility.HtmlEncode(drInpat("TR_SLNO").ToString) & "' "
                Else
                    StrOutPat = StrOutPat & "data-TrSlno='' "
                End If

                Dim InfectStatus As String = ""
                'InfectStatus
                If Not IsDBNull(drInpat("InfectStatus")) Then
                    Dim PTnumb As String = ""

                    If Not IsDBNull(drInpat("PT_NO")) Then
                        PTnumb = HttpUtility.HtmlEncode(drInpat("PT_NO").ToString)
                    End If
                    If drInpat("InfectStatus") = "VL" Then
                        InfectStatus = "<img  data-infdisptno='" & PTnumb & "' id='imgalert' class='Vulnerable InfectionFlag'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                    End If
                    If drInpat("InfectStatus") = "CN" Then
                        InfectStatus = "<img  data-infdisptno='" & PTnumb & "' id='imgalert' class='InfectionFlag Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                    End If
                Else
                    InfectStatus = InfectStatus + "<img src='../Img/NoImage16.png'/>"
                End If

                ' The Info cell combines the collected status icons with the infection flag.
                Ipstr.AppendLine("<td>" + ButtonString + InfectStatus + "</td>")

                ' Doctor name is proper-cased and prefixed with "Dr."; a null name gives an empty
                ' cell.
                If Not IsDBNull(drInpat("Doc_Name")) Then
                    Ipstr.AppendLine("<td>" + "Dr. " + HttpUtility.HtmlEncode(StrConv(drInpat("Doc_Name"), VbStrConv.ProperCase)) + "</td>")
                Else
                    Ipstr.AppendLine("<td></td>")
                End If


                'Status
                If Not IsDBNull(drInpat("TR_SLNO")) Then
                    'transfered patient
                    Ipstr.AppendLine("<td><div class='RowLegend divPatTransfered' style='background-color: RGB(255, 228, 225);' >Transferred</Div></td>")
                ElseIf Not IsDBNull(drInpat("CV_SLNO")) Then
                    If drInpat("cvc_close") = "Y" Then
                        Ipstr.AppendLine("<td><div class='RowLegend divPatClosed' style='background-color: RGB(223, 255, 223);' >Completed</Div></td>")
                    Else
                        Ipstr.AppendLine("<td><div class='RowLegend divPatRefered' style='background-color: RGB(223, 255, 223);' >Reference</Div></td>")
                    End If
                ElseIf Not IsDBNull(drInpat("ipc_status")) Then
                    Ipstr.AppendLine("<td><div class='divPatDischarged'>Discharged</Div></td>")
                Else
                    Ipstr.AppendLine("<td><div class='divPatAdmitted'>Admitted</Div></td>")
                End If

                'Rounds
                If drInpat("RoundsCnt") > 0 Then
                    Ipstr.AppendLine("<td title='Todays Rounds'>(" & drInpat("RoundsCnt") & ")</td>")
                Else
                    Ipstr.AppendLine("<td></td>")
                End If


                ' The hidden last cell carries the patient record link and its data- attributes;
                ' StrOutPat is cleared afterwards so the next row starts fresh.
                Ipstr.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " + StrOutPat + " title='View Patient Record'></td>")
                StrOutPat = ""

                Ipstr.AppendLine("</tr>")
            Next

            Ipstr.AppendLine("        </tbody>")


            ' When no rows were rendered, a single message row is added; its colspan of 13 matches
            ' the widest header, which has 13 columns when the Nursing Station column is shown.
            If i = 0 Then
                Ipstr.AppendLine("<tr>")
                Ipstr.AppendLine("<td colspan='13' style='text-align:center'>No admission found</td>")
                Ipstr.AppendLine("</tr>")
            End If

            Ipstr.AppendLine("</table>")
            Ipstr.AppendLine("    </div>")

            Dim CareNote As String = ""

            'Summary 

            Ipstr.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
            Ipstr.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>     ")
            Ipstr.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;cursor:pointer;' '>Summary Information</h1>             ")
            Ipstr.AppendLine("      <!-- Summary Values and Notes -->                               ")
            Ipstr.AppendLine("     <div class='SummaryMain'>                                        ")

            ' Summary counts use DataTable.Select filters on the same columns as the row status:
            ' admitted means none of transfer, reference or discharge is set, and discharged
            ' excludes transfer and reference.
            Dim RecCount As Integer = dtInpatPending.Select("TR_SLNO is null and CV_SLNO is null and ipc_status is null").Count
            Ipstr.AppendLine("     " & vbTab & "<div class='SummaryCount ClassAdmitCount'>" & RecCount & "</div>")
            Ipstr.AppendLine("         <div class='SummaryNote ClassAdmitCount'>Admitted Patients</div>          ")

            ' Transferred and reference counts each test only their own column, so a row with both
            ' serials set is counted in both totals, while its status cell shows Transferred.
            RecCount = dtInpatPending.Select("TR_SLNO is not null ").Count
            Ipstr.AppendLine("     " & vbTab & "<div class='SummaryCount ClassTransferCount'>" & RecCount & "</div>")
            Ipstr.AppendLine("         <div class='SummaryNote ClassTransferCount'>Transferred Patients</div>          ")

            RecCount = dtInpatPending.Select("CV_SLNO is not null").Count
            Ipstr.AppendLine("     " & vbTab & "<div class='SummaryCount ClassReferenceCount'>" & RecCount & "</div>")
            Ipstr.AppendLine("         <div class='SummaryNote ClassReferenceCount'>Reference Patients</div>          ")

            RecCount = dtInpatPending.Select("ipc_status is not null and CV_SLNO is null and TR_SLNO is null").Count
            Ipstr.AppendLine("     " & vbTab & "<div class='SummaryCount ClassDischargeCount'>" & RecCount & "</div>")
            Ipstr.AppendLine("         <div class='SummaryNote ClassDischargeCount'>Discharged Patients</div>          ")

            Ipstr.AppendLine("     </div>")
            Ipstr.AppendLine("  <div id='DivRefPatient' style='z-index: 1;left: 0%;bottom:0;width:95% ; display: none; background-color:white;'>")
            ' The reference/transferred checkbox is pre-checked only when the ref request value is
            ' exactly "REF"; its container starts hidden.
            If Request.Item("ref") = "REF" Then
                Ipstr.AppendLine(" <input type='checkbox' id='chkRefPatient' checked='ckecked' />")
            Else
                Ipstr.AppendLine("<input type='checkbox' id='chkRefPatient' />")
            End If
            Ipstr.AppendLine("<label for='chkRefPatient' style='cursor: pointer;'>")
            Ipstr.AppendLine("Show Reference/Transferred patient</label></div>")
            Ipstr.AppendLine("     </div>")
            Ipstr.AppendLine(" </div> ")
            ' Output is written only after the whole fragment is built, so a failure part-way
            ' through sends no partial HTML.
            Response.Write(Ipstr.ToString())


        Catch ex As Exception
            ' Failures are logged with the method name, message and raw request URL, and nothing
            ' is written to the response.
            Datefx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
