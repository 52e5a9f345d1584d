Imports Microsoft.VisualBasic
Imports System
Imports System.Web.UI
Imports System.Text

Imports System.Web.UI.WebControls


Imports System.Web
Imports System.Web.Mail
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.XPath

Imports Cylaza.Mediware.CAS
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core


Partial Public Class AjaxRequest

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Writes the stored observation note text for one record straight into the response. Only the
    ''' first returned row is read, and nothing is written when no row comes back or its
    ''' ONC_OBSERNOTES is DBNull, so the client then receives an empty body.
    ''' </summary>
    Private Sub CA_LoadObservationNotes(ByVal ONNSLNO As String)
        Dim objFun As New GenFunction
        Dim objBll As New Cylaza.Mediware.CAS.Domain.ObservationNotesBLL
        Dim mySb As New Text.StringBuilder
        Dim dt As New DataTable
        Try
            ' The DataTable created at declaration is replaced by the one returned here.
            dt = objBll.LoadObservationNotes(ONNSLNO)
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("ONC_OBSERNOTES")) Then
                    Response.Write(dt.Rows(0)("ONC_OBSERNOTES"))
                End If
            End If
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL. Nothing is written to the response, so on failure the client also sees an empty
            ' body.
            objFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        Finally
            ' Disposes whichever table dt holds at this point. If LoadObservationNotes threw, that
            ' is still the empty table from the declaration.
            dt.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Builds two HTML tables in one response: recent OP visits and IP admissions for the patient.
    ''' Each row gets a running serial number, and each table gets a "No Data Found" row when it has
    ''' no rows. A Clinic column is added to both the header and the body rows only when the
    ''' hospital settings mark a central hospital.
    ''' </summary>
    Private Sub CAS_AppointmentHistoryList(ByVal PtNo As String)
        Dim objFun As New GenFunction
        Try
            Dim dtAdmissions As New DataTable(), dr As DataRow, dp As DataRow
            Dim cs As Core.HospitalSettingsDto = New Core.HospitalSettingsDto
            Dim csBLL As Domain.SettingsBLL = New Domain.SettingsBLL
            cs = csBLL.GetHospitalSettings()
            ' The setting is reduced to "Y" or "N" once, so every Clinic-column check below
            ' compares the same value.
            Dim bCentralHospital As String = If(cs.CentralHospital = True, "Y", "N")
            Dim theSb As New StringBuilder()
            Dim visits As Object
            Dim iVs As Integer = 0
            Dim i As Integer = 0

            visits = New Object()
            ' With an empty patient number neither lookup runs. visits becomes Nothing and
            ' dtAdmissions stays the empty table created above, so both sections fall through to
            ' their empty-row output.
            If Len(PtNo) > 0 Then
                dtAdmissions = New Domain.AppointmentBLL().GetLastFourAdmissionDetl(PtNo, "")
                ' visits is typed Object, so the later visits.Select() call is resolved at run
                ' time against whatever object GetLastFourVisits returns.
                visits = New Domain.AppointmentBLL().GetLastFourVisits(PtNo, "")
            Else
                visits = Nothing
            End If
            theSb.AppendLine("     <div class='SubText' style='background-color:rgb(253, 144, 5);'>OP Visit Details</div>")
            theSb.AppendLine("    <div id='divOP' style='height:150px;'>")
            theSb.AppendLine("<table width='100%' border='0' cellspacing='0' class='CommonTable' id='tblVisitList'>  ")
            theSb.AppendLine("    <thead>")
            theSb.AppendLine("      <tr style='font-size: 13px;'> ")
            theSb.AppendLine("        <td style='width:10%'><b>SI#</b></td>  ")
            theSb.AppendLine("        <td style='width:10%'><b>Visit Date</b></td>")
            theSb.AppendLine("        <td style='width:15%'><b>Doctor name</b></td>")
            theSb.AppendLine("        <td style='width:15%'><b>Fees(Y/N)</b></td>")
            If bCentralHospital = "Y" Then	'Central Hosptial column
                theSb.AppendLine("        <td style='width:15%'><b>Clinic</b></td>")
            End If
            theSb.AppendLine("      </tr>                ")
            theSb.AppendLine("     </thead>              ")
            theSb.AppendLine("     <tbody>")
            If Not IsNothing(visits) Then
                ' Select() with no filter yields every row. iVs counts the rows and doubles as the
                ' SI# value, so three visits are numbered 1, 2 and 3.
                For Each dr In visits.Select()
                    theSb.AppendLine("      <tr style='font-size: 14px;'> ")
                    iVs = iVs + 1
                    theSb.AppendLine("<td style='width:10%'>" & iVs & "</td>")
                    ' A DBNull visit date prints as an empty cell. Other dates are formatted as
                    ' day/month/year by GetDateString.
                    theSb.AppendLine("<td style='width:10%'>" & IIf(IsDBNull(dr("VSD_DATE")), "", objFun.GetDateString(dr("VSD_DATE"), "dd/MM/yyyy")) & "</td>")
                    ' ProperCase capitalizes each word, so an upper-case name such as "ABC DEF"
                    ' shows as "Abc Def".
                    theSb.AppendLine("<td style='width:15%'>" & StrConv(dr("DOC_NAME"), VbStrConv.ProperCase, 0) & "</td>")
                    theSb.AppendLine("<td style='width:15%'>" & dr("VSC_FEES") & "</td>")
                    If bCentralHospital = "Y" Then	'Central Hosptial column
                        theSb.AppendLine("<td style='width:15%'>" & dr("MHC_ALIAS") & "</td>")
                    End If
                    theSb.AppendLine("</tr>")
                Next
            End If
            ' iVs stays 0 both when visits is Nothing and when it has no rows, so this one check
            ' covers both cases.
            If iVs = 0 Then
                theSb.AppendLine("<tr style='cursor:default'>")
                theSb.AppendLine("<td colspan='6' style='text-align:left'>No Data Found !</td>")
                theSb.AppendLine("</tr>")
            End If
            theSb.AppendLine("        </tbody></table>")
            theSb.AppendLine("    </div>")

            theSb.AppendLine("     <div class='SubText' style='background-color:rgb(253, 144, 5);'>IP Admission Details</div>")
            theSb.AppendLine("    <div id='divIP' style='height:150px;'>")
            theSb.AppendLine("<table width='100%' border='0' cellspacing='0' class='CommonTable' id='tblAdmissionList'>  ")
            theSb.AppendLine("    <thead>")
            theSb.AppendLine("      <tr style='font-size: 13px;'> ")
            theSb.AppendLine("        <td style='width:10%'><b>SI#</b></td>  ")
            theSb.AppendLine("        <td style='width:10%'><b>Admitted Date</b></td>")
            theSb.AppendLine("        <td style='width:15%'><b>Doctor name</b></td>")
            theSb.AppendLine("        <td style='width:15%'><b>Discharge Date</b></td>")
            If bCentralHospital = "Y" Then	'Central Hosptial column
                theSb.AppendLine("        <td style='width:15%'><b>Clinic</b></td>")
            End If
            theSb.AppendLine("      </tr>                ")
            theSb.AppendLine("     </thead>              ")
            theSb.AppendLine("     <tbody>")
            ' A separate counter i restarts the admission numbering at 1, independent of how many
            ' visits were listed.
            If dtAdmissions.Rows.Count > 0 Then
                For Each dp In dtAdmissions.Rows
                    theSb.AppendLine("      <tr style='font-size: 14px;'> ")
                    i = i + 1
                    theSb.AppendLine("<td style='width:10%'>" & i & "</td>")
                    theSb.AppendLine("<td style='width:10%'>" & IIf(IsDBNull(dp("IPD_DATE")), "", objFun.GetDateString(dp("IPD_DATE"), "dd/MM/yyyy")) & "</td>")
                    theSb.AppendLine("<td style='width:15%'>" & StrConv(dp("DOC_NAME"), VbStrConv.ProperCase, 0) & "</td>")
                    theSb.AppendLine("<td style='width:15%'>")
                    ' A missing discharge date leaves the cell empty instead of printing a date.
                    If Not IsDBNull(dp("IPD_DISC")) Then
                        theSb.AppendLine(objFun.GetDateString(dp("IPD_DISC"), "dd/MM/yyyy"))
                    End If
                    theSb.AppendLine("</td>")
                    If bCentralHospital = "Y" Then	'Central Hosptial column
                        theSb.AppendLine("<td style='width:15%'>" & dp("MHC_ALIAS") & "</td>")
                    End If
                    theSb.AppendLine("</tr>")
                Next
            End If

            If i = 0 Then
                theSb.AppendLine("<tr style='cursor:default'>")
                theSb.AppendLine("<td colspan='6' style='text-align:left'>No Data Found !</td>")
                theSb.AppendLine("</tr>")
            End If
            theSb.AppendLine("        </tbody></table>")
            theSb.AppendLine("    </div>")
            ' The markup is written only after both tables are complete. An exception part-way
            ' therefore writes just the failure message below, never a half-built table.
            Response.Write(theSb.ToString())
        Catch ex As Exception
            Response.Write("Failed to load visit history")
            objFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub


    ''' <summary>
    ''' Returns a doctor autocomplete list for the hospital code held in session, matching names
    ''' against sWord. Only active doctors are included outside a central hospital. Rows must have
    ''' DOC_NOTINAPPOIMENT = N. Each entry calls InsertDoctor with the name and code, with the
    ''' matched text highlighted. When no rows match, the response is empty, with no list tags.
    ''' Errors are only logged.
    ''' </summary>
    Private Sub AppointmentDoctors(ByVal sWord As String)
        Dim objBll As New DoctorBLL()

        Dim mhBLL = New HospitalBLL()
        Dim mhDto = New HospitalDto()
        Dim mhMulBLL = New MultiHospitalBLL()

        Dim objcriteria As New Criteria
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder()

        Dim cStatus As String = ""
        Dim cs As Core.HospitalSettingsDto
        Try
            cs = New Domain.SettingsBLL().GetHospitalSettings()
            If cs.CentralHospital = False Then
                objcriteria.Add("Active", "=", "Y", "AND ")
            End If
            objcriteria.Add("DOC_NOTINAPPOIMENT", "=", "N", "AND ")
            ' Single quotes in the search word are doubled, so a name like O'Neil stays inside the
            ' SQL string literal.
            objcriteria.Add("DocName", "LIKE", sWord.ToString().Replace("'", "''"), " ")
            dt = objBll.RetrieveAsDt(objcriteria, Session("HoCode"))
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each drow As DataRow In dt.Rows
                ' In the onclick argument, apostrophes are backslash-escaped so the JavaScript
                ' string is not cut short. The visible link text uses the unescaped name passed to
                ' HighlightWord.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & drow("DocName").ToString().Replace("'", "\'") & "','" & drow("DoCode") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objFun As New GenFunction
            objFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Passes the MLC flag for the patient and visit to EMR_UpdateMLC and writes back whatever
    ''' status string it returns. On any exception the client receives "F" instead, so callers read
    ''' "F" as failure.
    ''' </summary>
    Private Sub EMRUpdateMLC(ByVal PTNO As String, ByVal VSCSLNO As String, ByVal MLCFLAG As String)
        Dim msg As String
        Dim objBll As New OpConsultBLL

        Try
            msg = objBll.EMR_UpdateMLC(PTNO, VSCSLNO, MLCFLAG)
            Response.Write(msg)
        Catch ex As Exception
            msg = "F"
            Response.Write(msg)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a table of the patient's previous remarks filtered by doctor, but only when the
    ''' Docwisepatremarks setting is "Y"; otherwise the response is empty. When the setting is on
    ''' and no rows exist, a NoDataRemarks message div is written instead. Exceptions write a
    ''' message containing the error text rather than logging it.
    ''' </summary>
    Private Sub EMR_GetPatientPrevRemarks(ByVal ptno As String, ByVal docode As String)
        Dim dbf As New ClassDbFunctions
        Dim menuOption As StringBuilder = New StringBuilder()
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim objCommFun As New GenFunction
        Dim bos As New Domain.PatientBLL
        Dim myHospSettings As New Domain.SettingsBLL
        Dim csDto As New Core.HospitalSettingsDto
        Dim objBLL As New Domain.IPNursingNotesBLL
        Dim dtDate As String
        Dim sDepCode As String = ""
        Dim i As Integer = 0
        Try

            If docode <> "" Then
                sDepCode = objBLL.GetDepartmentByDoCode(docode)
            End If
            ' The settings are read after the department lookup. Any failure in either step goes
            ' to the same catch block and produces the error message.
            csDto = myHospSettings.GetHospitalSettings

            If csDto.Docwisepatremarks = "Y" Then
                dt = bos.GetDocWisePatientRemarks(ptno, docode)
                If dt.Rows.Count > 0 Then
                    menuOption.Append(("<table class='CommonTable' style='width:100%;margin-top:3px;'>"))
                    menuOption.Append(("<th style='width:2%;'> " & "Sl#" & "</th>"))
                    menuOption.Append(("<th style='width:25%;'> " & "Entry Date" & "</th>"))
                    menuOption.Append(("<th style='width:20%;'>" & "Doctor Name" & "</th>"))
                    menuOption.Append(("<th style='width:50%;'>" & "Remarks" & "</th>"))
                    menuOption.Append(("</tr>"))
                    For Each dr As System.Data.DataRow In dt.Select()
                        ' i numbers the rows from 1 in the order Select() returns them.
                        i += 1
                        menuOption.Append(("<tr>"))
                        menuOption.Append("<td>" & (i).ToString + "")
                        menuOption.Append(("</td>"))
                        ' The entry time uses a 12-hour clock with AM/PM, so 14:05 on a given day
                        ' shows as 02:05 PM.
                        dtDate = objCommFun.GetDateString(dr("DRD_DATE"), "dd/MM/yyyy hh:mm tt")
                        menuOption.Append("<td>" & dtDate + "")
                        menuOption.Append(("</td>"))
                        menuOption.Append(("<td>" & IIf(IsDBNull(dr("DOC_NAME")), "", ("" & dr("DOC_NAME") & "")) & ""))
                        menuOption.Append(("</td>"))
                        menuOption.Append("<td style='white-space: initial;'>")
                        ' Remarks are proper-cased first and then HTML-encoded, so characters such
                        ' as < or & in free text display literally instead of becoming markup.
                        menuOption.Append(HttpUtility.HtmlEncode(StrConv(IIf(IsDBNull(dr("DRC_REMARKS")), "", ("" & dr("DRC_REMARKS") & "")), VbStrConv.ProperCase)))
                        menuOption.Append(("</td></tr>"))
                    Next
                    menuOption.Append(("</table>"))
                Else
                    menuOption.Append(" <div class='NoDataRemarks'>There is no previous patient remarks.</div>")
                End If

            End If
            Response.Write(menuOption.ToString())
        Catch ex As Exception
            Response.Write("Ajax Request GetPrevPatientRemarks " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Treatment autocomplete: builds a SQL condition fragment, starting with " AND ", that
    ''' GetLaserTreatment adds to its query, matching LT_DESC anywhere in the text. When a doctor
    ''' code is given, results are limited to the department of that doctor's speciality. Unlike the
    ''' doctor list, an empty result still writes a list holding a red "No Data Found" item.
    ''' </summary>
    Private Sub EMR_TreatmentArea(ByVal sWord As String, Optional ByVal docode As String = "")
        Dim objBll As New DoctorBLL()
        Dim objcriteria As String
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder()

        Try
            ' The term is upper-cased, quote-doubled and wrapped in % wildcards, so "lase" becomes
            ' LT_DESC LIKE '%LASE%' and matches at any position.
            objcriteria = " AND LT_DESC LIKE '%" & sWord.ToUpper().Replace("'", "''") & "%'"
            If docode.Length > 0 Then
                ' The subquery goes from doctor to speciality to DP_CODE. It is compared with =,
                ' so it relies on DO_CODE identifying a single doctor.
                objcriteria += " AND DP_CODE = (SELECT DP_CODE FROM SPECIALITY,DOCTOR WHERE DOCTOR.SP_CODE = SPECIALITY.SP_CODE AND DOCTOR.DO_CODE='" & docode.Replace("'", "''") & "') "
            End If

            dt = objBll.GetLaserTreatment(objcriteria)

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each drow As DataRow In dt.Rows
                    ' The proper-cased description feeds both the InsertTreatment argument
                    ' (through JsArg) and the highlighted link text, so the picked value matches
                    ' what the user saw.
                    sb.AppendLine("<li><a href=""javascript:InsertTreatment('" & JsArg(StrConv(drow("LT_DESC").ToString(), VbStrConv.ProperCase)) & "','" & drow("LT_CODE") & "');"">" & GenFunction.HighlightWord(StrConv(drow("LT_DESC").ToString(), VbStrConv.ProperCase), sWord, "") & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)

        Catch ex As Exception
            Dim objFun As New GenFunction
            objFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as the treatment search, but over side effects: it matches LS_DESC
    ''' through GetSideEffects and calls InsertSideEffects with the description and LS_CODE on
    ''' click.
    ''' </summary>
    Private Sub EMR_SideEffects(ByVal sWord As String, Optional ByVal docode As String = "")
        Dim objBll As New DoctorBLL()
        Dim objcriteria As String
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder()

        Try
            ' For example, sWord "nau" gives the fragment AND LS_DESC LIKE '%NAU%'.
            objcriteria = "AND LS_DESC LIKE '%" & sWord.ToUpper().Replace("'", "''") & "%'"
            If docode.Length > 0 Then
                objcriteria += " AND DP_CODE = (SELECT DP_CODE FROM SPECIALITY,DOCTOR WHERE DOCTOR.SP_CODE = SPECIALITY.SP_CODE AND DOCTOR.DO_CODE='" & docode.Replace("'", "''") & "') "
            End If
            dt = objBll.GetSideEffects(objcriteria)

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each drow As DataRow In dt.Rows
                    ' The description passed to StrConv for the click argument is the field value
                    ' itself. The displayed text converts it with ToString first, then
                    ' proper-cases and highlights it.
                    sb.AppendLine("<li><a href=""javascript:InsertSideEffects('" & JsArg(StrConv(drow("LS_DESC"), VbStrConv.ProperCase)) & "','" & drow("LS_CODE") & "');"">" & GenFunction.HighlightWord(StrConv(drow("LS_DESC").ToString(), VbStrConv.ProperCase), sWord, "") & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                sb.AppendLine("</Ul>")
            End If
            ' The list is written only after every row is added. An exception before this point is
            ' logged and leaves the response empty.
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objFun As New GenFunction
            objFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

End Class
