Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System
Imports System.Data
Imports System.Web.Script.Services
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Dynamic
Imports System.Text
Imports System.IO
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.HttpApplication
Imports System.Web.HttpRequest
Imports System.Web.HttpResponse
Imports Cylaza.Sysatro.CAS.Domain.FamilyMedicineApp
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Convert

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


#Region "Declaration"

    Private Sub GetIPSchemeInfo(ByVal FromDate As Date, ByVal ToDate As Date, Optional ByVal Scheme As String = "", Optional ByVal Insurance As String = "", Optional ByVal DataType As String = "", Optional ByVal PtNo As String = "",
                                Optional ByVal IPNumber As String = "", Optional sType As String = "", Optional tpain As String = "", Optional ByVal InsuranceNo As String = "", Optional ByVal callfrom As String = "", Optional ByVal billno As String = "")
        ' DiagnoLinkBLL supplies both the top-up insurance lookup and the inpatient bill query
        ' used further down, so one instance serves the whole method.
        Dim CDB As New DiagnoLinkBLL
        Dim dt As New DataTable, dtpat As DataTable, DTvisit As New DataTable
        Dim obj As GenFunction, Hset As HospitalSettingsDto
        Dim core As PatientBLL : Dim sb As New StringBuilder : Dim bll As SettingsBLL : Dim drVisit As DataRow
        Dim icnt As Integer = 0 : obj = New GenFunction : core = New PatientBLL : bll = New SettingsBLL
        Hset = New HospitalSettingsDto : dtpat = New DataTable
        Try

            ' Hospital settings are loaded first because their WebImagePath is the base for the
            ' patient photo URL built in the header card.
            Hset = bll.GetHospitalSettings()
            ' The OPIP request value picks the lookup: "IP" fetches the patient row for the
            ' VisitNo in the request, and any other value, including a missing one, looks the
            ' patient up by number alone. Only the first returned row is used from here on.
            If Request("OPIP") = "IP" Then
                dtpat = core.GetPatientById(PtNo, "IP", Request("VisitNo"), "", "")
            Else
                dtpat = core.GetPatientById(PtNo, "", "", "", "")

            End If

            ' With no patient row the method returns before anything is appended, so the caller
            ' receives an empty response body rather than a partial panel.
            If dtpat.Rows.Count = 0 Then Exit Sub

            ' sAge joins only the non-zero parts of the stored age with ", ". For example, 2
            ' years, 0 months and 5 days gives "2 Years, 5 Days". When all three parts are zero
            ' the age line is left blank.
            Dim sAge As String
            If dtpat.Rows(0)("PTN_YEARAGE") > 0 Then
                sAge = dtpat.Rows(0)("PTN_YEARAGE") & " Years"
            End If
            If dtpat.Rows(0)("PTN_MONTHAGE") > 0 Then
                ' The separator is added only when an earlier part is already present, so the text
                ' never starts with a comma.
                If sAge <> "" Then
                    sAge = sAge & ", "
                End If
                sAge = sAge & dtpat.Rows(0)("PTN_MONTHAGE") & " Months"
            End If
            If dtpat.Rows(0)("PTN_DAYAGE") > 0 Then
                If sAge <> "" Then
                    sAge = sAge & ", "
                End If
                sAge = sAge & dtpat.Rows(0)("PTN_DAYAGE") & " Days"
            End If
            ' The header card (photo, id, name, gender and birth date, age, mobile, insurance
            ' badges) sits inside divPatDG, which is closed only after the top-up badges are
            ' added.
            sb.AppendLine("<div id='divPatDG' style='width:100%;margin-bottom: 20px;'>")
            sb.AppendLine(" <img  id='PatimgPhoto' class='LGShadow LGBorder' ")
            ' A stored photo file name is served from the PatientPhoto folder under the hospital's
            ' web image path. A null column falls back to the bundled placeholder image.
            If IsDBNull(dtpat.Rows(0)("PatientPhoto")) = False Then
                sb.AppendLine("src='" & Hset.WebImagePath & "\PatientPhoto\" & dtpat.Rows(0)("PatientPhoto") & "'")
            Else
                sb.AppendLine("src='" & "../Img/nophoto.png'")
            End If
            sb.AppendLine("style='padding: 4px;border-color: rgb(168, 168, 168);margin-bottom: 5px;height:88px;float:left; margin-right:10px' align='middle'>")
            sb.AppendLine("<div id='lblPatId' style='color: rgb(255, 0, 41);'>" & HttpUtility.HtmlEncode(dtpat.Rows(0)("PT_NO").ToString()) & "</div>")
            ' The name is converted to proper case before it is encoded, so "ABC DEF" is shown as
            ' "Abc Def".
            sb.AppendLine("  <div id='lblPatName' style='font-weight: bold;'>" & HttpUtility.HtmlEncode(StrConv(dtpat.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase)) & " </div>")
            ' Gender is always shown. The date of birth follows it in dd/MM/yyyy form only when
            ' PTD_DOB is not null.
            If IsDBNull(dtpat.Rows(0)("PTD_DOB")) = False Then
                sb.AppendLine(" <div id='lblPatDOB'>" & GetGender(dtpat.Rows(0)("PTC_SEX")) & ", " & obj.GetDateString(dtpat.Rows(0)("PTD_DOB"), "dd/MM/yyyy") & "</div>")
            Else
                sb.AppendLine(" <div id='lblPatDOB'>" & GetGender(dtpat.Rows(0)("PTC_SEX")) & "</div>")
            End If

            sb.AppendLine(" <div id='lblPatAge'>" & sAge & "</div>")

            sb.AppendLine("<div id='lblPatContact' style=''>" & HttpUtility.HtmlEncode(dtpat.Rows(0)("PTC_MOBILE").ToString()) & "</div>   ")
            Dim dttopup As DataTable
            ' Top-up insurance is looked up by the InsuranceNo argument together with the
            ' TopUpBill request value. Only the first returned row is read, and each of its two
            ' badges appears only when that column is non-null.
            dttopup = CDB.GetTopupInsurance(InsuranceNo, Request("TopUpBill"))
            If dttopup.Rows.Count > 0 Then
                If IsDBNull(dttopup.Rows(0)("INC_DESC")) = False Then
                    sb.AppendLine("<div id='lblPatInsurance' class='RedRBCurveBox' style='background-color: rgb(21, 129, 58);margin-left:100px;margin-right:10px;'>" & "Insurance:" & dttopup.Rows(0)("INC_DESC").ToString() & "</div>   ")
                End If
                If IsDBNull(dttopup.Rows(0)("INC_PAYERID")) = False Then
                    sb.AppendLine("<div id='lblPayerID' class='RedRBCurveBox' style='margin-left:100px;margin-right:10px;'>" & "Payer ID:" & dttopup.Rows(0)("INC_PAYERID").ToString() & "</div>   ")
                End If
            End If
            sb.AppendLine(" </div>")
            ' "ReviewCancel" callers fetch bills filtered directly by billno. Every other caller
            ' fetches the whole date, scheme and insurance range and then narrows it in memory to
            ' this patient and admission.
            If callfrom = "ReviewCancel" Then
                DTvisit = CDB.GetIPBills(FromDate, ToDate, Scheme, Insurance, DataType, "", billno, "", "", "", "")
            Else
                dt = CDB.GetIPBills(FromDate, ToDate, Scheme, Insurance, DataType, "", "", "", "", "", "")
                ' The DataTable filter matches pt_no and ip_no exactly. CopyToDataTable is reached
                ' only when at least one row matches, because it throws on an empty row set. With
                ' no match DTvisit stays an empty table.
                If dt.Select("pt_no = '" & PtNo & "' AND ip_no = '" & IPNumber & "' ").Count > 0 Then
                    DTvisit = dt.Select("pt_no = '" & PtNo & "' AND ip_no = '" & IPNumber & "' ").CopyToDataTable()
                End If
            End If

            ' The claim table is emitted only when matching bill rows exist. With none, neither
            ' the header nor the body appears.
            If DTvisit.Rows.Count > 0 Then
                sb.AppendLine("<table id='tblIPSchemeInfo' width='100%' border='0' cellspacing='1' cellpadding='2' class='CommonTable dataTable'>")
                sb.AppendLine("<thead>")
                sb.AppendLine("<tr>")
                sb.AppendLine("<th style='width:10%'>Policy No.</th>")
                sb.AppendLine("<th  style='width:10%'>Card No.</th>")
                sb.AppendLine("<th style='width:10%;'>Claim No.</th>")
                sb.AppendLine("<th style='width:10%;'>Approval Code</th>")
                sb.AppendLine("</tr>")
                sb.AppendLine("</thead>")

                icnt = 1
                sb.AppendLine("<tbody>")
                ' Each bill row becomes one table row with its four values HTML-encoded, so two
                ' bills for the same admission produce two rows.
                For Each drVisit In DTvisit.Rows
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("Ins_Policyno").ToString()) & "</td>")
                    sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("Cardno").ToString()) & "</td>")
                    sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("ClaimNo").ToString()) & "</td>")
                    sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("ApprovalCode").ToString()) & "</td>")
                    sb.AppendLine("</tr>")
                    icnt += 1
                Next
                sb.AppendLine("</tbody>")
                sb.AppendLine("</table>")
            End If


            ' The toolbar is rendered with display:none. Its buttons and hidden inputs are present
            ' in the markup but not visible unless that style is changed.
            sb.AppendLine("<div id='divPatientToolBar' style='display: none;'>")
            sb.AppendLine(" <div style='float:right;padding-right:5px;'>")
            ' Review and auditing pages (Page = FirstReview, SecReview or Auditing) get only the
            ' two treatment-summary buttons. Any other page gets all eight buttons. In both cases
            ' the treatment button carries the btnToolTreatmentIP id.
            If Request.QueryString("Page") = "FirstReview" Or Request.QueryString("Page") = "SecReview" Or Request.QueryString("Page") = "Auditing" Then
                sb.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatmentIP' class='NewButton PToolClick' title='Treatment Summary' />")
                sb.AppendLine(" <img src='../img/ExtTreatmentSum.png' id='btnToolExternalTreatment' class='NewButton PToolClick' title='External Treatment Summary' />")
            Else
                sb.AppendLine("  <img src='../img/Info.png' id='btnToolInfo' class='NewButton PToolClick' title='Patient Information' />")
                sb.AppendLine("  <img src='../img/LabResult.png' id='btnToolLab' class='NewButton PToolClick' title='Lab Result'/>")
                sb.AppendLine("  <img src='../img/RdioResult.png' id='btnToolRadio' class='NewButton PToolClick' title='Radiology Result'/>")
                sb.AppendLine("  <img src='../img/PatientLog.png' id='btnToolPLog' class='NewButton PToolClick' title='Patient Log' />")
                sb.AppendLine(" <img src='../img/Letters.png' id='btnToolLetters' class='NewButton PToolClick' title='Letters & Certificates' />")
                sb.AppendLine(" <img src='../img/Attach.png' id='btnToolAttach' class='NewButton PToolClick' title='Patient Files' />")
                sb.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatmentIP' class='NewButton PToolClick' title='Treatment Summary' />")
                sb.AppendLine(" <img src='../img/ExtTreatmentSum.png' id='btnToolExternalTreatment' class='NewButton PToolClick' title='External Treatment Summary' />")
            End If
            ' The hidden inputs carry the request's IPNumber, AdmitDate, DoCode, pt_no and OPIP
            ' values, HTML-encoded, into the rendered markup.
            sb.AppendLine("<input type='hidden' id='hdnIPNo' value='" & HttpUtility.HtmlEncode(Request("IPNumber")) & "'/>")
            sb.AppendLine("<input type='hidden' id='hdnAdmitDate' value='" & HttpUtility.HtmlEncode(Request("AdmitDate")) & "'/>")

            sb.AppendLine("<input type='hidden' id='hdnDoCode' value='" & HttpUtility.HtmlEncode(Request("DoCode")) & "'/>")
            sb.AppendLine("<input type='hidden' id='hdnPtNo' value='" & HttpUtility.HtmlEncode(Request("pt_no")) & "'/>")
            sb.AppendLine("<input type='hidden' id='hdnPatType' value='" & HttpUtility.HtmlEncode(Request("OPIP")) & "'/>")
            sb.AppendLine(" </div>")


            sb.AppendLine("</div>")
            If sb.ToString = "" Then

            End If

            ' The whole fragment is written in one call at the end, so an exception at any earlier
            ' point leaves the response empty.
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' Exceptions are logged with the method name and the raw request URL and then
            ' swallowed, so the caller sees an empty body rather than an error status.
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' This is the outpatient version of the scheme panel. It builds the same header card and
    ''' top-up badges as the inpatient one, then a policy table from GetOPPolicyDetails keyed by
    ''' ModuleName and ModuleNo, then a visible toolbar. Everything is written to the response and
    ''' nothing is returned. Unlike the inpatient panel, this one reads sType and tpain.
    ''' </summary>
    Private Sub GetOPSchemeInfo(ByVal ModuleName As String, ByVal ModuleNo As String, ByVal InsuranceNo As String, Optional ByVal pt_no As String = "", Optional ByVal sType As String = "", Optional ByVal tpain As String = "")
        Dim CDB As New DiagnoLinkBLL
        Dim dt As New DataTable : Dim DTvisit As New DataTable
        Dim dtpat As DataTable
        dtpat = New DataTable
        Dim obj As GenFunction : Dim core As New PatientBLL
        Dim bll As New SettingsBLL : Dim Hset As New HospitalSettingsDto
        Dim sb As StringBuilder : sb = New StringBuilder
        Dim drVisit As DataRow : Dim icnt As Integer = 0 : obj = New GenFunction
        Try

            Hset = bll.GetHospitalSettings()
            ' Patient lookup mode follows the OPIP request value here too, while the pt_no
            ' argument supplies the patient number.
            If Request("OPIP") = "IP" Then
                dtpat = core.GetPatientById(pt_no, "IP", Request("VisitNo"), "", "")
            Else
                dtpat = core.GetPatientById(pt_no, "", "", "", "")

            End If

            ' A missing patient ends the call with nothing written.
            If dtpat.Rows.Count = 0 Then Exit Sub

            Dim sAge As String
            If dtpat.Rows(0)("PTN_YEARAGE") > 0 Then
                sAge = dtpat.Rows(0)("PTN_YEARAGE") & " Years"
            End If
            If dtpat.Rows(0)("PTN_MONTHAGE") > 0 Then
                If sAge <> "" Then
                    sAge = sAge & ", "
                End If
                sAge = sAge & dtpat.Rows(0)("PTN_MONTHAGE") & " Months"
            End If
            If dtpat.Rows(0)("PTN_DAYAGE") > 0 Then
                If sAge <> "" Then
                    sAge = sAge & ", "
                End If
                sAge = sAge & dtpat.Rows(0)("PTN_DAYAGE") & " Days"
            End If

            ' The header markup and element ids are the same as in the inpatient panel, so a
            ' change to one usually needs the same change in the other.
            sb.AppendLine("<div id='divPatDG' style='width:100%;margin-bottom: 20px;'>")
            sb.AppendLine(" <img  id='PatimgPhoto' class='LGShadow LGBorder' ")
            If IsDBNull(dtpat.Rows(0)("PatientPhoto")) = False Then
                sb.AppendLine("src='" & Hset.WebImagePath & "\PatientPhoto\" & dtpat.Rows(0)("PatientPhoto") & "'")
            Else
                sb.AppendLine("src='" & "../Img/nophoto.png'")
            End If

            sb.AppendLine("style='padding: 4px;border-color: rgb(168, 168, 168);margin-bottom: 5px;height:88px;float:left; margin-right:10px' align='middle'>")
            sb.AppendLine("<div id='lblPatId' style='color: rgb(255, 0, 41);'>" & HttpUtility.HtmlEncode(dtpat.Rows(0)("PT_NO").ToString()) & "</div>")
            sb.AppendLine("  <div id='lblPatName' style='font-weight: bold;'>" & HttpUtility.HtmlEncode(StrConv(dtpat.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase)) & " </div>")
            If IsDBNull(dtpat.Rows(0)("PTD_DOB")) = False Then
                sb.AppendLine(" <div id='lblPatDOB'>" & GetGender(dtpat.Rows(0)("PTC_SEX")) & ", " & obj.GetDateString(dtpat.Rows(0)("PTD_DOB"), "dd/MM/yyyy") & "</div>")
            Else
                sb.AppendLine(" <div id='lblPatDOB'>" & GetGender(dtpat.Rows(0)("PTC_SEX")) & "</div>")
            End If

            sb.AppendLine(" <div id='lblPatAge'>" & sAge & "</div>")

            sb.AppendLine("<div id='lblPatContact' style=''>" & HttpUtility.HtmlEncode(dtpat.Rows(0)("PTC_MOBILE").ToString()) & "</div>   ")

            Dim dttopup As DataTable
            dttopup = CDB.GetTopupInsurance(InsuranceNo, Request("TopUpBill"))
            If dttopup.Rows.Count > 0 Then
                If IsDBNull(dttopup.Rows(0)("INC_DESC")) = False Then
                    sb.AppendLine("<div id='lblPatInsurance' class='RedRBCurveBox' style='background-color: rgb(21, 129, 58);margin-left:100px;margin-right:10px;'>" & "Insurance:" & dttopup.Rows(0)("INC_DESC").ToString() & "</div>   ")
                End If
                If IsDBNull(dttopup.Rows(0)("INC_PAYERID")) = False Then
                    sb.AppendLine("<div id='lblPayerID' class='RedRBCurveBox' style='margin-left:100px;margin-right:10px;'>" & "Payer ID:" & dttopup.Rows(0)("INC_PAYERID").ToString() & "</div>   ")
                End If
            End If
            sb.AppendLine(" </div>")

            ' Policy rows are fetched with the TopUpBill request value and the tpain argument
            ' passed along with the module identifiers, the insurance number and the patient
            ' number.
            dt = CDB.GetOPPolicyDetails(ModuleName, ModuleNo, InsuranceNo, pt_no, Request("TopUpBill"), tpain)
            ' The table and its header are always written, whether or not any policy rows come
            ' back.
            sb.AppendLine("<table id='tblOPSchemeInfo' width='100%' border='0' cellspacing='1' cellpadding='2' class='CommonTable dataTable'>")

            sb.AppendLine("<thead>")
            sb.AppendLine("<tr>")
            sb.AppendLine("<th style='width:10%'>Policy/Card No.</th>")
            sb.AppendLine("<th  style='width:10%'>Card No.</th>")
            sb.AppendLine("<th style='width:10%;'>Claim No.</th>")
            sb.AppendLine("<th style='width:10%;'>Approval Code</th>")
            sb.AppendLine("</tr>")
            sb.AppendLine("</thead>")


            sb.AppendLine("<tbody>")
            If dt.Rows.Count > 0 Then
                icnt = 1
                ' Only modules "OPC" and "PBL" show claim number and approval code. For any other
                ' ModuleName, such as "XYZ", those two cells are written empty, so only policy and
                ' card numbers appear.
                If ModuleName = "OPC" Or ModuleName = "PBL" Then
                    For Each drVisit In dt.Rows
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("Ins_Policyno").ToString()) & "</td>")
                        sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("Cardno").ToString()) & "</td>")
                        sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("ClaimNo").ToString()) & "</td>")
                        sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("ApprovalCode").ToString()) & "</td>")
                        sb.AppendLine("</tr>")
                        icnt += 1
                    Next
                Else
                    For Each drVisit In dt.Rows
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("Ins_Policyno").ToString()) & "</td>")
                        sb.AppendLine("<td style='width:10%' class='content'>" & HttpUtility.HtmlEncode(drVisit("Cardno").ToString()) & "</td>")
                        sb.AppendLine("<td style='width:10%' class='content'></td>")
                        sb.AppendLine("<td style='width:10%' class='content'></td>")
                        sb.AppendLine("</tr>")
                        icnt += 1
                    Next
                End If
            Else
                ' With no policy rows, a single row of four empty cells is written so the table
                ' keeps its shape.
                sb.AppendLine("<tr>")
                sb.AppendLine("<td style='width:10%' class='content'></td>")
                sb.AppendLine("<td style='width:10%' class='content'></td>")
                sb.AppendLine("<td style='width:10%' class='content'></td>")
                sb.AppendLine("<td style='width:10%' class='content'></td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("</tbody>")
            sb.AppendLine("</table>")

            ' This toolbar has no display:none, unlike the inpatient one, so it is visible as soon
            ' as the fragment is inserted.
            sb.AppendLine("<div id='divPatientToolBar'>")
            sb.AppendLine(" <div style='float:right;padding-right:5px;'>")

            If Request.QueryString("Page") = "FirstReview" Or Request.QueryString("Page") = "SecReview" Or Request.QueryString("Page") = "Auditing" Then

                ' On review pages the treatment button id follows the sType argument: "IP" gives
                ' btnToolTreatmentIP, and anything else gives btnToolTreatment.
                If sType <> "IP" Then
                    sb.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatment' class='NewButton PToolClick' title='Treatment Summary' />")
                Else
                    sb.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatmentIP' class='NewButton PToolClick' title='Treatment Summary' />")
                End If
                sb.AppendLine(" <img src='../img/ExtTreatmentSum.png' id='btnToolExternalTreatment' class='NewButton PToolClick' title='External Treatment Summary' />")
            Else
                sb.AppendLine("  <img src='../img/Info.png' id='btnToolInfo' class='NewButton PToolClick' title='Patient Information' />")
                sb.AppendLine("  <img src='../img/LabResult.png' id='btnToolLab' class='NewButton PToolClick' title='Lab Result'/>")
                sb.AppendLine("  <img src='../img/RdioResult.png' id='btnToolRadio' class='NewButton PToolClick' title='Radiology Result'/>")
                sb.AppendLine("  <img src='../img/PatientLog.png' id='btnToolPLog' class='NewButton PToolClick' title='Patient Log' />")
                sb.AppendLine(" <img src='../img/Letters.png' id='btnToolLetters' class='NewButton PToolClick' title='Letters & Certificates' />")
                sb.AppendLine(" <img src='../img/Attach.png' id='btnToolAttach' class='NewButton PToolClick' title='Patient Files' />")

                ' Off review pages the same choice follows the OPIP request value instead of
                ' sType, so the two branches can pick different ids for the same call.
                If Request("OPIP") <> "IP" Then
                    sb.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatment' class='NewButton PToolClick' title='Treatment Summary' />")
                Else
                    sb.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatmentIP' class='NewButton PToolClick' title='Treatment Summary' />")
                End If

                sb.AppendLine(" <img src='../img/ExtTreatmentSum.png' id='btnToolExternalTreatment' class='NewButton PToolClick' title='External Treatment Summary' />")
            End If


            ' The hidden inputs carry VisitNo and VisitDate where the inpatient panel carries
            ' IPNumber and AdmitDate. The remaining three match the inpatient panel.
            sb.AppendLine("<input type='hidden' id='hdnVisitNo' value='" & HttpUtility.HtmlEncode(Request("VisitNo")) & "'/>")
            sb.AppendLine("<input type='hidden' id='hdnVisitDate' value='" & HttpUtility.HtmlEncode(Request("VisitDate")) & "'/>")


            sb.AppendLine("<input type='hidden' id='hdnDoCode' value='" & HttpUtility.HtmlEncode(Request("DoCode")) & "'/>")
            sb.AppendLine("<input type='hidden' id='hdnPtNo' value='" & HttpUtility.HtmlEncode(Request("pt_no")) & "'/>")
            sb.AppendLine("<input type='hidden' id='hdnPatType' value='" & HttpUtility.HtmlEncode(Request("OPIP")) & "'/>")

            sb.AppendLine(" </div>")


            sb.AppendLine("</div>")
            If sb.ToString = "" Then

            End If

            ' The fragment is written only after every part has been built, so a failure part-way
            ' through writes nothing.
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' Logged and swallowed as in the inpatient panel, so the client receives an empty
            ' body.
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
