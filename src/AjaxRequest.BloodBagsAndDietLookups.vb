Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "Tables"
    '---------------------Part 47-----------
    Private Sub Bbank_ComponentBagNos(ByVal sWord As String, ByVal ComponentCode As String, ByVal TypeCode As String, _
                                RequestCode As String, BloodGroup As String, CrossMatchRights As String, _
                                ComponentRight As String, RightStatus As String, assignedComponent As String)
        Dim oGenFunc As New GenFunction
        Dim objBloodbankDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable
        Dim htmlwrite As New Text.StringBuilder
        Dim objSettingsBLL As New Cylaza.Mediware.CAS.Domain.MenuBLL
        Dim MaxPint As Integer = 0
        Try
            ' Stays empty when the module has no mandatory-field rows, so the data call then gets
            ' neither "Y" nor "N".
            Dim strString As String = ""
            '-------------- Mandatory Fields in Blood Bank Page --
            Dim dtMandatoryfields = New Cylaza.Mediware.CAS.Domain.SettingsBLL().GetMandatoryFieldsForModule("BB")
            If dtMandatoryfields.Rows.Count > 0 Then
                ' "Y" means the BB_Rack field is mandatory on the ENTERBLEEDINGDETAILS screen. Any
                ' other mandatory setup for the module gives "N".
                If dtMandatoryfields.Select("[MDC_SCREEN]='ENTERBLEEDINGDETAILS' AND [MDC_FIELD]='BB_Rack'").Count > 0 Then
                    strString = "Y"
                Else
                    strString = "N"
                End If
            End If
            ' The rack flag goes in as the last argument, next to the request, group and rights
            ' filters and the session's HoCode.
            dt = objBloodbankDAL.GetComponentBloodBagNos(sWord, ComponentCode, TypeCode, BloodGroup, CrossMatchRights, ComponentRight, RightStatus, Trim(Session("HoCode")), RequestCode, assignedComponent, strString)
            ' Fetched once per call, so every link in the list carries the same MaxPint value to
            ' the page script.
            MaxPint = objBloodbankDAL.GetMaxPintNo(ComponentCode, TypeCode, RequestCode, Trim(Session("HoCode")))
            ' Only bags with positive volume are kept. The Count check comes first because
            ' CopyToDataTable throws when the filter selects no rows.
            If dt.Select("BCSD_BLOODVOLUME >0").Count > 0 Then
                dt = dt.Select("BCSD_BLOODVOLUME >0").CopyToDataTable
            Else
                ' Nothing here sends the output to the "No Item Found" branch instead of the loop.
                dt = Nothing
            End If
            If Not IsNothing(dt) Then
                If dt.Rows.Count > 0 Then
                    htmlwrite.AppendLine("<Ul>")
                    For Each dr As DataRow In dt.Rows
                        ' Read once and trimmed only for the visible group label. The raw value
                        ' still goes to the script.
                        Dim strvol As String = dr("BloodGroupName").ToString()
                        ' The bag number goes to InsertComponentBloodBagNos twice, followed by
                        ' group code and name, MaxPint, expiry, rack name and code, and segment
                        ' number. The title attribute uses HtmlAttributeEncode, and the visible
                        ' text uses HtmlEncode before the search word is highlighted.
                        htmlwrite.AppendLine("<li style='white-space: nowrap;' title='Expiry : " & HttpUtility.HtmlAttributeEncode(oGenFunc.GetDateString(dr("BagExpiry"), "dd/MM/yyyy")) & "'><a href=""javascript:InsertComponentBloodBagNos('" & JsArg(dr("BagNo")) & "','" & JsArg(dr("BagNo")) & "','" & JsArg(dr("BloodGroupCode")) & "','" & JsArg(dr("BloodGroupName")) & "','" & MaxPint & "','" & JsArg(oGenFunc.GetDateString(dr("BagExpiry"), "dd/MM/yyyy")) & "','" & JsArg(dr("RackName")) & "','" & JsArg(dr("RackCode")) & "','" & JsArg(dr("SegmentNo")) & "');""><font color='navy'>" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("BagNo").ToString()), HttpUtility.HtmlEncode(sWord)) & "</font>(Expiry : " & HttpUtility.HtmlEncode(oGenFunc.GetDateString(dr("BagExpiry"), "dd/MM/yyyy")) & ") <font color='Maroon'>Group : " & HttpUtility.HtmlEncode(strvol.Trim) & "</font></a></li>")
                    Next
                Else
                    ' The same "No Item Found" markup is written whether the table came back empty
                    ' or had no positive-volume rows.
                    htmlwrite.AppendLine("<Ul><span style='color:red'>No Item Found</span>")
                End If
            Else
                htmlwrite.AppendLine("<Ul><span style='color:red'>No Item Found</span>")
            End If
            ' The closing tag is appended on every path, so even the empty cases give a complete
            ' list.
            htmlwrite.AppendLine("</Ul>")
            ' Output is written only after the whole list is built. A failure anywhere earlier
            ' means the client receives nothing.
            Response.Write(htmlwrite.ToString())
        Catch ex As Exception
            ' Errors are only logged, with the method name and request URL. The caller sees an
            ' empty response rather than an error message.
            oGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    '-----------------Part 47-----------------
    Private Sub Collection_CashCloseReceiptUsers(ByVal sWord As String)
        Dim oGenFunc As New GenFunction
        Dim objUserProfileBLL As New Cylaza.Mediware.CAS.Domain.UserProfileBLL
        Dim dt As New DataTable
        Dim htmlwrite As New System.Text.StringBuilder
        Dim Crit As New Cylaza.Mediware.CAS.Core.Criteria
        Try
            ' A blank or all-space search word lists every user, ordered by name.
            If sWord.Trim.Length > 0 Then
                ' The word is upper-cased and its single quotes are doubled before it is placed
                ' inside the quoted LIKE pattern of the where-clause text. For example, O'Neil
                ' becomes '%O''NEIL%'.
                dt = objUserProfileBLL.GetDatatable("upper(A.USC_NAME) like '%" & sWord.Trim.ToUpper.Replace("'", "''") & "%' order by A.USC_NAME")
            Else
                dt = objUserProfileBLL.GetDatatable("1=1 order by A.USC_NAME")
            End If
            ' With no matching users nothing at all is written, not even an empty list or a "not
            ' found" message.
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Each link passes the user code and name to InsertUsersInfo. The displayed name
                ' is HTML-encoded before the search word is highlighted within it.
                htmlwrite.AppendLine("<li><a href=""javascript:InsertUsersInfo('" & JsArg(dr("UserCode")) & "','" & JsArg(dr("UserName")) & "');"">" & _
                                       GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("UserName").ToString()), HttpUtility.HtmlEncode(sWord)) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("</Ul>")
            End If
            ' When there are no rows, this writes an empty string.
            Response.Write(htmlwrite.ToString())

        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub
    Private Sub Bbank_BagSuppliers(ByVal sWord As String)
        Dim oGenFunc As New GenFunction
        Dim objBloodbankDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable
        Dim htmlwrite As New Text.StringBuilder
        Dim crit As New Cylaza.Mediware.CAS.Core.Criteria

        Try
            ' Unlike the user lookup, the search word goes to the data layer untrimmed and without
            ' escaping here.
            dt = objBloodbankDAL.BloodBankBagSupplers(sWord)
            ' As with the other lookups in this region, an empty result yields an empty response.
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' The supplier's code, name, address and contact number all go to
                ' InsertBagSuppliers. Only the name is shown and highlighted.
                htmlwrite.AppendLine("<li><a href=""javascript:InsertBagSuppliers('" & JsArg(dr("suppliercode")) & "','" & JsArg(dr("suppliername")) & "','" & JsArg(dr("Address")) & "','" & JsArg(dr("ContactNo")) & "');"">" & _
                                      GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("suppliername").ToString()), HttpUtility.HtmlEncode(sWord)) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("</Ul>")
            End If
            Response.Write(htmlwrite.ToString())

        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub

