Imports System.Data
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Web.Security
Imports Cylaza.Mediware.CAS.Domain

Imports System.Collections.Generic
Imports System.ComponentModel.DataObjectAttribute
Imports System.ComponentModel.DataObjectMethodAttribute
Imports System.ComponentModel.DataObjectMethodType
Imports System.Globalization
Imports System.IO

Imports System.Text
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Core
Imports System.Drawing.Printing
Imports System.Reflection
Imports System.ComponentModel.TypeConverter
Imports System.ComponentModel.Design
Imports System.Runtime.Serialization.DataContractAttribute
Partial Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "EMR_GetNotifications"
    ''' <summary>
    ''' Builds an HTML fragment of notification cards and writes it to the response in one call. The
    ''' From argument picks the audience: "OP" gives outpatient doctor alerts, "NS" gives nurse
    ''' station alerts scoped by the NSCode and OuCode request values, "OUTPAT" gives
    ''' stop-consultation requests, and any other value gives the inpatient doctor view. Each check
    ''' asks a business-layer object for a count or a table and, when the check calls for it,
    ''' appends one card from MakeNotificationCard to the shared StringBuilder, so cards appear in
    ''' the order the checks run. After that branch, "OP" and "IP" callers outside consultation mode
    ''' also get a reference-patient card built from the current user's marked doctors. If any step
    ''' throws, the exception is logged and none of the cards built so far are written.
    ''' </summary>
    Private Sub EMR_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim ObjGen As New GenFunction
        Dim SettingsBLL As New SettingsBLL
        Dim DataTable, ps_dtResults As New DataTable
        Dim SBMenu As New System.Text.StringBuilder
        Dim InvestigationBLL As New InvestigationBLL
        Dim PostponeSurgeryScheduleBLL As New PostponeSurgeryScheduleBLL
        Dim DrugBLL As New DrugBLL
        Dim DocSettings As New DoctorSettingsDto
        Dim InPatientBLL As New InPatientBLL
        Dim DoVisitDate As DateTime
        Dim Pt_no As String = ""
        Try
            ' VsdDate is read as day/month/year, and DoVisitDate is written back out in the same
            ' invariant format in several card links.
            ObjGen.ConvertToDate(VsdDate, DoVisitDate, "dd/MM/yyyy")
            ' An empty Pt_no means no patient filter. In the inpatient branch, an empty Pt_no is
            ' also what enables the doctor-wide cards.
            If Len(Request("Pt_no")) > 0 Then Pt_no = Request("Pt_no")
            ' The settings are loaded once for every branch, but only the "OP" branch and the
            ' inpatient branch read HideOPResultView.
            DocSettings = SettingsBLL.GetDoctorSettings(DoCode)
            If From = "OP" Then
                ' A doctor code that is blank after trimming produces no outpatient cards at all.
                ' The reference section further down can still run.
                If DoCode.Trim <> "" Then

                    If DocSettings.HideOPResultView = False Then
                        ' InvRes stays 0 when no alert row comes back, so the Ready to View
                        ' Results card below still appears, showing zero.
                        Dim InvRes As Integer = 0


                        ' Only the first row is read. Its Abnormal, Panic and Result columns are
                        ' compared and assigned late-bound, so they must hold numeric values.
                        ps_dtResults = InvestigationBLL.GetResultAlerts(DoCode, "", Pt_no, "", "")
                        If Not IsNothing(ps_dtResults) AndAlso ps_dtResults.Rows.Count > 0 Then

                            ' The abnormal and panic cards pass 1 as the third argument to
                            ' MakeNotificationCard, while every other card passes 0.
                            If ps_dtResults.Rows(0)("Abnormal") > 0 Then
                                SBMenu.AppendLine(MakeNotificationCard("DivEMRAbnormal", "Abnormal Results", 1, ps_dtResults.Rows(0)("Abnormal"), "../EMR/InvestigationStatusView.aspx?From=EMROP&&DoCode=" & DoCode & "&OPIP=OP&Type=ABNORMAL", False))
                            End If
                            If ps_dtResults.Rows(0)("Panic") > 0 Then
                                SBMenu.AppendLine(MakeNotificationCard("DivEMRPanic", "Panic Results", 1, ps_dtResults.Rows(0)("Panic"), "../EMR/InvestigationStatusView.aspx?From=EMROP&&DoCode=" & DoCode & "&OPIP=OP&Type=PANIC", False))
                            End If
                            InvRes = ps_dtResults.Rows(0)("Result")

                        End If
                        ' When results are not hidden, this card is added whatever InvRes is, so a
                        ' doctor with no results sees a zero-count card.
                        If DoCode <> "" Then SBMenu.AppendLine(MakeNotificationCard("InvestigationResultView", "Ready to View Results", 0, InvRes, "../EMR/InvestigationStatusView.aspx?DoCode=" & DoCode & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), False))
                    End If
                    Dim PhysiotherapyBLL As New PhysiotherapyBLL
                    ' Physiotherapy cards are built only for doctors whose type code trims to "P".
                    If PhysiotherapyBLL.GetPhysioDocType(DoCode).Trim = "P" Then
                        Dim Ph As New PhysiotherapyBLL
                        ' The pending list covers yesterday through today.
                        DataTable = Ph.PhysiotherapyPendingList(DoCode, "N", "O", "", "", "", Date.Today.AddDays(-1), Date.Today, "")
                        ' The card appears whenever any row exists, but its count includes only
                        ' rows with duplicate='N'. For example, 3 rows with one marked 'N' show a
                        ' count of 1, and 2 rows both marked 'Y' still show a card with a count of
                        ' 0.
                        If DataTable.Rows.Count > 0 Then SBMenu.AppendLine(MakeNotificationCard("PhysioResultView", "Physiotherapy List", 0, DataTable.Select("duplicate='N'", "").Length, "../EMR/PhysiotherapyListView.aspx?DoCode=" & DoCode & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "&OPIP=OP", False))

                    End If
                    ' This looks back 30 days over outside procedures in "EMR" mode.
                    DataTable = InvestigationBLL.GetOutsideProcedure(DoCode, "", "", "", Date.Today.AddDays(-30), Date.Today, 1, "", "EMR")

                    Dim dv As New DataView(DataTable)
                    ' The distinct projection on pd_code, pt_no and bmc_slno collapses repeated
                    ' rows. For example, 5 rows sharing only 2 distinct triples give a count of 2.
                    DataTable = dv.ToTable(True, "pd_code", "pt_no", "bmc_slno")
                    If DataTable.Rows.Count > 0 Then
                        SBMenu.AppendLine(MakeNotificationCard("DivEMROutside", "Outside Results Ready", 0, DataTable.Rows.Count, "../EMR/OutsideProcedureList.aspx?From=EMROP&Type=OUTSIDEPRO&Docode=" & DoCode & "&OPIP=OP&Type=OUTSIDEPRO", False))
                    End If

                    Dim ps_Count As String = ""
                    Dim ps_Type As String = "SR"

                    ' The initial "SR" is always replaced by whatever DocSurType returns, and that
                    ' type is also passed as TBC_TYPE in the link.
                    ps_Type = PostponeSurgeryScheduleBLL.DocSurType(DoCode)
                    ps_Count = PostponeSurgeryScheduleBLL.SurgeryApprovalCount(DoCode, ps_Type)
                    ' The count arrives as a string, so the card is skipped only when it is empty
                    ' or exactly "0".
                    If ps_Count <> "" And ps_Count <> "0" Then
                        SBMenu.AppendLine(MakeNotificationCard("DivEMRSurgery", "Surgery Approval", 0, ps_Count, "../Theatre/ResourceApprovalMarking.aspx?DO_CODE=" & DoCode & "&CalFrom=EMR&TBC_TYPE=" & ps_Type, True))
                        'Surgery Approval Count
                    End If
                    'Drug schedule Approval List

                    DataTable = DrugBLL.GetBroghtDrugApprovalList(DoCode, "WE")
                    ' The count is the number of brought-drug approval rows in the "WE" module.
                    If DataTable.Rows.Count > 0 Then
                        SBMenu.AppendLine(MakeNotificationCard("DivEMRDrugList", "Brought Drug Approval", 0, DataTable.Rows.Count, "../EMR/DrugScheduleApproval.aspx?DO_CODE=" & DoCode & "&Module=WE", False))
                    End If

                    'Insurance Queries
                    Dim OBP As New OutPatientBLL
                    ' The count is the number of pending insurance-query rows for this doctor.
                    DataTable = OBP.GetInsuranceQuery("EMR", DoCode, "")
                    If DataTable.Rows.Count > 0 Then
                        SBMenu.AppendLine(MakeNotificationCard("InsQuery", "Insurance Queries", 0, DataTable.Rows.Count, "../EMR/InsuranceQueries.aspx?CallFrom=EMR&DoCode=" & DoCode & "", False))
                    End If
                    Dim PsInsert As Integer = 0
                    Dim RefBLL As New ReferenceBLL
                    ' The card appears only for a positive pending medicine approval count.
                    PsInsert = RefBLL.CheckMedicineApprovalPendingCount(DoCode)
                    If PsInsert > 0 Then
                        SBMenu.AppendLine(MakeNotificationCard("PendingMedicineApproval", "Pending Medicine Approval", 0, PsInsert, "../EMR/PendingApproval.aspx?DoCode=" & DoCode & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), False))
                    End If
                    ' This package approval card is always added with a count of 0, as a fixed
                    ' link.
                    SBMenu.AppendLine(MakeNotificationCard("PackageApprStatusView", "Insurance/Package Approval Status View", 0, 0, "../EMR/PackageApprovalStatusView.aspx?DoCode=" & DoCode & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), False))

                End If
            ElseIf From = "NS" Then
                Dim Ns_Code As String = ""
                Dim OuCode As String = ""

                Dim nurseDto As New NurseStationDto
                Dim nurseBll As New NurseStationBLL
                Dim nsPbll As New NSProcedureBLL

                ' Missing NSCode or OuCode request values leave empty strings, which are passed on
                ' as they are.
                If Len(Request("NSCode")) > 0 Then Ns_Code = Request("NSCode")
                If Len(Request("OuCode")) > 0 Then OuCode = Request("OuCode")

                ' The nurse parameters for this unit decide whether the result-alert cards and the
                ' sample-rejection card are built.
                nurseDto = nurseBll.GetNurseParam(OuCode)
                'Pending Medicine Requisition
                Dim IpPresBll As New IPPrescriptionBLL
                Dim ds_pre As New DataTable
                ' Pending drug requisitions cover yesterday through today, and no station or unit
                ' code is passed.
                ds_pre = IpPresBll.GetpendingDrugRequisition(Date.Today.AddDays(-1), Date.Today)
                If ds_pre.Rows.Count > 0 Then SBMenu.AppendLine(MakeNotificationCard("DivNSPendMedReq", "Medicine Requisition", 0, ds_pre.Rows.Count, "../NS/PendingMedicineRequisition.aspx?Module=NS&CallFrom=Alert", True))

                'progress Notes amendments
                Dim IpPatientRound As New IpPatientRoundsBLL
                Dim dt As New DataTable
                ' Progress-note edits use the same two-day window and empty filter arguments.
                dt = IpPatientRound.GetRounsEditDetails(Date.Today.AddDays(-1), Date.Today, "", "", "")
                If dt.Rows.Count > 0 Then SBMenu.AppendLine(MakeNotificationCard("DivNSIPEdit", "Progress Notes Amendments", 0, dt.Rows.Count, "../NS/NSIPNotesChanges.aspx?CallFrom=Alert", True))

                ' The result alerts and outside results below appear only when the unit's
                ' ENABLENOTIFICATION value is exactly "Y".
                If nurseDto.ENABLENOTIFICATION = "Y" Then


                    Dim InvRes As Integer = 0
                    ' The alert query is scoped to the station and unit through the "NS" mode,
                    ' with no patient number.
                    ps_dtResults = InvestigationBLL.GetResultAlerts(DoCode, "NS", "", Ns_Code, OuCode)
                    If Not IsNothing(ps_dtResults) AndAlso ps_dtResults.Rows.Count > 0 Then

                        If ps_dtResults.Rows(0)("Abnormal") > 0 Then
                            SBMenu.AppendLine(MakeNotificationCard("DivEMRAbnormal", "Abnormal Results", 1, ps_dtResults.Rows(0)("Abnormal"), "../NS/ProcedureRequestStatus.aspx?From=NSAB&OPIP=IP&NSCODE=" & Ns_Code & "&Type=ABNORMAL", True))
                        End If
                        If ps_dtResults.Rows(0)("Panic") > 0 Then
                            SBMenu.AppendLine(MakeNotificationCard("DivEMRPanic", "Panic Results", 1, ps_dtResults.Rows(0)("Panic"), "../NS/ProcedureRequestStatus.aspx?From=NSPANIC&OPIP=IP&NSCODE=" & Ns_Code & "", True))
                        End If
                        InvRes = ps_dtResults.Rows(0)("Result")

                    End If
                    ' When notifications are enabled, this card is always added, with InvRes
                    ' defaulting to 0. OuCode is read straight from the request here.
                    SBMenu.AppendLine(MakeNotificationCard("InvestigationResultView", "Ready to View Results", 0, InvRes, "../EMR/InvestigationStatusView.aspx?From=NSHOME&DoCode=" & DoCode & "&OuCode=" & Request("OuCode") & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), False))
                    ' Unlike the 30-day doctor views, this looks back 90 days and filters by nurse
                    ' station code.
                    DataTable = InvestigationBLL.GetOutsideProcedure("", "", "", "", Date.Today.AddDays(-90), Date.Today, 1, Ns_Code, "NS")

                    Dim dv As New DataView(DataTable)
                    ' The same distinct projection as the outpatient branch counts each procedure
                    ' triple once.
                    DataTable = dv.ToTable(True, "pd_code", "pt_no", "bmc_slno")
                    If DataTable.Rows.Count > 0 Then
                        SBMenu.AppendLine(MakeNotificationCard("DivEMROutside", "Outside Results Ready", 0, DataTable.Rows.Count, "../EMR/OutsideProcedureList.aspx?From=NSIP&OPIP=IP&NSCODE=" & Ns_Code & "&Type=OUTSIDEPRO", False))
                    End If
                End If
                Dim dt_Shift As DataTable
                ' Session("HoCode") must be set, because a missing value makes ToString throw; the
                ' exception is caught below and nothing is written. Status "P" selects requested
                ' shifts.
                dt_Shift = InPatientBLL.GetPendingShiftRequests(Session("HoCode").ToString.Trim, OuCode, "P")
                If dt_Shift.Rows.Count > 0 Then SBMenu.AppendLine(MakeNotificationCard("PendingShiftRequestView", "Requested Shift Request", 0, dt_Shift.Rows.Count, "../NS/PendingShiftRequestMarking.aspx", False))

                Dim dt_arrShift As New DataTable
                ' Status "Y" selects arrived shifts. Both shift cards share the id
                ' PendingShiftRequestView but link to different pages.
                dt_arrShift = InPatientBLL.GetPendingShiftRequests(Session("HoCode").ToString.Trim, OuCode, "Y")
                If dt_arrShift.Rows.Count > 0 Then SBMenu.AppendLine(MakeNotificationCard("PendingShiftRequestView", "Arrived Shift Request", 0, dt_arrShift.Rows.Count, "../NS/PendingShiftRequests.aspx", False))

                ' The sample-rejection card depends only on this unit flag and not on
                ' ENABLENOTIFICATION.
                If (nurseDto.EnableSampleRejectNotify = True) Then
                    Dim dtRejectedSample As New DataTable
                    Dim QuerySample As String = ""
                    QuerySample = "SampleCount"
                    ' The "SampleCount" query covers yesterday through today for this unit and
                    ' station.
                    dtRejectedSample = nsPbll.GetItems("", "", "", Date.Today.AddDays(-1), Date.Today, "", "", 1, QuerySample, OuCode, Ns_Code, "")
                    Dim Count As Integer = 0
                    ' A Nothing result counts as 0, so no card is added.
                    If Not IsNothing(dtRejectedSample) Then
                        Count = dtRejectedSample.Rows.Count
                    End If

                    If Count > 0 Then SBMenu.AppendLine(MakeNotificationCard("SampleRejectedStatus", "Sample Rejected", 0, Count, "ProcedureRequestStatus.aspx?Callfrom=NSTab&Ou_Code=" & OuCode & "&NS_Code=" & Ns_Code, False))

                End If
                ' This card is always added in the nurse branch with a count of 0 and an empty
                ' VisitDate.
                SBMenu.AppendLine(MakeNotificationCard("DrugScheduleStatus", "Drug Schedule Status", 0, 0, "../EMR/DrugScheduleStatusView.aspx?DoCode=" & DoCode & "&VisitDate=&NSCode=" & Ns_Code & "&OutCode=" & OuCode & "&Callfrom=NS", False))

                Dim CsBll As New CssdBLL
                ' The card counts recalled kits requested for the "NS" module.
                DataTable = CsBll.GetRecalledKitsfromCSSD("", "NS")
                If DataTable.Rows.Count > 0 Then
                    SBMenu.AppendLine(MakeNotificationCard("DivRecallKits", "Recalled Kits", 0, DataTable.Rows.Count, "../CSSD/RecalledKitsfromCSSD.aspx?reqFrom=NS", False))
                End If


            ElseIf From = "OUTPAT" Then
                Dim OBLL As New OutPatientBLL

                'Stop Consultation Request
                DataTable = OBLL.GetStopConsultationDet(Session("HoCode"), Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))

                ' The stop-consultation requests are those for today in the session's hospital.
                ' The card appears only when at least one exists.
                If DataTable.Rows.Count > 0 Then
                    SBMenu.AppendLine(MakeNotificationCard("DivOPStopConsult", "Stop Consultation Request", 0, DataTable.Rows.Count, "../OP/OPStopconsultationRequest.aspx?DO_CODE=" & DoCode & "&Module=OP", False))
                End If
            Else
                ' InvRes is shared between the alert block and the Ready to View Results card near
                ' the end of this branch.
                Dim InvRes As Integer = 0

                If DocSettings.HideOPResultView = False Then
                    ' The brought-drug and outside-result cards are doctor-wide, so they are
                    ' skipped when a patient number is given.
                    If Pt_no = "" Then
                        'Drug schedule Approval List

                        DataTable = DrugBLL.GetBroghtDrugApprovalList(DoCode, "WE")
                        If DataTable.Rows.Count > 0 Then

                            SBMenu.AppendLine(MakeNotificationCard("DivEMRDrugList", "Brought Drug Approval", 0, DataTable.Rows.Count, "../EMR/DrugScheduleApproval.aspx?DO_CODE=" & DoCode & "&Module=WE", False))
                        End If

                        ' This uses the "EMRIP" mode with a 30-day window, then the same distinct
                        ' projection as the other branches.
                        DataTable = InvestigationBLL.GetOutsideProcedure(DoCode, "", "", "", Date.Today.AddDays(-30), Date.Today, 1, "", "EMRIP")
                        Dim dv As New DataView(DataTable)
                        DataTable = dv.ToTable(True, "pd_code", "pt_no", "bmc_slno")
                        If DataTable.Rows.Count > 0 Then
                            SBMenu.AppendLine(MakeNotificationCard("DivEMROutside", "Outside Results Ready", 0, DataTable.Rows.Count, "../EMR/OutsideProcedureList.aspx?From=EMRIP&Type=OUTSIDEPRO&Docode=" & DoCode & "&OPIP=OP&Type=OUTSIDEPRO", False))

                        End If
                    End If

                    ' Alerts are filtered by patient when Pt_no is set and cover the whole doctor
                    ' when it is empty.
                    If DoCode.Trim <> "" Then

                        ps_dtResults = InvestigationBLL.GetResultAlerts(DoCode, "", Pt_no, "", "")
                        If Not IsNothing(ps_dtResults) AndAlso ps_dtResults.Rows.Count > 0 Then
                            If ps_dtResults.Rows(0)("Abnormal") > 0 Then
                                ' The From value in the link depends on the patient. For example,
                                ' Pt_no "123" gives From=EMROP&...&PT_NO=123, while an empty Pt_no
                                ' gives From=EMRIP with an empty PT_NO.
                                SBMenu.AppendLine(MakeNotificationCard("DivEMRAbnormal", "Abnormal Results", 1, ps_dtResults.Rows(0)("Abnormal"), "../EMR/InvestigationStatusView.aspx?From=" & IIf(Pt_no.Trim <> "", "EMROP", "EMRIP") & "&DoCode=" & DoCode & "&OPIP=IP&Type=ABNORMAL&PT_NO=" & Pt_no & "", False))
                            End If
                            If ps_dtResults.Rows(0)("Panic") > 0 Then
                                SBMenu.AppendLine(MakeNotificationCard("DivEMRPanic", "Panic Results", 1, ps_dtResults.Rows(0)("Panic"), "../EMR/InvestigationStatusView.aspx?From=" & IIf(Pt_no.Trim <> "", "EMROP", "EMRIP") & "&DoCode=" & DoCode & "&OPIP=IP&Type=PANIC&PT_NO=" & Pt_no & "", False))
                            End If
                            InvRes = ps_dtResults.Rows(0)("Result")

                        End If
                    End If
                End If
                ' The cards below are built only when no patient number is given, so with a
                ' patient the alert cards above are the only inpatient result cards.
                If Pt_no = "" Then
                    'Pending Verbal Order Approval
                    Dim PendingCount As Integer = 0
                    Dim verba As New IPVerbalOrderBLL
                    ' The verbal order card appears only for a positive pending count.
                    PendingCount = verba.Get_VerbalOrderCount(DoCode)
                    If PendingCount > 0 Then
                        SBMenu.AppendLine(MakeNotificationCard("PendingVerbalApproval", "Pending Verbal Order Approval", 0, PendingCount, "../EMR/VerbalOrderApproval.aspx?Docode=" & DoCode & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), False))
                    End If

                    Dim DssBll As New DrugScheduleStatusBLL
                    ' ToCodeList turns the doctor code into the inner part of a quoted list. The
                    ' resulting count is shown even when it is zero.
                    PendingCount = DssBll.CheckPendingDrugMark(ToCodeList(DoCode))
                    SBMenu.AppendLine(MakeNotificationCard("DrugScheduleStatus", "Drug Schedule Status", 0, PendingCount, "../EMR/DrugScheduleStatusView.aspx?Docode=" & DoCode & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), False))

                    Dim PhysiotherapyBLL As New PhysiotherapyBLL
                    If PhysiotherapyBLL.GetPhysioDocType(DoCode).Trim = "P" Then
                        ' In the inpatient view, the physiotherapy card carries a count of 0 and
                        ' OPIP=IP.
                        SBMenu.AppendLine(MakeNotificationCard("PhysioResultView", "Physiotherapy List", 0, 0, "../EMR/PhysiotherapyListView.aspx?DoCode=" & DoCode & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "&OPIP=IP", False))

                    End If

                    ' InvRes is 0 here when results are hidden, when the doctor code is blank, or
                    ' when no alert row came back.
                    SBMenu.AppendLine(MakeNotificationCard("InvestigationResultView", "Ready to View Results", 0, InvRes, "../EMR/InvestigationStatusView.aspx?DoCode=" & DoCode & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), False))
                    ''Investigation Results
                End If
            End If


            'Reference Patients
            If Request("Consultation") <> "Y" And (From = "OP" Or From = "IP") Then ''OP,IP
                ' Reference cards need From to be exactly "OP" or "IP" and the Consultation
                ' request value to differ from "Y". Other values that reach the inpatient branch
                ' get no reference card.
                Dim ReferenceBLL As New ReferenceBLL
                Dim SettingsBLL1 As New SettingsBLL
                Dim SettingsDto As New HospitalSettingsDto
                ' DichargeHours from the hospital settings is passed through to the
                ' reference-patient query.
                SettingsDto = SettingsBLL1.GetHospitalSettings()
                Dim MarkedDoctorsTable As New DataTable
                Dim DoctorCodes As String = ""
                ' The marked doctors are looked up for the current user and hospital with type
                ' "I".
                MarkedDoctorsTable = SettingsBLL.GetMarkedDoctors(Session("UserCode"), Session("hoCode"), "I", "")
                ' Each non-null DO_CODE is followed by a comma, leaving a trailing comma. For
                ' example, D1 and D2 give "D1,D2,", and no rows give "".
                For Each row As DataRow In MarkedDoctorsTable.Rows
                    If Not IsDBNull(row("DO_CODE")) Then
                        DoctorCodes = DoctorCodes & row("DO_CODE") & ","
                    End If
                Next
                ' Continuing that example, ToCodeList turns "D1,D2," into "D1','D2','" before the
                ' reference-patient query receives it.
                DataTable = ReferenceBLL.GetReferencePatient(ToCodeList(DoctorCodes), "", SettingsDto.DichargeHours, "Y")
                If DataTable.Rows.Count > 0 Then
                    ' The link carries the caller's DoCode, with commas turned into ','
                    ' separators, rather than the marked doctor list.
                    SBMenu.AppendLine(MakeNotificationCard("ReferenceList", "Reference Patient", 0, DataTable.Rows.Count, "../EMR/ReferencePatientList.aspx?DoCode=" & DoCode.Replace(",", "','") & "&VisitDate=" & DoVisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), False))
                End If
            End If

            ' All cards are written together only after every check has finished.
            Response.Write(SBMenu.ToString)

        Catch Exp As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, and passes the exception object as well.
            ObjGen.AddToLogFile("Method : " & _
                System.Reflection.MethodBase.GetCurrentMethod().Name & _
                " , Exception: " & Exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Exp, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the inner part of a quoted, comma-separated list and returns "" for Nothing. Single
    ''' quotes are doubled before commas become ',' so that the separator quotes are not doubled
    ''' too. For example, "O'N,B" becomes "O''N','B".
    ''' </summary>
    Private Shared Function ToCodeList(ByVal Codes As String) As String
        If Codes Is Nothing Then Return ""
        Return Codes.Replace("'", "''").Replace(",", "','")
    End Function
   
#End Region

End Class
