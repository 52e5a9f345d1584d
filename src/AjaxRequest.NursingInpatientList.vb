' Builds the nurse-station in-patient list as an HTML fragment and writes it straight to the
' response, so client script can drop it into the page. Settings are gathered first: a discharge
' time window from config, the outlet's nurse parameters, an in-patient parameter flag and the
' hospital settings. The admissions table is then read, plus one table of surgery schedule rows
' that is filtered per patient in memory. Each admission becomes one table row with data
' attributes, a status badge, an optional check-out button and a strip of alert icons. Three
' summary counters are then taken from the same admissions table.
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Linq
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Takes the outlet code and an optional nurse-station code, and sends its markup through
    ''' Response.Write instead of returning it. If an exception occurs, nothing from this method is
    ''' written, because the buffer is only flushed at the very end.
    ''' </summary>
    Private Sub NS_GetInpatientList(ByVal OutletCode As String, Optional ByVal NSCode As String = "")
        Dim GF As New GenFunction
        Try
            Dim InPatient As New DataTable
            Dim oInPatientBLL As New InPatientBLL
            Dim oNSProcedureBLL As New NSProcedureBLL
            Dim sbStr As New StringBuilder
            Dim SettBLL As New SettingsBLL
            Dim hstngs As New HospitalSettingsDto
            Dim oInvestigationBLL As New InvestigationBLL
            ' Assigning Nothing leaves the Date at its default minimum value. It stays there
            ' unless the config setting below supplies a window.
            Dim dgtimelimit As Date = Nothing

            ' The window is applied only when the setting exists, is not blank and is not "0".
            ' Otherwise the list query gets the minimum date.
            If Not IsNothing(System.Configuration.ConfigurationManager.AppSettings("NSDischargePatientToDisplayInHrs")) AndAlso Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("NSDischargePatientToDisplayInHrs").Trim) AndAlso System.Configuration.ConfigurationManager.AppSettings("NSDischargePatientToDisplayInHrs").ToString.Trim <> "0" Then
                ' The hour count is turned negative by prefixing "-" to the setting text, which is
                ' then converted implicitly. For example, a setting of "24" becomes -24, giving a
                ' cutoff exactly one day before now.
                dgtimelimit = DateTime.Now().AddHours("-" & System.Configuration.ConfigurationManager.AppSettings("NSDischargePatientToDisplayInHrs"))
            End If


            Dim oNS As New NurseStationDto
            Dim oNSBLL As New NurseStationBLL
            ' The outlet's nurse parameters include DISCHARGEDPATIENTS. That flag is passed to the
            ' list query and also decides how the status and check-out cells are drawn.
            oNS = oNSBLL.GetNurseParam(OutletCode)


            Dim IPparamdisp As String = ""
            ' Only the value "Y" is tested later. When it is "Y", the check-out button also
            ' requires a positive Passissue value.
            IPparamdisp = oNSBLL.GetIpparamDet()
            Dim Resheduledt As New DataTable
            Dim Schedlst As New DataTable
            ' Both calls pass the same arguments except the station code. An empty NSCode sends an
            ' empty string in place of a station filter.
            If NSCode.Length > 0 Then
                InPatient = oInPatientBLL.GetInPatientList(OutletCode, NSCode, oNS.DISCHARGEDPATIENTS, dgtimelimit, False, "", "", "", False, "")
            Else
                InPatient = oInPatientBLL.GetInPatientList(OutletCode, "", oNS.DISCHARGEDPATIENTS, dgtimelimit, False, "", "", "", False, "")
            End If
            ' Hospital settings supply WebImagePath, which is the base folder for patient photo
            ' URLs.
            hstngs = SettBLL.GetHospitalSettings()

            sbStr.AppendLine(" <div id='DivDashBoard022' class='LGShadow'>")
            sbStr.AppendLine("    <h1>In-Patient List</h1>")
            sbStr.AppendLine(" <div id='DivAppList022' >")
            sbStr.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable dataTable' id='tblInPatient'>  ")
            sbStr.AppendLine("    <thead>")
            sbStr.AppendLine("      <tr> ")
            sbStr.AppendLine("        <th align='center'>Sl#</th>  ")
            sbStr.AppendLine("        <th>Date</th>")
            sbStr.AppendLine("        <th>Patient ID</th>")
            sbStr.AppendLine("        <th>Patient Name</th>  ")
            sbStr.AppendLine("        <th>Age/Gender</th>     ")
            sbStr.AppendLine("        <th>Room</th>        ")
            sbStr.AppendLine("        <th>Bed</th>        ")
            sbStr.AppendLine("        <th>Doctor</th> ")
            sbStr.AppendLine("        <th>Reason</th>        ")
            sbStr.AppendLine("        <th>Status</th>")
            sbStr.AppendLine("        <th></th>")
            sbStr.AppendLine("        <th style='width:1px'>Info </th>")
            sbStr.AppendLine("      </tr>                ")
            sbStr.AppendLine("     </thead>              ")
            sbStr.AppendLine("     <tbody>")
            ' i starts at zero, so the first row's serial number is 1.
            Dim PrgCnt As String = ""
            Dim DmStatus As String = ""
            Dim HeartBeat As String = ""
            Dim i As Integer
            Dim erowData As String
            ' Schedule rows are fetched once for the outlet and station, before the loop. The loop
            ' then filters them per admission with DataTable.Select instead of querying again for
            ' each patient.
            Schedlst = oNSBLL.GeNSSURReschedulelIst(OutletCode, NSCode)
            For Each dRow As DataRow In InPatient.Select()
                i += 1
                ' erowData is rebuilt for every row. It is used twice: on the row element and on
                ' the check-out button, so a click handler on either sees the same admission,
                ' patient, doctor, bed and room values.
                erowData = ""
                erowData += "data-ipno='" & HttpUtility.HtmlEncode(dRow("IP_NO")) & "'"
                erowData += "data-ptno='" & HttpUtility.HtmlEncode(dRow("PT_NO")) & "' "
                erowData += "data-docode='" & HttpUtility.HtmlEncode(dRow("do_Code")) & "' "
                ' Optional attributes are added only when the column is not DBNull, so client code
                ' must cope with them being absent.
                If Not IsDBNull(dRow("IPD_DATE")) Then
                    erowData += "data-admitdate='" & GF.GetDateString(dRow("IPD_DATE"), "dd/MM/yyyy") & "' "
                End If
                If Not IsDBNull(dRow("DMC_SLNO")) Then
                    erowData += "data-dmcslno='" & HttpUtility.HtmlEncode(dRow("DMC_SLNO")) & "' "
                End If
                If Not IsDBNull(dRow("IPC_CURSTATUS")) Then
                    erowData += "data-ipccurstatus='" & HttpUtility.HtmlEncode(dRow("IPC_CURSTATUS")) & "' "
                End If
                If Not IsDBNull(dRow("BD_CODE")) Then
                    erowData += "data-bdcode='" & HttpUtility.HtmlEncode(dRow("BD_CODE")) & "' "
                End If
                If Not IsDBNull(dRow("RT_CODE")) Then
                    erowData += "data-rtcode='" & HttpUtility.HtmlEncode(dRow("RT_CODE")) & "' "
                End If

                sbStr.AppendLine("<tr style='cursor:default' " & erowData & " >")
                sbStr.AppendLine("<td>" & i & "</td>")
                sbStr.AppendLine("<td>" & GF.GetDateString(dRow("IPD_DATE"), "dd/MM/yyyy") & "</td>")
                sbStr.AppendLine("<td>" & HttpUtility.HtmlEncode(dRow("PT_NO")) & "</td>")
                sbStr.AppendLine("<td style='font-weight:bold;vertical-align:middle;white-space: nowrap !important;' class='PInfoTd tdPntName' valign='middle'>")
                ' Rows without a photo get a placeholder image. Otherwise the photo name is
                ' appended to the hospital's web image path under PatientPhoto.
                If IsDBNull(dRow("PATIENTPHOTO")) Then
                    sbStr.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                Else
                    sbStr.AppendLine("<img src='" & hstngs.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(dRow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                End If
                sbStr.AppendLine("<span class='spnPatientName'>" & HttpUtility.HtmlEncode(dRow("PatientName")) & "</span></td>")
                Dim PtAge As String = ""
                ' Each age part is shown only when it is non-null and above zero. For example, 2
                ' years, 0 months and 5 days renders as "2Y 5D", and a row with all parts zero
                ' shows only the gender after the slash.
                If Not IsDBNull(dRow("PTN_YEARAGE")) AndAlso dRow("PTN_YEARAGE") > 0 Then
                    PtAge += "<span style='color:orangered;'>" & dRow("PTN_YEARAGE") & "</span>" & "Y "
                End If
                If Not IsDBNull(dRow("PTN_MONTHAGE")) AndAlso dRow("PTN_MONTHAGE") > 0 Then
                    PtAge += "<span style='color:orangered;'>" & dRow("PTN_MONTHAGE") & "</span>" & "M "
                End If
                If Not IsDBNull(dRow("PTN_DAYAGE")) AndAlso dRow("PTN_DAYAGE") > 0 Then
                    PtAge += "<span style='color:orangered;'>" & dRow("PTN_DAYAGE") & "</span>" & "D"
                End If
                ' GetGender maps the PTC_SEX value to the text shown after the slash.
                sbStr.AppendLine("<td>" & PtAge & " / " & GetGender(dRow("PTC_SEX")) & "</td>")
                sbStr.AppendLine("<td class='tdPntName' style='max-width: 100px;'>" & HttpUtility.HtmlEncode(dRow("RMC_DESC")) & "</td>")
                sbStr.AppendLine("<td>" & HttpUtility.HtmlEncode(dRow("BedNo")) & "</td>")
                sbStr.AppendLine("<td class='tdDoctor'>Dr. " & HttpUtility.HtmlEncode(dRow("DoctorName")) & "</td>")
                sbStr.AppendLine("<td class='tdReason'>" & HttpUtility.HtmlEncode(dRow("Reason")) & "</td>")
                ' Distinct status badges appear only when discharged patients are included.
                ' Otherwise every row shows "Admitted".
                If oNS.DISCHARGEDPATIENTS Then
                    If Not IsDBNull(dRow("IPC_CURSTATUS")) Then

                        ' Each known status code maps to its own tooltip and CSS legend class. Any
                        ' other code, or a null status, falls back to "Admitted".
                        If dRow("IPC_CURSTATUS").ToString.Trim = "PDD" Then
                            sbStr.AppendLine("<td title='Patient Discharged'><div class='Reffered RowLegend' style='min-width: 64%;'>Discharged</div></td>")
                        ElseIf dRow("IPC_CURSTATUS").ToString.Trim = "DBP" Then
                            sbStr.AppendLine("<td title='Discharge Billing on process'><div class='Pre-Consult RowLegend' style='min-width: 64%;'>DBP</div></td>")
                        ElseIf dRow("IPC_CURSTATUS").ToString.Trim = "DBC" Then
                            sbStr.AppendLine("<td title='Discharge Billing completed'><div class='Consulted RowLegend' style='min-width: 64%;'>DBC</div></td>")
                        ElseIf dRow("IPC_CURSTATUS").ToString.Trim = "DSP" Then
                            sbStr.AppendLine("<td title='Discharge summary on process'><div class='Reserved RowLegend' style='min-width: 64%;'>DSP</div></td>")
                        ElseIf dRow("IPC_CURSTATUS").ToString.Trim = "DSC" Then
                            sbStr.AppendLine("<td title='Discharge summary completed'><div class='Completed RowLegend' style='min-width: 64%;'>DSC</div></td>")
                        ElseIf dRow("IPC_CURSTATUS").ToString.Trim = "PCO" Then
                            sbStr.AppendLine("<td title='Patient checked out'><div class='Arrived RowLegend' style='min-width: 64%;'>PCO</div></td>")
                        Else
                            sbStr.AppendLine("<td title='Patient Admitted'><div class='' style='min-width: 64%;'>Admitted</div></td>")
                        End If
                        'DBP,DBC,DSP,DSC
                    Else
                        sbStr.AppendLine("<td title='Patient Admitted'><div class='' style='min-width: 64%;'>Admitted</div></td>")
                    End If
                Else

                    sbStr.AppendLine("<td title='Patient Admitted' ><div id='DiscDataHidden' class='' style='min-width: 64%;'>Admitted</div></td>")

                End If

                ' The check-out cell is offered only when discharged patients are included, the
                ' status is DBC (discharge billing completed) and DMC_SLNO is present. A null
                ' status gives an empty string from ToString, so it never matches DBC.
                If (oNS.DISCHARGEDPATIENTS = "True") And (dRow("IPC_CURSTATUS").ToString.Trim = "DBC") And (Not IsDBNull(dRow("DMC_SLNO"))) Then

                    ' With the in-patient parameter set to "Y", the button also needs a positive
                    ' Passissue. Without the flag, any row that passed the outer test gets the
                    ' button.
                    If IPparamdisp = "Y" Then
                        If Val(dRow("Passissue")) > 0 Then
                            sbStr.AppendLine("<td class='PatCheckOut' ><div id='OutPatient' title='Check Out' style='display: inline-block;min-width: 20px;' class='OpReferr RowLegend PatCheckOut' " & erowData & ">CO</div> </td>")

                        Else

                            ' An empty narrow cell keeps the column count equal to the header when
                            ' no button is drawn.
                            sbStr.AppendLine("<td style='width:1px'></td>")
                        End If


                    Else
                        sbStr.AppendLine("<td class='PatCheckOut'><div id='OutPatient' title='Check Out' style='display: inline-block;min-width: 20px;' class='OpReferr RowLegend PatCheckOut' " & erowData & ">CO</div> </td>")
                    End If

                Else

                    sbStr.AppendLine("<td style='width:1px'></td>")

                End If

                Dim PtInf As String = ""
                Dim DrgCount As String = ""
                Dim insure As String = ""
                Dim SercrRequest As String = ""
                Dim PkgStatus As String = ""
                Dim Mlc As String = ""
                Dim VipStatus As String = ""


                ' The infection icon is shown only for VL or CN. CN adds the Contagious class on
                ' top of Vulnerable, and the patient number goes into a data attribute for client
                ' use.
                If Not IsDBNull(dRow("InfectStatus")) Then
                    Dim PTNO As String = ""
                    If Not IsDBNull(dRow("PT_NO")) Then
                        PTNO = dRow("PT_NO")
                    End If

                    If dRow("InfectStatus") = "VL" Then
                        PtInf = "<div class='InfectionFlag' data-infdisptno='" & HttpUtility.HtmlEncode(PTNO) & "' style='display: inline-block;'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' /></div>"
                    End If
                    If dRow("InfectStatus") = "CN" Then
                        PtInf = "<div class='InfectionFlag' data-infdisptno='" & HttpUtility.HtmlEncode(PTNO) & "' style='display: inline-block;'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px' /></div>"
                    End If
                End If


                ' DrgCount collects three icons despite its name: drug marking pending, discharge
                ' requested, and special care.
                If Not IsDBNull(dRow("drugGiven")) Then
                    If dRow("drugGiven") = "N" Then
                        DrgCount = "<div style='display: inline-block;'><img id='imgDrugSchalert'  title='Drug Mark Pending' src='../img/DrugPending.png' alt='alert img' style='width:16px'/></div>"
                    End If
                End If

                If dRow("IsDischargeReq") = "Y" Then
                    DrgCount += "<div  style='display: inline-block;'><img id='imgDrugSchalert'  title='Discharge requested' src='../img/DisReq.png' alt='alert img'  style='width:16px'/></div>"
                End If
                Dim VarCheck As String = dRow("specialcare").ToString
                ' Any specialcare text other than "0" shows the special care icon. A DBNull value
                ' converts to an empty string and so also counts as not "0".
                If dRow("specialcare").ToString <> "0" Then
                    DrgCount += "<div  style='display: inline-block;'><img id='imgDrugSchalert'  title='Special Care' src='../img/specialcare.png' alt='alert img'  style='width:16px'/></div>"
                End If

                If Not IsDBNull(dRow("INS_SLNO")) Then
                    insure = "<div  style='display: inline-block;'><img src='../Img/umbrella.png' title='Insured' alt='alert img' style='width:16px'/></div>"
                End If

                ' The customer icon's tooltip includes the encoded customer name.
                If Not IsDBNull(dRow("Cu_code")) Then
                    insure += "<div  style='display: inline-block;'><img src='../Img/user3.png' title='Customer: " & HttpUtility.HtmlEncode(dRow("CuC_name")) & "' alt='alert img' style='width:16px'/></div>"
                End If

                If Not IsDBNull(dRow("SurgeryReqcount")) AndAlso dRow("SurgeryReqcount") > 0 Then
                    SercrRequest = "<div  style='display: inline-block;'><img src='../Img/SurgeryRequest.png' title='Surgery Request' alt='alert img' style='width:16px'/></div>"
                End If

                If Not IsDBNull(dRow("Pkc_Status")) AndAlso dRow("Pkc_Status").ToString = "Y" Then
                    PkgStatus = "<div  style='display: inline-block;'><img src='../Img/Package.png' title='Packaged Patient' alt='alert img' style='width:16px'/></div>"
                End If

                If Not IsDBNull(dRow("Ipc_Mlc")) AndAlso dRow("Ipc_Mlc") = "Y" Then
                    Mlc = "<div  style='display: inline-block;'><img src='../Img/MLC.png' title='MLC' alt='alert img' style='width:16px'/></div>"
                End If
                If Not IsDBNull(dRow("pttype")) Then
                    If dRow("pttype") = "VI" Then
                        VipStatus = " <div  style='display: inline-block;'><img src='../Img/vip.png' title='VIP Patient' alt='alert img' style='width:16px'/></div>"
                    ElseIf dRow("pttype") = "VV" Then
                        VipStatus = " <div  style='display: inline-block;'><img src='../Img/vvip.png' title='VVIP Patient' alt='alert img' style='width:16px'/></div>"
                    End If
                End If

                Dim Schedule As String = ""
                Dim Cancel As String = ""
                ' A patient's rows are copied out only after checking that at least one matches.
                ' CopyToDataTable throws when given no rows, so the count check must come first.
                If Schedlst.Select("IP_NO='" & dRow("IP_NO") & "' AND PT_NO='" & dRow("PT_NO") & "' and TBC_RESCHEDULE='Y'", "").Length > 0 Then
                    Resheduledt = Schedlst.Select("IP_NO='" & dRow("IP_NO") & "' AND PT_NO='" & dRow("PT_NO") & "' and TBC_RESCHEDULE='Y'", "").CopyToDataTable()
                    If Resheduledt.Rows.Count > 0 AndAlso Resheduledt.Rows(0)("TBC_RESCHEDULE") = "Y" Then
                        Schedule += "<div  style='display: inline-block;'><img src='../Img/SurRes.png' title='Surgery Rescheduled ' alt='alert img' style='width:18px;' /></div>"
                    End If
                End If
                ' The cancelled icon needs a row that is cancelled but not rescheduled. A patient
                ' can therefore show both icons if different schedule rows match each filter.
                If Schedlst.Select("IP_NO='" & dRow("IP_NO") & "' AND PT_NO='" & dRow("PT_NO") & "' and TBC_RESCHEDULE='N' and TB_CANCEL='Y'", "").Length > 0 Then
                    Resheduledt = Schedlst.Select("IP_NO='" & dRow("IP_NO") & "' AND PT_NO='" & dRow("PT_NO") & "' and TBC_RESCHEDULE='N' and TB_CANCEL='Y'", "").CopyToDataTable()
                    If Resheduledt.Rows.Count > 0 Then
                        Cancel += "<div  style='display: inline-block;'><img src='../Img/SurCancel.png' title='Surgery Cancelled ' alt='alert img' style='width:18px;' /></div>"
                    End If
                End If
                ' The order of the icons in the Info cell is fixed here: drug, discharge and
                ' special care first, then infection, insurance and customer, VIP, MLC, surgery
                ' rescheduled, cancelled, surgery request, and package.
                sbStr.AppendLine("<td>" & DrgCount & PtInf & insure & VipStatus & Mlc & Schedule & Cancel & SercrRequest & PkgStatus & "</td>")
                sbStr.AppendLine("</tr>")

            Next
            sbStr.AppendLine("        </tbody></table>")
            sbStr.AppendLine("    </div>")

            Dim BedOccupied As String = ""

            sbStr.AppendLine("   <div id='DivRightSummary022' class='LGShadow'>                  ")
            sbStr.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 238px;position: absolute;left: -3px;'/></div>     ")
            sbStr.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            sbStr.AppendLine("      <!-- Summary Values and Notes -->                               ")

            Dim TotOutpatient As Integer
            ' Beds Occupied counts every row returned. When the nurse parameter includes
            ' discharged patients, those rows are in this count too.
            TotOutpatient = InPatient.Select.Count
            sbStr.AppendLine("     <div class='SummaryMain'>                                        ")
            sbStr.AppendLine("     	<div class='SummaryCount'>" & TotOutpatient & "</div>")
            sbStr.AppendLine("         <div class='SummaryNote'>Beds Occupied</div>          ")
            sbStr.AppendLine("     </div>")

            ' The same counter variable is reused. This figure counts rows whose IsDischargeReq is
            ' 'Y', matching the rows that got the discharge-requested icon.
            TotOutpatient = InPatient.Select("[IsDischargeReq]='Y'").Count
            sbStr.AppendLine("     <div class='SummaryMain'>                                        ")
            sbStr.AppendLine("     	<div class='SummaryCount'>" & TotOutpatient & "</div>")
            sbStr.AppendLine("         <div class='SummaryNote'>Discharge Requested</div>        ")
            sbStr.AppendLine("     </div>")

            ' Care with Caution counts rows flagged IsPrecautionAlert 'Y'. That column is used
            ' only here, not in the per-row icons.
            TotOutpatient = InPatient.Select("[IsPrecautionAlert]='Y'").Count
            sbStr.AppendLine("      <div class='SummaryMain'>                                       ")
            sbStr.AppendLine("     	<div class='SummaryCount'>" & TotOutpatient & "</div> ")
            sbStr.AppendLine("         <div class='SummaryNote'>Care with Caution</div>        ")
            sbStr.AppendLine("     </div>  ")
            sbStr.AppendLine("     </div>")

            ' The whole fragment, including the table and the summary panel, is written in one
            ' call after all rows succeed.
            Response.Write(sbStr.ToString)


        Catch ex As Exception
            ' Failures are logged with the method name, message and request URL, then swallowed.
            ' The caller receives an empty response body rather than an error.
            GF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
