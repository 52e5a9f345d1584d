' Builds the HTML notification cards each module shows and writes them straight into the page
' response. Each X_GetNotifications method queries one or more business-layer objects and, for
' each query with a non-zero count, appends a card to a StringBuilder. Most cards come from
' MakeNotificationCard; the nursing-station method writes its own icon markup. All HTML is written
' with a single Response.Write as the last step of the Try, so an exception part-way drops any
' cards already built. Exceptions are logged through GenFunction.AddToLogFile and not rethrown,
' and several methods take the hospital code from Session("HoCode").
Imports System.Reflection
Imports System.Text

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


#Region "Footer Information"
    ''' <summary>
    ''' Writes up to three icon badges for nursing station NSCode: abnormal results, panic results
    ''' and outside procedures, each counted over a window from 90 days before today to today. Each
    ''' query's row count is the number shown in its badge, and a badge is written only when that
    ''' count is above zero.
    ''' </summary>
    Private Sub NS_GetNotifications(ByVal From As String, Optional ByVal NSCode As String = "")
        Dim ObjGeneral As New GenFunction
        Dim ObjSettings As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim DtNotification As New DataTable
        Dim SBHtml As New StringBuilder
        Dim ObjBlInvestigation As New Cylaza.Mediware.CAS.Domain.InvestigationBLL
        Dim ObjBlOTSchedule As New Cylaza.Mediware.CAS.Domain.PostponeSurgeryScheduleBLL


        Try
            Dim DtInvestigation As New DataTable
            Dim FromDate, ToDate As Date
            ' Today's date is turned into a dd/MM/yyyy string and parsed back through
            ' ConvertToDate. Because And does not short-circuit, both conversions always run, and
            ' the query is skipped if either returns False.
            If ObjGeneral.ConvertToDate(Date.Today.AddDays(-90).ToString("dd/MM/yyyy"), FromDate, "dd/MM/yyyy") And ObjGeneral.ConvertToDate(Date.Today.ToString("dd/MM/yyyy"), ToDate, "dd/MM/yyyy") Then
                DtInvestigation = ObjBlInvestigation.GetResults("", "", "", "Billed", FromDate, ToDate, 5, NSCode, "NS", Nothing, "", Nothing, "ALL", "")
                Dim Dv As New DataView(DtInvestigation)

                If DtInvestigation.Rows.Count > 0 Then
                    ' NSCode is HTML-encoded before it goes into the data-url attribute; the badge
                    ' shows DtInvestigation.Rows.Count.
                    SBHtml.AppendLine("<div id ='DivEMRAbnormal' style='padding: 3px 7px 7px 7px;float:right;cursor:pointer' data-url='../NS/ProcedureRequestStatus.aspx?From=NSAB&OPIP=IP&NSCODE=" & Web.HttpUtility.HtmlEncode(NSCode) & "&Type=ABNORMAL' ><img src='../Img/EMRAbnormal.png' class='NewButton' style='padding:0px !important;vertical-align:bottom;height:28px;width:28px;margin-top: 1px;' title='Abnormal Results'/><span style='position:absolute;margin-top:-7px;'><span class='Datacount'>" & DtInvestigation.Rows.Count.ToString & "</span></span></div>")

                End If

            End If
            ' The second query's result replaces this table, so the panic badge below counts only
            ' rows from the call passing 6.
            DtInvestigation.Clear()
            If ObjGeneral.ConvertToDate(Date.Today.AddDays(-90).ToString("dd/MM/yyyy"), FromDate, "dd/MM/yyyy") And ObjGeneral.ConvertToDate(Date.Today.ToString("dd/MM/yyyy"), ToDate, "dd/MM/yyyy") Then
                DtInvestigation = ObjBlInvestigation.GetResults("", "", "", "Billed", FromDate, ToDate, 6, NSCode, "NS", Nothing, "", Nothing, "ALL", "")
                Dim Dv As New DataView(DtInvestigation)

                If DtInvestigation.Rows.Count > 0 Then
                    ' This badge's URL has no Type parameter; it is told apart from the abnormal
                    ' one only by From=NSPANIC.
                    SBHtml.AppendLine("<div id ='DivEMRPanic' style='padding: 3px 7px 7px 7px;float:right;cursor:pointer' data-url='../NS/ProcedureRequestStatus.aspx?From=NSPANIC&OPIP=IP&NSCODE=" & Web.HttpUtility.HtmlEncode(NSCode) & "'' ><img src='../Img/EMRpanic.png' class='NewButton' style='padding:0px !important;vertical-align:bottom;height:28px;width:28px;margin-top: 1px;' title='Panic Results'/><span style='position:absolute;margin-top:-7px;'><span class='Datacount'>" & DtInvestigation.Rows.Count.ToString & "</span></span></div>")

                End If

            End If
            Dim DtOP As New DataTable
            Dim FromOPDate, ToOPDate As Date
            ' The outside-procedure query has its own pair of dates, filled the same way with the
            ' same 90-day window.
            If ObjGeneral.ConvertToDate(Date.Today.AddDays(-90).ToString("dd/MM/yyyy"), FromOPDate, "dd/MM/yyyy") And ObjGeneral.ConvertToDate(Date.Today.ToString("dd/MM/yyyy"), ToOPDate, "dd/MM/yyyy") Then
                DtOP = ObjBlInvestigation.GetOutsideProcedure("", "", "", "", FromOPDate, ToOPDate, 1, NSCode, "NS")
                Dim Dv As New DataView(DtOP)

                If DtOP.Rows.Count > 0 Then
                    SBHtml.AppendLine("<div id ='DivEMROutside' style='padding: 3px 7px 7px 7px;float:right;cursor:pointer' data-url='../EMR/OutsideProcedureList.aspx?From=NSIP&OPIP=IP&NSCODE=" & Web.HttpUtility.HtmlEncode(NSCode) & "&Type=OUTSIDEPRO' ><img src='../Img/OutsideProcedure.png' class='NewButton' style='padding:0px !important;vertical-align:bottom;height:28px;width:28px;margin-top: 1px;' title='Outside Test'/><span style='position:absolute;margin-top:-7px;'><span class='Datacount'>" & DtOP.Rows.Count.ToString & "</span></span></div>")

                End If
            End If
            ' If no badge qualified, an empty string is written.
            Response.Write(SBHtml.ToString)
        Catch ex As Exception
            ' The log entry records the method name, found through reflection, and the raw request
            ' URL; the exception is swallowed, so the caller gets no output and no error.
            ObjGeneral.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Writes up to two cards for the hospital in the session: stop-consultation requests for today
    ''' and pending visit requisitions. DoCode appears only in the card links.
    ''' </summary>
    Private Sub OP_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String)
        Dim ObjGeneral As New GenFunction
        Dim DtNotification As New DataTable
        Dim SBHtml As New StringBuilder
        Try
            Dim ObjBlOutPatient As New Cylaza.Mediware.CAS.Domain.OutPatientBLL
            ' The date is formatted with InvariantCulture so the "/" separators stay literal
            ' whatever the server culture is.
            DtNotification = ObjBlOutPatient.GetStopConsultationDet(Session("HoCode"), DateTime.Today.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
            If DtNotification.Rows.Count > 0 Then
                SBHtml.AppendLine(MakeNotificationCard("DivOPStopConsult", "Stop Consultation Request", 0, DtNotification.Rows.Count, "../OP/OPStopconsultationRequest.aspx?DO_CODE=" & DoCode & "&Module=OP"))
            End If
            Dim ObjBLReg As New Cylaza.Mediware.CAS.Domain.RegistrationBLL
            ' Clear removes the rows and Reset also drops the columns, but the variable is then
            ' pointed at the table the next query returns.
            DtNotification.Clear()
            DtNotification.Reset()

            DtNotification = ObjBLReg.GetPendingVisitRequisitionDetails("", Session("HoCode"), "V", "OP")
            If DtNotification.Rows.Count > 0 Then
                SBHtml.AppendLine(MakeNotificationCard("DivOPVisitReq", "Visit Request", 0, DtNotification.Rows.Count, "../OP/PendingVisitRequisition.aspx?DO_CODE=" & DoCode & "&Module=OP"))
            End If

            Response.Write(SBHtml.ToString)

        Catch ex As Exception
            ObjGeneral.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one card div. NotifyId and DisplayCaption are concatenated without encoding, so
    ''' callers must pass markup-safe text. The count appears twice: once in data-count and once in
    ''' the NotifyBubbleLeft bubble. For example, ("X", "Visit Request", 0, 3, "a.aspx?A=1&amp;B=2")
    ''' gives id 'X', data-count '3', data-url 'a.aspx?A=1&amp;amp;B=2' and a bubble showing 3
    ''' before the caption.
    ''' </summary>
    Private Function MakeNotificationCard(ByVal NotifyId As String, ByVal DisplayCaption As String, _
                                          ByVal NotificationType As Integer, ByVal NotificationCount As Integer, ByVal RedirectUrl As String, Optional ByVal RequireTitleOnPopup As Boolean = False) As String
        Dim strVal As String = ""
        ' RedirectUrl is the only HTML-encoded value, so an "&" in its query string is written as
        ' "&amp;" and read back as "&" by the browser. RequireTitleOnPopup is concatenated as
        ' "True" or "False".
        strVal = "<div id ='" & NotifyId & "' class='NotificationCard' title='" & DisplayCaption & "' data-showtitle='" & RequireTitleOnPopup & "' data-notifytype='" & NotificationType & "' data-count='" & NotificationCount & "' data-url='" & Web.HttpUtility.HtmlEncode(RedirectUrl) & "' ><span><span class='NotifyBubbleLeft'>" & NotificationCount & "</span> " & DisplayCaption & "</span></div>"
        Return strVal
    End Function

    ''' <summary>
    ''' Builds the doctor's care-desk cards. Each one is conditional on its count except the Ready
    ''' to View Results card and the Pending Procedure Requisition card, which are always written.
    ''' The visit date (today when VsdDate is empty) goes into several links as dd/MM/yyyy.
    ''' </summary>
    Private Sub CD_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim ObjGeneral As New GenFunction
        Dim ObjSettings As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim DtNotification As New DataTable
        Dim SBHtml As New StringBuilder
        Dim ObjBlInvestigation As New Cylaza.Mediware.CAS.Domain.InvestigationBLL
        Dim ObjBlOTSchedule As New Cylaza.Mediware.CAS.Domain.PostponeSurgeryScheduleBLL
        Dim DtCoFees As New DataTable

        Try
            Dim CurrVsdDate, NewVsdDate As Date
            If VsdDate = String.Empty Then
                CurrVsdDate = Date.Today
            Else
                ObjGeneral.ConvertToDate(VsdDate, CurrVsdDate, "dd/MM/yyyy")
            End If
            NewVsdDate = CurrVsdDate
            Dim DtInvestigationAlerts As New DataTable
            ' Only the first row of the alert table is read; its Abnormal, Panic and Result
            ' columns feed three different cards. A Nothing or empty table skips the abnormal and
            ' panic cards and leaves ReadyForView at 0.
            DtInvestigationAlerts = ObjBlInvestigation.GetResultAlerts(DoCode, "CD", "", "", "")
            If Not IsNothing(DtInvestigationAlerts) Then
                If DtInvestigationAlerts.Rows.Count > 0 Then
                    ' The column value is an Object compared with 0, which relies on late binding
                    ' for the comparison.
                    If DtInvestigationAlerts.Rows(0)("Abnormal") > 0 Then
                        SBHtml.AppendLine(MakeNotificationCard("DivEMRAbnormal", "Abnormal Results", 1, DtInvestigationAlerts.Rows(0)("Abnormal"), "../EMR/InvestigationStatusView.aspx?From=CD&DoCode=" & DoCode & "&OPIP=OP&Type=ABNORMAL"))
                    End If
                    If DtInvestigationAlerts.Rows(0)("Panic") > 0 Then
                        SBHtml.AppendLine(MakeNotificationCard("DivEMRPanic", "Panic Results", 1, DtInvestigationAlerts.Rows(0)("Panic"), "../EMR/InvestigationStatusView.aspx?From=CD&DoCode=" & DoCode & "&OPIP=OP&Type=PANIC"))
                    End If
                End If
            End If

            Dim DtOutProcedure As New DataTable
            DtOutProcedure.Clear()
            ' The 90-day window is passed as Date values directly, not round-tripped through
            ' strings as in NS_GetNotifications.
            DtOutProcedure = ObjBlInvestigation.GetOutsideProcedure(DoCode, "", "", "", Date.Today.AddDays(-90), Date.Today, 1, "", "CD")

            Dim DvOutProcedure As New DataView(DtOutProcedure)
            ' ToTable(True, ...) keeps only distinct combinations of pd_code, pt_no and bmc_slno,
            ' so the card counts those combinations, not raw rows. For example, three rows of
            ' which two share all three values give a count of 2.
            DtOutProcedure = DvOutProcedure.ToTable(True, "pd_code", "pt_no", "bmc_slno")
            If DtOutProcedure.Rows.Count > 0 Then
                SBHtml.AppendLine(MakeNotificationCard("DivEMROutside", "Outside Results Ready", 0, DtOutProcedure.Rows.Count, "../EMR/OutsideProcedureList.aspx?From=CD&Type=OUTSIDEPRO&Docode=" & DoCode & ""))
            End If


            Dim ReadyForView As Integer = 0
            If Not IsNothing(DtInvestigationAlerts) Then
                If DtInvestigationAlerts.Rows.Count > 0 Then
                    ReadyForView = DtInvestigationAlerts.Rows(0)("Result")
                End If

            End If
            ' Written even when ReadyForView is 0, so the card is always present in the output.
            SBHtml.AppendLine(MakeNotificationCard("InvestigationResultView", "Ready to View Results", 0, ReadyForView, "../EMR/InvestigationStatusView.aspx?From=CD&DoCode=" & DoCode & "&VisitDate=" & CurrVsdDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)))

            Dim ObjBLRef As New Cylaza.Mediware.CAS.Domain.ReferenceBLL
            Dim MedicineCount As Integer = 0
            MedicineCount = ObjBLRef.CheckMedicineApprovalPendingCount(DoCode)
            If MedicineCount > 0 Then
                SBHtml.AppendLine(MakeNotificationCard("PendingMedicineApproval", "Pending Medicine Approval", 0, MedicineCount, "../EMR/PendingApproval.aspx?DoCode=" & DoCode & "&VisitDate=" & CurrVsdDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)))
            End If


            ' Always written with count 0; it is the only card here that passes True for
            ' RequireTitleOnPopup.
            SBHtml.AppendLine(MakeNotificationCard("DivNurseProcedure", "Pending Procedure Requisition", 0, 0, "../CareDesk/PendingProcedure.aspx?DoCode=" & DoCode & "&VisitDate=" & CurrVsdDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture), True))

            Dim ObjBLDoctor As New Cylaza.Mediware.CAS.Domain.DoctorBLL
            Dim CoFeesCount As Integer = 0
            Dim DtCoFesStatus As New DataTable
            ' The physiotherapy card is written only when the doctor's speciality, after trimming,
            ' is exactly "P"; its count is always 0.
            If ObjBLDoctor.GetDoctorSpeciality(DoCode).Trim = "P" Then
                SBHtml.AppendLine(MakeNotificationCard("PhysioResultView", "Physiotherapy List", 0, 0, "../EMR/PhysiotherapyListView.aspx?DoCode=" & DoCode & "&VisitDate=" & CurrVsdDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)))
            End If
            Dim ObjBLOutPatient As New Cylaza.Mediware.CAS.Domain.OutPatientBLL
            Dim DtInsuranceQuery As DataTable = ObjBLOutPatient.GetInsuranceQuery("CD", DoCode, "")
            ' The card counts rows in the insurance-query table for this doctor.
            If DtInsuranceQuery.Rows.Count > 0 Then
                SBHtml.AppendLine(MakeNotificationCard("InsQuery", "Insurance Queries", 0, DtInsuranceQuery.Rows.Count, "../EMR/InsuranceQueries.aspx?CallFrom=CD&DoCode=" & DoCode & ""))
            End If

            Response.Write(SBHtml.ToString)

        Catch ex As Exception
            ObjGeneral.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the pending requisition card for the hospital in the session when pending
    ''' procedures exist for the appointment date.
    ''' </summary>
    Private Sub CAS_GetNotifications(ByVal AppDate As String)
        Dim ObjGeneral As New GenFunction
        Dim DtNotification As New DataTable
        Dim SBHtml As New StringBuilder
        Try
            Dim CurrAppDate As Date
            If AppDate = String.Empty Then
                CurrAppDate = Date.Today
            Else
                ObjGeneral.ConvertToDate(AppDate, CurrAppDate, "dd/MM/yyyy")
            End If

            ' Session("HoCode").ToString() throws if the key is missing; that exception is caught
            ' and logged like any other, and nothing is written.
            Dim ObjBlReg As New Cylaza.Mediware.CAS.Domain.AppointmentBLL
            ' The query uses the appointment date (today when AppDate is empty). AppDate is also
            ' passed on in the link.
            DtNotification = ObjBlReg.GetPendingProcedures(CurrAppDate, Web.HttpContext.Current.Session("HoCode").ToString())
            If DtNotification.Rows.Count > 0 Then
                ' The link is relative to the current folder and carries AppDate as given, so an
                ' empty AppDate yields "AppDt=" even though the query used today.
                SBHtml.AppendLine(MakeNotificationCard("DivPendingRequest", "Pending Requisition", 0, DtNotification.Rows.Count, "PendingList.aspx?AppDt=" & AppDate, True))
            End If

            Response.Write(SBHtml.ToString)

        Catch ex As Exception
            ObjGeneral.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs no queries. When From is "PA" it writes three fixed cards with count 0, reusing the ids
    ''' PendingMedicineApproval and InvestigationResultView that CD_GetNotifications uses for
    ''' different captions; any other From writes an empty string.
    ''' </summary>
    Private Sub PA_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim ObjGeneral As New GenFunction
        Dim DtNotification As New DataTable
        Dim ObjBlPreAssessment As New Cylaza.Mediware.CAS.Domain.PAssessmentBLL
        Dim SBHtml As New StringBuilder
        Try
            Dim CurrVsdDate As Date
            ObjGeneral.ConvertToDate(VsdDate, CurrVsdDate, "dd/MM/yyyy")
            If From = "PA" Then
                SBHtml.AppendLine(MakeNotificationCard("PendingVerbalApproval", "Credit Limit Increase", 0, 0, "../PAssessment/CustomerLimitIncreaseList.aspx"))
                SBHtml.AppendLine(MakeNotificationCard("PendingMedicineApproval", "Limit Increase", 0, 0, "../PAssessment/AssessmentRateIncreaseList.aspx"))
                SBHtml.AppendLine(MakeNotificationCard("InvestigationResultView", "Stay Increase", 0, 0, "../PAssessment/AssessmentStayIncreaseList.aspx"))

            End If

            Response.Write(SBHtml.ToString)

        Catch ex As Exception
            ObjGeneral.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub LD_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim ObjGeneral As New GenFunction
        Dim DtNotification As New DataTable
        Dim SBHtml As New StringBuilder
        Try
            Dim DtNavMenus As New DataTable
            Dim ObjBLMenu As New Cylaza.Mediware.CAS.Domain.MenuBLL
            ' Loads the current user's menu entries for module "LD" from three session values; the
            ' washing card depends on which entries come back.
            DtNavMenus = ObjBLMenu.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "LD", "S", "")
            If DtNavMenus.Rows.Count > 0 Then
                ' The filter expression keeps rows whose CMENU_UNIQUEID is WASHINGSENDAPPROVAL;
                ' without such a row the method writes nothing at all, not even an empty string.
                Dim DrHavingWashingApprovalRole() As DataRow = DtNavMenus.Select("CMENU_UNIQUEID='WASHINGSENDAPPROVAL'")
                If DrHavingWashingApprovalRole.Count > 0 Then
                    Dim ObjBLRegistration As New Cylaza.Mediware.CAS.Domain.LaundryBLL
                    ' The hospital code is trimmed before the washing-list query.
                    DtNotification = ObjBLRegistration.GetWahingListforAcceptReject(Trim(Session("HoCode")))

                    If DtNotification.Rows.Count > 0 Then
                        SBHtml.AppendLine(MakeNotificationCard("Div_IDWashingRequests", "Washing Requests", 0, DtNotification.Rows.Count, "../Laundry/WashingRequestView.aspx"))
                    End If
                    ' This write sits inside the role check, unlike the other methods, where the
                    ' write always runs when no exception occurs.
                    Response.Write(SBHtml.ToString)
                End If
            End If


        Catch ex As Exception
            ObjGeneral.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' When From is "DL" it writes one fixed Dialysis Requests card with count 0 and runs no query;
    ''' any other From writes an empty string.
    ''' </summary>
    Private Sub DL_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim ObjGeneral As New GenFunction
        Dim DtNotification As New DataTable
        Dim ObjBlPreAssessment As New Cylaza.Mediware.CAS.Domain.PAssessmentBLL
        Dim SBHtml As New StringBuilder
        Try
            Dim CurrVsdDate As Date
            ObjGeneral.ConvertToDate(VsdDate, CurrVsdDate, "dd/MM/yyyy")
            If From = "DL" Then
                SBHtml.AppendLine(MakeNotificationCard("DialysisRequestView1", "Dialysis Requests", 0, 0, "../Dialysis/DialysisRequestView.aspx"))
            End If

            Response.Write(SBHtml.ToString)

        Catch ex As Exception
            ObjGeneral.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region


End Class
