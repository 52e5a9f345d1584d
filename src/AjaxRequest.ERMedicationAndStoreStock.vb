' Builds HTML fragments for an AJAX request page: emergency medication and infusion tables,
' medicine search lists from a pharmacy or a store, the child item rows for receipt marking, and
' outlet lists for department issue. The two table functions return their markup as a string, and
' the medication one also hands back the latest edit time and a user name through ByRef
' parameters. The Sub methods write their markup straight to Response. Every method reads its rows
' from a business-layer class and turns stored user codes into display names with one
' UserProfileBLL lookup for each code. Cell text goes through HtmlText or HtmlEncode, and values
' placed in JavaScript calls go through JsArg.
#Region "Namespace"
Imports System.Reflection
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.DirectoryServices.AccountManagement
Imports System.Web.Security.AntiXss
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.OleDb
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Reflection.Emit
Imports Cylaza.Mediware.CAS.Core
Imports System.Net.Mail
Imports System.Data
Imports System.IO
Imports System.Text
#End Region

Partial Class AjaxRequest

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns an empty string for Nothing or DBNull and the HTML-encoded CStr text for anything
    ''' else, so "a&lt;b" becomes "a&amp;lt;b". Non-string values such as dates or decimals are
    ''' converted with the current culture.
    ''' </summary>
    Private Shared Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
        Return HttpUtility.HtmlEncode(CStr(value))
    End Function

    ''' <summary>
    ''' Returns an empty string when nOpnKey is zero or negative or when no medications are loaded.
    ''' Otherwise it returns a ten-column table with one row for each medication.
    ''' </summary>
    Function GetERMedicationsTable(ByVal nOpnKey As Int64, _
                                    Optional ByRef _EntryDate As Date = Nothing, _
                                    Optional ByRef UserName As String = "") As String

        Dim objPrescriptionBLL As New PrescriptionBLL, StrDataTable As String = "", ObjData As New DataTable, GenFn As New GenFunction
        If nOpnKey > 0 Then
            ObjData = objPrescriptionBLL.LoadERMedications(nOpnKey)
            If ObjData.Rows.Count > 0 Then
                ' An empty filter makes Compute look at every row, so _EntryDate gets the newest
                ' EditTime. For example, rows edited at 10:00 and 10:30 give 10:30.
                _EntryDate = ObjData.Compute("MAX(EditTime)", "")
                ' UserName comes from the first row only, which need not be the row holding the
                ' newest EditTime.
                If Not IsDBNull(ObjData.Rows(0).Item("USERNAME")) Then
                    UserName = ObjData.Rows(0).Item("USERNAME").ToString()
                End If


                ' The header order must match the order of cells added in the loop below. The
                ' "Order Time" column shows EditTime, and "Schedule Time" shows OrderTime.
                StrDataTable = "<table width='100%' class='TableData FS11 TableDataHover' align='center' cellpadding='0' cellspacing='1'>"
                StrDataTable += " <tr>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Order Time </th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Medication</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Schedule Time </th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Dose</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Unit</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Route</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Ordered by</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Checked by/ ID #</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Given by RN/ ID#</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Time given</th>"
                StrDataTable += "</tr>"

                For Each Row As DataRow In ObjData.Rows
                    StrDataTable += "<tr>"
                    If Not IsDBNull(Row("EditTime")) Then
                        ' EditTime gets a fixed pattern with the invariant culture, so the output
                        ' is the same on any server culture. The result holds only digits,
                        ' slashes, colons and a space, so it is not passed through HtmlText.
                        StrDataTable += "<td style='text-align: left;'>" + CDate(Row("EditTime")).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("FullMedicineName")) Then
                        ' Proper case is applied before encoding, so "PARACETAMOL 500MG" is shown
                        ' as "Paracetamol 500mg".
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(StrConv(Row("FullMedicineName").ToString, VbStrConv.ProperCase)) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("OrderTime")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("OrderTime").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("Dosage")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("Dosage").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("UOM")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("UOM").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("Route")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("Route").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("OrderedDoc")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(StrConv(Row("OrderedDoc").ToString, VbStrConv.ProperCase)) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    ' A new lookup object is made for each row, and CheckedBy and GivenBy each
                    ' cost one query when they are present.
                    Dim UProfileBLL = New UserProfileBLL()
                    Dim dtName As New DataTable()

                    If Not IsDBNull(Row("CheckedBy")) Then
                        ' The filter is built by concatenation with single quotes doubled, so a
                        ' code of O'NEIL becomes 'O''NEIL'. Trim is called on an Object value
                        ' through late binding. Only the first matching user's name is shown, and
                        ' no match leaves the cell blank.
                        dtName = UProfileBLL.GetDatatable("A.US_CODE = '" & Replace(Row("CheckedBy").Trim, "'", "''") & "'")

                        If dtName.Rows.Count > 0 Then
                            StrDataTable += "<td style='text-align: left;'>" + HtmlText(dtName.Rows(0)("UserName").ToString()) + "</td>"
                        Else
                            StrDataTable += "<td>&nbsp;</td>"
                        End If
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("GivenBy")) Then
                        dtName = UProfileBLL.GetDatatable("A.US_CODE = '" & Replace(Row("GivenBy").Trim, "'", "''") & "'")

                        If dtName.Rows.Count > 0 Then
                            StrDataTable += "<td style='text-align: left;'>" + HtmlText(dtName.Rows(0)("UserName").ToString()) + "</td>"
                        Else
                            StrDataTable += "<td>&nbsp;</td>"
                        End If
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("GivenTime")) Then
                        ' GivenTime is passed as the raw value, so a date here is formatted by
                        ' CStr in the current culture and not by the fixed pattern used for
                        ' EditTime.
                        StrDataTable = StrDataTable + "<td style='text-align: left;'>" & HtmlText(Row("GivenTime")) & "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    StrDataTable += "</tr>"
                Next
                StrDataTable += "</table>"
            End If
        End If
        Return StrDataTable
    End Function

    ''' <summary>
    ''' Uses the same structure as the medication table, built from infusion rows. _EntryDate and
    ''' UserName are never assigned here, so the caller gets back whatever values it passed in.
    ''' </summary>
    Function GetERInfusionTable(ByVal nOpnKey As Int64, _
                                    Optional ByRef _EntryDate As Date = Nothing, _
                                    Optional ByRef UserName As String = "") As String

        Dim objPrescriptionBLL As New PrescriptionBLL, StrDataTable As String = "", ObjData As New DataTable, GenFn As New GenFunction
        If nOpnKey > 0 Then
            ObjData = objPrescriptionBLL.LoadERInfusions(nOpnKey)
            If ObjData.Rows.Count > 0 Then

                StrDataTable = "<table width='100%' class='TableData FS11 TableDataHover' align='center' cellpadding='0' cellspacing='1'>"
                StrDataTable += " <tr>"
                ' As in the medication table, "Order Time" holds EditTime and "Schedule Time"
                ' holds OrderTime. "Given by" and "Reviewed By" are filled from GivenBy and then
                ' CheckedBy.
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Order Time</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Fluid Type</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Schedule Time</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>INF. Time</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Additives</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Doctor</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Start Time</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>End Time</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Given by</th>"
                StrDataTable += "<th style='text-align: left;' class='TableHead'>Reviewed By</th>"
                StrDataTable += "</tr>"

                For Each Row As DataRow In ObjData.Rows
                    StrDataTable += "<tr>"
                    If Not IsDBNull(Row("EditTime")) Then
                        StrDataTable += "<td style='text-align: left;'>" + CDate(Row("EditTime")).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    ' Fluid names are encoded but not converted to proper case, unlike medicine
                    ' names.
                    If Not IsDBNull(Row("FluidName")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("FluidName").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("OrderTime")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("OrderTime").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("InfTime")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("InfTime").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("Additives")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("Additives").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("OrderedDRName")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("OrderedDRName").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("StartTime")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("StartTime").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("EndTime")) Then
                        StrDataTable += "<td style='text-align: left;'>" + HtmlText(Row("EndTime").ToString) + "</td>"
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    Dim UProfileBLL = New UserProfileBLL()
                    Dim dtName As New DataTable()

                    ' GivenBy is resolved before CheckedBy here so that the cells line up with the
                    ' "Given by" and "Reviewed By" headers.
                    If Not IsDBNull(Row("GivenBy")) Then
                        dtName = UProfileBLL.GetDatatable("A.US_CODE = '" & Replace(Row("GivenBy").Trim, "'", "''") & "'")

                        If dtName.Rows.Count > 0 Then
                            StrDataTable += "<td style='text-align: left;'>" + HtmlText(dtName.Rows(0)("UserName").ToString()) + "</td>"
                        Else
                            StrDataTable += "<td>&nbsp;</td>"
                        End If
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(Row("CheckedBy")) Then
                        dtName = UProfileBLL.GetDatatable("A.US_CODE = '" & Replace(Row("CheckedBy").Trim, "'", "''") & "'")

                        If dtName.Rows.Count > 0 Then
                            StrDataTable += "<td style='text-align: left;'>" + HtmlText(dtName.Rows(0)("UserName").ToString()) + "</td>"
                        Else
                            StrDataTable += "<td>&nbsp;</td>"
                        End If
                    Else
                        StrDataTable += "<td>&nbsp;</td>"
                    End If
                    StrDataTable += "</tr>"
                Next
                StrDataTable += "</table>"
            End If
        End If
        Return StrDataTable
    End Function

    ''' <summary>
    ''' Writes a list of pharmacy medicines that match sWord. Each item calls the client function
    ''' InsertMedDetailsPharm with the description and the code.
    ''' </summary>
    Private Sub ST_GetPharMedStockList(ByVal PhCode As String, Optional ByVal sWord As String = "")
        Dim ObjSt As New GeneralStoreBLL()
        Dim ObjData = New DataTable()
        Dim SB As New StringBuilder()

        Try
            ObjData = ObjSt.MedStockFromPharmecy(PhCode, sWord)

            If ObjData.Rows.Count > 0 Then
                SB.AppendLine("<Ul>")
                For Each Row As DataRow In ObjData.Rows
                    ' Chr(34) puts the onclick value in double quotes, and the arguments sit in
                    ' single quotes inside it. MedCode is URL-encoded before JsArg, so the client
                    ' function receives the encoded form. Both the description and the search word
                    ' are HTML-encoded before HighlightWord, so the word is matched against the
                    ' encoded text, for example "&" against "&amp;".
                    SB.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertMedDetailsPharm('" &
                                  JsArg(Row("MedDesc")) & "','" &
                                  JsArg(Server.UrlEncode(Row("MedCode"))) & "');" & Chr(34) & ">" &
                                  GenFunction.HighlightWord(HttpUtility.HtmlEncode(Row("MedDesc").ToString()), HttpUtility.HtmlEncode(sWord), "") &
                                  "</a></li>")
                Next
                SB.AppendLine("</Ul>")
            Else
                SB.AppendLine("<Ul>")
                ' An empty result still produces a one-item list, so the client always receives a
                ' list.
                SB.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                SB.AppendLine("</Ul>")
            End If

            ' Nothing is written until the whole list is built. On an exception only the encoded
            ' message is sent, and any partial list is dropped.
            Response.Write(SB.ToString())
        Catch ex As Exception
            Response.Write(HttpUtility.HtmlEncode(ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Works the same way as the pharmacy list but reads store stock and calls
    ''' InsertMedDetailsStore. MedCode here is passed through JsArg without URL encoding.
    ''' </summary>
    Private Sub ST_GetStoreMedStockList(ByVal StCode As String, Optional ByVal sWord As String = "")
        Dim ObjSt As New GeneralStoreBLL()
        Dim ObjData = New DataTable()
        Dim SB As New StringBuilder()

        Try
            ObjData = ObjSt.MedStockFromStore(StCode, sWord)

            If ObjData.Rows.Count > 0 Then
                SB.AppendLine("<Ul>")
                For Each Row As DataRow In ObjData.Rows
                    SB.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertMedDetailsStore('" &
                                  JsArg(Row("MedDesc")) & "','" &
                                  JsArg(Row("MedCode")) & "');" & Chr(34) & ">" &
                                  GenFunction.HighlightWord(HttpUtility.HtmlEncode(Row("MedDesc").ToString()), HttpUtility.HtmlEncode(sWord), "") &
                                  "</a></li>")
                Next
                SB.AppendLine("</Ul>")
            Else
                SB.AppendLine("<Ul>")
                SB.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                SB.AppendLine("</Ul>")
            End If

            Response.Write(SB.ToString())
        Catch ex As Exception
            Response.Write(HttpUtility.HtmlEncode(ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Writes a table of the child items for one receipt serial number. The header has a checkbox
    ''' with id ChkMarkallChild, and each row has a checkbox with class childcheck for client script
    ''' to use. Errors are logged and nothing is written to the response.
    ''' </summary>
    Private Sub ST_GetReceiptMarkingChildList(ByVal SIC_SLNO As String)
        Dim GenFn As New GenFunction
        Try

            Dim ObjData = New DataTable()
            Dim ObjSt As New GeneralStoreBLL()
            Dim SB As New StringBuilder()
            ' The serial column is a running count starting at 1 and does not depend on any data
            ' column.
            Dim Slno As Integer = 0
            ObjData = ObjSt.GetChildDataForSRMarkingBySlNo(SIC_SLNO)
            SB.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' runat='server' id='TblChildData' style='text-align:left;'>  ")
            SB.AppendLine("    <thead>")
            SB.AppendLine("      <tr> ")
            SB.AppendLine("        <td><b>SlNo</b></td>  ")
            SB.AppendLine("        <td><b>Item</b></td>")
            SB.AppendLine("        <td><b>Category</b></td>")
            SB.AppendLine("        <td><b>Batch No</b></td>")
            SB.AppendLine("        <td><b>Exp Date</b></td>")
            SB.AppendLine("        <td style='text-align:right;'><b>Qty</b></td>  ")
            SB.AppendLine("        <td><b>Mrp</b></td>  ")
            SB.AppendLine("        <td><b><label for='ChkMarkallChild'>Mark</label>" + "&nbsp;" + "<input type='checkbox' id='ChkMarkallChild' /></b></td>  ")
            SB.AppendLine("      </tr>                ")
            SB.AppendLine("     </thead>              ")
            SB.AppendLine("     <tbody>")
            ' Select with no arguments returns every row in the table's current order.
            For Each Row As DataRow In ObjData.Select()
                Slno += 1
                SB.AppendLine("<tr>")
                SB.AppendLine("<td>" & Slno & "</td>")
                SB.AppendLine("<td>" & HtmlText(Row("it_code")) & "</td>")
                SB.AppendLine("<td>" & HtmlText(Row("MCC_ALIAS")) & "</td>")
                SB.AppendLine("<td>" & HtmlText(Row("ITC_BATCHNO")) & "</td>")
                ' ITD_EXPDATE must not be null. A null value makes CDate throw, the Catch logs the
                ' error, and no part of the table is sent.
                SB.AppendLine("<td>" + GenFn.GetDateString(CDate(Row("ITD_EXPDATE")), "dd/MM/yyyy") + "</td>")
                SB.AppendLine("<td style='text-align:right;'>" & HtmlText(Row("SIN_QTY")) & "</td>")
                SB.AppendLine("<td>" & HtmlText(Row("ITN_MRP")) & "</td>")
                SB.AppendLine("<td><input type='checkbox' class='childcheck' style='left:39px;' /></td>")
                SB.AppendLine("</tr>")
            Next
            SB.AppendLine("        </tbody></table>")
            ' The response is written only after the last row, so a failure on any row leaves the
            ' response empty.
            Response.Write(SB.ToString())
        Catch ex As Exception
            GenFn.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#Region " Department Issue "
    ''' <summary>
    ''' Writes the list of outlets for department issue. SearchWord, file and MHCODE are passed
    ''' unchanged to GetOutletsForDI. Each item calls InsertOutletName with the outlet description,
    ''' the code and the amount.
    ''' </summary>
    Private Sub ST_GetOutletListForDI(Optional ByVal SearchWord As String = "", Optional ByVal file As String = "", Optional ByVal MHCODE As String = "")
        Dim ObjData As New DataTable()
        Dim SB As New StringBuilder()
        Dim objnurse As New NurseStationBLL()
        Dim mediBLL As New DepartmentIssueBLL()
        Dim _dr As DataRow
        Try
            ObjData = mediBLL.GetOutletsForDI(SearchWord, file, MHCODE)
            Dim ouc_desc As String, ou_code As String
            Dim LiTags As String, oun_amount As String
            If ObjData.Rows.Count > 0 Then
                SB.AppendLine("<ul>")
                For Each _dr In ObjData.Rows
                    ouc_desc = _dr("OUC_DESC").ToString
                    ou_code = _dr("OU_CODE").ToString
                    oun_amount = _dr("oun_amount").ToString
                    ' The call sits in a javascript: href, which the browser percent-decodes
                    ' before it runs. So each "%" is replaced with "%25" after JsArg: "10%"
                    ' becomes "10%25" and reaches the function as "10%". The visible text is
                    ' highlighted on HTML-encoded strings, as in the medicine lists.
                    LiTags = "<li><a href=" + Chr(34) + "javascript:InsertOutletName('" + JsArg(ouc_desc).Replace("%", "%25") + "','" + JsArg(ou_code).Replace("%", "%25") + "','" + JsArg(oun_amount).Replace("%", "%25") + "');" + Chr(34) + ">" + GenFunction.HighlightWord(HttpUtility.HtmlEncode(ouc_desc.ToString()), HttpUtility.HtmlEncode(SearchWord), "") + "</a></li>"
                    SB.AppendLine(LiTags)
                Next
                SB.AppendLine("</ul>")
            Else
                SB.AppendLine("<ul>")
                ' With no matching outlets the client still gets a one-item list with a red "No
                ' Data Found" message.
                SB.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                SB.AppendLine("</ul>")
            End If
            ' The whole list is written at once, only after every row has been built.
            Response.Write(SB.ToString())
        Catch ex As Exception
            ' On failure the error is logged with the method name and the request URL, and nothing
            ' is written to the response.
            Dim GenFn As New GenFunction
            GenFn.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
