Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Data
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Text
Imports Cylaza.Sysatro.CAS.Domain
Partial Class AjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Further AjaxRequest lookups for referral doctors, physiotherapy sessions, call statuses,
    ''' doctors with departments, departments and menu entries. Each method calls a business-layer
    ''' query with the search word and writes a &lt;Ul&gt; of links whose href or onclick invokes a
    ''' page-side Insert function. Response.Write comes last in each Try, so a failure anywhere is
    ''' logged through GenFunction and writes nothing. The department and menu lookups highlight
    ''' every space-separated word of the filter through &lt;&lt; &gt;&gt; markers. The two menu
    ''' lookups answer an empty result with a No Data Found item instead of an empty body. In the
    ''' methods that read it, a non-empty ctrlId adds the JsArg-escaped control id to each Insert
    ''' call.
    ''' </summary>
    Private Sub EMR_ExternalDoctorList(ByVal sWord As String)
        Dim _BLL As New Cylaza.Mediware.CAS.Domain.DischargeSummaryBLL
        Dim _DT As New DataTable
        Dim _Output As New StringBuilder
        Dim STR_FILTER As String = ""

        Try

            ' The second argument to GetReffDoctors is always empty here.
            _DT = _BLL.GetReffDoctors(sWord, "")

            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("<Ul>")
            End If
            ' With ctrlId, the control id sits between the name and DoCode in the InsertDoctor
            ' call; otherwise the call has only the name and code.
            If Not Request("ctrlId") = "" Then
                For Each dr As DataRow In _DT.Rows
                    _Output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr("DocName").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & dr("DoCode") & "');"">" & GenFunction.HighlightWord(dr("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In _DT.Rows
                    _Output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr("DocName").ToString.Replace("'", "\'") & "','" & dr("DoCode") & "');"">" & GenFunction.HighlightWord(dr("DocName").ToString(), sWord, "") & "</a></li>")
                Next

            End If

            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("</Ul>")
            End If
            Response.Write(_Output.ToString())
        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists physiotherapy sessions matching sWord as InsertSession links carrying the description
    ''' and PSN_SLNO.
    ''' </summary>
    Private Sub EMR_Physession(ByVal sWord As String)
        Dim _BLL As New Cylaza.Mediware.CAS.Domain.PhysiotherapyScheduleBLL
        Dim _DT As New DataTable
        Dim _Output As New StringBuilder
        Dim STR_FILTER As String = ""

        Try

            ' Loadsessionlist receives the raw search word; the description is escaped for the JS
            ' literal per row below.
            _DT = _BLL.Loadsessionlist(sWord)


            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("<Ul>")
            End If
            ' With ctrlId, the control id is the second InsertSession argument and PSN_SLNO the
            ' third; without it, PSN_SLNO is second.
            If Not Request("ctrlId") = "" Then
                For Each dr As DataRow In _DT.Rows
                    _Output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSession('" & dr("PSC_DESC").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & dr("PSN_SLNO") & "');"">" & GenFunction.HighlightWord(dr("PSC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each dr As DataRow In _DT.Rows
                    _Output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSession('" & dr("PSC_DESC").ToString.Replace("'", "\'") & "','" & dr("PSN_SLNO") & "');"">" & GenFunction.HighlightWord(dr("PSC_DESC").ToString(), sWord, "") & "</a></li>")
                Next

            End If

            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("</Ul>")
            End If
            Response.Write(_Output.ToString())
        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Lists doctor call statuses matching sWord as InsertStatus links.
    ''' </summary>
    Private Sub NS_GetCallStatus(ByVal sWord As String)
        Dim _BLL As New Cylaza.Mediware.CAS.Domain.NSDoctorCallSheduleBLL
        Dim _DT As New DataTable
        Dim _Output As New StringBuilder
        Try

            _DT = _BLL.GetDoctorCallStatus(sWord)

            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In _DT.Rows
                ' A backslash is put before each quote in the status text. Every link passes the
                ' same request Status value, through JsArg, as its second argument.
                _Output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertStatus('" & dr("CALLSTATUS").ToString.Replace("'", "\'") & "','" & JsArg(Request("Status")) & "');"">" & GenFunction.HighlightWord(dr("CALLSTATUS").ToString(), sWord, "") & "</a></li>")

            Next

            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("</Ul>")
            End If
            Response.Write(_Output.ToString())
        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Lists doctors with their department as InsertDoctor links carrying name, code, department
    ''' description and department code.
    ''' </summary>
    Private Sub EMR_GetDoctorAndDepartmentList(ByVal sWord As String)
        Dim _BLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL
        Dim _DT As New DataTable
        Dim _Output As New StringBuilder
        Dim STR_FILTER As String = ""

        Try
            ' An empty sWord leaves STR_FILTER empty, and it is passed to GetDatatable as is.
            ' Otherwise the name pattern is upper-cased with quotes doubled.
            If sWord.Length > 0 Then
                STR_FILTER = " DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' "
            End If

            _DT = _BLL.GetDatatable(STR_FILTER, "", "", "")

            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("<Ul>")
            End If
            ' Here ctrlId is the fifth argument, after the department code, unlike
            ' EMR_ExternalDoctorList and BB_DoctorList, where it comes second.
            If Not Request("ctrlId") = "" Then
                For Each dr As DataRow In _DT.Rows
                    _Output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr("DocName").ToString.Replace("'", "\'") & "','" & dr("DoCode") & "','" & dr("DPC_DESC") & "','" & dr("DepartmentCode") & "','" & JsArg(Request("ctrlId")) & "');"">" & GenFunction.HighlightWord(dr("DocName").ToString(), sWord, "") & "</a></li>")

                Next
            Else
                For Each dr As DataRow In _DT.Rows
                    _Output.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr("DocName").ToString.Replace("'", "\'") & "','" & dr("DoCode") & "','" & dr("DPC_DESC") & "','" & dr("DepartmentCode") & "');"">" & GenFunction.HighlightWord(dr("DocName").ToString(), sWord, "") & "</a></li>")
                Next

            End If
            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("</Ul>")
            End If

            Response.Write(_Output.ToString())
        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Lists departments matching sFilter as InsertDepartment links, with Favourite passed through
    ''' to the query.
    ''' </summary>
    Private Sub EMR_GetDepartment(ByVal sFilter As String, Optional ByVal Favourite As String = "")
        Dim _DT As New DataTable
        Dim _Output As New StringBuilder
        Dim STR_FILTER As String = ""

        Dim _BLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL

        Try
            _DT = _BLL.EMR_GetDepartment(sFilter, Favourite)
            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In _DT.Rows


                ' Each space-separated word of sFilter is marked in the description in turn, and
                ' empty pieces from repeated spaces are skipped. Marking first keeps a later word
                ' from matching inside markup added for an earlier one.
                Dim strFilArr() As String = sFilter.Split(" "c)
                STR_FILTER = dr("DPC_DESC").ToString
                For i = 0 To strFilArr.Count - 1
                    If strFilArr(i).Length > 0 Then
                        STR_FILTER = GenFunction.HighlightWord(STR_FILTER, strFilArr(i), "<<{0}>>")
                    End If
                Next

                ' Unlike the menu lookups below, the markers are converted through HighlightMarkup
                ' instead of inline Replace calls.
                STR_FILTER = HighlightMarkup(STR_FILTER)

                If Not Request("ctrlId") = "" Then

                    ' Both the description and the control id go through JsArg, while DP_CODE is
                    ' only trimmed.
                    _Output.AppendLine("<li><a href=""javascript:InsertDepartment('" & dr("DP_CODE").ToString.Trim & "','" & JsArg(dr("DPC_DESC").ToString.Trim) & "','" & JsArg(Request("ctrlId").ToString.Trim) & "');"">" & STR_FILTER & "</a></li>")
                Else

                    _Output.AppendLine("<li><a href=""javascript:InsertDepartment('" & dr("DP_CODE").ToString.Trim & "','" & JsArg(dr("DPC_DESC").ToString.Trim) & "');"">" & STR_FILTER & "</a></li>")

                End If

            Next

            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("</Ul>")

            End If
            Response.Write(_Output.ToString())
        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Disposes the table on both success and failure.
            _DT.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Lists submenus of module _Module matching sWord as InsertSubMenu links carrying the submenu
    ''' name and its NMAIN_MENU value.
    ''' </summary>
    Private Sub EMR_GetSubMenuList(ByVal _Module As String, ByVal sWord As String)
        Dim _DT As New DataTable
        Dim _Output As New StringBuilder
        Dim STR_FILTER As String = ""

        Dim _BLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL

        Try
            Dim MPBll As New MandatoryPageParameterSettingBLL
            ' The query goes through MandatoryPageParameterSettingBLL, not the DoctorBLL created
            ' above.
            _DT = MPBll.GetSubMenuList(_Module, sWord)
            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("<Ul>")
                For Each dr As DataRow In _DT.Rows
                    Dim strFilArr() As String = sWord.Split(" "c)
                    STR_FILTER = dr("SUBMENU_NAME").ToString
                    For i = 0 To strFilArr.Count - 1
                        If strFilArr(i).Length > 0 Then
                            STR_FILTER = GenFunction.HighlightWord(STR_FILTER, strFilArr(i), "<<{0}>>")
                        End If
                    Next

                    ' The << >> markers become red spans only after every word has been marked, so
                    ' with sWord blood test each of the two words is marked separately.
                    STR_FILTER = STR_FILTER.Replace("<<", "<span style='color:red'>")
                    STR_FILTER = STR_FILTER.Replace(">>", "</span>")
                    If Not Request("ctrlId") = "" Then

                        _Output.AppendLine("<li><a href=""javascript:InsertSubMenu('" & dr("SUBMENU_NAME").ToString.Trim & "','" & dr("NMAIN_MENU").ToString.Trim & "','" & JsArg(Request("ctrlId").ToString.Trim) & "');"">" & STR_FILTER & "</a></li>")
                    Else

                        _Output.AppendLine("<li><a href=""javascript:InsertSubMenu('" & dr("SUBMENU_NAME").ToString.Trim & "','" & dr("NMAIN_MENU").ToString.Trim & "');"">" & STR_FILTER & "</a></li>")

                    End If
                Next
                _Output.AppendLine("</Ul>")
            Else
                ' No rows yields a single No Data Found item, so the response is never empty.
                _Output.AppendLine("<Ul>")
                _Output.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                _Output.AppendLine("</Ul>")
            End If

            Response.Write(_Output.ToString())
        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            _DT.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Works like EMR_GetSubMenuList but is narrowed to submenu _SubId and reads NSUBMENU_NAME and
    ''' NSUBMENU_ID; each link passes the name, then the id.
    ''' </summary>
    Private Sub EMR_GetWebMenuList(ByVal _Module As String, ByVal _SubId As String, ByVal sWord As String)
        Dim _DT As New DataTable
        Dim _Output As New StringBuilder
        Dim STR_FILTER As String = ""

        Dim _BLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL

        Try
            Dim MPBll As New MandatoryPageParameterSettingBLL
            _DT = MPBll.GetWebMenuList(_Module, _SubId, sWord)
            If _DT.Rows.Count > 0 Then
                _Output.AppendLine("<Ul>")
                For Each dr As DataRow In _DT.Rows
                    Dim strFilArr() As String = sWord.Split(" "c)
                    STR_FILTER = dr("NSUBMENU_NAME").ToString
                    For i = 0 To strFilArr.Count - 1
                        If strFilArr(i).Length > 0 Then
                            STR_FILTER = GenFunction.HighlightWord(STR_FILTER, strFilArr(i), "<<{0}>>")
                        End If
                    Next

                    ' As in the submenu lookup, markers are replaced only after all words of sWord
                    ' have been marked.
                    STR_FILTER = STR_FILTER.Replace("<<", "<span style='color:red'>")
                    STR_FILTER = STR_FILTER.Replace(">>", "</span>")
                    If Not Request("ctrlId") = "" Then

                        ' When given, the control id is the third argument, after the name and the
                        ' id.
                        _Output.AppendLine("<li><a href=""javascript:InsertWebMenu('" & dr("NSUBMENU_NAME").ToString.Trim & "','" & dr("NSUBMENU_ID").ToString.Trim & "','" & JsArg(Request("ctrlId").ToString.Trim) & "');"">" & STR_FILTER & "</a></li>")
                    Else

                        _Output.AppendLine("<li><a href=""javascript:InsertWebMenu('" & dr("NSUBMENU_NAME").ToString.Trim & "','" & dr("NSUBMENU_ID").ToString.Trim & "');"">" & STR_FILTER & "</a></li>")

                    End If
                Next
                _Output.AppendLine("</Ul>")
            Else
                _Output.AppendLine("<Ul>")
                ' No rows yields a single No Data Found item, so the response is never empty.
                _Output.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                _Output.AppendLine("</Ul>")
            End If

            Response.Write(_Output.ToString())
        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' Disposes the table on both success and failure.
            _DT.Dispose()
        End Try
    End Sub
End Class
