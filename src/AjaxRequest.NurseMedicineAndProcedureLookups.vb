Imports System
Imports System.Web
Imports System.Web.SessionState
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Data
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.Security.TripleDesEncryption

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "IN-PATIENT"
    ''' <summary>
    ''' Looks up procedure times matching Searchval and writes a &lt;Ul&gt; list in which each link
    ''' calls the client function InsertPickupTime with the description, code and time of one row.
    ''' When there are no rows, a single red "No Data Found" item is written instead, so the client
    ''' always receives a list. An exception is logged and not rethrown, and nothing is written for
    ''' the request.
    ''' </summary>
    Private Sub NS_GetProcedureTime(Optional ByVal Searchval As String = "")
        Dim objinpatient As New InPatientBLL()
        Dim dtProcedureTime As New DataTable()
        Dim strListVal As New StringBuilder()
        dtProcedureTime = objinpatient.GetProcedureTime(Searchval)

        Try
            dtProcedureTime = objinpatient.GetProcedureTime(Searchval)
            If dtProcedureTime.Rows.Count > 0 Then

                strListVal.AppendLine("<Ul>")
                For Each dr As DataRow In dtProcedureTime.Rows
                    ' Apostrophes in PPC_DESC are escaped as \' so the description stays inside
                    ' the single-quoted JavaScript argument. PP_CODE and PPC_TIME are inserted as
                    ' they come from the row.
                    strListVal.AppendLine("<li><a href=""javascript:InsertPickupTime('" & dr("PPC_DESC").ToString().Replace("'", "\'") & "','" & dr("PP_CODE") & "','" & dr("PPC_TIME") & "');"">" & GenFunction.HighlightWord(dr("PPC_DESC").ToString(), Searchval) & "</a></li>")

                Next
                strListVal.AppendLine("</Ul>")
            Else
                strListVal.AppendLine("<Ul>")
                strListVal.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")

                strListVal.AppendLine("</Ul>")

            End If
            Response.Write(strListVal.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction()
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex)
        End Try

    End Sub
    ''' <summary>
    ''' Lists the procedure categories for LabCode that match Searchval, as links calling
    ''' InsertProcData with the description and code. There is no Try block here, so an exception
    ''' from the query reaches the caller instead of being logged.
    ''' </summary>
    Private Sub NS_GetCategoryList(ByVal LabCode As String, Optional ByVal Searchval As String = "")
        Dim objinpatient As New InPatientBLL()
        Dim dtCategory As New DataTable()
        Dim strListVal As New StringBuilder()

        dtCategory = objinpatient.GetCategoryListByLabCode(LabCode, Searchval)
        If dtCategory.Rows.Count > 0 Then

            strListVal.AppendLine("<Ul>")
            For Each dr As DataRow In dtCategory.Rows
                strListVal.AppendLine("<li><a href=""javascript:InsertProcData('" & dr("PCC_DESC") & "','" & dr("PC_CODE") & "');"">" & GenFunction.HighlightWord(dr("PCC_DESC").ToString(), Searchval) & "</a></li>")

            Next
            strListVal.AppendLine("</Ul>")
        Else
            strListVal.AppendLine("<Ul>")
            strListVal.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")

            strListVal.AppendLine("</Ul>")

        End If
        Response.Write(strListVal.ToString())
    End Sub
#End Region
#Region "EMR TemplateTypes"
    ''' <summary>
    ''' Writes template types as InsertTemplateType links with the description, unique id and code.
    ''' CallFrom and type come from the request, and Searchval narrows the list.
    ''' </summary>
    Private Sub EMR_TemplateTypeList(Optional ByVal Searchval As String = "")
        Dim ObjTemplStrc As New TemplateMappingBLL()
        Dim dtTemplateType As New DataTable()
        Dim strListVal As New StringBuilder()
        ' Request(name) looks the key up in the query string, form, cookies and server variables,
        ' in that order. A missing key yields Nothing, which is passed on as is.
        dtTemplateType = ObjTemplStrc.Get_templatetypes(Request("CallFrom"), Request("type"), Searchval)
        If dtTemplateType.Rows.Count > 0 Then

            strListVal.AppendLine("<Ul>")
            For Each dr As DataRow In dtTemplateType.Rows
                strListVal.AppendLine("<li><a href=""javascript:InsertTemplateType('" & dr("TTC_DESC").ToString().Replace("'", "\'") & "','" & dr("TTC_UNIQUEID").ToString() & "','" & dr("TTN_CODE").ToString() & "');"">" + GenFunction.HighlightWord(dr("TTC_DESC").ToString(), Searchval) + "</a></li>")

            Next
            strListVal.AppendLine("</Ul>")
        Else
            strListVal.AppendLine("<Ul>")
            strListVal.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")

            strListVal.AppendLine("</Ul>")

        End If
        Response.Write(strListVal.ToString())
    End Sub
