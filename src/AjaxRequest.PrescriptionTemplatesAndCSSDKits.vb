' Answers AJAX lookups for one page class by writing HTML fragments straight into the response.
' The fragments are prescription and special-care template lists, a discharge-request tooltip, lab
' outlet, CSSD outlet, kit and batch pick lists, and blood bank bag numbers. Each method gets a
' DataTable from a domain business object, builds markup in a StringBuilder and writes it with
' Response.Write. The client functions named in the onclick or href handlers receive the row
' values. Session("HoCode") and Session("OutletCode") supply the hospital and outlet scope.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports Microsoft.VisualBasic

Imports Cylaza
Imports Cylaza.Mediware
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports log4net
Imports CylazaFx40.Mediware
Imports System.Web.UI.WebControls
Imports CylazaFx40.Mediware.CAS.Domain

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "Prescription Intervention "

    ''' <summary>
    ''' Type picks the template kind ("I" or "S" from the wrappers below). An empty DoCode comes
    ''' from the ShowAll wrappers, and sWord is passed through to the business layer unfiltered.
    ''' </summary>
    Private Sub GetPrescTemplates(ByVal Type As String, ByVal MhCode As String, ByVal DoCode As String, ByVal sWord As String)
        Dim objTable As New DataTable
        Dim objBLL As New Domain.PrescriptionBLL
        Dim sb As New StringBuilder
        Try

            objTable = objBLL.GetPrescriptionTemplate(Type, MhCode, DoCode, sWord)
            If objTable IsNot Nothing AndAlso objTable.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                ' Numbering starts at 0 here, so three rows give data-slno 0, 1 and 2. The EMR
                ' list below starts at 1.
                Dim sno As Int32 = 0
                For Each objRow As DataRow In objTable.Rows()
                    ' Both data-value and data-desc carry CO_CODE, and only the link text shows
                    ' COC_DESC.
                    sb.AppendLine("<li class='Item' data-slno=" & sno & " data-value='" & HtmlText(objRow("CO_CODE")) & "' data-desc='" & HtmlText(objRow("CO_CODE")) & "' data-fav='0'" & "><a>" & HtmlText(objRow("COC_DESC")) & "</a></li>")
                    sno = sno + 1
                Next
                If objTable.Rows.Count > 0 Then
                    sb.AppendLine("</Ul>")
                End If

            Else
                sb.AppendLine("<span style='color:rgb(236, 48, 48);'>Templates not found!..</span>")
            End If
            Dim sText As String = sb.ToString()
            ' On failure the message goes into the response body, so the client shows it in place
            ' of the list.
            Response.Write(sb.ToString())
        Catch ex As Exception
            Response.Write("Ajax Request GetPrescTemplates " & ex.Message)
        End Try
    End Sub
    ''' <summary>Investigation templates (kind I) of the hospital: the doctor's, or every doctor's with ShowAll.</summary>
    Private Sub GetProcedureTemplates(ByVal DoCode As String, ByVal ShowAll As Boolean)
        ' IIf(ShowAll, "", DoCode) sends an empty doctor code when ShowAll is True, and the
        ' doctor's own code otherwise.
        GetPrescTemplates("I", Session("HoCode"), IIf(ShowAll, "", DoCode), "")
    End Sub
    ''' <summary>Special care templates (kind S) of the hospital: the doctor's, or every doctor's with ShowAll.</summary>
    Private Sub GetSpecialcareTemplates(ByVal DoCode As String, ByVal ShowAll As Boolean)
        GetPrescTemplates("S", Session("HoCode"), IIf(ShowAll, "", DoCode), "")
    End Sub
    ''' <summary>
    ''' The list items call InsertTemplate(this) directly, and data-slno counts from 1. There is no
    ''' Try block, so an exception here propagates to the caller.
    ''' </summary>
    Private Sub EMR_GetPrescriptionTemplate(ByVal Type As String, ByVal DoCode As String)
        Dim objTable As DataTable

        Dim sbHtml As New System.Text.StringBuilder
        Dim objBLL As New Domain.PrescriptionBLL
        ' Both the session hospital code and DoCode are trimmed before the lookup, unlike
        ' GetPrescTemplates, which passes its arguments as given.
        objTable = objBLL.GetPrescriptionTemplate(Type, Session("HoCode").ToString().Trim, DoCode.ToString().Trim, "")
        If objTable IsNot Nothing Then
            If objTable.Rows.Count > 0 Then
                sbHtml.Append("<ul>")
                Dim SlNo As Integer = 1
                For i As Integer = 0 To objTable.Rows.Count - 1
                    sbHtml.Append(" <li class='Item' data-slno='" & SlNo & "' data-value='" & HtmlText(objTable.Rows(i)("Co_code")) & "'  data-fav='0' title='" & HtmlText(objTable.Rows(i)("Coc_desc")) & "' onclick='InsertTemplate(this);'>" & HtmlText(objTable.Rows(i)("Coc_desc")) & " </li>")
                    SlNo = SlNo + 1
                Next
            End If
        End If
        sbHtml.Append("</ul>")
        Response.Write(sbHtml.ToString())
    End Sub


