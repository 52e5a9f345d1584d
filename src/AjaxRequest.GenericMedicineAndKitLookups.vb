Imports Cylaza.Sysatro.CAS
Imports Cylaza.Sysatro.CAS.Core
Imports System.Data
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Reflection
Imports System.Text

Partial Class AjaxRequest

    Inherits System.Web.UI.Page

#Region "CSSD"

    ''' <summary>
    ''' Writes a list of kit batches for one outlet, keeping only rows with positive quantity. Word
    ''' does two jobs: it is passed to GetKitforOutlets, and it picks the text to highlight in each
    ''' link.
    ''' </summary>
    Private Sub CSSD_GetKitforOutlets(ByVal Outlet As String, Optional ByVal Word As String = "")
        Dim dt As New DataTable
        Dim strHtml As StringBuilder = New StringBuilder()
        strHtml.Append("")
        Try
            Dim obj As New CssdBLL
            dt = obj.GetKitforOutlets(Outlet, Session("HoCode").ToString(), Word)
            ' The row count is checked before copying because CopyToDataTable throws on an empty
            ' row array. When no rows are left, dt is set to Nothing, and the check below then
            ' writes the No Data Found item.
            If dt.Select("ITN_QTY > 0").Count > 0 Then
                dt = dt.Select("ITN_QTY > 0").CopyToDataTable()
            Else
                dt = Nothing
            End If
            strHtml.AppendLine("<Ul>")
            If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                For Each drv As DataRow In dt.Rows
                    ' InsertKitDetails gets nine arguments in this order: item code, description,
                    ' batch, quantity, doc number, doc date, doc type, serial and outlet. Changing
                    ' the order changes what each argument receives. The link text for description
                    ' Gauze Kit, batch B1 and quantity 3 is Gauze Kit(Batch : B1[3]) before
                    ' highlighting.
                    strHtml.AppendLine("<li><a href=""javascript:void(0);"" onclick=""javascript:InsertKitDetails('" & drv("IT_CODE").ToString & "','" & JsArg(drv("ITC_DESC")) & "','" & JsArg(drv("ITC_BATCHNO")) & "','" & drv("ITN_QTY") & "','" & drv("ITC_DOCNO") & "','" & drv("ITD_DOCDT") & "','" & drv("ITC_DOCTYPE") & "','" & drv("ITC_SLNO") & "','" & drv("OU_CODE") & "');"">" & GenFunction.HighlightWord(drv("ITC_DESC").ToString & "(Batch : " & drv("ITC_BATCHNO") & "[" & drv("ITN_QTY") & "])", Word, "") & "</a></li>")
                Next
            Else
                strHtml.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
            End If
            strHtml.AppendLine("</Ul>")
            Response.Write(strHtml.ToString())

        Catch ex As Exception
            ' The write happens only at the end of the Try, so any failure leaves the client with
            ' no list and only a log entry.
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub


#End Region

    ''' <summary>
    ''' Builds dialysis menu items from the user's menu data and groups them by MenuGroupId. Each
    ''' item's URL carries the patient context taken from the request. Only PatType OP or IP chooses
    ''' a unique id for the filter. The result is True once the HTML is written and False after a
    ''' logged failure.
    ''' </summary>
    Private Function LoadDialysisMenu() As Boolean
        Dim objMenuBll As New MenuBLL, dt As New DataTable
        Dim blnRes As Boolean
        Dim PrevMenu As Integer
        Dim sb As StringBuilder = New StringBuilder
        Dim strUrl As String = ""
        Dim UNIQUEID As String = ""
        Try
            If Request("PatType") = "OP" Then
                UNIQUEID = "DIALYSISOP"
            ElseIf Request("PatType") = "IP" Then
                UNIQUEID = "DIALYSISIP"
            End If

            dt = objMenuBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "NS", "E", "")
            Dim Userdata() As DataRow = dt.Select("CMENU_UNIQUEID='" & UNIQUEID & "'", "")
            For Each drv As DataRow In Userdata
                ' A group div opens whenever MenuGroupId changes. The previous group is closed
                ' only when PrevMenu > 0, because PrevMenu starts at 0. Rows of one group must be
                ' adjacent: groups 5, 5, 7 give two divs, but 5, 7, 5 give three.
                If PrevMenu <> drv("MenuGroupId") Then

                    If PrevMenu > 0 Then
                        sb.AppendLine("</article>")
                        sb.AppendLine("</div>")
                    End If
                    sb.AppendLine("<div id='divMenu1' class='divMenuGroup'>")
                    sb.AppendLine("<article class='ac-medium'>")
                End If

                strUrl = drv("MenuUrl")
                ' A URL that already has a query gets Pt_No with &, and one without gets it with
                ' ?. For example, Dialysis.aspx with pt_no 123 becomes Dialysis.aspx?Pt_No=123 and
                ' then gains &DoCode=... and the rest.
                If strUrl.IndexOf("?") > -1 Then
                    ' IndexOf > 0 means exturl appears after the first character. Only those URLs
                    ' get their @ placeholders replaced, and the same test below adds the ExtUrl
                    ' class.
                    If strUrl.ToLower.IndexOf("exturl") > 0 Then
                        strUrl = strUrl.Replace("@AdmitDate", Request("AdmitDate"))
                        strUrl = strUrl.Replace("@pt_no", Request("pt_no"))
                        strUrl = strUrl.Replace("@DoCode", Request("DoCode"))
                        strUrl = strUrl.Replace("@IpNo", Request("IpNo"))
                        strUrl = strUrl.Replace("@usercode", Session("UserCode"))
                    End If
                    strUrl = strUrl & "&Pt_No=" & Request("pt_no")
                Else
                    strUrl = strUrl & "?Pt_No=" & Request("pt_no")
                End If
                strUrl = strUrl & "&DoCode=" & Request("DoCode")
                ' OP adds the visit date and number. Any other PatType, including a missing one,
                ' gets the admit date and IP number instead.
                If Request("PatType") = "OP" Then
                    strUrl = strUrl & "&VisitDate=" & Request("VisitDate")
                    strUrl = strUrl & "&VisitNo=" & Request("VisitNo")
                    strUrl = strUrl & "&OPIP=" & Request("PatType")
                    strUrl = strUrl & "&EntryType=" & Request("PatType")
                Else
                    strUrl = strUrl & "&AdmitDate=" & Request("AdmitDate")
                    strUrl = strUrl & "&OPIP=" & Request("PatType")
                    strUrl = strUrl & "&IpNo=" & Request("IpNo")
                    strUrl = strUrl & "&EntryType=" & Request("PatType")
                End If
                strUrl = strUrl & "&CvSlno=" & Request("CvSlno")
                strUrl = strUrl & "&TrSlno=" & Request("TrSlno")
                strUrl = strUrl & "&MenuId=" & drv("MenuId")

                ' The built URL is attribute-encoded into data-url, so its & separators and
                ' request values stay inside the attribute. MenuId also serves as the element id.
                sb.AppendLine("<div id='" & drv("MenuId") & "' data-url='" & HttpUtility.HtmlAttributeEncode(strUrl) & "' class='SMenu " & IIf(strUrl.ToLower.IndexOf("exturl") > 0, "ExtUrl", "") & "'>" & drv("MenuName") & "</div>")
                PrevMenu = drv("MenuGroupId")
            Next

            ' This closes the last open group. With no matching rows, PrevMenu stays 0 and the
            ' written string is empty.
            If PrevMenu > 0 Then
                sb.AppendLine("</article>")
                sb.AppendLine("</div>")
            End If
            Response.Write(sb.ToString())
            blnRes = True
        Catch ex As Exception
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            blnRes = False
        End Try
        Return blnRes
    End Function

    ''' <summary>
    ''' Looks up generics for a pharmacy using the upper-cased search text and writes them as links
    ''' that call InsertMedicine. With no rows or a Nothing table nothing is written, so the client
    ''' gets an empty response. There is no Try here, so exceptions reach the caller.
    ''' </summary>
    Public Sub NS_GetGenericItems(ByVal PharmacyCode As String, Optional ByVal SearchVal As String = "")
        Dim srhtext As String = ""
        Dim objphar As New IPMedicineRequestBLL
        Dim objdt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim i As Integer, arrString() As String = Nothing
        If SearchVal IsNot Nothing Then
            SearchVal = SearchVal.ToUpper()
        End If

        objdt = objphar.GetGenericsforNS(PharmacyCode, SearchVal)
        If objdt IsNot Nothing AndAlso objdt.Rows.Count > 0 Then
            If objdt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In objdt.Rows
                If SearchVal IsNot Nothing Then
                    ' The split is on single spaces. PARA  TAB (two spaces) gives PARA, an empty
                    ' term and TAB, and the length check below skips the empty term.
                    arrString = SearchVal.Split(" "c)
                End If
                srhtext = dr("CMC_DESC").ToString()
                If SearchVal IsNot Nothing Then
                    For i = 0 To arrString.Count - 1
                        If arrString(i).Length > 0 Then
                            ' Each term is wrapped in << >> markers through the format argument.
                            ' The markers become red spans only after every term has been applied.
                            srhtext = GenFunction.HighlightWord(srhtext, arrString(i), "<<{0}>>")
                        End If
                    Next
                    srhtext = srhtext.Replace("<<", "<span style='color:red'>")
                    srhtext = srhtext.Replace(">>", "</span>")
                End If
                ' Apostrophes are removed from the description passed to InsertMedicine so it
                ' cannot end the quoted JavaScript argument. The visible text srhtext keeps them.
                sb.AppendLine("<li><a href=""javascript:InsertMedicine('" & dr("cm_code").ToString().Trim() & "','" & dr("CMC_DESC").ToString().Trim().Replace("'", "") & "');"">" & srhtext & "</a></li>")
            Next
            If objdt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        End If

    End Sub

    ''' <summary>
    ''' Follows the same steps as NS_GetGenericItems but searches common medicine packages with no
    ''' pharmacy code. Its links call InsertTemplate with CO_CODE and COC_DESC.
    ''' </summary>
    Public Sub NS_GetCommonMedicine(Optional ByVal SearchVal As String = "")
        Dim srhtext As String = ""
        Dim objphar As New IPMedicineRequestBLL
        Dim objdt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim i As Integer, arrString() As String = Nothing
        If SearchVal IsNot Nothing Then
            SearchVal = SearchVal.ToUpper()
        End If
        objdt = objphar.GetCommonMedPackage(SearchVal)
        If objdt IsNot Nothing AndAlso objdt.Rows.Count > 0 Then
            If objdt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In objdt.Rows
                If SearchVal IsNot Nothing Then
                    arrString = SearchVal.Split(" "c)
                End If
                srhtext = dr("COC_DESC").ToString()
                If SearchVal IsNot Nothing Then
                    For i = 0 To arrString.Count - 1
                        If arrString(i).Length > 0 Then
                            srhtext = GenFunction.HighlightWord(srhtext, arrString(i), "<<{0}>>")
                        End If
                    Next
                    srhtext = srhtext.Replace("<<", "<span style='color:red'>")
                    srhtext = srhtext.Replace(">>", "</span>")
                End If
                sb.AppendLine("<li><a href=""javascript:InsertTemplate('" & dr("CO_CODE").ToString().Trim() & "','" & dr("COC_DESC").ToString().Trim().Replace("'", "") & "');"">" & srhtext & "</a></li>")
            Next
            If objdt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        End If

    End Sub


