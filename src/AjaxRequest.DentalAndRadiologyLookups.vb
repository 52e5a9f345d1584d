' Serves autocomplete and picker fragments for the dental and radiology screens. Each private
' routine queries one business-layer lookup and turns every returned row into an HTML list item
' whose anchor calls a client-side JavaScript function with that row's fields. Row values pass
' through JsArg before they are placed inside the single-quoted onclick arguments, and the visible
' text passes through HighlightText. The routines share no state: each builds its own
' StringBuilder and writes to the response once, after its loop ends. On failure a routine logs
' the method name and raw URL instead of rethrowing, so the response gets no fragment.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.UI
Imports Cylaza.Core.Log.Logging
Imports System.IO
Imports System.Web
Imports System.Data.SqlClient
Imports System.Data
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Text
Imports System.Web.Security.AntiXss
Imports System.Security.Cryptography

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' HTML-encodes both the row value and the search term before handing them to
    ''' GenFunction.HighlightWord, so matching runs on encoded text and markup in the data is not
    ''' emitted raw. Convert.ToString turns DBNull or Nothing into an empty string, so null columns
    ''' render as blank text.
    ''' </summary>
    Private Shared Function HighlightText(ByVal value As Object, ByVal sWord As String) As String
        Return GenFunction.HighlightWord(HttpUtility.HtmlEncode(Convert.ToString(value)), HttpUtility.HtmlEncode(sWord), "")
    End Function

