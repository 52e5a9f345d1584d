' Builds a doctor's in-patient dashboard as one HTML fragment and writes it straight to the
' response. MRD_GetIp_List first loads hospital settings, which set the discharge-hours argument
' of the list query and decide whether the nursing-station column and the condensed age format
' appear. It then fetches in-patient rows up to the end of today. Each row becomes a table row
' with a serial number, icons, a status badge, a rounds count and a hidden link cell whose data-
' attributes carry the visit keys for client script. Any exception is logged, not rethrown, so a
' failed call writes no markup at all.
#Region "Imports"
Imports System.Data
Imports System.Web.Services
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports SautinSoft
Imports System.Web.UI

#End Region

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "In patient"

    ''' <summary>
    ''' The header and the row loop both test ObjHosp.ShowNSIplist to decide the nursing-station
    ''' column, so header cells and row cells line up only while those two tests stay the same.
    ''' </summary>
    Private Sub MRD_GetIp_List(ByVal DoCode As String, Optional ByVal SFilter As String = "")
        Dim OBJINP As New InPatientBLL
        Dim ObjGen As New GenFunction
        Dim ObjSettings As New SettingsBLL
        Dim objAppBll As New AppointmentBLL
        Dim dt As New DataTable
        Dim dtimgs As New DataTable
        Dim strHtml As New StringBuilder
        Dim lstrPatTVNo As Integer = 0
        Dim lstrPatDetail As String = ""
        Dim strDate As String
        Dim lstrDob As String
        Dim ObjHosp As New HospitalSettingsDto
        Dim strPatIcon As String = ""
        Dim objRefBLL As New ReferenceBLL
        Dim objInvBLL As New InvestigationBLL
        Dim ObjDrBll As New DoctorBLL
        Dim objPhyBLL As New PhysiotherapyBLL
        Dim ObjDrSetting As New DoctorSettingsDto
        Dim ckpivc As Boolean
        Dim dtToDate As Date
        Try
            ' Doctor settings are read for the code held in the session, not for the DoCode
            ' argument.
            ObjDrSetting = ObjSettings.GetDoctorSettings(Session("DoCode"))
            Dim dateToday As Date = DateTime.Today
            ' The cutoff is the last second of today. Building it with the invariant culture keeps
            ' the "dd/MM/yyyy" text in a fixed form on any server culture, so admissions from any
            ' time today fall before the cutoff.
            strDate = dateToday.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & " 23:59:59"
            ' The string is parsed back with a pattern that matches how it was built, which gives
            ' the DateTime passed to the list query.
            ObjGen.ConvertToDate(strDate, dtToDate, "dd/MM/yyyy HH:mm:ss")
            ObjHosp = ObjSettings.GetHospitalSettings()
            ' The list query is filtered by DoCode, the cutoff, "REF" and the hospital's discharge
            ' hours. It must return every column read below, including PT_NO, IP_NO, TR_SLNO,
            ' CV_SLNO, cvc_close, ipc_status and RoundsCnt, or the indexer throws and the whole
            ' list ends in the log.
            dt = OBJINP.GetEMRInPatientList(DoCode, dtToDate, "", "REF", ObjHosp.DichargeHours, "")
            strHtml.AppendLine("<div id='DivDashBoardIP' style='width: 99%; ' class='LGShadow'>")
            strHtml.AppendLine("   <h1>In-Patients </h1>")
            strHtml.AppendLine("   	<div id='DivInPatListPending' style='width: auto;'>")
            strHtml.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList'>")
            strHtml.AppendLine("    <thead>")
            strHtml.AppendLine("      <tr>")
            strHtml.AppendLine("        <th align='center'>Sl#</th>")
            strHtml.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
            strHtml.AppendLine("        <th style='text-align: left;'>Patient Name </th>")
            strHtml.AppendLine("        <th style='text-align: left;'>Age/Gender</th>")
            If ObjHosp.ShowNSIplist = "Y" Then
                strHtml.AppendLine("        <th style='text-align: left;'>Nursing Station</th>")
            End If
            strHtml.AppendLine("        <th style='text-align: left;'>Bed</th>")
            strHtml.AppendLine("        <th style='text-align: left;'>Diagnosis</th>")
            strHtml.AppendLine("        <th style='text-align: left;'>Nationality</th>")
            strHtml.AppendLine("        <th>Info</th>")
            strHtml.AppendLine("        <th style='text-align: left;'>Doctor</th>")
            strHtml.AppendLine("        <th style='text-align: left;'>Status</th>")
            strHtml.AppendLine("        <th>&nbsp;</th>")
            strHtml.AppendLine("        <th style='display:none;'>&nbsp;</th>")
            strHtml.AppendLine("      </tr>")
            strHtml.AppendLine("     </thead>")
            strHtml.AppendLine("     <tbody>")
            ' This counter is both the 1-based serial and the id suffix. If it is still zero after
            ' the loop, the "No Admission Found" row is added.
            lstrPatTVNo = 0
            For Each drPat As DataRow In dt.Rows
                ckpivc = False
                lstrPatTVNo = lstrPatTVNo + 1
                strHtml.AppendLine("<tr>")
                strHtml.AppendLine("<td  id='tdindxid_" & lstrPatTVNo & "'>" & lstrPatTVNo & "</td>")
                strHtml.AppendLine("<td>" & Server.HtmlEncode(drPat("PT_NO").ToString) & "</td>")
                strHtml.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis; max-width:190px;' class='PInfoTd' valign='middle'>")
                ' A DBNull photo gets a placeholder image. Otherwise the encoded file name is
                ' placed under WebImagePath/PatientPhoto.
                If (IsDBNull(drPat("PATIENTPHOTO"))) Then
                    strHtml.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    strHtml.AppendLine("<img src='" & ObjHosp.WebImagePath & "/PatientPhoto/" & Server.HtmlEncode(drPat("PATIENTPHOTO").ToString) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If
                ' Dots are removed from the alias before ". " is added, so "Mr." and "Mr" both
                ' come out as "Mr. " ahead of the encoded name.
                strHtml.AppendLine(Server.HtmlEncode(drPat("sac_alias").ToString.Replace(".", "")) & ". " & Server.HtmlEncode(drPat("PTNAME").ToString) & "</td>")
                ' lstrPatDetail is reused as a scratch buffer three times in each row: Info icons,
                ' then diagnosis text, then the data- attributes.
                lstrPatDetail = ""
                If Not IsDBNull(drPat("pttype")) Then
                    ' Only the pttype values "VI" and "VV" get a badge; any other value adds
                    ' nothing.
                    If drPat("pttype") = "VI" Then
                        lstrPatDetail = lstrPatDetail & "<img src='../Img/vip.png' title='VIP patient'/>"
                    ElseIf drPat("pttype") = "VV" Then
                        lstrPatDetail = lstrPatDetail & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                    End If
                End If
                ' Insurance takes precedence over scheme. A row with both INS_SLNO and SC_CODE
                ' shows only the umbrella, and the same rule later picks data-InsSlno over
                ' data-ScCode.
                If Not IsDBNull(drPat("INS_SLNO")) Then
                    lstrPatDetail = lstrPatDetail & "<img src='../Img/umbrella.png' title='Insured'/>"
                ElseIf Not IsDBNull(drPat("SC_CODE")) Then
                    lstrPatDetail = lstrPatDetail & "<img src='../Img/scheme.png' title='Scheme'>"
                End If

                ' The value is trimmed before comparing, so padded text still matches "PREOP" or
                ' "POSTOP". Any other value adds no marker.
                If Not IsDBNull(drPat("OprStatus")) Then
                    If drPat("OprStatus").ToString.Trim = "PREOP" Then
                        lstrPatDetail = lstrPatDetail & "<span class='ClsPreop' title='Pre-OP'>PR</span>"
                    End If
                    If drPat("OprStatus").ToString.Trim = "POSTOP" Then
                        lstrPatDetail = lstrPatDetail & "<span class='ClsPostop' title='Post-OP'>PO</span>"
                    End If
                End If
                ' The icons are kept here because lstrPatDetail is overwritten by the diagnosis
                ' text before the Info cell is written.
                strPatIcon = lstrPatDetail
                lstrDob = ""
                ' When HideDrHomePageData is "Y", only the largest nonzero unit is shown: 3 years
                ' 2 months gives "3Y", and 0 years 4 months 10 days gives "4M". Otherwise every
                ' nonzero unit is joined, giving "3Y 2M". An age of all zeros or nulls leaves only
                ' " / " and the gender.
                If ObjHosp.HideDrHomePageData = "Y" Then
                    If Not IsDBNull(drPat("PTN_YEARAGE")) AndAlso (drPat("PTN_YEARAGE") > 0) Then
                        lstrDob = "<span style='color:orangered;'>" & drPat("PTN_YEARAGE") & "</span>" & "Y "
                    End If
                    If lstrDob = "" Then
                        If Not IsDBNull(drPat("PTN_MONTHAGE")) AndAlso (drPat("PTN_MONTHAGE") > 0) Then
                            lstrDob = lstrDob & "<span style='color:orangered;'>" & drPat("PTN_MONTHAGE") & "</span>" & "M "
                        End If
                    End If
                    If lstrDob = "" Then
                        If Not IsDBNull(drPat("PTN_DAYAGE")) AndAlso (drPat("PTN_DAYAGE") > 0) Then
                            lstrDob = lstrDob & "<span style='color:orangered;'>" & drPat("PTN_DAYAGE") & "</span>" & "D"
                        End If
                    End If
                Else
                    If Not IsDBNull(drPat("PTN_YEARAGE")) AndAlso (drPat("PTN_YEARAGE") > 0) Then
                        lstrDob = "<span style='color:orangered;'>" & drPat("PTN_YEARAGE") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(drPat("PTN_MONTHAGE")) AndAlso (drPat("PTN_MONTHAGE") > 0) Then
                        lstrDob = lstrDob & "<span style='color:orangered;'>" & drPat("PTN_MONTHAGE") & "</span>" & "M "
                    End If
                    If Not IsDBNull(drPat("PTN_DAYAGE")) AndAlso (drPat("PTN_DAYAGE") > 0) Then
                        lstrDob = lstrDob & "<span style='color:orangered;'>" & drPat("PTN_DAYAGE") & "</span>" & "D"
                    End If
                End If
                strHtml.AppendLine("<td>" & lstrDob & " / " & GetGender(drPat("PTC_SEX")) & "</td>")
                If ObjHosp.ShowNSIplist = "Y" Then
                    ' This cell appears only when the matching header column was added. The
                    ' station name is proper-cased before encoding.
                    strHtml.AppendLine("<td>" & Server.HtmlEncode(StrConv(drPat("Nurstation").ToString, VbStrConv.ProperCase)) & "</td>")
                End If
                strHtml.AppendLine("<td>" & Server.HtmlEncode(drPat("BDC_NO").ToString) & "</td>")

                lstrPatDetail = ""
                If Not IsDBNull(drPat("DIAGNOSIS")) Then
                    lstrPatDetail = drPat("DIAGNOSIS")
                End If
                ' The two diagnosis fields are joined with a space. If only OTHDIAGNOSIS is
                ' present, the text begins with that space.
                If Not IsDBNull(drPat("OTHDIAGNOSIS")) Then
                    lstrPatDetail = lstrPatDetail & " " & drPat("OTHDIAGNOSIS")
                End If

                ' The text is encoded once and used as both the tooltip and the cell text.
                lstrPatDetail = Server.HtmlEncode(lstrPatDetail)
                strHtml.AppendLine("<td class='tdIpDiagnosis' title='" & lstrPatDetail & "'>" & lstrPatDetail & "</td>")

                If Not IsDBNull(drPat("PTC_NATIONALITY")) Then
                    strHtml.AppendLine("<td>" & Server.HtmlEncode(drPat("PTC_NATIONALITY").ToString) & "</td>")
                Else
                    strHtml.AppendLine("<td></td>")
                End If

                ' These attributes go onto the hidden PLink image at the end of the row, which
                ' client script uses to open the patient record.
                lstrPatDetail = "data-visitno='" & Server.HtmlEncode(drPat("IP_NO").ToString) & "' "
                lstrPatDetail = lstrPatDetail & "data-ptno='" & Server.HtmlEncode(drPat("PT_NO").ToString) & "' "
                lstrPatDetail = lstrPatDetail & "data-docode='" & Server.HtmlEncode(drPat("DoCode").ToString) & "' "
                If Not IsDBNull(drPat("INS_SLNO")) Then
                    lstrPatDetail = lstrPatDetail & "data-InsSlno='" & Server.HtmlEncode(drPat("INS_SLNO").ToString) & "' "
                ElseIf Not IsDBNull(drPat("SC_CODE")) Then
                    lstrPatDetail = lstrPatDetail & "data-ScCode='" & Server.HtmlEncode(drPat("SC_CODE").ToString) & "' "
                End If
                ' Admitdate, CvSlno and TrSlno are written as empty attributes when null, so each
                ' of them is present on every row.
                If Not IsDBNull(drPat("IPD_DATE")) Then
                    lstrPatDetail = lstrPatDetail & "data-Admitdate='" & ObjGen.GetDateString(drPat("IPD_DATE"), "dd/MM/yyyy") & "' "
                Else
                    lstrPatDetail = lstrPatDetail & "data-Admitdate='' "
                End If
                If Not IsDBNull(drPat("CV_SLNO")) Then
                    lstrPatDetail = lstrPatDetail & "data-CvSlno='" & Server.HtmlEncode(drPat("CV_SLNO").ToString) & "' "
                Else
                    lstrPatDetail = lstrPatDetail & "data-CvSlno='' "
                End If
                If Not IsDBNull(drPat("TR_SLNO")) Then
                    lstrPatDetail = lstrPatDetail & "data-TrSlno='" & Server.HtmlEncode(drPat("TR_SLNO").ToString) & "' "
                Else
                    lstrPatDetail = lstrPatDetail & "data-TrSlno='' "
                End If


                Dim lstralert As String
                Dim lstrVchnNo As String
                lstralert = ""
                ' A non-null InfectStatus of "VL" or "CN" shows the infection image; "CN" also
                ' adds the Contagious class. Other non-null values show nothing, and a null value
                ' shows a blank placeholder image.
                If Not IsDBNull(drPat("InfectStatus")) Then
                    lstrVchnNo = ""
                    If Not IsDBNull(drPat("PT_NO")) Then
                        lstrVchnNo = Server.HtmlEncode(drPat("PT_NO").ToString)
                    End If
                    If drPat("InfectStatus") = "VL" Then
                        lstralert = "<img  data-infdisptno='" & lstrVchnNo & "' id='imgalert' class='Vulnerable InfectionFlag'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                    End If
                    If drPat("InfectStatus") = "CN" Then
                        lstralert = "<img  data-infdisptno='" & lstrVchnNo & "' id='imgalert' class='InfectionFlag Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                    End If
                Else
                    lstralert = lstralert & "<img src='../Img/NoImage16.png'/>"
                End If
                strHtml.AppendLine("<td>" & strPatIcon & lstralert & "</td>")

                If Not IsDBNull(drPat("Doc_Name")) Then
                    strHtml.AppendLine("<td>Dr. " & Server.HtmlEncode(StrConv(drPat("Doc_Name"), VbStrConv.ProperCase)) & "</td>")
                Else
                    strHtml.AppendLine("<td></td>")
                End If

                ' Status precedence is: a transfer wins; then a reference, shown as Completed when
                ' cvc_close is "Y"; then Discharged when ipc_status is not null; otherwise
                ' Admitted.
                If Not IsDBNull(drPat("TR_SLNO")) Then
                    strHtml.AppendLine("<td><div class='RowLegend divPatTransfered' style='background-color: RGB(255, 228, 225);' >Transferred</Div></td>")
                ElseIf Not IsDBNull(drPat("CV_SLNO")) Then
                    If drPat("cvc_close") = "Y" Then
                        strHtml.AppendLine("<td><div class='RowLegend divPatClosed' style='background-color: RGB(223, 255, 223);' >Completed</Div></td>")
                    Else
                        strHtml.AppendLine("<td><div class='RowLegend divPatRefered' style='background-color: RGB(223, 255, 223);' >Reference</Div></td>")
                    End If
                ElseIf Not IsDBNull(drPat("ipc_status")) Then
                    strHtml.AppendLine("<td><div class='divPatDischarged'>Discharged</Div></td>")
                Else
                    strHtml.AppendLine("<td><div class='divPatAdmitted'>Admitted</Div></td>")
                End If

                ' A positive count is shown in brackets, so 2 rounds today gives "(2)". Zero
                ' leaves the cell empty.
                If (drPat("RoundsCnt") > 0) Then
                    strHtml.AppendLine("<td title='Todays Rounds'>(" & drPat("RoundsCnt") & ")</td>")
                Else
                    strHtml.AppendLine("<td></td>")
                End If

                strHtml.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " & lstrPatDetail & " title='View Patient Record'></td>")
                ' The buffer is cleared so the next row starts its icons from empty.
                lstrPatDetail = ""
                strHtml.AppendLine("</tr>")
            Next
            strHtml.AppendLine("        </tbody>")
            ' The empty-list message row spans 13 columns.
            If lstrPatTVNo = 0 Then
                strHtml.AppendLine("<tr>")
                strHtml.AppendLine("<td colspan='13' style='text-align:center'>No Admission Found</td>")
                strHtml.AppendLine("</tr>")
            End If
            strHtml.AppendLine("</table>")
            strHtml.AppendLine("    </div>")
            strHtml.AppendLine(" </div> ")
            ' The fragment is written in one call, only after every row has been built without
            ' error.
            Response.Write(strHtml.ToString)
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL. The exception is swallowed, so the caller gets an empty response body.
            ObjGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


#End Region

End Class
