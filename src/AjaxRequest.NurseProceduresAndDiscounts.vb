Imports Microsoft.VisualBasic
Imports System.Web
Imports System.web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports System.Data
Imports System.math
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Domain.ClientBLL
Imports System.Security.AccessControl
Imports System.Security.Principal

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds an HTML list of procedures that match ProcedureName and writes it to the response.
    ''' Each item's click handler passes sixteen row values, in a fixed order, to
    ''' InsertProForMultiple on the page, so the column order here has to match that function's
    ''' parameters.
    ''' </summary>
    Private Function NS_GetMultiProcedureList(Optional ProcedureName As String = "") As String
        Dim ObjServEntBLL As New ServiceEntryBLL()
        Dim dt As New DataTable
        Dim sbData As New StringBuilder()
        Dim IsPackage As Boolean
        Dim ResCode As String = ""
        Dim RepCode As String = ""
        Dim SchemeNameDisplay As String = "N"
        Try
            ' A missing key compares equal to "" and also fails the IsNothing test, so the default
            ' stays. A present but empty key enters the block and trims to "".
            If Request("ScCode") <> "" Or Not IsNothing(Request("ScCode")) Then
                ResCode = Request("ScCode").Trim()
            End If
            If Request("RcCode") <> "" Or Not IsNothing(Request("RcCode")) Then
                RepCode = Request("RcCode").Trim()
            End If
            ' The request text is converted to Boolean, so it must be something like "True" or
            ' "False". Any other text, including an empty value, throws, the error is logged, and
            ' nothing is written.
            If Request("Package") <> "" Or Not IsNothing(Request("Package")) Then
                IsPackage = Request("Package")
            End If
            Dim HideCatStatus As String = "N"
            ' Len of a missing key is 0, so both a missing and an empty HideCat leave the default
            ' "N", which shows categories.
            If Len(Request("HideCat")) > 0 Then
                HideCatStatus = Request("HideCat")
            End If
            If Len(Request.Item("SchemeNameDisplay")) > 0 Then
                SchemeNameDisplay = Request.Item("SchemeNameDisplay")
            End If
            ' Package mode searches within the package named by IPNO and PKCODE. Otherwise the
            ' search is narrowed by the scheme and rate codes. Both paths use the hospital code
            ' from the session, not from the request.
            If IsPackage Then
                dt = ObjServEntBLL.GetMultiProListByProDescPK(Request("IPNO"), Request("PKCODE"), ProcedureName, Session("HoCode").ToString.Trim, "", "")
            Else
                dt = ObjServEntBLL.GetMultiProListByProDesc(ProcedureName, ResCode, RepCode, Session("HoCode").ToString.Trim, "", SchemeNameDisplay)
            End If
            If dt.Rows.Count > 0 Then
                sbData.AppendLine("<Ul>")
                For Each drow As DataRow In dt.Rows
                    ' Rows flagged "Y" in insured get a green background. Apart from that style,
                    ' the two branches emit identical markup.
                    If drow("insured") = "Y" Then 'If Procedure is a Covered one- Green highlight
                        ' Only ProDesc and ProAlias go through JsArg. The other fifteen values are
                        ' placed between the quotes as they stand.
                        sbData.AppendLine("<li style='background-color:rgb(191, 247, 200)'><a href='javascript:void(0)' onclick=""javascript:InsertProForMultiple('" & JsArg(drow("ProDesc")) & "','" & drow("ProCode") & "','" & drow("ProRate") & "','" & drow("insured") & "','" & JsArg(drow("ProAlias")) & "','" & drow("DA_CODE") & "','" & drow("DC_CODE") & "','" & drow("DisAuthority") & "','" & drow("DisCategory") & "','" & drow("PDC_RATEDIT") & "','" & drow("TXC_DESC") & "','" & drow("TXN_PURPER") & "','" & drow("TXN_SALPER") & "','" & drow("TXN_MRPPER") & "','" & drow("TX_CODE") & "','" & drow("TAXSPLITPER") & "');"">")
                        sbData.AppendLine(GenFunction.HighlightWord(drow("ProDesc").ToString(), ProcedureName, "") & "<span style='color:gray;margin-left: 7px;'>")
                        sbData.AppendLine("(" + GenFunction.HighlightWord(drow("ProAlias").ToString(), ProcedureName, "") + ")")
                        ' The category is shown only when it is non-blank and HideCat is "N". The
                        ' CPT code below depends only on being non-blank.
                        If Not drow("PCC_DESC").ToString.Trim() = "" And HideCatStatus = "N" Then
                            sbData.AppendLine("(" & GenFunction.HighlightWord(drow("PCC_DESC").ToString(), ProcedureName, "") + ")")
                        End If

                        If Not drow("CptCode").ToString.Trim() = "" Then
                            sbData.AppendLine("(" & GenFunction.HighlightWord(drow("CptCode").ToString(), ProcedureName, "") + ")")
                        End If
                        sbData.AppendLine("</span></a></li>")
                    Else
                        sbData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProForMultiple('" & JsArg(drow("ProDesc")) & "','" & drow("ProCode") & "','" & drow("ProRate") & "','" & drow("insured") & "','" & JsArg(drow("ProAlias")) & "','" & drow("DA_CODE") & "','" & drow("DC_CODE") & "','" & drow("DisAuthority") & "','" & drow("DisCategory") & "','" & drow("PDC_RATEDIT") & "','" & drow("TXC_DESC") & "','" & drow("TXN_PURPER") & "','" & drow("TXN_SALPER") & "','" & drow("TXN_MRPPER") & "','" & drow("TX_CODE") & "','" & drow("TAXSPLITPER") & "');"">")
                        sbData.AppendLine(GenFunction.HighlightWord(drow("ProDesc").ToString(), ProcedureName, "") & "<span style='color:gray;margin-left: 7px;'>")
                        sbData.AppendLine("(" + GenFunction.HighlightWord(drow("ProAlias").ToString(), ProcedureName, "") + ")")
                        If Not drow("PCC_DESC").ToString.Trim() = "" And HideCatStatus = "N" Then
                            sbData.AppendLine("(" & GenFunction.HighlightWord(drow("PCC_DESC").ToString(), ProcedureName, "") + ")")
                        End If

                        If Not drow("CptCode").ToString.Trim() = "" Then
                            sbData.AppendLine("(" & GenFunction.HighlightWord(drow("CptCode").ToString(), ProcedureName, "") + ")")
                        End If
                        sbData.AppendLine("</span></a></li>")
                    End If

                Next
                sbData.AppendLine("</Ul>")
            Else
                sbData.AppendLine("<Ul>")
                sbData.AppendLine("<li><span style='color:red'>No Procedures listed in Database</span></li>")
                sbData.AppendLine("</Ul>")
            End If
            ' The whole list is written once at the end. If a column is missing or a call throws
            ' partway, the handler below logs it with the request URL and no partial list is sent.
            Response.Write(sbData.ToString())
        Catch ex As Exception
            Dim gf As New GenFunction
            gf.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Function

    ''' <summary>
    ''' Writes a list of discount authorities whose description contains AuthName. Clicking an item
    ''' passes its description and code to InsertDiscAuth.
    ''' </summary>
    Private Function NS_GetDiscountAuthority(Optional AuthName As String = "") As String
        Dim ObjServEntBLL As New ServiceEntryBLL()
        Dim dt As New DataTable
        Dim sbData As New StringBuilder()
        Dim SearchStr As String
        Try
            ' The name is upper-cased and its single quotes are doubled before it goes into a LIKE
            ' clause. For example, "o'neil" becomes DISCOUNTAUTHORITY.DAC_DESC like '%O''NEIL%'.
            ' An empty name passes an empty filter.
            If AuthName.Length > 0 Then
                SearchStr = "DISCOUNTAUTHORITY.DAC_DESC" + " like '%" + AuthName.ToUpper().Replace("'", "''") + "%'"
            Else
                SearchStr = ""
            End If
            dt = ObjServEntBLL.GetDiscountAuthlist(SearchStr)
            ' The list tags are written only when rows exist, so an empty result writes nothing.
            If dt.Rows.Count > 0 Then
                sbData.AppendLine("<Ul>")
            End If
            For Each drow As DataRow In dt.Rows
                sbData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDiscAuth('" & drow("AuthDesc") & "','" & drow("AuthCode") & "');"">" & GenFunction.HighlightWord(drow("AuthDesc").ToString(), AuthName, "") & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sbData.AppendLine("</Ul>")
            End If
            Response.Write(sbData.ToString())

        Catch ex As Exception
            Dim gf As New GenFunction
            gf.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Function

    ''' <summary>
    ''' Works the same way as the authority lookup, filtering on DCC_DESC. The category list is read
    ''' through its AuthDesc and AuthCode columns and calls InsertDiscCateg.
    ''' </summary>
    Private Function GetDiscountCategory(Optional CategName As String = "") As String
        Dim ObjServEntBLL As New ServiceEntryBLL()
        Dim dt As New DataTable
        Dim sbData As New StringBuilder()
        Dim SearchStr As String
        Try
            If CategName.Length > 0 Then
                SearchStr = " DCC_DESC like '%" + CategName.ToUpper().Replace("'", "''") + "%'"
            Else
                SearchStr = ""
            End If
            dt = ObjServEntBLL.GetDiscountCategList(SearchStr)
            If dt.Rows.Count > 0 Then
                sbData.AppendLine("<Ul>")
            End If
            For Each drow As DataRow In dt.Rows
                sbData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDiscCateg('" & drow("AuthDesc") & "','" & drow("AuthCode") & "');"">" & GenFunction.HighlightWord(drow("AuthDesc").ToString(), CategName, "") & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sbData.AppendLine("</Ul>")
            End If
            Response.Write(sbData.ToString())

        Catch ex As Exception
            Dim gf As New GenFunction
            gf.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Function

    ''' <summary>
    ''' Writes the procedure picker list for a category and lab. Search and filter arguments come in
    ''' as parameters, and PdCode, ScCode, RcCode, InsSlno and HoCode come from the request, each
    ''' defaulting to "" when missing or empty.
    ''' </summary>
    Private Sub NS_GetProcedureList(ByVal CatCode As String, ByVal LabCode As String, Optional ByVal SearchVal As String = "", Optional ByVal ShortNM As String = "Y", Optional ByVal DoCode As String = "", Optional ByVal favChkd As Boolean = False, Optional ByVal ConsultType As String = "O")
        Dim ObjIpBll As New InPatientBLL()
        Dim dt As New DataTable
        Dim sbData As New System.Text.StringBuilder
        Dim CptCode As String
        Dim PriceClass As String = ""
        Dim BuildingCode As String
        Dim GradeColor As String, PickupBy As String, ServiceType As String, pdType As String
        Dim ResCode As String = ""
        Dim RepCode As String = ""
        Dim PriceCode As String
        Dim InsSlno As String = ""
        Try
            Dim HocodeIs As String = ""
            ' Here the hospital code is taken from the request, not the session, so a request
            ' without HoCode passes "".
            If Not IsNothing(Request("HoCode")) Then
                HocodeIs = Request("HoCode").ToString
            End If

            If Len(Request("PdCode")) > 0 Then
                PriceClass = Request("PdCode")
            End If
            If Len(Request("ScCode")) > 0 Then
                ResCode = Request("ScCode")
            End If
            If Len(Request("RcCode")) > 0 Then
                RepCode = Request("RcCode")
            End If
            If Len(Request("InsSlno")) > 0 Then
                InsSlno = Request("InsSlno")
            End If
            dt = ObjIpBll.GetProcedureList(CatCode, LabCode, SearchVal, HocodeIs, PriceClass, DoCode, favChkd, ConsultType, ResCode, RepCode)
            If dt.Rows.Count > 0 Then
                sbData.AppendLine("<Ul>")
                For Each drow As DataRow In dt.Rows
                    ' Each nullable column is trimmed into a local string, with "" for DBNull, so
                    ' the click handler never gets null values.
                    If Not IsDBNull(drow("PPC_CODE")) Then
                        BuildingCode = drow("PPC_CODE").ToString.Trim()
                    Else
                        BuildingCode = ""
                    End If
                    If Not IsDBNull(drow("Ppc_Color")) Then
                        GradeColor = drow("Ppc_Color").ToString.Trim()
                    Else
                        GradeColor = ""
                    End If
                    If Not IsDBNull(drow("PDC_PICKUPBY")) Then
                        PickupBy = drow("PDC_PICKUPBY").ToString.Trim()
                    Else
                        PickupBy = ""
                    End If
                    If Not IsDBNull(drow("PCC_TYPE")) Then
                        ServiceType = drow("PCC_TYPE").ToString.Trim()
                    Else
                        ServiceType = ""
                    End If
                    If Not IsDBNull(drow("REPORTTYPE")) Then
                        pdType = drow("REPORTTYPE").ToString.Trim()
                    Else
                        pdType = ""
                    End If
                    ' PriceCode carries the row's Amount value, which is passed on as the seventh
                    ' handler argument.
                    If Not IsDBNull(drow("Amount")) Then
                        PriceCode = drow("Amount").ToString.Trim()
                    Else
                        PriceCode = ""
                    End If
                    If Not IsDBNull(drow("CPT_CODE")) Then
                        CptCode = drow("CPT_CODE").ToString.Trim()
                    Else
                        CptCode = ""
                    End If
                    Dim RightPanelDesc As String = ""
                    Dim procAndAliasInLeftPanel As String = ""
                    Dim formHighlight As String = ""
                    Dim procAndAliasInRightPanel As String = ""
                    If Not IsDBNull(drow("PDC_ALIAS")) Then
                        procAndAliasInLeftPanel = drow("PDC_ALIAS")
                    End If
                    ' ToString turns a null description into "", so no row fails on the
                    ' description.
                    RightPanelDesc = drow("PDC_DESC").ToString()

                    ' The visible text shows the description, then the alias and CPT code in gray
                    ' brackets, with search matches highlighted only when a search value is given.
                    ' For example, "X-Ray Chest" with alias "CXR" and code "71045" shows as X-Ray
                    ' Chest (CXR) (71045).
                    If Not String.IsNullOrEmpty(SearchVal) Then
                        formHighlight = GenFunction.HighlightWord(RightPanelDesc, SearchVal, "")
                        formHighlight = formHighlight & IIf(String.IsNullOrEmpty(procAndAliasInLeftPanel), "", "<span style='color:gray'> (" + GenFunction.HighlightWord(procAndAliasInLeftPanel, SearchVal, "") + ")</span>") &
                        IIf(String.IsNullOrEmpty(CptCode), "", "<span style='color:gray'> (" + GenFunction.HighlightWord(CptCode, SearchVal, "") + ")</span>")
                    Else
                        formHighlight = RightPanelDesc & IIf(String.IsNullOrEmpty(procAndAliasInLeftPanel), "", "<span style='color:gray'> (" + procAndAliasInLeftPanel + ")</span>") &
                        IIf(String.IsNullOrEmpty(CptCode), "", "<span style='color:gray'> (" + CptCode + ")</span>")
                    End If
                    ' The text handed to InsertProcList omits the CPT code and all markup. In the
                    ' example above it is "X-Ray Chest (CXR)", and the code travels separately as
                    ' the eighth argument.
                    procAndAliasInRightPanel = RightPanelDesc & IIf(String.IsNullOrEmpty(procAndAliasInLeftPanel), "", " (" + procAndAliasInLeftPanel + ")")
                    ' Any non-null COVEREDPROC marks the row. When an insurance serial number is
                    ' present, the umbrella "Insured" icon is used; otherwise the "Scheme" icon is
                    ' used.
                    If Not IsDBNull(drow("COVEREDPROC")) Then
                        If InsSlno <> "" Then
                            formHighlight += "<img src='../Img/umbrella.png' title='Insured'/>"
                        Else
                            formHighlight += "<img src='../Img/scheme.png' title='Scheme'>"
                        End If
                    End If
                    ' Nine values go to InsertProcList, in the order the page function reads them.
                    ' Only the display text and the CPT code go through JsArg.
                    sbData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProcList('" & JsArg(procAndAliasInRightPanel) + "','" & drow("PD_CODE") & "','" & BuildingCode & "','" & PickupBy & "','" & ServiceType & "','" & pdType & "','" & PriceCode & "','" & JsArg(CptCode) & "','" & GradeColor & "');"">" & formHighlight & "</a></li>")
                Next
                sbData.AppendLine("</Ul>")
            Else
                ' An empty result writes a one-item list with a red "No Data Found" message, not
                ' an empty response.
                sbData.AppendLine("<Ul>")
                sbData.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sbData.AppendLine("</Ul>")
            End If
            Response.Write(sbData.ToString())
        Catch ex As Exception
            Dim gf As New GenFunction
            gf.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' A shorter version of the procedure list for nurse procedures of one unit. Each item sends
    ''' only the display text and PD_CODE to InsertProcList, with no price, building or CPT details.
    ''' </summary>
    Private Sub NS_GetNurseProcedureList(ByVal OuCode As String, Optional ByVal SearchVal As String = "")
        Dim objInvBll As New InvestigationBLL()
        Dim dt As New DataTable
        Dim sbData As New System.Text.StringBuilder
        Try
            Dim HocodeIs As String = ""
            If Not IsNothing(Request("HoCode")) Then
                HocodeIs = Request("HoCode").ToString
            End If

            dt = objInvBll.LoadNursProcedures(SearchVal, OuCode)
            If dt.Rows.Count > 0 Then
                sbData.AppendLine("<Ul>")
                For Each drow As DataRow In dt.Rows
                    Dim RightPanelDesc As String = ""
                    Dim procAndAliasInLeftPanel As String = ""
                    Dim formHighlight As String = ""
                    Dim procAndAliasInRightPanel As String = ""
                    RightPanelDesc = drow("PDC_DESC").ToString()
                    ' Unlike the full procedure list, ToString is used here instead of a DBNull
                    ' check, so a null alias becomes "" and no brackets are shown.
                    procAndAliasInLeftPanel = drow("PDC_ALIAS").ToString()
                    If Not String.IsNullOrEmpty(SearchVal) Then
                        formHighlight = GenFunction.HighlightWord(RightPanelDesc, SearchVal, "")
                        formHighlight &= IIf(String.IsNullOrEmpty(procAndAliasInLeftPanel), "", "<span style='color:gray'> (" + GenFunction.HighlightWord(procAndAliasInLeftPanel, SearchVal, "") + ")</span>")
                    Else
                        formHighlight = RightPanelDesc & IIf(String.IsNullOrEmpty(procAndAliasInLeftPanel), "", "<span style='color:gray'> (" + procAndAliasInLeftPanel + ")</span>")
                    End If
                    procAndAliasInRightPanel = RightPanelDesc & IIf(String.IsNullOrEmpty(procAndAliasInLeftPanel), "", " (" + procAndAliasInLeftPanel + ")")
                    sbData.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProcList('" & JsArg(procAndAliasInRightPanel) & "','" & drow("PD_CODE") & "');"">" & formHighlight & "</a></li>")
                Next
                sbData.AppendLine("</Ul>")
            Else
                sbData.AppendLine("<Ul>")
                sbData.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sbData.AppendLine("</Ul>")
            End If
            ' As in the other lookups, output is written once. An exception is logged and leaves
            ' the response empty.
            Response.Write(sbData.ToString())
        Catch ex As Exception
            Dim gf As New GenFunction
            gf.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
