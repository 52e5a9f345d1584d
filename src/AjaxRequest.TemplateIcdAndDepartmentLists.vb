Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System
Imports System.Data
Imports System.Text
Imports System.Web
Imports System.Reflection


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "To get selected Template from hospital incase of undesired template.."
    Private Sub GetTemplateProcedure(ByVal TemplateCode As String)
        Dim Oprate As Decimal
        Dim ProcDs As DataTable = New DataTable()
        Dim Output As DataRow
        Dim Investigation As IPInvestigationBLL = New IPInvestigationBLL()
        Dim strbuilder As StringBuilder = New StringBuilder()
        Dim proccnt As Integer = 1
        Dim Setting As SettingsBLL = New SettingsBLL()
        Dim hospSettings As HospitalSettingsDto = New HospitalSettingsDto()
        hospSettings = Setting.GetHospitalSettings()
        ' Oprate holds the hospital's decimal-place setting and is later passed to FormatNumber as
        ' the digit count. For example, with HospitalDecimal 2 a rate of 150 shows as "150.00".
        ' This settings read sits outside the Try, so an error here is not logged by this method's
        ' Catch.
        Oprate = Convert.ToDecimal(hospSettings.HospitalDecimal)
        Try

            ' The template code comes from the caller, while the doctor, scheme and RcCode filters
            ' are taken straight from the request.
            ProcDs = Investigation.GettemplateProcedures(TemplateCode, Request("DoCode"), Request("SchemeCode"), Request("RcCode"))

            If ProcDs IsNot Nothing AndAlso ProcDs.Rows.Count > 0 Then

                Dim cnt As Integer = 1

                ' The legend title comes from the first row's COC_DESC only, so it shows one
                ' description for the whole table.
                strbuilder.AppendLine("<div class='InvLegend' style='width:100%;text-align:center;'> <img src='../img/template.png'>" & ProcDs.Rows(0)("COC_DESC") & "</div>")
                strbuilder.AppendLine("<table id='tblTemplateitem'    border='0' cellspacing='0' cellpadding='4' class='CommonTable dataTable' style='width:100%;margin-top:-4px;padding:5px;' >")
                strbuilder.AppendLine("<thead><tr>")
                strbuilder.AppendLine("<th style='font-weight:bold;background-color:rgb(221, 221, 221);font-size:13px;'>Sl#</th>")
                strbuilder.AppendLine("<th style='font-weight:bold;background-color:rgb(221, 221, 221);font-size:13px;'>Procedure</th>")
                ' The Rate header is left out only when RateHide is exactly "Y". The same test on
                ' each row keeps the body cells aligned with the header.
                If Request("RateHide") <> "Y" Then

                    strbuilder.AppendLine("<th  style='font-weight:bold;background-color:rgb(221, 221, 221);font-size:13px;text-align:right;'>Rate</th>")

                End If

                ' lstICDCode gathers the patient's diagnosis ICD codes for the current
                ' consultation. Each procedure row is then checked against them to decide whether
                ' it gets the ICD-mapped bulb icon.
                Dim lstICDCode As New List(Of String)
                Dim DiagBLL As New DiagnosisBLL
                Dim SetICDMapping As Boolean = False
                Dim DoCode As String
                Dim Pt_no As String
                ' Mapping is turned on only when SetICDMapping is exactly "Y". If OPIP is neither
                ' "IP" nor "OP", mapping stays on but lstICDCode stays empty.
                If Not IsNothing(Request("SetICDMapping")) Then
                    If Request("SetICDMapping") = "Y" Then
                        SetICDMapping = True


                        Pt_no = Request("Pt_No")
                        DoCode = Request("DoCode")

                        Dim dt As New DataTable
                        If Request("OPIP") = "IP" Then

                            Dim objipconsult As New IPConsultDto
                            Dim ipconsultBll As New IPConsultBLL
                            Dim objDiagnosisBll As New IpDiagnosisBLL
                            Dim ipnoGlobal As String = Request("IpNo")
                            objipconsult = ipconsultBll.GetIPConsultation(Request("IpNo"), Request("Pt_no"), Request("DoCode"))
                            ' Both dates are compared as dd/MM/yyyy strings, so only the calendar
                            ' day counts. An inpatient consultation from any earlier day turns
                            ' mapping off, and no diagnoses are loaded.
                            If objipconsult.VisitDate.ToString("dd/MM/yyyy") <> Date.Now.ToString("dd/MM/yyyy") Then
                                SetICDMapping = False
                            End If


                            If SetICDMapping = True Then

                                ' Diagnoses are loaded for this consultation's OpnKey, so only
                                ' codes recorded in today's consultation are collected.
                                dt = objDiagnosisBll.LoadDiagnosis(Request("Pt_no"), objipconsult.OpnKey, Nothing, Request("DoCode"), Request("IpNo"), "")

                                If dt.Rows.Count > 0 Then

                                    For Each rowDr As DataRow In dt.Rows
                                        lstICDCode.Add(rowDr("ICD_CODE"))
                                    Next
                                End If

                            End If


                        ElseIf Request("OPIP") = "OP" Then
                            Dim objOpConsult As New OpConsultDto
                            Dim opconsultBLL As New OpConsultBLL
                            Dim oBLLDiag As New DiagnosisBLL

                            objOpConsult = opconsultBLL.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")
                            ' Passing 0 loads the patient's diagnoses without narrowing them to a
                            ' consultation. The rows are then filtered in memory by the
                            ' consultation's OpnKey.
                            dt = oBLLDiag.LoadDiagnosis(Request("pt_no"), 0, Request("DoCode"), "")


                            ' The select keeps only rows of the current outpatient consultation
                            ' and orders them by ICD_LEVEL ascending. Codes are therefore added
                            ' level by level.
                            If dt.Select("OPN_KEY=" & objOpConsult.OpnKey, "ICD_LEVEL asc").Count > 0 Then

                                For Each lstRowAllDiag_dt As DataRow In dt.Select("OPN_KEY=" & objOpConsult.OpnKey, "ICD_LEVEL asc")

                                    lstICDCode.Add(lstRowAllDiag_dt("ICD_CODE"))

                                Next
                            End If


                        End If


                    End If
                End If

                ' -------------------- To Show Icd mapped investigation ----------- 
                Dim imgStTag As String
                ' The bulb image is appended after the description of any procedure that
                ' CheckIfProcMappedToICD reports as linked to one of the collected ICD codes.
                imgStTag = "<img src='../img/Suggestion_Bulb.png' style='width:20px;height:20px;float:right' title='ICD Mapped Investigation'>"

                ' proccnt starts at 1 and is raised once per row, so it gives the visible serial
                ' number. An umbrella icon marks rows whose SchemeRate is not null.
                For Each Output In ProcDs.Rows
                    strbuilder.AppendLine("</tr></thead>")
                    strbuilder.AppendLine("<tr>")

                    If Not IsDBNull(Output("SchemeRate")) Then
                        strbuilder.AppendLine("<td>" & proccnt & "<img src='../Img/Umbrella.png' /></td>")
                    Else
                        strbuilder.AppendLine("<td>" & proccnt & "</td>")
                    End If

                    If SetICDMapping = True Then
                        If DiagBLL.CheckIfProcMappedToICD(lstICDCode, Output("pd_code"), False) = True Then
                            strbuilder.AppendLine("<td class='trItem' style='font-size:12px;white-space: pre-wrap;'>" & Output("Description") & imgStTag & "</td>")
                        Else
                            strbuilder.AppendLine("<td class='trItem' style='font-size:12px;white-space: pre-wrap;'>" & Output("Description") & "</td>")
                        End If

                    Else
                        strbuilder.AppendLine("<td class='trItem' style='font-size:12px; white-space: pre-wrap;'>" & Output("Description") & "</td>")
                    End If

                    If Request("RateHide") <> "Y" Then
                        ' oprate is preferred, and pdn_rate is used only when oprate is DBNull. If
                        ' the fallback is also DBNull, CDbl throws and the Catch logs it. Because
                        ' the single Response.Write comes after the loop, nothing is written in
                        ' that case.
                        If Not IsDBNull(Output("oprate")) Then
                            strbuilder.AppendLine("<td nowrap class='trItem' style='font-size:12px;text-align:right;'>" & FormatNumber(CDbl(Output("oprate")), Convert.ToInt32(Oprate)) & "</td>")
                        Else
                            strbuilder.AppendLine("<td nowrap class='trItem' style='font-size:12px;text-align:right;'>" & FormatNumber(CDbl(Output("pdn_rate")), Convert.ToInt32(Oprate)) & "</td>")
                        End If
                    End If
                    proccnt = proccnt + 1
                Next
                strbuilder.AppendLine("</tr>")
                strbuilder.AppendLine("</table>")
            Else
                ' With no rows, or a null table, the response is only this red message and no
                ' table.
                strbuilder.AppendLine("<span style='color:rgb(236, 48, 48);'>Procedures not found in the clinical/hospital.</span>")
            End If
            Dim res As String
            res = strbuilder.ToString()
            ' The whole table is built before this one write, so an exception anywhere above
            ' leaves the response body empty.
            Response.Write(strbuilder.ToString())
        Catch ex As Exception
            Dim objLog As GenFunction = New GenFunction()
            objLog.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "To get selected Template Instructions from hospital incase of undesired template.."
    ''' <summary>
    ''' The template's special-care instructions are written as a single-column table, one SCC_DESC
    ''' per row under a fixed heading. It follows the same build-then-write pattern as
    ''' GetTemplateProcedure.
    ''' </summary>
    Private Sub GetTemplateInstructions(ByVal TemplateCode As String)
        Dim InsDs As DataTable = New DataTable()
        Dim Output As DataRow
        Dim Investigation As SpecialCareInstructionsBLL = New SpecialCareInstructionsBLL()
        Dim strbuilder As StringBuilder = New StringBuilder()
        Try


            InsDs = Investigation.GettemplateInstructions(TemplateCode)

            If InsDs IsNot Nothing AndAlso InsDs.Rows.Count > 0 Then

                Dim cnt As Integer = 1
                strbuilder.AppendLine("<table id='tblTemplateitem'    border='0' cellspacing='0' cellpadding='4' class='CommonTable dataTable' style='width:100%;margin-top:-4px;' >")
                strbuilder.AppendLine("<tr>")

                strbuilder.AppendLine("<td style='font-weight:bold;background-color:rgb(165, 181, 94);font-size:13px;'>SpecialCare Instruction</td>")

                For Each Output In InsDs.Rows

                    strbuilder.AppendLine("</tr>")
                    strbuilder.AppendLine("<tr>")
                    strbuilder.AppendLine("<td nowrap class='trItem' style='font-size:12px;'>" & Output("SCC_DESC") & "</td>")

                Next
                strbuilder.AppendLine("</tr>")
                strbuilder.AppendLine("</table>")

            Else
                ' This message is written when the template has no instruction rows or the table
                ' is null.
                strbuilder.AppendLine("<span style='color:rgb(236, 48, 48);'>Procedures not found!..</span>")
            End If
            Dim res As String
            res = strbuilder.ToString()
            Response.Write(strbuilder.ToString())
        Catch ex As Exception
            Dim objLog As GenFunction = New GenFunction()
            objLog.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "EMR AC Search ICD List"

    ''' <summary>
    ''' An autocomplete list is built of at most 50 ICD items matching sFilter. Each item is a link
    ''' that calls InsertICD with the code, the description and, when supplied, the target control
    ''' id.
    ''' </summary>
    Private Sub EMR_GetICDList(ByVal DoCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String)

        Dim obj As New GenFunction
        Dim _BLLICD As New DiagnosisBLL
        Dim _DTICDList As DataTable
        _DTICDList = New DataTable
        Dim _SBList As System.Text.StringBuilder = New Text.StringBuilder
        Dim str As String = ""
        Dim sCtrlId As String = ""

        Try


            ' The 50 passed here is the row limit for the suggestion list.
            _DTICDList = _BLLICD.GetItems(DoCode, bFavourite, "", sFilter, 50, "", "", "", "", "")

            If Not IsNothing(Request("ctrlId")) Then
                ' ctrlId is encoded once and reused on every row. When it is present, InsertICD
                ' gets it as a third argument; otherwise the call has two arguments.
                sCtrlId = ToScriptArgument(Request("ctrlId"))
            End If

            ' With no rows the response body is empty: there is no list and no "no data" text.
            If _DTICDList.Rows.Count > 0 Then
                _SBList.AppendLine("<Ul>")
            End If

            Dim strList As String()
            For Each rowIcd As DataRow In _DTICDList.Rows

                ' The filter is split on single spaces. The empty pieces left by repeated spaces
                ' are skipped by the length check below.
                strList = sFilter.Split(" ")

                ' The code is padded to 12 characters so the description after it starts at a
                ' fixed offset. For example, "A09" gets nine trailing spaces. Only the code part
                ' is highlighted.
                str = rowIcd("IC_CODE").ToString().PadRight(12, " ")

                For iCtrWord = 0 To strList.Count - 1
                    If (strList(iCtrWord).Length) > 0 Then
                        ' Matches are first wrapped in << >> placeholders and turned into spans
                        ' only after all words are processed. This keeps a later filter word from
                        ' matching text inside span markup added for an earlier word.
                        str = GenFunction.HighlightWord(str, strList(iCtrWord), "<<{0}>>")
                    End If
                Next iCtrWord

                str = str.Replace("<<", "<span style='color:red'>")
                str = str.Replace(">>", "</span>")

                ' The description is appended without highlighting, after a single separating
                ' space.
                str = str + " " & rowIcd("ICC_DESC").ToString()

                If Not String.IsNullOrEmpty(sCtrlId) Then

                    ' The visible text keeps the padded, highlighted code, while the InsertICD
                    ' arguments use the trimmed plain code and the encoded description.
                    _SBList.AppendLine("<li><a href=""javascript:InsertICD('" & rowIcd("IC_CODE").ToString().Trim() & "', '" & ToScriptArgument(rowIcd("ICC_DESC").ToString().Trim()) & "', '" & sCtrlId & "');"">" & str & "</a></li>")
                Else
                    _SBList.AppendLine("<li><a href=""javascript:InsertICD('" & rowIcd("IC_CODE").ToString().Trim() & "', '" & ToScriptArgument(rowIcd("ICC_DESC").ToString().Trim()) & "');"">" & str & "</a></li>")

                End If

            Next

            If _DTICDList.Rows.Count > 0 Then
                _SBList.AppendLine("</Ul>")
            End If

            Response.Write(_SBList.ToString)

        Catch ex As Exception
            obj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' The table is disposed in Finally, so this also runs when the lookup or the rendering
            ' fails.
            _DTICDList.Dispose()
        End Try

    End Sub