#End Region

#Region "IP MEDICINE REQUEST"
    ''' <summary>
    ''' Writes the pharmacy's medicine search results. Each item shows scheme or insurance icons,
    ''' stock and loose counts and a high-risk badge, and it calls InsertMedicines with ten item
    ''' fields. The zero-stock rule comes from the nurse parameters of the outlet in the session.
    ''' </summary>
    Public Sub NS_GetMedicineList(ByVal PharmacyCode As String, Optional ByVal SearchVal As String = "", Optional ByVal GenCode As String = "", Optional ByVal HideNonSaleableItem As Boolean = False, Optional ByVal LooseStatus As String = "N")
        Dim dtMedicine As New DataTable()
        Dim strListVal As New StringBuilder()
        Dim objMedicineRequest As New IPMedicineRequestBLL()
        Dim AddImage As String = ""
        Dim isDoubleVerifyItem As String = ""
        Dim BlockZeroStockMedicine As String = ""
        Dim NS_OBJ As New NurseStationDto()
        Dim objNurse As New NurseStationBLL()
        Dim ScCode As String = ""
        Dim pervalinfo As String = ""
        Try
            ' Len returns 0 for Nothing, so a missing ScCode or insSlno parameter leaves the
            ' variable as "".
            If Len(Request("ScCode")) > 0 Then
                ScCode = Request("ScCode")
            End If
            If Len(Request("insSlno")) > 0 Then
                pervalinfo = Request("insSlno")
            End If
            ' Without an OutletCode in the session, NS_OBJ stays the freshly built dto, and its
            ' BLOCKZEROSTOCKMEDICINE value decides the branch below.
            If Session("OutletCode") <> Nothing Then
                NS_OBJ = objNurse.GetNurseParam(Session("OutletCode").ToString())
            End If
            ' The flag passed to GetMedicineList is derived as follows. Blocking on and
            ' LooseStatus "Y" gives "B". Blocking on with any other LooseStatus, such as the
            ' default "N", gives "Y". Blocking off leaves "".
            If (NS_OBJ.BLOCKZEROSTOCKMEDICINE = True) And LooseStatus = "Y" Then
                BlockZeroStockMedicine = "B"
            ElseIf NS_OBJ.BLOCKZEROSTOCKMEDICINE = True Then
                BlockZeroStockMedicine = "Y"
            End If

            dtMedicine = objMedicineRequest.GetMedicineList(PharmacyCode, SearchVal, GenCode, HideNonSaleableItem, BlockZeroStockMedicine, ScCode)
            If dtMedicine.Rows.Count > 0 Then
                strListVal.AppendLine("<Ul>")
                For Each dr As DataRow In dtMedicine.Rows
                    ' Both fragments are reset for each row, so icons and badges never carry over
                    ' from the previous medicine.
                    AddImage = ""
                    isDoubleVerifyItem = ""
                    ' A non-null scheme item code adds an icon. It is the umbrella "Insured" icon
                    ' when an insSlno was supplied, and the scheme icon otherwise.
                    If Not IsDBNull(dr("ShemeItemCode")) Then
                        If pervalinfo <> "" Then
                            AddImage = "<img src='../Img/umbrella.png' title='Insured'/> "
                        Else
                            AddImage = "<img src='../Img/scheme.png' title='Scheme'> "

                        End If
                    End If
                    If Not IsDBNull(dr("stock")) Then
                        ' Stock is shown when either stock or loose is positive, and the loose
                        ' part only when loose is positive. Example: stock 0 and loose 3 give "(
                        ' Stock: 0 ) ( loose: 3 )". Stock 0 and loose 0 give "(No Stock)".
                        If Val(dr("stock")) > 0 Or dr("loose") > 0 Then
                            AddImage = AddImage & " <span style=''>( Stock: " & dr("stock") & " )</span>"
                            If dr("loose") > 0 Then
                                AddImage = AddImage & " <span style=''>( loose: " & dr("loose") & " )</span>"
                            End If
                        Else
                            AddImage = AddImage + " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>"
                        End If
                    Else
                        AddImage = AddImage + " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>"
                    End If
                    ' Only a trimmed value of "Y" adds the red HR badge. Any other non-null value
                    ' adds an empty span, and a null value adds nothing.
                    If Not IsDBNull(dr("CMC_DOUBLEVERIFICATION")) Then
                        If dr("CMC_DOUBLEVERIFICATION").ToString.Trim = "Y" Then
                            isDoubleVerifyItem = "&nbsp<span class='Legend LGShadow Priority'  style='float:none;background-color:red;color:white;width:10px;height:5px;font-size:8px;font-weight:bold;padding:1px;'>HR</span>"
                        Else
                            isDoubleVerifyItem = "<span></span>"
                        End If
                    End If

                    ' Text arguments are JavaScript-string-encoded and then
                    ' HTML-attribute-encoded, because they sit in a single-quoted script string
                    ' inside the double-quoted onclick attribute. Codes are URL-encoded, and the
                    ' numeric and pack fields are inserted raw. The visible text is the
                    ' description with its CMC_DESC in brackets, followed by the alias in gray.
                    strListVal.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertMedicines('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("ITC_DESC").ToString())) & "','" & Server.UrlEncode(dr("IT_CODE")) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("CMC_DESC").ToString())) & "','" & Server.UrlEncode(dr("cm_code")) & "','" & dr("Amount") & "', '" & dr("ITC_BREAKABLE") & "', '" & dr("ITN_BREAKQTY") & "','" & dr("itc_mrptype") & "','" & dr("ITN_STRIP") & "','" & dr("itn_pack") & "');"">" & GenFunction.HighlightWord(dr("ITC_DESC").ToString() & "(" & dr("CMC_DESC").ToString() & ")", SearchVal) & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(dr("ITC_ALIAS").ToString(), SearchVal) & ")</span> " & AddImage & isDoubleVerifyItem & "</a></li>")

                Next
                strListVal.AppendLine("</Ul>")
            Else
                strListVal.AppendLine("<Ul>")
                strListVal.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                strListVal.AppendLine("</Ul>")
            End If
            Response.Write(strListVal.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction()
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Searches IV medicines with the search text upper-cased, while the highlight uses Searchval
    ''' as it was typed. Each link calls InsertMedicines with the description through JsArg and the
    ''' URL-encoded item code.
    ''' </summary>
    Public Sub NS_GetMedicineIV(Optional ByVal Searchval As String = "")
        Dim dtMedicine As New DataTable()
        Dim strListVal As New StringBuilder()
        Dim objMedicineRequest As New IPMedicineRequestBLL()
        Dim isDoubleVerifyItem As String = ""
        Dim AddImage As String = ""
        Try
            dtMedicine = objMedicineRequest.GetMedicineforIV(Searchval.ToUpper())
            If dtMedicine.Rows.Count > 0 Then
                strListVal.AppendLine("<Ul>")
                For Each dr As DataRow In dtMedicine.Rows
                    strListVal.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertMedicines('" + JsArg(dr("ITC_DESC")) + "','" + Server.UrlEncode(dr("IT_CODE")) + "');"">" + GenFunction.HighlightWord(dr("ITC_DESC").ToString(), Searchval) + "</a></li>")
                Next
            Else
                strListVal.AppendLine("<Ul>")
                strListVal.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                strListVal.AppendLine("</Ul>")
            End If
            Response.Write(strListVal.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction()
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex)
        End Try
    End Sub
