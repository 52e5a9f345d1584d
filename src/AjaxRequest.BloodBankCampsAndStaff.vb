Imports System
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.BasePartialCachingAttribute
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.XPath
Imports System.Web.UI.WebControls.WebControl
Imports HashPassword.PwdHash
Imports System.Web.Script.Services
Imports System.Collections.Generic
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Looks up anaesthesia types matching SearchVal and writes them to the response as an HTML
    ''' list. Each item calls InsertAnaesthesiaType on the client with the description, code, Txid
    ''' and anaesthetist-required flag, in that order. Txid is passed through unchanged and serves
    ''' only as that third argument. SearchVal is sent to GetAnaesType and also used for
    ''' highlighting; what an empty value returns is up to GetAnaesType.
    ''' </summary>
    Private Sub NS_GetAnaesType(ByVal Txid As String, Optional ByVal SearchVal As String = "")
        Dim objTable As New DataTable
        Dim objTheaterBLL As IPSurgeryRequestBLL
        Dim htmlstr As New StringBuilder
        Dim drRow As DataRow
        ' A new business object is made on each call, so no state carries over from one lookup to
        ' the next.
        objTheaterBLL = New IPSurgeryRequestBLL
        Try
            objTable = objTheaterBLL.GetAnaesType(SearchVal)
            ' Unlike the blood bank handlers below, an empty result here still writes a list. It
            ' holds a single red No Data Found item with no click handler, so the client always
            ' has something to show.
            If objTable.Rows.Count > 0 Then
                htmlstr.AppendLine("<Ul>")
                For Each drRow In objTable.Rows
                    ' Text is encoded before it reaches HighlightWord, and the result is written
                    ' as it is.
                    htmlstr.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertAnaesthesiaType('" & JsArg(drRow("ANC_DESC")) & "','" & JsArg(drRow("AN_CODE")) & "','" & JsArg(Txid) & "','" & JsArg(drRow("ANC_ANESTHETIST_REQD")) & "');"">" & GenFunction.HighlightWord(HtmlText(drRow("ANC_DESC")), SearchVal) & "</a></li>")

                Next
                htmlstr.AppendLine("</Ul>")
            Else
                htmlstr.AppendLine("<Ul>")
                htmlstr.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                htmlstr.AppendLine("</Ul>")
            End If

            ' Output is written only after the whole list is built. If the query or building
            ' fails, the response is empty and the error goes to the log file.
            Response.Write(htmlstr.ToString())
        Catch myException As Exception
            ' The GenFunction instance is made only on failure, because this method needs it for
            ' nothing but logging.
            Dim gen As New GenFunction
            ' The raw URL is logged so the failing request and its search term can be traced.
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the patient's diagnoses as a six-column HTML table. For an inpatient, it then writes
    ''' a read-only box with the diagnosis recorded at admission. PtNo selects the patient in every
    ''' query. IpNo is passed only to the admission lookup, but whether it is present also picks
    ''' inpatient or outpatient data. The method returns nothing and reports failures only through
    ''' the log.
    ''' </summary>
    Private Sub NS_GetDiagnosisList(ByVal PtNo As String, ByVal IpNo As String)

        ' objGen is declared outside the Try so the catch can log with it. The loop also uses it
        ' to format each row's date.
        Dim objGen As New GenFunction
        Try
            Dim list As New DataTable
            Dim inpatientBLL As New InPatientBLL
            Dim htmlstr As New StringBuilder
            Dim count As Integer = 0

            Dim obj As Object

            ' Both branches below replace this placeholder before obj is read, so the empty Object
            ' itself is never shown.
            obj = New Object


            ' A patient number and an admission number together select the inpatient list. With no
            ' admission number, the outpatient list for the patient number is used. Len returns 0
            ' for Nothing, so missing values follow the outpatient path.
            If Len(PtNo) > 0 And Len(IpNo) > 0 Then
                list = inpatientBLL.GetNSDiagnosisList(PtNo)
            Else
                list = inpatientBLL.GetNSOPDiagnosisList(PtNo)
            End If


            ' The diagnosis at admission is only looked up for an inpatient. Outpatients get
            ' Nothing, so no admission block is written.
            If Len(PtNo) > 0 And Len(IpNo) > 0 Then

                ' The admission diagnosis comes back as a plain Object. Later code uses only its
                ' trimmed ToString text, after a Nothing check.
                obj = New TheaterBLL().GetDiagnosisatAdmittime(PtNo, IpNo)

            Else
                obj = Nothing
            End If


            ' Each data row below writes exactly six cells in the header's order: serial number,
            ' doctor, diagnosis, ICD code, status, date.
            htmlstr.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tbldiagnosisList'>  ")
            htmlstr.AppendLine("    <thead>")
            htmlstr.AppendLine("      <tr> ")
            htmlstr.AppendLine("        <th><b>SI#</b></th>  ")
            htmlstr.AppendLine("        <th><b>Doctor</b></th>")
            htmlstr.AppendLine("        <th><b>Diagnosis</b></th>")
            htmlstr.AppendLine("        <th><b>ICD Code</b></th>")
            htmlstr.AppendLine("        <th><b>Status</b></th>")
            htmlstr.AppendLine("        <th><b>Date</b></th>  ")
            htmlstr.AppendLine("      </tr>                ")
            htmlstr.AppendLine("     </thead>              ")

            htmlstr.AppendLine("     <tbody>")

            ' Select with no filter returns every row of the table, so all diagnoses are listed
            ' with no paging.
            For Each dr As DataRow In list.Select()

                ' count serves as both the SI# shown in each row and the test for an empty table
                ' below.
                count = count + 1
                htmlstr.AppendLine("<tr>")
                htmlstr.AppendLine("<td>" & count & "</td>")
                ' Each text column is passed through HtmlText before it is placed inside the cell.
                htmlstr.AppendLine("<td style='white-space:normal'>" & HtmlText(dr("DOCNAME")) & "</td>")
                htmlstr.AppendLine("<td style='white-space:normal'>" & HtmlText(dr("DIAGNOSIS")) & "</td>")
                htmlstr.AppendLine("<td style='white-space:normal'>" & HtmlText(dr("ICD_CODE")) & "</td>")



                ' DBNull has to be tested before the comparison with 1, because a late-bound
                ' DBNull = 1 throws and the whole table would be lost to the catch. Any non-null
                ' value other than 1 is shown as Secondary.
                If IsDBNull(dr("STATUS")) Then
                    ' A row with no status still gets an empty cell, so its later cells stay under
                    ' the right headers.
                    htmlstr.AppendLine("<td></td>")
                ElseIf dr("STATUS") = 1 Then
                    htmlstr.AppendLine("<td style='white-space:normal'>Primary</td>")
                Else
                    htmlstr.AppendLine("<td style='white-space:normal'>Secondary</td>")
                End If
                ' The date is written as two-digit day, two-digit month and four-digit year,
                ' separated by slashes.
                htmlstr.AppendLine("<td style='white-space:normal'>" + objGen.GetDateString(dr("VSD_DATE"), "dd/MM/yyyy") + "</td>")

                htmlstr.AppendLine("</tr>")
            Next

            ' count is still 0 only when the loop ran no rows, so this single placeholder row
            ' replaces an empty body.
            If count = 0 Then
                htmlstr.AppendLine("<tr style='cursor:default'>")
                ' colspan 6 has to match the six header columns above.
                htmlstr.AppendLine("<td colspan='6' style='text-align:left'>No Data Found !</td>")
                htmlstr.AppendLine("</tr>")
            End If

            ' The table is closed before the admission block is added, so that block renders below
            ' the table rather than inside it.
            htmlstr.AppendLine("        </tbody></table>")
            ' The empty branch keeps obj.ToString from running on Nothing. A blank or
            ' whitespace-only admission diagnosis also shows nothing.
            If IsNothing(obj) Then
            ElseIf Len(Trim(obj.ToString())) > 0 Then
                htmlstr.AppendLine("<div style='margin-top: 0%;'>")
                htmlstr.AppendLine("<label style='float: left;    margin-top: 20px;    font-size: 13px;'>")
                htmlstr.AppendLine("Diagnosis marked at the time of admission : ")
                htmlstr.AppendLine("</label>")

                htmlstr.AppendLine("<br /><br /><br /><span>")
                ' Disabled form controls are not submitted, so this box is display only. StrConv
                ' with vbProperCase capitalises the first letter of each word and lowers the rest,
                ' so "acute FEVER" becomes "Acute Fever" before HtmlText encodes it.
                htmlstr.AppendLine("<textarea disabled='disabled' name='txtCrossMatchEntryRemarks' id='txtCrossMatchEntryRemarks' rows='3' cols='20' " + _
                                               "placeholder='Cross Match Remarks' autocomplete='Off' " + _
                                               "style='width: 30%; margin-left: -1px; text-align: left; padding-right: 2px; margin-top: -6px;color:#000;' maxlength='500'>" + _
                                               HtmlText(StrConv(Trim(obj.ToString()), vbProperCase)) + _
                                               "</textarea>")
                htmlstr.AppendLine("</span>")
                htmlstr.AppendLine("</div>")
            End If
            ' The table and the admission block go out in one write, so a failure at any step
            ' leaves the response empty.
            Response.Write(htmlstr.ToString)

        Catch myException As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


