Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes the favourites picker for one EMR item type as a ul list: an "Add New..." text box
    ''' first, then one li per item row with an order box, the encoded name, a settings icon and,
    ''' for the user's own items, a delete icon. The script reads each item's data-slno,
    ''' data-docode, data-fav and data-controlType attributes. On any exception the error is logged
    ''' and nothing is written, because the response is only written after the whole list is built.
    ''' </summary>
    Private Sub EMR_LoadFavourites(ByVal DoCode As String, ByVal emrType As Cylaza.Mediware.CAS.Core.EMRItemDto.EMRItemType, Optional ByVal sFilter As String = "", Optional ByVal Type As String = "", Optional ByVal PrevHisLd As String = "")
        Dim ClsFun As New GenFunction
        Try
            Dim EMRItemBLL As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
            Dim dt As New DataTable
            Dim oStr As New System.Text.StringBuilder
            Dim ItemName As String = ""
            Dim DelTemp As String = ""

            Dim settingsbll As New Cylaza.Mediware.CAS.Domain.SettingsBLL
            Dim drsettings As New Cylaza.Mediware.CAS.Core.DoctorSettingsDto

            ' sFilter is passed straight to the BLL, and the last argument is always empty here.
            dt = EMRItemBLL.GetEmrItems(emrType, DoCode, sFilter, "")
            ' The doctor code is encoded once, because the same value goes into the data-docode
            ' attribute of every item.
            Dim DoCodeAttr As String = HttpUtility.HtmlEncode(DoCode)
            Dim ControlType As String = ""

            oStr.AppendLine("<ul>")
            ' The add box is written before the rows, so it is there even when the list is empty.
            oStr.AppendLine("<li class='ItemAdd'><input type='text' val='' placeholder='Add New...' class='Mandatory' maxlength='75' /></li>")
            For Each dr As DataRow In dt.Rows
                ' The name is encoded because it goes into both the title attribute and the
                ' visible cell. A DBNull control type becomes an empty string rather than failing
                ' the conversion.
                ItemName = HttpUtility.HtmlEncode(Convert.ToString(dr("EDC_DESC")))
                ControlType = HttpUtility.HtmlEncode(Convert.ToString(IIf(Not IsDBNull(dr("EDC_CONTROLTYPE")), dr("EDC_CONTROLTYPE").ToString(), "")))
                ' DelTemp is reset for each row so a delete cell from an earlier row is not
                ' carried over.
                DelTemp = ""
                ' Only rows whose EDC_USERCODE equals the session UserCode get the delete icon.
                ' Other rows end after the settings cell, one cell short.
                If dr("EDC_USERCODE") = Session("UserCode") Then
                    DelTemp = "<td style='width:10%;'><img src='../Img/Tool-Del.png' class='ClsDeletItem' title='Delete item' style='z-index:-1;background-color:white; width:12px; height:12px; float:right; font-size: 7px;'/></td>"
                End If

                ' All three branches write the same attributes, order box, name cell, settings
                ' icon and delete cell. They differ only in attribute order and in how the markup
                ' is split across lines, so a change to an item's markup has to be made in all
                ' three.
                Select Case Type
                    Case "10"
                        If PrevHisLd = "Y" Then

                            oStr.AppendLine("<li class='Item' title='" & ItemName & "' data-slno='" & dr("EDN_SLNO") & "' data-docode='" & DoCodeAttr & "' data-fav='" & dr("Favourite") & "'  data-controlType='" & ControlType & "'>")
                            oStr.AppendLine("<table border='0' style='table-layout: fixed; width:100%;'><tr><td style='width:20px;'><input type='text' id='txtorder' class='Clsitemorder' title='Order' style='width:15px;' maxlength='5' value='" & dr("EDN_ORDER") & "' /></td><td style='width:78%; overflow:hidden; text-overflow:ellipsis;'>" & ItemName & "</td><td style='width:10%;'>")
                            ' The settings icon is visible only when Favourite is "1". For any
                            ' other value it is written with display none, so the script can show
                            ' it later without rebuilding the row.
                            oStr.AppendLine("<img src='../Img/settings16x16.png' class='checker' title='Settings' style='z-index:-1;background-color:white; width:12px; height:12px; float:right; font-size: 7px;" & IIf(dr("Favourite") = "1", "display : inline-block", "display : none") & "'/></td>" & DelTemp & "</tr></table>" & "</li>")

                        Else
                            oStr.AppendLine("<li class='Item' title='" & ItemName & "' data-slno='" & dr("EDN_SLNO") & "' data-docode='" & DoCodeAttr & "' data-fav='" & dr("Favourite") & "'  data-controlType='" & ControlType & "'>")
                            oStr.AppendLine("<table border='0' style='table-layout: fixed; width:100%;'>")
                            oStr.AppendLine("<tr><td style='width:20px;'><input type='text' id='txtorder' class='Clsitemorder' style='width:15px;' maxlength='5' title='Order' value='" & dr("EDN_ORDER") & "' /></td><td style='width:78%; overflow:hidden; text-overflow:ellipsis;'>" & ItemName & "</td><td style='width:10%;'>")
                            oStr.AppendLine("<img src='../Img/settings16x16.png' class='checker' title='Settings' style='z-index:-1;background-color:white; width:12px; height:12px; float:right; font-size: 7px;" & IIf(dr("Favourite") = "1", "display : inline-block", "display : none") & "'/></td>" & DelTemp & "</tr></table>" & "</li>")
                        End If
                    Case Else
                        oStr.AppendLine("<li class='Item' title='" & ItemName & "' data-slno='" & dr("EDN_SLNO") & "' data-docode='" & DoCodeAttr & "' data-fav='" & dr("Favourite") & "'  data-controlType='" & ControlType & "'>")
                        oStr.AppendLine("<table border='0' style='table-layout: fixed; width:100%;'><tr><td style='width:20px;'><input type='text' title='Order' id='txtorder' class='Clsitemorder' style='width:15px;' maxlength='5' value='" & dr("EDN_ORDER") & "' /></td><td style='width:78%; overflow:hidden; text-overflow:ellipsis;'>" & ItemName & "</td>")
                        oStr.AppendLine("<td style='width:10%;'><img src='../Img/settings16x16.png' class='checker' title='Settings' style='z-index:-1;background-color:white; width:12px; height:12px; float:right; font-size: 7px;" & IIf(dr("Favourite") = "1", "display : inline-block", "display : none") & "'/></td>" & DelTemp & "</tr></table>" & "</li>")
                End Select


            Next

            oStr.AppendLine("</ul>")

            ' The empty message goes after the closed list, so an empty result shows the add box
            ' followed by "No Items Found".
            If dt.Rows.Count = 0 Then
                oStr.AppendLine("<span style='text-align: center;width: 100%;display: block;'>No Items Found </span>")
            End If

            Response.Write(oStr.ToString())
        Catch ex As Exception
            ClsFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes "1" when AddRemoveFavourite returns True and "0" otherwise. There is no Try here, so
    ''' an exception from the BLL call reaches the caller. nType is passed through unchanged, and
    ''' nRank, which defaults to 0, becomes the sort order.
    ''' </summary>
    Private Sub EMR_AddRemoveFav(ByVal DoCode As String, ByVal slno As Long, ByVal nType As Integer, Optional ByVal nRank As Integer = 0)
        Dim EMRItemBollTyp As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
        Dim EMRItems As New Cylaza.Mediware.CAS.Core.EMRItemDto()
        EMRItems.SerialNo = slno
        EMRItems.UserCode = Session("UserCode")
        EMRItems.SortOrder = nRank
        If EMRItemBollTyp.AddRemoveFavourite(DoCode, EMRItems, nType) Then
            Response.Write("1")
        Else
            Response.Write("0")
        End If
    End Sub

    ''' <summary>
    ''' Writes "1" when Create returns a non-zero value and "0" when it returns 0. The function
    ''' returns True in both of these cases, so True only means that Create did not throw. On an
    ''' exception the message text itself is written and False is returned.
    ''' </summary>
    Private Function EMR_AddItem(ByVal _emrType As Cylaza.Mediware.CAS.Core.EMRItemDto.EMRItemType, ByVal Item As String, Optional ByVal _emrRepKey As String = "") As Boolean
        Dim EMRItemBollTyp As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
        Dim EMRItems As New Cylaza.Mediware.CAS.Core.EMRItemDto()
        EMRItems.Description = Item
        EMRItems.ItemType = _emrType
        EMRItems.EdnRepKey = _emrRepKey
        EMRItems.UserCode = Session("UserCode")
        Dim RETURNED_VALUE As Integer
        Try
            RETURNED_VALUE = EMRItemBollTyp.Create(EMRItems)
            ' Example: Create returning 5 writes "1" and returns True, and Create returning 0
            ' writes "0" but still returns True.
            If RETURNED_VALUE <> 0 Then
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

    ''' <summary>
    ''' Writes "1" or "0" from the Boolean that AddRemoveFavourites returns. On an exception it
    ''' writes the exception message and returns False. ConsultType defaults to "O" and CoCode to
    ''' empty when the caller leaves them out.
    ''' </summary>
    Private Function EMR_InvFav(ByVal PdCode As String, ByVal DoCode As String, ByVal sMode As String, Optional ByVal ConsultType As String = "O", Optional ByVal CoCode As String = "") As Boolean
        Dim InvestBll As New Cylaza.Mediware.CAS.Domain.InvestigationBLL
        Try
            Dim ReturnedValue As Boolean
            ReturnedValue = InvestBll.AddRemoveFavourites(PdCode, DoCode, sMode, ConsultType, CoCode)
            If ReturnedValue = True Then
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

    ''' <summary>
    ''' Writes whatever string DeleteFavourite returns, unchanged, so the client decides what counts
    ''' as success. On an exception the error is only logged and the response stays empty.
    ''' </summary>
    Private Sub EMR_DeleteItem(ByVal DoCode As String, ByVal slno As Long)
        Try
            Dim EMRItemBollTyp As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
            Dim EMRItems As New Cylaza.Mediware.CAS.Core.EMRItemDto()
            EMRItems.SerialNo = slno
            EMRItems.UserCode = Session("UserCode")
            Dim RETURNED_VALUE As String = EMRItemBollTyp.DeleteFavourite(DoCode, EMRItems)
            Response.Write(RETURNED_VALUE)
        Catch ex As Exception
            Dim ClsFun As New GenFunction
            ClsFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The Long type is assigned to the ItemType property, and the returned string is written
    ''' unchanged. As in the delete call, a failure is logged and nothing is written.
    ''' </summary>
    Private Sub EMR_SaveItemOrder(ByVal DoCode As String, ByVal slno As Long, ByVal type As Long, ByVal Order As Long)
        Dim ClsFun As New GenFunction
        Try
            Dim EMRItemBollTyp As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
            Dim EMRItems As New Cylaza.Mediware.CAS.Core.EMRItemDto()
            EMRItems.SerialNo = slno
            EMRItems.UserCode = Session("UserCode")
            EMRItems.ItemType = type
            EMRItems.SortOrder = Order

            Dim RETURNED_VALUE As String = EMRItemBollTyp.SaveItemOrder(DoCode, EMRItems)
            Response.Write(RETURNED_VALUE)
        Catch ex As Exception
            ClsFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the allergy autocomplete list, and which lookup runs depends on the control that
    ''' asked. For any sControlId other than the generic and brand boxes, nothing is written. Each
    ''' entry calls InsertWord with five arguments: generic name, generic code, item name, item code
    ''' and the control id.
    ''' </summary>
    Private Sub EMR_Allergy(ByVal sWord As String, ByVal sControlId As String, Optional ByVal OraConn As String = "")
        Dim MedicineBll As New Cylaza.Mediware.CAS.Domain.MedicineBLL
        Dim AllergyItems As System.Data.DataTable = New System.Data.DataTable
        Dim ListString As New System.Text.StringBuilder
        Try
            If sControlId = "rptAllergy_txtGeneric" Then
                ' For the generic box, the brand slots of InsertWord are passed as empty strings,
                ' so picking a generic clears or leaves out the brand.
                AllergyItems = MedicineBll.GetGenericItems("", False, sWord, True, "", False, "", False)
                If AllergyItems.Rows.Count > 0 Then
                    ListString.AppendLine("<Ul>")
                    For Each dr As DataRow In AllergyItems.Rows
                        ' Names go through JsArg and codes through Server.UrlEncode before they
                        ' are placed inside the quoted script arguments.
                        ListString.AppendLine("<li><a href=""javascript:InsertWord('" & JsArg(dr("GenericName")) & "','" & Server.UrlEncode(dr("GenericCode")) & "','','','" & sControlId & "');"">" & GenFunction.HighlightWord(dr("GenericName").ToString(), sWord, "") & "</a></li>")
                    Next
                    ListString.AppendLine("</Ul>")
                Else
                    ListString.AppendLine("<Ul>")
                    ListString.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                End If
                Response.Write(ListString.ToString())
            ElseIf sControlId = "rptAllergy_txtBrand" Then
                ' The brand lookup is given the GenericCode value from the request, so the brand
                ' list is tied to the generic the page sent along with the word.
                Dim GenericCode As String = Request("GenericCode")
                AllergyItems = MedicineBll.GetMedicineItems("", False, "O", GenericCode, sWord, "", "", True, 50, True, "", False, False, False, "", "", False, False, OraConn, "", "")
                If AllergyItems.Rows.Count > 0 Then
                    ListString.AppendLine("<Ul>")
                    For Each dr As DataRow In AllergyItems.Rows
                        ListString.AppendLine("<li><a href=""javascript:InsertWord('" & JsArg(dr("GenericName")) & "','" & Server.UrlEncode(dr("GenericCode")) & "','" & JsArg(dr("ItemName")) & "','" & Server.UrlEncode(dr("ItemCode")) & "','" & sControlId & "');"">" & GenFunction.HighlightWord(dr("ItemName").ToString(), sWord, "") & "</a></li>")
                    Next
                    ListString.AppendLine("</Ul>")
                Else
                    ListString.AppendLine("<Ul>")
                    ListString.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                End If
                Response.Write(ListString.ToString())
            End If
        Catch ex As Exception
            Dim ClsFun As New GenFunction
            ClsFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Writes the diagnosis autocomplete list. sMode "ICDCODE" passes sFilter in the BLL's fourth
    ''' argument slot, and any other mode passes it in the third slot. Each item calls
    ''' InsertDiagnosis with the code, the description, the version, the mode and IT_CODE.
    ''' </summary>
    Private Sub EMR_GetDiagnosisList(ByVal DoCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String, ByVal sMode As String, ByVal PtNo As String, ByVal VisitNo As String, ByVal OPIP As String, Optional ByVal EntryMode As String = "")

        Dim ClsFun As New GenFunction
        Dim DiaBll As New Cylaza.Mediware.CAS.Domain.DiagnosisBLL
        Dim DaTa As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            Dim sWord As String
            Dim sValue As String = ""
            Dim aSearch() As String
            If sMode = "ICDCODE" Then
                DaTa = DiaBll.GetItems(DoCode, bFavourite, "", sFilter, 50, PtNo, VisitNo, OPIP, "", EntryMode)
            Else
                DaTa = DiaBll.GetItems(DoCode, bFavourite, sFilter, "", 50, PtNo, VisitNo, OPIP, "", EntryMode)
            End If
            If (DaTa.Rows.Count > 0) Then
                sb.AppendLine("<Ul>")
            End If
            For Each drow As DataRow In DaTa.Rows
                ' The filter is split on single spaces. Empty words from repeated spaces are
                ' skipped by the length check below.
                aSearch = sFilter.Split(" "c)
                If (sMode = "ICDCODE") Then
                    ' In code mode the code is padded to 12 characters before the description, so
                    ' descriptions line up. Example: code "A09" becomes "A09" plus nine spaces,
                    ' then one more space, then the description.
                    sValue = drow("IC_CODE").ToString.PadRight(12, " "c) + " " + drow("ICC_DESC").ToString()
                Else
                    sValue = drow("ICC_DESC").ToString()
                End If


                For i As Integer = 0 To aSearch.Count - 1
                    If (Not aSearch(i).Length = 0) Then sValue = GenFunction.HighlightWord(sValue, aSearch(i), "<<{0}>>")
                Next
                ' HighlightWord wraps each match as <<word>>, and these markers are then turned
                ' into red spans.
                sValue = sValue.Replace("<<", "<span style='color:red'>")
                sValue = sValue.Replace(">>", "</span>")
                sWord = ""

                ' Rows with IcdExcluded "Y" get a minus icon floated to the right of the text.
                If (drow("IcdExcluded") = "Y") Then
                    sWord = "<img src='../img/minus.png' style='width:16px;height:16px;float:right' title='Excluded ICD' >"
                End If

                ' Apostrophes are removed from the description before JsArg, so the value handed
                ' to InsertDiagnosis never contains one.
                sb.AppendLine("<li><a href=""javascript:InsertDiagnosis('" & JsArg(drow("IC_CODE").ToString().Trim()) & "','" & JsArg(drow("ICC_DESC").ToString().Trim().Replace("'", "")) & "','" & JsArg(drow("ICC_VERSION").ToString().Trim()) & "','" & JsArg(sMode) & "','" & JsArg(drow("IT_CODE").ToString().Trim()) & "');"">" & sValue & sWord & "</a></li>")
            Next
            If (DaTa.Rows.Count > 0) Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            ClsFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' The table is disposed in Finally, so it is released whether the list was written or
            ' an exception was logged.
            DaTa.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Writes a checkbox table of diagnoses, with hidden inputs that carry each row's description
    ''' and code for the page script to read.
    ''' </summary>
    Private Sub LoadDiagnosisList(ByVal DoCode As String, ByVal Favourite As Boolean, ByVal Word As String, ByVal PtNo As String, ByVal IpNo As String, ByVal OPIP As String)

        Dim ClsFun As New GenFunction
        Dim DiaBll As New Cylaza.Mediware.CAS.Domain.DiagnosisBLL
        Dim DaTa As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            ' Word goes in the same argument slot as the description search in
            ' EMR_GetDiagnosisList, and EntryMode is empty.
            DaTa = DiaBll.GetItems(DoCode, Favourite, Word, "", 50, PtNo, IpNo, OPIP, "", "")

            ' The table head is written only when there are rows, but the closing tbody and table
            ' tags are always written.
            If DaTa.Rows.Count > 0 Then
                sb.AppendLine("<table  cellspacing='0' border='1px' style='border-top:none;color:#000000;' id='tblDiagnosis'>")
                sb.AppendLine("<tbody>")
                sb.AppendLine("<tr><td><b>Diagnosis</b></td><td><b>Select</b></td></tr>")
            End If
            For Each drow As DataRow In DaTa.Rows
                ' The description and code are encoded once for the visible cell and again for
                ' each hidden value attribute.
                sb.AppendLine("<tr class='trclass'><td>" + HttpUtility.HtmlEncode(drow("ICC_DESC").ToString()) + "</td><td><input type='checkbox' runat='server' id='chkSelect' class='clsChkAnaest' style='margin-left:10px;'/></td><td style='display:none;' ><input type='hidden' id='hidDiagnosis' runat='server' value='" + HttpUtility.HtmlEncode(drow("ICC_DESC").ToString()) + "'/></td>")
                sb.AppendLine("<td style='display:none;'><input type='hidden' id='hdnDiagCode' runat='server' value='" + HttpUtility.HtmlEncode(drow("IC_CODE").ToString()) + "'/></td><td style='display:none;'><input type='hidden' id='hdnDiagcodes' runat='server' /></td>")
            Next
            sb.AppendLine("</tbody>")
            sb.AppendLine("</table>")
            Response.Write(sb.ToString())

        Catch ex As Exception
            ClsFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

End Class