#End Region

#Region "Get Department List with specific company_ref_doctor mapped "

    ''' <summary>
    ''' Department suggestions are filtered by sFilter and MhCode and rendered like the ICD list,
    ''' without padding. Each link calls InsertDepartment with the code, the description and an
    ''' optional control id.
    ''' </summary>
    Private Sub EMR_GetAllDepartmentListRefReq(ByVal sFilter As String, ByVal MhCode As String)
        Dim obj As New GenFunction
        Dim _Doctor As New DoctorBLL
        Dim _DtDeptList As DataTable
        Dim Str As String = ""
        Dim _SBList As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim sCtrlId As String = ""
        _DtDeptList = New DataTable
        Try
            _DtDeptList = _Doctor.GetAllDepartmentListRefReq(sFilter, MhCode)

            If Not IsNothing(Request("ctrlId")) Then
                sCtrlId = ToScriptArgument(Request("ctrlId"))
            End If

            If _DtDeptList.Rows.Count > 0 Then
                _SBList.AppendLine("<Ul>")
            End If

            Dim strList As String()
            For Each rowDept As DataRow In _DtDeptList.Rows

                strList = sFilter.Split(" ")

                ' Highlighting is applied to the description, which is also the whole visible text
                ' of the item.
                Str = rowDept("DPC_DESC").ToString()

                For iCtrWord = 0 To strList.Count - 1
                    If (strList(iCtrWord).Length) > 0 Then
                        Str = GenFunction.HighlightWord(Str, strList(iCtrWord), "<<{0}>>")
                    End If
                Next iCtrWord

                Str = Str.Replace("<<", "<span style='color:red'>")
                Str = Str.Replace(">>", "</span>")

                If Not String.IsNullOrEmpty(sCtrlId) Then

                    _SBList.AppendLine("<li><a href=""javascript:InsertDepartment('" & rowDept("DP_CODE").ToString().Trim() & "','" & ToScriptArgument(rowDept("DPC_DESC").ToString().Trim()) & "','" & sCtrlId & "');"">" & Str & "</a></li>")
                Else
                    _SBList.AppendLine("<li><a href=""javascript:InsertDepartment('" & rowDept("DP_CODE").ToString().Trim() & "','" & ToScriptArgument(rowDept("DPC_DESC").ToString().Trim()) & "');"">" & Str & "</a></li>")

                End If


            Next

            If _DtDeptList.Rows.Count > 0 Then
                _SBList.AppendLine("</Ul>")
            End If


            Response.Write(_SBList.ToString)

        Catch ex As Exception
            obj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            _DtDeptList.Dispose()
        End Try
    End Sub

#End Region

#Region "Get All Department List with filter"

    ''' <summary>
    ''' This works like EMR_GetAllDepartmentListRefReq but fetches through GetAllDepartment with
    ''' only the text filter.
    ''' </summary>
    Private Sub EMR_GetAllDepartment(ByVal sFilter As String)
        Dim obj As New GenFunction
        Dim _Doctor As New DoctorBLL
        Dim _DtDeptList As DataTable
        Dim Str As String = ""
        Dim _SBList As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim sCtrlId As String = ""
        _DtDeptList = New DataTable
        Try
            _DtDeptList = _Doctor.GetAllDepartment(sFilter)

            If Not IsNothing(Request("ctrlId")) Then
                sCtrlId = ToScriptArgument(Request("ctrlId"))
            End If

            If _DtDeptList.Rows.Count > 0 Then
                _SBList.AppendLine("<Ul>")
            End If

            Dim strList As String()
            For Each rowDept As DataRow In _DtDeptList.Rows

                strList = sFilter.Split(" ")

                Str = rowDept("DPC_DESC").ToString()

                For iCtrWord = 0 To strList.Count - 1
                    If (strList(iCtrWord).Length) > 0 Then
                        Str = GenFunction.HighlightWord(Str, strList(iCtrWord), "<<{0}>>")
                    End If
                Next iCtrWord

                Str = Str.Replace("<<", "<span style='color:red'>")
                Str = Str.Replace(">>", "</span>")

                If Not String.IsNullOrEmpty(sCtrlId) Then

                    _SBList.AppendLine("<li><a href=""javascript:InsertDepartment('" & rowDept("DP_CODE").ToString().Trim() & "','" & ToScriptArgument(rowDept("DPC_DESC").ToString().Trim()) & "','" & sCtrlId & "');"">" & Str & "</a></li>")
                Else
                    _SBList.AppendLine("<li><a href=""javascript:InsertDepartment('" & rowDept("DP_CODE").ToString().Trim() & "','" & ToScriptArgument(rowDept("DPC_DESC").ToString().Trim()) & "');"">" & Str & "</a></li>")

                End If

            Next

            If _DtDeptList.Rows.Count > 0 Then
                _SBList.AppendLine("</Ul>")
            End If


            Response.Write(_SBList.ToString)

        Catch ex As Exception
            obj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            _DtDeptList.Dispose()
        End Try
    End Sub

#End Region

#Region "LoadProcedureResult"
    ''' <summary>
    ''' A "Procedure Result" header block is written only when GetPhyFileCategory returns at least
    ''' one row for the patient. Otherwise the response stays empty, so the output works as a
    ''' presence marker.
    ''' </summary>
    Private Sub LoadProcedureResult(ByVal PatientNo As String)
        Dim phyBLL As New PhyFileBLL
        Dim dtResult As New DataTable
        Dim strbuilder As New System.Text.StringBuilder()
        Try
            dtResult = phyBLL.GetPhyFileCategory("Y", PatientNo, 0, True, True, "")
            If dtResult IsNot Nothing AndAlso dtResult.Rows.Count > 0 Then

                strbuilder.AppendLine("<div id='divProcResult' class='DivProcedure Procresult' style='margin-left: 0px;'>")
                strbuilder.AppendLine("Procedure Result</div>")
                strbuilder.AppendLine("<div class='Clear'></div>")
                strbuilder.AppendLine("<br/>")
                Response.Write(strbuilder.ToString())
            End If
        Catch ex As Exception
            Dim objLog As GenFunction = New GenFunction()
            objLog.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dtResult.Dispose()
        End Try
    End Sub
