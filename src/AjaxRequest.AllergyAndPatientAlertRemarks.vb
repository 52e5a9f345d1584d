Imports System.IO
Imports System.Globalization
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports Cylaza.Sysatro.CAS.Domain
Imports CylaZa.Sysatro.CAS.Core
Imports System.Web.Script.Serialization


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


    Private Sub EMR_LoadAllergyAndPatientAlertRemarkDetails(ByVal PtNo As String, ByVal VisitNo As String, ByVal _docode As String, Optional ByVal CallFrom As String = "", Optional ByVal visitDate As String = "")

        Try
            Dim sbsignificantdata As StringBuilder
            Dim objallergies As AllergiesBLL
            Dim dtAllergies As DataTable
            Dim dtNKA As DataTable
            Dim dtNKAHistory As DataTable
            Dim dt As DataTable
            Dim ObjGenFun As GenFunction
            Dim AllayMedicines As String = ""
            Dim defaultCount As Integer = 0
            Dim drremarksCount As Integer = 0
            Dim ObjSettings As SettingsBLL
            Dim objDocSett As DoctorSettingsDto
            Dim objOpConsult As OpConsultDto
            Dim ObjOpConsultBLL As OpConsultBLL
            Dim ObjCareDeskSettings As CareDeskSettingsDto
            Dim ObjCareDeskSettingBLL As CareDeskSettingsBLL
            Dim ShowSignificantData As Boolean = False
            Dim consult As Boolean = False

            objallergies = New AllergiesBLL
            dtAllergies = New DataTable
            dtNKA = New DataTable
            dtNKAHistory = New DataTable
            dt = New DataTable
            sbsignificantdata = New StringBuilder
            ObjGenFun = New GenFunction

            ObjSettings = New SettingsBLL
            objDocSett = New DoctorSettingsDto

            objOpConsult = New OpConsultDto
            ObjOpConsultBLL = New OpConsultBLL

            ObjCareDeskSettings = New CareDeskSettingsDto
            ObjCareDeskSettingBLL = New CareDeskSettingsBLL

            ' Doctor settings are looked up by the "DoCode" request value, not by the _docode
            ' argument. They control the lab-result section and the allergy section further down.
            objDocSett = ObjSettings.GetDoctorSettings(Request("DoCode"))

            ' When the request comes from the "CD" module, the show-significant-data flag comes
            ' from the care desk settings for the session's hospital code. For every other module
            ' it comes from the doctor settings loaded above.
            If Request("CModule") = "CD" Then
                ObjCareDeskSettings = ObjCareDeskSettingBLL.GetCareDeskSettings(Session("HoCode"))
                ShowSignificantData = ObjCareDeskSettings.ShowSignificantData
            Else
                ShowSignificantData = objDocSett.ShowSignificantData
            End If
            ' Nothing is built unless a patient number was given and significant data is enabled.
            ' In that case the Else branch at the end writes an empty string, so the caller always
            ' receives a response body.
            If PtNo.Length > 0 And ShowSignificantData Then
                ' A stored consultation exists for this visit, patient and doctor when the
                ' returned OpnKey is positive. The resulting flag is used only by the allergy
                ' section to decide whether to skip it.
                objOpConsult = ObjOpConsultBLL.GetOpConsultation(VisitNo, PtNo, _docode, "N")

                If objOpConsult.OpnKey > 0 Then
                    consult = True
                Else
                    consult = False
                End If

                ' This call's output does not go into sbsignificantdata. Everything below is
                ' collected in the builder and written in one piece at the end.
                GetPatientInfecDesceaseList(PtNo, "Y")
                'Lab Result
                If objDocSett.ShowLabResultsInRightPanel = "Y" Then
                    Dim objLabResult As LabResultBLL
                    Dim dtLabResult As DataTable
                    Dim ToDate As DateTime = DateTime.Today
                    ' The lab window runs from six calendar months before today up to today, both
                    ' taken from the server clock.
                    Dim FromDate As DateTime = DateTime.Today.AddMonths(-6)

                    objLabResult = New LabResultBLL
                    dtLabResult = New DataTable
                    Dim dtCDate As String = ""

                    ' The doctor-specific count decides whether the lab section is built at all.
                    ' Only a positive count leads to fetching results.
                    Dim count As Integer = objLabResult.SelecteLabResulsforRightPanel(_docode)

                    If count <> 0 AndAlso count > 0 Then
                        dt = objLabResult.GetLabResults(PtNo, FromDate, ToDate, "", "", "", "", _docode, "S", 0, "", 0, "")

                        ' Only results flagged panic or abnormal are shown. The same filter and
                        ' descending bmd_date sort are applied again in the loop below, so the
                        ' newest results come first.
                        If dt.Rows.Count > 0 AndAlso dt.Select("panic > 0 or abnormal > 0", "bmd_date DESC").Length > 0 Then

                            sbsignificantdata.Append("<div  style='max-height:220px;overflow:auto;'>")
                            sbsignificantdata.Append("<table class='TableData FS11' bgcolor='#FFFFFF' style='width: 100%;'>")
                            sbsignificantdata.Append("<tr><td colspan='2'><div class='SubText' style='margin-top: 0px;margin-bottom: 0px;'>Investigation Alert</div></td></tr>")
                            sbsignificantdata.Append("<tr>")
                            sbsignificantdata.Append("<td class='TableHead'><b>Procedure</b></td>")
                            sbsignificantdata.Append("<td class='TableHead' style='text-align: center;'><b>Result</b></td>")
                            sbsignificantdata.Append("</tr>")

                            Dim drLabResult As DataRow
                            Dim prov As String = ""
                            Dim provcolor As String = ""
                            ' Rows are sorted newest first, so results sharing a timestamp sit
                            ' next to each other. They fall under a single date header row.
                            For Each drLabResult In dt.Select("panic>0 or abnormal>0", "bmd_date DESC")

                                ' defaultCount is not reset before the allergy lists, which use it
                                ' for their numbering. For example, three flagged lab rows make
                                ' the first allergy appear as number 4.
                                defaultCount = defaultCount + 1

                                ' A TSC_CHECKED value of "P" marks the result as provisional. A
                                ' "P" badge is prefixed to the result, and the whole row gets the
                                ' provisional colour class and tooltip.
                                If drLabResult.Item("TSC_CHECKED") = "P" Then
                                    prov = "<span class='Provisional' title='Provisional Result'>P</span>"
                                    provcolor = "class='ProvisionalColor' " & "title='Provisional Result' "
                                Else
                                    prov = ""
                                    provcolor = ""
                                End If

                                ' A grey header row is added only when the formatted date differs
                                ' from the last one written. For example, rows at 10:00, 10:00 and
                                ' 09:00 produce two headers: one above the first two rows and one
                                ' above the last.
                                If dtCDate <> ObjGenFun.GetDateString(drLabResult.Item("bmd_date"), "dd/MM/yyyy hh:mm:ss tt") Then
                                    sbsignificantdata.Append("<tr><td class='TableData' style='padding-left: 2px;background-color: #ccc;font-weight: bold;padding-top: 3px;' colspan='2'>" & ObjGenFun.GetDateString(drLabResult.Item("bmd_date"), "dd/MM/yyyy hh:mm:ss tt") & "</td></tr>")
                                    dtCDate = ObjGenFun.GetDateString(drLabResult.Item("bmd_date"), "dd/MM/yyyy hh:mm:ss tt")
                                End If

                                sbsignificantdata.Append("<tr " & provcolor & "><td class='TableData' style='padding-left: 2px;'>" & Server.HtmlEncode(drLabResult.Item("PDC_PRINT").ToString) & "</td>")

                                ' The text result (TSC_RESULT) takes priority over the numeric
                                ' result (TSN_RESULT). The abnormal flag is checked before the
                                ' panic flag, so a row flagged both ways is styled orange as
                                ' abnormal.
                                If IsDBNull(drLabResult.Item("TSC_RESULT")) = False And drLabResult.Item("TSC_RESULT").ToString.Trim <> "" Then
                                    If drLabResult.Item("TSC_ABNORMAL") = "Y" Then
                                        ' In the abnormal and panic branches, only '<' and '>' are
                                        ' escaped in the result text. The neutral branch uses full
                                        ' HTML encoding.
                                        sbsignificantdata.Append("<td  class='TableData FB' style='width:10%;'>" & prov & "<span  style='color: orange;font-weight:bold;font-size:14px;'>" & drLabResult.Item("TSC_RESULT").ToString.Replace("<", "&lt;").Replace(">", "&gt;") & " " & IIf(IsDBNull(drLabResult.Item("tsc_resultsymbol")), "", drLabResult.Item("tsc_resultsymbol")) & "<img src='../Img/pending.png' style='vertical-align:sub;height:16px;' title='Abnormal' /></span></td>")
                                    ElseIf drLabResult.Item("TSC_PANIC") = "Y" Then
                                        sbsignificantdata.Append("<td  class='TableData FB' style='width:10%;'>" & prov & "<span  style='color: red;font-weight:bold;font-size:14px;'>" & drLabResult.Item("TSC_RESULT").ToString.Replace("<", "&lt;").Replace(">", "&gt;") & " " & IIf(IsDBNull(drLabResult.Item("tsc_resultsymbol")), "", drLabResult.Item("tsc_resultsymbol")) & "<img src='../Img/Panic.png' style='vertical-align:sub;height:20px;' title='Panic' /></span></td>")
                                    Else
                                        sbsignificantdata.Append("<td  class='TableData FB' style='padding-top: 3px;text-align: center;'>" & prov & "" & Server.HtmlEncode(drLabResult.Item("TSC_RESULT").ToString) & " " & IIf(IsDBNull(drLabResult.Item("tsc_resultsymbol")), "", drLabResult.Item("tsc_resultsymbol")) & "</td>")
                                    End If
                                ElseIf IsDBNull(drLabResult.Item("TSN_RESULT")) = False And drLabResult.Item("TSN_RESULT").ToString.Trim <> "" Then
                                    ' The range check runs only when both normal limits are
                                    ' numeric. Otherwise the numeric value is shown without
                                    ' colouring.
                                    If IsNumeric(drLabResult.Item("TSN_FROM_NORM")) And IsNumeric(drLabResult.Item("TSN_TO_NORM")) Then
                                        ' A value outside the closed range [from, to] is shown in
                                        ' red. With limits 3.5 and 5.0, a result of 5.6 or 3.2
                                        ' turns red, while 5.0 stays plain. Val reads the leading
                                        ' numeric part of the stored value.
                                        If (Val(drLabResult.Item("TSN_RESULT")) < CDbl(drLabResult.Item("TSN_FROM_NORM")) Or Val(drLabResult.Item("TSN_RESULT")) > CDbl(drLabResult.Item("TSN_TO_NORM"))) Then
                                            sbsignificantdata.Append("<td  class='TableData FB' style='padding-top: 3px;text-align: center;'>" & prov & "<span style='color:red'>" & Val(drLabResult.Item("TSN_RESULT")) & "  " & IIf(IsDBNull(drLabResult.Item("tsc_resultsymbol")), "", drLabResult.Item("tsc_resultsymbol")) & "</span></td>")
                                        Else
                                            sbsignificantdata.Append("<td  class='TableData FB' style='padding-top: 3px;text-align: center;'>" & prov & "" & Val(drLabResult.Item("TSN_RESULT")) & "  " & IIf(IsDBNull(drLabResult.Item("tsc_resultsymbol")), "", drLabResult.Item("tsc_resultsymbol")) & "</td>")
                                        End If
                                    Else
                                        sbsignificantdata.Append("<td  class='TableData FB' style='padding-top: 3px;text-align: center;'>" & prov & "" & Val(drLabResult.Item("TSN_RESULT")) & "  " & IIf(IsDBNull(drLabResult.Item("tsc_resultsymbol")), "", drLabResult.Item("tsc_resultsymbol")) & "</td>")
                                    End If
                                Else
                                    ' A row with neither a text nor a numeric result still gets an
                                    ' empty result cell, so the two-column layout is kept.
                                    sbsignificantdata.Append("<td  class='TableData FB' style='padding-top: 3px;text-align: center;'></td>")
                                End If
                            Next

                            sbsignificantdata.Append("</tr></table>")
                            sbsignificantdata.Append("</div>")
                        End If

                    End If

                End If

                'Allergy
                If objDocSett.DisableAllergyAlert = False Then

                    ' When called from EMR and the doctor's setting is on, the whole allergy block
                    ' is skipped once a consultation exists for the visit. Execution jumps to the
                    ' external reference section.
                    If CallFrom = "EMR" And objDocSett.AlleryAlertIfNonConsulted = True Then
                        If consult <> False Then
                            GoTo skipAllergy
                        End If
                    End If

                    ' Three separate lookups are made with type "D", type "X" and an empty type.
                    ' Their rows feed the drug list, the other-allergy list and the
                    ' no-known-allergies check below.
                    dtAllergies = objallergies.RetrieveAsDt(PtNo, 50, "D")
                    dtNKA = objallergies.RetrieveAsDt(PtNo, 50, "X")
                    dtNKAHistory = objallergies.RetrieveAsDt(PtNo, 50, "")
                    ' The no-known-allergies setting is read for the session's doctor code. This
                    ' can differ from the request's DoCode used for the doctor settings above.
                    Dim PhyIsNKADocsettings As Boolean = ObjSettings.GetDoctorNKASettings(Session("DoCode"))
                    ' The allergy panel appears if there is at least one drug allergy or other
                    ' allergy. It also appears when the NKA setting is on and any history row
                    ' exists.
                    If dtAllergies.Rows.Count > 0 Or dtNKA.Rows.Count > 0 Or ((PhyIsNKADocsettings = True) And dtNKAHistory.Rows.Count > 0) Then

                        sbsignificantdata.Append("<div style='width:100%;'>")
                        sbsignificantdata.Append("<table style='width:100%;background-color: gray;' cellspacing='0' cellpadding='5' >")
                        sbsignificantdata.Append("<tr>")
                        sbsignificantdata.Append("<td>")
                        sbsignificantdata.Append("<div class='SubText' style='margin-top: 0px;margin-bottom: 0px;'>Allergies </div>")
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("</tr>")
                        sbsignificantdata.Append("</table>")

                        sbsignificantdata.Append("<div style='height:50%;overflow-y:auto;'>")
                        sbsignificantdata.Append("<table style='width:100%;border: 1px solid #e2dfdf;' cellspacing='0' cellpadding='5'>")
                        For Each dr As DataRow In dtAllergies.Select()

                            If AllayMedicines.Length > 0 Then
                                AllayMedicines += "<br/>"
                            End If

                            defaultCount = defaultCount + 1

                            sbsignificantdata.Append("<tr>")
                            sbsignificantdata.Append("<td style='padding-right:8px;vertical-align:top;border-bottom:1px solid rgb(230, 230, 230);color:gray'>" & defaultCount & ".")
                            sbsignificantdata.Append("</td><td style='color:red;vertical-align:top;border-bottom:1px solid rgb(230, 230, 230)';>")
                            ' Generic name and the optional medicine item are put into proper case
                            ' before HTML encoding. For example, "paracetamol" with item "tab 500"
                            ' becomes "Paracetamol (Tab 500) ".
                            sbsignificantdata.Append(Server.HtmlEncode(StrConv(dr("GenericName") & IIf(IsDBNull(dr("MedicineItem")), "", " (" & dr("MedicineItem") & ") "), VbStrConv.ProperCase)))
                            ' Remarks are shown on a second line only when the column is not
                            ' DBNull. An empty-string remark still produces the label.
                            If Not IsDBNull(dr("REMARKS")) Then
                                sbsignificantdata.Append("<br /><label style='color:Black;word-break: break-word;'> Remarks :" & Server.HtmlEncode(dr("REMARKS").ToString()) & "</label>")
                            End If

                            sbsignificantdata.Append("</td></tr>")

                        Next

                        For Each dr As DataRow In dtNKA.Select()


                            If AllayMedicines.Length > 0 Then
                                AllayMedicines += "<br/>"
                            End If

                            defaultCount = defaultCount + 1

                            sbsignificantdata.Append("<tr>")
                            sbsignificantdata.Append("<td style='padding-right:8px;vertical-align:top;border-bottom:1px solid rgb(230, 230, 230);color:gray'>" & defaultCount & ".")
                            sbsignificantdata.Append("</td><td style='color:red;vertical-align:top;border-bottom:1px solid rgb(230, 230, 230)'>")
                            ' Other allergies are shown as type plus the OTHERALLERGY text in
                            ' brackets, proper-cased and encoded. They are numbered on from the
                            ' drug allergies.
                            sbsignificantdata.Append(Server.HtmlEncode(StrConv(dr("ALGYTYPE") & " (" & dr("OTHERALLERGY") & ") ", VbStrConv.ProperCase)))
                            sbsignificantdata.Append("</td></tr>")
                        Next
                        ' Only the first history row is checked. Its OTHERALLERGY text must equal
                        ' "NKA" ignoring case before the "No Known Allergies" line is added.
                        If PhyIsNKADocsettings = True And (dtNKAHistory IsNot Nothing AndAlso dtNKAHistory.Rows.Count > 0) Then
                            If dtNKAHistory.Rows(0)("OTHERALLERGY").ToString().ToUpper = "NKA" Then
                                sbsignificantdata.Append("<tr>")
                                sbsignificantdata.Append("<td style='color:red;vertical-align:top;border-bottom:1px solid rgb(230, 230, 230)'>")
                                sbsignificantdata.Append("<article>No Known Allergies</article>")
                                sbsignificantdata.Append("</td></tr>")
                            End If
                        End If

                        sbsignificantdata.Append("</table>")
                        sbsignificantdata.Append("</div>")
                        sbsignificantdata.Append("</div>")
                    End If
                End If