#Region "AyurVeda Package"

    ''' <summary>
    ''' Writes technicians whose names match sword, or a single No Data Found item when none match.
    ''' Each link calls InsertTechnician with the code and name.
    ''' </summary>
    Private Sub AV_GetTechnicianList(Optional ByVal sword As String = "")
        Dim dt As New DataTable
        Dim strHtml As StringBuilder = New StringBuilder()
        strHtml.Append("")
        Try
            Dim obj As New AyurvedaBLL
            dt = obj.GetAyurvedaTechnicians(sword)

            strHtml.AppendLine("<Ul>")
            If dt.Rows.Count > 0 Then

                For Each drv As DataRow In dt.Rows
                    strHtml.AppendLine("<li><a href=""javascript:void(0);"" onclick=""javascript:InsertTechnician('" & drv("EM_CODE").ToString & "','" & JsArg(drv("EMC_NAME")) & "');"">" & GenFunction.HighlightWord(drv("EMC_NAME").ToString, sword, "") & "</a></li>")
                Next
            Else
                strHtml.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
            End If
            strHtml.AppendLine("</Ul>")
            Response.Write(strHtml.ToString())

        Catch ex As Exception
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

#Region "Blood Bank"

    'Bag Types
    Private Sub Bbank_BagTypes(ByVal sWord As String)
        ' Lists blood bag types for the session's HoCode. When there are no rows, neither the Ul
        ' tags nor any item is written, so the response is an empty string.
        Dim objBLL As New BloodBankBLL
        Dim objGen As New GenFunction
        Dim ObjCrite As New Criteria
        Dim dt As New DataTable
        Dim strhtml As New System.Text.StringBuilder
        Try
            ' HoCode is trimmed before the query, so padded session values still match.
            dt = objBLL.GetBagTypes(sWord, Trim(Session("HoCode")))
            If dt.Rows.Count > 0 Then
                strhtml.AppendLine("<Ul>")
            End If

            For Each drv As DataRow In dt.Rows

                ' Each link calls InsertBagTypes with BT_CODE and BTC_NAME, and sWord is
                ' highlighted in the visible name.
                strhtml.AppendLine("<li><a href=""javascript:InsertBagTypes('" & drv("BT_CODE") & "','" & JsArg(drv("BTC_NAME")) & "');"">" & GenFunction.HighlightWord(drv("BTC_NAME").ToString, sWord, "") & "</a></li>")

            Next
            If dt.Rows.Count > 0 Then
                strhtml.AppendLine("</Ul>")
            End If

            Response.Write(strhtml.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "IP Medicine request"

    Public Sub GetMedicineStatusCount(ByVal IPNo As String, ByVal ItemCode As String)
        Dim obj As New IPPrescriptionBLL
        Try
            ' The count is converted with CInt and written as plain integer text. A value that
            ' cannot convert is logged, and nothing is written.
            Dim items As Integer = CInt(obj.GetMedicienStatuscount(IPNo, ItemCode))
            Response.Write(items)
        Catch ex As Exception
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    Public Sub GetDosageqty(ByVal FreqCode As Integer)
        Dim obj As New IPPrescriptionBLL
        Try
            Dim qty As Double = obj.GetDosageQty(FreqCode)
            ' Math.Round on a Double rounds halves to the even neighbour, so 2.5 is written as 2
            ' and 3.5 as 4.
            Response.Write(Math.Round(qty))
        Catch ex As Exception
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
#End Region

End Class