#End Region

#Region "ReleaseUserAccessOnPatient"

    ' Release the userconsent on patient info
    Private Sub ReleaseUserAccessOnPatient()
        ' The access flag is cleared for the session's UserCode and HoCode. There is no Try here,
        ' so failures reach the caller.
        Dim objPatBLL As New PatientBLL
        objPatBLL.RemoveFlagPatientInfoAccess(Session("UserCode"), Session("HoCode"), "")
    End Sub
#End Region

#Region "MRD_RequestedChartList"

    ''' <summary>
    ''' An HTML table of chart requests is written for the given schedule date, optionally narrowed
    ''' by doctor, outlet and requester.
    ''' </summary>
    Private Sub MRD_RequestedChartList(ByVal SheduleDate As DateTime, Optional ByVal DoCode As String = "", Optional ByVal OutletCode As String = "", Optional ByVal RequestedBy As String = "")
        Dim obj As New GenFunction
        Dim _dtRequested As New DataTable
        Dim _dtOutletList As New DataTable
        Dim _HSettings As HospitalSettingsDto
        Dim _BLLSetting As SettingsBLL
        Dim strbuilder As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim _MRDRequest As MRDRequestChartBLL

        Dim strOnClick As String = ""
        Dim rcs As Integer = 0
        _BLLSetting = New SettingsBLL()

        _HSettings = New HospitalSettingsDto()
        _MRDRequest = New MRDRequestChartBLL()
        Try

            _dtRequested = _MRDRequest.LodRequestChartList(SheduleDate, DoCode, OutletCode, RequestedBy)
            _HSettings = _BLLSetting.GetHospitalSettings

            strbuilder.AppendLine("<div id='DivDashBoardIP' style='width:90%;margin-left:auto;margin-right:auto;' class='LGShadow'>")

            strbuilder.AppendLine("   " & vbTab & "<div id='DivInPatListPending'>")
            strbuilder.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblEmpanelledAdmit'>")
            strbuilder.AppendLine("    <thead>")
            strbuilder.AppendLine("      <tr>")
            strbuilder.AppendLine("        <th align='left'>Sl#</th>")
            strbuilder.AppendLine("        <th align='left'>Date Time</th>")
            strbuilder.AppendLine("        <th align='left'>Patient ID</th>")
            strbuilder.AppendLine("        <th align='left'>Patient Name</th>")
            strbuilder.AppendLine("    <th align='left'>Doctor/Requested By</th>")
            strbuilder.AppendLine("        <th align='left'>Outlet</th>")
            strbuilder.AppendLine("        <th align='left'>ChartOut</th>")
            strbuilder.AppendLine("        <th align='left'>Taken By</th>")

            strbuilder.AppendLine("        <th style='width:1px'>&nbsp;</th>")
            strbuilder.AppendLine("      </tr>")
            strbuilder.AppendLine("     </thead>")
            strbuilder.AppendLine("     <tbody>")
            rcs = 0
            For Each Output As DataRow In _dtRequested.Rows
                ' rcs is the running row number. It is used for the Sl# cell and as the id suffix
                ' that pairs each row's checkbox and text box, for example chckCheckout3 with
                ' txtTakenBy3.
                rcs = rcs + 1
                strbuilder.AppendLine("<tr>")
                strbuilder.AppendLine("<td>" & rcs & "</td>")


                If Not IsDBNull(Output("PTD_DATETIME")) Then


                    ' The request time is shown in 12-hour form with an AM/PM marker. A DBNull
                    ' time leaves the cell empty.
                    strbuilder.AppendLine("<td>" & obj.GetDateString(Output("PTD_DATETIME"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                Else
                    strbuilder.AppendLine("<td></td>")
                End If


                strbuilder.AppendLine("<td class='PatientId'>" & Output("PT_NO") & "</td>")
                strbuilder.AppendLine("<td>" & Output("PTC_PTNAME") & "</td>")
                strbuilder.AppendLine("<td>" & Output("DOC_NAME") & "</td>")
                strbuilder.AppendLine("<td>" & Output("OUC_DESC") & "</td>")
                strbuilder.AppendLine("<td class='Chartout'><input type='checkbox' class='chckCheckout' id='chckCheckout" & rcs & "' name='chckCheckout'/></td>")
                strbuilder.AppendLine("<td><input type='text' class='txtTakenBy Mandatory' id='txtTakenBy" & rcs & "' disabled='disabled' name='txtTakenBy'></td>")
                ' RR_SLNO is carried as a data-rrslno attribute on the icon in a hidden cell, so
                ' client script can read the row's key without it being shown.
                strOnClick = "data-rrslno='" & Output("RR_SLNO") & "' "
                strbuilder.AppendLine("<td style='display:none'><img src='../Img/ico-search2.png' class='PLink' " & strOnClick & " title='View Patient Record'></td>")

                strOnClick = ""

                strbuilder.AppendLine("</tr>")

            Next
            ' If the loop added no rows, one centred placeholder row is written in their place.
            If rcs = 0 Then
                strbuilder.AppendLine("<tr>")
                strbuilder.AppendLine("<td colspan='13' style='text-align:center'>No patient waiting for visit !</td>")
                strbuilder.AppendLine("</tr>")
            End If

            strbuilder.AppendLine("        </tbody></table>")
            strbuilder.AppendLine(" </div> ")


            strbuilder.AppendLine(" </div> ")

            Response.Write(strbuilder.ToString())


        Catch ex As Exception

            obj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On error the exception is logged and nothing is written, because the single
            ' Response.Write comes after the table is built.
            Exit Sub

        End Try
    End Sub

#End Region

    Private Shared Function ToScriptArgument(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025"))
    End Function

End Class
