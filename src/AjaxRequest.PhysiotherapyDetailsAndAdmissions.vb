Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Security.Cryptography
Imports System.Configuration.ConfigurationManager
Imports System.Net.Mail
Imports System.IO
Imports System.Reflection
Imports System.Globalization

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Patient Details"

    ''' <summary>
    ''' Writes the physiotherapy record for PhysioCode: a header of patient id, name, age in years,
    ''' months and days, gender, requesting doctor, and start, end and result dates. A ready script
    ''' then fills the treatment, diagnosis and procedure fields. Header values are HTML-encoded.
    ''' The script block is written even when no record exists, and then it clears the fields.
    ''' </summary>
    Private Sub EMR_PhysioTherapyDet()

        Dim oDB As New ClassDbFunctions()
        Dim oGen As New GenFunction
        Dim objPhysioRes As New Cylaza.Mediware.CAS.Domain.PhysiotherapyBLL
        Dim dtTable As New DataTable
        Dim sbHtml As New System.Text.StringBuilder
        Dim sbNoDataFound As New System.Text.StringBuilder

        Dim sDgnDesc As String = String.Empty
        Dim dPhyResDate As Date
        Dim sPhyTreatment As String
        Dim dPhyStartDate, dPhyEndDate As Date
        Dim sStartDate As String
        Dim sEndDate As String
        Dim dResult As String
        Dim sDiagnosis As String
        Dim sProcedure As String

        Try

            sbHtml.AppendLine("<div style='width:95%'>")

            ''Get the data from database into datatable 
            dtTable = objPhysioRes.Physiotherapy(Request("PhysioCode"))

            If dtTable.Rows.Count > 0 Then

                sbHtml.AppendLine("<div>")
                sbHtml.AppendLine("<table style='width:104%;border:none;padding-left:5px;color:black;background-color:rgb(212, 212, 203);padding: 10px;' id='tblpatient' cellspacing='2' cellpadding='2' >")


                ' Every header value is HTML-encoded before it is placed between the tags.
                sbHtml.AppendLine("<tr><td><table><tr><td>Patient ID:</td><td><b>" & HttpUtility.HtmlEncode(dtTable.Rows(0).Item("Pt_No").ToString) & "</b></td></tr></table></td>")
                ' A null SAC_ALIAS becomes an empty string, so the name then starts with a space.
                sbHtml.AppendLine("<td><table><tr><td>Name:</td><td><b>" & HttpUtility.HtmlEncode(IIf(IsDBNull(dtTable.Rows(0).Item("SAC_ALIAS")), "", dtTable.Rows(0).Item("SAC_ALIAS")).ToString & " " & dtTable.Rows(0).Item("PTC_PTNAME").ToString) & "</b></td></tr></table></td>")
                sbHtml.AppendLine("<td><table><tr><td> Age:</td><td><b>" & HttpUtility.HtmlEncode(dtTable.Rows(0).Item("PTN_YEARAGE").ToString) & "</b></td> <td> Yrs </td>")
                sbHtml.AppendLine("<td><b> " & HttpUtility.HtmlEncode(dtTable.Rows(0).Item("PTN_MONTHAGE").ToString) & "</b></td> <td> Months </td>")
                sbHtml.AppendLine("<td><b> " & HttpUtility.HtmlEncode(dtTable.Rows(0).Item("PTN_DAYAGE").ToString) & "</b></td><td>  Days </td></tr></table></td>")
                sbHtml.AppendLine("<td><table><tr><td>Gender:</td><td><b>" & HttpUtility.HtmlEncode(dtTable.Rows(0).Item("SEX").ToString) & "</b></td></tr></table></td></tr>")

                sbHtml.AppendLine("<tr><td><table><tr><td>Requested Doctor:</td><td><b>" & HttpUtility.HtmlEncode(dtTable.Rows(0).Item("DOC_NAME").ToString) & "</b></td></table></td>")

                ' The start and end dates are cast straight to DateTime. A null value throws, the
                ' catch logs it, and nothing is written, because the single write happens at the
                ' end.
                sStartDate = CType(CType(dtTable.Rows(0).Item("PHY_STARTDATE"), DateTime).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), String)
                oGen.ConvertToDate(sStartDate, dPhyStartDate, "dd/MM/yyyy")
                sEndDate = CType(CType(dtTable.Rows(0).Item("Phy_EndDate"), DateTime).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), String)
                oGen.ConvertToDate(sEndDate, dPhyEndDate, "dd/MM/yyyy")
                dResult = ""

                ' dPhyResDate is set only when a record exists. It is reused later as the date
                ' filter for the procedure lookup, which otherwise receives its default value.
                oGen.ConvertToDate(Request("Resultdate"), dPhyResDate, "dd/MM/yyyy")
                sbHtml.AppendLine("<td><table><tr><td>Start Date:</td><td><b>" & dPhyStartDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</b></td></tr></table></td>")
                sbHtml.AppendLine("<td><table><tr><td> End Date:</td><td><b>" & dPhyEndDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</b></td></tr></table></td>")
                sbHtml.AppendLine("<td><table><tr><td> Result Entry Date:</td><td><b>" & dPhyResDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</b></td></tr></table></td>")
                sbHtml.AppendLine("</tr></table>")
                sbHtml.AppendLine("<div>")
                sbHtml.AppendLine("</div>")

            End If
            sbHtml.AppendLine("<br />")

            sbHtml.AppendLine("<script type='text/javascript'>  $(document).ready(function () { ")

            If dtTable.Rows.Count > 0 Then
                sPhyTreatment = IIf(Not IsDBNull(dtTable.Rows(0).Item("TREATMENT")), dtTable.Rows(0).Item("TREATMENT").ToString, "")
            Else
                sPhyTreatment = ""
            End If
            ' CR LF pairs become LF. The text is HTML-encoded because .html inserts it as markup,
            ' so "Ice & rest" displays as text instead of being read as an entity. ScriptLiteral
            ' then turns LF into \n for the literal.
            sPhyTreatment = ScriptLiteral(HttpUtility.HtmlEncode(sPhyTreatment.Replace(vbCrLf, vbLf)))
            sbHtml.AppendLine(" $('#txtTreatment').html('" & sPhyTreatment & "');")

            If dtTable.Rows.Count = 0 Then
                sbHtml.AppendLine(" $('#txtTreatment').html('');")
            End If

            ''Get the data for Physiotherapy Diagnosis from database into datatable 
            dtTable = objPhysioRes.GetPhysioTherapyDiagnosis(Request("PhysioCode"))

            If dtTable IsNot Nothing AndAlso dtTable.Rows.Count > 0 Then

                sDiagnosis = ""

                ' Diagnoses are joined as "DESC(REMARKS)," with commas and no character filtering.
                ' This differs from the newline-separated, regex-filtered form built by
                ' LoadPhysioresultofPatient.
                For Each row As DataRow In dtTable.Rows
                    If Not IsDBNull(row("DIAG_DESC")) Then
                        sDiagnosis = sDiagnosis & row("DIAG_DESC").ToString
                    End If
                    If Not IsDBNull(row("PDC_REMARKS")) Then
                        sDiagnosis = sDiagnosis & "(" & row("PDC_REMARKS") & ")"
                    End If
                    sDiagnosis = sDiagnosis & ","
                Next

                sbHtml.AppendLine(" $('#txtDiagnosis').text('');")

                ' No HTML encoding is needed here, because .text inserts the value as plain text.
                ' Only the JavaScript literal needs escaping.
                sDiagnosis = ScriptLiteral(sDiagnosis)
                sbHtml.AppendLine(" $('#txtDiagnosis').text('" & sDiagnosis & "');")

            Else

                sbHtml.AppendLine(" $('#txtDiagnosis').text('');")

            End If

            ''Get the data for Physiotherapy Procedure from database into datatable 
            dtTable = objPhysioRes.GetPhysioTherapyProcedures(Request("PhysioCode"), dPhyResDate, Request("SessionNo"), "", Request("Pt_No"), Request("OPIP"))

            If dtTable IsNot Nothing AndAlso dtTable.Rows.Count > 0 Then

                sProcedure = ""

                ' Each procedure adds its description, any remark in parentheses, and a trailing
                ' comma. A comma inside a description or remark also becomes a split point on the
                ' client.
                For Each row As DataRow In dtTable.Rows
                    If Not IsDBNull(row("PDC_DESC")) Then
                        sProcedure = sProcedure & row("PDC_DESC").ToString
                    End If
                    If Not IsDBNull(row("PHY_REMARKS")) Then
                        sProcedure = sProcedure & "(" & row("PHY_REMARKS") & ")"
                    End If
                    sProcedure = sProcedure & ","
                Next
                ' HtmlEncode adds no commas of its own, so after HTML and JavaScript encoding the
                ' client's comma split still breaks only where commas were in the text.
                sProcedure = ScriptLiteral(HttpUtility.HtmlEncode(sProcedure))
                sbHtml.AppendLine(" $('#txtProcedures').html('" & sProcedure & "');")

                sbHtml.AppendLine("$('#txtProcedures').html( $('#txtProcedures').html().split(',').join('\n'));")

            Else

                sbHtml.AppendLine(" $('#txtProcedures').html('');")

            End If


            sbHtml.AppendLine(" $('#titlephysio').html('Result & Advice Entry');")

            sbHtml.AppendLine(" $('#RptrPhysioResultEntry').show();")
            sbHtml.AppendLine(" });</script>")
            Response.Write(sbHtml.ToString())
        Catch ex As Exception
            oGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Lists the admissions for IP_NO as list items. Each item carries data attributes for the
    ''' visit date (dd/MM/yyyy), OPN_KEY, DO_CODE, PT_NO and VSC_SLNO. It shows the visit date, a
    ''' hidden admit date, the doctor and the hospital or clinic.
    ''' </summary>
    Private Sub EMR_IPAdmissionList(ByVal IP_NO As String)

        Dim IPBO As New Cylaza.Mediware.CAS.Domain.IPConsultBLL
        Dim IPB As New Cylaza.Mediware.CAS.Domain.InPatientBLL
        Dim GenFun As New GenFunction
        Dim dtTable As New DataTable
        Dim sbNoDataFound As New StringBuilder
        Dim iLoop As Integer
        Dim sDate As String = ""
        Dim admDt As String = ""
        Dim sData As String = ""

        Try
            dtTable = IPBO.EMR_IPAdmitList(IP_NO, "", "", 0)

            ' With no admissions, a single "No data Found" item is written and the method returns
            ' early.
            If dtTable.Rows.Count = 0 Then

                sbNoDataFound.AppendLine("<ul style='padding: 0px;margin-top: 0px;margin-bottom: 0px;'>")
                sbNoDataFound.AppendLine(" <li>No data Found")
                sbNoDataFound.AppendLine("</li>")
                sbNoDataFound.AppendLine("</ul>")
                Response.Write(sbNoDataFound.ToString())
                Return
            End If
            sbNoDataFound.AppendLine("<ul style='padding: 0px;margin-top: 0px;margin-bottom: 0px;'>")

            For iLoop = 0 To dtTable.Rows.Count - 1
                sDate = ""
                ' Each data attribute is HTML-attribute-encoded and wrapped in double quotes. Null
                ' columns become empty values.
                sDate += " data-visitdate=""" & HttpUtility.HtmlAttributeEncode(IIf(IsDBNull(dtTable.Rows(iLoop).Item("VSD_DATE")), "", GenFun.GetDateString(dtTable.Rows(iLoop).Item("VSD_DATE"), "dd/MM/yyyy")).ToString) & """"
                sDate += " data-opnkey=""" & HttpUtility.HtmlAttributeEncode(IIf(IsDBNull(dtTable.Rows(iLoop).Item("OPN_KEY")), "", dtTable.Rows(iLoop).Item("OPN_KEY")).ToString) & """"
                sDate += " data-docode=""" & HttpUtility.HtmlAttributeEncode(IIf(IsDBNull(dtTable.Rows(iLoop).Item("DO_CODE")), "", dtTable.Rows(iLoop).Item("DO_CODE")).ToString) & """"
                sDate += " data-ptno=""" & HttpUtility.HtmlAttributeEncode(IIf(IsDBNull(dtTable.Rows(iLoop).Item("PT_NO")), "", dtTable.Rows(iLoop).Item("PT_NO")).ToString) & """"
                sDate += " data-ipno=""" & HttpUtility.HtmlAttributeEncode(IIf(IsDBNull(dtTable.Rows(iLoop).Item("VSC_SLNO")), "", dtTable.Rows(iLoop).Item("VSC_SLNO")).ToString) & """"

                ' Only the first admission row gets the MenuActive class.
                If iLoop = 0 Then
                    sbNoDataFound.AppendLine(" <li class='MenuActive' " & sDate & ">")
                Else
                    sbNoDataFound.AppendLine(" <li " & sDate & ">")
                End If

                If Not IsDBNull(dtTable.Rows(iLoop).Item("VSD_DATE")) Then
                    sData = GenFun.GetDateString(dtTable.Rows(iLoop).Item("VSD_DATE"), "dd MMM yyyy")
                Else
                    sData = ""
                End If

                If Not IsDBNull(dtTable.Rows(iLoop).Item("AdmitDate")) Then
                    admDt = GenFun.GetDateString(dtTable.Rows(iLoop).Item("AdmitDate"), "dd MMM yyyy")
                Else
                    admDt = ""
                End If

                ' The visit date and admit date are both written in dd MMM yyyy format. The
                ' admit-date span starts hidden with display:none.
                sbNoDataFound.AppendLine("<span class='DClass' style='width: 100px; display: inline-block;'>" + sData + "</span><span class='AdmClass' style='width: 100px; display: none;'>" + admDt + "</span> ")
                ' The doctor code appears twice in each item: in data-docode and in the hidden
                ' input.
                sbNoDataFound.AppendLine("<span class='DDClass' style='width: 40%; display: inline-block;'>Dr. " & HttpUtility.HtmlEncode(IIf(IsDBNull(dtTable.Rows(iLoop).Item("DOC_NAME")), "", dtTable.Rows(iLoop).Item("DOC_NAME")).ToString) & "</span> " & "<input type='hidden' id='hdnIPVisitDoCode' value='" & HttpUtility.HtmlAttributeEncode(dtTable.Rows(iLoop).Item("DO_CODE").ToString) & "'/>")

                ' Without an MHC_DESC, an empty MHClass span is written instead of the label, so
                ' every item keeps the same span structure.
                If Not IsDBNull(dtTable.Rows(iLoop).Item("MHC_DESC")) Then
                    sbNoDataFound.AppendLine("<span>Hospital/Clinic :</span><span class='MHClass'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(dtTable.Rows(iLoop).Item("MHC_DESC")), "", dtTable.Rows(iLoop).Item("MHC_DESC")).ToString) & "</span> ")
                Else
                    sbNoDataFound.AppendLine("<span class='MHClass'></span>")
                End If
                sbNoDataFound.AppendLine("</li>")
            Next
            sbNoDataFound.AppendLine("</ul>")

            Response.Write(sbNoDataFound.ToString())
        Catch ex As Exception
            ' On failure a fixed message is written in place of the list. Nothing is logged.
            Response.Write("Failed to laod EMR_IPVisitList.")

        End Try

    End Sub
    ''' <summary>
    ''' Lists immunization remarks for ImmnSlno that match sWord. Each link calls InsertWord with
    ''' the remark, the target control id, the caret position CurPos and the length of sWord. CurPos
    ''' is written as a bare number, since it is an Integer.
    ''' </summary>
    Private Sub EMR_GetImmnRemarks(ByVal ImmnSlno As String, ByVal sWord As String, ByVal sControlId As String, ByVal CurPos As Integer)

        Dim ImmunBO As New Cylaza.Mediware.CAS.Domain.ImmunizationBLL
        Dim dtTable As New DataTable
        Dim sbNoDataFound As New StringBuilder
        Try
            dtTable = ImmunBO.GetImmnRemarks(ImmnSlno, sWord)
            If dtTable.Rows.Count > 0 Then
                sbNoDataFound.AppendLine("<Ul>")
            End If
            For Each drIter As DataRow In dtTable.Rows
                Dim sRemark As String = drIter("imm_remarks").ToString
                ' The remark and control id are made into JavaScript literals, then
                ' attribute-encoded for the double-quoted href. Highlighting compares the
                ' HTML-encoded remark with the HTML-encoded word, so "a&b" is matched as "a&amp;b"
                ' on both sides.
                sbNoDataFound.AppendLine("<li><a href=""javascript:InsertWord('" & HttpUtility.HtmlAttributeEncode(ScriptLiteral(sRemark)) & "','" & HttpUtility.HtmlAttributeEncode(ScriptLiteral(sControlId)) & "'," & CurPos & "," & sWord.Length & ");"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(sRemark), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If dtTable.Rows.Count > 0 Then
                sbNoDataFound.AppendLine("</Ul>")
            End If
            Response.Write(sbNoDataFound.ToString())
        Catch ex As Exception
            Dim oGen As New GenFunction
            oGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    Private Shared Function ScriptLiteral(ByVal value As String) As String
        If value Is Nothing Then
            Return String.Empty
        End If
        Return HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025")
    End Function


#End Region

End Class
