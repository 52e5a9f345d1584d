' Renders an emergency-room visit summary for one patient as a single HTML fragment written to the
' response. It has up to three panels: allergies, ER entries and investigation orders, and each
' panel is emitted only when its data source returns rows. ER_Summary does all the work itself: it
' pulls DataTables from several business-layer objects, appends markup to one StringBuilder, and
' writes that builder once at the end. Because the write comes last, a failure anywhere leaves the
' client with only a short failure message and a log entry, never a half-built page. Text fields
' taken from the data pass through HtmlText before being placed in the markup.
Imports System.Web.Services
Imports System.IO
Imports System.Web.Script.Services
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.Common
Imports System.Net.Mail
Imports System.Text
Imports System.Reflection
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "ER Patient Details"
    ''' <summary>
    ''' PatNo keys all three allergy lookups and, with VisitNo, the ER and order lookups; Docode is
    ''' passed only to GetERData.
    ''' </summary>
    Private Sub ER_Summary(ByVal PatNo As String, ByVal Docode As String, ByVal VisitNo As String)
        Dim dbFun As New ClassDbFunctions()
        Dim gf As New GenFunction()
        Dim EmrManageBll As New Cylaza.Mediware.CAS.Domain.EMRItemBLL()
        Dim eDt As New DataTable()
        Dim eSb As New StringBuilder()
        Dim htmlString As New StringBuilder()
        Dim oPcDto As New OpConsultDto()
        Dim oPcBll As New OpConsultBLL()
        Dim oGhDto As New HospitalSettingsDto()
        Dim oSettingsBll As New SettingsBLL()
        Dim oErBll As New ERDataBLL()
        Dim dtAllergic As New DataTable()
        Dim oReqBLL As New IPProcRequestBLL()
        Dim dtDetails As New DataTable()
        Dim dtMaster As New DataTable()
        Try
            Dim oAllergiesBLL As New AllergiesBLL()
            Dim dtAllergiesOther As New DataTable()
            ' The three reads of the same allergy source differ only in the last argument. The "D"
            ' rows feed the numbered drug list, the "X" rows feed the grouped non-drug lists, and
            ' the "" rows supply the single free-text or NKA line.
            eDt = oAllergiesBLL.RetrieveAsDt(PatNo, 50, "D")
            dtAllergiesOther = oAllergiesBLL.RetrieveAsDt(PatNo, 50, "X")

            Dim dtMasterAllergies As New DataTable()
            dtMasterAllergies = oAllergiesBLL.RetrieveAsDt(PatNo, 50, "")
            ' The panel wrapper opens when any of the three tables has rows. The middle operand is
            ' a bare count, which VB's implicit conversion treats as true whenever it is nonzero,
            ' so this test matches the one that closes the wrapper further down and the two divs
            ' stay balanced.
            If eDt.Rows.Count > 0 Or dtAllergiesOther.Rows.Count Or dtMasterAllergies.Rows.Count > 0 Then
                eSb.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98 '>")
                ' When the request carries From=DL, the allergy header shows the minimize icon,
                ' otherwise the maximize icon; the ER and orders panels always use minimize.
                ' Request("From") searches query string, form, cookies and server variables, and a
                ' missing value compares unequal to "DL".
                If Request("From") = "DL" Then
                    eSb.AppendLine("<h4 style='background-color: orange;'>Allergies <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                Else
                    eSb.AppendLine("<h4 style='background-color: orange;'>Allergies <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                End If
                eSb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
            End If

            If eDt.Rows.Count > 0 Then
                eSb.AppendLine("<div class='SubText'> Drug Allergies </div><br />")
            End If

            ' i numbers the entries within each list and is reset to 1 before every group below.
            Dim i As Integer = 1
            For Each dRAllergies As DataRow In eDt.Rows
                ' GenericName plus the bracketed MedicineItem is proper-cased as one string, while
                ' Remarks is appended as stored. For example, GenericName "amoxicillin" and
                ' MedicineItem "AMOXIL" give "Amoxicillin (Amoxil) " before HtmlText, and Remarks
                ' "skin rash" follows in brackets unchanged.
                eSb.AppendLine("<article>" & i & ". " & HtmlText(StrConv((dRAllergies("GenericName") & IIf(IsDBNull(dRAllergies("MedicineItem")), "", " (" & dRAllergies("MedicineItem") & ") ")), VbStrConv.ProperCase)) & IIf(IsDBNull(dRAllergies("Remarks")), "", " (" & HtmlText(dRAllergies("Remarks")) & ") ") & "</article>")
                i = i + 1
            Next

            ' Five passes over the same "X" table follow, one per ALLERGYTYPE code in the fixed
            ' order E, F, P, S, O, so groups appear in that order whatever the row order, and rows
            ' with any other code are not shown. In each pass the first match (i = 1) writes the
            ' group heading from that row's ALGYTYPE, so a group with no matching rows gets no
            ' heading, and numbering restarts at 1 per group.
            i = 1
            For Each dRAllergiesOther As DataRow In dtAllergiesOther.Rows
                If dRAllergiesOther("ALLERGYTYPE") = "E" Then
                    If i = 1 Then
                        eSb.AppendLine("<div class='SubText'> " & HtmlText(dRAllergiesOther("ALGYTYPE")) & " </div><br />")
                    End If

                    ' OtherAllergy is proper-cased, so "DUST MITES" becomes "Dust Mites", whereas
                    ' Remarks keeps its stored case.
                    eSb.AppendLine("<article>" & i & ". " & HtmlText(StrConv(dRAllergiesOther("OtherAllergy"), VbStrConv.ProperCase)) & IIf(IsDBNull(dRAllergiesOther("Remarks")), "", " (" & HtmlText(dRAllergiesOther("Remarks")) & ") ") & "</article>")
                    i = i + 1
                End If
            Next

            i = 1
            For Each dRAllergiesOther As DataRow In dtAllergiesOther.Rows
                ' Same shape as the E pass, for code F; the P, S and O passes below repeat it, so
                ' a change to the entry format must be made in all five.
                If dRAllergiesOther("ALLERGYTYPE") = "F" Then
                    If i = 1 Then
                        eSb.AppendLine("<div class='SubText'> " & HtmlText(dRAllergiesOther("ALGYTYPE")) & " </div><br />")
                    End If
                    eSb.AppendLine("<article>" & i & ". " & HtmlText(StrConv(dRAllergiesOther("OtherAllergy"), VbStrConv.ProperCase)) & IIf(IsDBNull(dRAllergiesOther("Remarks")), "", " (" & HtmlText(dRAllergiesOther("Remarks")) & ") ") & "</article>")
                    i = i + 1
                End If
            Next

            i = 1
            For Each dRAllergiesOther As DataRow In dtAllergiesOther.Rows
                If dRAllergiesOther("ALLERGYTYPE") = "P" Then
                    If i = 1 Then
                        eSb.AppendLine("<div class='SubText'> " & HtmlText(dRAllergiesOther("ALGYTYPE")) & " </div><br />")
                    End If
                    eSb.AppendLine("<article>" & i & ". " & HtmlText(StrConv(dRAllergiesOther("OtherAllergy"), VbStrConv.ProperCase)) & IIf(IsDBNull(dRAllergiesOther("Remarks")), "", " (" & HtmlText(dRAllergiesOther("Remarks")) & ") ") & "</article>")
                    i = i + 1
                End If
            Next

            i = 1
            For Each dRAllergiesOther As DataRow In dtAllergiesOther.Rows
                If dRAllergiesOther("ALLERGYTYPE") = "S" Then
                    If i = 1 Then
                        eSb.AppendLine("<div class='SubText'> " & HtmlText(dRAllergiesOther("ALGYTYPE")) & " </div><br />")
                    End If
                    eSb.AppendLine("<article>" & i & ". " & HtmlText(StrConv(dRAllergiesOther("OtherAllergy"), VbStrConv.ProperCase)) & IIf(IsDBNull(dRAllergiesOther("Remarks")), "", " (" & HtmlText(dRAllergiesOther("Remarks")) & ") ") & "</article>")
                    i = i + 1
                End If
            Next

            i = 1
            For Each dRAllergiesOther As DataRow In dtAllergiesOther.Rows
                If dRAllergiesOther("ALLERGYTYPE") = "O" Then
                    If i = 1 Then
                        eSb.AppendLine("<div class='SubText'> " & HtmlText(dRAllergiesOther("ALGYTYPE")) & " </div><br />")
                    End If
                    eSb.AppendLine("<article>" & i & ". " & HtmlText(StrConv(dRAllergiesOther("OtherAllergy"), VbStrConv.ProperCase)) & IIf(IsDBNull(dRAllergiesOther("Remarks")), "", " (" & HtmlText(dRAllergiesOther("Remarks")) & ") ") & "</article>")
                    i = i + 1
                End If
            Next

            ' Only the first row of the master table is read. ToUpper makes "nka" or "Nka" print
            ' "No Known Allergies"; any other value is written as it is, via Append rather than
            ' AppendLine and without an article wrapper.
            If Not dtMasterAllergies Is Nothing Then
                If dtMasterAllergies.Rows.Count > 0 Then
                    i = i + 1
                    If dtMasterAllergies.Rows(0)("OTHERALLERGY").ToString.ToUpper = "NKA" Then
                        eSb.Append("<article>No Known Allergies</article>")
                    Else
                        eSb.Append(HtmlText(dtMasterAllergies.Rows(0)("OTHERALLERGY")))
                    End If
                End If
            End If

            ' Closes DashContent and the panel opened above; this condition must stay equivalent
            ' to the opening one or the fragment's divs become unbalanced.
            If eDt.Rows.Count > 0 Or dtAllergiesOther.Rows.Count > 0 Or dtMasterAllergies.Rows.Count > 0 Then
                eSb.AppendLine("</div>")
                eSb.AppendLine("</div>")
            End If

            ' eDt is reused for the ER record, and only its first row is read below, so any
            ' further rows returned are ignored.
            eDt = oErBll.GetERData(VisitNo, PatNo, Docode, 0)

            If Not eDt Is Nothing Then
                If eDt.Rows.Count > 0 Then
                    eSb.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                    eSb.AppendLine("<h4>ER Entries <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    eSb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")

                    ' Each section from here on is printed only when its column is not DBNull. An
                    ' empty string still counts as present and yields a heading with an empty
                    ' article, and headings follow the fixed order of these blocks.
                    If Not IsDBNull(eDt.Rows(0)("ERC_COMPLAINT")) Then
                        eSb.AppendLine("<div class='SubText'>Chief complaints with duration</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_COMPLAINT")) & "</article>")
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_PRESILLINGNESS")) Then
                        eSb.AppendLine("<div class='SubText'>History of present illingness</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_PRESILLINGNESS")) & "</article>")
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_PASTHISTORY")) Then
                        eSb.AppendLine("<div class='SubText'>Past History</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_PASTHISTORY")) & "</article>")
                    End If

                    ' ERC_ALLERGIC acts only as a switch and its value is never shown. When it is
                    ' set, the symptom rows are fetched by the same row's ERN_ERSLNO, and a null
                    ' or empty result adds neither heading nor table.
                    If Not IsDBNull(eDt.Rows(0)("ERC_ALLERGIC")) Then
                        dtAllergic = oErBll.GetERAllergyData(eDt.Rows(0)("ERN_ERSLNO"))
                        If Not dtAllergic Is Nothing Then
                            If dtAllergic.Rows.Count > 0 Then
                                eSb.AppendLine("<div class='SubText'>Allergic Symptoms</div><br />")
                                eSb.AppendLine("<table class='TableData FS11 TableDataHover' style='width:50%;'>")
                                eSb.AppendLine("<tr>")
                                eSb.AppendLine("<td class='TableHead' style='width:60%;'> Symptoms </td>")
                                eSb.AppendLine("<td  class='TableHead' style='width:20%;'> From Triage </td>")
                                eSb.AppendLine("<td class='TableHead' style='width:20%;'> By Doctor </td>")
                                eSb.AppendLine("</tr>")

                                For Each dRAllergic As DataRow In dtAllergic.Rows
                                    eSb.AppendLine("<tr>")
                                    If Not IsDBNull(dRAllergic("ERC_DESC")) Then
                                        eSb.AppendLine("<td > " & HtmlText(dRAllergic("ERC_DESC")) & " </td>")
                                    Else
                                        eSb.AppendLine("<td>  </td>")
                                    End If

                                    If Not IsDBNull(dRAllergic("ERN_TRIAGE")) Then
                                        ' Val reads the leading numeric part of the text, so "2"
                                        ' gives 2, "3 days" gives 3 and a non-numeric value gives
                                        ' 0; the By Doctor column below works the same way.
                                        eSb.AppendLine("<td> " & Val(dRAllergic("ERN_TRIAGE").ToString) & " </td>")
                                    Else
                                        eSb.AppendLine("<td>  </td>")
                                    End If

                                    If Not IsDBNull(dRAllergic("ERN_BYDOCTOR")) Then
                                        eSb.AppendLine("<td> " & Val(dRAllergic("ERN_BYDOCTOR").ToString) & " </td>")
                                    Else
                                        eSb.AppendLine("<td>  </td>")
                                    End If
                                    eSb.AppendLine("</tr>")
                                Next
                                eSb.AppendLine("</table>")
                            End If
                        End If
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_SYSTEICEXAM")) Then
                        eSb.AppendLine("<div class='SubText'>Systemic Examination</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_SYSTEICEXAM")) & "</article>")
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_LOCALEXAM")) Then
                        eSb.AppendLine("<div class='SubText'>Local Examination</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_LOCALEXAM")) & "</article>")
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_IMPRESSION")) Then
                        eSb.AppendLine("<div class='SubText'>Impression/Provisional Diagnosis</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_IMPRESSION")) & "</article>")
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_TREATMENT")) Then
                        eSb.AppendLine("<div class='SubText'>Treatment</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_TREATMENT")) & "</article>")
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_PLAN")) Then
                        eSb.AppendLine("<div class='SubText'>Plan</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_PLAN")) & "</article>")
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_CONSULTATION")) Then
                        eSb.AppendLine("<div class='SubText'>Consultations</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_CONSULTATION")) & "</article>")
                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_CNSLTREASON")) Then
                        eSb.AppendLine("<div class='SubText'>Reason For Consultation</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_CNSLTREASON")) & "</article>")

                    End If

                    If Not IsDBNull(eDt.Rows(0)("ERC_PROGRESSNOTES")) Then
                        eSb.AppendLine("<div class='SubText'>Progress Notes</div><br />")
                        eSb.AppendLine("<article>" & HtmlText(eDt.Rows(0)("ERC_PROGRESSNOTES")) & "</article>")
                    End If

                    eSb.AppendLine("</div>")
                    eSb.AppendLine("</div>")
                End If
            End If

            ' Fetches request header rows for this patient and visit, passing "CA" as given; each
            ' header's ReqNo then fetches its line items.
            dtDetails = oReqBLL.GetMasterDataByPatientNoandId(PatNo, VisitNo.ToString, "CA")
            If Not dtDetails Is Nothing Then
                If dtDetails.Rows.Count > 0 Then
                    eSb.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                    eSb.AppendLine("<h4>Investigation Orders <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    eSb.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                    eSb.AppendLine("<table class='TableData FS11 TableDataHover' style='width:80%;'>")
                    eSb.AppendLine("<tr>")
                    eSb.AppendLine("<td class='TableHead' style='width:10%;'> SlNo </td>")
                    eSb.AppendLine("<td  class='TableHead' style='width:40%;'> Procedure </td>")
                    eSb.AppendLine("<td  class='TableHead' style='width:30%;'> Outlet </td>")
                    eSb.AppendLine("<td  class='TableHead' style='width:20%;'> Priority </td>")
                    eSb.AppendLine("<td class='TableHead' style='width:10%;'> Quantity </td>")
                    eSb.AppendLine("</tr>")

                    ' Reqno is a running serial across all requests, not the request number: two
                    ' requests with 2 and 3 line items give rows numbered 1 to 5. Headers with a
                    ' DBNull ReqNo, or whose line items come back empty, add no rows, so the table
                    ' can end up with only its heading row.
                    Dim Reqno As Integer = 1
                    For Each dRow As DataRow In dtDetails.Rows
                        If Not IsDBNull(dRow("ReqNo")) Then
                            dtMaster = oReqBLL.GetAllDataByPatientNo(dRow("ReqNo"))
                            If Not dtMaster Is Nothing Then
                                If dtMaster.Rows.Count > 0 Then
                                    For Each drReq As DataRow In dtMaster.Rows
                                        eSb.AppendLine("<tr>")
                                        eSb.AppendLine("<td class='TableData' style='width:10%;'> " & Reqno & " </td>")

                                        If Not IsDBNull(drReq("ProcedureName")) Then
                                            eSb.AppendLine("<td  class='TableData' style='width:40%;'> " & HtmlText(drReq("ProcedureName")) & " </td>")
                                        Else
                                            eSb.AppendLine("<td  class='TableData' style='width:40%;'>  </td>")
                                        End If

                                        ' Outlet comes from the header row dRow while the other
                                        ' cells come from the line item drReq, so every line of
                                        ' one request shows the same outlet.
                                        If Not IsDBNull(dRow("OutletName")) Then
                                            eSb.AppendLine("<td  class='TableData' style='width:30%;'> " & HtmlText(dRow("OutletName")) & " </td>")
                                        Else
                                            eSb.AppendLine("<td  class='TableData' style='width:30%;'>  </td>")
                                        End If

                                        If Not IsDBNull(drReq("Priority")) Then
                                            ' Any non-null Priority other than "L" is shown as
                                            ' High.
                                            If drReq("Priority") = "L" Then
                                                eSb.AppendLine("<td  class='TableData' style='width:20%;'> Low</td>")
                                            Else
                                                eSb.AppendLine("<td  class='TableData' style='width:20%;'> High </td>")
                                            End If
                                        Else
                                            eSb.AppendLine("<td  class='TableData' style='width:20%;'>  </td>")
                                        End If

                                        If Not IsDBNull(drReq("Qty")) Then
                                            eSb.AppendLine("<td class='TableData' style='width:10%;'> " & HtmlText(drReq("Qty")) & " </td>")
                                        Else
                                            eSb.AppendLine("<td class='TableData' style='width:10%;'>  </td>")
                                        End If
                                        eSb.AppendLine("</tr>")
                                        Reqno = Reqno + 1
                                    Next
                                End If
                            End If
                        End If
                    Next
                    eSb.AppendLine("</table>")
                    eSb.AppendLine("</div>")
                    eSb.AppendLine("</div>")
                End If
            End If

            ' The fragment is written only here, after every panel is built, so an exception
            ' anywhere earlier skips this line and no partial markup reaches the client.
            Response.Write(eSb.ToString)
        Catch ex As Exception
            ' Logs the method name, exception message and raw URL of the failing request along
            ' with the exception itself; the client then receives only the fixed failure text.
            gf.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load ER_Summary .")
        End Try
    End Sub

#End Region

End Class
