Imports System
Imports System.Data
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Net.Dns

Partial Class AjaxRequest
    Inherits System.Web.UI.Page


#Region "Nurse Station"

    ''' <summary>
    ''' Nurse station version of the patient header: photo, ID, titled name, gender with date of
    ''' birth, age, mobile number, an admitted flag, admission details and last-visit details, then
    ''' the toolbar. Output is buffered and written once, so no matching patient or an exception
    ''' leaves the response empty.
    ''' </summary>
    Private Sub NS_LoadPatientInfo(ByVal sPatientNo As String, Optional ByVal type As String = "")
        Dim objBAL As New PatientBLL()
        Dim objNSBAL As New NSPatientSearchBLL()
        Dim Setting_BAL As New SettingsBLL
        Dim hospitalSettings As New HospitalSettingsDto
        Dim ds As New DataTable()
        Dim dtdoctor As New DataTable()
        Dim sb_html As New StringBuilder
        Dim objgenfunc As New GenFunction
        Dim patientage As String
        Try
            ' Last-visit doctor and date are looked up from the pt_no request value, not from the
            ' sPatientNo argument.
            dtdoctor = objNSBAL.GetVisitDoctorName(Request("pt_no"))
            hospitalSettings = Setting_BAL.GetHospitalSettings()
            ' In-patient requests pass the visit number from VisitSlno to narrow the lookup;
            ' otherwise only the patient number is passed.
            If Request("OPIP") = "IP" Then

                ds = objBAL.GetPatientById(sPatientNo, "IP", Request("VisitSlno"))

            Else
                ds = objBAL.GetPatientById(sPatientNo)

            End If
            If ds.Rows.Count = 0 Then
                Exit Sub
            End If
            ' Same age format as the EMR header: non-zero parts joined with ", ", e.g. 0 years, 3
            ' months, 12 days gives "3 Months, 12 Days". patientage starts as Nothing, which
            ' compares equal to "", so the first part gets no leading comma.
            If (ds.Rows(0)("PTN_YEARAGE") > 0) Then
                patientage = ds.Rows(0)("PTN_YEARAGE") & " Years"
            End If
            If (ds.Rows(0)("PTN_MONTHAGE") > 0) Then
                If patientage <> "" Then
                    patientage &= ", "
                End If
                patientage = patientage & ds.Rows(0)("PTN_MONTHAGE") & " Months"
            End If
            If (ds.Rows(0)("PTN_DAYAGE") > 0) Then
                If patientage <> "" Then
                    patientage &= ", "
                End If
                patientage = patientage & ds.Rows(0)("PTN_DAYAGE") & " Days"
            End If
            sb_html.AppendLine("<div id='divPatDG' style='width:100%;margin-bottom: 50px;'>")
            sb_html.AppendLine(" <img  id='PatimgPhoto' class='LGShadow LGBorder' ")
            If IsDBNull(ds.Rows(0)("PatientPhoto")) = False Then
                sb_html.AppendLine("src='" & hospitalSettings.WebImagePath & "\PatientPhoto\" & ds.Rows(0)("PatientPhoto") & "'")
            Else
                sb_html.AppendLine("src='../Img/nophoto.png'")
            End If
            sb_html.AppendLine("style='padding: 4px;border-color: rgb(168, 168, 168);margin-bottom: 5px;height:88px;float:left; margin-right:10px' align='middle'>")
            sb_html.AppendLine("<div id='lblPatId' style='color: rgb(255, 0, 41);'>" & HttpUtility.HtmlEncode(ds.Rows(0)("PT_NO").ToString()) & "</div>")
            ' Dots are stripped from the title and one ". " is added before proper-casing, so
            ' title "MRS." and name "JANE DOE" show as "Mrs. Jane Doe"; the whole string is then
            ' HTML-encoded.
            sb_html.AppendLine("  <div id='lblPatName' style='font-weight: bold;white-space: initial;width:100%;'>" & HttpUtility.HtmlEncode(StrConv(ds.Rows(0)("PTC_TITLE").ToString.Replace(".", "") & ". " & ds.Rows(0)("PTC_PTNAME"), vbProperCase)) & " </div>")
            'patdob
            If IsDBNull(ds.Rows(0)("PTD_DOB")) = False Then
                ' A known date of birth is shown as dd/MM/yyyy after the gender; a null shows the
                ' gender alone.
                sb_html.AppendLine(" <div id='lblPatDOB'>" & GetGender(ds.Rows(0)("PTC_SEX")) & ", " & objgenfunc.GetDateString(ds.Rows(0)("PTD_DOB"), "dd/MM/yyyy") & "</div>")
            Else
                sb_html.AppendLine(" <div id='lblPatDOB'>" & GetGender(ds.Rows(0)("PTC_SEX")) & "</div>")
            End If
            'Patage
            sb_html.AppendLine(" <div id='lblPatAge'>" & patientage & "</div>")
            sb_html.AppendLine("<div id='lblPatContact' style=''>" & HttpUtility.HtmlEncode(ds.Rows(0)("PTC_MOBILE").ToString()) & "</div>   ")

            ' The admitted banner depends only on a non-empty IPNO request value, not on the
            ' patient record.
            If Request("IPNO") <> "" Then
                sb_html.AppendLine("<div id='lbladmit' style='color:Green;text-transform: uppercase;font-weight:bold;'>Admitted Patient</div>   ")
            End If
            ' Admission details come from the IPNO, BedNo, Ward and RmOcupBy request values, each
            ' HTML-encoded; the table is written even when they are empty.
            sb_html.AppendLine("<table class='TableData FS11 TableDataHover' style='width:98%;'>")

            sb_html.AppendLine("<tr>")
            sb_html.AppendLine("<td  style ='font-weight: bold;background-color:#a3a3a3' colspan='4'>ADMISSION DETAILS</td>")
            sb_html.AppendLine("</tr>")
            sb_html.AppendLine("<tr>")
            sb_html.AppendLine("<td class='TableHead' style ='font-weight: bold;background-color: rgb(224, 224, 224);'>IPNO</td>")
            sb_html.AppendLine("<td class='TableHead' style ='font-weight: bold;background-color: rgb(224, 224, 224);'>Bed</td>")
            sb_html.AppendLine("<td class='TableHead' style ='font-weight: bold;background-color: rgb(224, 224, 224);'>Ward</td>")
            sb_html.AppendLine("<td class='TableHead' style ='font-weight: bold;background-color: rgb(224, 224, 224);'>Room Occupied By</td>")
            sb_html.AppendLine("</tr>")

            sb_html.AppendLine("<tr>")
            sb_html.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(Request("IPNO")) & " </td>")
            sb_html.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(Request("BedNo")) & " </td>")
            sb_html.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(Request("Ward")) & "</td>")
            sb_html.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(Request("RmOcupBy")) & "</td>")
            sb_html.AppendLine("</tr>")
            sb_html.AppendLine("</table>")

            sb_html.AppendLine("<table class='TableData FS11 TableDataHover' style='width:98%;'>")
            sb_html.AppendLine("<tr>")
            sb_html.AppendLine("<td style ='font-weight: bold;background-color:#a3a3a3' colspan='2'>LAST VISIT DETAILS</td>")
            sb_html.AppendLine("</tr>")
            sb_html.AppendLine("<tr>")
            sb_html.AppendLine("<td class='TableHead' style ='font-weight: bold;background-color: rgb(224, 224, 224);'>DOCTOR</td>")
            sb_html.AppendLine("<td class='TableHead' style ='font-weight: bold;background-color: rgb(224, 224, 224);'>DATE</td>")
            sb_html.AppendLine("</tr>")
            sb_html.AppendLine("<tr>")
            ' Last visit uses the first row of the doctor lookup; a null doctor or date, or no
            ' rows at all, leaves blank cells so the table keeps its two-column shape.
            If dtdoctor.Rows.Count > 0 Then
                sb_html.AppendLine("  <td style='cursor:text' >" & IIf(IsDBNull(dtdoctor.Rows(0)("LASTVISITDOCTOR")) = False, dtdoctor.Rows(0)("LASTVISITDOCTOR"), "") & " </td>")
                sb_html.AppendLine("  <td style='cursor:text' >" & IIf(IsDBNull(dtdoctor.Rows(0)("VSD_DATE")) = False, dtdoctor.Rows(0)("VSD_DATE"), "") & " </td>")
            Else
                sb_html.AppendLine("  <td style='cursor:text' > </td>")
                sb_html.AppendLine("  <td style='cursor:text' > </td>")

            End If
            sb_html.AppendLine("</tr>")
            sb_html.AppendLine("</table>")
            sb_html.AppendLine(" </div>")
            sb_html.AppendLine("<div id='divPatientToolBar'>")
            sb_html.AppendLine(" <div style='float:right;'>")
            sb_html.AppendLine("  <img src='../img/Info.png' id='btnToolInfo' class='NewButton PToolClick' title='Patient Information' />")
            sb_html.AppendLine("  <img src='../img/LabResult.png' id='btnToolLab' class='NewButton PToolClick' title='Lab Result'/>")
            sb_html.AppendLine("  <img src='../img/RdioResult.png' id='btnToolRadio' class='NewButton PToolClick' title='Radiology Result'/>")
            sb_html.AppendLine("  <img src='../img/PatientLog.png' id='btnToolPLog' class='NewButton PToolClick' title='Patient Log' />")
            sb_html.AppendLine(" <img src='../img/Letters.png' id='btnToolLetters' class='NewButton PToolClick' title='Letters & Certificates' />")
            ' Same toolbar rules as the EMR header: Patient Files only for an empty type, and type
            ' "IP" switches the treatment button to btnToolTreatmentIP.
            If type = "" Then
                sb_html.AppendLine(" <img src='../img/Attach.png' id='btnToolAttach' class='NewButton PToolClick' title='Patient Files' />")
            End If
            If type <> "IP" Then
                sb_html.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatment' class='NewButton PToolClick' title='Treatment Summary' />")
            Else
                sb_html.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatmentIP' class='NewButton PToolClick' title='Treatment Summary' />")
            End If

            ' HtmlAttributeEncode escapes the value for the quoted attribute, so client script can
            ' read visit number, date and doctor code back from these hidden fields.
            sb_html.AppendLine("<input type='hidden' id='hdnVisitNo' value='" & HttpUtility.HtmlAttributeEncode(Request("VisitSlno")) & "'/>")

            sb_html.AppendLine("<input type='hidden' id='hdnVisitDate' value='" & HttpUtility.HtmlAttributeEncode(Request("VisitDate")) & "'/>")
            sb_html.AppendLine("<input type='hidden' id='hdnDo_Code' value='" & HttpUtility.HtmlAttributeEncode(Request("docode")) & "'/>")
            sb_html.AppendLine(" </div>")
            sb_html.AppendLine("</div>")
            Response.Write(sb_html.ToString())
        Catch ex As Exception
            With objgenfunc
                ' Only logged; the caller receives an empty response.
                .AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            End With

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Writes the doctors available to a user, filtered by sWord and optionally by hospital code,
    ''' as an autocomplete list of links that call the client InsertDoctor function.
    ''' </summary>
    Private Sub GetUserWiseDoctorList(ByVal UserCode As String, Optional ByVal sWord As String = "", Optional ByVal MultiHospitalCode As String = "")
        Dim objBAL As New DoctorBLL()
        Dim ds As New DataTable()
        Dim sb_html As New StringBuilder
        Try
            ds = objBAL.GetUserWiseDoctors(UserCode, sWord, MultiHospitalCode)
            If (ds.Rows.Count > 0) Then
                sb_html.AppendLine("<Ul>")
            End If
            ' No matches produce a self-contained list with a red "No Doctors Found" entry; the
            ' loops below then add nothing and the closing tag further down is skipped, so the
            ' list is closed exactly once in either case.
            If ds.Rows.Count = 0 Then
                sb_html.AppendLine("<Ul>")
                sb_html.AppendLine("<li><span style='color:red'>No Doctors Found</span></li>")
                sb_html.AppendLine("</Ul>")
            End If
            ' With a ctrlId request value, the target control id is passed as second argument and
            ' the doctor code third; otherwise InsertDoctor gets name and code only. Names are
            ' JavaScript-escaped and then attribute-encoded because they sit in a single-quoted
            ' literal inside the onclick attribute.
            If Request("ctrlId") <> "" Then
                For Each dRow As DataRow In ds.Rows
                    sb_html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dRow("DocName").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & dRow("DoCode") & "');"">" & GenFunction.HighlightWord(dRow("DocName").ToString(), sWord) & "</a></li>")
                Next
            Else
                For Each dRow As DataRow In ds.Rows
                    sb_html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dRow("DocName").ToString())) & "','" & dRow("DoCode") & "');"">" & GenFunction.HighlightWord(dRow("DocName").ToString(), sWord) & "</a></li>")
                Next
            End If

            If (ds.Rows.Count > 0) Then
                sb_html.AppendLine("</Ul>")
            End If
            Response.Write(sb_html.ToString())
        Catch ex As Exception
            Dim objgenfunc As New GenFunction
            With objgenfunc
                .AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            End With

        End Try
    End Sub
    ''' <summary>
    ''' Writes an autocomplete list of active doctors whose name contains sWord, optionally limited
    ''' to the specialty of the doctor named by the DoCode request value.
    ''' </summary>
    Private Sub EMR_ActiveDoctorList(ByVal sWord As String)
        Dim objBAL As New DoctorBLL()
        Dim ds_doc As New DataTable()
        Dim sb_html As New StringBuilder
        Dim sql As String
        Dim drow_new As DataRow
        Dim drow_new_noeditng As DataRow
        Try
            ' With DoCode set, a subquery limits matches to doctors sharing that doctor's SP_CODE;
            ' quotes are doubled in both the word and the code.
            If Request("DoCode") <> "" Then
                sql = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim().Replace("'", "''") & "')"
            Else
                sql = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            End If
            ds_doc = objBAL.GetDatatable(sql)
            ' Keeps only rows with Active='Yes'. CopyToDataTable throws when given no rows, so the
            ' empty case uses Clone instead, which yields an empty table with the same columns and
            ' lets the code below run unchanged.
            ds_doc = If(ds_doc.Select("Active='Yes'").Length > 0, ds_doc.Select("Active='Yes'").CopyToDataTable, ds_doc.Clone())
            ' An empty result writes nothing at all, unlike GetUserWiseDoctorList, which writes a
            ' "No Doctors Found" entry.
            If (ds_doc.Rows.Count > 0) Then
                sb_html.AppendLine("<Ul>")
            End If
            ' Same InsertDoctor argument order as GetUserWiseDoctorList: ctrlId, when present,
            ' goes between name and code.
            If Request("ctrlId") <> "" Then
                For Each drow_new In ds_doc.Rows
                    sb_html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(drow_new("DocName").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & drow_new("DoCode") & "');"">" & GenFunction.HighlightWord(drow_new("DocName").ToString(), sWord) & "</a></li>")
                Next
            Else
                For Each drow_new_noeditng In ds_doc.Rows
                    sb_html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(drow_new_noeditng("DocName").ToString())) & "','" & drow_new_noeditng("DoCode") & "');"">" & GenFunction.HighlightWord(drow_new_noeditng("DocName").ToString(), sWord) & "</a></li>")
                Next
            End If

            If (ds_doc.Rows.Count > 0) Then
                sb_html.AppendLine("</Ul>")
            End If
            Response.Write(sb_html.ToString())

        Catch ex As Exception
            Dim objgenfunc As New GenFunction
            With objgenfunc
                .AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Writes the doctor autocomplete list used for OP notes. The Anasthetist request flag switches
    ''' to a theater lookup by hospital; otherwise one filter is chosen from the DoCode request
    ''' value, the excluded codes in notdocode or the specialty of docode, and DeptCode decides
    ''' which query runs it.
    ''' </summary>
    Private Sub EMR_OPNotesDoctorList(ByVal sWord As String, Optional ByVal DeptCode As String = "", Optional ByVal notdocode As String = "", Optional ByVal docode As String = "")
        Dim objBAL As New DoctorBLL()
        Dim ds_doc As New DataTable()
        Dim sb_html As New StringBuilder

        Dim sql As String = ""
        Dim sqlnoediting As String = ""
        Try
            ' The anaesthetist lookup takes the hospital code from session; its rows use the
            ' column names Doc_name and Do_Code instead of DocName and DoCode.
            If Request("Anasthetist") = "Y" Then
                Dim objThBAL As New TheaterBLL
                ds_doc = objThBAL.GetDoctorByDepartment("N", Session("HoCode"), "", sWord.ToUpper.Replace("'", "''"))
                If (ds_doc.Rows.Count > 0) Then
                    sb_html.AppendLine("<Ul>")
                End If
                ' Same InsertDoctor argument order as the other lists, with ctrlId between name
                ' and code when present.
                If Request("ctrlId") <> "" Then
                    For Each drow_new As DataRow In ds_doc.Rows

                        sb_html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(drow_new("Doc_name").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & drow_new("Do_Code") & "');"">" & GenFunction.HighlightWord(drow_new("Doc_Name").ToString(), sWord) & "</a></li>")

                    Next
                Else
                    For Each drow_new_noeditng As DataRow In ds_doc.Rows
                        sb_html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(drow_new_noeditng("Doc_name").ToString())) & "','" & drow_new_noeditng("Do_Code") & "');"">" & GenFunction.HighlightWord(drow_new_noeditng("Doc_Name").ToString(), sWord) & "</a></li>")
                    Next
                End If

                If (ds_doc.Rows.Count > 0) Then
                    sb_html.AppendLine("</Ul>")
                End If


            Else

                ' notdocode is a comma-separated code list turned into a quoted SQL IN list:
                ' "D1,D2" becomes "D1','D2", which the "( '" and "')" around it complete as
                ' ('D1','D2'). Comparing a String with Nothing treats "" as Nothing, so an empty
                ' list skips this step.
                If notdocode <> Nothing Then
                    notdocode = notdocode.Replace("'", "''").Replace("""", "''")
                    notdocode = notdocode.Replace(",", "','")
                End If

                ' Filters are built twice: sql starts with " AND " and qualifies columns with
                ' DOCTOR for GetDeptWiseAvailDoctors, while sqlnoediting uses alias A for
                ' GetDatatable. Only the first matching condition applies, in the order DoCode
                ' request value, notdocode, docode, then the name match alone.
                If Request("DoCode") <> "" Then
                    sql = " AND DOCTOR.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND DOCTOR.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim().Replace("'", "''") & "')"

                    sqlnoediting = " A.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim().Replace("'", "''") & "')"

                ElseIf notdocode <> Nothing Then

                    sql = " AND DOCTOR.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' and DOCTOR.DO_CODE not in ( '" & notdocode & "')"

                    sqlnoediting = " A.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' and A.DO_CODE not in ( '" & notdocode & "')"
                ElseIf Not docode = Nothing Then
                    ' Looks up docode's department doctors to read the specialty from Spec_code in
                    ' the first row; with no rows both filter strings stay empty.
                    ds_doc = objBAL.GetDeptDoctors(docode, , "N")
                    If ds_doc.Rows.Count > 0 Then
                        sql = " AND DOCTOR.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND DOCTOR.SP_CODE='" & ds_doc.Rows(0)("Spec_code") & "'"

                        sqlnoediting = " A.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND A.SP_CODE='" & ds_doc.Rows(0)("Spec_code") & "'"
                    End If
                Else
                    sql = " AND DOCTOR.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"

                    sqlnoediting = " A.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
                End If

                ' A department code appends a DP_CODE condition to sql and runs the
                ' department-aware query; without one the alias-A filter runs through
                ' GetDatatable.
                If Not DeptCode = "" Then
                    sql = sql & " AND DEPARTMENT.DP_CODE ='" & DeptCode.Replace("'", "''") & "'"
                    ds_doc = objBAL.GetDeptWiseAvailDoctors(sql)

                Else
                    ds_doc = objBAL.GetDatatable(sqlnoediting)
                End If

                ' The list is opened and closed only around matches, so an empty result writes
                ' nothing.
                If (ds_doc.Rows.Count > 0) Then
                    sb_html.AppendLine("<Ul>")
                End If
                If Request("ctrlId") <> "" Then
                    For Each drow_new As DataRow In ds_doc.Rows

                        sb_html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(drow_new("DocName").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & drow_new("DoCode") & "');"">" & GenFunction.HighlightWord(drow_new("DocName").ToString(), sWord) & "</a></li>")

                    Next
                Else
                    For Each drow_new_noeditng As DataRow In ds_doc.Rows
                        sb_html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(drow_new_noeditng("DocName").ToString())) & "','" & drow_new_noeditng("DoCode") & "');"">" & GenFunction.HighlightWord(drow_new_noeditng("DocName").ToString(), sWord) & "</a></li>")
                    Next
                End If

                If (ds_doc.Rows.Count > 0) Then
                    sb_html.AppendLine("</Ul>")
                End If


            End If
            'html dynamic

            Response.Write(sb_html.ToString())

        Catch ex As Exception
            Dim objgenfunc As New GenFunction
            With objgenfunc
                .AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
            End With
        End Try
    End Sub
End Class
