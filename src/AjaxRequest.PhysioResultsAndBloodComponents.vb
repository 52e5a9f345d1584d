#Region "Using..."
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.HttpServerUtility
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports System.Net.Mail
Imports System.Web
Imports System.Web.HttpContext
Imports Cylaza.Sysatro.Security
Imports CylazaFx40.Sysatro.Security
#End Region


Partial Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "Physicotherapy Result Entry"


    ''' <summary>
    ''' Reads VisitDate (dd/MM/yyyy), PT_NO and DoCode from the request and finds the physiotherapy
    ''' record for that visit. It then writes a header table of doctor and dates, followed by a
    ''' jQuery ready block. That block fills the treatment, diagnosis and procedure fields and the
    ''' hidden fields of the client page. Only the first row of each lookup's result is used for
    ''' header values. PHYSIOCODE from that row keys every later lookup.
    ''' </summary>
    Private Sub LoadPhysioresultofPatient()
        Dim PhysioTherapy_BLL As New PhysiotherapyBLL
        Dim physiodetails As New DataTable
        Dim dtphysiotherapy As New DataTable
        Dim sb As New StringBuilder
        Dim objGen As New GenFunction
        Try
            Dim dVisitDate As DateTime
            Dim sVisitDate As String = Request("VisitDate")

            ' ConvertToDate reports success as a Boolean, and the visit lookup runs only when the
            ' date parses. If parsing fails, physiodetails stays the empty table created above, so
            ' the row check below skips all output and the response body is empty.
            If objGen.ConvertToDate(sVisitDate, dVisitDate, "dd/MM/yyyy") Then
                physiodetails = PhysioTherapy_BLL.GetPhysiodetailsofpatient(Request("PT_NO"), dVisitDate, Request("DoCode"))
            End If

            If physiodetails IsNot Nothing AndAlso physiodetails.Rows.Count > 0 Then

                Dim sstartdate As String
                Dim sEndDate As String
                Dim startdate As Date
                Dim enddate As Date
                ' This header lookup supplies the doctor name, start and end dates, treatment
                ' text, VSC_SLNO and DO_CODE. If it returns no rows, nothing at all is written,
                ' not even the empty table.
                dtphysiotherapy = PhysioTherapy_BLL.Physiotherapy(physiodetails.Rows(0).Item("PHYSIOCODE"))

                If dtphysiotherapy.Rows.Count > 0 Then
                    ' Each stored date is formatted to a dd/MM/yyyy string and parsed back. Only
                    ' day, month and year survive this round trip, so no time part reaches the
                    ' header.
                    sstartdate = objGen.GetDateString(dtphysiotherapy.Rows(0).Item("Phy_StartDate"), "dd/MM/yyyy")
                    objGen.ConvertToDate(sstartdate, startdate, "dd/MM/yyyy")
                    sEndDate = objGen.GetDateString(dtphysiotherapy.Rows(0).Item("Phy_EndDate"), "dd/MM/yyyy")
                    objGen.ConvertToDate(sEndDate, enddate, "dd/MM/yyyy")
                    sb.AppendLine("<div>")
                    sb.AppendLine("<table style='width:104%;border:none;padding-left:5px;color:black;background-color:rgb(212, 212, 203);padding: 10px;' id='tblpatient' cellspacing='2' cellpadding='2' >")
                    sb.AppendLine("<tr><td><table><tr><td>Requested Doctor:</td><td><b>" & "Dr." & dtphysiotherapy.Rows(0).Item("DOC_NAME").ToString() & "</b></td></table></td>")
                    ' Formatting with InvariantCulture makes the "/" in the pattern a literal
                    ' slash. Without it, the server culture's date separator would replace it.
                    sb.AppendLine("<td><table><tr><td>Start Date:</td><td><b>" & startdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr></table></td>")
                    sb.AppendLine("<td><table><tr><td> End Date:</td><td><b>" & enddate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr></table></td>")
                    sb.AppendLine("<td><table><tr><td> Result Entry Date:</td><td><b>" & dVisitDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr></table></td>")

                    sb.AppendLine("</tr></table>")
                    sb.AppendLine("<div>")
                    sb.AppendLine("</div>")
                    sb.AppendLine("<br />")
                    ' Everything up to the closing script tag is JavaScript run on document ready.
                    ' Each value is placed inside a single-quoted JavaScript string literal, so it
                    ' must not carry a raw single quote or a raw line break.
                    sb.AppendLine("<script type='text/javascript'>  $(document).ready(function () { ")
                    ' A null TREATMENT becomes an empty string, so the Replace calls below always
                    ' have a string to work on.
                    Dim treatment = CType(IIf(Not IsDBNull(dtphysiotherapy.Rows(0).Item("TREATMENT")) = True, dtphysiotherapy.Rows(0).Item("TREATMENT").ToString(), ""), String)
                    ' Single quotes are removed, not escaped. Then CR LF pairs become the two
                    ' characters backslash-n, which JavaScript reads back as a newline. For
                    ' example, "Rest'<CR><LF>Ice" is written as Rest\nIce.
                    treatment = treatment.Replace("'", "")
                    treatment = treatment.Replace(vbCrLf, "\n")
                    ' The treatment is inserted with .html, so any markup it contains is
                    ' interpreted by the browser instead of being shown as text.
                    sb.AppendLine(" $('#txtTreatment').html('" & treatment & "');")
                    If dtphysiotherapy.Rows.Count = 0 Then
                        sb.AppendLine(" $('#txtTreatment').text('');")
                    End If
                    ' The visit number and requesting doctor code are stored in hidden inputs, so
                    ' the client page keeps them after this response is rendered.
                    sb.AppendLine(" $('#hidVisitIPNo').val('" & dtphysiotherapy.Rows(0).Item("VSC_SLNO").ToString() & "');")
                    sb.AppendLine(" $('#hidReqDoctor').val('" & dtphysiotherapy.Rows(0).Item("DO_CODE").ToString() & "');")
                    Dim dtphysiodiagdetails As DataTable
                    dtphysiodiagdetails = PhysioTherapy_BLL.GetPhysioTherapyDiagnosis(physiodetails.Rows(0).Item("PHYSIOCODE"))
                    If dtphysiodiagdetails IsNot Nothing AndAlso dtphysiodiagdetails.Rows.Count > 0 Then
                        Dim InitialDiag As String = ""
                        ' Each diagnosis row adds its description, then any remark in parentheses,
                        ' then a space and CR LF. For example, rows (Back pain, acute) and
                        ' (Sprain, null) build "Back pain(acute) <CR><LF>Sprain <CR><LF>".
                        For Each row As DataRow In dtphysiodiagdetails.Rows
                            If Not IsDBNull(row("DIAG_DESC")) = True Then
                                InitialDiag &= row("DIAG_DESC").ToString()
                            End If

                            If Not IsDBNull(row("PDC_REMARKS")) = True Then
                                InitialDiag = InitialDiag & "(" & row("PDC_REMARKS") & ")"
                            End If
                            InitialDiag &= " " & vbCrLf
                        Next
                        ' The regex keeps only letters, digits, hyphen, slash, hash, parentheses,
                        ' space, CR and LF, so commas, periods and quotes are dropped. For
                        ' example, "L4-L5 disc, chronic." becomes "L4-L5 disc chronic".
                        ' JavaScriptStringEncode then turns CR and LF into \r and \n escapes, so
                        ' the literal stays on one line.
                        InitialDiag = HttpUtility.JavaScriptStringEncode(Regex.Replace(InitialDiag, "[^A-Za-z0-9\-/#() \r\n]", ""))
                        sb.AppendLine(" $('#txtDiagnosis').text('" & InitialDiag & "');")
                    Else
                        sb.AppendLine(" $('#txtDiagnosis').text('');")
                    End If

                    Dim dtprocdetails As DataTable
                    ' Loads the procedures for the same PHYSIOCODE on the visit date, passing 0
                    ' and empty strings for the remaining parameters.
                    dtprocdetails = PhysioTherapy_BLL.GetPhysioTherapyProcedures(physiodetails.Rows(0).Item("PHYSIOCODE"), dVisitDate, 0, "", "", "")
                    If dtprocdetails IsNot Nothing AndAlso dtprocdetails.Rows.Count > 0 Then
                        Dim updatedrptphyproc As String = ""
                        ' Each procedure adds its description, then any remark in parentheses,
                        ' then a comma. Every entry, including the last, ends in a comma.
                        For Each row As DataRow In dtprocdetails.Rows
                            If Not IsDBNull(row("PDC_DESC")) = True Then
                                updatedrptphyproc &= row("PDC_DESC").ToString()
                            End If

                            If Not IsDBNull(row("PHY_REMARKS")) = True Then
                                updatedrptphyproc = updatedrptphyproc & "(" & row("PHY_REMARKS") & ")"
                            End If
                            updatedrptphyproc &= ","

                        Next
                        ' This character class has no space, so spaces are removed along with
                        ' quotes and other punctuation. Only commas remain as separators. For
                        ' example, "Hot pack (10 min)," becomes "Hotpack(10min),".
                        updatedrptphyproc = Regex.Replace(updatedrptphyproc, "[^A-Za-z0-9\-/#(),]", "")
                        sb.AppendLine(" $('#txtProcedures').html('" & updatedrptphyproc & "');")
                        ' The client splits the inserted text on commas and joins the parts with
                        ' newlines, giving one procedure per line. For example,
                        ' "Hotpack(10min),TENS," shows as Hotpack(10min), TENS and a trailing
                        ' empty line.
                        sb.AppendLine("$('#txtProcedures').html( $('#txtProcedures').html().split(',').join('\n'));")
                    Else
                        sb.AppendLine(" $('#txtProcedures').html('');")
                    End If
                    sb.AppendLine(" $('#titlephysio').html('Result & Advice Entry');")
                    sb.AppendLine(" $('#RptrPhysioResultEntry').show();")
                    ' These hidden inputs receive the PHYSIOCODE and PHYCNT of the first visit
                    ' row, plus the raw VisitDate request value. The date is JavaScript-encoded
                    ' because it comes straight from the request.
                    sb.AppendLine(" $('#hidPhysioCode').val('" & physiodetails.Rows(0).Item("PHYSIOCODE").ToString() & "');")
                    sb.AppendLine(" $('#hidResultDate').val('" & HttpUtility.JavaScriptStringEncode(Request("VisitDate").ToString()) & "');")
                    sb.AppendLine(" $('#hidphysiocnt').val('" & physiodetails.Rows(0).Item("PHYCNT").ToString() & "');")

                    sb.AppendLine(" });</script>")
                    ' The whole fragment is written in this single call, at the very end. An
                    ' exception anywhere above therefore leaves the response empty.
                    Response.Write(sb.ToString)
                End If

            End If

        Catch ex As Exception
            ' Failures are only logged, with the method name and raw URL. The client receives no
            ' error text.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Looks up the patient's medications that match sWord and writes a list of links, one per row.
    ''' Each link calls InsertMedication with the medicine name and itcode. With no rows the
    ''' StringBuilder stays empty, so an empty body is written.
    ''' </summary>
    Private Sub LoadMedication(ByVal ptno As String, ByVal sWord As String)
        Dim objMedicationError As New NSMedicationErrorFormBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = objMedicationError.GetMedication(ptno, sWord)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each row As DataRow In dt.Rows
                    sb.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=""javascript:InsertMedication('" & row.Item("medicine") & "','" & row.Item("itcode") & "');"">" & GenFunction.HighlightWord(row.Item("medicine").ToString(), sWord, "") & "<span style='color:gray;margin-left: 7px;'>" & "(" & GenFunction.HighlightWord(row.Item("medicine").ToString(), sWord, "") & ")</span>" & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            End If
            ' This write runs whether or not rows were found, so "no match" reaches the client as
            ' an empty response.
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Lists blood components that match sFilter. Each word of the filter is highlighted in red
    ''' inside the component name. Each link calls InsertBloodComponents with the trimmed code, the
    ''' name, and, when the request carries ctrlId, that control id as a third argument.
    ''' </summary>
    Private Sub NS_LoadBloodComponents(ByVal sFilter As String)


        Dim objGen As New GenFunction
        Dim objDoctor As New DoctorBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim str As String = ""
        Dim ctrlID As String = ""
        Dim objMRDBLL As New BloodBankBLL
        Try
            dt = objMRDBLL.GetBloodComponents(sFilter)
            ' ctrlId is optional. When it is missing or empty, the links are written with two
            ' arguments only.
            If Not IsNothing(Request("ctrlId")) Then
                ctrlID = Request("ctrlId")
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                Dim str1() As String
                For Each row As DataRow In dt.Rows
                    ' The filter is split on single spaces, so repeated spaces produce empty
                    ' entries. The length check below skips these. For example, "fresh  plasma"
                    ' gives {"fresh", "", "plasma"}.
                    str1 = sFilter.Split(" ")
                    str = row.Item("BCC_COMPONENTNAME").ToString()
                    For i As Integer = 0 To str1.Count - 1
                        If str1(i).Length > 0 Then
                            ' Matches are first wrapped in << and >> markers instead of span tags.
                            ' This stops a later filter word from matching text inside markup
                            ' already added, such as "red" or "span".
                            str = GenFunction.HighlightWord(str, str1(i), "<<{0}>>")
                        End If

                    Next
                    ' Markers become red spans only after every word has been applied. For
                    ' example, filter "Cells" on "Packed Cells" yields Packed <span
                    ' style='color:red'>Cells</span>.
                    str = str.Replace("<<", "<span style='color:red'>")
                    str = str.Replace(">>", "</span>")
                    If Not String.IsNullOrEmpty(ctrlID) Then
                        ' The control id goes through EncodeHrefScriptArgument because it sits in
                        ' a JavaScript string inside a double-quoted javascript: href.
                        sb.AppendLine("<li>" & "<a href=""javascript:InsertBloodComponents('" & row.Item("BC_CODE").ToString().Trim & "','" & row.Item("BCC_COMPONENTNAME").ToString().Trim & "','" & EncodeHrefScriptArgument(ctrlID) & "');"">" & str & "</a></li>")
                    Else
                        sb.AppendLine("<li>" & "<a href=""javascript:InsertBloodComponents('" & row.Item("BC_CODE").ToString().Trim & "','" & row.Item("BCC_COMPONENTNAME").ToString().Trim & "');"">" & str & "</a></li>")
                    End If
                Next
            End If
            ' The closing tag uses the same row check as the opening tag, so the list markup stays
            ' balanced. An empty result writes an empty body.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' The table is disposed in Finally, so this also happens when the lookup or the
            ' rendering throws.
            dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists blood bags for the patient and IP number that match sFilter, using the same
    ''' marker-based highlighting on the final bag number. Each link passes the bag number, process
    ''' date, expiry date and blood group to InsertBagDetails. The date columns are concatenated
    ''' without an explicit format.
    ''' </summary>
    Private Sub NS_LoadBagDetails(ByVal sFilter As String, ByVal Pt_No As String, ByVal IpNo As String)

        Dim objGen As New GenFunction
        Dim objDoctor As New DoctorBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim str As String = ""
        Dim ctrlID As String = ""
        Dim objMRDBLL As New BloodBankBLL
        Dim objBloodTrans As New NSBloodTransfusionMonitoringBLL
        Try

            ' The filter, patient number and IP number are all passed through unchanged. Only the
            ' highlighting below splits the filter into words.
            dt = objBloodTrans.GetBagDetails(sFilter, Pt_No, IpNo)
            If Not IsNothing(Request("ctrlId")) Then
                ctrlID = Request("ctrlId")
            End If


            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                Dim str1() As String
                For Each row As DataRow In dt.Rows
                    str1 = sFilter.Split(" ")
                    str = row.Item("BCSD_FINALBAGNO").ToString()
                    For i As Integer = 0 To str1.Count - 1
                        If str1(i).Length > 0 Then
                            str = GenFunction.HighlightWord(str, str1(i), "<<{0}>>")
                        End If

                    Next
                    str = str.Replace("<<", "<span style='color:red'>")
                    str = str.Replace(">>", "</span>")
                    If Not String.IsNullOrEmpty(ctrlID) Then
                        ' The control id, when present, is added as a fifth argument after the
                        ' blood group.
                        sb.AppendLine("<li>" & "<a href=""javascript:InsertBagDetails('" & row.Item("BCSD_FINALBAGNO").ToString() & "','" & row.Item("BCSH_PROCESSDATE") & "','" & row.Item("BCSH_EXPIRYDATE") & "','" & row.Item("BLDGRP") & "','" & EncodeHrefScriptArgument(ctrlID) & "');"">" & str & "</a></li>")
                    Else
                        sb.AppendLine("<li>" & "<a href=""javascript:InsertBagDetails('" & row.Item("BCSD_FINALBAGNO").ToString() & "','" & row.Item("BCSH_PROCESSDATE") & "','" & row.Item("BCSH_EXPIRYDATE") & "','" & row.Item("BLDGRP") & "');"">" & str & "</a></li>")
                    End If
                Next

            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists bag numbers for reaction notes, restricted to the HoCode held in session. A patient
    ''' number that is empty or only spaces is sent as an empty string. Each link calls the same
    ''' InsertBagDetails client function as NS_LoadBagDetails, but passes only the bag number and
    ''' the optional control id.
    ''' </summary>
    Private Sub NS_LoadBagNo(ByVal sFilter As String, ByVal Pt_No As String, ByVal IpNo As String)


        Dim objGen As New GenFunction
        Dim objDoctor As New DoctorBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim str As String = ""
        Dim ctrlID As String = ""
        Dim objMRDBLL As New BloodBankBLL
        Dim objBloodTrans As New NSBloodTransfusionMonitoringBLL
        Try
            ' A trimmed patient number is sent when one is given.
            If Pt_No.Trim.Length > 0 Then
                dt = New BloodBankBLL().GetBagNumberListForReactionNotes(sFilter, Pt_No.Trim(), Trim(Session("HoCode")))
            Else
                dt = New BloodBankBLL().GetBagNumberListForReactionNotes(sFilter, "", Trim(Session("HoCode")))
            End If

            If Not IsNothing(Request("ctrlId")) Then
                ctrlID = Request("ctrlId")
            End If


            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                Dim str1() As String
                For Each row As DataRow In dt.Rows
                    str1 = sFilter.Split(" ")
                    str = row.Item("BCSD_FINALBAGNO").ToString()
                    For i As Integer = 0 To str1.Count - 1
                        If str1(i).Length > 0 Then
                            str = GenFunction.HighlightWord(str, str1(i), "<<{0}>>")
                        End If

                    Next
                    str = str.Replace("<<", "<span style='color:red'>")
                    str = str.Replace(">>", "</span>")
                    If Not String.IsNullOrEmpty(ctrlID) Then
                        ' Only the bag number is passed here, unlike the four-value call built by
                        ' NS_LoadBagDetails.
                        sb.AppendLine("<li>" & "<a href=""javascript:InsertBagDetails('" & row.Item("BCSD_FINALBAGNO").ToString() & "','" & EncodeHrefScriptArgument(ctrlID) & "');"">" & str & "</a></li>")
                    Else
                        sb.AppendLine("<li>" & "<a href=""javascript:InsertBagDetails('" & row.Item("BCSD_FINALBAGNO").ToString() & "');"">" & str & "</a></li>")
                    End If
                Next

            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a value for a JavaScript string inside a double-quoted javascript: href, in three
    ''' steps. JavaScriptStringEncode escapes quotes and backslashes. Browsers percent-decode
    ''' javascript: URLs, so % becomes %25 and "a%27b" decodes back to itself instead of to "a'b".
    ''' HtmlAttributeEncode then keeps the result from closing the href attribute.
    ''' </summary>
    Private Shared Function EncodeHrefScriptArgument(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value).Replace("%", "%25"))
    End Function

End Class