#Region "NS User List Load"

    ''' <summary>
    ''' Writes a user picker list for sWord. Rows come from NSProcedureBLL.GetUsers with an empty
    ''' second argument.
    ''' </summary>
    Private Sub LoadUsersList(ByVal sWord As String)
        Dim objNSprocedure As New NSProcedureBLL
        Dim dtUser As DataTable
        dtUser = New DataTable
        Dim HtmlString As New System.Text.StringBuilder
        Try
            dtUser = objNSprocedure.GetUsers(sWord, "")
            ' The list wrapper opens only when rows exist; with zero rows the response body stays
            ' empty, and the caller must treat an empty body as "no matches".
            If dtUser.Rows.Count > 0 Then HtmlString.AppendLine("<Ul>")
            For Each drow As DataRow In dtUser.Rows
                ' Len of a missing request value is 0, so the CtrlID branch runs only when the
                ' caller supplies a non-empty control id. In that case the display name comes from
                ' Realname, and the id is sent back as a third SetUserValues argument. Otherwise
                ' USC_NAME is shown and only two arguments are passed.
                If Len(Request("CtrlID")) > 0 Then
                    HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SetUserValues('" & JsArg(drow("Realname")) & "','" & JsArg(drow("US_CODE")) & "','" & JsArg(Request("CtrlID")) & "');"">" & HighlightText(drow("Realname"), sWord) & "</a></li>")
                Else
                    HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SetUserValues('" & JsArg(drow("USC_NAME")) & "','" & JsArg(drow("US_CODE")) & "');"">" & HighlightText(drow("USC_NAME"), sWord) & "</a></li>")
                End If
            Next
            If dtUser.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            ' Output is written only after the whole list is built, so an exception inside the
            ' loop leaves nothing half-written in the response.
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            ' Exceptions are logged, not rethrown, so the client receives an empty fragment rather
            ' than an error page.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Get Tooth Name"

    ''' <summary>
    ''' Lists tooth names for a procedure code, filtered by sWord. Each item sends description, code
    ''' and alias to InsertToothName.
    ''' </summary>
    Private Sub GetToothName(ByVal pdcCode As String, Optional ByVal sWord As String = "")
        Dim objDentalBLL As New DentalOrderingBLL
        Dim dtToothName As New DataTable
        Dim HtmlString As New System.Text.StringBuilder
        Try
            dtToothName = objDentalBLL.GetToothName(pdcCode, sWord, "N")
            If dtToothName.Rows.Count > 0 Then HtmlString.AppendLine("<Ul>")
            For Each drow As DataRow In dtToothName.Rows
                HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertToothName('" & JsArg(drow("PDC_DESC")) & "','" & JsArg(drow("PD_CODE")) & "','" & JsArg(drow("PDC_ALIAS")) & "');"">" & HighlightText(drow("PDC_DESC"), sWord) & "</a></li>")
            Next
            If dtToothName.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Builds the dental category menu. Unlike the other lookups, it takes no search term and
    ''' prepends a header holding a close-button image (id btnCloseMenu) before the list.
    ''' </summary>
    Private Sub EMR_GetDentalCategory()
        Dim objDentalBLL As New DentalOrderingBLL
        Dim dtCategory As New DataTable
        Dim HtmlString As New StringBuilder
        Dim sCategory As String = ""
        Dim IsFavorite As Boolean = False

        Try
            ' Only the exact value "1" sets the flag; a missing or any other value leaves it
            ' False.
            If Request("fav") = "1" Then
                IsFavorite = True
            Else
                IsFavorite = False
            End If

            dtCategory = objDentalBLL.GetDentalCategory()
            If dtCategory.Rows.Count > 0 Then
                ' The header and close button are emitted only with the list, so an empty category
                ' table yields an empty response rather than a bare close button.
                HtmlString.AppendLine("<div style='font-weight: bold; color: white;'>")
                HtmlString.AppendLine("<img src='../Img/boxclose.png' id='btnCloseMenu' title='Close' class='BoxClose' style='background-color: rgba(255, 255, 255, 0.66);' /></div>")
                HtmlString.AppendLine("<Ul>")
            End If

            For Each drow As DataRow In dtCategory.Rows
                ' DC_CODE is also exposed as a data-dccode attribute, encoded with
                ' HtmlAttributeEncode, so client script can find an item by code. Each description
                ' is highlighted against itself rather than against a request term.
                HtmlString.AppendLine("<li data-dccode='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(drow("DC_CODE"))) & "'><a href='javascript:void(0)' onclick=""javascript:OrderProcedure('" & JsArg(drow("DCC_DESC")) & "','" & JsArg(drow("DC_CODE")) & "');"">" & HighlightText(drow("DCC_DESC"), Convert.ToString(drow("DCC_DESC"))) & "</a></li>")
            Next
            If dtCategory.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#Region "Radiology Type"
    ''' <summary>
    ''' Radiology type lookup. Each item calls InsertRadTypes with description and code.
    ''' </summary>
    Private Sub GetRadiologyType(Optional ByVal sWord As String = "")
        Dim objRad As New RadiologyResultBLL
        Dim dtType As DataTable
        dtType = New DataTable
        Dim HtmlString As New System.Text.StringBuilder
        Try
            dtType = objRad.GetRadiologyTypes(sWord)
            If dtType.Rows.Count > 0 Then HtmlString.AppendLine("<Ul>")
            For Each drow As DataRow In dtType.Rows
                HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRadTypes('" & JsArg(drow("PRC_DESC")) & "','" & JsArg(drow("PRC_CODE")) & "');"">" & HighlightText(drow("PRC_DESC"), sWord) & "</a></li>")
            Next
            If dtType.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Radiology Description"
    ''' <summary>
    ''' Radiology description lookup. Its client call carries four values in fixed order
    ''' (description, alias, code, status), and InsertRadDesc must read them in that order.
    ''' </summary>
    Private Sub GetRadiologyDescription(Optional ByVal sWord As String = "")
        Dim objRad As New RadiologyResultBLL
        Dim dtType As DataTable
        dtType = New DataTable
        Dim HtmlString As New System.Text.StringBuilder
        Try
            dtType = objRad.GetRadiologyDescriptions(sWord)
            If dtType.Rows.Count > 0 Then HtmlString.AppendLine("<Ul>")
            For Each drow As DataRow In dtType.Rows
                HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRadDesc('" & JsArg(drow("PEC_DESC")) & "','" & JsArg(drow("PEC_ALIAS")) & "','" & JsArg(drow("PE_CODE")) & "','" & JsArg(drow("PEC_STATUS")) & "');"">" & HighlightText(drow("PEC_DESC"), sWord) & "</a></li>")
            Next
            If dtType.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Get Organ Details"
    ''' <summary>
    ''' Lists active organs matching sWord. Each item passes description and code to InsertOrgans.
    ''' </summary>
    Private Sub GetOrganDetails(Optional ByVal sWord As String = "")
        Dim objRad As New RadiologyResultBLL
        Dim dtType As DataTable
        dtType = New DataTable
        Dim HtmlString As New System.Text.StringBuilder
        Try
            dtType = objRad.GetActiveOrgans(sWord)
            If dtType.Rows.Count > 0 Then HtmlString.AppendLine("<Ul>")
            For Each drow As DataRow In dtType.Rows
                HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertOrgans('" & JsArg(drow("POC_DESC")) & "','" & JsArg(drow("PO_CODE")) & "');"">" & HighlightText(drow("POC_DESC"), sWord) & "</a></li>")
            Next
            If dtType.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Get Dental Category"
    ''' <summary>
    ''' Searchable dental category list, distinct from the menu built by EMR_GetDentalCategory: no
    ''' header, and items call InsertDentalCategory with description, alias and code.
    ''' </summary>
    Private Sub GetDentalCategory(Optional ByVal sWord As String = "")
        Dim objDentalBLL As New DentalOrderingBLL
        Dim dtCategory As New DataTable
        Dim HtmlString As New System.Text.StringBuilder
        Try
            ' In VB, a string compared with Nothing is equal when it is Nothing or empty, so this
            ' turns a missing term into an empty string before the business call and the
            ' highlight.
            If sWord = Nothing Then sWord = ""
            dtCategory = objDentalBLL.GetDentalCategories(sWord, "N")
            If dtCategory.Rows.Count > 0 Then HtmlString.AppendLine("<Ul>")
            For Each drow As DataRow In dtCategory.Rows
                HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDentalCategory('" & JsArg(drow("DCC_DESC")) & "','" & JsArg(drow("DCC_ALIAS")) & "','" & JsArg(drow("DC_CODE")) & "');"">" & HighlightText(drow("DCC_DESC"), sWord) & "</a></li>")
            Next
            If dtCategory.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Get Active Procedures"

    ''' <summary>
    ''' Active dental procedures from DentalOrderingBLL, with the same Nothing-to-empty
    ''' normalisation as the category lookup.
    ''' </summary>
    Private Sub GetActiveProcedures(Optional ByVal sWord As String = "")
        Dim objDentalBLL As New DentalOrderingBLL
        Dim dtProcedure As New DataTable
        Dim HtmlString As New System.Text.StringBuilder
        Try
            If sWord = Nothing Then sWord = ""
            dtProcedure = objDentalBLL.GetActiveProcedures(sWord)
            If dtProcedure.Rows.Count > 0 Then HtmlString.AppendLine("<Ul>")
            For Each drow As DataRow In dtProcedure.Rows
                HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProcedures('" & JsArg(drow("PDC_DESC")) & "','" & JsArg(drow("PD_CODE")) & "');"">" & HighlightText(drow("PDC_DESC"), sWord) & "</a></li>")
            Next
            If dtProcedure.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Radiology Procedure"

    ''' <summary>
    ''' Radiology procedure lookup. It emits the same InsertProcedures(description, code) call as
    ''' GetActiveProcedures, so one client handler serves both, but its rows come from
    ''' RadiologyResultBLL and sWord is passed on without normalisation.
    ''' </summary>
    Private Sub GetProcedureDetails(Optional ByVal sWord As String = "")
        Dim objRad As New RadiologyResultBLL
        Dim dtProcedure As DataTable
        dtProcedure = New DataTable
        Dim HtmlString As New System.Text.StringBuilder
        Try
            dtProcedure = objRad.GetActiveProcedureList(sWord)
            If dtProcedure.Rows.Count > 0 Then HtmlString.AppendLine("<Ul>")
            For Each drow As DataRow In dtProcedure.Rows
                HtmlString.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProcedures('" & JsArg(drow("PDC_DESC")) & "','" & JsArg(drow("PD_CODE")) & "');"">" & HighlightText(drow("PDC_DESC"), sWord) & "</a></li>")
            Next
            If dtProcedure.Rows.Count > 0 Then HtmlString.AppendLine("</Ul>")
            Response.Write(HtmlString.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