#End Region
    ''' <summary>
    ''' Builds a tooltip from the first row only. Each part is added only when its column is not
    ''' DBNull, and an empty table writes an empty string.
    ''' </summary>
    Private Sub GetDischargeRequestDetails(ByVal ipno As String)
        Dim objBLL As New Domain.InPatientBLL
        Dim objTable As New DataTable
        Dim objFunc As New GenFunction
        Dim dischReason As String = ""
        Try
            objTable = objBLL.GetDischargeRequestDetails(ipno)
            Dim tooltipText As String = ""
            If objTable.Rows.Count > 0 Then
                If Not IsDBNull(objTable.Rows(0)("DISCH_REASON")) Then
                    ' Maps the one-letter discharge reason code to its label, for example "E"
                    ' becomes "Expired". A letter not listed leaves dischReason empty, so the
                    ' tooltip still prints "Discharge reason:" with no text after it.
                    If objTable.Rows(0)("DISCH_REASON") = "R" Then
                        dischReason = "Recovered"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "E" Then
                        dischReason = "Expired"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "Q" Then
                        dischReason = "Discharge On Request"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "U" Then
                        dischReason = "Unchanged"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "D" Then
                        dischReason = "Diagnosis Only"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "A" Then
                        dischReason = "Absconded"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "T" Then
                        dischReason = "Autopsy"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "H" Then
                        dischReason = "Transfer to Other Hospital"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "O" Then
                        dischReason = "Others"
                    ElseIf objTable.Rows(0)("DISCH_REASON") = "S" Then
                        dischReason = "Special Request"
                    End If
                End If
                If Not IsDBNull(objTable.Rows(0)("REQ_DATE")) Then
                    ' The request date keeps the time ("dd/MM/yyyy hh:mm tt"), while the discharge
                    ' date below shows the day only.
                    tooltipText = "<b>Requested on: </b>" & objFunc.GetDateString(objTable.Rows(0)("REQ_DATE"), "dd/MM/yyyy hh:mm tt")
                End If
                If Not IsDBNull(objTable.Rows(0)("DISCHARGE_DATE")) Then
                    ' Later parts begin with "<br />", so when REQ_DATE is null the tooltip starts
                    ' with a line break.
                    tooltipText += "<br /><b>Requested discharge on: </b>" & objFunc.GetDateString(objTable.Rows(0)("DISCHARGE_DATE"), "dd/MM/yyyy")
                End If
                If Not IsDBNull(objTable.Rows(0)("DISCH_REASON")) Then
                    tooltipText += "<br /><b>Discharge reason: </b>" & dischReason & " "
                End If
            End If
            Response.Write(tooltipText.ToString())
        Catch ex As Exception
            Response.Write("Ajax Request GetDischargeRequestDetails " & ex.Message)
        End Try
    End Sub

