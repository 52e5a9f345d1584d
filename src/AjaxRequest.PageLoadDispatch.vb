#Region "Imports"
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Math
Imports System.Web.Security
Imports System.Collections.Generic
Imports System.Collections
Imports System.Linq
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
#End Region

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The guard runs before the Try, so an absent or empty UserCode session value ends the
        ' request with the plain text "Session Expired." and nothing is logged. Len returns 0 for
        ' Nothing, so a missing key and an empty string are treated alike; any non-empty value
        ' lets dispatch continue, whatever it holds.
        If Len(Session("UserCode")) <= 0 Then Response.Write("Session Expired.") : Exit Sub

        ' GenFun is created outside the Try so the Catch block can log with it. Inside, it also
        ' parses the day-first date strings in the Treatment_Summary and IN-GetSchemeInfo
        ' branches.
        Dim GenFun As New GenFunction

        ' Every branch below runs inside this one Try, so an exception from any handler, or from
        ' reading a parameter, is logged and swallowed. The caller receives whatever was written
        ' before the failure, and this method adds no error text.
        Try

            ' Request(key) searches the query string, form, cookies and server variables in that
            ' order, so callers may send ReqType and the other values by GET or POST; a missing
            ' key yields Nothing. Only the first Case whose label equals ReqType runs. A missing
            ' or unknown ReqType matches no label, and the method ends without writing anything.
            Select Case Request("ReqType")

                Case "LD_SetMHCode"
                    ' The three values go through untouched: none are trimmed or checked here, so
                    ' a missing key reaches LD_SetMHCode as Nothing.
                    LD_SetMHCode(Request("MH_Code"), Request("CounterCode"), Request("countername"))
                Case "SetLLOUC"
                    ' The outlet setter reads the key MHCODE, a different spelling from the
                    ' MH_Code key read by LD_SetMHCode above.
                    SetLaundryOutlets(Request("MHCODE"))
                Case "LaundryStockRegister"
                    ' No request values are passed to LL_GetStockDetails from this branch.
                    LL_GetStockDetails()
                Case "BB-GetBagNumberList"
                    ' Only the exact value "NS" forwards Pt_No. Any other module value, including
                    ' a missing one, sends an empty string in its place, so one handler serves
                    ' both callers with Word as the search text.
                    If Request("module") = "NS" Then
                        BB_GetBagNumberList(Request("Word"), Request("Pt_No"))
                    Else
                        BB_GetBagNumberList(Request("Word"), "")
                    End If


                Case "NS-GetBagNumber"
                    ' This branch forwards the search text together with both the patient number
                    ' and the IP number. The bag-list branch above sends only the patient number.
                    NS_LoadBagNo(Request("Word"), Request("Pt_No"), Request("IpNo"))
                Case "NS_GetAnesthesiaType"
                    ' The NS lookups for anaesthesia type, unit and delivery type take no
                    ' arguments, so nothing from the request reaches them through this method.
                    NS_GetAnesthesiaType()
                Case "NS_getUnit"
                    NS_GetUnits()
                Case "NS-GetDeliveryType"
                    NS_GetDeliveryType()
                Case "Bbank_BleedingTypes"
                    ' From here most Bbank_ cases pass only the sWord search text, and they pass
                    ' it raw: untrimmed, and Nothing when the key is absent.
                    Bbank_BleedingTypes(Request("sWord"))
                Case "Bbank_BagSuppliers"
                    Bbank_BagSuppliers(Request("sWord"))
                Case "Bbank_BagsForScreening"
                    ' Parameter order is RackID, then Category, then the search text.
                    Bbank_BagsForScreening(Request("RackID"), Request("Category"), Request("sWord"))
                Case "Bbank_BloodGroups"
                    Bbank_BloodGroups(Request("sWord"))
                Case "Collection_CashCloseReceiptUsers"
                    ' The cash-close user lookup shares the single sWord pattern of the blood bank
                    ' lookups. So do SourceOfInformation, Agent and AppointmentDoctors.
                    Collection_CashCloseReceiptUsers(Request("sWord"))
                Case "Bbank_Racks"
                    Bbank_Racks(Request("sWord"))
                Case "SourceOfInformation"
                    SourceOfInformation(Request("sWord"))
                Case "Agent"
                    ' The ReqType label "Agent" calls AgentName, so the label and the handler name
                    ' differ.
                    AgentName(Request("sWord"))
                Case "AppointmentDoctors"
                    AppointmentDoctors(Request("sWord"))
                Case "Bbank_ComponentBagNos"

                    ' Unlike most branches, this one calls ToString().Trim() on each value, so
                    ' every key read here must be present. A missing key returns Nothing, ToString
                    ' throws, the Catch logs it and nothing is written. A present value such as "
                    ' A+ " reaches the handler as "A+".
                    Dim vsWord As String = Request("sWord").ToString().Trim()
                    Dim vComponentCode As String = Request("ComponentCode").ToString().Trim()
                    Dim vTypeCode As String = Request("TypeCode").ToString().Trim()
                    Dim vReqCode As String = Request("RequestCode").ToString().Trim()
                    Dim vBloodGroup As String = Request("BloodGroup").ToString().Trim()
                    Dim vCrossMatchRights As String = Request("CrossMatchRights").ToString().Trim()
                    ' The argument order is: search text, component, type, request, blood group
                    ' and cross-match rights, then the component-rights, all-component and
                    ' assigned-component values. All of them are trimmed strings.
                    Bbank_ComponentBagNos(vsWord, vComponentCode, vTypeCode, vReqCode, vBloodGroup, vCrossMatchRights, Request("ComponentRights").ToString().Trim(), Request("allComponent").ToString().Trim(), Request("assignedComponent").ToString().Trim())
                Case "Bbank_RequestedComponents"
                    ' The same trimming rule applies with four required keys: sWord, RequestCode,
                    ' ComponentRights and allComponent. The assignedComponent key is not read in
                    ' this branch.
                    Dim vsWord As String = Request("sWord").ToString().Trim()
                    Dim vReqCode As String = Request("RequestCode").ToString().Trim()
                    Bbank_RequestedComponents(vsWord, vReqCode, Request("ComponentRights").ToString().Trim(), Request("allComponent").ToString().Trim())
                Case "Bbank_GetAllDoctors"
                    ' The doctor, admit-reason, RBC type, lab tech, drug, nurse and dose lookups
                    ' that follow each forward sWord raw. Bbank_RBCTypes also adds CompCode, and
                    ' Bbank_BloodComponents puts ProcessDate before the search text.
                    Bbank_GetAllDoctors(Request("sWord"))
                Case "Bbank_GetAdmitReasons"
                    Bbank_GetAdmitReasons(Request("sWord"))
                Case "Bbank_BloodGroups"
                    Bbank_BloodGroups(Request("sWord"))
                Case "Bbank_RBCTypes"
                    Bbank_RBCTypes(Request("sWord"), Request("CompCode"))
                Case "Bbank_BloodComponents"
                    Bbank_BloodComponents(Request("ProcessDate"), Request("sWord"))
                Case "Bbank_LabTechs"
                    Bbank_LabTechs(Request("sWord"))
                Case "Bbank_GetDoctors"
                    Bbank_GetDoctors(Request("sWord"))
                Case "Bbank_RName"
                    Bbank_RName(Request("sWord"))
                Case "Bbank_DrugName"
                    Bbank_DrugName(Request("sWord"))
                Case "Bbank_Nurse"
                    Bbank_Nurse(Request("sWord"))
                Case "Bbank_NurseList"
                    Bbank_NurseList(Request("sWord"))
                Case "Bbank_Dose"
                    Bbank_Dose(Request("sWord"))
                Case "Bbank_Donors"
                    Dim vDtype As String = ""
                    ' Reading Length on the raw value means Dtype must be present; without it the
                    ' property access throws and the request is only logged. An empty Dtype leaves
                    ' vDtype as "", and a non-empty one is forwarded as is.
                    If Request("Dtype").Length > 0 Then
                        vDtype = Request("Dtype")
                    End If
                    Bbank_Donors(Request("sWord"), vDtype)
                Case "BBank_GetCamps"
                    ' The camp lookup forwards sWord raw, like the other blood bank searches.
                    BBank_GetCamps(Request("sWord"))
                Case "CSSD-GetProducts"
                    ' The CSSD and Laundry lookups below share a pattern: a Filter search text
                    ' plus a senderName value, both forwarded untouched to the named handler.
                    CSSD_GetProducts(Request("Filter"), Request("senderName"))
                Case "CSSD-Staff"
                    CSSD_Staff(Request("Filter"), Request("senderName"))
                Case "CSSD-GetMachines"
                    CSSD_GetMachines(Request("Filter"), Request("senderName"))
                Case "CSSD_GetBatchnos"
                    ' The batch-number lookup takes only Filter, with no senderName.
                    CSSD_GetBatchnos(Request("Filter"))
                Case "DT-LoaddietSummary"
                    ' The three keys pt_no, VISITIPNO and OPIP are forwarded as sent, with no
                    ' conversion.
                    DT_LoadDietSummary(Request("pt_no"), Request("VISITIPNO"), Request("OPIP"))
                Case "HouseKeeping-GetLocation"
                    ' A third value, ReturnFull, follows Filter and senderName and is passed as
                    ' the raw request string.
                    HouseKeeping_Locations(Request("Filter"), Request("senderName"), Request("ReturnFull"))
                Case "Laundry-GetTailorRate"
                    ' Rate lookups take a code pair rather than a search text: TailorCode with
                    ' ItemCode here, and VendorCode with ItemCode in Laundry-GetVendorRate.
                    Laundry_GetTailorRate(Request("TailorCode"), Request("ItemCode"))
                Case "Laundry-Tailors"
                    Laundry_Tailors(Request("Filter"), Request("senderName"))
                Case "Laundry-GetVendorRate"
                    Laundry_GetVendorRate(Request("VendorCode"), Request("ItemCode"))
                Case "Laundry-Vendors"
                    Laundry_Vendors(Request("Filter"), Request("senderName"))
                Case "Laundry-Employees-issueUniforms"
                    ' Three ReqTypes share Laundry_Employees and differ only in the slots they
                    ' fill. This one sends only Filter. Laundry-GetHRorHODnames adds type and
                    ' senderName, and Laundry-Employees adds DEPTcode as the first argument.
                    ' Unused slots receive "".
                    Laundry_Employees("", Request("Filter"), "", "")
                Case "Laundry-GetHRorHODnames"
                    Laundry_Employees("", Request("Filter"), Request("type"), Request("senderName"))
                Case "Laundry-Employees"
                    Laundry_Employees(Request("DEPTcode"), Request("Filter"), "", "")
                Case "Laundry-Departments"
                    ' Laundry-Departments reuses the department and nursing-station lookup with
                    ' type fixed to "D" and senderName fixed to "NA". Laundry-GetDEPT_NSnames
                    ' instead takes both from the request.
                    Laundry_GetDEPT_NSnames("D", Request("Filter"), "NA")
                Case "Laundry-GetUniformItems"
                    Laundry_GetUniformItems(Request("Filter"))
                Case "Laundry-DocNumbers"
                    ' The last argument is a single space, not an empty string. The type,
                    ' DEPTnsName and ProcessDate values come from the request unparsed.
                    Laundry_DocNumbers(Request("type"), Request("DEPTnsName"), Request("ProcessDate"), " ")
                Case "Laundry-GetItems"
                    ' Filter, Type and OuCode are passed in that order. Laundry-LoadItems below
                    ' takes Filter and cfrom instead.
                    Laundry_GetItems(Request("Filter"), Request("Type"), Request("OuCode"))
                Case "Laundry-LoadItems"
                    Laundry_LoadItems(Request("Filter"), Request("cfrom"))
                Case "Laundry-GetDEPT_NSnames"
                    Laundry_GetDEPT_NSnames(Request("type"), Request("Filter"), Request("senderName"))
                Case "Laundry-GetDeptOuNames"
                    Laundry_GetDeptOuNames(Request("type"), Request("Filter"), Request("senderName"))
                Case "DocSchedule"
                    ' DocSchedule routes to ScheduleView with the raw Date and Doctor strings; no
                    ' date parsing happens here.
                    ScheduleView(Request("Date"), Request("Doctor"))

                Case "AppDayView"

                    ' The settings object built by New is replaced at once by the one
                    ' GetHospitalSettings returns. The settings are fetched on every request of
                    ' this type, so a change in AppointmentMode takes effect on the next call.
                    Dim HosSettingsDTO As New HospitalSettingsDto
                    Dim SettingsBLL As New SettingsBLL
                    HosSettingsDTO = SettingsBLL.GetHospitalSettings()

                    ' AppointmentMode 0 selects the slot-based day view, the only one of the pair
                    ' that also receives TimeformatCAS. Any other value, such as 1, selects the
                    ' token-based day view with the same six request values.
                    If HosSettingsDTO.AppointmentMode = 0 Then
                        AppDayView(Request("Hospital"), Request("Date"), Request("Doctors"), Request("Page"), Request("DispCount"), Request("ScheduledDoctors"), HosSettingsDTO.TimeformatCAS)
                    Else
                        AppToken_DayView(Request("Hospital"), Request("Date"), Request("Doctors"), Request("Page"), Request("DispCount"), Request("ScheduledDoctors"))
                    End If

                Case "AppWeekView"

                    ' As for the day view, the settings are read again here. Mode 0 adds
                    ' TimeformatCAS, while the token week view gets only Hospital, Date, Doctors
                    ' and Page.
                    Dim HosSettingsDTO As New HospitalSettingsDto
                    Dim SettingsBLL As New SettingsBLL
                    HosSettingsDTO = SettingsBLL.GetHospitalSettings()

                    If HosSettingsDTO.AppointmentMode = 0 Then
                        AppWeekView(Request("Hospital"), Request("Date"), Request("Doctors"), Request("Page"), HosSettingsDTO.TimeformatCAS)
                    Else
                        AppToken_WeekView(Request("Hospital"), Request("Date"), Request("Doctors"), Request("Page"))
                    End If

                Case "AppMonthView"

                    ' For the month view, neither branch receives Hospital or the time format.
                    ' Mode 0 calls AppCalendarView and any other value calls
                    ' AppToken_CalendarView, both with Date, Doctors and Page.
                    Dim HosSettingsDTO As New HospitalSettingsDto
                    Dim SettingsBLL As New SettingsBLL
                    HosSettingsDTO = SettingsBLL.GetHospitalSettings()

                    If HosSettingsDTO.AppointmentMode = 0 Then
                        AppCalendarView(Request("Date"), Request("Doctors"), Request("Page"))
                    Else
                        AppToken_CalendarView(Request("Date"), Request("Doctors"), Request("Page"))
                    End If

                Case "CopyAppointment"
                    ' Eight raw values are passed: AppSerial and AppLhCode identify the source
                    ' appointment, followed by the target doctor, date, time, token and schedule,
                    ' plus CopyMode. CopyAppointmentRadio further down takes the same list with
                    ' Equipment in place of Doctor.
                    CopyAppointment(Request("AppSerial"), Request("AppLhCode"), Request("Doctor"), Request("Date"), Request("Time"), Request("Token"), Request("Schedule"), Request("CopyMode"))
                Case "AppointmentInfo"
                    ' The appointment-info lookups for general, radiology, physio, dialysis and
                    ' ayurveda screens all take the same AppSerial, AppLhCode and Schedule triple;
                    ' they differ only in the handler called.
                    GetAppointmentInfo(Request("AppSerial"), Request("AppLhCode"), Request("Schedule"))
                Case "createappointmentfrompending"
                    ' Unlike CopyAppointment, this call carries a patient name and ptno but no
                    ' doctor or copy mode. Date, Time, Token and Schedule stay raw strings.
                    Createappointmentfrompending(Request("AppSerial"), Request("AppLhCode"), Request("PatientName"), Request("Date"), Request("ptno"), Request("Time"), Request("Token"), Request("Schedule"))
                Case "GetDateTime"
                    ' Both GetDateTime and EMR-GetDateTime take no request values.
                    GetDateTime()
                Case "CA-LoadObservationNotes"
                    ' The observation-notes loader gets only the ONNSLNO value, forwarded raw.
                    CA_LoadObservationNotes(Request("ONNSLNO"))
                '=========================EMR Module==============================================
                Case "EMR-GetDateTime"
                    EMR_GetDateTime()
                Case "EMR-Op-App"
                    ' Screen decides both the handler and the source of the doctor code. For "Ip",
                    ' a non-empty IpDocode from the request wins. Because VB compares Nothing as
                    ' equal to "", a missing IpDocode also falls back to the session DoCode. EMPL,
                    ' EMPA and every other Screen value always use the session DoCode and pass
                    ' Screen, Date and an empty fourth argument; the final fallback also forwards
                    ' CallFrom.
                    If Request("Screen") = "Ip" Then
                        If Request("IpDocode") <> "" Then
                            EMR_GetIp_List(Request("IpDocode"), Request("Filter"))
                        Else
                            EMR_GetIp_List(Session("DoCode"), Request("Filter"))
                        End If

                    ElseIf Request("Screen") = "EMPL" Then
                        EMR_GetEmpanelledRequestList(Session("DoCode"), Request("Screen"), Request("Date"), "")

                    ElseIf Request("Screen") = "EMPA" Then
                        EMR_GetEmpanelledAdmitList(Session("DoCode"), Request("Screen"), Request("Date"), "")
                    Else
                        ''added on 26-10-2018
                        EMR_GetOp_App_List(Session("DoCode"), Request("Screen"), Request("Date"), "", Request("CallFrom"))
                    End If
                Case "MRD-IP-List"
                    ' MRD-IP-List reads IpDocode only from the request, with no session fallback,
                    ' unlike the Ip screen above.
                    MRD_GetIp_List(Request("IpDocode"), Request("Filter"))
                Case "Dictionary"
                    ' Val turns CurPos into a Double from its leading digits: "15" gives 15,
                    ' "15px" gives 15, and a missing or non-numeric value gives 0 rather than
                    ' throwing.
                    EMR_Dictionary(Request("Word"), Request("TextObj"), Val(Request("CurPos")))
                Case "Templates"
                    ' TemplateType is placed ahead of the same Word, TextObj and numeric CurPos
                    ' that Dictionary uses.
                    EMR_Templates(Request("TemplateType"), Request("Word"), Request("TextObj"), Val(Request("CurPos")))
                Case "DS-LoadRefferaldoctorList"
                    DS_GetRefferalDoctorList(Request("filter"))
                Case "EMR-LoadFav"
                    ' The doctor code here comes from the session DoCode rather than from the
                    ' request. EmrType goes through Val, so a missing value becomes 0, while
                    ' Filter, Type and PrevHisLd stay raw.
                    EMR_LoadFavourites(Session("DoCode"), Val(Request("EmrType")), Request("Filter"), Request("Type"), Request("PrevHisLd"))

                Case "EMR-AddToFav"
                    ' Add and remove share one handler. The third argument is 0 for add, together
                    ' with the numeric Order, and 1 for remove, with the order fixed at 0. Both
                    ' take DoCode from the request, not the session.
                    EMR_AddRemoveFav(Request("DoCode"), Request("SlNo"), 0, Val(Request("Order")))
                Case "EMR-RemoveFav"
                    EMR_AddRemoveFav(Request("DoCode"), Request("SlNo"), 1, 0)
                Case "EMR-AddItem"
                    ' EmrType, Item and EdnRepKey are forwarded as raw strings; EmrType is not
                    ' converted with Val here, unlike in EMR-LoadFav.
                    EMR_AddItem(Request("EmrType"), Request("Item"), Request("EdnRepKey"))
                Case "EMR-ExtAdmission"
                    ' The extended admission takes VisitNo, DocCode, PTNo and VisitDate. The
                    ' cancel branch below needs only VisitNo and DocCode.
                    EMR_ExtAdmission(Request("VisitNo"), Request("DocCode"), Request("PTNo"), Request("VisitDate"))
                Case "EMR-ExtAdmissionCancel"
                    EMR_ExtAdmissionCancel(Request("VisitNo"), Request("DocCode"))
                Case "EMR-LoadRefDoctors"
                    EMR_LoadRefDoctors(Request("Filter"), Request("Reffhosp"))
                Case "EMR-LoadRequestDoctor"
                    ' The request-doctor lookup narrows by ReffId, Department, Hospital and
                    ' DoctorCode on top of Filter, all passed raw.
                    EMR_LoadRequestDoctor(Request("Filter"), Request("ReffId"), Request("Department"), Request("Hospital"), Request("DoctorCode"))
                Case "EMR-LoadEmpanelledProgressnotes"
                    EMR_LoadEmpanelledProgressnotes(Request("PTNo"), Request("EacSlno"), Request("DocCode"))
                Case "Allergy"
                    ' OraConn is read from the request and forwarded as a plain string, like in
                    ' the medicine branches below.
                    EMR_Allergy(Request("Word"), Request("TextObj"), Request("OraConn"))
                Case "EMR-InvFav"
                    EMR_InvFav(Request("PdCode"), Request("DoCode"), Request("Mode"), Request("ConsultType"), Request("CoCode"))
                Case "EMR-GetDiagnosisList"
                    ' Eight raw values are forwarded, in the order DoCode, Favourite, Filter,
                    ' Mode, PtNo, VisitNo, OPIP and EntryMode.
                    EMR_GetDiagnosisList(Request("DoCode"), Request("Favourite"), Request("Filter"), Request("Mode"), Request("PtNo"), Request("VisitNo"), Request("OPIP"), Request("EntryMode"))
                Case "EMR-GetMedicine"

                    ' Len of Nothing is 0, so a missing GenericCode and an empty one both send ""
                    ' here. The two calls differ only in that fifth argument, so the handler never
                    ' sees Nothing for GenericCode, while the other eleven values still go through
                    ' raw.
                    If Len(Request("GenericCode")) > 0 Then
                        EMR_GetMedicineList(Request("DoCode"), Request("Favourite"), Request("Filter"), Request("Mode"), Request("GenericCode"), Request("PharmacyCode"), Request("ConsultType"), Request("HideNonSaleItem"), Request("AccessFrom"), Request("SchemeCode"), Request("Insured"), Request("OraConn"))
                    Else
                        EMR_GetMedicineList(Request("DoCode"), Request("Favourite"), Request("Filter"), Request("Mode"), "", Request("PharmacyCode"), Request("ConsultType"), Request("HideNonSaleItem"), Request("AccessFrom"), Request("SchemeCode"), Request("Insured"), Request("OraConn"))
                    End If

                Case "EMR-GetExternalMedicine"
                    ' Mode "GENERIC" forces the any-where search flag to False and the generic
                    ' code to "". Any other Mode forwards AnyWhereSearch and GenericCode from the
                    ' request.
                    If Request("Mode") = "GENERIC" Then
                        EMR_GetExternalMedicineList(Request("DoCode"), Request("Favourite"), Request("Filter"), Request("Mode"), False, "", Request("OraConn"))
                    Else
                        EMR_GetExternalMedicineList(Request("DoCode"), Request("Favourite"), Request("Filter"), Request("Mode"), Request("AnyWhereSearch"), Request("GenericCode"), Request("OraConn"))
                    End If

                Case "EMR-CompaintExamItemList"
                    EMR_CompaintExamItemList(Request("Word"), Request("Type"))
                Case "EMR-CompaintExamTemplate"
                    ' The template variant adds From and DoCode to the Word and Type pair used by
                    ' the item list above.
                    EMR_CompaintExamTemplate(Request("Word"), Request("Type"), Request("From"), Request("DoCode"))
                Case "EMR-GetFrequency"
                    ' MultiDosage and PrescRegLang are forwarded raw. EMR_PrescFrequencies later
                    ' calls a separate handler that also takes DoCode, bFavourite and ConsultType.
                    EMR_FrequencyList(Request("Filter"), Request("MultiDosage"), Request("PrescRegLang"))
                Case "EMR-FrequencyListIP"
                    EMR_IPFrequencyList(Request("Filter"), Request("DoCode"), Request("bFavourite"), Request("ConsultType"))
                Case "EMR-GetUOM"
                    ' The UOM, route, fluid type and remarks lookups each take Filter only, except
                    ' remarks, which also takes PrescRegLang.
                    EMR_UOMList(Request("Filter"))
                Case "EMR-GetRoute"
                    EMR_RouteList(Request("Filter"))
                Case "EMR-GetFluidTypes"
                    EMR_FluidTypeList(Request("Filter"))
                Case "EMR-GetRemarks"
                    EMR_RemarksList(Request("Filter"), Request("PrescRegLang"))
                Case "EMR-PatientEducation"
                    ' Val makes a missing, zero or non-numeric FileType equal to 0, which takes
                    ' the first branch and passes the literal 0; for example, "2" goes to the
                    ' second branch as 2. ShareType goes through Val in both branches.
                    If Val(Request("FileType")) = 0 Then
                        EMR_PatientEducation(Request("DoCode"), Val(Request("ShareType")), 0, Request("Filter"))
                    Else
                        EMR_PatientEducation(Request("DoCode"), Val(Request("ShareType")), Val(Request("FileType")), Request("Filter"))
                    End If
                Case "EMR-Past_Personal_History"
                    ' Both history lookups pass objId alongside Filter, as received.
                    EMR_Past_Personal_History(Request("Filter"), Request("objId"))
                Case "EMR-Family_History"
                    EMR_Family_History(Request("Filter"), Request("objId"))
                Case "EMR-LoadTreatment_Sum"
                    ' This branch calls the business object directly and writes the string it
                    ' returns straight to the response. It is one of only two places in this
                    ' method that write output themselves.
                    Dim OpConsultBLL As New OpConsultBLL
                    ' Both VisitSlNo and VisitSlno are read; ASP.NET request collections match
                    ' keys case-insensitively, so they resolve to the same value. The fourteenth
                    ' argument is fixed to "D", and every other value is a raw request string.
                    Response.Write(OpConsultBLL.EMR_LoadTreatment_Sum(Request("pt_no"), Request("DoCode"), Request("opn_key"), Request("MultiVitals"), Request("VisitSlNo"), Request("ExmSum"), Request("HIDEPRESCRIPTION"), Request("VisitDate"), Request("EX"), Request("HospId"), Request("From"), Request("VisitSlno"), Request("Mode"), "D", Request("Cmodule"), Request("PrescCapital")))
                Case "EMR-LoadRefHospitals"
                    EMR_LoadRefHospitals(Request("Filter"))
                Case "Treatment_Summary"
                    ''added on 05_09_2011 
                    Dim InPatientBLL As New InPatientBLL
                    If InPatientBLL.IsMigratedData(Request("pt_no"), Request("Ipno")) = "Y" Then
                        IpMigratedData(Request("pt_no"), Request("Ipno"))
                        Exit Sub
                    End If
                    ' IpDate starts at Date's default value and is passed to ConvertToDate with
                    ' the format "dd/MM/yyyy". That format reads the first two digits as the day
                    ' and the next two as the month.
                    Dim IpDate As Date
                    GenFun.ConvertToDate(Request("IpDate"), IpDate, "dd/MM/yyyy")
                    ' Only the date is converted; the patient number, doctor code and opn_key
                    ' reach Treatment_Summary as raw strings.
                    Treatment_Summary(Request("pt_no"), Request("DoCode"), Request("opn_key"), IpDate)
                Case "EMR-LoadTreatment_Sum_Relation"
                    EMR_LoadTreatment_Sum_Relation(Request("pt_no"))
                Case "EMR-LoadPatientInfo"
                    EMR_LoadPatientInfo(Request("pt_no"), Request("Type"))
                Case "EMR-CalcToatalMedCount"
                    ' The handler runs only when both FreqCode and Period are non-empty. And
                    ' evaluates both sides, and VB compares a missing value (Nothing) as equal to
                    ' "", so a request lacking either one writes nothing. Dosage goes through Val,
                    ' so "1.5" becomes 1.5 and a blank becomes 0.
                    If Request("FreqCode") <> "" And Request("Period") <> "" Then
                        EMR_CalcToatalMedCount(Request("FreqCode"), Val(Request("Dosage")), Request("Period"), Request("PeriodType"), Request("GenCode"), Request("ItemCode"), Request("UnitCode"))
                    End If
                Case "EMR-GetUser"
                    EMR_GetUser(Request("sWord"))
                Case "EMR-PatientFile"
                    ' The patient-file branches take patient and visit numbers, or in the deletion
                    ' case a filepath string, exactly as sent; this method does no checking on
                    ' them.
                    PatientFile(Request("PT_NO"), Request("physlno"))
                Case "EMR-InsPatientFile"
                    InsPatientFile(Request("PT_NO"), Request("VisitNo"))
                Case "EMR-InsPatientFileDeletion"
                    InsPatientFileDeletion(Request("filepath"))
                Case "EMR-GetDoctor"
                    ' EMR_DoctorList receives Word, ReqDoCode, VstType and Favourite here;
                    ' NS-GetDoctorList below calls it with fixed values in the last three slots.
                    EMR_DoctorList(Request("Word"), Request("ReqDoCode"), Request("VstType"), Request("Favourite"))
                Case "BB-GetDoctor"
                    BB_DoctorList(Request("Word"))
                Case "EMR_RadDoctorList"
                    EMR_RadDoctorList(Request("Filter"), Request("CallFrom"))
                Case "EMR-ActiveGetDoctor"
                    EMR_ActiveDoctorList(Request("Word"))
                Case "EMR-GetOPNotesDoctor"
                    ' The OP-notes doctor lookup adds Dept, SurCode and Anasthcode to the search
                    ' word.
                    EMR_OPNotesDoctorList(Request("Word"), Request("Dept"), Request("SurCode"), Request("Anasthcode"))
                Case "EMR-GetOPNotesTemplate"
                    EMR_OPNotesTemplates(Request("Type"), Request("SurCode"))
                Case "EMR-GetMedCategory"
                    EMR_MedCategoryList(Request("Word"))
                Case "EMR-LoadCertificate"
                    EMR_LoadCertificate(Request("PT_NO"))
                Case "EMR_GetNationality"
                    ' A missing NC_CODE is turned into "" before the call, so the handler never
                    ' receives Nothing for it; sWord is still passed raw.
                    Dim NcCode As String = If(Not IsNothing(Request("NC_CODE")), Request("NC_CODE"), "")
                    EMR_NationalityList(Request("sWord"), NcCode)

                Case "EMR_GetDistrict"
                    ' The registration lookups from here to the marital-status case pass sWord
                    ' raw. Religion and marital status also forward Orderby, and relations
                    ' forwards both Orderby and Ctrl.
                    EMR_DistrictList(Request("sWord"))
                Case "EMR_GetCity"
                    EMR_CityList(Request("sWord"))
                Case "EMR_GetState"
                    EMR_GetState(Request("sWord"))
                Case "EMR_GetReligion"
                    EMR_ReligionList(Request("sWord"), Request("Orderby"))
                Case "EMR_GetOrganisation"
                    EMR_OrganisationList(Request("sWord"))
                Case "EMR_GetBloodGroup"
                    EMR_BloodGroupList(Request("sWord"))
                Case "EMR_GetSourceInfo"
                    EMR_SourceInfoList(Request("sWord"))
                Case "EMR_GetFNationality"
                    EMR_FNationalityList(Request("sWord"))
                Case "EMR_GetRelations"
                    EMR_RelationsList(Request("sWord"), Request("Orderby"), Request("Ctrl"))
                Case "EMR_GetTPAName"
                    EMR_TPANameList(Request("sWord"))
                Case "EMR_GetPolicyName"
                    EMR_PolicyNameList(Request("sWord"))
                Case "EMR_GetinOrganisation"
                    EMR_inOrganisationList(Request("sWord"))
                Case "EMR_GetInsurance"
                    EMR_InsuranceList(Request("sWord"))
                Case "EMR_GetScheme"
                    EMR_SchemeList(Request("sWord"))
                Case "EMR_GetOccupation"
                    EMR_OccupationList(Request("sWord"))
                Case "EMR_GetMaritalStatus"
                    EMR_MaritalStatusList(Request("sWord"), Request("Orderby"))
                Case "EMR-NursesAssessment"
                    ' The EMR- and ER- variants share EMR_NursesAssessment. The EMR request
                    ' supplies DoCode and HoCode, while the ER request supplies SelDoCode and
                    ' Mhcode in the same two positions.
                    EMR_NursesAssessment(Request("pt_no"), Request("DoCode"), Request("opn_key"), Request("HoCode"))
                Case "ER-NursesAssessment"
                    EMR_NursesAssessment(Request("pt_no"), Request("SelDoCode"), Request("opn_key"), Request("Mhcode"))
                Case "EMR-EyeExamSummary"
                    ' The eye-exam summary takes an extra Type value that the EMR-EyeExaminSummary
                    ' branch below does not.
                    EMR_EyeExamSummary(Request("pt_no"), Request("DoCode"), Request("VisitNo"), Request("Type"))
                Case "EMR-EyeExaminSummary"
                    EMR_EyeExaminSummary(Request("pt_no"), Request("DoCode"), Request("VisitNo"))
                Case "EMR-Gynecology"
                    EMR_GynecSummary(Request("pt_no"), Request("VisitNo"), Request("opnkey"), Request("DoCode"))
                Case "EMR-Infertility"
                    ' The infertility summary receives the same four values as the gynecology one,
                    ' plus an empty fifth argument.
                    EMR_InfertilitySummary(Request("pt_no"), Request("VisitNo"), Request("opnkey"), Request("DoCode"), "")
                Case "EMR-GetImmnRemarks"
                    ' CurPos goes through Val as in Dictionary, so a missing or non-numeric
                    ' position becomes 0.
                    EMR_GetImmnRemarks(Request("ImmnSlno"), Request("sWord"), Request("TextObj"), Val(Request("CurPos")))
                Case "EMR_PhysioTherapy"
                    ' Neither physiotherapy call passes any request value.
                    EMR_PhysioTherapy()
                Case "EMR_PhysioTherapyDet"
                    EMR_PhysioTherapyDet()
                Case "EMR_IPAdmissionList"
                    EMR_IPAdmissionList(Request("ip_no"))
                Case "EMR_OtherAdviceTemplate"
                    EMR_OtherAdviceTemplate(Request("Type"))
                Case "EMR-GetDocSignature"
                    GetDocSignature(Request("Docode"))
                Case "EMR-GetDocSignatureforInvst"
                    GetDocSignatureforInvst(Request("Docode"))
                Case "EMR-DiagFav"
                    ' IcdCode, DoCode, Version and Mode are forwarded raw.
                    EMR_DiagFav(Request("IcdCode"), Request("DoCode"), Request("Version"), Request("Mode"))
                Case "EMR-AssesmentPlan"
                    EMR_AssesmentPlan(Request("IpNo"), Request("EdnType"))
                Case "EMR-GetSpeciality"
                    EMR_GetSpeciality(Request("dpcode"), Request("Word"))
                Case "EMR-GetHeadofDepartment"
                    EMR_GetHeadofDepartment(Request("SpCode"), Request("Word"))
                Case "EMR_Physession"
                    EMR_Physession(Request("Word"))
                Case "EMR-Physiotherapists"
                    EMR_PhysiotheraptDoctorList(Request("Word"), Request("UserCode"))
                Case "EMR-DiagnosisPOA"
                    ' The element ids txtID, hdnID and hdnTXT travel with the search word, as the
                    ' caller sends them.
                    EMR_DiagnosisPOAList(Request("Word"), Request("txtID"), Request("hdnID"), Request("hdnTXT"))
                Case "EMR_GetEMRTemplates"
                    ' The template list uses the session DoCode instead of a request value.
                    GetEMRTemplates(Request("TemplateType"), Request("Word"), Session("DoCode"))
                Case "EMR_DeleteEMRTemplate"
                    DeleteEMRTemplates(Request("TemplateSlNo"))

                Case "MRD-RequestedChartList"
                    ' The key read is OuletCode, spelled as the caller sends it; SheduleDate is
                    ' likewise read under that spelling.
                    MRD_RequestedChartList(Request("SheduleDate"), Request("DoCode"), Request("OuletCode"), Request("Recomnby"))
                Case "MRD-MissingChartReasonList"
                    MRD_MissingChartReasonList(Request("Word"), Request("ReffId"), Request("RSCODEID"))

                Case "NS-PatientList"
                    ' NS-PatientList passes "" for the nursing station, while NS-PatientList-OU-NS
                    ' forwards NS_Code in that slot.
                    NS_GetInpatientList(Request("Ou_Code"), "")
                Case "NS-RelieveRequest"
                    NS_RelieveRequest()
                Case "NS-LoadBloodComponent"
                    NS_LoadBloodComponents(Request("sWord"))
                Case "NS-LoadBloodBankDetails"
                    ' The bag-details load takes sWord with both patient identifiers, in the same
                    ' order as NS-GetBagNumber.
                    NS_LoadBagDetails(Request("sWord"), Request("Pt_No"), Request("IpNo"))
                Case "NS-RelieveRequestClose"
                    NS_RelieveRequestClose()
                Case "NS-RelieveRequestList"
                    ' The open and completed relieve-request lists take the same Ou_Code and
                    ' Filter pair.
                    NS_RelieveRequestList(Request("Ou_Code"), Request("Filter"))
                Case "NS-RelieveRequestCompletedList"
                    NS_RelieveRequestCompletedList(Request("Ou_Code"), Request("Filter"))
                Case "NS-BedStatus"
                    ' IsNothing is True only when the key is absent, so presence, not content,
                    ' decides each path: an empty BedOccup or Rc_Code is still forwarded as "".
                    ' BedOccup is forwarded when present. Rc_Code takes precedence over CallFrom,
                    ' and at most one of the two is passed, with the other slot set to "". For
                    ' example, Rc_Code=R1 with CallFrom=X passes "R1" and "", and X is dropped.
                    If Not IsNothing(Request("BedOccup")) Then
                        If Not IsNothing(Request("Rc_Code")) Then
                            NS_GetBedStatus(Request("Ou_Code"), Request("Rc_Code"), "", Request("BedOccup"), Request("NsCode"))
                        ElseIf Not IsNothing(Request("CallFrom")) Then
                            NS_GetBedStatus(Request("Ou_Code"), "", Request("CallFrom"), Request("BedOccup"), Request("NsCode"))
                        Else
                            NS_GetBedStatus(Request("Ou_Code"), "", "", Request("BedOccup"), Request("NsCode"))
                        End If
                    Else
                        ' The same precedence applies without BedOccup, which is then "" in the
                        ' fourth position. Ou_Code and NsCode are forwarded on all six paths.
                        If Not IsNothing(Request("Rc_Code")) Then
                            NS_GetBedStatus(Request("Ou_Code"), Request("Rc_Code"), "", "", Request("NsCode"))
                        ElseIf Not IsNothing(Request("CallFrom")) Then
                            NS_GetBedStatus(Request("Ou_Code"), "", Request("CallFrom"), "", Request("NsCode"))
                        Else
                            NS_GetBedStatus(Request("Ou_Code"), "", "", "", Request("NsCode"))
                        End If
                    End If
                Case "NS_SetOutLet"
                    NS_SetOutLet(Request("Out_Code"))

                Case "NS-BedTypeSearch"
                    ' Both locals start as "", and the Catch resets only vPtNo. An absent key does
                    ' not throw: Request returns Nothing, so vPtNo or vRtCode then ends up as
                    ' Nothing rather than "".
                    Dim vPtNo As String = ""
                    Dim vRtCode As String = ""
                    Try
                        vPtNo = Request("ptno")
                        vRtCode = Request("RtCode")
                    Catch ex As Exception
                        vPtNo = ""
                    End Try
                    ' The argument order is Seach_Data, callfrom, ptno, AllBed, NsCode and RtCode;
                    ' Seach_Data is read under that spelling.
                    NS_BedTypeSearch(Request("Seach_Data"), Request("callfrom"), vPtNo, Request("AllBed"), Request("NsCode"), vRtCode)

                Case "NS-BedReleaseByStanderBeds"
                    NS_BedReleaseByStanderBeds(Request("IPNO"), Request("Seach_Data"), Request("ptno"))


                Case "NS_SetNSCodeSelect"
                    NS_SetNSCodeSession(Request("NS_Code"))


                Case "NS-PatientList-OU-NS"
                    NS_GetInpatientList(Request("Ou_Code"), Request("NS_Code"))
                Case "NS-GetVisitList"
                    NS_GetVisitTypeList(Request("VisWord"))
                Case "NS-GetCategoryList"
                    NS_GetCategoryList(Request("labCode"), Request("searchval"))
                Case "NS-GetProcedureList"
                    ' Seven raw values are passed; favChkd and ConsultType come last.
                    NS_GetProcedureList(Request("CatCode"), Request("oucode"), Request("searchval"), Request("shortnm"), Request("DoCode"), Request("favChkd"), Request("ConsultType"))
                Case "NS-GetNurseProcedureList"
                    NS_GetNurseProcedureList(Request("OuCode"), Request("searchval"))
                Case "NS-GetProcedureTime"
                    NS_GetProcedureTime(Request("searchval"))
                Case "NS-GetEquipProcedureList"
                    NS_GetEquipProcedureList(Request("Word"))
                Case "NS-GetMultiProcedureList"
                    NS_GetMultiProcedureList(Request("Word"))
                Case "NS-GetDiscountAuthority"
                    NS_GetDiscountAuthority(Request("Word"))
                Case "NS-GetDiscountCategory"
                    GetDiscountCategory(Request("Word"))

                Case "NS-GetMedicineList"
                    ' A missing or empty HideNonSaleItem is replaced by the Boolean False. Any
                    ' other value is forwarded as the raw string, and LooseStatus goes through in
                    ' both cases.
                    If Len(Request("HideNonSaleItem")) > 0 Then
                        NS_GetMedicineList(Request("PharmCode"), Request("searchval"), Request("GenCode"), Request("HideNonSaleItem"), Request("LooseStatus"))
                    Else
                        NS_GetMedicineList(Request("PharmCode"), Request("searchval"), Request("GenCode"), False, Request("LooseStatus"))
                    End If

                Case "NS-GetMedicineIV"
                    NS_GetMedicineIV(Request("Filter"))
                Case "NS-GetSurgeryType"
                    NS_GetSurgeryType(Request("Word"))
                Case "NS-GetSurgeryName"
                    NS_GetSurgeryName(Request("SurType"), Request("Word"))

                Case "NS-GetDoctorsList"
                    ' The doctors list takes DocType ahead of Word and Txid.
                    ' NS-GetActiveDoctorList instead narrows by DpCode.
                    NS_GetDoctorsList(Request("DocType"), Request("Word"), Request("Txid"))
                Case "NS-GetActiveDoctorList"
                    NS_GetActiveDoctorList(Request("Word"), Request("DpCode"))
                Case "NS-GetAnaesType"
                    NS_GetAnaesType(Request("Txid"), Request("Word"))
                Case "NS-GetDiagnosisList"
                    NS_GetDiagnosisList(Request("PtNo"), Request("IpNo"))
                Case "NS-GetDietTypeList"
                    NS_GetDietTypeList(Request("searchval"), Request("CsCode"))
                Case "NS-GetSupplyTimeListDietType"
                    ' The supply-time lookups both take DgCode; only the diet-type variant also
                    ' takes DietCode.
                    NS_GetSupplyTimeListDietType(Request("searchval"), Request("DietCode"), Request("DgCode"))
                Case "NS-GetSupplyTimeListExtraFoodType"
                    NS_GetSupplyTimeListExtraFoodType(Request("searchval"), Request("DgCode"))
                Case "NS-GetExtraFoodTypeList"
                    NS_GetExtraFoodTypeList(Request("searchval"), Request("DgCode"), Request("CsCode"))
                Case "NS-GetDoctorList"
                    ' NS-GetDoctorList reuses the EMR doctor lookup with ReqDoCode and VstType
                    ' empty and Favourite fixed to "N".
                    EMR_DoctorList(Request("Word"), "", "", "N")
                Case "NS-GetCallStatus"
                    NS_GetCallStatus(Request("Word"))
                Case "NS-GetEquipments"
                    NS_GetEquipments(Request("Word"))
                Case "NS-GetSalutationList"
                    NS_GetSalutationList(Request("UserCode"), Request("Filter"))
                Case "NS-LoadPatientInfo"
                    NS_LoadPatientInfo(Request("pt_no"), "")
                Case "NS-LoadBedDetails"
                    NS_LoadBedDetails(Request("BedNo"))
                Case "NS-GetSymptoms"
                    NS_GetSymptoms(Request("Filter"))
                    'Pharmacy stock updation
                Case "ST-GetPharMedStockList"
                    ' The stock lists take the outlet, pharmacy or store code in different
                    ' positions: pharmacy and store codes come first, while the outlet code comes
                    ' after searchval.
                    ST_GetPharMedStockList(Request("PhCode"), Request("searchval"))
                    ''''''''''''''' added stock 
                Case "ST-GetStoreMedStockList"
                    ST_GetStoreMedStockList(Request("StoreCode"), Request("searchval"))
                Case "ST-GetReceiptMarkingChildList"
                    ST_GetReceiptMarkingChildList(Request("ReqNo"))
                    ''''''''''''''' added Outlet stock
                Case "ST-GetOutletMedStockList"
                    ST_GetOutletMedStockList(Request("searchval"), Request("OutletCode"))
                    ' update the bach details of outlet
                Case "ST-GetOutletMedDetails"
                    ' The outlet batch details are keyed by MedCode, OutletCode and BatchType.
                    ST_GetOutletMedDetails(Request("MedCode"), Request("OutletCode"), Request("BatchType"))
                Case "ST-GetOutletListForDI"
                    ST_GetOutletListForDI(Request("Word"), Request("file"), Request("MHCODE"))
                Case "ST-GetMedicineListForDI"
                    ' HideSalable decides three arguments, not one. When it is non-empty, it is
                    ' forwarded together with mhcode and schcode. When it is missing or empty
                    ' (Nothing compares equal to ""), False and two empty strings are sent
                    ' instead, so mhcode and schcode are dropped even if present.
                    If Request("HideSalable") <> "" Then
                        ST_GetMedicineListForDI(Request("PharmCode"), Request("searchval"), Request("HideSalable"), Request("mhcode"), Request("schcode"))
                    Else
                        ST_GetMedicineListForDI(Request("PharmCode"), Request("searchval"), False, "", "")
                    End If
                Case "NS-GetInOutItemList"
                    NS_GetInOutItemList(Request("sWord"), Request("InOutType"))
                Case "NS-GetInOutItemListByField"
                    ' sField and sInOutKey are passed along with the search word.
                    NS_GetInOutItemListByField(Request("sWord"), Request("sField"), Request("sInOutKey"))
                Case "NS-GetCallLogPurpose"
                    NS_GetCallLogPurpose(Request("Filter"))

                Case "EMR_NurseList"
                    EMR_NurseList(Request("Word"), Request("NurCode"))

                Case "CR_ERDoctors"
                    ' The label CR_ERDoctors calls CD_LoadERDoctor, so the prefixes differ between
                    ' label and handler.
                    CD_LoadERDoctor(Request("Word"))

                Case "EMR_Anaesthasia"
                    ' The anaesthesia list gets an empty second argument and the TblFrom value
                    ' third.
                    EMR_AnaesthasiaList(Request("Word"), "", Request("TblFrom"))

                Case "EMR-GetWoundClosure"
                    ' The wound-closure, suture-material and surgical-procedure lookups pass Dept
                    ' after Word; the implants lookup passes Word only.
                    EMR_GetWoundClosure(Request("Word"), Request("Dept"))

                Case "EMR-GetStutureMaterial"
                    EMR_GetStutureMaterial(Request("Word"), Request("Dept"))

                Case "EMR-GetImplants"
                    EMR_GetImplants(Request("Word"))

                Case "EMR-GetSurProcedures"
                    EMR_GetSurProcedures(Request("Word"), Request("Dept"))

                Case "EMR-GetPreviousOpNotes"
                    EMR_GetPreviousOpNotes(Request("pt_no"), Request("DoCode"), Request("OPIP"))

                Case "NS-GetFrequency"
                    NS_FrequencyList(Request("Filter"))

                Case "NS-ProceudreFrequencyList"
                    NS_ProceudreFrequencyList(Request("Filter"))

                Case "CDGetCaredeskPatients"
                    ' The fourth argument is always empty. Doccode, Screen, Date, UserCode,
                    ' PageCode and TriageCat come from the request, with no session fallback for
                    ' the doctor.
                    CD_GetCareDeskpatients(Request("Doccode"), Request("Screen"), Request("Date"), "", Request("UserCode"), Request("PageCode"), Request("TriageCat"))

                Case "GET-DEPARTMENT"
                    Get_Department(Request("type"), Request("Filter"), Request("senderName"))

                Case "NS-GetDoctorListVerbal"
                    NS_GetDoctorListVerbal(Request("DoCode"), Request("Word"))

                    '=========================Radiologyy=============================================

                Case "SetBillCounterAndOutLet"
                    ' The label SetBillCounterAndOutLet calls RAD_SetBillCounterAndOutLet with
                    ' only BillCounter.
                    RAD_SetBillCounterAndOutLet(Request("BillCounter"))
                Case "RAD-GetRemarks"
                    RAD_GetRemarks(Request("Word"))

                Case "AppointmentInfoRadio"
                    GetAppointmentInfoRadio(Request("AppSerial"), Request("AppLhCode"), Request("Schedule"))
                    '=========================Physio=============================================

                Case "AppointmentInfoPhysio"
                    GetAppointmentInfoPhysio(Request("AppSerial"), Request("AppLhCode"), Request("Schedule"))

                Case "AppointmentInfoDialysis"
                    GetAppointmentInfoDialysis(Request("AppSerial"), Request("AppLhCode"), Request("Schedule"))
                Case "BB-ModuleWiseProcedure"
                    ' MoCode, Word and Outlet are forwarded raw.
                    GetModuleWiseProcedures(Request("MoCode"), Request("Word"), Request("Outlet"))

                Case "EMR-GetPrescTemplate"
                    ' The hospital code comes from the session HoCode, while the doctor code comes
                    ' from the request. EMR-LoadPrescTemplate passes the same four values to
                    ' GetPrescTemplates.
                    GetPrescTemplate(Request("Type"), Session("HoCode"), Request("DoCode"), Request("Filter"))

                Case "CopyAppointmentRadio"
                    CopyAppointmentRadio(Request("AppSerial"), Request("AppLhCode"), Request("Equipment"), Request("Date"), Request("Time"), Request("Token"), Request("Schedule"), Request("CopyMode"))

                Case "AppointmentInfoAyurveda"
                    GetAppointmentInfoAyurveda(Request("AppSerial"), Request("AppLhCode"), Request("Schedule"))

                Case "NS-RoomTypeSearch"
                    NS_RoomTypeSearch(Request("Seach_Data"))

                    '========================CAREDESK===============================================================
                Case "NS-RoomCategorySearch"
                    NS_RoomCategorySearch(Request("Seach_Data"), Request("Word"))
                Case "CD-GetUserWiseDoctorList"
                    GetUserWiseDoctorList(Request("UserCode"), Request("Filter"), Request("MHCode"))

                Case "NS-PatientFile"
                    NS_PatientFile(Request("PT_NO"))
                Case "EMR-LoadInvgstTemplate"
                    ' IsNot Nothing tests presence only, so a ShowAll key sent empty is forwarded
                    ' as "", while an absent key sends the Boolean False. The Specialcare branch
                    ' below follows the same rule.
                    If Request("ShowAll") IsNot Nothing Then
                        GetProcedureTemplates(Request("DoCode"), Request("ShowAll"))
                    Else
                        GetProcedureTemplates(Request("DoCode"), False)
                    End If
                Case "EMR-LoadSpecialcareTemplate"
                    If Request("ShowAll") IsNot Nothing Then
                        GetSpecialcareTemplates(Request("DoCode"), Request("ShowAll"))
                    Else
                        GetSpecialcareTemplates(Request("DoCode"), False)
                    End If
                Case "EMR-LoadPrescTemplate"
                    GetPrescTemplates(Request("Type"), Session("HoCode"), Request("DoCode"), Request("Filter"))
                Case "Al_GetExternalMedicine"
                    EMR_AllergyGetExternalMedicineList(Request("Word"), Request("TextObj"), Request("DoCode"))
                Case "EMR_GetPendingInvestigation"
                    EMR_GetPendingInvestigation(Request("ptno"), Request("docode"), Request("OPIP"), Request("Status"))
                Case "EMR_GetTemplateMedicines"
                    ' Seven raw values are forwarded, from TempCode through ConsultType.
                    GetTemplateMedicinesAll(Request("TempCode"), Request("DoCode"), Request("sWord"), Request("Mode"), Request("GenericCode"), Request("PharmacyCode"), Request("ConsultType"))
                Case "EMR_GETLoadLabResult"
                    ' FDate and TDate are passed as raw strings; no day-first parsing is done
                    ' here, unlike in IN-GetSchemeInfo.
                    LoadLabResult(Request("FDate"), Request("TDate"))
                Case "EMR_GetFavouriteProcResult"
                    EMR_GetFavouriteProcResult(Request("Ptno"), Request("DoCode"))
                Case "EMR_GetPatientPrevRemarks"
                    EMR_GetPatientPrevRemarks(Request("Ptno"), Request("DoCode"))
                Case "CD-GetNurseProcedureList"
                    GetNurseProcedureList(Request("Word"), Request("Type"))
                Case "EMR_GetDosageDesc"
                    LoadDosageDesc(Request("FMCode"), Request("Filter"))
                Case "GetPatient-Infectious-Disease"
                    ' The infectious-disease list receives PtNo with an empty second argument.
                    GetPatientInfecDesceaseList(Request("PtNo"), "")
                Case "GetPatient-Appoint-Notes"
                    ' bkslno goes through Val, so a missing booking number arrives as 0.
                    GetPatientAppointNotes(Request("PtNo"), Val(Request("bkslno")))
                Case "GetPatient-Cancelled-Appoint-Notes"
                    GetPatientCancelledAppointment(Request("ApBkSlNo"))
                Case "Get-Reference-Details"
                    GetReferenceDetails(Request("PtNo"), Request("VisitNo"))
                Case "EMR-GetPrescriptionTemplate"
                    EMR_GetPrescriptionTemplate(Request("Type"), Request("DoCode"))
                Case "LAB-GetLabOutlets"
                    LAB_GetLabOutlets(Request("Word"), Request("Txid"))
                Case "CSSD-GetStockableOutlet"
                    CSSD_GetStockableOutlet(Request("Word"))
                Case "CSSD-GetKitNames"
                    CSSD_GetKitNames(Request("Word"))
                Case "CSSD-GetBatchDetails"
                    ' Trim is called on the raw MedCode, so a missing MedCode throws and is only
                    ' logged; the ToString after it leaves the trimmed string unchanged.
                    ' CSSD-GetKitBatches treats kit the same way.
                    CSSD_GetBatchDetails(Request("MedCode").Trim().ToString(), Request("OuCode"), Request("Word"))
                Case "CSSD-GetKitforOutlets"
                    CSSD_GetKitforOutlets(Request("Outlet"), Request("Word"))
                Case "AV-GetTechnicianList"
                    AV_GetTechnicianList(Request("Word"))
                Case "CR-LoadDialysisMenu"
                    LoadDialysisMenu()
                Case "NS-GetGenericItems"
                    NS_GetGenericItems(Request("PharmCode"), Request("searchval"))
                Case "NS-GetCommonMedicine"
                    NS_GetCommonMedicine(Request("searchval"))
                Case "EMR_GetDosageQty"
                    GetDosageqty(Request("FrequencyCode"))
                Case "EMR_GetMedicineStatus"
                    ' IpNo and ItemCode are forwarded raw.
                    GetMedicineStatusCount(Request("IpNo"), Request("ItemCode"))
                Case "EMR_GetTemplateProcedures"
                    GetTemplateProcedure(Request("TempCode"))
                Case "EMR_GetTemplateIstructions"
                    GetTemplateInstructions(Request("TempCode"))
                Case "EMR-GetICDList"
                    EMR_GetICDList(Request("DoCode"), Request("Favourite"), Request("Filter"))

                Case "EMR-GetAllDepartment"
                    EMR_GetAllDepartment(Request("Word"))
                Case "EMR-GetAllDepartmentListRefReq"
                    EMR_GetAllDepartmentListRefReq(Request("Word"), Request("MhCode"))

                Case "LoadProcedureResultPage"
                    LoadProcedureResult(Request("PtNo"))
                Case "EMR-ReleaseUserAccessOnPatient"
                    ReleaseUserAccessOnPatient()
                Case "Bbank_BagTypes"
                    Bbank_BagTypes(Request("sWord"))
                Case "EMR-PatientFileDeletion"
                    EMR_PatientFileDeletion(Request("filepath"))
                Case "EMR-GetRadiologyTableTechnisionName"
                    EMR_GetRadiologyTableTechnisionName(Request("sword"))
                Case "EMR-GetAlltemplateMedicine"
                    ' As with EMR-GetMedicine, a missing or empty GenericCode becomes "", while
                    ' the other eight values pass raw. This call has no AccessFrom, SchemeCode or
                    ' Insured arguments.
                    If Len(Request("GenericCode")) > 0 Then
                        EMR_GetAllTemplateMedList(Request("DoCode"), Request("Favourite"), Request("Filter"), Request("Mode"), Request("GenericCode"), Request("PharmacyCode"), Request("ConsultType"), Request("HideNonSaleItem"), Request("OraConn"))
                    Else
                        EMR_GetAllTemplateMedList(Request("DoCode"), Request("Favourite"), Request("Filter"), Request("Mode"), "", Request("PharmacyCode"), Request("ConsultType"), Request("HideNonSaleItem"), Request("OraConn"))
                    End If

                Case "NS-GetPharmacy"
                    NS_GetPharmacy(Request("Word"), Request("PharmCode"))

                Case "EMR_getActiveDocList"
                    EMR_DeptWiseDoctorList(Request("Word"))

                Case "EMR_getActiveDocListRefReq"
                    ' The referral-request doctor list adds MhCode and RefType to the search word.
                    EMR_DeptWiseDoctorListRefReq(Request("Word"), Request("MhCode"), Request("RefType"))


                Case "EMR_ExternalDoctorList"
                    EMR_ExternalDoctorList(Request("Word"))
                Case "EMR-GetDoctorAndDepartmentList"
                    EMR_GetDoctorAndDepartmentList(Request("Word"))
                Case "EMR-GetDepartment"
                    EMR_GetDepartment(Request("Word"), Request("Favourite"))
                Case "EMR-GetSubMenuList"
                    EMR_GetSubMenuList(Request("Module"), Request("Word"))
                Case "EMR-GetWebMenuList"
                    EMR_GetWebMenuList(Request("Module"), Request("SubMenuId"), Request("Word"))
                Case "EMR-LoadAllergyAndPatientRemarkDetails"
                    ' Five raw values are passed; CallFrom and Visitdate come last.
                    EMR_LoadAllergyAndPatientAlertRemarkDetails(Request("PtNo"), Request("VisitNo"), Request("DoCode"), Request("CallFrom"), Request("Visitdate"))
                Case "NS_GetMedItemwiseBill"
                    ' Two outlet codes are sent, PharmOuCode and PharmDefaultOuCode, after ip_no
                    ' and itcode.
                    NS_GetMedItemwiseBill(Request("ip_no"), Request("itcode"), Request("PharmOuCode"), Request("PharmDefaultOuCode"))

                Case "EMR-GetCheckListMastPage"
                    EMR_GetCheckListMastPage(Request("Word"))

                Case "NS_GetSurSchDetl"
                    NS_GetSurSchDetl(Request("TbSlno"))

                Case "EMR-GetDoctorDefaultLabel"
                    EMR_GetDoctorDefaultLabel(Request("DoCode"))
                Case "EMR-GetPatientList"
                    EMR_GetPatientList(Request("searchval"))
                Case "EMR_PendingTasks"
                    EMR_PendingTasks(Request("TaskType"), Request("DoCode"), Request("PtNo"))
                Case "EMR_GetDoctorList"
                    EMR_GetDoctorList(Request("Filter"))
                Case "EMR_GetPIOption"
                    EMR_GetPIOption()
                Case "EMR-PatientFilelist"
                    PatientFileList(Request("Pt_no"), Request("Physlno"))
                Case "NS-GetNSWebUserRightList"
                    NS_GetNSWebUserRightList(Request("sWord"))
                Case "CD-GetProcedureList"
                    CD_GetProcedureList(Request("Filter"))
                Case "EMR-AgeGroupMedCheck"
                    EMR_AgeGroupMedCheck(Request("Pt_No"), Request("MedCode"))
                Case "LL_GetDepartmentOutlets"
                    ' SelectedIds is forwarded as a fourth raw value after type, Filter and
                    ' senderName.
                    LL_GetDepartmentOutlets(Request("type"), Request("Filter"), Request("senderName"), Request("SelectedIds"))
                Case "Bbank_BagNumbers"
                    ' The bag-number lookup pairs sWord with Status.
                    Bbank_BagNumbers(Request("sWord"), Request("Status"))
                Case "EMR-GetDynamicTemplateSavedData"
                    EMR_GetDynamicTemplateSavedData(Request("EcnKey"), Request("PgType"))
                Case "EMR_DynDischargeTemplate"
                    EMR_DynDischargeTemplate(Request("Type"), Request("DoCode"))
                Case "EMR_DiagnosisTemplate"
                    EMR_DiagnosisTemplate(Request("Type"))
                Case "PAssessment_Pattype"
                    PAssessment_pattype(Request("Filter"))
                Case "PAssessment_RoomCat"
                    PAssessment_RoomCat(Request("Filter"))
                Case "Laundry-HKEmployee"
                    Laundry_HKEmployee(Request("Filter"))
                Case "EMR_SetHoCode"
                    EMR_SetHoCode(Request("HoCode"))

                Case "PS_GenericItemlisT"
                    ' One handler serves three generic-list requests, and its third argument names
                    ' the kind of code sent: "IN" with StCode, "SU" with itCode and "GC" with
                    ' CMCode, each alongside the strsrc search text.
                    GetItemWiseGenericList(Request("StCode"), Request("strsrc"), "IN")
                Case "PS_GenericItemlisIT"
                    GetItemWiseGenericList(Request("itCode"), Request("strsrc"), "SU")

                Case "PS_GenericItemlisCM"
                    GetItemWiseGenericList(Request("CMCode"), Request("strsrc"), "GC")

                Case "NS-GetNursingStation"
                    LoadNursingStation(Request("Word"))
                Case "NS-GetUsers"
                    LoadUsersList(Request("Word"))
                Case "CSSD-GetKitBatches"
                    CSSD_GetKitBatches(Request("kit").Trim().ToString(), Request("Word"), Request("senderName"))
                Case "CSSD-GetSterilizedKits"
                    CSSD_GetSterilizedKits(Request("Filter"))

                Case "IPAdmSrch_InsuranceList"
                    IPAdmSrch_InsuranceList(Request("sWord"))
                Case "EMR_GetDentalCategory"
                    EMR_GetDentalCategory()
                Case "EMR-GetToothName"

                    ' Tooth names are filtered by pdcCode and Word.
                    GetToothName(Request("pdcCode"), Request("Word"))
                Case "EMR-GetRadiologyType"
                    GetRadiologyType(Request("Word"))
                Case "EMR-GetRadiologyDescription"
                    GetRadiologyDescription(Request("Word"))
                Case "EMR-GetOrganDetails"
                    GetOrganDetails(Request("Word"))
                Case "EMR-GetProcedureDetails"
                    GetProcedureDetails(Request("Word"))
                Case "EMR-GetTemplategroup"
                    EMR_TemplateTypeList(Request("Word"))
                Case "EMR_GetRadiologyMenu"
                    EMR_GetRadiologyMenu()
                Case "EMR-RadiologyOrganFav"
                    ' PoCode, DoCode and Mode are forwarded raw, as in EMR-DiagFav.
                    RadiologyOrganFav(Request("PoCode"), Request("DoCode"), Request("Mode"))
                Case "BB_GetDiscardReason"
                    GetDiscardReason(Request("Word"))
                Case "Assessment_GetDEPT_NSnames"
                    Assessment_GetDEPT_NSnames(Request("type"), Request("Filter"), Request("senderName"))
                Case "EMR_GetHouseSurgeons"
                    EMR_HouseSurgeonsList(Request("Word"))
                Case "Ds_EmpMaster"
                    Ds_EmpMaster(Request("Word"))
                Case "Dialysis-GetDiagnosisList"
                    Dilysis_GetDiagnosisList(Request("PtNo"), Request("IpNo"))
                Case "IN-GetTPAList"
                    GetTPAList(Request("Word"))
                Case "IN-GetInsurance"
                    GetInsurance(Request("Word"))
                Case "IN-GetSchemeInfo"
                    ' Both dates are parsed with the "dd/MM/yyyy" format, ToDate before FromDate,
                    ' and each starts at Date's default value.
                    Dim FromDate As Date
                    Dim ToDate As Date
                    GenFun.ConvertToDate(Request("ToDate"), ToDate, "dd/MM/yyyy")
                    GenFun.ConvertToDate(Request("FromDate"), FromDate, "dd/MM/yyyy")

                    ' Only Callfrom "ReviewCancel" forwards Callfrom and BillNo; every other
                    ' value, including a missing one, sends "" for both. The first ten arguments
                    ' are the same in both calls.
                    If Request("Callfrom") = "ReviewCancel" Then
                        GetIPSchemeInfo(FromDate, ToDate, Request("Scheme"), Request("Insurance"), Request("DataType"), Request("pt_no"), Request("IPNumber"), Request("OPIP"), Request("tpain"), Request("InsuranceNo"), Request("Callfrom"), Request("BillNo"))
                    Else
                        GetIPSchemeInfo(FromDate, ToDate, Request("Scheme"), Request("Insurance"), Request("DataType"), Request("pt_no"), Request("IPNumber"), Request("OPIP"), Request("tpain"), Request("InsuranceNo"), "", "")
                    End If
                Case "IN-GetOPSchemeInfo"
                    ' The OP scheme info is passed as raw strings with no date handling, unlike
                    ' the IP branch.
                    GetOPSchemeInfo(Request("ModuleName"), Request("ModuleNo"), Request("InsuranceNo"), Request("pt_no"), Request("OPIP"), Request("tpain"))

                Case "NS-GetDietGroupList"
                    NS_GetDietGroupList(Request("searchval"))
                Case "NS-GetDietGroupCombList"
                    NS_GetDietGroupCombList(Request("searchval"), Request("DgCode"), Request("CsCode"))
                Case "NS-NursingstationList"
                    ' vRtCode stays "" only if reading RtCode throws; an absent key makes it
                    ' Nothing.
                    Dim vRtCode As String = ""
                    Try
                        vRtCode = Request("RtCode")
                    Catch ex As Exception

                    End Try

                    NS_NursingstationList(Request("searchval"), Request("Outlet"), vRtCode)
                Case "PHY_GetProcedures"

                    Dim vPsnNo As String = Request("PsnNo")
                    PhysioTherapyProcedures()
                Case "PHY_GetPhysioTherapist"
                    ' The physio therapist, equipment and result loaders take no request values
                    ' through this method.
                    PhysioTherapyDoctors()
                Case "PHY_GetPhysioEquipments"
                    PhysioTherapyEquipments()
                Case "LoadPhysioResultofpatient"
                    LoadPhysioresultofPatient()
                Case "NS-GetMedication"
                    LoadMedication(Request("ptno"), Request("Filter"))
                Case "BB_GetState"
                    BB_StateList(Request("sWord"))
                Case "EMR_GetNotifications"
                    ' The notification branches differ in their inputs. EMR, CD, PA, LD and DL
                    ' pass a doctor code, VsdDate and From; OP omits From; NS passes From and
                    ' NS_Code; CAS passes only AppDate; LR passes nothing.
                    EMR_GetNotifications(Request("docode"), Request("VsdDate"), Request("From"))
                Case "NS_GetNotifications"
                    NS_GetNotifications(Request("From"), Request("NS_Code"))
                Case "OP_GetNotifications"
                    OP_GetNotifications(Request("docode"), Request("VsdDate"))
                Case "EMR_AllDocFromSpeciality"
                    EMR_AllDocFromSpeciality(Request("DoCode"), Request("Word"))
                Case "EMR_AntenatalSummary"
                    LoadAntenatalSummary(Request("PTNO"), Request("OPNKEY"), Request("DoCode"))
                Case "CAS-AppointmentHistoryList"
                    CAS_AppointmentHistoryList(Request("PtNo"))
                Case "EMR-GetDentalCategory"
                    GetDentalCategory(Request("Word"))
                Case "EMR-GetActiveProcedures"
                    GetActiveProcedures(Request("Word"))
                Case "CD_GetNotifications"
                    CD_GetNotifications(Request("DoCode"), Request("VsdDate"), Request("From"))
                Case "Get-Discharge-Details"
                    GetDischargeRequestDetails(Request("ipno"))
                Case "NS-LoadDiagnosisList"
                    LoadDiagnosisList(Request("DoCode"), Request("Favourite"), Request("Word"), Request("PtNo"), Request("IpNo"), Request("OPIP"))
                Case "EMR-LoadPhysioProcedures"
                    LoadPhysioProcedures(Request("VisitNo"), Request("Pt_No"), Request("DoCode"), Request("OPIP"), Request("Word"))
                Case "EMR-GetGroupwiseProcedures"
                    GetGroupwiseProcedures(Request("sType"), Request("Word"))
                Case "EMR_UpdateMLC"
                    ' MLCFLAG is forwarded as the raw string after the patient and visit numbers.
                    EMRUpdateMLC(Request("Pt_No"), Request("VisitNo"), Request("MLCFLAG"))
                Case "EMR-GetFoodCategory"
                    GetFoodCategory(Request("Word"))
                Case "EMR-TreatmentArea"
                    EMR_TreatmentArea(Request("Word"), Request("DoCode"))
                Case "EMR-SideEffects"
                    EMR_SideEffects(Request("Word"), Request("DoCode"))
                Case "EMR_LaserHairRemovalSummary"
                    EMR_LoadLaserHairRemoval(Request("PTNO"), Request("DoCode"), Request("visitno"), Request("opnkey"))
                Case "EMR_CheckPrvComplaintsNeeded"
                    ' The Checked value is passed raw. EMR_CheckPrvComplaints takes only DoCode
                    ' and SlNo.
                    EMR_CheckPrvComplaintsNeeded(Request("DoCode"), Request("SlNo"), Request("Checked"))
                Case "EMR_CheckPrvComplaints"
                    EMR_CheckPrvComplaints(Request("DoCode"), Request("SlNo"))
                Case "GetAlertNotification"
                    ' GetAlertNotification and KeepLoginActive both take the ModuleCode and
                    ' UserCode pair from the request.
                    GetLicenseAlerts(Request("ModuleCode"), Request("UserCode"))
                Case "EMR_ERDischargeSummary"
                    EMR_ERDischargeSummary(Request("ptno"), Request("DoCode"), Request("visitno"))
                Case "KeepLoginActive"
                    KeepLoginActive(Request("ModuleCode"), Request("UserCode"))
                Case "ERSummary"
                    ER_Summary(Request("PT_NO"), Request("DoCode"), Request("visitno"))
                Case "GetTaxes"
                    GetTaxes(Request("Word"), Request("controlId"))
                Case "EMR_CheckComplaintsMandatoryNeeded"
                    EMR_CheckComplaintsMandatoryNeeded(Request("DoCode"), Request("SlNo"), Request("Checked"))
                Case "EMR_PrescFrequencies"
                    EMR_PrescFrequencyList(Request("Filter"), Request("MultiDosage"), Request("PrescRegLang"), Request("DoCode"), Request("bFavourite"), Request("ConsultType"))
                Case "CAS_GetNotifications"
                    CAS_GetNotifications(Request("AppDate"))
                Case "PA_GetNotifications"
                    PA_GetNotifications(Request("docode"), Request("VsdDate"), Request("From"))
                Case "LD_GetNotifications"
                    LD_GetNotifications(Request("docode"), Request("VsdDate"), Request("From"))
                Case "DL_GetNotifications"
                    DL_GetNotifications(Request("docode"), Request("VsdDate"), Request("From"))
                Case "LR_GetNotifications"
                    LR_GetNotifications()
                Case "TH_GetNotifications"
                    ' MhCode is followed by five display flags, each forwarded as the raw request
                    ' string.
                    TH_GetNotifications(Request("MhCode"), Request("ShowPostponeRequests"), Request("ShowReleaseRequests"), Request("ShowRecalledKits"), Request("ShowResourceOverlapping"), Request("PendingApproval"))
                Case "EMR-DeletefavItem"
                    EMR_DeleteItem(Request("DoCode"), Request("SlNo"))
                Case "EMR-SaveItemOrder"
                    ' EmrType stays a string, while Order goes through Val, so a missing order
                    ' becomes 0.
                    EMR_SaveItemOrder(Request("DoCode"), Request("SlNo"), Request("EmrType"), Val(Request("Order")))
                Case "CheckModuleSession"
                    ' The current code and user code are read from the request as CurCode and
                    ' CurUserCode.
                    CheckModuleSession(Request("ModuleCode"), Request("CurCode"), Request("CurUserCode"))
                Case "OP_RPSalutation"
                    OP_RPSalutation(Request("searchval"), Request("orderby"))
                Case "TV_GetState"
                    TV_GetState(Request("sWord"), Request("Ctrl"))
                Case "EMR-GetAdmissionhistTemplate"
                    EMR_AdmissionHistoryTemplate(Request("Word"))
                Case "EMR-GetRegionalAnasthesia"
                    EMR_AnasthesiaRegional(Request("Word"), Request("Type"))
                Case "EMR-GetAnasthesiaAirway"
                    EMR_AnasthesiaAirway(Request("Word"))
                Case "EMR-GetAnasthesiaIVAccess"
                    EMR_AnasthesiaIVAccess(Request("Word"))

                Case "GetActiveUsers"
                    ' The Url value is passed as sent.
                    GetActiveUsers(Request("Url"))

                Case "SaveChatSettings"
                    SaveChatSettings(Request("UserCode"), Request("HotKeys"), Request("Default"), Request("Type"))

                Case "Quality-IncidentCategory"
                    Quality_IncidentCategory(Request("Word"))
                Case "Quality-IncidentType"
                    ' The incident type lookup is narrowed by Code and the search Word.
                    Quality_IncidentType(Request("Code"), Request("Word"))

                Case "Quality-GetNotifications"
                    Quality_GetNotifications()

                Case "Quality-LoadLocation"
                    LoadLocation(Request("Word"))
                Case "DS-TemplateName"

                    DS_TemplateName(Request("DpCode"), Request("Word"))

                Case "DS-GetDepartment"

                    DS_GetDepartment(Request("Word"), Request("MhCode"))

                Case "EMR-GetVitalSignsName"
                    GetVitalSignsName(Request("Word"))

                Case "EMR-GetMedGroup"
                    EMR_MedGroupList(Request("Word"))
                Case "NS_GetDoctors"
                    ' CtrlId travels with Word and DoCode.
                    NS_GetDoctors(Request("Word"), Request("DoCode"), Request("CtrlId"))
                Case "EMR_GetTestGroup"
                    ' This is the last label. A ReqType that reaches this point without a match
                    ' leaves the Select with nothing written.
                    GetTestGroupProcedures(Request("pdcode"))
            End Select


        Catch ex As Exception
            ' The log entry combines the method name obtained by reflection (Page_Load here), the
            ' exception message and RawUrl. RawUrl includes the query string, so GET parameters
            ' such as ReqType appear in the log, but form fields posted in the body do not. The
            ' exception object is also passed, with two empty strings. Nothing is written to the
            ' response, and the exception is not rethrown.
            GenFun.AddToLogFile("Method : " & (System.Reflection.MethodBase.GetCurrentMethod().Name) & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