#End Region

#Region "IP NS DOCTOR"
    ''' <summary>
    ''' Builds a WHERE fragment for GetDatatable that always requires an active doctor whose name
    ''' contains sWord upper-cased. A DoCode request value limits the list to that doctor's
    ''' speciality, and dpCode limits it to one department. Apostrophes are doubled so each value
    ''' stays inside its SQL string literal.
    ''' </summary>
    Public Sub NS_GetActiveDoctorList(ByVal sWord As String, Optional ByVal dpCode As String = "")
        Dim objtmpDoctor As New DoctorBLL()
        Dim dt As New DataTable()
        Dim sb As New StringBuilder()
        Dim sSearchCriteria As String
        Dim DocNameVal As String
        Try
            If Not Request("DoCode") = "" Then
                If Not dpCode = "" Then
                    sSearchCriteria = " A.DOC_NAME like '%" & sWord.ToUpper().Replace("'", "''") & "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim().Replace("'", "''") & "') AND A.DOC_STATUS='Y' AND D.DP_CODE='" & dpCode.Replace("'", "''") & "'"

                Else
                    sSearchCriteria = " A.DOC_NAME like '%" & sWord.ToUpper().Replace("'", "''") & "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim().Replace("'", "''") & "') AND A.DOC_STATUS='Y'"

                End If
            Else
                If Not dpCode = "" Then
                    sSearchCriteria = " A.DOC_NAME like '%" & sWord.ToUpper().Replace("'", "''") & "%' AND A.DOC_STATUS='Y' AND D.DP_CODE='" & dpCode.Replace("'", "''") & "'"

                Else
                    sSearchCriteria = " A.DOC_NAME like '%" & sWord.ToUpper().Replace("'", "''") & "%' AND A.DOC_STATUS='Y'"

                End If

            End If
            dt = objtmpDoctor.GetDatatable(sSearchCriteria)
            ' The <Ul> wrapper is written only when rows exist. An empty result therefore gives an
            ' empty response rather than the "No Data Found" item the other lookups write.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' With a ctrlId in the request, the encoded control id becomes InsertDoctor's second
            ' argument and the doctor code its third. Without one, the call has two arguments.
            If Not Request("ctrlId") = "" Then
                For Each dr As DataRow In dt.Rows
                    DocNameVal = "<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" + dr("DocName").ToString().Replace("'", "\'")
                    sb.AppendLine(DocNameVal + "','" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) + "','" & dr("DoCode") & "');"">" & GenFunction.HighlightWord(dr("DocName").ToString(), sWord) & "</a></li>")
                Next
            Else
                For Each dr As DataRow In dt.Rows
                    DocNameVal = "<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" + dr("DocName").ToString().Replace("'", "\'")
                    sb.AppendLine(DocNameVal + "','" & dr("DoCode") & "');"">" & GenFunction.HighlightWord(dr("DocName").ToString(), sWord) & "</a></li>")
                Next
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction()
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex)
        End Try
    End Sub

