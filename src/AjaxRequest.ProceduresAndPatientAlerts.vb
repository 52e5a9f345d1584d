Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.VisualBasic
Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Script.Services
Imports System.Web.Security.AntiXss
Imports CylazaFx40.Mediware.Security
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports System.Web

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "17092019"
    Private Sub EMR_GetFavouriteProcResult(ByVal Pt_no As String, ByVal DoCode As String)
        Dim objLabResult As New Cylaza.Mediware.CAS.Domain.LabResultBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim ResultText As String = ""
        Dim Num As Integer = 0
        Dim dynamic_count As Integer = 0
        Dim objGen As New GenFunction
        Try
            Dim blnTest As Boolean = False
            dt = objLabResult.FavouriteProcResult(DoCode, Pt_no)
            sb.AppendLine("<div class='SubText' style='margin-left: 5px;'>Normal Value Chart")
            sb.AppendLine("</div>")
            sb.AppendLine("<div>")
            sb.AppendLine("<div id='divCharttable' style='overflow-x: auto;width:100%;'>")
            sb.AppendLine("<table width='100%' border='0' cellspacing='1' cellpadding='4' class='CommonTable'>")
            sb.AppendLine("<tr>")
            sb.AppendLine("<th>Date</th>")
            Dim Column = (From row As DataRow In dt.Select("") Select row.Item("alias_name")).Distinct

            For i As Integer = 0 To Column.LongCount - 1
                sb.AppendLine("<th>" & HttpUtility.HtmlEncode(Convert.ToString(Column(i))) & "</th>")
            Next

            sb.AppendLine("</tr>")

            Dim Bmd_coll = (From row As DataRow In dt.Select("") Select row.Item("Bmd_coll")).Distinct

            For j As Integer = 0 To Bmd_coll.LongCount - 1
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>" & CDate(Bmd_coll(j)).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                For k As Integer = 0 To Column.LongCount - 1
                    blnTest = False
                    For Each dr As DataRow In dt.Select("")
                        If dr("Bmd_coll") = Bmd_coll(j) And dr("alias_name") = Column(k) Then
                            sb.AppendLine("<td class='Procedure'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("Result"))) & "")
                            sb.AppendLine("<input type='hidden' id='hdnPdcode" & HttpUtility.HtmlEncode(Convert.ToString(dr("PD_CODE"))) & "' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr("PD_CODE"))) & "'/>")
                            sb.AppendLine("<input type='hidden' id='hdnDesc" & HttpUtility.HtmlEncode(Convert.ToString(dr("Alias_Name"))) & "' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr("Alias_Name"))) & "'/></td>")
                            blnTest = True
                        End If
                    Next
                    If blnTest = False Then
                        sb.AppendLine("<td></td>")
                    End If
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table>")

            sb.AppendLine("</div>")
            sb.AppendLine("</div>")
            If dt.Rows.Count > 0 Then
                Response.Write(sb.ToString())
            Else
                Response.Write("")
            End If

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub GetNurseProcedureList(ByVal sWord As String, Optional ByVal Type As String = "")
        Dim objCareDeskBLL As New Cylaza.Mediware.CAS.Domain.CareDeskBLL
        Dim dt As DataTable = New DataTable
        Dim sb As New StringBuilder
        Try
            ' The word is upper-cased and each single quote is doubled before it goes into the
            ' LIKE clause, so o'neil gives the fragment and PDC_DESC like '%O''NEIL%'.
            Dim e As String = " and PDC_DESC like '%" & sWord.ToUpper().Replace("'", "''") & "%'"
            dt = objCareDeskBLL.LoadNurseProcedure(e, Type, 200)

            ' The list tags are split around the loops. A non-empty result opens the list here and
            ' closes it after the rows. An empty result writes a complete list that holds only the
            ' red no-item message.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If dt.Rows.Count = 0 Then
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No item found</span></li>")
                sb.AppendLine("</Ul>")
            End If
            ' When the caller names a target control, its id is passed to InsertNurseProc as a
            ' third argument. Otherwise only the description and code are passed.
            If Request.Item("ctrlId") <> "" Then
                For Each dr As DataRow In dt.Rows
                    ' The description, code and control id go through JsArg before being placed
                    ' inside the quoted script arguments. The visible label goes through
                    ' GenFunction.HighlightWord with the search word.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertNurseProc('" & JsArg(dr.Item("PDC_DESC")) & "','" & JsArg(dr.Item("PD_CODE")) & "','" & JsArg(Request.Item("ctrlId")) & "');"">" & GenFunction.HighlightWord(dr.Item("PDC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertNurseProc('" & JsArg(dr.Item("PDC_DESC")) & "','" & JsArg(dr.Item("PD_CODE")) & "');"">" & GenFunction.HighlightWord(dr.Item("PDC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
#Region "18092019"
    ''' <summary>
    ''' Writes dosage description suggestions for a medicine code, filtered by the typed text, as
    ''' links that call InsertDosageDesc. Each link passes the row's description and the FMCode
    ''' argument, not a code taken from the row.
    ''' </summary>
    Private Sub LoadDosageDesc(ByVal FMCode As String, ByVal Filter As String)
        Dim objMedicine As New Cylaza.Mediware.CAS.Domain.MedicineBLL
        Dim dt As DataTable = New DataTable
        Dim sb As New StringBuilder
        Try
            dt = objMedicine.GetDosageDesc(FMCode, Filter, "")
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' With no rows, a self-contained list with a red no-data message is written, and the
            ' loops below add nothing.
            If dt.Rows.Count = 0 Then
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No data found</span></li>")
                sb.AppendLine("</Ul>")
            End If
            If Request.Item("ctrlId") <> "" Then
                For Each dr As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDosageDesc('" & JsArg(dr.Item("FSC_DESC")) & "','" & JsArg(FMCode) & "');"">" & GenFunction.HighlightWord(dr.Item("FSC_DESC").ToString(), Filter, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDosageDesc('" & JsArg(dr.Item("FSC_DESC")) & "','" & JsArg(FMCode) & "');"">" & GenFunction.HighlightWord(dr.Item("FSC_DESC").ToString(), Filter, "") & "</a></li>")
                Next
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            ' The response is the bare list markup, or an empty string if an exception occurs
            ' before this point, since the catch only logs.
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the opening markup of an infection flag for the patient, or an empty string when
    ''' neither type is present. The CN check runs second and overwrites the VL result, so a patient
    ''' with both VL and CN rows gets the Vulnerable Contagious classes.
    ''' </summary>
    Private Function CheckPatientForInfectiousDisease(ByVal PtNo As String) As String
        Dim objInfectiousDises As New Cylaza.Mediware.CAS.Domain.InfectiousDiseasesBLL
        Dim Result As String = ""
        Dim dtDise As New DataTable
        dtDise = objInfectiousDises.GetPatientInfectedDiseaseTypes(PtNo)
        If dtDise.Select("DisType='VL'", "").Count > 0 Then
            Result = "<div class='InfectionFlag' data-infdisptno='" & HttpUtility.HtmlEncode(PtNo) & "'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
        End If
        If dtDise.Select("DisType='CN'", "").Count > 0 Then
            Result = "<div class='InfectionFlag' data-infdisptno='" & HttpUtility.HtmlEncode(PtNo) & "'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Writes a table of the patient's infectious diseases, headed by the patient number from the
    ''' first row, with rows numbered 1 to n in table order. When there are no rows, sAlert Y
    ''' suppresses the History Not Found text, so alert callers get an empty response.
    ''' </summary>
    Private Sub GetPatientInfecDesceaseList(ByVal ptno As String, Optional ByVal sAlert As String = "")
        Dim objInfectiousDises As New Cylaza.Mediware.CAS.Domain.InfectiousDiseasesBLL
        Dim dtdesease As New DataTable
        Dim MRNO As String = ""
        Try
            dtdesease = objInfectiousDises.GetPatInfectiousDiseaseList(ptno, "", "")
            Dim DiseList As String = ""
            If dtdesease.Rows.Count > 0 Then
                ' The heading uses only the first row's PTNO, and a null there leaves the patient
                ' ID in the heading blank.
                If Not IsDBNull(dtdesease.Rows(0).Item("PTNO")) Then
                    MRNO = dtdesease.Rows(0).Item("PTNO")
                Else
                    MRNO = ""
                End If
                DiseList = "<div id='sample' ><h4 class='clshidehead' style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'>Diseases (Patient ID: " & HttpUtility.HtmlEncode(MRNO) & ")</h4>"
                DiseList += "<div style='max-height:175px;overflow-y:auto;margin-top: -18px;' class='ClspatDisease'>"
                DiseList += " <table style='width: 100%;padding: 0px;margin-top:0px' class='CommonTable'>"
                DiseList += " <tr><th>Sl#</th><th>Infection</th><th>Start date</th><th>End date</th><th>Remarks</th></tr>"
                For Each drrDeseas As DataRow In dtdesease.Rows
                    ' IndexOf gives the zero-based position of the row, so adding one numbers the
                    ' first disease 1.
                    DiseList = DiseList & "<tr><td style='width:1px'>" & dtdesease.Rows.IndexOf(drrDeseas) + 1 & "</td><td><span style='white-space: pre-wrap;' >" & HttpUtility.HtmlEncode(Convert.ToString(drrDeseas("DsDesc"))) & "</span>"
                    ' CN rows get the contagious icon, VL rows get the vulnerable icon, and any
                    ' other type gets no icon.
                    If drrDeseas("DsType") = "CN" Then
                        DiseList += "<img id='imgalert' class='Vulnerable Contagious' title='Contagious' src='../img/Diseases.png' alt='alert img' style='float:right'>"
                    ElseIf drrDeseas("DsType") = "VL" Then
                        DiseList += "<img id='imgalert' class='Vulnerable' title='Vulnerable' src='../img/Diseases.png' alt='alert img' style='float:right'> "
                    Else
                        DiseList += ""
                    End If
                    DiseList += "</td>"
                    ' Null dates and remarks become empty strings before encoding, so the cell
                    ' shows blank instead of failing on a DBNull.
                    DiseList = DiseList & "<td>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(drrDeseas("PtdStartDate")), "", drrDeseas("PtdStartDate")))) & "</td>"

                    DiseList = DiseList & "<td>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(drrDeseas("PtdReleaseDate")), "", drrDeseas("PtdReleaseDate")))) & "</td>"

                    DiseList = DiseList & "<td style='white-space:pre-wrap;word-break: break-word;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(drrDeseas("Remarks")), "", drrDeseas("Remarks")))) & "</td>"

                    DiseList += "</tr>"
                Next

                DiseList += "</div>"
                DiseList += "</table></div>"
            Else
                If sAlert <> "Y" Then
                    Response.Write("History Not Found")
                End If
            End If
            ' In the no-rows branch, DiseList is still empty at this point, so this write adds
            ' nothing after the message.
            Response.Write(DiseList.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On failure the error is logged, and the caller receives the plain text No data found
            ' instead of markup.
            Response.Write("No data found")
        End Try


    End Sub

    ''' <summary>
    ''' Writes a short reference line for the visit, built from the first returned row only: the
    ''' referring doctor, an optional speciality and mhc_desc, and the referral time. Errors are
    ''' written to the response with their message rather than logged.
    ''' </summary>
    Private Sub GetReferenceDetails(ByVal ptno As String, ByVal VisitNo As String)
        Dim ObjOpCon As New Cylaza.Mediware.CAS.Domain.OpConsultBLL
        Dim dtRef As New DataTable
        Dim obj As New GenFunction
        Try
            dtRef = ObjOpCon.GetReferenceDetails(ptno, VisitNo)
            Dim SBRef As String = ""
            If dtRef.Rows.Count > 0 Then
                ' Speciality and mhc_desc are checked only inside the doctor branch, so they are
                ' left out when there is no doctor, even if they have values.
                If Not IsDBNull(dtRef.Rows(0).Item("Doctor")) Then
                    SBRef = "Reference from Dr. " & HttpUtility.HtmlEncode(Convert.ToString(dtRef.Rows(0).Item("Doctor"))) & " "
                    If Not IsDBNull(dtRef.Rows(0).Item("SpecialityName")) Then
                        SBRef = SBRef & "," & HttpUtility.HtmlEncode(Convert.ToString(dtRef.Rows(0).Item("SpecialityName")))
                    End If
                    If Not IsDBNull(dtRef.Rows(0).Item("mhc_desc")) Then
                        SBRef = SBRef & "<br />" & HttpUtility.HtmlEncode(Convert.ToString(dtRef.Rows(0).Item("mhc_desc")))
                    End If

                End If
                ' The referral time is added independently of the doctor. A row with no doctor but
                ' a CDate value yields text that starts with a line break and Referred on.
                If Not IsDBNull(dtRef.Rows(0).Item("CDate")) Then
                    SBRef = SBRef & "<br />Referred on " & obj.GetDateString(CDate(dtRef.Rows(0).Item("CDate")), "dd/MM/yyyy hh:mm tt")
                End If
            End If
            Response.Write(SBRef.ToString)
        Catch ex As Exception
            Response.Write("Ajax Request GetReferenceDetails " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes a summary of one cancelled booking from the first returned row: who booked it and
    ''' when, who cancelled it and when, and the reason given.
    ''' </summary>
    Private Sub GetPatientCancelledAppointment(ByVal ApBkSlNo As String)
        Dim objAppoint As New Cylaza.Mediware.CAS.Domain.AppointmentBLL
        Dim dtAppCancel As New DataTable
        Dim ptno As String = ""
        Dim obj As New GenFunction
        Dim dt As Date
        Try
            obj.ConvertToDate(Request("VisitDate"), dt, "dd/MM/yyyy")
            dtAppCancel = objAppoint.GetCancelledAppointment(ApBkSlNo)
            ' A null patient number leaves ptno empty, which switches the heading below from
            ' patient ID to the booked patient name.
            If dtAppCancel.Rows.Count > 0 Then
                If Not IsDBNull(dtAppCancel.Rows(0).Item("ApBk_PtNo")) Then
                    ptno = dtAppCancel.Rows(0).Item("ApBk_PtNo")
                Else
                    ptno = ""
                End If
            End If
            Dim AppointCancel As String = ""
            If dtAppCancel.Rows.Count > 0 Then
                If ptno <> "" Then
                    AppointCancel = "<div><h4 style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'>Cancelled (Patient ID: " & HttpUtility.HtmlEncode(ptno) & ")</h4>"
                Else
                    AppointCancel = "<div><h4 style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'>Cancelled (Patient Name: " & HttpUtility.HtmlEncode(Convert.ToString(dtAppCancel.Rows(0).Item("ApBk_PtName"))) & ")</h4>"
                End If
                AppointCancel += "<div style='height:155px;overflow-y:auto;margin-top: -18px;'>"
                AppointCancel += " <table style='width: 100%;padding: 0px;margin-top:0px' class='CommonTable'>"
                ' Booked By shows EditedUser when CreatedUser is null.
                AppointCancel = AppointCancel & " <tr><th style='width:1px'>Booked By </th><td style='white-space:normal;'><span >" & HttpUtility.HtmlEncode(Convert.ToString(If(IsDBNull(dtAppCancel.Rows(0).Item("CreatedUser")), dtAppCancel.Rows(0).Item("EditedUser"), dtAppCancel.Rows(0).Item("CreatedUser")))) & "</span></td></tr>"
                AppointCancel = AppointCancel & " <tr><th style='width:1px'>Booked Time </th><td style='white-space:normal;'><span >" & HttpUtility.HtmlEncode(Convert.ToString(dtAppCancel.Rows(0).Item("ApBk_AppCreatedOn"))) & "</span></td></tr>"
                AppointCancel = AppointCancel & " <tr><th style='width:1px'>Cancelled By </th><td style='white-space:normal;'><span >" & HttpUtility.HtmlEncode(Convert.ToString(dtAppCancel.Rows(0).Item("CancelledUser"))) & "</span></td></tr>"
                AppointCancel = AppointCancel & " <tr><th style='width:1px'>Cancelled Time</th><td style='white-space:normal;'><span >" & HttpUtility.HtmlEncode(Convert.ToString(dtAppCancel.Rows(0).Item("ApBk_CancelledDate"))) & "</span></td></tr>"
                AppointCancel = AppointCancel & " <tr><th style='width:1px'>Reason </th><td style='white-space:normal;'><span >" & HttpUtility.HtmlEncode(Convert.ToString(dtAppCancel.Rows(0).Item("ApBk_AppCancelRemark"))) & "</span></td></tr>"
                AppointCancel += "</table></div>"
                AppointCancel += "</div>"
            End If

            Response.Write(AppointCancel.ToString)
        Catch ex As Exception
            Response.Write("AjaxRequest GetPatientCancelledAppointment " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the appointment note for a patient visit. The lookup uses the patient number, the
    ''' VisitDate request value read as dd/MM/yyyy, and the booking serial, and only the first row's
    ''' remarks are shown.
    ''' </summary>
    Private Sub GetPatientAppointNotes(ByVal ptno As String, bkslno As Double)
        Dim ObjOpCon As New Cylaza.Mediware.CAS.Domain.OpConsultBLL
        Dim dtNotes As New DataTable
        Dim ptoneno As String = ""
        Dim obj As New GenFunction
        Dim dt As Date
        Try
            ' VisitDate is read from the request, not from a parameter, so callers must send it in
            ' day/month/year form.
            obj.ConvertToDate(Request("VisitDate"), dt, "dd/MM/yyyy")
            dtNotes = ObjOpCon.GetPatientAppointmentNotes(ptno, dt, bkslno)
            If dtNotes.Rows.Count > 0 Then
                If Not IsDBNull(dtNotes.Rows(0).Item("PT_NO")) Then
                    ptoneno = dtNotes.Rows(0).Item("PT_NO")
                Else
                    ptoneno = ""
                End If
            End If
            Dim AppNotes As String = ""
            ' With no rows the response is empty, which is how the client sees that there are no
            ' notes.
            If dtNotes.Rows.Count > 0 Then
                AppNotes = "<div><h4 style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'> Patient ID: " & HttpUtility.HtmlEncode(ptoneno) & "</h4>"
                AppNotes += "<div style='overflow-y:auto;margin-top: -18px;'>"
                AppNotes += " <table style='width: 100%;padding: 0px;margin-top:0px' class='CommonTable'>"
                AppNotes += " <tr><th style='width:1px'>Notes:-</th></tr>"
                AppNotes = AppNotes & "<tr><td style='white-space:normal;'><span >" & HttpUtility.HtmlEncode(Convert.ToString(dtNotes.Rows(0).Item("PTC_REMARKS"))) & "</span></td></tr>"
                AppNotes += "</table></div>"
                AppNotes += "</div>"
            End If

            Response.Write(AppNotes.ToString)
        Catch ex As Exception
            Response.Write("Ajax Request GetPatientAppointNotes " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Saves one diagnosis favourite flag for the doctor and writes 1 or 0 to the response from the
    ''' save result. Mode 0 marks the code as a favourite, and any other value clears the flag. The
    ''' code, doctor and version are trimmed first; a null among them throws, which is caught,
    ''' written out as an error message, and returns False.
    ''' </summary>
    Private Function EMR_DiagFav(ByVal ICD_CODE As String, ByVal DoCode As String, ByVal Version As String, ByVal Mode As String) As Boolean
        Dim objDaignosis As New Cylaza.Mediware.CAS.Domain.DiagnosisBLL
        Dim lstFav_Diag As New List(Of Cylaza.Mediware.CAS.Core.DiagnosisDto)
        Dim Diag_Dto As New Cylaza.Mediware.CAS.Core.DiagnosisDto
        Try
            If Mode = "0" Then
                Diag_Dto.Favourite = True
            Else
                Diag_Dto.Favourite = False
            End If
            Diag_Dto.Do_Code = DoCode.Trim
            Diag_Dto.ICD_Code = ICD_CODE.Trim
            Diag_Dto.ICD_Version = Version.Trim
            lstFav_Diag.Add(Diag_Dto)
            If objDaignosis.SaveFavourite(lstFav_Diag) Then
                Response.Write("1")
            Else
                Response.Write("0")
            End If

        Catch ex As Exception
            Response.Write("Ajax Request EMR_DiagFav " & ex.Message)
            Return False
        End Try
        ' True is returned whenever no exception occurred, even when the save reported failure and
        ' 0 was written. Callers that need the outcome must read the response.
        Return True
    End Function

#End Region

End Class
