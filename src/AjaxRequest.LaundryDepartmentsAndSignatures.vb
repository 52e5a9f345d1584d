' Page handlers for the partial AjaxRequest class that answer autocomplete lookups for
' departments, nursing stations, laundry items, document numbers and employees, plus two handlers
' that stream a doctor's signature image. Each list handler writes an HTML <Ul> fragment straight
' into the response. It fetches a DataTable from a business-layer object, marks every
' space-separated filter word inside the displayed text, HTML-encodes that text, and turns the
' markers into red spans. Each item links to a client-side javascript function, and the text
' arguments pass through JsArg. Exceptions are caught and logged through GenFunction.AddToLogFile
' rather than rethrown.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Web.Script.Serialization
Imports System.Security.AccessControl
Imports System.Security.Principal

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "diet"


    ''' <summary>
    ''' Writes the department picker list. Only type "D" runs a query; any other type leaves dt as
    ''' the empty table created above, so the response gets an empty string. senderName does not
    ''' change the query, since both branches call GetDepartment with the same filter; it only
    ''' selects which javascript function the links call below.
    ''' </summary>
    Private Sub Get_Department(ByVal type As String, ByVal sFilter As String, ByVal senderName As String)
        Dim dt As New DataTable
        Dim stringbuilder As New StringBuilder
        Dim strListItemText As String = ""
        Dim blObj As New Cylaza.Mediware.CAS.Domain.HouseKeepingBLL
        Try
            sFilter = sFilter.ToUpper
            If type = "D" Then
                If senderName <> "NA" Then
                    dt = blObj.GetDepartment(sFilter)
                Else
                    dt = blObj.GetDepartment(sFilter)
                End If

            End If
            ' The <Ul> wrapper is written only when rows exist, and the matching check after the
            ' loop closes it, so the tags stay paired and an empty result writes nothing.
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("<Ul>")
            End If
            For Each dtRow As DataRow In dt.Rows

                ' The filter is split on single spaces, so "BED  SHEET" with two spaces yields
                ' "BED", "" and "SHEET", and the length check below skips the empty entry. The
                ' split does not depend on the row and gives the same words on each pass.
                Dim words As String() = sFilter.Split(New [Char]() {" "c})
                If type = "D" Then
                    strListItemText = dtRow("DPC_DESC").ToString()
                Else
                    strListItemText = dtRow("NSC_DESC").ToString()
                End If

                For i As Integer = 0 To words.Count - 1
                    If words(i).Length > 0 Then
                        ' Matches are wrapped in << >> while the text is still raw. HtmlEncode
                        ' then turns the markers into &lt;&lt; and &gt;&gt;, and only those are
                        ' swapped for span tags. Encoding before highlighting would make the
                        ' markers unfindable, and highlighting after the spans were added would
                        ' break the markup.
                        strListItemText = GenFunction.HighlightWord(strListItemText, words(i), "<<{0}>>")
                    End If
                Next

                strListItemText = HttpUtility.HtmlEncode(strListItemText)
                strListItemText = strListItemText.Replace("&lt;&lt;", "<span style='color:red'>")
                strListItemText = strListItemText.Replace("&gt;&gt;", "</span>")
                ' Three link shapes: with a real sender name the department code, description and
                ' sender go to InsertDepartmentNursingStation; "NA" means no sender, so
                ' InsertDepartments gets only code and description; the last branch renders
                ' nursing-station columns. Script arguments are trimmed, while the visible text
                ' keeps the untrimmed, highlighted description.
                If type = "D" And senderName <> "NA" Then

                    stringbuilder.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & JsArg(dtRow("DP_CODE").ToString().Trim()) & "','" & JsArg(dtRow("DPC_DESC").ToString().Trim()) & "','" & JsArg(senderName) & "');"">" & strListItemText & "</a></li>")
                ElseIf type = "D" And senderName = "NA" Then
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertDepartments('" & JsArg(dtRow("DP_CODE").ToString().Trim()) & "','" & JsArg(dtRow("DPC_DESC").ToString().Trim()) & "');"">" & strListItemText & "</a></li>")
                Else
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & JsArg(dtRow("NS_CODE").ToString().Trim()) & "','" & JsArg(dtRow("NSC_DESC").ToString().Trim()) & "','" & JsArg(senderName) & "');"">" & strListItemText & "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("</Ul>")
            End If

            ' The whole fragment is written in one call at the end, so an exception inside the
            ' loop leaves none of the list in the response.
            Response.Write(stringbuilder.ToString())

        Catch ex As Exception
            Dim genFunObj As New GenFunction
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Disposed in Finally so the table is released on both the success path and the
            ' logged-failure path.
            dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Streams a doctor's signature as the response body. The first row's sig column is written as
    ''' raw bytes. When the lookup returns no rows, the placeholder file img/NoImage16.png, resolved
    ''' relative to the request, is sent instead. Both paths set the content type before writing.
    ''' </summary>
    Private Sub GetDocSignature(ByVal docode As String)
        Dim blObj As New Cylaza.Mediware.CAS.Domain.DoctorBLL
        Dim dt As New DataTable
        Try
            dt = blObj.GetDoctorSignature(docode)
            If dt.Rows.Count > 0 Then
                Response.ContentType = "image/gif"
                Response.BinaryWrite(dt.Rows(0)("sig"))
            Else
                Response.ContentType = "image/gif"
                Response.WriteFile("img/NoImage16.png")
            End If
        Catch ex As Exception
            Dim genFunObj As New GenFunction
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as GetDocSignature, but the bytes come from GetDoctorSignatureforInvst, with the
    ''' same placeholder fallback and error logging.
    ''' </summary>
    Private Sub GetDocSignatureforInvst(ByVal docode As String)
        Dim blObj As New Cylaza.Mediware.CAS.Domain.DoctorBLL
        Dim dt As New DataTable
        Try
            dt = blObj.GetDoctorSignatureforInvst(docode)
            If dt.Rows.Count > 0 Then
                Response.ContentType = "image/gif"
                Response.BinaryWrite(dt.Rows(0)("sig"))
            Else
                Response.ContentType = "image/gif"
                Response.WriteFile("img/NoImage16.png")
            End If
        Catch ex As Exception
            Dim genFunObj As New GenFunction
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Assessment-Monitering"


    ''' <summary>
    ''' Same list builder as Get_Department, but backed by LaundryBLL and able to serve nursing
    ''' stations. For type "D", a real sender name queries GetDepartments with an empty second
    ''' argument, while "NA" passes "uniformRequestHRHOD" instead. Any other type calls
    ''' GetNurseStations with the filter in the second position and renders NS_CODE and NSC_DESC
    ''' rows.
    ''' </summary>
    Private Sub Assessment_GetDEPT_NSnames(ByVal type As String, ByVal sFilter As String, ByVal senderName As String)
        Dim dt As New DataTable
        Dim stringbuilder As New StringBuilder
        Dim strListItemText As String = ""
        Dim blObj As New Cylaza.Mediware.CAS.Domain.LaundryBLL
        Try
            sFilter = sFilter.ToUpper
            If type = "D" Then
                If senderName <> "NA" Then
                    dt = blObj.GetDepartments(sFilter, "")
                Else
                    dt = blObj.GetDepartments(sFilter, "uniformRequestHRHOD")
                End If
            Else
                dt = blObj.GetNurseStations("", sFilter)
            End If
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("<Ul>")
            End If
            For Each dtRow As DataRow In dt.Rows

                Dim words As String() = sFilter.Split(New [Char]() {" "c})
                If type = "D" Then
                    strListItemText = dtRow("DPC_DESC").ToString()
                Else
                    strListItemText = dtRow("NSC_DESC").ToString()
                End If

                ' Words are highlighted one after another on the same string, so a later word is
                ' matched against text that may already hold markers from an earlier one. The
                ' marker-to-span swap below follows the same scheme as in Get_Department.
                For i As Integer = 0 To words.Count - 1
                    If words(i).Length > 0 Then
                        strListItemText = GenFunction.HighlightWord(strListItemText, words(i), "<<{0}>>")
                    End If
                Next

                strListItemText = HttpUtility.HtmlEncode(strListItemText)
                strListItemText = strListItemText.Replace("&lt;&lt;", "<span style='color:red'>")
                strListItemText = strListItemText.Replace("&gt;&gt;", "</span>")
                ' The link choice mirrors the query choice: "NA" links go to InsertDepartments
                ' with two arguments, while other department links and all nursing-station links
                ' go to InsertDepartmentNursingStation with the sender name as the third argument.
                If type = "D" And senderName <> "NA" Then

                    stringbuilder.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & JsArg(dtRow("DP_CODE").ToString().Trim()) & "','" & JsArg(dtRow("DPC_DESC").ToString().Trim()) & "','" & JsArg(senderName) & "');"">" & strListItemText & "</a></li>")
                ElseIf type = "D" And senderName = "NA" Then
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertDepartments('" & JsArg(dtRow("DP_CODE").ToString().Trim()) & "','" & JsArg(dtRow("DPC_DESC").ToString().Trim()) & "');"">" & strListItemText & "</a></li>")
                Else
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & JsArg(dtRow("NS_CODE").ToString().Trim()) & "','" & JsArg(dtRow("NSC_DESC").ToString().Trim()) & "','" & JsArg(senderName) & "');"">" & strListItemText & "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("</Ul>")
            End If

            Response.Write(stringbuilder.ToString())

        Catch ex As Exception
            Dim genFunObj As New GenFunction
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub

#End Region

#Region "Laundry"

    ''' <summary>
    ''' Lists laundry items that match the filter, with each link carrying the item code, name and
    ''' LLN_STOCK value. The exact, case-sensitive cfrom value "amd" routes clicks to
    ''' InsertLaundryItems. Any other value, including an empty one, routes them to
    ''' InsertLaundryItemsforProduct.
    ''' </summary>
    Private Sub Laundry_LoadItems(ByVal sFilter As String, ByVal cfrom As String)
        Dim dt As New DataTable
        Dim stringbuilder As New StringBuilder
        Dim strListItemText As String = ""
        Dim blObj As New Cylaza.Mediware.CAS.Domain.LaundryBLL
        Try
            sFilter = sFilter.ToUpper

            dt = blObj.loadLaundryItems(sFilter)
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("<Ul>")
            End If
            For Each dtRow As DataRow In dt.Rows

                Dim words As String() = sFilter.Split(New [Char]() {" "c})
                strListItemText = dtRow("ITEMNAME").ToString()
                For i As Integer = 0 To words.Count - 1
                    If words(i).Length > 0 Then
                        strListItemText = GenFunction.HighlightWord(strListItemText, words(i), "<<{0}>>")
                    End If
                Next

                strListItemText = HttpUtility.HtmlEncode(strListItemText)
                strListItemText = strListItemText.Replace("&lt;&lt;", "<span style='color:red'>")
                strListItemText = strListItemText.Replace("&gt;&gt;", "</span>")
                If (cfrom = "amd") Then


                    stringbuilder.AppendLine("<li><a href=""javascript:InsertLaundryItems('" & JsArg(dtRow("ITEMCODE").ToString().Trim()) & "','" & JsArg(dtRow("ITEMNAME").ToString().Trim()) & "','" & JsArg(dtRow("LLN_STOCK").ToString().Trim()) & "');"">" & strListItemText & "</a></li>")
                Else
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertLaundryItemsforProduct('" & JsArg(dtRow("ITEMCODE").ToString().Trim()) & "','" & JsArg(dtRow("ITEMNAME").ToString().Trim()) & "','" & JsArg(dtRow("LLN_STOCK").ToString().Trim()) & "');"">" & strListItemText & "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("</Ul>")
            End If

            Response.Write(stringbuilder.ToString())

        Catch ex As Exception
            Dim genFunObj As New GenFunction
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists items from loadItemData, narrowed by Type and OuCode as well as the filter. It tests
    ''' the returned table for Nothing, and the &lt;Ul&gt; tags and the loop both sit inside the
    ''' row-count check, so an empty or missing result writes an empty string.
    ''' </summary>
    Private Sub Laundry_GetItems(ByVal sFilter As String, ByVal Type As String, ByVal OuCode As String)
        Dim dt As New DataTable
        Dim stringbuilder As New StringBuilder
        Dim strListItemText As String = ""
        Dim blObj As New Cylaza.Mediware.CAS.Domain.LaundryBLL
        Dim Stock As String = ""
        Try
            sFilter = sFilter.ToUpper
            dt = blObj.loadItemData(sFilter, "", Type, OuCode)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    stringbuilder.AppendLine("<Ul>")
                    For Each dtRow As DataRow In dt.Rows
                        Dim words As String() = sFilter.Split(New [Char]() {" "c})
                        strListItemText = dtRow("ITEMNAME").ToString()
                        Stock = dtRow("STOCK").ToString()
                        For i As Integer = 0 To words.Count - 1
                            If words(i).Length > 0 Then
                                strListItemText = GenFunction.HighlightWord(strListItemText, words(i), "<<{0}>>")
                            End If
                        Next
                        strListItemText = HttpUtility.HtmlEncode(strListItemText)
                        strListItemText = strListItemText.Replace("&lt;&lt;", "<span style='color:red'>")
                        strListItemText = strListItemText.Replace("&gt;&gt;", "</span>")
                        ' STOCK is converted with CInt, so "12" goes out as 12, while "12.5" is
                        ' rounded to even and also becomes 12. A non-numeric or empty stock
                        ' throws; the exception is caught below, and none of the list is written
                        ' because the write comes after the loop. REQUIREDQTY goes through JsArg
                        ' as the fourth argument.
                        stringbuilder.AppendLine("<li><a href=""javascript:InsertLaundryItems('" + JsArg(dtRow("ITEMCODE").ToString().Trim()) & "','" & JsArg(dtRow("ITEMNAME").ToString.Trim()) & "','" & CInt(dtRow("STOCK").ToString().Trim()) & "','" & JsArg(dtRow("REQUIREDQTY")) & "');"">" & strListItemText & "</a></li>")
                    Next
                    stringbuilder.AppendLine("</Ul>")
                End If


            End If
            Response.Write(stringbuilder.ToString())
        Catch ex As Exception
            Dim genFunObj As New GenFunction
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Tested for Nothing, matching the check made on loadItemData's result above.
            If dt IsNot Nothing Then dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists document numbers for a department or nursing station on a given date. If ProcessDate
    ''' is empty or does not parse as day/month/year through ConvertToDate, an "Invalid Transaction
    ''' Date" exception is thrown. It is caught below and only logged, so the caller receives no
    ''' output. The filter is not uppercased here, and its default single space splits into two
    ''' empty words, so nothing is highlighted unless a filter is passed.
    ''' </summary>
    Sub Laundry_DocNumbers(ByVal type As String, ByVal DEPTnsName As String, ByVal ProcessDate As String, Optional ByVal sFilter As String = " ")
        Dim dt As New DataTable
        Dim stringbuilder As New StringBuilder
        Dim strListItemText As String = ""
        Dim blObj As New Cylaza.Mediware.CAS.Domain.LaundryBLL
        Dim genFunObj As New GenFunction
        Dim newDate As DateTime
        Try
            ' ProcessDate = "" = False reads as (ProcessDate = "") = False, meaning the date text
            ' is non-empty. newDate is handed to GetDocNumbers only after ConvertToDate reports
            ' success.
            If ProcessDate = "" = False Then
                If genFunObj.ConvertToDate(ProcessDate, newDate, "dd/MM/yyyy") = False Or ProcessDate = "" = True Then
                    Throw New Exception("Invalid Transaction Date")
                End If
            Else
                Throw New Exception("Invalid Transaction Date")
            End If
            dt = blObj.GetDocNumbers(type, DEPTnsName, newDate)
            ' With no rows, the plain message "No data exists." is written, and the empty builder
            ' written at the end adds nothing after it.
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("<Ul>")
            Else
                Response.Write("No data exists.")
            End If
            For Each dtRow As DataRow In dt.Rows
                Dim words As String() = sFilter.Split(New [Char]() {" "c})
                strListItemText = dtRow("DocNumbers").ToString()
                For i As Integer = 0 To words.Count - 1
                    If words(i).Length > 0 Then
                        strListItemText = GenFunction.HighlightWord(strListItemText, words(i), "<<{0}>>")
                    End If
                Next
                strListItemText = HttpUtility.HtmlEncode(strListItemText)
                strListItemText = strListItemText.Replace("&lt;&lt;", "<span style='color:red'>")
                strListItemText = strListItemText.Replace("&gt;&gt;", "</span>")
                ' The first argument applies Val to the document number, which reads leading
                ' digits only: "0042" becomes 42 and "DN-7" becomes 0. The second argument keeps
                ' the full trimmed text.
                stringbuilder.AppendLine("<li><a href=""javascript:InsertDocNumbers('" & Val(dtRow("DocNumbers").ToString().Trim()) & "','" & JsArg(dtRow("DocNumbers").ToString().Trim()) & "');"">" & strListItemText & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("</Ul>")
            End If
            Response.Write(stringbuilder.ToString())
        Catch ex As Exception
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists items from loadItemData with empty type and unit arguments, so only the filter narrows
    ''' the query. When the request carries a CtrlId value, it is passed through JsArg as a third
    ''' InsertLaundryItems argument; otherwise the call has two arguments.
    ''' </summary>
    Private Sub Laundry_GetUniformItems(ByVal sFilter As String)
        Dim dt As New DataTable
        Dim stringbuilder As New StringBuilder
        Dim strListItemText As String = ""
        Dim blObj As New Cylaza.Mediware.CAS.Domain.LaundryBLL
        Try
            sFilter = sFilter.ToUpper
            Dim sAddFilter As String = ""
            If Not IsNothing("Type") Then
                sAddFilter = " and ITEM_TYPE='1' "
            End If
            dt = blObj.loadItemData(sFilter, "", "", "")

            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("<Ul>")
            End If
            For Each dtRow As DataRow In dt.Rows
                Dim words As String() = sFilter.Split(New [Char]() {" "c})
                strListItemText = dtRow("ITEMNAME").ToString()
                For i As Integer = 0 To words.Count - 1
                    If words(i).Length > 0 Then
                        strListItemText = GenFunction.HighlightWord(strListItemText, words(i), "<<{0}>>")
                    End If
                Next
                strListItemText = HttpUtility.HtmlEncode(strListItemText)
                strListItemText = strListItemText.Replace("&lt;&lt;", "<span style='color:red'>")
                strListItemText = strListItemText.Replace("&gt;&gt;", "</span>")
                If IsNothing(Request("CtrlId")) = False Then
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertLaundryItems('" & JsArg(dtRow("ITEMCODE").ToString().Trim()) & "','" & JsArg(dtRow("ITEMNAME").ToString().Trim()) & "','" + JsArg(Request("CtrlId")) + "');"">" & strListItemText & "</a></li>")
                Else
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertLaundryItems('" & JsArg(dtRow("ITEMCODE").ToString().Trim()) & "','" & JsArg(dtRow("ITEMNAME").ToString().Trim()) & "');"">" & strListItemText & "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("</Ul>")
            End If

            Response.Write(stringbuilder.ToString())

        Catch ex As Exception
            Dim genFunObj As New GenFunction
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            If dt IsNot Nothing Then dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists employees of a department, shown as "(alias) name". A non-empty desig is passed to
    ''' loadEmployees and switches the links to InsertHRHODnames, with senderName as the third
    ''' argument. An empty desig loads with "" and links to InsertEmployees with code and name only.
    ''' </summary>
    Private Sub Laundry_Employees(ByVal deptCode As String, Optional ByVal sFilter As String = "", Optional ByVal desig As String = "", Optional ByVal senderName As String = "")
        Dim dt As New DataTable
        Dim stringbuilder As New StringBuilder
        Dim strListItemText As String = ""
        Dim blObj As New Cylaza.Mediware.CAS.Domain.LaundryBLL
        Try
            ' The filter is uppercased only when non-empty. An empty filter splits into one empty
            ' word, which the length check skips, so no highlighting occurs.
            If Len(sFilter) > 0 Then
                sFilter = sFilter.ToUpper
            End If
            If desig.Length > 0 Then
                dt = blObj.loadEmployees(deptCode, sFilter, desig)
            Else
                dt = blObj.loadEmployees(deptCode, sFilter, "")
            End If

            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("<Ul>")
            Else
                ' With no rows, a red notice is written instead of a list, and the empty builder
                ' written at the end adds nothing after it.
                Response.Write("<font color='red'>No employee exists in selected deparment</font>")
            End If

            For Each dtRow As DataRow In dt.Rows


                Dim words As String() = sFilter.Split(New [Char]() {" "c})

                ' The alias in parentheses is part of the highlighted text, so a filter word that
                ' matches the alias is marked too. The link arguments use EM_CODE and the bare
                ' EMC_NAME.
                strListItemText = "(" + dtRow("EMC_ALIAS").ToString + ") " + dtRow("EMC_NAME").ToString()

                For i As Integer = 0 To words.Count - 1
                    If words(i).Length > 0 Then
                        strListItemText = GenFunction.HighlightWord(strListItemText, words(i), "<<{0}>>")
                    End If
                Next

                strListItemText = HttpUtility.HtmlEncode(strListItemText)
                strListItemText = strListItemText.Replace("&lt;&lt;", "<span style='color:red'>")
                strListItemText = strListItemText.Replace("&gt;&gt;", "</span>")
                If desig.Length > 0 Then
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertHRHODnames('" & JsArg(dtRow("EM_CODE").ToString().Trim()) & "','" & JsArg(dtRow("EMC_NAME").ToString.Trim()) & "','" & JsArg(senderName) & "');"">" & strListItemText & "</a></li>")
                Else
                    stringbuilder.AppendLine("<li><a href=""javascript:InsertEmployees('" & JsArg(dtRow("EM_CODE").ToString().Trim()) & "','" & JsArg(dtRow("EMC_NAME").ToString.Trim()) & "');"">" & strListItemText & "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                stringbuilder.AppendLine("</Ul>")
            End If

            Response.Write(stringbuilder.ToString())

        Catch ex As Exception
            Dim genFunObj As New GenFunction
            genFunObj.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub
#End Region

End Class