#End Region

    Private Sub Bbank_BagsForScreening(ByVal RackID As String, Category As String, sWord As String)
        Dim oGenFunc As New GenFunction
        Dim objBloodbankDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable
        Dim dt2 As New DataTable
        Dim htmlwrite As New Text.StringBuilder
        Dim Crit As New Cylaza.Mediware.CAS.Core.Criteria
        Dim LastScreenDetails As String
        Try
            ' All three filters and the session HoCode are trimmed before the query.
            dt = objBloodbankDAL.RePendingScreeingBags(RackID.Trim(), Category.Trim(), sWord.Trim(), Trim(Session("HoCode")))
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In dt.Rows
                ' Reset for each bag so that a bag with no history never inherits the previous
                ' bag's summary.
                LastScreenDetails = "Not Available"
                ' One extra query runs per listed bag, so a long list costs one round trip per
                ' row.
                dt2 = objBloodbankDAL.LastbagSummary((dr("BagNo").ToString().Trim), Trim(Session("HoCode")))
                If dt2.Rows.Count > 0 Then
                    ' The row count is shown as the number of screenings, and the date comes from
                    ' the first row only. For example, three history rows give "Total Screening(s)
                    ' : 3" plus that first row's date. The <br> tags travel through JsArg as
                    ' literal text to the page script.
                    LastScreenDetails = "Total Screening(s) : " & dt2.Rows.Count.ToString & "<br><br>Last Screen Date : " & dt2.Rows(0).Item("LastSCreenDate").ToString
                End If
                ' Eleven values go to InsertScreeingBags, in the order the page function expects.
                ' The screening summary is last.
                htmlwrite.AppendLine("<li><a href=""javascript:InsertScreeingBags('" & JsArg(dr("BagNo")) & "','" & JsArg(dr("SegmentNo")) & "','" & JsArg(dr("LotNo")) & "','" & JsArg(dr("BloodGroupCode")) & "', '" & JsArg(dr("BloodGroupName")) & "','" & JsArg(dr("BloodVolume")) & "','" & JsArg(dr("ComponentCode")) & "','" & JsArg(dr("ComponetTypeCode")) & "', '" & JsArg(dr("ComponentName")) & "', '" & JsArg(dr("ExpiryDate")) & "', '" & JsArg(LastScreenDetails) & "');"">" &
                                     GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("BagNo").ToString()), HttpUtility.HtmlEncode(sWord)) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("</Ul>")
            End If
            Response.Write(htmlwrite.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    '------------------Part 50------------
    Private Sub Bbank_BleedingTypes(ByVal sWord As String)
        Dim oGenFunc As New GenFunction
        Dim objBloodbankDAL As New Cylaza.Mediware.CAS.Domain.BloodBankBLL
        Dim dt As New DataTable
        Dim htmlwrite As New Text.StringBuilder
        Dim crit As New Cylaza.Mediware.CAS.Core.Criteria

        Try
            ' An empty result leaves the response empty, with no list tags.
            dt = objBloodbankDAL.GetBleedingTypes(sWord)
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' The bleeding gap days value travels with the type code and name to
                ' InsertBleedingTypes.
                htmlwrite.AppendLine("<li><a href=""javascript:InsertBleedingTypes('" & JsArg(dr("TypeCode")) & "','" & JsArg(dr("TypeName")) & "','" & JsArg(dr("BleedingGapDays")) & "');"">" &
                                      GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("TypeName").ToString()), HttpUtility.HtmlEncode(sWord)) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("</Ul>")
            End If
            Response.Write(htmlwrite.ToString())
        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    Private Sub NS_GetDietTypeList(Optional Searchval As String = "", Optional CsCode As String = "")
        Dim oAD As New Cylaza.Mediware.CAS.Domain.InPatDietBookingBLL
        Dim dt As New DataTable
        Dim htmlwrite As New Text.StringBuilder

        Try
            ' Both arguments are optional and default to empty strings when the caller omits them.
            dt = oAD.GetDietTypeList(Searchval, CsCode)
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' Here the call sits in onclick, with href set to void(0). Both the
                    ' description and the grey alias are highlighted with the search value.
                    htmlwrite.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDietTypeList('" & JsArg(dr("DietDesc")) & "','" & JsArg(dr("DietCode")) & "');"">" &
                                   GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("DietDesc").ToString()), HttpUtility.HtmlEncode(Searchval)) & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("DietAlias").ToString()), HttpUtility.HtmlEncode(Searchval)) & ")</span></a></li>")
                Next
                htmlwrite.AppendLine("</Ul>")
            Else
                htmlwrite.AppendLine("<Ul>")
                ' The second <li> tag is an opening tag, not a closing one. On empty input the
                ' client still gets a one-item list with a red message.
                htmlwrite.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                htmlwrite.AppendLine("</Ul>")
            End If
            Response.Write(htmlwrite.ToString())
        Catch ex As Exception
            ' Unlike the blood bank lookups, a failure here writes the exception message to the
            ' client instead of logging it.
            Response.Write(ex.Message)
        End Try
    End Sub
    Private Sub NS_GetSupplyTimeListDietType(Optional Searchval As String = "", Optional DietCode As String = "", Optional DgCode As String = "")
        Dim oAD As New Cylaza.Mediware.CAS.Domain.InPatDietBookingBLL
        Dim dt As New DataTable
        Dim htmlwrite As New Text.StringBuilder

        Try
            ' The third argument is always passed empty, so only the search value, diet code and
            ' DgCode narrow the supply times.
            dt = oAD.GetSupplyTimeList(Searchval, DietCode, "", DgCode)
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' Clicking passes the supply-time description and code to
                    ' InsertSupplyTimeListDietType.
                    htmlwrite.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSupplyTimeListDietType('" & JsArg(dr("SuplyTimDesc")) & "','" & JsArg(dr("SuplyCode")) & "');"">" &
                                   GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("SuplyTimDesc").ToString()), HttpUtility.HtmlEncode(Searchval)) & "</a></li>")
                Next
                htmlwrite.AppendLine("</Ul>")
            Else
                htmlwrite.AppendLine("<Ul>")
                htmlwrite.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                htmlwrite.AppendLine("</Ul>")
            End If
            Response.Write(htmlwrite.ToString())
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub
    Private Sub NS_GetSupplyTimeListExtraFoodType(Optional Searchval As String = "", Optional DgCode As String = "")
        Dim oAD As New Cylaza.Mediware.CAS.Domain.InPatDietBookingBLL
        Dim dt As New DataTable
        Dim htmlwrite As New Text.StringBuilder

        Try
            ' This is the same query as the diet-type variant but with no diet code, so supply
            ' times are filtered only by search value and DgCode.
            dt = oAD.GetSupplyTimeList(Searchval, "", "", DgCode)
            If dt.Rows.Count > 0 Then
                htmlwrite.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' This targets InsertSupplyTimeListExtraFoodType, so the page can tell
                    ' extra-food selections apart from diet-type ones.
                    htmlwrite.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSupplyTimeListExtraFoodType('" & JsArg(dr("SuplyTimDesc")) & "','" & JsArg(dr("SuplyCode")) & "');"">" &
                                   GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("SuplyTimDesc").ToString()), HttpUtility.HtmlEncode(Searchval)) & "</a></li>")
                Next
                htmlwrite.AppendLine("</Ul>")
            Else
                htmlwrite.AppendLine("<Ul>")
                htmlwrite.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                htmlwrite.AppendLine("</Ul>")
            End If
            Response.Write(htmlwrite.ToString())
        Catch ex As Exception
            ' Errors reach the client as plain text in place of the list.
            Response.Write(ex.Message)
        End Try
    End Sub
End Class