#Region "BLOOD BANK"

    ''' <summary>
    ''' Looks up blood donation camps matching sWord and writes them as a list whose entries call
    ''' InsertCamps with the camp id and name. The other handlers in this region follow the same
    ''' steps. Each queries with the search word, opens a list only when rows exist, highlights the
    ''' word in the encoded label, writes once and logs any exception.
    ''' </summary>
    Private Sub BBank_GetCamps(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objBL As New BloodBankBLL
        Dim dt As New DataTable
        Dim htmlstr As New StringBuilder
        Dim dr As DataRow

        Try

            ' Camps are filtered by the HoCode stored in the session. Trim turns a missing session
            ' value into an empty string.
            dt = objBL.GetCamps(sWord, Trim(Session("HoCode")))
            ' An empty result writes nothing at all, not a No Data Found item, so the caller
            ' receives an empty response.
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each dr In dt.Rows
                ' The call sits directly in a javascript: href, which is why JsArg escapes % as
                ' well as quotes.
                htmlstr.AppendLine("<li><a href=""javascript:InsertCamps('" & JsArg(dr("CAMPN_ID")) & "','" & JsArg(dr("Camp")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("Camp")), sWord) & "</a></li>")

            Next
            ' This tag uses the same row-count test as the opening tag, so the two tags are
            ' written together or not at all.
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")

            Response.Write(htmlstr.ToString())

        Catch myException As Exception
            ' GetCurrentMethod().Name resolves to this handler's own name, so the log entry
            ' identifies it without a hard-coded string.
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up donors matching sWord for the session's HoCode, optionally narrowed by Dtype. Each
    ''' entry passes code, name and donor type to InsertDonors, in that order.
    ''' </summary>
    Private Sub Bbank_Donors(ByVal sWord As String, Optional ByVal Dtype As String = "")
        Dim objGen As New GenFunction
        Dim objBL As New BloodBankBLL
        Dim dt As New DataTable
        Dim htmlstr As New StringBuilder
        Dim dr As DataRow

        Try

            ' Dtype defaults to an empty string when the caller gives no donor type.
            dt = objBL.GetDonors(sWord, Dtype, Trim(Session("HoCode")))
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each dr In dt.Rows
                ' The donor type comes from the row, not from Dtype, so it is filled even when the
                ' caller gives no type.
                htmlstr.AppendLine("<li><a href=""javascript:InsertDonors('" & JsArg(dr("dnc_code")) & "','" & JsArg(dr("dnc_name")) & "','" & JsArg(dr("DNC_DONORTYPE")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("dnc_name")), sWord) & "</a></li>")

            Next
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")

            Response.Write(htmlstr.ToString())

        Catch myException As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up lab technicians for the search word. A blood bank setting read for the session's
    ''' HoCode decides whether the list is limited to marked technicians. Entries call
    ''' InsertlabTechs with code and description.
    ''' </summary>
    Private Sub Bbank_LabTechs(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objBL As New BloodBankBLL
        Dim dt As New DataTable
        Dim htmlstr As New StringBuilder
        Dim dr As DataRow
        Try
            ' The settings are read again on every request, so a change to the setting applies
            ' from the next lookup.
            Dim bbMrep As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
            Dim bloodBankparamS As New BloodBankParamSetingDTO
            ' Only an exact "Y" limits the list to marked technicians. Any other value, including
            ' "y" or blank, uses the full list.
            Dim strShowMarkedTech As String = bbMrep.GetBloodBankParaMeterSettings(Trim(Session("HoCode"))).ShowOnluMarkedTechi
            ' Both queries return the same columns, LT_CODE and LTC_DESC, so one loop renders
            ' either result.
            If strShowMarkedTech = "Y" Then
                dt = objBL.GetBBMarkedLabTechnicians(sWord)
            Else
                dt = objBL.GetLabTechnicians(sWord)
            End If
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each dr In dt.Rows
                htmlstr.AppendLine("<li><a href=""javascript:InsertlabTechs('" & JsArg(dr("LT_CODE")) & "','" & JsArg(dr("LTC_DESC")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("LTC_DESC")), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            Response.Write(htmlstr.ToString())
        Catch myException As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up doctors matching sWord. Unlike the camp, donor and technician lookups, this query
    ''' gets no session HoCode, so the list does not vary by session. Entries call InsertDoctor with
    ''' code and name.
    ''' </summary>
    Private Sub Bbank_GetDoctors(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objBL As New BloodBankBLL
        Dim dt As New DataTable
        Dim htmlstr As New StringBuilder
        Dim dr As DataRow

        Try

            dt = objBL.GetDoctors(sWord)
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each dr In dt.Rows
                htmlstr.AppendLine("<li><a href=""javascript:InsertDoctor('" & JsArg(dr("DO_CODE")) & "','" & JsArg(dr("DOC_NAME")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("DOC_NAME")), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            Response.Write(htmlstr.ToString())

        Catch myException As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up items by code and description for the search word. Entries call InsertName with
    ''' IT_CODE and ITC_DESC.
    ''' </summary>
    Private Sub Bbank_RName(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objBL As New BloodBankBLL
        Dim dt As New DataTable
        Dim htmlstr As New StringBuilder
        Dim dr As DataRow

        Try

            ' Bbank_DrugName runs this same query, so a change here changes both lists.
            dt = objBL.Bbank_RName(sWord)
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each dr In dt.Rows
                htmlstr.AppendLine("<li><a href=""javascript:InsertName('" & JsArg(dr("IT_CODE")) & "','" & JsArg(dr("ITC_DESC")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("ITC_DESC")), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            Response.Write(htmlstr.ToString())

        Catch myException As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


    ''' <summary>
    ''' Renders the same item lookup as Bbank_RName, but entries call InsertDrugname, so the client
    ''' fills its drug field instead.
    ''' </summary>
    Private Sub Bbank_DrugName(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objBL As New BloodBankBLL
        Dim dt As New DataTable
        Dim htmlstr As New StringBuilder
        Dim dr As DataRow

        Try

            ' This uses the same lookup as Bbank_RName. Only the client callback, InsertDrugname,
            ' differs.
            dt = objBL.Bbank_RName(sWord)
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each dr In dt.Rows
                htmlstr.AppendLine("<li><a href=""javascript:InsertDrugname('" & JsArg(dr("IT_CODE")) & "','" & JsArg(dr("ITC_DESC")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("ITC_DESC")), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            Response.Write(htmlstr.ToString())

        Catch myException As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up nurses matching sWord. Each entry passes NR_SLNO as the code and NR_NAME as the
    ''' name to InsertNursename.
    ''' </summary>
    Private Sub Bbank_Nurse(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objBL As New BloodBankBLL
        Dim dt As New DataTable
        Dim htmlstr As New StringBuilder
        Dim dr As DataRow

        Try

            dt = objBL.Bbank_Nurse(sWord)
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each dr In dt.Rows
                htmlstr.AppendLine("<li><a href=""javascript:InsertNursename('" & JsArg(dr("NR_SLNO")) & "','" & JsArg(dr("NR_NAME")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("NR_NAME")), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            Response.Write(htmlstr.ToString())

        Catch myException As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up nurses through Bbank_NurseList instead of Bbank_Nurse. Both handlers call the same
    ''' client function with the same argument layout, so the client cannot tell which source an
    ''' entry came from.
    ''' </summary>
    Private Sub Bbank_NurseList(ByVal sWord As String)
        Dim objGen As New GenFunction
        Dim objBL As New BloodBankBLL
        Dim dt As New DataTable
        Dim htmlstr As New StringBuilder
        Dim dr As DataRow

        Try

            ' Rows are rendered with the same InsertNursename callback as Bbank_Nurse. Only the
            ' data source differs.
            dt = objBL.Bbank_NurseList(sWord)
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("<Ul>")
            For Each dr In dt.Rows
                htmlstr.AppendLine("<li><a href=""javascript:InsertNursename('" & JsArg(dr("NR_SLNO")) & "','" & JsArg(dr("NR_NAME")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("NR_NAME")), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlstr.AppendLine("</Ul>")
            ' An empty result writes nothing, as in the other handlers of this region. Only
            ' NS_GetAnaesType in this file writes a No Data Found list item.
            Response.Write(htmlstr.ToString())

        Catch myException As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + myException.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, myException)
        End Try
    End Sub

#End Region
End Class
