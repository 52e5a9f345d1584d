' Builds a linen and laundry stock register as HTML table markup and writes it straight to the
' HTTP response. The request's "outlet" value picks the layout. D, N, T or O fetch one stock
' source from LaundryBLL, filtered by the request's "nscode", and render one grouped table. Any
' other value, including a missing one, renders the main-store list followed by all four grouped
' tables inside a wrapper div. Every row shows a running serial number, the HTML-encoded item
' name, a Uniform/Others label and an integer quantity. The markup is built in one StringBuilder,
' and in every branch Response.Write is the last step, so a failure part-way through sends none of
' it and is only logged.
Imports Cylaza.Sysatro.CAS.Domain

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Text
Imports System.Web.Script.Services
Imports System.IO

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "Laundry Management"

    ''' <summary>
    ''' Reads its inputs from the page's Request rather than from parameters and returns nothing;
    ''' its only output is the markup written to Response. The grouped sections all follow the same
    ''' pattern: fetch a DataTable, take the distinct values of one description column, then write a
    ''' bold heading row for each value followed by that value's item rows.
    ''' </summary>
    Private Sub LL_GetStockDetails()
        ' The one business-layer instance serves every stock query in this call, both in the
        ' single-outlet branches and in the full register.
        Dim objLaun As New LaundryBLL
        ' Reused as the current section's data: each branch, and each section of the full
        ' register, replaces it with the next query's result before building that section's table.
        Dim dtChargeMaster As New DataTable
        Dim jsonStockDetails As System.Text.StringBuilder
        Dim strnscode, OUC As String
        jsonStockDetails = New System.Text.StringBuilder()
        strnscode = ""
        OUC = ""

        ' Only used in the Catch block, to log the failure.
        Dim objgen As New GenFunction

        Try

            ' Request(...) searches the query string, form, cookies and server variables. An
            ' absent key gives Nothing, and VB's string "=" treats Nothing like an empty string,
            ' so a missing outlet matches none of the letters below and falls through to the full
            ' register.
            OUC = Request("outlet")
            ' Only the single-outlet branches pass this value to the stock queries; the full
            ' register ignores it.
            strnscode = Request("nscode")

            ' Department stock only: grouped by DPC_DESC, whereas the nursing station, theatre and
            ' others branches group by OUC_DESC.
            If OUC = "D" Then
                ' Serial counter that runs across all groups in the table and is not reset per
                ' heading. For example, two items under the first heading and three under the
                ' second are numbered 1, 2, then 3, 4, 5.
                Dim itstatus As Int32 = 0
                Dim slno As Int32 = 0
                ' The department query filtered by the nscode taken from the request.
                dtChargeMaster = objLaun.GetLaundryDepartmentStock(strnscode)

                ' Each section has its own table id, tblList1 through tblList9, so the same markup
                ' pattern can appear several times on one page without clashing ids.
                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList1' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")
                ' The three hidden cells are display:none, so only the colspan-4 banner cell
                ' shows, spanning the four visible columns (Sl#, Item Name, Type, Qty) defined in
                ' the header row below.
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white '> <b>DEPARTMENT STOCK</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                ' ToTable(True, column) returns the distinct values of that column in order of
                ' first appearance, so headings follow the row order returned by the query rather
                ' than being sorted.
                Dim dv As New DataView(dtChargeMaster)
                Dim dtnew As DataTable = dv.ToTable(True, "DPC_DESC")

                For Each obj1 As DataRow In dtnew.Rows

                    ' Single quotes are doubled so a description containing an apostrophe remains
                    ' a valid filter literal, e.g. a value X'Y becomes 'X''Y'. A DBNull
                    ' description gives an empty string here, which matches no rows, so such a
                    ' group prints a blank heading with no items under it.
                    Dim arrPatDet() As DataRow = dtChargeMaster.Select("DPC_DESC = '" & obj1.Item("DPC_DESC").ToString().Replace("'", "''") & "'")

                    jsonStockDetails.AppendLine("<tr>")
                    ' Description text comes from data, so it is HTML-encoded before being placed
                    ' in the markup; the item names below are treated the same way.
                    jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  class='TAL' colspan='4'> <b>" & HttpUtility.HtmlEncode(Convert.ToString(obj1.Item("DPC_DESC"))) & "</b></td>")
                    jsonStockDetails.AppendLine("</tr>")
                    For Each obj As DataRow In arrPatDet
                        itstatus = (itstatus + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & itstatus & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(obj.Item("ITEMNAME"))) & "</td>")
                        ' The column value is an Object compared to a String, so VB uses a
                        ' late-bound comparison. A string "1" or a numeric 1 shows Uniform; any
                        ' other value shows Others.
                        If obj.Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        ' Convert.ToInt32 rounds a fractional quantity to the nearest even
                        ' integer, so 2.5 shows as 2 and 3.5 as 4. A DBNull quantity throws, which
                        ' sends control to the Catch block, and nothing is written.
                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(obj.Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")

                    Next

                Next

                jsonStockDetails.AppendLine("  </tbody></table>")
                jsonStockDetails.AppendLine("  </div>")
                jsonStockDetails.AppendLine("  </div>")
                ' The whole table is sent in one write, only after every row has been built.
                Response.Write(jsonStockDetails.ToString())
            ElseIf OUC = "N" Then
                ' Nursing station branch: the same layout as the department branch, but grouped by
                ' OUC_DESC.
                Dim itstatus As Int32 = 0
                Dim slno As Int32 = 0
                ' Filtered by the request's nscode, as in the department branch.
                dtChargeMaster = objLaun.GetLaundryNursingStationStock(strnscode)

                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList2' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white'> <b>NURSING STATION STOCK</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                Dim dv As New DataView(dtChargeMaster)
                ' Distinct OUC_DESC values become the group headings for this table.
                Dim dtnew As DataTable = dv.ToTable(True, "OUC_DESC")

                For Each obj1 As DataRow In dtnew.Rows

                    ' The same quote-doubling filter as the department branch, applied to
                    ' OUC_DESC.
                    Dim arrPatDet() As DataRow = dtChargeMaster.Select("OUC_DESC = '" & obj1.Item("OUC_DESC").ToString().Replace("'", "''") & "'")

                    jsonStockDetails.AppendLine("<tr>")
                    jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  class='TAL' colspan='4'> <b>" & HttpUtility.HtmlEncode(Convert.ToString(obj1.Item("OUC_DESC"))) & "</b></td>")
                    jsonStockDetails.AppendLine("</tr>")
                    For Each obj As DataRow In arrPatDet
                        ' The serial number keeps counting across OUC_DESC groups, exactly as in
                        ' the department branch.
                        itstatus = (itstatus + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & itstatus & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(obj.Item("ITEMNAME"))) & "</td>")
                        If obj.Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(obj.Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")

                    Next

                Next

                jsonStockDetails.AppendLine("  </tbody></table>")
                jsonStockDetails.AppendLine("  </div>")
                jsonStockDetails.AppendLine("  </div>")
                Response.Write(jsonStockDetails.ToString())
            ElseIf OUC = "T" Then
                ' Theatre branch: the same grouped layout keyed on OUC_DESC, rendered with table
                ' id tblList3.
                Dim itstatus As Int32 = 0
                Dim slno As Int32 = 0
                ' Filtered by the request's nscode.
                dtChargeMaster = objLaun.GetLaundryTheatreStock(strnscode)

                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList3' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white'> <b>THEATRE STOCK</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                Dim dv As New DataView(dtChargeMaster)
                Dim dtnew As DataTable = dv.ToTable(True, "OUC_DESC")

                For Each obj1 As DataRow In dtnew.Rows

                    ' Rows for the current heading; the filter literal is escaped as in the other
                    ' branches.
                    Dim arrPatDet() As DataRow = dtChargeMaster.Select("OUC_DESC = '" & obj1.Item("OUC_DESC").ToString().Replace("'", "''") & "'")

                    jsonStockDetails.AppendLine("<tr>")
                    jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  class='TAL' colspan='4'> <b>" & HttpUtility.HtmlEncode(Convert.ToString(obj1.Item("OUC_DESC"))) & "</b></td>")
                    jsonStockDetails.AppendLine("</tr>")
                    For Each obj As DataRow In arrPatDet
                        itstatus = (itstatus + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & itstatus & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(obj.Item("ITEMNAME"))) & "</td>")
                        If obj.Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        ' The same Int32 conversion and rounding as the other branches.
                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(obj.Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")

                    Next

                Next

                jsonStockDetails.AppendLine("  </tbody></table>")
                jsonStockDetails.AppendLine("  </div>")
                jsonStockDetails.AppendLine("  </div>")
                Response.Write(jsonStockDetails.ToString())
            ElseIf OUC = "O" Then
                ' Others branch: the same grouped layout keyed on OUC_DESC, rendered with table id
                ' tblList4.
                Dim itstatus As Int32 = 0
                Dim slno As Int32 = 0
                ' Filtered by the request's nscode.
                dtChargeMaster = objLaun.GetLaundryOthersStock(strnscode)

                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList4' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white'> <b>OTHERS</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                Dim dv As New DataView(dtChargeMaster)
                Dim dtnew As DataTable = dv.ToTable(True, "OUC_DESC")

                For Each obj1 As DataRow In dtnew.Rows

                    ' Rows for the current heading, with the same escaping as the other branches.
                    Dim arrPatDet() As DataRow = dtChargeMaster.Select("OUC_DESC = '" & obj1.Item("OUC_DESC").ToString().Replace("'", "''") & "'")

                    jsonStockDetails.AppendLine("<tr>")
                    jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  class='TAL' colspan='4'> <b>" & HttpUtility.HtmlEncode(Convert.ToString(obj1.Item("OUC_DESC"))) & "</b></td>")
                    jsonStockDetails.AppendLine("</tr>")
                    For Each obj As DataRow In arrPatDet
                        itstatus = (itstatus + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & itstatus & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(obj.Item("ITEMNAME"))) & "</td>")
                        If obj.Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(obj.Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")

                    Next

                Next

                jsonStockDetails.AppendLine("  </tbody></table>")
                jsonStockDetails.AppendLine("  </div>")
                jsonStockDetails.AppendLine("  </div>")
                Response.Write(jsonStockDetails.ToString())
            Else
                ' Full register: the main-store query takes no filter argument and comes first,
                ' then four grouped sections follow in the order department, nursing station,
                ' theatre, others.
                dtChargeMaster = objLaun.GetLaundryMainStock()

                ' These two wrapper divs are opened only in this branch; they enclose all five
                ' tables and are closed just before the final write.
                jsonStockDetails.AppendLine("<div id='divStoreissue' class='LGShadow' >")
                jsonStockDetails.AppendLine("   	<div id='DivStockList' style='Height:100%;' >")
                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList5' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")

                jsonStockDetails.AppendLine("<tr>")
                ' Format(Now, "Long Date") uses the server's current culture and clock, and "hh:mm
                ' tt" is 12-hour time, so a 14:05 request shows as 02:05 PM after the long date.
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:center'> <b>STOCK REGISTER AS ON " & Format(Now, "Long Date") & " " & Format(Now, "hh:mm tt") & "</b></td>")
                jsonStockDetails.AppendLine("</tr>")


                ' Main-store banner, styled like the grouped-section banners but placed below the
                ' timestamp row.
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white'> <b>LINEN & LAUNDRY MAIN STORE</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                ' In this flat list slno is the printed serial, and itstatus is reused as the row
                ' index of the For loop rather than as a counter.
                Dim slno As Int32 = 0
                Dim itstatus As Int32 = 0
                ' Only this section checks for a Nothing table. An empty table simply leaves the
                ' body with no rows under the header.
                If Not IsNothing(dtChargeMaster) Then
                    ' The main-store rows are not grouped: they are listed in the order the query
                    ' returned them.
                    For itstatus = 0 To dtChargeMaster.Rows.Count - 1
                        slno = (slno + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & slno & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dtChargeMaster.Rows(itstatus).Item("ITEMNAME"))) & "</td>")
                        ' Same Uniform/Others rule as the grouped sections, applied by row index.
                        If dtChargeMaster.Rows(itstatus).Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        ' Same Int32 conversion as elsewhere, so fractional or null quantities
                        ' behave identically here.
                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(dtChargeMaster.Rows(itstatus).Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")
                    Next
                End If

                ' Each section closes its own table before the next one starts, so the sections
                ' stack as separate tables inside the wrapper div.
                jsonStockDetails.AppendLine("  </tbody></table>")

                ' slno is reset so that numbering restarts at 1 in each section; without this the
                ' department table would continue from the last main-store serial.
                slno = 0
                itstatus = 0
                ' In the full register every grouped section is fetched with an empty string
                ' instead of the request's nscode.
                dtChargeMaster = objLaun.GetLaundryDepartmentStock("")

                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList6' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white'> <b>DEPARTMENT STOCK</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                ' dv and dtnew are declared directly in the Else block, so the later sections need
                ' the names dv1, dv2 and dv3; VB does not allow a second declaration of the same
                ' name in one block scope.
                Dim dv As New DataView(dtChargeMaster)
                Dim dtnew As DataTable = dv.ToTable(True, "DPC_DESC")

                For Each obj1 As DataRow In dtnew.Rows

                    ' Rows for the current department heading, filtered with the same
                    ' quote-doubling as the single-outlet branches.
                    Dim arrPatDet() As DataRow = dtChargeMaster.Select("DPC_DESC = '" & obj1.Item("DPC_DESC").ToString().Replace("'", "''") & "'")

                    jsonStockDetails.AppendLine("<tr>")
                    jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  class='TAL' colspan='4'> <b>" & HttpUtility.HtmlEncode(Convert.ToString(obj1.Item("DPC_DESC"))) & "</b></td>")
                    jsonStockDetails.AppendLine("</tr>")
                    For Each obj As DataRow In arrPatDet
                        ' Numbering continues across department headings but started again at 1
                        ' for this section because of the reset above.
                        slno = (slno + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & slno & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(obj.Item("ITEMNAME"))) & "</td>")
                        If obj.Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(obj.Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")

                    Next

                Next

                jsonStockDetails.AppendLine("  </tbody></table>")

                ' Resets the serial again so the nursing station table starts at 1.
                slno = 0
                itstatus = 0
                ' Nursing station stock for the full register, grouped by OUC_DESC.
                dtChargeMaster = objLaun.GetLaundryNursingStationStock("")

                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList7' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white'> <b>NURSING STATION STOCK</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                ' A separate view and distinct table, built from the freshly fetched nursing
                ' station data.
                Dim dv1 As New DataView(dtChargeMaster)
                Dim dtnew1 As DataTable = dv1.ToTable(True, "OUC_DESC")

                For Each obj1 As DataRow In dtnew1.Rows

                    ' arrPatDet can keep its name in each loop because it is declared inside the
                    ' For Each body, which is its own scope.
                    Dim arrPatDet() As DataRow = dtChargeMaster.Select("OUC_DESC = '" & obj1.Item("OUC_DESC").ToString().Replace("'", "''") & "'")

                    jsonStockDetails.AppendLine("<tr>")
                    jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  class='TAL' colspan='4'> <b>" & HttpUtility.HtmlEncode(Convert.ToString(obj1.Item("OUC_DESC"))) & "</b></td>")
                    jsonStockDetails.AppendLine("</tr>")
                    For Each obj As DataRow In arrPatDet
                        slno = (slno + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & slno & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(obj.Item("ITEMNAME"))) & "</td>")
                        If obj.Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(obj.Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")

                    Next

                Next

                jsonStockDetails.AppendLine("  </tbody></table>")

                ' Serial reset before the theatre section.
                slno = 0
                itstatus = 0
                ' Theatre stock for the full register, grouped by OUC_DESC.
                dtChargeMaster = objLaun.GetLaundryTheatreStock("")

                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList8' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white'> <b>THEATRE STOCK</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                ' Built from the theatre data just fetched into dtChargeMaster.
                Dim dv2 As New DataView(dtChargeMaster)
                Dim dtnew2 As DataTable = dv2.ToTable(True, "OUC_DESC")

                For Each obj1 As DataRow In dtnew2.Rows

                    Dim arrPatDet() As DataRow = dtChargeMaster.Select("OUC_DESC = '" & obj1.Item("OUC_DESC").ToString().Replace("'", "''") & "'")

                    jsonStockDetails.AppendLine("<tr>")
                    jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  class='TAL' colspan='4'> <b>" & HttpUtility.HtmlEncode(Convert.ToString(obj1.Item("OUC_DESC"))) & "</b></td>")
                    jsonStockDetails.AppendLine("</tr>")
                    For Each obj As DataRow In arrPatDet
                        slno = (slno + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & slno & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(obj.Item("ITEMNAME"))) & "</td>")
                        If obj.Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(obj.Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")

                    Next

                Next

                jsonStockDetails.AppendLine("  </tbody></table>")

                ' Serial reset before the final section.
                slno = 0
                itstatus = 0
                ' Others stock for the full register, grouped by OUC_DESC.
                dtChargeMaster = objLaun.GetLaundryOthersStock("")

                jsonStockDetails.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList9' >")
                jsonStockDetails.AppendLine("    <thead>")
                jsonStockDetails.AppendLine("<tr>")
                jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  colspan='4' style='text-align:left;background-color: rgb(136, 136, 136);color:white'> <b>OTHERS</b></td>")
                jsonStockDetails.AppendLine("</tr>")
                jsonStockDetails.AppendLine("    <tr role='row' >")
                jsonStockDetails.AppendLine("    <th style='width:10%;'> Sl# </th>")
                jsonStockDetails.AppendLine("    <th style='width:50%;'> Item Name </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;'> Type </th>")
                jsonStockDetails.AppendLine("    <th style='width:20%;text-align:right'>  Qty</th>")
                jsonStockDetails.AppendLine("   </tr>")
                jsonStockDetails.AppendLine("     </thead>")
                jsonStockDetails.AppendLine("     <tbody >")

                ' Built from the others data just fetched into dtChargeMaster.
                Dim dv3 As New DataView(dtChargeMaster)
                Dim dtnew3 As DataTable = dv3.ToTable(True, "OUC_DESC")

                For Each obj1 As DataRow In dtnew3.Rows

                    Dim arrPatDet() As DataRow = dtChargeMaster.Select("OUC_DESC = '" & obj1.Item("OUC_DESC").ToString().Replace("'", "''") & "'")

                    jsonStockDetails.AppendLine("<tr>")
                    jsonStockDetails.AppendLine("<td style='display:none'></td><td style='display:none'></td><td style='display:none'></td><td  class='TAL' colspan='4'> <b>" & HttpUtility.HtmlEncode(Convert.ToString(obj1.Item("OUC_DESC"))) & "</b></td>")
                    jsonStockDetails.AppendLine("</tr>")
                    For Each obj As DataRow In arrPatDet
                        slno = (slno + 1)

                        jsonStockDetails.AppendLine("<tr>")
                        jsonStockDetails.AppendLine("<td>" & slno & "</td>")
                        jsonStockDetails.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(obj.Item("ITEMNAME"))) & "</td>")
                        If obj.Item("ITEM_TYPE") = "1" Then
                            jsonStockDetails.AppendLine("<td>" & "Uniform" & "</td>")
                        Else
                            jsonStockDetails.AppendLine("<td>" & "Others" & "</td>")
                        End If

                        jsonStockDetails.AppendLine("<td align='right'>" & Convert.ToInt32(obj.Item("LLN_STOCK")) & "</td>")
                        jsonStockDetails.AppendLine("</tr>")

                    Next

                Next

                jsonStockDetails.AppendLine("  </tbody></table>")

                ' These two tags close the wrapper divs opened at the start of this branch.
                jsonStockDetails.AppendLine("  </div>")
                jsonStockDetails.AppendLine("  </div>")
                ' All five tables go out in a single write, so the client receives either the
                ' whole register or, if any step failed, nothing from this method.
                Response.Write(jsonStockDetails.ToString())
            End If

        Catch ex As Exception
            ' The exception is logged with the method name obtained through reflection and the
            ' request's raw URL, then swallowed. The caller sees no error status and no markup,
            ' since nothing was written before the failure.
            objgen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
End Class
