' Builds HTML fragments that answer AJAX lookups for store medicines, outlet stock and batches,
' CSSD machines, batch numbers, kits and staff, and symptoms. Each lookup method gets a DataTable
' from a domain BLL object and turns each row into a list item or table row. Where a row is
' clickable, clicking it calls a named client-side JavaScript function with that row's values,
' each passed through JsArg. The finished fragment goes straight to Response in one write. On
' error, the ST_ outlet lookups write the exception message to the response, while the others log
' it through GenFunction.AddToLogFile and write nothing.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Net.Mail
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core.PatientAdmission.Entities
Imports System.Reflection
Imports System.Text
Imports System.Web.Configuration
Imports System.Xml.XPath
Imports SautinSoft
Imports System.Linq


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    Private Shared Function JsArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)).Replace("%", "\u0025"))
    End Function


    ''' <summary>
    ''' Builds the medicine picker list for department issue; all five arguments go unchanged to
    ''' DepartmentIssueBLL.GetMedicineListForDI, and Searchval also drives highlighting of the name
    ''' and alias.
    ''' </summary>
    Private Sub ST_GetMedicineListForDI(ByVal PharmCode As String, Optional ByVal Searchval As String = "", Optional ByVal HideSalaebleItem As Boolean = False, Optional ByVal mhcode As String = "", Optional ByVal schcode As String = "")
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim obj As New Cylaza.Mediware.CAS.Domain.DepartmentIssueBLL
        ' Declared outside the row loop, so it must be cleared after each row (see the reset below
        ' the append) or the badge would leak onto later rows.
        Dim HRRequired As String = ""
        Dim mLoose As String = ""

        Try
            dt = obj.GetMedicineListForDI(PharmCode, Searchval, HideSalaebleItem, mhcode, schcode)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<ul>")
                For Each dr As DataRow In dt.Rows
                    Dim StockAvailabilityTooltip As String = dr("ITC_DESC").ToString
                    Dim itemcode As String = dr("IT_CODE").ToString
                    Dim itemQoh As String = dr.Item("itn_qoh").ToString()
                    Dim GenericName As String = dr.Item("ITC_DESC").ToString
                    Dim Alias_name As String = dr("ITC_ALIAS").ToString
                    mLoose = ""
                    ' Builds the stock label. If itn_qoh is DBNull the label stays empty, even
                    ' when loose is positive. Val turns non-numeric text into 0. Example: itn_qoh
                    ' 10 and loose 3 give "(Stock: 10)  (Loose : 3) ". If both are 0, the red "(No
                    ' Stock)" shows.
                    If Not IsDBNull(dr("itn_qoh")) Then
                        If Val(dr("itn_qoh")) > 0 Or Val(dr("loose")) > 0 Then
                            If Val(dr("itn_qoh")) > 0 Then
                                mLoose = "(Stock: " & HttpUtility.HtmlEncode(itemQoh) & ") "
                            End If
                            If Val(dr("loose")) > 0 Then
                                mLoose = mLoose & " (Loose : " & HttpUtility.HtmlEncode(dr("loose").ToString()) & ") "
                            End If
                        Else
                            mLoose = "<span style='color:red;'>(No Stock)</span> "
                        End If
                    End If
                    Dim mrp As String = dr.Item("ITN_MRP").ToString
                    Dim ISsterious As String = dr.Item("MCC_STOCKABLE").ToString
                    Dim BATCHRQD As String = dr.Item("MCC_BATCHRQD").ToString
                    Dim BREAKABLE As String = dr.Item("ITC_BREAKABLE").ToString
                    Dim BREAKQTY As String = dr.Item("ITN_BREAKQTY").ToString
                    Dim ISLASAct As String = dr.Item("SC_STATUS").ToString
                    Dim taxes As String = dr.Item("TXC_DESC").ToString
                    Dim salper As String = dr.Item("TXN_SALPER").ToString
                    Dim taxcode As String = dr.Item("TX_CODE").ToString
                    Dim Sgstper As String = dr.Item("Itn_Sgstper").ToString
                    Dim Cgstper As String = dr.Item("Itn_Cgstper").ToString
                    Dim cessper As String = dr.Item("txn_cessper").ToString
                    Dim licence As String = ""

                    ' Only a trimmed value of exactly "Y" adds the red HR badge; DBNull or any
                    ' other value leaves it empty.
                    If Not IsDBNull(dr("CMC_DOUBLEVERIFICATION")) Then
                        If dr("CMC_DOUBLEVERIFICATION").ToString.Trim = "Y" Then
                            HRRequired = "&nbsp<span class='Legend LGShadow Priority'  style='float:none;background-color:red;color:white;width:15px;height:5px;font-size:8px;font-weight: bold;padding:1px;'>HR</span>"
                        End If
                    End If
                    ' Chooses the row background: SC_STATUS "Y" with INS_APPROVALREQ "Y" gives
                    ' rgb(193,171,255), SC_STATUS "Y" alone gives rgb(255,193,171), anything else
                    ' gives no colour. Both tests are exact, case-sensitive and untrimmed, so "y"
                    ' or "Y " fall to the next branch.
                    If dr("SC_STATUS").ToString = "Y" Then

                        If dr("INS_APPROVALREQ").ToString = "Y" Then

                            ' The fifteen arguments are positional and must keep the same order as
                            ' InsertMedicineName's parameters on the client. The item code is
                            ' URL-encoded before JsArg, so the client gets the URL-encoded form.
                            ' The name and alias are HTML-encoded before highlighting. mLoose and
                            ' HRRequired are inserted as ready-made markup.
                            licence = "<li style ='background-color :rgb(193,171,255) ;'><a href=""javascript:void(0);"" onclick=""javascript:InsertMedicineName('" & JsArg(StockAvailabilityTooltip) & "','" & JsArg(Server.UrlEncode(itemcode)) & "','" & JsArg(itemQoh) & "','" & JsArg(mrp) & "','" & JsArg(ISsterious) & "','" & JsArg(BATCHRQD) & "','" & JsArg(BREAKABLE) & "','" & JsArg(BREAKQTY) & "','" & JsArg(ISLASAct) & "','" & JsArg(taxes) & "','" & JsArg(salper) & "','" & JsArg(taxcode) & "','" & JsArg(Sgstper) & "','" & JsArg(Cgstper) & "','" & JsArg(cessper) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(GenericName.ToString()), Searchval, "") & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(Alias_name), Searchval, "") & ")</span>" & mLoose + " " & HRRequired & "</a></li>"

                        Else

                            ' Same item markup and argument list as the approval branch; only the
                            ' background colour differs, so a change to the arguments has to be
                            ' made in all three branches.
                            licence = "<li style ='background-color :rgb(255,193,171) ;'><a href=""javascript:void(0);"" onclick=""javascript:InsertMedicineName('" & JsArg(StockAvailabilityTooltip) & "','" & JsArg(Server.UrlEncode(itemcode)) & "','" & JsArg(itemQoh) & "','" & JsArg(mrp) & "','" & JsArg(ISsterious) & "','" & JsArg(BATCHRQD) & "','" & JsArg(BREAKABLE) & "','" & JsArg(BREAKQTY) & "','" & JsArg(ISLASAct) & "','" & JsArg(taxes) & "','" & JsArg(salper) & "','" & JsArg(taxcode) & "','" & JsArg(Sgstper) & "','" & JsArg(Cgstper) & "','" & JsArg(cessper) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(GenericName.ToString()), Searchval, "") & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(Alias_name), Searchval, "") & ")</span>" & mLoose + " " & HRRequired & "</a></li>"

                        End If

                    Else

                        ' Unhighlighted branch for rows whose SC_STATUS is not exactly "Y"; same
                        ' argument order as the other two.
                        licence = "<li><a href=""javascript:void(0);"" onclick=""javascript:InsertMedicineName('" & JsArg(StockAvailabilityTooltip) & "','" & JsArg(Server.UrlEncode(itemcode)) & "','" & JsArg(itemQoh) & "','" & JsArg(mrp) & "','" & JsArg(ISsterious) & "','" & JsArg(BATCHRQD) & "','" & JsArg(BREAKABLE) & "','" & JsArg(BREAKQTY) & "','" & JsArg(ISLASAct) & "','" & JsArg(taxes) & "','" & JsArg(salper) & "','" & JsArg(taxcode) & "','" & JsArg(Sgstper) & "','" & JsArg(Cgstper) & "','" & JsArg(cessper) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(GenericName.ToString()), Searchval, "") & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(Alias_name), Searchval, "") & ")</span>" & mLoose + " " & HRRequired & "</a></li>"

                    End If

                    sb.AppendLine(licence)

                    ' Clears the badge so the next row only gets one if its own
                    ' CMC_DOUBLEVERIFICATION is "Y".
                    HRRequired = ""


                Next
                sb.AppendLine("</ul>")
            Else
                ' An empty result still returns a list, with a single red "No Data Found" entry
                ' the client can show in place of matches.
                sb.AppendLine("<ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sb.AppendLine("</ul>")
            End If
            ' The fragment is written only after every row has been built, so an exception
            ' part-way through writes nothing from this method.
            Response.Write(sb.ToString())
        Catch ex As System.Exception
            ' Failures are logged with the method name, message and raw request URL; the caller
            ' gets an empty response.
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Outlet stock picker: queries GetMedicineListForOutlet with the outlet, the search word, True
    ''' and an empty string. Each item calls InsertMedDetails with the description and the
    ''' URL-encoded item code, and sWord highlights the HTML-encoded description.
    ''' </summary>
    Private Sub ST_GetOutletMedStockList(ByVal sWord As String, ByVal OutletCode As String)
        Dim obj As New Cylaza.Mediware.CAS.Domain.GeneralStoreBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            dt = obj.GetMedicineListForOutlet(OutletCode, sWord, True, "")
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each Dr As DataRow In dt.Rows
                    sb.AppendLine("<li>" + "<a href='javascript:void(0)' onclick=""javascript:InsertMedDetails('" & JsArg(Dr("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(CStr(Dr("IT_CODE")))) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(Dr("ITC_DESC").ToString()), sWord, "") & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            ' Unlike the other failure paths here, the exception message itself is written back as
            ' the response text.
            Response.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a batch table for one medicine at one outlet, from GetBatchDetailsForMedicine with
    ''' an empty third argument and batchDesc as the filter.
    ''' </summary>
    Private Sub ST_GetOutletMedDetails(ByVal MedCode As String, ByVal OutletCode As String, ByVal batchDesc As String)
        Dim obj As New Cylaza.Mediware.CAS.Domain.GeneralStoreBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim I As Integer = 0
        Try
            dt = obj.GetBatchDetailsForMedicine(MedCode, OutletCode, "", batchDesc)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;' id='TblAutocomplte'>")
                sb.AppendLine("<tbody>")
                sb.AppendLine("<tr><td><b>Batch#</b></td><td><b>Exp Date</b></td><td><b>Qty</b></td></tr>")
                For Each row As DataRow In dt.Rows

                    ' The first cell's data attributes carry the trimmed batch number, MRP type
                    ' and purchase rate for client-side pick-up. Two hidden cells carry the
                    ' description and item code, so a chosen row holds everything needed without
                    ' another request.
                    sb.AppendLine("<tr class='trclass' tabindex='" & I & "'><td data-batchcode='" & HttpUtility.HtmlAttributeEncode(row("ITC_BATCHNO").ToString().Trim()) & "' data-batchmrptype='" & HttpUtility.HtmlAttributeEncode(row("ITC_MRPTYPE").ToString()) & "' data-batchprate='" & HttpUtility.HtmlAttributeEncode(row("ITN_PRATE").ToString()) & "' >" & HttpUtility.HtmlEncode(row("ITC_BATCHNO").ToString()) & "</td><td>" & HttpUtility.HtmlEncode(row("ITD_EXPDATE").ToString()) & "</td><td>" & HttpUtility.HtmlEncode(row("ITN_QTY").ToString()) & "</td><td style='display:none;'>" & HttpUtility.HtmlEncode(row("ITC_DESC").ToString()) & "</td><td style='display:none;'>" & HttpUtility.HtmlEncode(row("IT_CODE").ToString()) & "</td></tr>")
                    ' Row tabindex values step by 2, so rows get 0, 2, 4 and so on.
                    I = I + 2
                Next
                sb.AppendLine("</tbody>")
                sb.AppendLine("</table>")
            Else
                ' No rows gives only a red "Batch Not Found" message and no table element.
                sb.Append("<span style='color:red'>Batch Not Found<span>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub

#Region "CSSDProcessMachine"

    ''' <summary>
    ''' Machine picker for CSSD processing: the "C" argument and the filter go to
    ''' GetMachinesWithScheduleTimes. Each item passes code, name, senderName, schedule start and
    ''' end, break start and end, and duration to InsertProcessMachines.
    ''' </summary>
    Private Sub CSSD_GetMachines(ByVal sFilter As String, Optional ByVal senderName As String = "")
        Dim objCSSDBLL As New Cylaza.Mediware.CAS.Domain.CssdBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim data() As String
        Dim mFilterItem As String = ""
        Try

            ' The filter is upper-cased once and the same value is used for both the query and the
            ' word highlighting.
            sFilter = sFilter.ToUpper()
            dt = objCSSDBLL.GetMachinesWithScheduleTimes("C", sFilter)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each Dr As DataRow In dt.Rows
                ' The filter is split on single spaces; empty pieces from repeated spaces are
                ' skipped by the length check below.
                data = sFilter.Split(" ")
                ' The name is HTML-encoded before highlighting, so any < or > from the data is
                ' already an entity. The << and >> replaced afterwards therefore come from the
                ' "<<{0}>>" marker format, and nothing else becomes a span tag.
                mFilterItem = HttpUtility.HtmlEncode(Dr("EQ_NAME").ToString())
                Dim I As Integer
                For I = 0 To data.Count - 1
                    If data(I).Length > 0 Then
                        mFilterItem = GenFunction.HighlightWord(mFilterItem, data(I), "<<{0}>>")
                    End If
                Next
                mFilterItem = mFilterItem.Replace("<<", "<span style='color:red'>")
                mFilterItem = mFilterItem.Replace(">>", "</span>")
                ' The call sits in the href as a javascript: URL, which is why JsArg escapes % for
                ' these arguments.
                sb.AppendLine("<li><a href=""javascript:InsertProcessMachines('" & JsArg(Dr("EQ_CODE").ToString().Trim()) & "','" & JsArg(Dr("EQ_NAME").ToString().Trim()) & "','" & JsArg(senderName) & "','" & JsArg(Dr("SCH_TIME_FROM").ToString().Trim()) & "','" & JsArg(Dr("SCH_TIME_TO").ToString().Trim()) & "','" & JsArg(Dr("SCH_BREAK_FROM").ToString().Trim()) & "','" & JsArg(Dr("SCH_BREAK_TO").ToString().Trim()) & "','" & JsArg(Dr("SCH_DURATION").ToString().Trim()) & "');"">" & mFilterItem & "</a></li>")

            Next


            ' The list tags are only emitted when rows exist, so an empty result writes an empty
            ' string, not a "No Data Found" entry.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Runs on success and failure alike, releasing the table returned by the BLL.
            dt.Dispose()
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' CSSD batch-number picker using the same upper-case, split, highlight and marker steps as the
    ''' machine picker. Each item passes batch number, document number, document type and serial to
    ''' InsertCSSDBatchno. With no filter, an empty string is sent to GetCSSDBatchno.
    ''' </summary>
    Private Sub CSSD_GetBatchnos(Optional ByVal sFilter As String = "")

        Dim objCSSDBLL As New Cylaza.Mediware.CAS.Domain.CssdBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim data() As String
        Dim mFilterItem As String = ""
        Try
            sFilter = sFilter.ToUpper()
            dt = objCSSDBLL.GetCSSDBatchno(sFilter)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each Dr As DataRow In dt.Rows
                data = sFilter.Split(" ")
                mFilterItem = HttpUtility.HtmlEncode(Dr("ITC_BATCHNO").ToString())
                Dim I As Integer
                For I = 0 To data.Count - 1
                    If data(I).Length > 0 Then
                        mFilterItem = GenFunction.HighlightWord(mFilterItem, data(I), "<<{0}>>")
                    End If
                Next
                mFilterItem = mFilterItem.Replace("<<", "<span style='color:red'>")
                mFilterItem = mFilterItem.Replace(">>", "</span>")
                sb.AppendLine("<li><a href=""javascript:InsertCSSDBatchno('" & JsArg(Dr("ITC_BATCHNO").ToString().Trim()) & "','" & JsArg(Dr("ITC_DOCNO").ToString().Trim()) & "','" & JsArg(Dr("ITC_DOCTYPE").ToString().Trim()) & "','" & JsArg(Dr("ITC_SLNO").ToString().Trim()) & "');"">" & mFilterItem & "</a></li>")

            Next

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' CSSD kit picker: rows come from MedProductionBLL.GetNonSteriliazedCSSDKits with the
    ''' upper-cased filter and "N". Each item passes item code, description and senderName to
    ''' InsertCSSDproducts.
    ''' </summary>
    Private Sub CSSD_GetProducts(sFilter As String, Optional ByVal senderName As String = "")
        Dim objCSSDBLL As New Cylaza.Mediware.CAS.Domain.CssdBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim data() As String
        Dim mFilterItem As String = ""
        Dim obj As New Cylaza.Mediware.CAS.Domain.MedProductionBLL
        Try
            sFilter = sFilter.ToUpper()
            dt = obj.GetNonSteriliazedCSSDKits(sFilter, "N")
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each Dr As DataRow In dt.Rows
                data = sFilter.Split(" ")
                mFilterItem = HttpUtility.HtmlEncode(Dr("ITC_DESC").ToString())
                Dim I As Integer
                For I = 0 To data.Count - 1
                    If data(I).Length > 0 Then
                        mFilterItem = GenFunction.HighlightWord(mFilterItem, data(I), "<<{0}>>")
                    End If
                Next
                mFilterItem = mFilterItem.Replace("<<", "<span style='color:red'>")
                mFilterItem = mFilterItem.Replace(">>", "</span>")
                sb.AppendLine("<li><a href=""javascript:InsertCSSDproducts('" + JsArg(Dr("IT_CODE").ToString().Trim()) + "','" + (JsArg(Dr("ITC_DESC").ToString().Trim()) + "','" + JsArg(senderName) + "');"">" & mFilterItem & "</a></li>"))

            Next

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Symptom picker: rows come from SymptomProtocolBLL.GetSymptomDetails with the upper-cased
    ''' filter. spc_desc is shown highlighted, and SPN_code with spc_desc is passed to
    ''' InsertSymptoms.
    ''' </summary>
    Private Sub NS_GetSymptoms(ByVal sFilter As String)
        Dim objCSSDBLL As New Cylaza.Mediware.CAS.Domain.CssdBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim data() As String
        Dim mFilterItem As String = ""
        Dim obj As New Cylaza.Mediware.CAS.Domain.SymptomProtocolBLL
        Try
            sFilter = sFilter.ToUpper()
            dt = obj.GetSymptomDetails(sFilter)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each Dr As DataRow In dt.Rows
                data = sFilter.Split(" ")
                mFilterItem = HttpUtility.HtmlEncode(Dr("spc_desc").ToString())
                Dim I As Integer
                For I = 0 To data.Count - 1
                    If data(I).Length > 0 Then
                        mFilterItem = GenFunction.HighlightWord(mFilterItem, data(I), "<<{0}>>")
                    End If
                Next
                mFilterItem = mFilterItem.Replace("<<", "<span style='color:red'>")
                mFilterItem = mFilterItem.Replace(">>", "</span>")
                sb.AppendLine("<li><a href=""javascript:InsertSymptoms('" + JsArg(Dr("SPN_code").ToString().Trim()) + "','" + (JsArg(Dr("spc_desc").ToString().Trim())) + "');"">" & mFilterItem & "</a></li>")

            Next

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Staff picker for CSSD: rows come from CssdBLL.GetStaff with the upper-cased filter. EMC_Name
    ''' is shown highlighted, and EM_Code, EMC_Name and senderName go to InsertProcessedByDate.
    ''' </summary>
    Private Sub CSSD_Staff(ByVal sFilter As String, Optional ByVal senderName As String = "")
        Dim objCSSDBLL As New Cylaza.Mediware.CAS.Domain.CssdBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim data() As String
        Dim mFilterItem As String = ""
        Try

            sFilter = sFilter.ToUpper()
            dt = objCSSDBLL.GetStaff(sFilter)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each Dr As DataRow In dt.Rows
                data = sFilter.Split(" ")
                mFilterItem = HttpUtility.HtmlEncode(Dr("EMC_Name").ToString())
                Dim I As Integer
                For I = 0 To data.Count - 1
                    If data(I).Length > 0 Then
                        mFilterItem = GenFunction.HighlightWord(mFilterItem, data(I), "<<{0}>>")
                    End If
                Next
                mFilterItem = mFilterItem.Replace("<<", "<span style='color:red'>")
                mFilterItem = mFilterItem.Replace(">>", "</span>")
                sb.AppendLine("<li><a href=""javascript:InsertProcessedByDate('" & JsArg(Dr("EM_Code").ToString().Trim()) & "','" & JsArg(Dr("EMC_Name").ToString().Trim()) & "','" & JsArg(senderName) & "');"">" & mFilterItem & "</a></li>")

            Next


            ' As in the other CSSD pickers, no rows means no list markup at all.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub


End Class
