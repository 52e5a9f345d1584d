Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Validator
Imports Cylaza.Sysatro.CAS.Core
Imports System.IO
Imports System.Reflection

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState



#Region "EMR"

    ''' <summary>
    ''' Writes the external admission request form for one visit and doctor as an HTML fragment.
    ''' When a request exists, each returned row pre-fills the fields and shows its status;
    ''' otherwise a blank form is written with the same control ids, so client script binds to the
    ''' same ids in both cases.
    ''' </summary>
    Private Sub EMR_ExtAdmission(VisitNo As String, DocCode As String, PTNO As String, VisitDate As String)
        Dim dtResult As DataTable
        Dim genFun As New GenFunction
        Dim objPatient As New PatientBLL
        dtResult = New DataTable
        Dim strSc As New System.Text.StringBuilder

        Try
            ' The loop below writes a full set of form rows for every row returned, so the form's
            ' content reflects exactly what this lookup yields for the visit and doctor.
            dtResult = objPatient.GetPatientExternalAdmit(VisitNo, DocCode)
            If dtResult.Rows.Count > 0 Then
                strSc.Append("<div align='center' style='  border: 1px solid rgb(245, 228, 228);  height: 28px; margin-bottom: 6px;'><h4 style='margin-top: 8px;'> External Admission Request</h4></div>")
                strSc.Append("<table style='width:100%;margin-bottom:10px' id='tblEmadmission'>")
                ' dr is typed Object, so dr("DOC_NAME") and the other reads are late-bound DataRow
                ' indexer calls resolved at run time.
                For Each dr As Object In dtResult.Rows
                    strSc.Append("<tr>")
                    strSc.Append("<td> Referred Doctor")
                    strSc.Append("</td>")
                    ' Only the doctor name and requested date are editable; department and
                    ' hospital are rendered disabled, and disabled inputs are not sent with a form
                    ' post.
                    strSc.Append("<td> <input type='text' id='ReffDoctor' style='width:90%' name='ReffDoctor' value='" & dr("DOC_NAME") & "'>")
                    strSc.Append("</td>")
                    strSc.Append("</tr>")
                    strSc.Append("<tr>")
                    strSc.Append("<td> Referred Department")
                    strSc.Append("</td>")
                    strSc.Append("<td> <input type='text' id='ReffDepartment' style='width:90%' disabled='disabled' name='ReffDepartment' value='" & dr("DPC_DESC") & "'>")
                    strSc.Append("</td>")
                    strSc.Append("</tr>")
                    strSc.Append("<tr>")
                    strSc.Append("<td> Referred Hospital")
                    strSc.Append("</td>")
                    strSc.Append("<td> <input type='text' id='ReffHospital' style='width:90%' disabled='disabled' name='ReffHospital' value='" & dr("RHC_DESC") & "'>")
                    strSc.Append("</td>")
                    strSc.Append("</tr>")


                    strSc.Append("<tr>")
                    strSc.Append("<td> Requested Admit Date")
                    strSc.Append("</td>")
                    ' A null requested date gives an empty field instead of formatting DBNull;
                    ' otherwise the date is shown as dd/MM/yyyy.
                    If Not IsDBNull(dr("VSD_EXTADMREQDATE")) Then
                        strSc.Append("<td> <input type='text' id='txtReffDate' style='width:90%' name='txtReffDate' value='" & genFun.GetDateString(dr("VSD_EXTADMREQDATE"), "dd/MM/yyyy") & "'>")
                        strSc.Append("</td>")
                    Else
                        strSc.Append("<td> <input type='text' id='txtReffDate' style='width:90%' name='txtReffDate' value=''>")
                        strSc.Append("</td>")
                    End If
                    strSc.Append("</tr>")
                    strSc.Append("<tr>")
                    ' These hidden inputs carry the referral doctor code from the row and echo the
                    ' request's patient number, visit date, visit number and doctor code back,
                    ' HTML-encoded. This lets the Send and Cancel handlers have them without
                    ' another lookup; the hospital code starts empty.
                    strSc.Append("<td style='display:none'><input type='hidden' id='hidReffHospCode' name='hidReffHospCode' value=''> ")
                    strSc.Append("</td>")
                    strSc.Append("<td style='display:none'> <input type='hidden' id='hidReffDoCode' name='hidReffDoCode' value='" & dr("VSC_EXTREFDOCODE") & "'>")
                    strSc.Append("</td>")
                    strSc.Append("</tr>")
                    strSc.Append("<tr>")
                    strSc.Append("<td style='display:none'><input type='hidden' id='hidPtno' name='hidPtno' value='" & System.Web.HttpUtility.HtmlEncode(PTNO) & "'> ")
                    strSc.Append("</td>")
                    strSc.Append("<td style='display:none'> <input type='hidden' id='hidVisitDate' name='hidVisitDate' value='" & System.Web.HttpUtility.HtmlEncode(VisitDate) & "'>")
                    strSc.Append("</td>")
                    strSc.Append("</tr>")
                    strSc.Append("<tr>")
                    strSc.Append("<td style='display:none'><input type='hidden' id='hidReffVisNo' name='hidReffVisNo' value='" & System.Web.HttpUtility.HtmlEncode(VisitNo) & "'> ")
                    strSc.Append("</td>")
                    strSc.Append("<td style='display:none'> <input type='hidden' id='hidVisitDoCode' name='hidVisitDoCode' value='" & System.Web.HttpUtility.HtmlEncode(DocCode) & "'>")
                    strSc.Append("</td>")
                    strSc.Append("</tr>")
                    ' Status codes R, A and D map to Referred, Admitted and Discharged; any other
                    ' value still writes the row, with an empty status cell.
                    Select Case dr("VSC_EXTADMN")
                        Case "R"
                            strSc.Append("<tr>")
                            strSc.Append("<td>Present Status ")
                            strSc.Append("</td>")
                            strSc.AppendLine("<td class='ExtAdmin'><div style='color:red;font-weight:bold;' >Referred</div></td>")
                            strSc.Append("</tr>")
                        Case "A"
                            strSc.Append("<tr>")
                            strSc.Append("<td>Present Status ")
                            strSc.Append("</td>")
                            strSc.AppendLine("<td class='ExtAdmin'><div style='color:red;font-weight:bold;'>Admitted</div></td>")
                            strSc.Append("</tr>")
                        Case "D"
                            strSc.Append("<tr>")
                            strSc.Append("<td>Present Status ")
                            strSc.Append("</td>")
                            strSc.AppendLine("<td class='ExtAdmin'><div style='color:red;font-weight:bold;'>Discharged</div></td>")
                            strSc.Append("</tr>")
                        Case Else
                            strSc.Append("<tr>")
                            strSc.Append("<td>Present Status ")
                            strSc.Append("</td>")
                            strSc.AppendLine("<td class='ExtAdmin'> </td>")
                            strSc.Append("</tr>")
                    End Select
                    strSc.Append("<tr>")
                    strSc.Append("<td colspan='2' align='center' >")

                    strSc.Append("<div style='margin-top: 8px;  border:  1px solid rgb(245, 228, 228);  height: 30px;' >")
                    ' Send Request and Cancel Request appear only while the status is neither A
                    ' nor D, so an admitted or discharged request can only be closed; Close is
                    ' always shown.
                    If dr("VSC_EXTADMN") <> "A" And dr("VSC_EXTADMN") <> "D" Then
                        strSc.Append(" <input type='button' id='btnReffRequest' class='NewButton' style='width:auto;margin-left:114px;' name='btnReffRequest' value='Send Request ' >")
                        strSc.Append("<input type='button' id='btnReffCancel' class='NewButton' style='width:auto;margin-left:5px' name='btnReffCancel' value='Cancel Request' >")
                    End If
                    strSc.Append("<input type='button' id='btnReffClose' class='NewButton' style='width:auto;margin-left:5px;margin-top: 1px;' name='btnReffClose' value='Close ' >")
                    strSc.Append("</div >")
                    strSc.Append("</td>")
                    strSc.Append("</tr>")
                Next
                strSc.Append("</table>")
            Else
                ' With no request on record the same fields are written empty, and all three
                ' buttons are present because there is no status to check.
                strSc.Append("<div align='center' style='  border: 1px solid rgb(245, 228, 228);  height: 28px; margin-bottom: 6px;'><h4  style='margin-top: 8px;'>External Admission Request</h4></div>")
                strSc.Append("<table style='width:100%;margin-bottom:10px'' id='tblEmadmission'>")
                strSc.Append("<tr>")
                strSc.Append("<td> Referred Doctor")
                strSc.Append("</td>")
                strSc.Append("<td> <input type='text' style='width:90%' id='ReffDoctor' name='ReffDoctor' value=''>")
                strSc.Append("</td>")
                strSc.Append("</tr>")
                strSc.Append("<tr>")
                strSc.Append("<td> Referred Department")
                strSc.Append("</td>")
                strSc.Append("<td> <input type='text' style='width:90%' id='ReffDepartment' disabled='disabled' name='ReffDepartment' value=''>")
                strSc.Append("</td>")
                strSc.Append("</tr>")
                strSc.Append("<tr>")
                strSc.Append("<td> Referred Hospital")
                strSc.Append("</td>")
                strSc.Append("<td> <input type='text' style='width:90%' id='ReffHospital' disabled='disabled' name='ReffHospital' value=''>")
                strSc.Append("</td>")
                strSc.Append("</tr>")
                strSc.Append("<tr>")
                strSc.Append("<td> Requested Admit Date")
                strSc.Append("</td>")
                strSc.Append("<td> <input type='text' style='width:90%' id='txtReffDate' name='txtReffDate' value=''>")
                strSc.Append("</td>")
                strSc.Append("</tr>")

                strSc.Append("<tr>")
                strSc.Append("<td><input type='hidden' id='hidReffHospCode' name='hidReffHospCode' value=''> ")
                strSc.Append("</td>")
                strSc.Append("<td> <input type='hidden' id='hidReffDoCode' name='hidReffDoCode' value=''>")
                strSc.Append("</td>")
                strSc.Append("</tr>")
                strSc.Append("<tr>")
                strSc.Append("<td><input type='hidden' id='hidReffVisNo' name='hidReffVisNo' value='" & System.Web.HttpUtility.HtmlEncode(VisitNo) & "'> ")
                strSc.Append("</td>")
                strSc.Append("<td> <input type='hidden' id='hidVisitDoCode' name='hidVisitDoCode' value='" & System.Web.HttpUtility.HtmlEncode(DocCode) & "'>")
                strSc.Append("</td>")
                strSc.Append("</tr>")
                strSc.Append("<tr>")
                strSc.Append("<td><input type='hidden' id='hidPtno' name='hidPtno' value='" & System.Web.HttpUtility.HtmlEncode(PTNO) & "'> ")
                strSc.Append("</td>")
                strSc.Append("<td> <input type='hidden' id='hidVisitDate' name='hidVisitDate' value='" & System.Web.HttpUtility.HtmlEncode(VisitDate) & "'>")
                strSc.Append("</td>")
                strSc.Append("</tr>")

                strSc.Append("<tr>")
                strSc.Append("<td colspan='2' align='center' >")

                strSc.Append("<div style='margin-top: 8px;  border: 1px solid rgb(245, 228, 228);  height: 30px;' >")
                strSc.Append("<input type='button' id='btnReffRequest' class='NewButton' style='width:auto;margin-left:114px;margin-top: 2px;' name='btnReffRequest' value='Send Request ' >")
                strSc.Append("<input type='button' id='btnReffCancel' style='width:auto;margin-left:5px' class='NewButton' name='btnReffCancel' value='Cancel Request' >")
                strSc.Append("<input type='button' id='btnReffClose' style='width:auto;margin-left:5px;margin-top: 1px;' class='NewButton' name='btnReffClose' value='Close ' >")
                strSc.Append("</td>")
                strSc.Append("</div >")
                strSc.Append("</tr>")

                strSc.Append("</table>")
            End If
            ' The fragment is written only after it is fully built, so a failure above leaves the
            ' response empty apart from the log entry.
            Response.Write(strSc.ToString())

        Catch ex As Exception
            genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the empanelled patient's progress notes as a table, one row per note with its
    ''' timestamp, HTML-encoded text and a hidden ED_SLNO, followed by a hidMaxDate hidden field.
    ''' </summary>
    Private Sub EMR_LoadEmpanelledProgressnotes(PTNo As String, EacSlno As String, DocCode As String)
        Dim objOp As New OutPatientBLL
        Dim dt As New DataTable
        Dim sbProgressNotes As New System.Text.StringBuilder
        Dim sCount As Integer = 0

        Dim genFunction As New GenFunction
        Dim dateprevious As DateTime
        Try
            dt = objOp.GetEmpanelledPatientProgressNotes(PTNo, EacSlno, DocCode, 0)
            If dt.Rows.Count > 0 Then
                sbProgressNotes.Append("<table>")
                For Each progressRow As Object In dt.Rows

                    ' sCount numbers the SubText, Prognotes and ProgsSlno ids from 1, so note n
                    ' can be found by id on the client.
                    sCount = sCount + 1
                    sbProgressNotes.Append("<tr>")

                    sbProgressNotes.Append("<td> <div class='SubText' id='SubText" & sCount & "'> " & genFunction.GetDateString(progressRow("EDD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & " </div> ")
                    sbProgressNotes.Append("</BR>")
                    sbProgressNotes.Append(" <div class='Prognotes' id='Prognotes" & sCount & "' > " & System.Web.HttpUtility.HtmlEncode(progressRow("EDC_NOTES").ToString()) & "</div>")
                    sbProgressNotes.Append("</td>")
                    sbProgressNotes.Append("<td><input type='hidden' class='EDSLNO' id='ProgsSlno" & sCount & "' value='" & progressRow("ED_SLNO") & "' />")
                    sbProgressNotes.Append("</td>")
                    sbProgressNotes.Append("</tr>")
                    ' Overwritten on every pass, so after the loop it holds the EDD_DATE of the
                    ' last row returned. It goes into hidMaxDate through VB's default
                    ' date-to-string conversion, not the dd/MM/yyyy hh:mm:ss tt format used in the
                    ' rows.
                    dateprevious = progressRow("EDD_DATE")
                Next
                sbProgressNotes.Append("</table>")
                sbProgressNotes.Append("<input type='hidden' id='hidMaxDate' name='hidMaxDate' value='" & dateprevious & "'/>")
            Else
                ' With no notes, hidMaxDate is still written, empty, so client code reading it
                ' finds the field either way.
                sbProgressNotes.Append("<input type='hidden' id='hidMaxDate' name='hidMaxDate' value=''/>")
                sbProgressNotes.Append("<div class='cssNoContent'>There is no progress notes summary available.</div>")
            End If
            Response.Write(sbProgressNotes.ToString())
        Catch ex As Exception
            ' Errors are logged with the method name and raw URL and are not rethrown; because the
            ' write comes last, no partial table reaches the client.
            genFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the external admission request for the visit and doctor and writes nothing to the
    ''' response, so the caller gets an empty body both on success and after a logged failure.
    ''' </summary>
    Private Sub EMR_ExtAdmissionCancel(VisitNo As String, DocCode As String)
        Dim dtResult As DataTable
        Dim objPatient As New PatientBLL
        dtResult = New DataTable
        Dim strSc As New System.Text.StringBuilder

        Try
            objPatient.PatientExternalAdmitCancel(VisitNo, DocCode)
        Catch ex As Exception
            Dim genfun As New GenFunction
            genfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Serves autocomplete suggestions chosen by the requesting control id. txtOccupation lists
    ''' occupations with their codes, txtNotesOnPersonal lists up to 50 dictionary words, and any
    ''' other control id writes an empty response.
    ''' </summary>
    Private Sub EMR_Past_Personal_History(ByVal sWord As String, ByVal sControlId As String)
        Dim objPersonalPast As New PatientHistoryBLL
        Dim dtPersonalPast As New DataTable
        Dim sbPastPersonalHistory As New System.Text.StringBuilder

        Try
            Select Case sControlId
                Case "txtOccupation"
                    dtPersonalPast = objPersonalPast.GetOccupations(sWord)
                    If dtPersonalPast.Rows.Count > 0 Then
                        sbPastPersonalHistory.AppendLine("<Ul>")
                    End If
                    For Each drrow As DataRow In dtPersonalPast.Rows
                        ' Each occupation passes its name and code to the client InsertValue along
                        ' with the control id, with every argument wrapped by JsHrefArgument.
                        sbPastPersonalHistory.AppendLine("<li><a href=""javascript:InsertValue('" & JsHrefArgument(drrow("OCCUPATIONNAME").ToString) & "','" & JsHrefArgument(drrow("OCCUPATIONCODE").ToString) & "','" & JsHrefArgument(sControlId) & "');"">" & GenFunction.HighlightWord(drrow("OCCUPATIONNAME").ToString, sWord, "") & "</a></li>")
                    Next
                    If dtPersonalPast.Rows.Count > 0 Then
                        sbPastPersonalHistory.AppendLine("</Ul>")
                    End If
                Case "txtNotesOnPersonal"

                    dtPersonalPast = objPersonalPast.GetDictionaryWords(sWord, 50)

                    If dtPersonalPast.Rows.Count > 0 Then
                        sbPastPersonalHistory.AppendLine("<Ul>")
                    End If
                    For Each drrow As DataRow In dtPersonalPast.Rows
                        ' Dictionary words have no code, so an empty second argument keeps
                        ' InsertValue's three-argument order the same as in the occupation branch.
                        sbPastPersonalHistory.AppendLine("<li><a href=""javascript:InsertValue('" & JsHrefArgument(drrow("MDC_WORD").ToString) & "','" & "" & "','" & sControlId & "');"">" & GenFunction.HighlightWord(drrow("MDC_WORD").ToString, sWord, "") & "</a></li>")
                    Next
                    If dtPersonalPast.Rows.Count > 0 Then
                        sbPastPersonalHistory.AppendLine("</Ul>")
                    End If
            End Select
            Response.Write(sbPastPersonalHistory.ToString)
        Catch ex As Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists up to 50 dictionary words for family history. Here InsertValue receives only the word
    ''' and the control id, two arguments instead of the three used by the personal-history lists.
    ''' </summary>
    Private Sub EMR_Family_History(ByVal sWord As String, ByVal sControlId As String)
        Dim objDictionary As New FamilyHistoryBLL
        Dim dtFamilyPast As New DataTable

        Dim sbFamilyPastHistory As New System.Text.StringBuilder

        Try
            dtFamilyPast = objDictionary.GetDictionaryWords(sWord, 50)
            ' The opening and closing list tags are written only when there are matches, so no
            ' match yields an empty response.
            If dtFamilyPast.Rows.Count > 0 Then
                sbFamilyPastHistory.AppendLine("<Ul>")
            End If
            For Each drrow As DataRow In dtFamilyPast.Rows
                sbFamilyPastHistory.AppendLine("<li><a href=""javascript:InsertValue('" & JsHrefArgument(drrow("MDC_WORD").ToString) & "','" & JsHrefArgument(sControlId) & "');"">" & GenFunction.HighlightWord(drrow("MDC_WORD").ToString, sWord, "") & "</a></li>")
            Next
            If dtFamilyPast.Rows.Count > 0 Then
                sbFamilyPastHistory.AppendLine("</Ul>")
            End If
            Response.Write(sbFamilyPastHistory.ToString)
        Catch ex As Exception
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Shared Function JsHrefArgument(ByVal value As String) As String
        Dim jsText As String = System.Web.HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025")
        Return System.Web.HttpUtility.HtmlEncode(jsText)
    End Function


#End Region
End Class
