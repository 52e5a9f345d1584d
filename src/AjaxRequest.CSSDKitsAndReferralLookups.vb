#Region " Imports "

Imports System
Imports System.Web
Imports System.Web.Caching
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Data
Imports System.Math
Imports System.IO

#End Region

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR Methods"

#Region "CSSD"

    ''' <summary>
    ''' Writes an HTML list of CSSD kit batches that are not yet sterilized, for the given kit in
    ''' the current session's outlet. Each entry calls InsertBatchDetails on the client with the
    ''' batch number, expiry date, quantity and the caller-supplied senderName, so the page knows
    ''' which control asked. On failure nothing is written and the exception is logged.
    ''' </summary>
    Private Sub CSSD_GetKitBatches(ByVal Kit As String, Optional ByVal sWord As String = "", Optional senderName As String = "")
        Dim dt As DataTable = New DataTable
        Dim sbtemp As New StringBuilder
        sbtemp.Append("")
        Dim strStore As String = ""
        Try

            ' strStore is always empty at this point, so the store code always comes from
            ' Session("OutletCode"). If that session value is missing, ToString throws and the
            ' catch only logs, leaving the response empty.
            If strStore = "" Then
                strStore = Session("OutletCode").ToString()
            End If
            Dim Med As MedProductionBLL = New MedProductionBLL
            ' steril "N" selects batches not yet sterilized; sWord narrows the rows by the search
            ' text.
            dt = Med.GetNonSteriliazedCSSDBatches(strKit:=Kit, strStoreCode:=strStore, strSearch:=sWord, steril:="N")

            sbtemp.AppendLine("<Ul>")
            ' Unlike most lookups here, an empty result still produces a complete list holding one
            ' red "No Data Found" item, so the client always receives a <Ul> wrapper.
            If dt.Rows.Count > 0 Then
                For Each item As DataRow In dt.Rows
                    ' The link text shows the batch number, then the expiry date and stock in
                    ' brackets, e.g. batch B12 with 5 units reads "B12(Exp Dt :...)(Stock : 5)".
                    ' The same three values are passed as quoted JavaScript arguments.
                    sbtemp.AppendLine("<li><a href=""javascript:void(0);"" onclick=""javascript:InsertBatchDetails('" & item("PMC_BATCHNO").ToString & "','" & item("PMD_EXPDATE") & "','" & item("PMN_QTY") & "', '" & senderName & "');"">" & item("PMC_BATCHNO").ToString & "(Exp Dt :" & item("PMD_EXPDATE") & ")(Stock : " & item("PMN_QTY") & ")</a></li>")
                Next
            Else
                sbtemp.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
            End If
            sbtemp.AppendLine("</Ul>")
            Response.Write(sbtemp.ToString())
        Catch ex As Exception
            Dim objGenFunction As GenFunction = New GenFunction()
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists sterilized kits whose description matches the filter and highlights each search word
    ''' in red. Clicking an entry calls InsertMedProduct with the trimmed kit code and the full,
    ''' unhighlighted description.
    ''' </summary>
    Private Sub CSSD_GetSterilizedKits(ByVal sFilter As String)
        Dim dt As DataTable = New DataTable
        Dim bllCssd As CssdBLL = New CssdBLL
        Dim bllMed As MedProductionBLL = New MedProductionBLL

        Dim sb As StringBuilder = New StringBuilder
        Dim desc As String = ""

        Try

            Dim searchVal() As String
            ' The filter is upper-cased once, so the query and the words used for highlighting
            ' share the same case.
            sFilter = UCase(sFilter)

            ' Despite the method name, steril "Y" asks for kits that are already sterilized.
            dt = bllMed.GetNonSteriliazedCSSDKits(Item_Desc:=sFilter, steril:="Y")

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In dt.Rows
                ' Splitting on single spaces yields empty strings when spaces repeat; the Length
                ' check below skips those so they are never passed to HighlightWord.
                searchVal = sFilter.Split(" "c)
                desc = dr("ITC_DESC").ToString
                For str As Integer = 0 To searchVal.Count - 1
                    If searchVal(str).Length > 0 Then
                        ' Matches are first wrapped in <<...>> markers, and the markers become
                        ' span tags only after every word is processed, so a later search word
                        ' cannot match text inside an inserted tag. For example, filter "BONE SET"
                        ' on "BONE SET KIT" gives "<<BONE>> <<SET>> KIT", then two red spans.
                        desc = GenFunction.HighlightWord(desc, searchVal(str), "<<{0}>>")
                    End If
                Next
                desc = desc.Replace("<<", "<span style='color:red'>")
                desc = desc.Replace(">>", "</span>")
                sb.AppendLine("<li><a href=""javascript:InsertMedProduct('" & dr("IT_CODE").ToString.Trim() & "','" & dr("ITC_DESC").ToString.Trim() & "');"">" & desc & "</a></li>")
            Next

            ' The opening and closing tags use the same row-count test, so an empty result writes
            ' an empty response.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim objGenFunction As GenFunction = New GenFunction()
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        Finally
            ' Runs on both success and failure, so the table is always disposed.
            dt.Dispose()
        End Try
    End Sub
#End Region

#End Region

#Region "Doctor Summary"


    ''' <summary>
    ''' Writes the referral doctors matching sWord as items that call InsertRefDoctor. When the
    ''' request carries ctrlId, that id is passed as the second argument so the client knows which
    ''' field to fill; otherwise only the name and code are sent.
    ''' </summary>
    Private Sub DS_GetRefferalDoctorList(ByVal sWord As String)
        Dim bll As DischargeSummaryBLL = New DischargeSummaryBLL()
        Dim dt As DataTable = New DataTable()
        Dim csv As StringBuilder = New StringBuilder()

        Try
            dt = bll.GetReffDoctors(sWord, "")

            ' Exactly one of these two blocks runs. With rows, the list is opened here and closed
            ' after the loops. With none, a complete list holding a red "No Doctors Found" item is
            ' written, and the loops add nothing.
            If dt.Rows.Count > 0 Then
                csv.AppendLine("<Ul>")
            End If
            If dt.Rows.Count = 0 Then
                csv.AppendLine("<Ul>")
                csv.AppendLine("<li><span style='color:red'>No Doctors Found</span></li>")
                csv.AppendLine("</Ul>")
            End If

            If Request("ctrlId") <> "" Then

                For Each row As DataRow In dt.Rows
                    ' Single quotes in the doctor's name are escaped with a backslash so the name
                    ' stays inside its quoted JavaScript argument. The visible text is the name
                    ' with sWord highlighted.
                    csv.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRefDoctor('" & row("DocName").ToString.Replace("'", "\'") & "','" & Request("ctrlId") & "','" & row("DoCode") & "');"">" & GenFunction.HighlightWord(row("DocName").ToString(), sWord) & "</a></li>")
                Next
            Else
                For Each row As DataRow In dt.Rows
                    csv.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRefDoctor('" & row("DocName").ToString.Replace("'", "\'") & "','" & row("DoCode") & "');"">" & GenFunction.HighlightWord(row("DocName").ToString(), sWord) & "</a></li>")
                Next
            End If


            ' The closing tag is added only for a non-empty result, because the empty branch above
            ' has already closed its own list.
            If dt.Rows.Count > 0 Then
                csv.AppendLine("</Ul>")
            End If
            Response.Write(csv.ToString())

        Catch ex As Exception
            Dim objGenFunction As GenFunction = New GenFunction()
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub

#End Region

#Region "EMR NEW"

    ''' <summary>
    ''' Builds the radiology procedure pop-up from the request values PeCode, Menutype, LeftRight,
    ''' DoCode and fav. It adds a close button, groups the procedures under coloured headings, and
    ''' makes each entry call OrderProcedure with its descriptions, codes and the duplicate flag.
    ''' </summary>
    Private Sub EMR_GetRadiologyMenu()
        Dim objGraphicalRadiologyBLL As GraphicalRadiologyBLL = New GraphicalRadiologyBLL()
        Dim dt As DataTable = New DataTable()
        Dim sBuilder = New StringBuilder()
        Dim blnFav As Boolean
        Dim strGroup = ""
        blnFav = False
        Try
            ' Only the exact value "1" turns on the favourites filter; any other value, or none,
            ' leaves it off.
            If Request("fav") = "1" Then
                blnFav = True
            Else
                blnFav = False
            End If

            dt = objGraphicalRadiologyBLL.GetRadiologyMenu(Request("PeCode"), Request("Menutype"), Request("LeftRight"), blnFav, Request("DoCode"))
            If dt.Rows.Count > 0 Then
                sBuilder.AppendLine("<div style='font-weight: bold; color: white;'>")
                sBuilder.AppendLine("<img src='../Img/boxclose.png' id='btnCloseMenu' title='Close' class='BoxClose' style='background-color: rgba(255, 255, 255, 0.66);' /></div>")
                sBuilder.AppendLine("<Ul>")
            End If
            For Each item As DataRow In dt.Rows
                ' A heading is written whenever pec_desc differs from the previous row's group.
                ' The first row always gets a heading because strGroup starts empty, and rows of
                ' one group that are not adjacent produce repeated headings.
                If strGroup <> item("pec_desc") Then
                    sBuilder.AppendLine("<li><span style='color:rgb(255, 193, 7);font-weight: bold;'>" & item("pec_desc") & "</span></li>")
                End If
                ' poc_desc has its single quotes backslash-escaped so it fits in the JavaScript
                ' string argument. The data-pocode and data-pecode attributes also expose the
                ' codes on the list item itself.
                sBuilder.AppendLine("<li data-pocode='" & item("po_code") & "' data-pecode='" & item("pe_code") & "'><a href='javascript:void(0)' onclick=""javascript:OrderProcedure('" & item("PRC_DESC") & "','" & item("pec_desc") & "','" & item("poc_desc").ToString.Replace("'", "\'") & "','" & item("po_code") & "','" & item("pe_code") & "','" & item("pd_code") & "','" & item("PEC_Allowduplicate") & "');"">" & item("poc_desc").ToString & "</a></li>")
                strGroup = item("pec_desc")
            Next
            If dt.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            Dim objGenFunction As GenFunction = New GenFunction()
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Lists the surgical procedures of a department whose description contains sWord. ctrlId is
    ''' added as a third InsertSurProcedures argument only when the request supplies it.
    ''' </summary>
    Private Sub EMR_GetSurProcedures(ByVal sWord As String, ByVal Dp_Code As String)
        Dim objemrBLL As OperationNotesBLL = New OperationNotesBLL()
        Dim dtSourseofInformation As DataTable = New DataTable()
        Dim sBuilder = New StringBuilder()
        Dim strFilter As String = ""

        Try

            If sWord <> "" Then
                ' Builds an extra SQL condition matching SRC_DESC anywhere in the upper-cased
                ' word, with single quotes doubled to stay inside the SQL literal. For example,
                ' "o'neil" becomes " and SRC_DESC like '%O''NEIL%'". An empty word leaves the
                ' filter empty, and the raw word is also passed on separately.
                strFilter = " and " & "SRC_DESC" & " like " & "'%" & sWord.ToUpper.Replace("'", "''") & "%'"
            End If

            dtSourseofInformation = objemrBLL.GetSurProceduresByDpCode(Dp_Code, strFilter, sWord)

            If dtSourseofInformation.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            ' Both branches write the same items; they differ only in whether ctrlId is appended.
            If Request("ctrlId") <> "" Then
                For Each item As DataRow In dtSourseofInformation.Rows
                    sBuilder.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSurProcedures('" & item("SRC_DESC").ToString.Replace("'", "\'") & "','" & item("SR_CODE") & "','" & Request("ctrlId") & "');"">" & GenFunction.HighlightWord(item("SRC_DESC").ToString(), sWord) & "</a></li>")
                Next
            Else
                For Each item As DataRow In dtSourseofInformation.Rows
                    sBuilder.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSurProcedures('" & item("SRC_DESC").ToString.Replace("'", "\'") & "','" & item("SR_CODE") & "');"">" & GenFunction.HighlightWord(item("SRC_DESC").ToString(), sWord) & "</a></li>")
                Next
            End If

            If dtSourseofInformation.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            Dim objGenFunction As GenFunction = New GenFunction()
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Writes the source-of-information entries matching sWord as links that call
    ''' InsertSourceOfInformation with the description and code. An empty result writes an empty
    ''' response, and exceptions are logged.
    ''' </summary>
    Private Sub SourceOfInformation(ByVal sWord As String)
        Dim objGenFunction As GenFunction = New GenFunction()
        Dim objAppointment As AppointmentBLL = New AppointmentBLL()
        Dim dtSourseofInformation As DataTable = New DataTable()
        Dim sBuilder = New StringBuilder()

        Try

            dtSourseofInformation = objAppointment.GetSourceOfInformation(sWord)
            If dtSourseofInformation.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            For Each item As DataRow In dtSourseofInformation.Rows
                sBuilder.AppendLine("<li><a href=""javascript:InsertSourceOfInformation('" & item("IS_DESC") & "','" & item("IS_CODE") & "');"">" & GenFunction.HighlightWord(item("IS_DESC").ToString(), sWord) & "</a></li>")
            Next
            If dtSourseofInformation.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as SourceOfInformation but for agents: AGC_NAME is highlighted and passed
    ''' with AG_CODE to InsertAgentInformation.
    ''' </summary>
    Private Sub AgentName(ByVal sWord As String)
        Dim objGenFunction As GenFunction = New GenFunction()
        Dim objAppointment As AppointmentBLL = New AppointmentBLL()
        Dim dtAgentName As DataTable = New DataTable()
        Dim sBuilder = New StringBuilder()

        Try

            dtAgentName = objAppointment.GetAgentName(sWord)
            If dtAgentName.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            For Each item As DataRow In dtAgentName.Rows
                sBuilder.AppendLine("<li><a href=""javascript:InsertAgentInformation('" & item("AGC_NAME") & "','" & item("AG_CODE") & "');"">" & GenFunction.HighlightWord(item("AGC_NAME").ToString(), sWord) & "</a></li>")
            Next
            If dtAgentName.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds or removes a radiology favourite for a doctor according to sMode, then writes "1" or
    ''' "0" as the response body from the BLL result. On an exception it writes the exception
    ''' message instead and returns False. Otherwise it returns True even when the BLL result was
    ''' false, so the return value only reports whether an exception occurred.
    ''' </summary>
    Private Function RadiologyOrganFav(ByVal PdCode As String, ByVal DoCode As String, ByVal sMode As String) As Boolean
        Dim objGraphicalRadiologyBLL As GraphicalRadiologyBLL = New GraphicalRadiologyBLL()
        Dim bolResult As Boolean
        Try
            bolResult = objGraphicalRadiologyBLL.AddRemoveFavourites(PdCode, DoCode, sMode)
            If bolResult = True Then
                Response.Write("1")
            Else
                Response.Write("0")
            End If
        Catch ex As Exception
            Response.Write(ex.Message)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "Diagnosis"

    ''' <summary>
    ''' Lists a department's specialities that match sFilter, highlighting each search word the same
    ''' way as CSSD_GetSterilizedKits. Unlike that method, the filter is not upper-cased first.
    ''' </summary>
    Private Sub EMR_GetSpeciality(ByVal dpcode As String, ByVal sFilter As String)
        Dim objGenFunction As GenFunction = New GenFunction()
        Dim objDBDoctor As DoctorBLL = New DoctorBLL()
        Dim dt As DataTable = New DataTable()
        Dim sb As StringBuilder = New StringBuilder()
        Dim desc As String = ""
        Dim strID As String = ""
        ' Any exception in this block is discarded with no log entry and no response text; the
        ' Finally block still disposes the table.
        Try

            Dim searchVal() As String

            dt = objDBDoctor.EMR_GetSpeciality(dpcode, sFilter)

            ' A missing ctrlId leaves strID empty. The IsNullOrEmpty test below therefore sends
            ' both a missing and an empty ctrlId to the two-argument InsertSpeciality call.
            If Not IsNothing(Request("ctrlId")) Then
                strID = Request("ctrlId")
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In dt.Rows
                searchVal = sFilter.Split(" "c)
                desc = dr("SPC_DESC").ToString
                For str As Integer = 0 To searchVal.Count - 1
                    If searchVal(str).Length > 0 Then
                        desc = GenFunction.HighlightWord(desc, searchVal(str), "<<{0}>>")
                    End If
                Next
                desc = desc.Replace("<<", "<span style='color:red'>")
                desc = desc.Replace(">>", "</span>")

                If Not String.IsNullOrEmpty(strID) Then
                    ' The code and description are trimmed and passed raw, while the link text
                    ' uses the highlighted desc.
                    sb.AppendLine("<li><a href=""javascript:InsertSpeciality('" & dr("SP_CODE").ToString.Trim() & "','" & dr("SPC_DESC").ToString.Trim() & "','" & strID & "');"">" & desc & "</a></li>")
                Else
                    sb.AppendLine("<li><a href=""javascript:InsertSpeciality('" & dr("SP_CODE").ToString.Trim() & "','" & dr("SPC_DESC").ToString.Trim() & "');"">" & desc & "</a></li>")
                End If

            Next

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())

        Catch ex As Exception

        Finally
            dt.Dispose()
        End Try
    End Sub

#End Region


End Class