' This label is the jump target for the skipped allergy block. The external reference, remarks,
' vitals and discharge sections are built whether or not allergies were skipped.
skipAllergy:

                '***** Ext. Reference *****
                Dim dtExtReference As New DataTable

                ' External references are fetched with the visit, patient and doctor taken
                ' straight from the request, with type "A". They are not taken from this method's
                ' arguments.
                dtExtReference = ObjSettings.GetExternalReferenceDetails(Request("VisitNo"), Request("PtNo"), Request("DoCode"), "A")
                If dtExtReference.Rows.Count > 0 Then


                    sbsignificantdata.Append("<table width='100%' border='0' cellspacing='0' id='tblPrevExtReference' cellpadding='2' class='TableData CommonTable'>")
                    sbsignificantdata.Append("<tr>")
                    sbsignificantdata.Append("<td colspan='7'> <div class='SubText' style='margin-top: 0px;margin-bottom: 0px;'>External Reference</div></td>")
                    sbsignificantdata.Append("</tr>")
                    sbsignificantdata.Append("<tr>")
                    sbsignificantdata.Append("<th style='width: 1%;' align='center'>")
                    sbsignificantdata.Append("Sl#")
                    sbsignificantdata.Append("</th>")
                    sbsignificantdata.Append("<th style='width: 8%;' align='left'>")
                    sbsignificantdata.Append("Date")
                    sbsignificantdata.Append("</th>")
                    sbsignificantdata.Append("<th style='width: 20%;' align='left'>")
                    sbsignificantdata.Append("Ref. Hospital")
                    sbsignificantdata.Append("</th>")
                    sbsignificantdata.Append("<th style='width: 13%;' align='left'>")
                    sbsignificantdata.Append("Ref. Doctor")
                    sbsignificantdata.Append("</th>")
                    sbsignificantdata.Append("<th style='width: 35%;' align='left'>")
                    sbsignificantdata.Append("Remarks")
                    sbsignificantdata.Append("</th>")
                    sbsignificantdata.Append("<th style='width: 13%;' align='left'>")
                    sbsignificantdata.Append("Entered Doctor")
                    sbsignificantdata.Append("</th>")
                    sbsignificantdata.Append("<th style='width: 8%;' align='left'>")
                    sbsignificantdata.Append("Reply Send")
                    sbsignificantdata.Append("</th>")

                    sbsignificantdata.Append("</tr>")

                    ' i starts at 0 by default and is incremented before each row, so the serial
                    ' numbers run from 1.
                    Dim i As Integer
                    For Each drExtRef As DataRow In dtExtReference.Rows
                        i = i + 1
                        sbsignificantdata.Append("<tr>")
                        sbsignificantdata.Append("<td style='width: 2%;' align='center'>")
                        sbsignificantdata.Append(i)
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("<td style='width: 8%;' align='left'>")
                        sbsignificantdata.Append(drExtRef("Vsd_Date"))
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("<td style='width: 14%;white-space:normal;word-break:break-word;' align='left'>")
                        sbsignificantdata.Append(Server.HtmlEncode(drExtRef("Rhc_Desc").ToString()))
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("<td style='width: 13%;white-space:normal;word-break:break-word;' align='left'>")
                        sbsignificantdata.Append(Server.HtmlEncode(drExtRef("Doc_Name").ToString()))
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("<td style='width: 42%;white-space:pre-wrap;word-break:break-word;' align='left'>")
                        sbsignificantdata.Append(Server.HtmlEncode(drExtRef("Comments").ToString()))
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("<td style='width: 13%;white-space:normal;word-break:break-word;' align='left'>")
                        sbsignificantdata.Append(Server.HtmlEncode(drExtRef("Entdoctor").ToString()))
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("<td style='width: 8%;' align='left'>")
                        ' The reply column shows "Yes" only for a Ref_Mailsend value of "Y". Any
                        ' other value shows "No".
                        sbsignificantdata.Append(IIf(drExtRef("Ref_Mailsend") = "Y", "Yes", "No"))
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("</tr>")
                    Next
                    sbsignificantdata.Append("</table>")
                End If


                '***** Remarks *****
                Dim ObjPtBll As PatientBLL
                Dim objPtSett As SettingsBLL
                Dim doccode As String
                Dim hosobjset As HospitalSettingsDto
                Dim ObjIpnurnotesBLL As IPNursingNotesBLL
                Dim drRemark As DataRow
                Dim dtalert As DataTable
                ObjPtBll = New PatientBLL
                dtalert = New DataTable
                Dim dtApproxDis As DataTable
                'get hospitalsettings flag to show doctorwise patient remarks or not
                objPtSett = New SettingsBLL
                hosobjset = New HospitalSettingsDto
                ObjIpnurnotesBLL = New IPNursingNotesBLL

                Dim strdate As String
                doccode = ""

                hosobjset = objPtSett.GetHospitalSettings()
                ' A hospital-wide Docwisepatremarks value of "Y" selects the doctor-wise remarks
                ' table. Any other value shows only the patient's own alert remarks.
                If hosobjset.Docwisepatremarks = "Y" Then

                    dt = ObjPtBll.GetDocWisePatientRemarks(PtNo, _docode)
                    If dt.Rows.Count > 0 Then
                        sbsignificantdata.Append("<div style='width:100%;max-height: 230px;margin-top: 7px;' >")
                        sbsignificantdata.Append("<table style='width:100%;background-color: gray;'  cellspacing='0' cellpadding='5'  >")
                        sbsignificantdata.Append("<tr>")
                        sbsignificantdata.Append("<td>")
                        sbsignificantdata.Append("<div class='SubText' style='margin-top: 0px;margin-bottom: 0px;'>Remarks </div>")
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("</tr>")
                        sbsignificantdata.Append("</table>")
                        sbsignificantdata.Append("<div style='max-height:200px;overflow-y:auto;color:red'>")
                        sbsignificantdata.Append("<table class='CommonTable' style='width:100%;border: 1px solid #e2dfdf;'  cellspacing='0' cellpadding='5'>")
                        sbsignificantdata.Append("<th style='width:2%;color:black'> Sl#</th>")
                        sbsignificantdata.Append("<th style='width:25%;color:black'> Entry Date</th>")
                        sbsignificantdata.Append("<th style='width:20%;color:black'>Doctor Name</th>")
                        sbsignificantdata.Append("<th style='width:50%;color:black'>Remarks</th>")
                        sbsignificantdata.Append("</tr>")
                        For Each drRemark In dt.Select()
                            drremarksCount = drremarksCount + 1
                            sbsignificantdata.Append("<tr>")
                            sbsignificantdata.Append("<td style='width:2%;'>" & drremarksCount & "")
                            sbsignificantdata.Append("</td>")
                            ' Entry dates use a 12-hour clock with minutes and an AM/PM marker.
                            ' Seconds are left out, unlike the lab headers.
                            strdate = ObjGenFun.GetDateString(drRemark.Item("DRD_DATE"), "dd/MM/yyyy hh:mm tt")
                            sbsignificantdata.Append("<td style='width:2%;'>" & strdate & "")
                            sbsignificantdata.Append("</td>")
                            sbsignificantdata.Append("<td style='width:20%;;white-space: initial;'>" & Server.HtmlEncode(CStr(IIf(IsDBNull(drRemark.Item("DOC_NAME")), "", "" & drRemark.Item("DOC_NAME") & ""))) & "")
                            sbsignificantdata.Append("</td>")
                            sbsignificantdata.Append("<td style='width:20%;white-space: initial;'>")
                            ' Remarks are shown in proper case, so the original capitals in the
                            ' stored text are replaced.
                            sbsignificantdata.Append(Server.HtmlEncode(StrConv(CStr(IIf(IsDBNull(drRemark.Item("DRC_REMARKS")), "", "" & drRemark.Item("DRC_REMARKS") & "")), VbStrConv.ProperCase)))
                            sbsignificantdata.Append("</td></tr>")
                        Next
                        sbsignificantdata.Append("</table>")

                        ' Reset clears both rows and columns of the remarks table before the
                        ' patient record is loaded into the same variable.
                        dt.Reset()
                        dt = ObjPtBll.GetPatientById(PtNo, "", "", "", "")
                        If dt.Rows.Count > 0 Then
                            ' In this branch the alert remarks are appended under the doctor-wise
                            ' table whenever they are not null. The PtAlert flag is not checked
                            ' here, unlike the two fallback branches.
                            If Not IsDBNull(dt.Rows(0).Item("PtAlertRemarks")) Then
                                sbsignificantdata.Append("<div style='height:80px;overflow-y:auto;color:red'>")
                                sbsignificantdata.Append(Server.HtmlEncode(dt.Rows(0).Item("PtAlertRemarks").ToString()))
                                sbsignificantdata.Append("</div>")
                            End If
                        End If

                        sbsignificantdata.Append("</div>")
                        sbsignificantdata.Append("</div>")

                    Else
                        dt.Reset()
                        dt = ObjPtBll.GetPatientById(PtNo, "", "", "", "")
                        ' With no doctor-wise remarks, the Remarks panel appears only when the
                        ' patient's PtAlert is "Y" and the remarks column is not null. Both parts
                        ' are evaluated because And does not short-circuit.
                        If dt.Rows.Count > 0 AndAlso (dt.Rows(0).Item("PtAlert") = "Y" And Not IsDBNull(dt.Rows(0).Item("PtAlertRemarks"))) Then
                            sbsignificantdata.Append("<div style='width:100%; min-height: 100px;margin-top: 7px;' >")
                            sbsignificantdata.Append("<table style='width:100%;background-color: gray;' cellspacing='0' cellpadding='5'  >")
                            sbsignificantdata.Append("<tr>")
                            sbsignificantdata.Append("<td>")
                            sbsignificantdata.Append("<div class='SubText' style='margin-top: 0px;margin-bottom: 0px;'>Remarks </div>")
                            sbsignificantdata.Append("</td>")
                            sbsignificantdata.Append("</tr>")
                            sbsignificantdata.Append("</table>")
                            sbsignificantdata.Append("<div style='height:80px;overflow-y:auto;color:red'>")
                            sbsignificantdata.Append(Server.HtmlEncode(dt.Rows(0).Item("PtAlertRemarks").ToString()))
                            sbsignificantdata.Append("</div>")
                            sbsignificantdata.Append("</div>")
                        End If
                    End If

                Else
                    dt = ObjPtBll.GetPatientById(PtNo, "", "", "", "")
                    If dt.Rows.Count > 0 AndAlso (dt.Rows(0).Item("PtAlert") = "Y" And Not IsDBNull(dt.Rows(0).Item("PtAlertRemarks"))) Then
                        sbsignificantdata.Append("<div style='width:100%; min-height: 100px;margin-top: 7px;' >")
                        sbsignificantdata.Append("<table style='width:100%;background-color: gray;' cellspacing='0' cellpadding='5'  >")
                        sbsignificantdata.Append("<tr>")
                        sbsignificantdata.Append("<td>")
                        sbsignificantdata.Append("<div class='SubText' style='margin-top: 0px;margin-bottom: 0px;'>Remarks </div>")
                        sbsignificantdata.Append("</td>")
                        sbsignificantdata.Append("</tr>")
                        sbsignificantdata.Append("</table>")
                        sbsignificantdata.Append("<div style='height:80px;overflow-y:auto;color:red'>")
                        sbsignificantdata.Append(Server.HtmlEncode(dt.Rows(0).Item("PtAlertRemarks").ToString()))
                        sbsignificantdata.Append("</div>")
                        sbsignificantdata.Append("</div>")
                    End If

                End If

                'Panic Alert (Vital Signs)

                Dim str As String = ""
                ' The returned string is inserted as-is after the header cells. It is expected to
                ' contain the vital rows, and an empty or blank result omits the whole panel.
                str = EMROpVitalsPanicFlag(PtNo)

                If str.Trim <> "" Then

                    sbsignificantdata.Append("<div style='width:100%;min-height: 200px;margin-top: 7px;' >")
                    sbsignificantdata.Append("<table style='width:100%;background-color: gray;' cellspacing='0' cellpadding='5'  >")
                    sbsignificantdata.Append("<tr>")
                    sbsignificantdata.Append("<td>")
                    sbsignificantdata.Append("<div class='SubText' style='margin-top: 0px;margin-bottom: 0px;'>Panic Alert(Vital Signs) </div>")
                    sbsignificantdata.Append("</td>")
                    sbsignificantdata.Append("</tr>")
                    sbsignificantdata.Append("</table>")
                    sbsignificantdata.Append("<div style='height:200px;overflow-y:auto;color:red'>")
                    sbsignificantdata.Append("<table class='CommonTable' style='width:100%;width:100%;border: 1px solid #e2dfdf;' cellspacing='0' cellpadding='5'>")
                    sbsignificantdata.Append("<tr><th style='width:25%;color:black'>Consult Date</th>")
                    sbsignificantdata.Append("<th style='width:40%;color:black'>Vitals</th>")
                    sbsignificantdata.Append("<th style='width:10%;color:black;text-align:right;'>Value</th>")
                    sbsignificantdata.Append("<th style='width:25%;color:black'>Panic Range</th>")
                    sbsignificantdata.Append(str)
                    sbsignificantdata.Append("</table>")
                    sbsignificantdata.Append("</div>")
                    sbsignificantdata.Append("</div>")
                End If

                'Expected Discharge Date
                dtApproxDis = New DataTable
                dtApproxDis = ObjPtBll.LoadApproxDisDate(PtNo, VisitNo)
                ' The discharge line appears only when a row exists and IPD_PREDISDATE is not
                ' null. The date is shown as dd/MM/yyyy with the invariant culture, so server
                ' locale does not change the separators.
                If dtApproxDis.Rows.Count > 0 AndAlso Not IsDBNull(dtApproxDis.Rows(0).Item("IPD_PREDISDATE")) Then

                    sbsignificantdata.Append("<div style=' float:left;margin-top: 5px;' >")
                    sbsignificantdata.Append("<div class='SubText' style='margin-top: 0px;margin-bottom: 0px; float:left;'>Expected Discharge Date </div><div style='float:right;margin-top: 5px;margin-left: 7px;'><span style='color: black;font-weight: bold;'> " & CDate(dtApproxDis.Rows(0).Item("IPD_PREDISDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " </span></div>")
                    sbsignificantdata.Append("</div>")
                End If

                ' The HTML of every section is sent in one write. An exception before this point
                ' sends none of the sections.
                Response.Write(sbsignificantdata.ToString().Trim())
            Else
                Response.Write("")
            End If


        Catch ex As Exception
            Dim ObjNewFun As New GenFunction
            ' Failures are logged with the method name, message and request URL. The exception is
            ' not rethrown, so the client receives whatever was written before the error.
            ObjNewFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
