' Builds an HTML fragment for one physiotherapy record, picked by the PhysioCode request value,
' and writes it to the response. The record's header rows supply a Diagnosis/Treatment block and
' later the patient banner script. The result rows are rendered as a date-grouped table of
' session, procedure, note and advice, in one of two layouts chosen by PhyClose. All markup is
' buffered in a StringBuilder and written once at the end, so a failure anywhere before that point
' produces only the error message.
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Data
Imports Cylaza.Sysatro.CAS.Core.Common

Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.Globalization
Imports System.Text
Imports System.Data.SqlClient
Imports Cylaza.Sysatro.CAS.Domain.SSRSReports
Imports System.Web.Configuration


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "EMR physio therapy"
    ''' <summary>
    ''' Reads Request("PhysioCode") and Request("PhyClose") and makes three PhysiotherapyBLL calls.
    ''' Physiotherapy is called twice: once for diagnosis and treatment, and once after the results
    ''' table for the patient labels.
    ''' </summary>
    Private Sub EMR_PhysioTherapy()
        Dim objDbFun As New ClassDbFunctions
        Dim objGen As New GenFunction
        Dim objPhysiotherapy As New PhysiotherapyBLL
        Dim dtphyTherapy As New DataTable
        Dim sDiag As String


        Dim strreturn As New StringBuilder
        Dim strAdvice As New StringBuilder

        Dim dtDiagnosis As New DataTable
        ' Per-row marker: 1 when the current result row has any of PDC_DESC, SRESULT, ADVICE or
        ' SESSIONDESC. It decides whether empty placeholder cells are emitted, and it is reset to
        ' 0 at the end of every row.
        Dim var As Integer = 0

        Dim banner As String
        ' Becomes 1 when every result row has all four content columns null, which triggers the
        ' "No data available." line after the loop.
        Dim flag As Integer = 0
        Try
            banner = String.Empty

            strreturn.AppendLine("<div>")

            ' The Diagnosis/Treatment table is emitted only when the header query returns at least
            ' one row; otherwise the output goes straight to the results table.
            dtphyTherapy = objPhysiotherapy.Physiotherapy(Request("PhysioCode"))
            If dtphyTherapy.Rows.Count > 0 Then
                strreturn.AppendLine("<table style='width: 100%;' ><tr>")
                dtDiagnosis = objPhysiotherapy.GetPhysioTherapyDiagnosis(Request("PhysioCode"))

                If dtDiagnosis IsNot Nothing Then
                    If dtDiagnosis.Rows.Count > 0 Then
                        sDiag = ""
                        ' Each diagnosis is HTML-encoded, its remarks are appended in parentheses,
                        ' and every entry ends with a comma. For example, rows (A, r1) and (B,
                        ' null) give "A(r1),B,", trailing comma included. A row with both columns
                        ' null still adds a lone ",".
                        For Each drow As DataRow In dtDiagnosis.Rows
                            If Not IsDBNull(drow.Item("DIAG_DESC")) Then
                                sDiag = sDiag & HttpUtility.HtmlEncode(drow.Item("DIAG_DESC").ToString)
                            End If
                            If Not IsDBNull(drow.Item("PDC_REMARKS")) Then
                                sDiag = sDiag & "(" & HttpUtility.HtmlEncode(drow.Item("PDC_REMARKS").ToString) & ")"
                            End If
                            sDiag = sDiag & ","
                        Next
                        strreturn.AppendLine("<td style='width:50%;vertical-align: top;'><div style='width:100%;float: left;'><h3 style='color:#0063C6 !important;padding-top:4px;padding-bottom:4px;background-color:rgba(224,224,224,0.85);'>Diagnosis</h3><div style='color:black;padding-right:8px;word-break: break-word;'>" & sDiag & "</div></div></td>")
                    End If
                End If

                banner = String.Empty
                ' Treatment is taken from the first header row only. A DBNull value turns into an
                ' empty string here, so the Treatment cell is left out.
                banner = dtphyTherapy.Rows(0)("TREATMENT").ToString

                If banner <> "" Then
                    strreturn.AppendLine("<td style='width:50%;vertical-align: top;'><div style='width:100%;float: left;'><h3 style='color:#0063C6 !important;padding-top:4px;padding-bottom:4px;background-color:rgba(224,224,224,0.85);'>Treatment</h3><div style='color:black;;padding-right:8px;word-break: break-word;'>" & HttpUtility.HtmlEncode(banner) & "</div></div></td>")
                End If
                strreturn.AppendLine("</tr></table>")
            End If
            dtphyTherapy = objPhysiotherapy.PhysioTherapyResult(Request("PhysioCode"))
            Dim rowCount As Integer
            ' Counts rows whose four content columns are all null. If that count equals the total,
            ' nothing displayable exists. With zero rows the two counts are also equal (0 = 0),
            ' but both layouts below then skip the table entirely because they require at least
            ' one row.
            rowCount = dtphyTherapy.Select("SESSIONDESC is null and PDC_DESC is null and SRESULT is null and ADVICE is null").Count
            If dtphyTherapy.Rows.Count = rowCount Then
                flag = 1
            End If
            ' "Y" selects the closed layout: styled td header cells and no edit icon. Any other
            ' value uses the open layout, which can show an edit icon on today's date.
            If Request("PhyClose") = "Y" Then
                If dtphyTherapy IsNot Nothing Then
                    If dtphyTherapy.Rows.Count > 0 Then
                        strreturn.AppendLine("<table class='TableData CommonTable' style='width:100%;'>")
                        strreturn.AppendLine("<tr>")
                        strreturn.AppendLine("<td style='width:20%;background-color:rgba(224,224,224,0.85);font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;padding-left:2px;'>Date</td>")
                        strreturn.AppendLine("<td style='width:20%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Procedure</div></td>")
                        strreturn.AppendLine("<td style='width:30%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Note</div></td>")
                        strreturn.AppendLine("<td style='width:30%;font-weight: bold;font-size: 14px;padding-top:2px;padding-bottom:2px;background-color:rgba(224,224,224,0.85);'>Advice</div></td>")

                        strreturn.AppendLine("</tr>")

                        Dim lastdate As String = ""
                        Dim newdate As String = ""
                        Dim bFlg As Integer = 0

                        For i As Integer = 0 To dtphyTherapy.Rows.Count - 1
                            ' Dates are compared as invariant dd/MM/yyyy strings, so rows are
                            ' grouped by calendar day regardless of time of day or server culture.
                            If Not IsDBNull(dtphyTherapy.Rows(i)("PDC_DESC")) Or Not IsDBNull(dtphyTherapy.Rows(i)("SRESULT")) Or Not IsDBNull(dtphyTherapy.Rows(i)("ADVICE")) Or Not IsDBNull(dtphyTherapy.Rows(i)("SESSIONDESC")) Then
                                var = 1
                            End If
                            newdate = CDate(dtphyTherapy.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                            ' A date heading row appears only for a row with content whose day
                            ' differs from the previous row's. lastdate advances on every row,
                            ' including empty ones. So if an empty row precedes a content row with
                            ' the same day, no heading is drawn for that day.
                            If Not IsDBNull(dtphyTherapy.Rows(i)("PDC_DESC")) Or Not IsDBNull(dtphyTherapy.Rows(i)("SRESULT")) Or Not IsDBNull(dtphyTherapy.Rows(i)("ADVICE")) Or Not IsDBNull(dtphyTherapy.Rows(i)("SESSIONDESC")) Then
                                If lastdate <> newdate Then
                                    strreturn.AppendLine("<tr>")
                                    strreturn.AppendLine("<td colspan='4' style='width:20%;background-color:rgba(238,231,231,0.25);'> <h3 style='color:#F8F7F7;background:#858688;display:inline-block;padding: 5px 10px;'>" + CDate(dtphyTherapy.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "</h3></td>")
                                    strreturn.AppendLine("</tr>")
                                End If
                            End If

                            strreturn.AppendLine("<tr>")

                            ' On the first row of a new day, the session label is shown whenever
                            ' sessioncode is nonzero and SESSIONDESC is present. The Else branch
                            ' also requires the code to differ from the previous row's. Example:
                            ' rows (D, 5), (D, 5), (D, 7) show the label on the first and third
                            ' rows, and the second row gets an empty cell if var is 1.
                            If lastdate <> newdate Then
                                If Not IsDBNull(dtphyTherapy.Rows(i)("sessioncode")) AndAlso (dtphyTherapy.Rows(i)("sessioncode") <> 0) AndAlso Not IsDBNull(dtphyTherapy.Rows(i)("SESSIONDESC")) Then
                                    strreturn.AppendLine("<td style='width:20%; colspan='1'>Session: " + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("SESSIONDESC").ToString) + "</td>")
                                ElseIf var = 1 Then
                                    strreturn.AppendLine("<td style='width:20%; colspan='1'></td>")
                                End If
                            Else
                                If Not IsDBNull(dtphyTherapy.Rows(i)("sessioncode")) AndAlso (dtphyTherapy.Rows(i)("sessioncode") <> 0) AndAlso (bFlg <> dtphyTherapy.Rows(i)("sessioncode")) AndAlso Not IsDBNull(dtphyTherapy.Rows(i)("SESSIONDESC")) Then
                                    strreturn.AppendLine("<td style='width:20%; colspan='1'>Session: " + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("SESSIONDESC").ToString) + "</td>")
                                ElseIf var = 1 Then
                                    strreturn.AppendLine("<td style='width:20%; colspan='1'></td>")
                                End If
                            End If

                            ' Each of these cells is written either with its encoded value or,
                            ' when the row has any content (var = 1), as an empty cell, so the row
                            ' keeps four columns. A row with no content at all produces an empty
                            ' <tr></tr>.
                            If Not IsDBNull(dtphyTherapy.Rows(i)("PDC_DESC")) Then
                                strreturn.AppendLine("<td style='width:20%;'>" + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("PDC_DESC").ToString) + "</td>")
                            ElseIf var = 1 Then
                                strreturn.AppendLine("<td style='width:20%;'></td>")
                            End If
                            If Not IsDBNull(dtphyTherapy.Rows(i)("SRESULT")) Then
                                ' pre-wrap keeps the line breaks typed into notes and advice,
                                ' since the encoded text is otherwise flattened by HTML whitespace
                                ' rules.
                                strreturn.AppendLine("<td style='white-space:pre-wrap;width:30%;'>" + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("SRESULT").ToString) + "</td>")
                            ElseIf var = 1 Then
                                strreturn.AppendLine("<td style='width:30%;'></td>")
                            End If
                            If Not IsDBNull(dtphyTherapy.Rows(i)("ADVICE")) Then
                                strreturn.AppendLine("<td style='white-space:pre-wrap;width:30%;'>" + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("ADVICE").ToString) + "</td>")
                            ElseIf var = 1 Then
                                strreturn.AppendLine("<td style='width:30%;'></td>")
                            End If
                            strreturn.AppendLine("</tr>")
                            lastdate = CDate(dtphyTherapy.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                            ' bFlg carries the previous row's session code, with null read as 0,
                            ' for the same-day session comparison above.
                            bFlg = If(IsDBNull(dtphyTherapy.Rows(i)("sessioncode")), 0, CInt(dtphyTherapy.Rows(i)("sessioncode")))
                            var = 0

                        Next
                        ' This line is appended after all rows, so it follows the empty <tr></tr>
                        ' pairs that the all-null rows produced in the loop.
                        If flag = 1 Then
                            strreturn.AppendLine("<td colspan='4' style='text-align:center;'>No data available.</td>")
                        End If
                        strreturn.AppendLine("</table>")
                    End If
                End If
            Else
                If dtphyTherapy IsNot Nothing Then
                    If dtphyTherapy.Rows.Count > 0 Then
                        ' The open layout uses th headers with fixed column widths (12/20/38/30
                        ' percent), and its table rows go through the same four-cell logic as the
                        ' closed layout.
                        strreturn.AppendLine("<table class='TableData CommonTable ' cellpadding='0' cellspacing='0' style='width:100%;'>")
                        strreturn.AppendLine("<tr>")
                        strreturn.AppendLine("<th style='width:12%;'>Date</th>")
                        strreturn.AppendLine("<th style='width:20%;'>Procedure</div></th>")
                        strreturn.AppendLine("<th style='width:38%;'>Note</div></th>")
                        strreturn.AppendLine("<th style='width:30%;'>Advice</div></th>")

                        strreturn.AppendLine("</tr>")

                        Dim lastdate As String = ""
                        Dim newdate As String = ""
                        Dim lastsession As Integer = 0

                        For i As Integer = 0 To dtphyTherapy.Rows.Count - 1
                            If Not IsDBNull(dtphyTherapy.Rows(i)("PDC_DESC")) Or Not IsDBNull(dtphyTherapy.Rows(i)("SRESULT")) Or Not IsDBNull(dtphyTherapy.Rows(i)("ADVICE")) Or Not IsDBNull(dtphyTherapy.Rows(i)("SESSIONDESC")) Then
                                var = 1
                            End If
                            ' In this layout, every result row opens and closes a separate row for
                            ' the date heading before its data row. When no heading is due, that
                            ' row is an empty <tr></tr>.
                            strreturn.AppendLine("<tr>")
                            newdate = CDate(dtphyTherapy.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                            If Not IsDBNull(dtphyTherapy.Rows(i)("PDC_DESC")) Or Not IsDBNull(dtphyTherapy.Rows(i)("SRESULT")) Or Not IsDBNull(dtphyTherapy.Rows(i)("ADVICE")) Or Not IsDBNull(dtphyTherapy.Rows(i)("SESSIONDESC")) Then
                                If lastdate <> newdate Then
                                    ' The edit icon (id imgEdit) is added only when PHY_RESULTDATE
                                    ' equals today's date exactly, time part included. A stored
                                    ' value carrying a time of day does not match Today.Date.
                                    If CDate(dtphyTherapy.Rows(i)("PHY_RESULTDATE")).Equals(Today.Date) Then
                                        strreturn.AppendLine("<td colspan='4' style='background-color:rgba(238,231,231,0.25);'> <h3 style='color:#F8F7F7;background:#858688;display:inline-block;padding: 5px 10px;'>" + CDate(dtphyTherapy.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "</h3><img id='imgEdit' src='../img/Edit.png' title='Edit Note' style='margin: 0px 0px 0px 7px;vertical-align: middle;' class='NewButton' /></td>")
                                    Else
                                        strreturn.AppendLine("<td colspan='4' style='background-color:rgba(238,231,231,0.25);'> <h3 style='color:#F8F7F7;background:#858688;display:inline-block;padding: 5px 10px;'>" + CDate(dtphyTherapy.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "</h3></td>")
                                    End If

                                End If
                            End If

                            strreturn.AppendLine("</tr>")
                            strreturn.AppendLine("<tr>")


                            If lastdate <> newdate Then
                                If Not IsDBNull(dtphyTherapy.Rows(i)("sessioncode")) AndAlso (dtphyTherapy.Rows(i)("sessioncode") <> 0) AndAlso Not IsDBNull(dtphyTherapy.Rows(i)("SESSIONDESC")) Then
                                    strreturn.AppendLine("<td colspan='1'>Session: " + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("SESSIONDESC").ToString) + "</td>")
                                ElseIf var = 1 Then
                                    strreturn.AppendLine("<td colspan='1'></td>")
                                End If

                            Else
                                ' Same session-label rule as the closed layout: on the same day,
                                ' the label repeats only when the session code changes from the
                                ' previous row's.
                                If Not IsDBNull(dtphyTherapy.Rows(i)("sessioncode")) AndAlso (dtphyTherapy.Rows(i)("sessioncode") <> 0) AndAlso (lastsession <> dtphyTherapy.Rows(i)("sessioncode")) AndAlso Not IsDBNull(dtphyTherapy.Rows(i)("SESSIONDESC")) Then
                                    strreturn.AppendLine("<td colspan='1'>Session: " + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("SESSIONDESC").ToString) + "</td>")
                                ElseIf var = 1 Then
                                    strreturn.AppendLine("<td colspan='1'></td>")
                                End If

                            End If

                            If Not IsDBNull(dtphyTherapy.Rows(i)("PDC_DESC")) Then
                                strreturn.AppendLine("<td>" + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("PDC_DESC").ToString) + "</td>")
                            ElseIf var = 1 Then
                                strreturn.AppendLine("<td></td>")
                            End If
                            If Not IsDBNull(dtphyTherapy.Rows(i)("SRESULT")) Then
                                strreturn.AppendLine("<td style='white-space:pre-wrap;'>" + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("SRESULT").ToString) + "</td>")
                            ElseIf var = 1 Then
                                strreturn.AppendLine("<td></td>")
                            End If
                            If Not IsDBNull(dtphyTherapy.Rows(i)("ADVICE")) Then
                                strreturn.AppendLine("<td style='white-space:pre-wrap;'>" + HttpUtility.HtmlEncode(dtphyTherapy.Rows(i)("ADVICE").ToString) + "</td>")
                            ElseIf var = 1 Then
                                strreturn.AppendLine("<td></td>")
                            End If
                            strreturn.AppendLine("</tr>")
                            lastdate = CDate(dtphyTherapy.Rows(i)("PHY_RESULTDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                            ' A null session code is tracked as 0, meaning no session.
                            lastsession = If(IsDBNull(dtphyTherapy.Rows(i)("sessioncode")), 0, CInt(dtphyTherapy.Rows(i)("sessioncode")))
                            var = 0
                        Next
                        If flag = 1 Then
                            strreturn.AppendLine("<td colspan='4' style='text-align:center;'>No data available.</td>")
                        End If
                        strreturn.AppendLine("</table>")
                    End If
                End If
            End If

            ' The table is cleared before the variable is reassigned, but the header data is
            ' fetched again rather than reused.
            dtphyTherapy.Clear()

            dtphyTherapy = objPhysiotherapy.Physiotherapy(Request("PhysioCode"))
            If dtphyTherapy IsNot Nothing Then
                If dtphyTherapy.Rows.Count > 0 Then
                    ' The script runs on document ready and fills the patient banner labels (id,
                    ' name, age, sex, requesting doctor) from the first header row.
                    strreturn.AppendLine("<script type='text/javascript'>  $(document).ready(function () { ")
                    strreturn.AppendLine(" $('#lblid').show();")
                    ' Values are HTML-encoded first because .html() interprets markup. The result
                    ' is then JavaScript-string-encoded because it sits inside a single-quoted
                    ' script literal.
                    strreturn.AppendLine(" $('#lblid').html('" + HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(dtphyTherapy.Rows(0)("Pt_No").ToString)) + "');")

                    strreturn.AppendLine(" $('#lblPatient').show();")
                    strreturn.AppendLine(" $('#lblPatient').html('" + HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(dtphyTherapy.Rows(0)("PTC_PTNAME").ToString)) + "');")

                    strreturn.AppendLine(" $('#lblAge').show();")
                    ' Age is composed from three columns, for example 4, 2 and 10 giving "4Yrs 2
                    ' Months 10Days".
                    strreturn.AppendLine(" $('#lblAge').html('" + HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(dtphyTherapy.Rows(0)("PTN_YEARAGE").ToString)) + "Yrs " + HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(dtphyTherapy.Rows(0)("PTN_MONTHAGE").ToString)) + " Months " + HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(dtphyTherapy.Rows(0)("PTN_DAYAGE").ToString)) + "Days');")
                    strreturn.AppendLine(" $('#lblSex').show();")
                    strreturn.AppendLine(" $('#lblSex').html('" + HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(dtphyTherapy.Rows(0)("SEX").ToString)) + "');")

                    strreturn.AppendLine(" $('#lblreqDoc').show();")
                    strreturn.AppendLine(" $('#lblreqDoc').html(' Req.Doctor :Dr." + HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(dtphyTherapy.Rows(0)("DOC_NAME").ToString)) + "');")
                    strreturn.AppendLine(" });</script>")
                End If
            End If

            ' Everything is written in one call, so an exception earlier in the method leaves no
            ' partial table in the response.
            Response.Write(strreturn.ToString())
        Catch ex As Exception
            ' Any exception, including one from the data calls or from date conversion, is reduced
            ' to this fixed text. The exception detail is not written out.
            Response.Write("Failed to laod EMR_PhysioTherapy.")
        End Try
    End Sub
#End Region


End Class