#End Region
#Region "AMT"

    ''' <summary>
    ''' Type "D" lists departments, and "N", "T" or "O" lists outlets of that type. Any other type
    ''' leaves the table empty and the response empty. A senderName of "NA" selects the
    ''' uniformRequestHRHOD department query and the InsertDepartments callback.
    ''' </summary>
    Private Sub Laundry_GetDEPT_NSnames(ByVal type As String, ByVal sFilter As String, ByVal senderName As String)
        Dim dt As New DataTable()
        Dim sb As New StringBuilder()
        Dim flag As String = ""
        Dim objITM As New LaundryBLL()
        Try
            Dim Words() As String
            Dim Counter As Integer
            sFilter = sFilter.ToUpper()
            If type = "D" Then
                If senderName <> "NA" Then
                    dt = objITM.GetDepartments(sFilter, "")
                Else
                    dt = objITM.GetDepartments(sFilter, "uniformRequestHRHOD")

                End If
            ElseIf type = "N" Or type = "T" Or type = "O" Then
                dt = objITM.GetOutlets("", sFilter, type)
            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' Each space-separated word of the filter is highlighted in turn. Example: "GEN WARD"
            ' gives two words, and a double space gives an empty word, which is skipped.
            For Each dr As DataRow In dt.Rows
                Words = sFilter.Split(" "c)
                If type = "D" Then
                    flag = dr("DPC_DESC").ToString()
                Else
                    flag = dr("OUC_DESC").ToString()
                End If
                For Counter = 0 To Words.Count() - 1
                    If Words(Counter).Length > 0 Then
                        ' The words are marked with << and >> first and turned into red spans only
                        ' after every word is done. This way later words are matched against text
                        ' that holds only the short markers, not the span markup.
                        flag = GenFunction.HighlightWord(flag, Words(Counter), "<<{0}>>")
                    End If
                Next
                flag = flag.Replace("<<", "<span style='color:red'>")
                flag = flag.Replace(">>", "</span>")
                ' Departments with a real sender, and every outlet, call
                ' InsertDepartmentNursingStation with code, description and sender. Departments
                ' with the "NA" sender call InsertDepartments with code and description only.
                If type = "D" And senderName <> "NA" Then
                    sb.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" + dr("DP_CODE").ToString().Trim + "','" + dr("DPC_DESC").ToString().Trim + "','" + senderName + "');"">" + flag + "</a></li>")
                ElseIf type = "D" And senderName = "NA" Then
                    sb.AppendLine("<li><a href=""javascript:InsertDepartments('" + dr("DP_CODE").ToString().Trim + "','" + dr("DPC_DESC").ToString().Trim + "');"">" + flag + "</a></li>")
                Else
                    sb.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" + dr("OU_CODE").ToString().Trim + "','" + dr("OUC_DESC").ToString().Trim + "','" + senderName + "');"">" + flag + "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
            ' The Finally block still runs after this Return, so the table is disposed on the
            ' normal path as well as after a logged exception.
            Return
        Catch ex As Exception
            Dim objGen As New GenFunction()
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex)
        Finally
            dt.Dispose()
        End Try

    End Sub
#End Region
End Class
