Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.IO
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Data.SqlClient
Imports Cylaza.Mediware.Security
Imports System.Web.UI.WebControls

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Searches extra food items for Searchval and writes an HTML list straight to the response
    ''' instead of returning a value. Each entry calls the client function InsertExtraFoodTypeList
    ''' with the description, the code and an allow flag. dgcode and CsCode go to the lookup with
    ''' the search text, and the second lookup argument is always passed empty.
    ''' </summary>
    Private Sub NS_GetExtraFoodTypeList(Optional ByVal Searchval As String = "", Optional ByVal dgcode As String = "", Optional ByVal CsCode As String = "")

        Dim bIpm As New InPatDietBookingBLL
        Dim oDtExtraFoodTypeList As New DataTable
        Dim oDTParams As New DataTable
        Dim sbExtraFoodType As New StringBuilder
        Dim strAllow As String
        Dim objDietary As New DiataryBLL
        Dim bIsExtradefcharg As String
        Dim bIsChargable As String
        Try
            oDtExtraFoodTypeList = bIpm.GetExtraFoodTypeList(Searchval, "", dgcode, CsCode)
            oDTParams = objDietary.LoadParameters()

            ' Only the first parameter row is read. A null DPC_PTDIETCHARGEWITHROOM counts as "N"
            ' and a null DPC_PTEXTRAITEMDEFCHARGABLE counts as "Y". So "Y" and "N" set strAllow to
            ' "N", while "Y" and null leave it unset. An unset strAllow is Nothing and
            ' concatenates as an empty third argument.
            If Not IsNothing(oDTParams) AndAlso oDTParams.Rows.Count > 0 Then
                bIsChargable = If(IsDBNull(oDTParams.Rows(0).Item("DPC_PTDIETCHARGEWITHROOM")), "N", oDTParams.Rows(0).Item("DPC_PTDIETCHARGEWITHROOM"))
                bIsExtradefcharg = If(IsDBNull(oDTParams.Rows(0).Item("DPC_PTEXTRAITEMDEFCHARGABLE")), "Y", oDTParams.Rows(0).Item("DPC_PTEXTRAITEMDEFCHARGABLE"))
                If bIsChargable = "Y" AndAlso bIsExtradefcharg <> "Y" Then
                    strAllow = "N"
                End If
            End If

            If oDtExtraFoodTypeList.Rows.Count > 0 Then
                sbExtraFoodType.AppendLine("<Ul>")
                For Each dr As DataRow In oDtExtraFoodTypeList.Rows
                    ' EncodeScriptArgument wraps the description and the code so they can sit
                    ' inside the single-quoted script arguments of the onclick attribute. The
                    ' visible text highlights Searchval in both FdDesc and FdAlias, and the alias
                    ' appears in gray parentheses after the description.
                    sbExtraFoodType.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertExtraFoodTypeList('" & EncodeScriptArgument(dr.Item("FdDesc").ToString()) & "','" & EncodeScriptArgument(dr.Item("FdCode").ToString()) & "','" & strAllow & "');"">" & GenFunction.HighlightWord(dr.Item("FdDesc").ToString(), Searchval, "") & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(dr.Item("FdAlias").ToString(), Searchval, "") & ")</span></a></li>")
                Next
                sbExtraFoodType.AppendLine("</Ul>")
            Else
                ' An empty search result still produces a list, holding one red "No Data Found"
                ' entry, so the client always gets a list to show.
                sbExtraFoodType.AppendLine("<Ul>")
                sbExtraFoodType.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sbExtraFoodType.AppendLine("</Ul>")
            End If
            Response.Write(sbExtraFoodType.ToString())
        Catch ex As Exception
            ' On failure the exception message goes to the response in place of the list, so the
            ' client sees it as the lookup result.
            Response.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists doctors whose DOC_NAME contains sWord and writes them as entries that call
    ''' InsertDoctor2. The filter text is built here and passed to DoctorBLL.GetDatatable.
    ''' </summary>
    Private Sub NS_StoreList(ByVal sWord As String)
        Dim oDr As DataRow
        Dim boDoctor As New DoctorBLL
        Dim oDt As New DataTable
        Dim sbItem As New StringBuilder
        Dim AParam As String
        Dim objGenFun As GenFunction
        Try

            ' When the request carries DoCode, results are narrowed to doctors with the same
            ' SP_CODE as that doctor through a subquery. Single quotes are doubled so each value
            ' stays one SQL literal. sWord is upper-cased and wrapped in %, so "ra" becomes
            ' DOC_NAME like '%RA%'.
            If Request("DoCode") <> "" Then
                AParam = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' AND A.SP_CODE=(select SP_CODE from DOCTOR where DOCTOR.DO_CODE='" & Request("DoCode").Trim.Replace("'", "''") & "')"
            Else
                AParam = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%'"
            End If

            oDt = boDoctor.GetDatatable(AParam, "", "", "")
            ' An empty result writes nothing here: no list tags and no "No Data Found" entry. The
            ' client gets an empty response.
            If oDt.Rows.Count > 0 Then
                sbItem.AppendLine("<Ul>")
            End If

            ' With ctrlId present, the encoded control id is the second argument of InsertDoctor2
            ' and DoCode is the third. Without it, DoCode is the second argument, so the client
            ' tells the two forms apart by argument count.
            If Request("ctrlId") <> "" Then
                For Each oDr In oDt.Rows
                    sbItem.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor2('" & oDr("DocName") & "','" & EncodeScriptArgument(Request("ctrlId")) & "','" & oDr("DoCode") & "');"">" & GenFunction.HighlightWord(oDr("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each oDr In oDt.Rows
                    sbItem.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor2('" & oDr("DocName") & "','" & oDr("DoCode") & "');"">" & GenFunction.HighlightWord(oDr("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If oDt.Rows.Count > 0 Then
                sbItem.AppendLine("</Ul>")
            End If
            Response.Write(sbItem.ToString)
        Catch ex As Exception
            ' Failures are logged with the method name, the message and the raw URL rather than
            ' echoed. Response.Write runs last, so a failure leaves the response empty.
            objGenFun = New GenFunction()
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists intake/output items matching Searchval for the given InOutType. Each entry calls
    ''' InsertInOutList with the item name, IT_NO and the double-verification flag.
    ''' </summary>
    Private Sub NS_GetInOutItemList(ByVal Searchval As String, Optional ByVal InOutType As String = "")
        Dim boIntakeOutput As New IntakeOutputBLL
        Dim oDT As New DataTable
        Dim sbInOut As New StringBuilder
        Dim strDoubleVerify As String = ""
        Dim strInfusion As String = "N"

        Try

            ' The infusion filter defaults to "N". A non-empty Infusion request value replaces it,
            ' and the result is passed as the last lookup argument.
            If Len(Request("Infusion")) > 0 Then
                strInfusion = Request("Infusion")
            End If

            oDT = boIntakeOutput.GetInOutItem(Searchval, InOutType.Trim, "", "", "", strInfusion)
            If oDT.Rows.Count > 0 Then
                sbInOut.AppendLine("<Ul>")
                For Each dr As DataRow In oDT.Rows
                    ' AndAlso stops before the = "Y" test when IN_DOUBLEVERIFICATION is DBNull.
                    ' Both branches send the same three script arguments, and a null flag becomes
                    ' an empty string through ToString. The "Y" branch only adds the red
                    ' "(Verification Required)" label after the item text.
                    If Not IsDBNull(dr.Item("IN_DOUBLEVERIFICATION")) AndAlso dr.Item("IN_DOUBLEVERIFICATION") = "Y" Then
                        strDoubleVerify = " <span style='color:red;font-size: 10px;'>(Verification Required)</span>"
                        sbInOut.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInOutList('" & EncodeScriptArgument(dr.Item("ITEM").ToString()) & "','" & EncodeScriptArgument(dr.Item("IT_NO").ToString()) & "','" & EncodeScriptArgument(dr.Item("IN_DOUBLEVERIFICATION").ToString()) & "');"">" & HighlightedText(dr.Item("ITEM"), Searchval) & " " & strDoubleVerify & "</a></li>")
                    Else
                        sbInOut.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInOutList('" & EncodeScriptArgument(dr.Item("ITEM").ToString()) & "','" & EncodeScriptArgument(dr.Item("IT_NO").ToString()) & "','" & EncodeScriptArgument(dr.Item("IN_DOUBLEVERIFICATION").ToString()) & "');"">" & HighlightedText(dr.Item("ITEM"), Searchval) & "</a></li>")
                    End If
                Next
                sbInOut.AppendLine("</Ul>")
            Else
                sbInOut.AppendLine("<Ul>")
                sbInOut.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sbInOut.AppendLine("</Ul>")
            End If

            Response.Write(sbInOut.ToString)

        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub

    Private Sub NS_GetInOutItemListByField(ByVal Searchval As String, Optional ByVal FillField As String = "", Optional ByVal InOutKey As String = "")
        Dim boIntakeOutput As New IntakeOutputBLL
        Dim oDT As New DataTable
        Dim sbInOut As New StringBuilder
        Dim strFillField As String = ""

        Try
            strFillField = FillField
            ' FIFTHIN and FIFTHOUT are queried as FIRSTIN and FIRSTOUT. strFillField keeps the
            ' requested name, trimmed and upper-cased, for the client. So "FIFTHIN" searches
            ' FIRSTIN but returns 'FIFTHIN' as the third argument. The match is exact, so
            ' "fifthin" is queried unchanged yet still returned as 'FIFTHIN'.
            If FillField <> "" AndAlso FillField = "FIFTHIN" Then
                FillField = "FIRSTIN"
            End If

            If FillField <> "" AndAlso FillField = "FIFTHOUT" Then
                FillField = "FIRSTOUT"
            End If
            ' Only Searchval, the mapped field and InOutKey filter this lookup. InOutType and the
            ' infusion flag are passed empty.
            oDT = boIntakeOutput.GetInOutItem(Searchval, "", FillField, InOutKey, "", "")

            If oDT.Rows.Count > 0 Then
                sbInOut.AppendLine("<Ul>")
                For Each dr As DataRow In oDT.Rows
                    sbInOut.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInOutList('" & EncodeScriptArgument(dr.Item("ITEM").ToString()) & "','" & dr.Item("IT_NO") & "','" & strFillField.Trim.ToUpper & "');"">" & HighlightedText(dr.Item("ITEM"), Searchval) & "</a></li>")
                Next
                sbInOut.AppendLine("</Ul>")
            Else
                sbInOut.AppendLine("<Ul>")
                sbInOut.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sbInOut.AppendLine("</Ul>")
            End If
            Response.Write(sbInOut.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub

    Private Shared Function EncodeScriptArgument(ByVal value As String) As String
        ' JavaScriptStringEncode runs first so quotes and backslashes are escaped for a script
        ' string literal. HtmlAttributeEncode then makes the result fit a quoted HTML attribute.
        ' The order matters because the browser HTML-decodes the attribute before running the
        ' script.
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value))
    End Function

    Public Function DBNR(ByVal getValue As VariantType, ByVal ReturnValue As VariantType) As VariantType
        If Not IsDBNull(getValue) Then
            Return getValue
        Else
            Return ReturnValue
        End If
    End Function

    ''' <summary>
    ''' Lists dosage frequencies matching sWord as entries calling InsertFrequency with DSC_ALIAS,
    ''' FM_CODE, DS_CODE, QTY and firstDose. When controlId is present, its encoded value is
    ''' inserted as the fifth argument, before firstDose.
    ''' </summary>
    Private Sub NS_FrequencyList(ByVal sWord As String)
        Dim oDr As DataRow
        Dim boDrug As New DrugBLL
        Dim oDst As New DataTable
        Dim sbItem As New StringBuilder
        Dim objGenFun As GenFunction
        Try

            oDst = boDrug.GetDosageFrequencyList(sWord)
            ' List tags are written only when rows exist, so an empty result gives an empty
            ' response.
            If oDst.Rows.Count > 0 Then
                sbItem.AppendLine("<Ul>")
            End If

            If Request("controlId") <> "" Then
                For Each oDr In oDst.Rows
                    sbItem.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertFrequency('" & oDr("DSC_ALIAS") & "','" & oDr("FM_CODE") & "','" & oDr("DS_CODE") & "','" & oDr("QTY") & "','" & EncodeScriptArgument(Request("controlId")) & "','" & oDr("firstDose") & "');"">" & GenFunction.HighlightWord(oDr("DSC_ALIAS").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each oDr In oDst.Rows
                    sbItem.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertFrequency('" & oDr("DSC_ALIAS") & "','" & oDr("FM_CODE") & "','" & oDr("DS_CODE") & "','" & oDr("QTY") & "','" & oDr("firstDose") & "');"">" & GenFunction.HighlightWord(oDr("DSC_ALIAS").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If oDst.Rows.Count > 0 Then
                sbItem.AppendLine("</Ul>")
            End If
            Response.Write(sbItem.ToString)
        Catch ex As Exception
            objGenFun = New GenFunction()
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists procedure frequencies matching sWord as entries calling InsertProcedureFrequency with
    ''' FMC_DESC and FM_CODE. The encoded controlId is added as a third argument when the request
    ''' has one. An empty result writes nothing.
    ''' </summary>
    Private Sub NS_ProceudreFrequencyList(ByVal sWord As String)
        Dim boProcedure As New NSProcedureBLL
        Dim oDt As New DataTable
        Dim sbItem As New StringBuilder
        Dim oDr As DataRow
        Dim objGenFun As GenFunction
        Try
            oDt = boProcedure.GetProcedureFrequencyList(sWord)

            If oDt.Rows.Count > 0 Then
                sbItem.AppendLine("<Ul>")
            End If

            If Request("controlId") <> "" Then
                For Each oDr In oDt.Rows
                    sbItem.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProcedureFrequency('" & oDr("FMC_DESC") & "','" & oDr("FM_CODE") & "','" & EncodeScriptArgument(Request("controlId")) & "');"">" & GenFunction.HighlightWord(oDr("FMC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each oDr In oDt.Rows
                    sbItem.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProcedureFrequency('" & oDr("FMC_DESC") & "','" & oDr("FM_CODE") & "');"">" & GenFunction.HighlightWord(oDr("FMC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If oDt.Rows.Count > 0 Then
                sbItem.AppendLine("</Ul>")
            End If
            Response.Write(sbItem.ToString)
        Catch ex As Exception
            ' Failures are logged with the method name and the raw URL. Nothing reaches the client
            ' because the write happens last.
            objGenFun = New GenFunction()
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
