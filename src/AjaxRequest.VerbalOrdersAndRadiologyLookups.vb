' Builds HTML fragments for AJAX calls from an inpatient page: doctor and remarks pick lists
' written straight to the response, a rendered history of verbal orders returned as a string, and
' a step that stores a bill counter's details in session state. Each pick-list writer fetches rows
' through a business-layer object, optionally filters them, and wraps each entry in a link whose
' onclick passes the row's values to a client-side function. LoadVerbalOrder reads the verbal
' orders for an admission and, for each one, fetches its prescriptions and investigations by the
' order's Von_Slno serial, rendering all of them into one bordered block.
' RAD_SetBillCounterAndOutLet writes the OutletCode, BillCounterCode and BillCounterName session
' keys from the chosen counter's row.
Imports System.Data
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.IO
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Web
Imports System.Drawing.Imaging
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports System.Globalization
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports CylazaFx40.Sysatro.CAS.Domain
Imports CylazaFx40.Sysatro.CAS.Core
Imports CylazaFx40.CylaZa.System.ErrorLog
Imports System.Reflection
Imports System.Web.Configuration
Imports Cylaza.Sysatro.CAS.Common
Imports Newtonsoft.Json
Imports System.Net.Mail

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes a clickable doctor list for the given DoCode and search word to the response, or a
    ''' single red "No Data Found" item when the lookup returns no rows.
    ''' </summary>
    Private Sub NS_GetDoctorListVerbal(ByVal DoCode As String, Optional ByVal sWord As String = "")
        Dim dt_DoctorList As New DataTable
        Dim objBLL_VerbalOrder As IPVerbalOrderBLL
        Dim sbResult As New StringBuilder

        objBLL_VerbalOrder = New IPVerbalOrderBLL()

        Try
            ' Filtering by sWord is left to GetDoctorList; every row it returns is listed here
            ' without further checks.
            dt_DoctorList = objBLL_VerbalOrder.GetDoctorList(DoCode, sWord)

            If dt_DoctorList.Rows.Count > 0 Then

                sbResult.AppendLine("<Ul>")

                For Each row As DataRow In dt_DoctorList.Rows

                    ' The onclick hands DOC_NAME and DO_CODE, each through ScriptArg, to the
                    ' page's InsertDoctor function; the visible name goes through HtmlText and the
                    ' search word is HTML-encoded before HighlightWord marks it.
                    sbResult.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertDoctor('" & ScriptArg(row.Item("DOC_NAME")) & "','" & ScriptArg(row.Item("DO_CODE")) & "');"">" & GenFunction.HighlightWord(HtmlText(row.Item("DOC_NAME")), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")

                Next
                sbResult.AppendLine("</Ul>")
            Else
                sbResult.AppendLine("<Ul>")
                sbResult.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sbResult.AppendLine("</Ul>")
            End If
            ' The markup is written only once it is complete, so an exception raised while
            ' building it leaves this method's part of the response empty.
            Response.Write(sbResult.ToString)
        Catch ex As Exception
            Dim objAppError As New GenFunction
            ' Logs the method name, message and raw request URL; the exception is not rethrown, so
            ' the caller receives no list.
            objAppError.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the row for BillCounter among all bill counters and stores its outlet code, the
    ''' counter code and the counter description in session.
    ''' </summary>
    Private Sub RAD_SetBillCounterAndOutLet(ByVal BillCounter As String)

        Dim dt_BillCounter As DataTable

        Dim objBLL_Settings As New SettingsBLL

        dt_BillCounter = New DataTable

        ' Both arguments are empty, and the match is made locally by the Select below rather than
        ' in the lookup.
        dt_BillCounter = objBLL_Settings.GetBillCounter("", "")

        ' Single quotes are doubled so the code is read as one literal in the DataTable filter
        ' expression; a Nothing code is treated as empty.
        Dim results() As DataRow = dt_BillCounter.[Select]("BC_CODE='" + If(BillCounter, "").Replace("'", "''") + "'")
        ' When no counter matches, row is Nothing and the next line throws; there is no handler
        ' here, so the exception reaches the caller and no session key is written.
        Dim row As DataRow = results.FirstOrDefault()

        ' HttpSessionState.Add overwrites an existing key, so calling again with another counter
        ' replaces all three values.
        Session.Add("OutletCode", row.Item("OU_CODE"))
        Session.Add("BillCounterCode", BillCounter)
        Session.Add("BillCounterName", row.Item("BCC_DESC"))

    End Sub

    ''' <summary>
    ''' Returns the HTML for every verbal order of IP_No, an empty string when there are none, or
    ''' Nothing after logging an exception. AutoDrugSChedule "N" adds a Period column to
    ''' prescription tables; CallType and AllData are only passed to the loader.
    ''' </summary>
    Public Function LoadVerbalOrder(ByVal ptno As String, ByVal IP_No As String, ByVal docode As String, ByVal IPdDate As Date, Optional ByVal CallType As String = "", Optional ByVal AutoDrugSChedule As String = "N", Optional ByVal AllData As String = "N") As String

        Dim objBLL_IPPatient As New InPatientBLL
        Dim dtPResC As New DataTable
        Dim dtOrderList As New DataTable

        Dim sbPatientDetails As New StringBuilder
        Dim objAppError As New GenFunction

        Dim dtGuideline As New DataTable
        Dim EventId As String = ""
        Dim objIPVerbalOrderBLL As New IPVerbalOrderBLL

        Dim dtVerbalOrder As New DataTable
        Dim lCount As Integer = 0
        Dim objGen As New GenFunction
        lCount = 0

        Dim dtInvList As DataTable
        Dim objBLL_IPInvestigation As IPInvestigationBLL
        Dim objBLL_PRESC As IPPrescriptionBLL
        Dim sNextType, sStatus As String
        Dim sDose As Double
        Dim lInvCount As Integer
        Dim sType As String
        Dim objNSBLL As NurseStationBLL
        Dim objNSDTO As NurseStationDto
        Dim sOutlet, sEyeImage As String
        Dim VerbalDate As Date

        Try

            ' The second argument is fixed at 0; docode, IP_No, IPdDate, CallType and AllData pass
            ' through unchanged.
            dtOrderList = objIPVerbalOrderBLL.Load_VerbalOrder(docode, 0, IP_No, IPdDate, CallType, AllData)

            If dtOrderList.Rows.Count > 0 Then

                ' The rows collection is taken once when the loop starts, so dtOrderList being
                ' reassigned inside the loop does not change which orders are visited.
                For Each DR As Object In dtOrderList.Rows

                    sbPatientDetails.Append("<div width='100%' style='border: 1px solid rgb(181, 225, 255);margin-top: 10px;'>")

                    sbPatientDetails.Append("<div width='100%' style='background: linear-gradient(rgb(246, 255, 240), rgb(185, 219, 182));background-color: #E2F5CE;'>")
                    sbPatientDetails.Append("<table width='100%' class='TableData'>")

                    sbPatientDetails.Append("<tr>")
                    sbPatientDetails.Append("<td>Call Date </td>")
                    sbPatientDetails.Append("<td>:</td>")
                    ' The date is shown with InvariantCulture, so the AM/PM marker stays the same
                    ' whatever the server culture is.
                    sbPatientDetails.Append("<td style='font-weight: bold;'>" & CDate(DR("VOD_CALLDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & " </td>")
                    sbPatientDetails.Append("<td style='width: 14%;'>Informed Doctor </td>")
                    sbPatientDetails.Append("<td>:</td>")
                    sbPatientDetails.Append("<td style='font-weight: bold;'>Dr. " & HtmlText(DR("CALLEDDOCTOR")) & " </td>")
                    sbPatientDetails.Append("<td style='width: 4%;'>Nurse </td>")
                    sbPatientDetails.Append("<td>:</td>")
                    sbPatientDetails.Append("<td style='font-weight: bold;'>" & HtmlText(DR("CALLEDNURSE")) & " </td>")

                    ' The verified cell appears only for "Y"; any other value leaves the header
                    ' row with nine cells.
                    If DR("DblVerified") = "Y" Then

                        sOutlet = ""

                        objNSDTO = New NurseStationDto

                        objNSBLL = New NurseStationBLL

                        ' The icon depends on the patient's outlet: with an outlet, its nurse
                        ' parameters choose between the Eyewitness and Double Verified icons;
                        ' without one, a plain Verified icon is shown.
                        sOutlet = objIPVerbalOrderBLL.GetPatientOutlet(IP_No)

                        If Not String.IsNullOrEmpty(sOutlet) Then
                            objNSDTO = objNSBLL.GetNurseParam(sOutlet)

                            If objNSDTO.VERBALORDEREYEWITNESS = True Then
                                sEyeImage = "<img src='../img/Eye16.png' style='width:16px;height:16px;vertical-align: bottom;' title='Eyewitness'>"
                            Else
                                sEyeImage = "<img src='../img/Priority01.png' style='width:16px;height:16px;vertical-align: bottom;' title='Double Verified'>"
                            End If
                        Else

                            sEyeImage = "<img src='../img/Priority01.png' style='width:16px;height:16px;vertical-align: bottom;' title='Verified'>"
                        End If

                        sbPatientDetails.Append("<td>" & sEyeImage & " Verified By:<span style='font-weight: bold'> " & HtmlText(DR("DblVerifUserName")) & "</span></td>")
                    End If

                    sbPatientDetails.Append("</tr>")

                    sbPatientDetails.Append("</table>")
                    sbPatientDetails.Append("</div>")

                    sbPatientDetails.Append("<div width='100%' style='padding:10px;'>")

                    sbPatientDetails.Append("<table width='100%' class='TableData'>")
                    sbPatientDetails.Append("<tr>")
                    sbPatientDetails.Append("<td>Instructions</td>")
                    sbPatientDetails.Append("<td>:</td>")
                    sbPatientDetails.Append("<td colspan='7' style='word-break:break-word;'>" & HtmlText(DR("VOC_INSTRCTIONS")) & "</td>")
                    sbPatientDetails.Append("</tr>")
                    sbPatientDetails.Append("</table>")

                    sbPatientDetails.Append("</div>")


                    objBLL_PRESC = New IPPrescriptionBLL


                    lCount = 0
                    sDose = 0
                    sStatus = ""
                    ' dtOrderList is reused as the prescription table, so it is cleared first; an
                    ' order with no serial then skips the prescription section.
                    dtOrderList = Nothing
                    ' Val returns 0 for missing or non-numeric serials, so only an order with a
                    ' positive Von_Slno loads prescriptions.
                    If Val(DR("Von_Slno")) > 0 Then

                        dtOrderList = objBLL_PRESC.LoadPrescription(0, DR("ip_no"), "", "", DR("Von_Slno"), "N", "N")

                    End If

                    If dtOrderList IsNot Nothing Then

                        If dtOrderList.Rows.Count > 0 Then


                            sbPatientDetails.Append("<div style='width: 100%' class='SixtyPerW LGBorder LGShadow '>")

                            sbPatientDetails.Append("<div class='DashContent' style='margin-bottom: 0px;' >")
                            sbPatientDetails.Append("<table class='TableData FS11 TableDataHover' style='width: 100%;'>")
                            sbPatientDetails.Append("<tr>")
                            sbPatientDetails.Append("<td class='TableHead'>Sl#</td>")
                            sbPatientDetails.Append("<td class='TableHead'>Medicine</td>")
                            sbPatientDetails.Append("<td class='TableHead'>Dosage</td>")
                            sbPatientDetails.Append("<td class='TableHead'>Frequency</td>")

                            sbPatientDetails.Append("<td class='TableHead'>Route</td>")
                            ' The header and each row test the same flag, so the Period column is
                            ' added or left out in both together.
                            If AutoDrugSChedule = "N" Then
                                sbPatientDetails.Append("<td class='TableHead'>Period</td>")
                            End If


                            sbPatientDetails.Append("<td class='TableHead'>Remarks</td>")
                            sbPatientDetails.Append("<td class='TableHead'>Status</td>")

                            sbPatientDetails.Append("</tr>")

                            lCount = 0

                            For Each row As DataRow In dtOrderList.Rows

                                lCount = lCount + 1

                                ' A null dosage is shown as 0; Val also reads a non-numeric dosage
                                ' as 0.
                                If Not IsDBNull(row.Item("Dosage")) Then
                                    sDose = Val(row.Item("Dosage"))
                                Else
                                    sDose = 0
                                End If

                                sbPatientDetails.Append("<tr>")

                                sbPatientDetails.Append("<td class='TableData'>" & lCount & "</td>")
                                sbPatientDetails.Append("<td class='TableData'>" & HtmlText(StrConv(row.Item("GenericName"), VbStrConv.ProperCase)) & " (" & HtmlText(StrConv(row.Item("MedicineName"), VbStrConv.ProperCase)) & ")</td>")
                                sbPatientDetails.Append("<td class='TableData' style='text-align:center'>" & sDose & " </td>")
                                sbPatientDetails.Append("<td class='TableData'>" & HtmlText(IIf(IsDBNull(row.Item("Frequency")), "", row.Item("Frequency"))) & "</td>")

                                sbPatientDetails.Append("<td class='TableData'>" & HtmlText(IIf(IsDBNull(row.Item("Route")), "", row.Item("Route"))) & "</td>")

                                If AutoDrugSChedule = "N" Then
                                    sbPatientDetails.Append("<td class='TableData' style='text-align:center'>" & HtmlText(IIf(IsDBNull(row.Item("Period")), "", row.Item("Period"))) & " day(s)</td>")
                                End If

                                sbPatientDetails.Append("<td class='TableData'>" & HtmlText(IIf(IsDBNull(row.Item("Remarks")), "", row.Item("Remarks"))) & "</td>")

                                ' Status 1, 2 and 3 map to Stop, Continue and Stop After Course;
                                ' sStatus is reset only once per order, so any other value shows
                                ' the text left from the order's previous row, or nothing for its
                                ' first row.
                                If row.Item("Status") = 1 Then
                                    sStatus = "Stop"
                                ElseIf row.Item("Status") = 2 Then
                                    sStatus = "Continue"
                                ElseIf row.Item("Status") = 3 Then
                                    sStatus = "Stop After Course"
                                End If

                                sbPatientDetails.Append("<td class='TableData'>" & sStatus & "</td>")

                                sbPatientDetails.Append("</tr>")


                            Next

                            sbPatientDetails.Append("</table></div></div>")


                        End If

                    End If

                    objBLL_IPInvestigation = New IPInvestigationBLL
                    dtInvList = New DataTable

                    sNextType = ""
                    sType = ""

                    ' Investigations are fetched for every order, even when Von_Slno is 0, unlike
                    ' prescriptions.
                    dtInvList = objBLL_IPInvestigation.LoadInvestigationsForVerbalOrder(DR("Von_Slno"), DR("IP_NO"), "")

                    ' The wrapper, heading and table are opened only when rows exist, and the two
                    ' checks after the loop close them under the same condition, which keeps the
                    ' tags balanced.
                    If dtInvList.Rows.Count > 0 Then
                        sbPatientDetails.Append("<div style='width: 100%;' class='LGBorder LGShadow'>")

                        sbPatientDetails.Append("<h4 style='background-color: #ECECEC;color: #262626;font-size: 12px;line-height: 14px;padding: 5px;margin-top: 0px;'>Investigation Orders</h4>")

                        sbPatientDetails.Append("<div class='DashContent' style='margin-bottom: 0px;' >")
                        sbPatientDetails.Append("<br/>")

                        sbPatientDetails.Append("<table class='TableData' style='width:100%;'>")
                        sbPatientDetails.Append("<tr>")
                        sbPatientDetails.Append("<th class='TableHead' align='left' style='width:5px;'>Sl#</th>")
                        sbPatientDetails.Append("<th class='TableHead' align='left;'  style='text-align:left;' >Time</th>")
                        sbPatientDetails.Append("<th class='TableHead' align='left;'  style='text-align:left;' >Description</th>")
                        sbPatientDetails.Append("<th class='TableHead' align='left' style='' >Remarks</th>")
                        sbPatientDetails.Append("</tr>")

                    End If

                    ' Sorting by PROCNAME first keeps each type together, so a group heading is
                    ' written only when the name changes; within a type, newer requests come
                    ' first.
                    For Each row As DataRow In dtInvList.[Select]("", "PROCNAME Asc,ReqDate desc")
                        If Not IsDBNull(row.Item("PROCNAME")) Then
                            ' Example: rows with PROCNAME LAB, LAB, PROCEDURE give a LAB heading,
                            ' two rows, then an INVESTIGATIVE PROCEDURE heading and one row. A
                            ' null PROCNAME gets no heading of its own.
                            If row.Item("PROCNAME") <> sNextType Then

                                sNextType = row.Item("PROCNAME")

                                sbPatientDetails.Append("<tr>")

                                If row.Item("PROCNAME") = "PROCEDURE" Then
                                    sType = "INVESTIGATIVE PROCEDURE"
                                ElseIf row.Item("PROCNAME") = "TREATMENT" Then
                                    sType = "TREATMENT PROCEDURE"
                                Else
                                    sType = (row.Item("PROCNAME"))
                                End If

                                sbPatientDetails.Append("<td class='TableData' style='color:#000203;font-weight:bold;text-align:left;padding:5px;box-shadow: 1px 1px 1px 1px rgb(174, 215, 235);' colspan='4' >" & HtmlText(sType) & "</td>")
                                sbPatientDetails.Append("</tr>")
                                sbPatientDetails.Append("<tr>")
                                sbPatientDetails.Append("<td></td>")
                                sbPatientDetails.Append("</tr>")


                            End If

                        End If

                        ' lInvCount starts at 0 and is not reset per order, so investigation
                        ' numbers carry on from one order's table to the next within a call.
                        lInvCount = lInvCount + 1

                        sbPatientDetails.Append("<tr>")

                        sbPatientDetails.Append("<td class='TableData'>" & lInvCount & "</td>")
                        ' ReqDate is parsed through ConvertToDate in the stated format into
                        ' VerbalDate, and only the time part is shown.
                        objGen.ConvertToDate(row.Item("ReqDate"), VerbalDate, "dd/MM/yyyy hh:mm:ss tt")

                        sbPatientDetails.Append("<td class='TableData' style='text-align:left;'>" & VerbalDate.ToString("hh:mm:ss tt", CultureInfo.InvariantCulture) & "</td>")
                        sbPatientDetails.Append("<td class='TableData' style='text-align:left;'>" & HtmlText(StrConv(row.Item("Description"), VbStrConv.ProperCase)) & "</td>")

                        sbPatientDetails.Append("<td class='TableData' style='word-break:break-word;'>" & HtmlText(IIf(IsDBNull(row.Item("Remarks")), "", row.Item("Remarks"))) & "</td>")

                        sbPatientDetails.Append("</tr>")


                    Next

                    If dtInvList.Rows.Count > 0 Then
                        sbPatientDetails.Append("</table>")
                    End If

                    If dtInvList.Rows.Count > 0 Then
                        sbPatientDetails.Append("</div>")
                        sbPatientDetails.Append("</div>")


                    End If

                    ' The approving doctor and approval remarks are added only when VOC_APPROVED
                    ' is "Y".
                    If DR("VOC_APPROVED") = "Y" Then

                        sbPatientDetails.Append("<div width='100%'>")


                        sbPatientDetails.Append("<table width='100%' class='TableData'>")
                        sbPatientDetails.Append("<tr>")


                        sbPatientDetails.Append("<td width='15%' >Approved Doctor </td>")
                        sbPatientDetails.Append("<td>:</td>")
                        sbPatientDetails.Append("<td style='font-weight: bold;'>Dr. " & HtmlText(DR("ApprDr")) & " </td>")

                        sbPatientDetails.Append("</tr><tr>")
                        sbPatientDetails.Append("<td style='width: 4%;'>Remarks </td>")
                        sbPatientDetails.Append("<td>:</td>")

                        sbPatientDetails.Append("<td style='word-break:break-word;'>" & HtmlText(DR("VOC_APPRREMARKS")) & " </td>")

                        sbPatientDetails.Append("</tr>")

                        sbPatientDetails.Append("</table></div>")

                    End If

                    sbPatientDetails.Append("</div>")      'Closes the outer div opened for each verbal order

                Next

            End If

            ' With no verbal orders the builder is never written to, so the result is an empty
            ' string rather than Nothing.
            Return sbPatientDetails.ToString()

        Catch ex As Exception
            objAppError.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


        ' Reached only when the Try block throws, after logging, so callers must handle Nothing.
        Return Nothing

    End Function

    ''' <summary>
    ''' Writes every stored remark whose text contains sWord, matched without regard to case, as
    ''' clickable items, or a red "No Data Found" item when none match.
    ''' </summary>
    Private Sub RAD_GetRemarks(ByVal sWord As String)

        Dim objBLL_Cssd As New CssdBLL
        Dim drRes() As DataRow
        Dim dt_Remarks As New DataTable
        Dim sFilter As String = ""
        Dim sbFilteredData As New StringBuilder

        dt_Remarks = objBLL_Cssd.GetRemarks("")

        ' The case-insensitive setting makes the LIKE filter below match regardless of letter
        ' case; for example, "fever" matches "High Fever".
        dt_Remarks.CaseSensitive = False

        ' Quotes are doubled so the word stays inside the filter literal; an empty or Nothing word
        ' gives '%%', which matches every remark.
        sFilter = "REMARKS LIKE '%" + If(sWord, "").Replace("'", "''") + "%'"

        drRes = dt_Remarks.[Select](sFilter)

        If drRes.Count > 0 Then
            sbFilteredData.AppendLine("<Ul>")
            For Each drM As DataRow In drRes
                ' Each item passes REMARKS and REMARKS_KEY through ScriptArg to the page's
                ' InsertRemarks function and highlights the HTML-encoded search word in the
                ' displayed text.
                sbFilteredData.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertRemarks('" & ScriptArg(drM.Item("REMARKS")) & "','" & ScriptArg(drM.Item("REMARKS_KEY")) & "');"">" & GenFunction.HighlightWord(HtmlText(drM.Item("REMARKS")), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            sbFilteredData.AppendLine("</Ul>")
        Else
            sbFilteredData.AppendLine("<Ul>")
            sbFilteredData.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
            sbFilteredData.AppendLine("</Ul>")
        End If

        ' This method has no Try block, so an error from GetRemarks or the filter goes to the
        ' caller and nothing is written.
        Response.Write(sbFilteredData.ToString)

    End Sub


End Class
