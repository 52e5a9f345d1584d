' Answers AJAX calls to the AjaxRequest page by building HTML or plain text and writing it
' directly to Response. Three lookup handlers share one flow: they uppercase the filter, load
' matching rows from a BLL, and write a <Ul> of links whose visible text has the filter words
' wrapped in red spans. Two template handlers write a table of templates with hidden values and
' checkboxes, plus Add and Close buttons. One handler turns saved dynamic template data into path
' strings that each end in "~" and then deletes that data, and another stores a code in session
' state. Errors are logged through GenFunction.AddToLogFile.
Imports System.Text
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.Configuration

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes an HTML list of patient types that match sFilter, each a link that calls
    ''' InsertPatientType with the row's PT_CODE and PTC_DESC. When no rows match, or the load
    ''' fails, the response gets nothing.
    ''' </summary>
    Private Sub PAssessment_pattype(sFilter As String)

        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim itemText As String = ""
        Dim patBLL As PAssessmentBLL

        patBLL = New PAssessmentBLL()


        Try

            ' The uppercased filter is both the query argument and the source of the words
            ' highlighted below.
            sFilter = sFilter.ToUpper
            dt = patBLL.LoadPatientype(sFilter)

            ' The <Ul> wrapper is written only when there are rows, so an empty match produces an
            ' empty response body rather than an empty list.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            Dim words As String()

            For Each dr As DataRow In dt.Rows

                ' Splitting on single spaces yields empty entries for repeated spaces; for
                ' example, "ICU  WARD" gives "ICU", "", "WARD", and the Length check below skips
                ' the empty one.
                words = sFilter.Split(" ".ToCharArray())
                ' The description is HTML-encoded before highlighting, and each search word is
                ' encoded the same way so that it still matches the encoded text.
                itemText = HttpUtility.HtmlEncode(dr("PTC_DESC").ToString())

                For index As Integer = 0 To words.Count - 1

                    If words(index).Length > 0 Then
                        itemText = GenFunction.HighlightWord(itemText, HttpUtility.HtmlEncode(words(index)), "<<{0}>>")
                    End If

                Next

                ' HtmlEncode has already turned every "<" and ">" in the description into
                ' entities, so the description cannot supply a literal "<<" or ">>". These
                ' replacements therefore only touch what HighlightWord added with the "<<{0}>>"
                ' format.
                itemText = itemText.Replace("<<", "<span style='color:red'>")
                itemText = itemText.Replace(">>", "</span>")

                'here new change implemented Instead of code passing description with code.. 
                sb.AppendLine("<li><a href=""javascript:InsertPatientType('" + JsArg(dr("PT_CODE").ToString().Trim()) + "','" & JsArg(dr("PTC_DESC").ToString().Trim().Replace("'", "")) & "');"">" & itemText & "</a></li>")

            Next


            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            ' The whole list is written in one call at the end, so an exception part-way through
            ' leaves the response empty.
            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim ObjFunction As New GenFunction
            ' Failures are only logged; the caller receives no body and no error text.
            ObjFunction.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Disposes whichever table dt holds at this point: the loaded one, or the empty
            ' placeholder if the load threw.
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as PAssessment_pattype, but it loads room categories through LoadRoomCat, and its
    ''' links call InsertRoomCat with RC_CODE and RCC_DESC. Unlike the patient type handler, it does
    ''' not strip apostrophes from the description before JsArg.
    ''' </summary>
    Private Sub PAssessment_RoomCat(sFilter As String)

        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim itemText As String = ""
        Dim patBLL As PAssessmentBLL

        patBLL = New PAssessmentBLL()
        Try
            sFilter = sFilter.ToUpper
            dt = patBLL.LoadRoomCat(sFilter)

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            Dim words As String()

            For Each dr As DataRow In dt.Rows

                words = sFilter.Split(" ".ToCharArray())
                itemText = HttpUtility.HtmlEncode(dr("RCC_DESC").ToString())

                For index As Integer = 0 To words.Count - 1

                    If words(index).Length > 0 Then
                        itemText = GenFunction.HighlightWord(itemText, HttpUtility.HtmlEncode(words(index)), "<<{0}>>")
                    End If

                Next

                itemText = itemText.Replace("<<", "<span style='color:red'>")
                itemText = itemText.Replace(">>", "</span>")

                ''here new change implemented Instead of code passing description with code.. 
                sb.AppendLine("<li><a href=""javascript:InsertRoomCat('" + JsArg(dr("RC_CODE").ToString().Trim()) + "','" + JsArg(dr("RCC_DESC").ToString().Trim()) + "');"">" & itemText & "</a></li>")

            Next


            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim ObjFunction As New GenFunction
            ObjFunction.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same list flow for housekeeping employees, matched by name prefix, with links that call
    ''' InsertHKEmployee with EMPCODE and EMPNAME.
    ''' </summary>
    Private Sub Laundry_HKEmployee(sFilter As String)

        Dim dt As New DataTable
        Dim HKbll As HouseKeepingBLL
        Dim sb As New StringBuilder
        Dim itemText As String = ""

        HKbll = New HouseKeepingBLL()


        Try

            sFilter = sFilter.ToUpper
            ' The filter becomes an extra condition text for GetEmployee: single quotes are
            ' doubled and "%" is appended. For example, "O'BR" becomes "and upper(EMC_NAME) like
            ' 'O''BR%'", which matches names that start with the filter.
            dt = HKbll.GetEmployee("HK", "", "and upper(EMC_NAME) like '" & sFilter.ToUpper.Replace("'", "''") & "%'")

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            Dim words As String()

            For Each dr As DataRow In dt.Rows

                words = sFilter.Split(" ".ToCharArray())
                itemText = HttpUtility.HtmlEncode(dr("EMPNAME").ToString())

                For index As Integer = 0 To words.Count - 1

                    If words(index).Length > 0 Then
                        itemText = GenFunction.HighlightWord(itemText, HttpUtility.HtmlEncode(words(index)), "<<{0}>>")
                    End If

                Next

                itemText = itemText.Replace("<<", "<span style='color:red'>")
                itemText = itemText.Replace(">>", "</span>")

                sb.AppendLine("<li><a href=""javascript:InsertHKEmployee('" + JsArg(dr("EMPCODE").ToString().Trim()) + "','" & JsArg(dr("EMPNAME").ToString().Trim()) & "');"">" & itemText & "</a></li>")

            Next


            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim ObjFunction As New GenFunction
            ObjFunction.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes a template picker: a header with a close button, a numbered table of discharge
    ''' templates each with a checkbox, and Add and Close buttons. With no templates, only a "No
    ''' Data To Display" div is written.
    ''' </summary>
    Private Sub EMR_DynDischargeTemplate(ByVal type As String, DoCode As String)
        Dim objFun As New GenFunction
        Dim BLL As New IPNursingNotesBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim DmCode As String = ""

        Dim dtnSlNo As Integer = 0
        Try
            ' dtnSlno is optional; when it is absent, Len gives 0 and the value stays 0. Val reads
            ' only the leading number, so "12ab" gives 12 and "ab" gives 0.
            If Len(Request.Item("dtnSlno")) > 0 Then
                dtnSlNo = CInt(Val(Request.Item("dtnSlno")))
            End If

            ' An empty DoCode skips the department lookup, so templates load with an empty
            ' department code.
            If DoCode <> "" Then
                DmCode = BLL.GetDepartmentByDoCode(DoCode)
            End If
            ' In Visual Basic, a Nothing result also compares equal to "", so it too takes the
            ' empty-department branch.
            If DmCode <> "" Then
                dt = BLL.LoadTemplate(type, DmCode, dtnSlNo)
            Else
                dt = BLL.LoadTemplate(type, "", dtnSlNo)
            End If

            Dim sno As Integer = 1
            If dt.Rows.Count > 0 Then

                sb.Append("<div id='DivTemplate' class='divHeadings' ><label>Templates</label>")
                sb.Append("<div id='divTemplateClose' style='width: 15px; height: 22px; border-bottom-color: White;border-bottom-width: 1px; background-color: rgb(211, 71, 27); float: right; right: 5px;z-index: 1000; cursor: pointer; padding: 5px;'>")
                sb.Append("<img src='../Img/whiteclose.png' id='imgTemplate' style='position:absolute;right:2px;' title='Close' />")
                sb.Append("</div>")
                sb.Append("</div>")
                sb.Append("<div style='height: 80%; overflow-y: auto;width: 100%;'>")
                sb.Append("<table id='tblTemplates' class='CommonTable' style='width:100%;margin-top: -4px;' cellspacing='0' cellpadding='5' style='width:100%;'>")
                sb.Append("<thead>")
                sb.Append("<tr>")
                sb.Append("<th class='TableHead'>Sl#</th>")
                sb.Append("<th class='TableHead' align='left'>Description</th>")
                sb.Append("<th class='TableHead' align='left'>Select</th>")
                sb.Append("</tr>")
                sb.Append("</thead>")
                sb.Append("<tbody>")
                ' dr is typed Object, so column access in this loop is late-bound.
                For Each dr As Object In dt.Rows


                    sb.Append("<tr>")


                    sb.Append("<td style='width:5%;'>")
                    ' sno numbers the rows from 1 in table order.
                    sb.Append("" & sno & " </td>")
                    sb.Append("<td style='width: 80%;' align='left'  > ")

                    ' IIf evaluates both arguments, so TMC_DESC and TempDesc must both exist in
                    ' every row even though only one is used: TMC_DESC when TempType is "1",
                    ' otherwise TempDesc.
                    sb.Append("<input type='hidden' id='hidTempDesc' name='hidTempDesc' value='" & HttpUtility.HtmlEncode(Convert.ToString(IIf(dr("TempType").ToString = "1", dr("TMC_DESC").ToString, dr("TempDesc").ToString))) & "' />")
                    ' CrLf is replaced before lone Cr and Lf so that a Windows line break becomes
                    ' one "<br />" rather than two; for example, "a" CrLf "b" gives "a<br />b"
                    ' before encoding.
                    sb.Append("<input runat='server' type='hidden' value='" & HttpUtility.HtmlEncode(dr("TMN_SLNO").ToString.Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />")) & "' id='hidTempslno' />")

                    ' The tooltip shows the same description chosen for hidTempDesc, while the
                    ' visible text is always TMC_DESC.
                    sb.Append("<div style='white-space:pre-wrap;word-break:break-word;line-height:20px;' class='StatusItem' title='" & HttpUtility.HtmlEncode(Convert.ToString(IIf(dr("TempType").ToString = "1", dr("TMC_DESC").ToString, dr("TempDesc").ToString))) & "'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("TMC_DESC"))) & "</div></td>")


                    sb.Append("<td style='text-align: center;width:5%;' > <input type='checkbox' id='chkSelect' /></td>")

                    sb.Append("</tr>")
                    sno = sno + 1
                Next
                sb.Append("</tbody>")
                sb.Append("</table>")
                sb.Append("</div >")

                sb.Append("<div style='text-align:right; width: 100%;position: absolute;padding: 10px;bottom: 0px;background-color: #f3f3f3;box-sizing: border-box;'>")
                sb.Append(" <input style='margin-right: 5px;width:80px;' type='button' id='btnAddTemplate' value='Add' title='Add Data' class='NewButton'>")
                sb.Append("<input type='button'  style='width:80px;'  id='btnClose'  value='Close' title='Close' class='NewButton' runat='server'>")
                sb.Append("</div>")

            Else
                sb.Append("<div ID='lblEmptyData' Visible='false'>No Data To Display</div>")
            End If
            ' Output is written only after the markup is complete; an exception is logged and
            ' nothing is written.
            Response.Write(sb.ToString())
        Catch ex As Exception
            objFun.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the "Other Diagnosis" picker. Each row comes from TemplateMappingBLL.LoadTemplate for
    ''' the docode request value and carries a hidden FULLDESC and GROUPID, the visible DESCRIPTION
    ''' and a checkbox.
    ''' </summary>
    Private Sub EMR_DiagnosisTemplate(ByVal type As String)

        Dim objFun As New GenFunction
        Dim BLL As New IPNursingNotesBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim objBll As TemplateMappingBLL
        Dim itemText As String = ""
        objBll = New TemplateMappingBLL()

        Try
            ' docode is read from the request rather than passed as a parameter, so the caller
            ' must send it with the request.
            dt = objBll.LoadTemplate(type, Request.Item("docode"))

            Dim sno As Integer = 1

            ' The header, table and footer are written even when no rows are loaded; only the Add
            ' button depends on the row count.
            sb.Append("<div class='ClsTemplateHead' id='DivTemplateHead' align='center'>Other Diagnosis<img src='../img/boxclose.png' alt='' class='TemplateClose' /></div>")
            sb.Append("<div id='DivTemplate' align='center'>")
            sb.Append("<table style='width:100%;margin-bottom:10px;' id='tblTemplates' border='0' cellspacing='0' cellpadding='2' class='TableData FS11 TableDataHover'>")
            sb.Append("<thead>")
            sb.Append("<tr class='TableHead' style='height:28px' >")
            sb.Append("<th style='width: 2%; height: 18px;' nowrap='nowrap'  align='center'>SI#</th>")
            sb.Append("<th style='width: 93%; height: 18px;' align='left'>Description</th>")
            sb.Append("<th style='width: 5%; height: 18px;' align='center'>Select</th>")
            sb.Append("</tr>")
            sb.Append("</thead>")
            sb.Append("<tbody>")
            For Each dr As Object In dt.Rows
                sb.Append("<tr class='TableData'>")
                sb.Append("<td style='text-align: center;'>")
                sb.Append("" & sno & " </td>")
                sb.Append("<td style='word-wrap:break-word;' align='left'> ")

                sb.Append("<input type='hidden' id='hidTempDesc' name='hidTempDesc' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr("FULLDESC"))) & "'>")
                sb.Append("<input runat='server' type='hidden' value='" & HttpUtility.HtmlEncode(Convert.ToString(dr("GROUPID"))) & "' id='hidTempslno' />")
                ' Rows whose TTYPE is "G" get the green "G" badge that the footer legend labels
                ' Template Group.
                If dr("TTYPE") = "G" Then
                    sb.Append("" & HttpUtility.HtmlEncode(Convert.ToString(dr("DESCRIPTION"))) & "<span class='Legend LGShadow Priority' style='float:right;background-color:green;color:white;width:15px;height:10px;font-size:10px;font-weight:bold;padding:1px;'>G</span></td>")
                Else
                    sb.Append("" & HttpUtility.HtmlEncode(Convert.ToString(dr("DESCRIPTION"))) & "</td>")
                End If

                sb.Append("<td nowrap style='text-align: center;' > <input type='checkbox' id='chkSelect' /></td>")

                sb.Append("</tr>")
                sno = sno + 1
            Next
            sb.Append("</tbody>")
            sb.Append("</table>")

            sb.Append("<div style='position: absolute;bottom:0px;margin-top: 10px; margin-right: 5px;width:100%;background-color: #f1f1f1;text-align: right;padding: 10px 0px 4px 0px;'>")
            sb.Append("<span class='Legend LGShadow Priority' style='float:left;margin-left:10px;background-color:green;color:white;width:15px;height:10px;font-size:10px;font-weight:bold;padding:1px;'>G</span><span style='margin-left:5px;color:black;float: left;'>Template Group</span>")
            ' Without rows there is nothing to add, so only Close is offered.
            If dt.Rows.Count > 0 Then
                sb.Append(" <input type='button' id='btnAddTemplate' value='Add' title='Add Data' class='NewButton' style='margin-right: 5px;width: 50px;' >")
            End If
            sb.Append("<input type='button' id='btnClose' value='Close' title='Close' class='NewButton' runat='server' style='margin-right:5px;width: 50px;'>")
            sb.Append("</div>")
            sb.Append("</div >")
            Response.Write(sb.ToString())
        Catch ex As Exception
            objFun.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds text from saved dynamic template data. For each HTML-type node of the page's
    ''' template tree, it writes the node's saved text prefixed by its ancestors' descriptions,
    ''' ending each entry with "~". It then deletes the temporary data for EcnKey.
    ''' </summary>
    Private Sub EMR_GetDynamicTemplateSavedData(ByVal EcnKey As String, ByVal _pgKey As String)
        Dim objclassFunctions = New GenFunction()
        Try
            Dim objDynData As New DynamicTemplateBLL()
            Dim dtSavedData As New DataTable
            Dim dtTemps As New DataTable
            Dim dr As DataRow
            dtSavedData = objDynData.GenerateTreeFromDynTemplateSavedDataTable(EcnKey)
            dtTemps = objDynData.GenerateTreeForTemplateType(_pgKey)
            ' With no saved rows, nothing is written and DeleteTempData is not called.
            If dtSavedData.Rows.Count > 0 Then
                Dim drnew As DataRow
                Dim i As Integer = 1
                Dim mainloop As Boolean = False
                Dim isTextBox As Boolean = False
                Dim iparentSlNo As Integer = 0
                Dim strPath As String = ""
                Dim stack As New Stack(Of String)
                Dim Finalstring As String = ""
                ' Template rows are visited in dtTemps order, which sets the order of entries in
                ' the output.
                For Each dr In dtTemps.Rows
                    Dim strRetString As String = ""
                    Dim strControls As String = ""
                    If Not IsDBNull(dr("ECC_CONTROLTYPE")) Then
                        ' The saved row is matched by ECN_SLNO. If a template row has no saved
                        ' counterpart, drnew is Nothing and indexing it below throws, which ends
                        ' in the "Error" response.
                        drnew = dtSavedData.Select("ECN_SLNO=" & dr("ECN_SLNO"), "").FirstOrDefault()
                        If dr("ECC_CONTROLTYPE") = "HTML" Then
                            drnew = dtSavedData.Select("ECN_SLNO=" & dr("ECN_SLNO"), "").FirstOrDefault()
                            ' Only non-empty saved HTML data yields an entry; blank or null data
                            ' adds nothing, not even a "~".
                            If Not IsDBNull(drnew("ECC_CONTROLDATA")) AndAlso Not String.IsNullOrEmpty(drnew("ECC_CONTROLDATA").ToString().Trim()) Then
                                ' The stack reverses the path: the data is pushed first, then each
                                ' ancestor on the way up, so popping yields the root first.
                                stack.Push("" & drnew("ECC_CONTROLDATA"))
                                Dim mainloop1 As Boolean = True
                                Dim CurrentRow As DataRow = drnew
                                While (mainloop1)
                                    If Not IsDBNull(CurrentRow("ECN_PARENTSLNO")) Then
                                        ' Each parent must exist in dtSavedData; a missing parent
                                        ' leaves CurrentRow as Nothing, and the next access
                                        ' throws.
                                        CurrentRow = dtSavedData.Select("ECN_SLNO=" & CurrentRow("ECN_PARENTSLNO"), "").FirstOrDefault()
                                        ' Ancestors carry a trailing ", " so that the popped path
                                        ' reads as a comma list ending in the data.
                                        stack.Push(CurrentRow("ECC_DESC") & ", ")

                                    Else
                                        mainloop1 = False
                                    End If
                                End While

                                ' Popping empties the stack, so it starts empty for the next
                                ' template row. For example, root "Exam", child "Skin" and data
                                ' "dry" give " Exam,  Skin,  dry", then "~".
                                While (stack.Count > 0)
                                    Finalstring += " " & stack.Pop()
                                End While
                                Finalstring += "~"

                            End If
                        End If
                    End If
                Next
                ' Deletion runs after the string is built but before it is written; an exception
                ' before this line leaves the data in place.
                objDynData.DeleteTempData(EcnKey)
                ' Trim removes only the outer spaces, so the trailing "~" remains, as in "Exam,
                ' Skin,  dry~".
                Response.Write(Finalstring.Trim())
            End If
        Catch ex As Exception
            objclassFunctions.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Unlike the other handlers here, this one reports failure to the caller with the text
            ' "Error".
            Response.Write("Error")
        End Try

    End Sub

    ''' <summary>
    ''' Stores HoCode in session state under "HoCode"; Session.Add overwrites any existing value
    ''' with that name.
    ''' </summary>
    Private Function EMR_SetHoCode(ByVal HoCode As String) As String
        Session.Add("HoCode", HoCode)
    End Function

End Class