#Region " Method : LAB_GetLabOutlets"
    ''' <summary>
    ''' Txid is passed back unchanged to InserLabOutlet, along with the outlet description, code and
    ''' HoOuCode. The link text shows HoOuCode with the search word highlighted.
    ''' </summary>
    Private Sub LAB_GetLabOutlets(ByVal Sword As String, ByVal Txid As String)
        Dim objTable As New Data.DataTable
        Dim objBLL As New Domain.SampleCollectionBLL
        Dim sb As New System.Text.StringBuilder
        Try
            objTable = objBLL.GetLabOutelts(Sword, Session("HoCode").ToString)
            If objTable.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each objRow As DataRow In objTable.Rows
                    sb.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InserLabOutlet('" & JsArg(objRow("OUC_DESC")) & "','" & JsArg(objRow("OU_CODE")) & "','" & JsArg(objRow("HoOuCode")) & "','" & JsArg(Txid) & "');"">" & GenFunction.HighlightWord(HtmlText(objRow("HoOuCode")), HtmlText(Sword), "") & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' Errors are only logged, and nothing is written, so the client receives an empty
            ' response.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "CSSD"
    ''' <summary>
    ''' Lists only outlets flagged as stockable. Each space-separated search word is highlighted in
    ''' red in the outlet description.
    ''' </summary>
    Private Sub CSSD_GetStockableOutlet(Optional ByVal sWord As String = "")
        Dim objTable As New DataTable
        Dim sbOut As New System.Text.StringBuilder
        Dim sbHtml As String = ""
        Dim objNSBLL As New Domain.NurseStationBLL()
        Try
            ' Upper-casing the search word also sets the case that the highlighting below matches
            ' against.
            If Len(sWord) > 0 Then
                sWord = sWord.ToUpper()
            End If
            objTable = New Cylaza.Mediware.CAS.Domain.CssdBLL().GetOutlets(sWord)
            ' The filter keeps rows with OUC_STOCK = 'Y'. CopyToDataTable throws on an empty
            ' array, so Clone supplies an empty table with the same columns in that case.
            Dim stockRows As DataRow() = objTable.Select("[OUC_STOCK]='Y'")
            Dim dtOutlet As DataTable = If(stockRows.Length > 0, stockRows.CopyToDataTable(), objTable.Clone())
            If dtOutlet.Rows.Count > 0 Then
                sbOut.AppendLine("<Ul>")
            Else
                sbOut.AppendLine("<Ul>")
                sbOut.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sbOut.AppendLine("</Ul>")
            End If
            For Each objRow As DataRow In dtOutlet.Rows
                ' The search is split on single spaces, so "ABC  DEF" yields "ABC", "", "DEF". The
                ' empty piece is skipped by the length check below.
                Dim sArr() As String = sWord.Split(" ")
                sbHtml = HtmlText(objRow("OUC_DESC"))
                For j As Integer = 0 To sArr.Count() - 1
                    If sArr(j).Length > 0 Then
                        ' Matches are wrapped in <<...>> markers, not in a span, so the tag is not
                        ' escaped. The description and the search word are both HTML-encoded, so
                        ' they match each other. Any literal < or > in the data is already &lt; or
                        ' &gt;, which means "<<" and ">>" can only come from these markers.
                        sbHtml = GenFunction.HighlightWord(sbHtml, HtmlText(sArr(j)), "<<{0}>>")
                    End If
                Next
                ' The markers are turned into the red span only after every word has been
                ' highlighted. This way a later word cannot match inside markup added for an
                ' earlier one.
                sbHtml = sbHtml.Replace("<<", "<span style='color:red'>")
                sbHtml = sbHtml.Replace(">>", "</span>")
                ' Values passed into the InsertToOutlet script call are trimmed, while the
                ' displayed text keeps the description untrimmed.
                sbOut.AppendLine("<li><a href=""javascript:InsertToOutlet('" & JsArg(objRow("OU_CODE").ToString().Trim()) & "','" & JsArg(objRow("OUC_DESC").ToString().Trim()) & "','" & JsArg(objRow("OUC_STOCK").ToString().Trim) & "');"">" & sbHtml & "</a></li>")
            Next
            If dtOutlet.Rows.Count > 0 Then
                sbOut.AppendLine("</Ul>")
            End If

            Response.Write(sbOut.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' The table is disposed in Finally, so this runs after success and after a logged
            ' error.
            objTable.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Kits are looked up for the session's outlet, with the search word upper-cased. Each item
    ''' passes the description, item code and ITN_ORIGINALMRP to InsertMedProduct.
    ''' </summary>
    Private Sub CSSD_GetKitNames(ByVal sWord As String)
        Dim objBLL As New Cylaza.Mediware.CAS.Domain.CssdBLL
        Dim objTable As New System.Data.DataTable
        Dim sbHtml As New System.Text.StringBuilder
        sbHtml.Append("")
        Try
            objTable = objBLL.GetCssdKitsForIssue(sWord.ToUpper, Session("OutletCode"))

            If objTable.Rows.Count > 0 Then
                sbHtml.AppendLine("<Ul>")
            Else
                sbHtml.AppendLine("<Ul>")
                sbHtml.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sbHtml.AppendLine("</Ul>")
            End If
            For Each objRow As DataRow In objTable.Rows
                sbHtml.AppendLine("<li><a href=""javascript:InsertMedProduct('" & JsArg(objRow("ITC_DESC").ToString()) & "','" & JsArg(objRow("IT_CODE")) & "','" & JsArg(objRow("ITN_ORIGINALMRP")) & "');"">" & GenFunction.HighlightWord(HtmlText(objRow("ITC_DESC")), HtmlText(sWord), "") & "</a></li>")
            Next
            If objTable.Rows.Count > 0 Then
                sbHtml.AppendLine("</Ul>")
            End If

            Response.Write(sbHtml.ToString())

        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists unexpired batches of one item for an outlet. When OuCode is left empty it falls back
    ''' to Session("OutletCode").
    ''' </summary>
    Private Sub CSSD_GetBatchDetails(ByVal MedCode As String, Optional ByVal OuCode As String = "", Optional ByVal sWord As String = "")
        Dim objStkBLL As New DepartmentIssueBLL
        Dim objTable As New DataTable
        Dim sbHtml As New System.Text.StringBuilder
        sbHtml.Append("")
        Try
            If OuCode = "" Then
                OuCode = Session("OutletCode").ToString()
            End If
            objTable = objStkBLL.GeCSSDBatchDetailsForMedicine(MedCode, OuCode)
            Dim drowsFilter As DataRow()

            ' Keeps batches whose number contains sWord and whose STD_EXPIRYDATE is on or after
            ' today, with the latest ITD_EXPDATE first. An empty sWord gives LIKE '%%', which
            ' keeps every unexpired batch.
            drowsFilter = objTable.Select("[ITC_BATCHNO] LIKE '%" & sWord & "%' and [STD_EXPIRYDATE] >='" & Now.Date & "'", "[ITD_EXPDATE] DESC")
            sbHtml.AppendLine("<Ul>")
            If drowsFilter.Count > 0 Then
                For Each dRow As DataRow In drowsFilter

                    ' The click passes seven values (batch, expiry, document number, date, type,
                    ' quantity, serial). The text shows the batch with its expiry, stock and
                    ' STC_BATCHNO.
                    sbHtml.AppendLine("<li><a href=""javascript:void(0);"" onclick=""javascript:InsertBatchDetails('" & JsArg(dRow("ITC_BATCHNO")) & "','" & JsArg(dRow("ITD_EXPDATE")) & "','" & JsArg(dRow("ITC_DOCNO")) & "','" & JsArg(dRow("ITD_DOCDT")) & "','" & JsArg(dRow("ITC_DOCTYPE")) & "','" & JsArg(dRow("ITN_QTY")) & "','" & JsArg(dRow("ITC_SLNO")) & "');"">" & HtmlText(dRow("ITC_BATCHNO")) & "(Exp Dt :" & HtmlText(dRow("ITD_EXPDATE")) & ")" & "(Stock : " & HtmlText(dRow("ITN_QTY")) & ")" & "(Batch Code : " & HtmlText(dRow("STC_BATCHNO")) & ")</a></li>")
                Next
            Else
                sbHtml.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
            End If
            sbHtml.AppendLine("</Ul>")
            Response.Write(sbHtml.ToString())

        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Bag numbers for reaction notes in the session hospital, optionally narrowed to one patient.
    ''' The `&lt;Ul&gt;` wrapper is always written, with either rows or a "No Data Found" item
    ''' inside.
    ''' </summary>
    Private Sub BB_GetBagNumberList(Optional ByVal sWord As String = "", Optional ByVal Ptno As String = "")
        Dim dtTable As New DataTable
        Dim sbHtml As New StringBuilder
        sbHtml.Append("")
        Try

            ' A blank or whitespace-only Ptno is sent as "", and otherwise it is sent trimmed.
            If Ptno.Trim().Length > 0 Then
                dtTable = New Domain.BloodBankBLL().GetBagNumberListForReactionNotes(sWord, Ptno.Trim(), Trim(Session("HoCode")))
            Else
                dtTable = New Domain.BloodBankBLL().GetBagNumberListForReactionNotes(sWord, "", Trim(Session("HoCode")))
            End If
            sbHtml.AppendLine("<Ul>")
            If dtTable.Rows.Count > 0 Then
                For Each objRow As DataRow In dtTable.Rows
                    ' The click passes the final bag number, donor, donor name, patient, patient
                    ' name, BR_CODE and IP number to InsertBagDetails. The text shows the bag
                    ' number with its volume in ml.
                    sbHtml.AppendLine("<li><a href=""javascript:void(0);"" onclick=""javascript:InsertBagDetails('" & JsArg(objRow("BCSD_FINALBAGNO")) & "','" & JsArg(objRow("BBBD_DONORID")) & "','" & JsArg(objRow("DNC_NAME")) & "','" & JsArg(objRow("BR_PATIENTID")) & "','" & JsArg(objRow("PTC_PTNAME")) & "','" & JsArg(objRow("BR_CODE")) & "','" & JsArg(objRow("BR_IPNO")) & "');"">" & HtmlText(objRow("BCSD_FINALBAGNO")) & "(Volume : " & HtmlText(objRow("BCSD_BLOODVOLUME")) & "ml)" & "</a></li>")
                Next
            Else
                sbHtml.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
            End If
            sbHtml.AppendLine("</Ul>")
            Response.Write(sbHtml.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
