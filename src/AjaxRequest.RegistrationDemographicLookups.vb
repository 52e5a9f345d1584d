' Builds HTML fragments for type-ahead dropdowns on registration forms and writes each one
' straight into the response. Every lookup method follows the same path: ask a business-layer
' object for rows matching the typed word, render one list item per row, and wrap the items in a
' single list only when rows came back. Each item's link calls a client-side Insert function with
' the row's code and description, and the order of those arguments differs from method to method.
' The two shared helpers do all the encoding, and exceptions are logged through
' GenFunction.AddToLogFile with the method name and raw URL.
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Domain.Constants
Imports Cylaza.Sysatro.CAS.Domain.Enum
Imports System.Data.SqlClient
Imports DUtils.Utils
Imports CylazaFx40.Sysatro.Security.DBHandler
Imports CylazaFx40.Sysatro.Security.Utils

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Encodes in two layers, in the reverse of the order the browser undoes them.
    ''' JavaScriptStringEncode escapes quotes and backslashes for the single-quoted script literal,
    ''' and HtmlAttributeEncode protects the surrounding double-quoted href. A javascript: URL is
    ''' percent-decoded before it runs, so every % becomes the script escape \x25, which still
    ''' yields %. For example, O'Brien becomes O\'Brien and 50% becomes 50\x25. Convert.ToString
    ''' turns a DBNull column into an empty string.
    ''' </summary>
    Private Shared Function ScriptArg(ByVal value As Object) As String
        Return System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(value)).Replace("%", "\x25"))
    End Function

    ''' <summary>
    ''' Encodes both the text and the search word before highlighting, so matching runs on the same
    ''' encoded form. The word A&amp;B must become A&amp;amp;B to match the encoded text
    ''' A&amp;amp;B.
    ''' </summary>
    Private Shared Function HighlightedText(ByVal text As Object, ByVal word As String) As String
        Return GenFunction.HighlightWord(System.Web.HttpUtility.HtmlEncode(Convert.ToString(text)), System.Web.HttpUtility.HtmlEncode(word), "")
    End Function


    ''' <summary>
    ''' Despite the parameter name, the value is used as a search term for medicine categories. It
    ''' is upper-cased only for the query; the raw value is the one passed for highlighting. No rows
    ''' produce an empty response.
    ''' </summary>
    Private Sub EMR_LoadCertificate(ByVal PatientNo As String)
        Dim PatientBLL As New MedicineBLL
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder
        Try

            dt = PatientBLL.GetMedCategory(PatientNo.ToUpper)
            ' The opening and closing tags share the same row-count test, so an empty result
            ' writes no list at all.
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                ' InsertMedCategory receives the description first and the code second.
                htmlContent.AppendLine("<li><a href=""javascript:InsertMedCategory('" & ScriptArg(dr("MEDCATDESC")) & "','" & ScriptArg(dr("MEDCATCODE")) & "');"">" & HighlightedText(dr("MEDCATDESC"), PatientNo) & "</a></li>")

            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())

        Catch Ex As Exception
            Dim GF As New GenFunction
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' NC_Code is passed through to GetNationality and defaults to an empty string.
    ''' </summary>
    Private Sub EMR_NationalityList(ByVal sWord As String, Optional NC_Code As String = "")
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetNationality(sWord, "T", NC_Code)
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    ' The arguments are code first, then nation name, which is the reverse of most
                    ' other lookups here.
                    htmlContent.AppendLine("<li><a href=""javascript:InsertNationality('" & ScriptArg(dr("NC_CODE")) & "','" & ScriptArg(dr("NCC_NATION")) & "');"">" & HighlightedText(dr("NCC_NATION"), sWord) & "</a></li>")
                Next
            Else
                ' The outer tag guards skip when there are no rows, so this message carries its
                ' own list wrapper.
                htmlContent.AppendLine("<ul><li><a><span id='spnError' style='color:red'>No item found. Please choose from list.</span></a></li></ul>")
            End If
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub


    Private Sub BB_StateList(ByVal sWord As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            ' Request searches the query string, form, cookies and server variables. When NC_CODE
            ' is present, even as an empty value, states are filtered by that code and an empty
            ' flag. When it is absent, the "T" flag is used with no code.
            If Not IsNothing(Request("NC_CODE")) Then
                dt = BBLL.GetState(sWord, "", Request("NC_CODE"))
            Else
                dt = BBLL.GetState(sWord, "T", "")
            End If

            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    ' This InsertState call takes code, description and the row's NC_CODE.
                    ' EMR_GetState calls a function of the same name with description and code in
                    ' the opposite order, so each page's InsertState must match the lookup it
                    ' calls.
                    htmlContent.AppendLine("<li><a href=""javascript:InsertState('" & ScriptArg(dr("ST_CODE")) & "','" & ScriptArg(dr("ST_DESC")) & "','" & ScriptArg(dr("NC_CODE")) & "');"">" & HighlightedText(dr("ST_DESC"), sWord) & "</a></li>")
                Next
            Else
                htmlContent.AppendLine("<ul><li><a><span style='color:red'>No Data Available</span></a></li></ul>")
            End If

            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
            ' This is the only lookup that writes text back on failure. The list is written only
            ' at the end of the Try block, so after an exception this message is the whole
            ' response.
            Response.Write("Failed to load States .")
        End Try
    End Sub


    ''' <summary>
    ''' Districts are looked up by word alone. InsertDistEmirates receives the name first, then the
    ''' code, and an empty result writes nothing.
    ''' </summary>
    Private Sub EMR_DistrictList(ByVal sWord As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetDistrict(sWord)
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                htmlContent.AppendLine("<li><a href=""javascript:InsertDistEmirates('" & ScriptArg(dr("District")) & "','" & ScriptArg(dr("DistrictCode")) & "');"">" & HighlightedText(dr("District"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' City items come from GetRegion with the "T" flag and are rendered from the RGC_DESC and
    ''' RG_CODE columns.
    ''' </summary>
    Private Sub EMR_CityList(ByVal sWord As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetRegion(sWord, "T")
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                htmlContent.AppendLine("<li><a href=""javascript:InsertCity('" & ScriptArg(dr("RGC_DESC")) & "','" & ScriptArg(dr("RG_CODE")) & "');"">" & HighlightedText(dr("RGC_DESC"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' The "T" flag is always passed with an empty nation code, so unlike BB_StateList this method
    ''' ignores any NC_CODE in the request.
    ''' </summary>
    Private Sub EMR_GetState(ByVal sWord As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetState(sWord, "T", "")
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                htmlContent.AppendLine("<li><a href=""javascript:InsertState('" & ScriptArg(dr("ST_DESC")) & "','" & ScriptArg(dr("ST_CODE")) & "');"">" & HighlightedText(dr("ST_DESC"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Behaves like EMR_GetState but appends Ctrl as a third InsertState argument. Ctrl is encoded
    ''' the same way as the row values because it is embedded in the same script literal.
    ''' </summary>
    Private Sub TV_GetState(ByVal sWord As String, ByVal Ctrl As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetState(sWord, "T", "")
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                htmlContent.AppendLine("<li><a href=""javascript:InsertState('" & ScriptArg(dr("ST_DESC")) & "','" & ScriptArg(dr("ST_CODE")) & "','" & ScriptArg(Ctrl) & "');"">" & HighlightedText(dr("ST_DESC"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Orderby is passed to GetReligion unchanged and defaults to an empty string.
    ''' </summary>
    Private Sub EMR_ReligionList(ByVal sWord As String, Optional ByVal Orderby As String = "")
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetReligion(sWord, "T", Orderby)
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                ' The call sits in onclick rather than in a javascript: href, so no
                ' percent-decoding happens. The \x25 escape still evaluates to %.
                htmlContent.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertReligion('" & ScriptArg(dr("RELIGION")) & "','" & ScriptArg(dr("RELIGIONCODE")) & "');"">" & HighlightedText(dr("RELIGION"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Organisation names and codes go to InsertOrganisation with the name first.
    ''' </summary>
    Private Sub EMR_OrganisationList(ByVal sWord As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetOrganisation(sWord)
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                htmlContent.AppendLine("<li><a href=""javascript:InsertOrganisation('" & ScriptArg(dr("Organisation")) & "','" & ScriptArg(dr("OrganisationCode")) & "');"">" & HighlightedText(dr("Organisation"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Blood groups are rendered from BGRPNAME, and BLOODGROUPCODE is passed as the second
    ''' argument.
    ''' </summary>
    Private Sub EMR_BloodGroupList(ByVal sWord As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetBloodGroup(sWord)
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                htmlContent.AppendLine("<li><a href=""javascript:InsertBloodGroup('" & ScriptArg(dr("BGRPNAME")) & "','" & ScriptArg(dr("BLOODGROUPCODE")) & "');"">" & HighlightedText(dr("BGRPNAME"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The column names SorceInformation and SorceInfoCode must match the table returned by
    ''' GetSourceofInformation exactly.
    ''' </summary>
    Private Sub EMR_SourceInfoList(ByVal sWord As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetSourceofInformation(sWord)
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                ' Mixing + with & here gives the same string, because both operands are already
                ' strings.
                htmlContent.AppendLine("<li><a href=""javascript:InsertSourceInfo('" + ScriptArg(dr("SorceInformation")) + "','" & ScriptArg(dr("SorceInfoCode")) & "');"">" & HighlightedText(dr("SorceInformation"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same query as EMR_NationalityList with no nation code, but calls InsertFNationality
    ''' and writes nothing when no rows match.
    ''' </summary>
    Private Sub EMR_FNationalityList(ByVal sWord As String)
        Dim GF As New GenFunction
        Dim BBLL As New SettingsBLL()
        Dim dt As New DataTable()
        Dim htmlContent As New Text.StringBuilder

        Try
            dt = BBLL.GetNationality(sWord, "T", "")
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                htmlContent.AppendLine("<li><a href=""javascript:InsertFNationality('" & ScriptArg(dr("NC_CODE")) & "','" & ScriptArg(dr("NCC_NATION")) & "');"">" & HighlightedText(dr("NCC_NATION"), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then htmlContent.AppendLine("</Ul>")
            Response.Write(htmlContent.ToString())
        Catch Ex As Exception
            GF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + Ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub

End Class
