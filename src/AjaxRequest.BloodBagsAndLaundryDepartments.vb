' Server-side handlers of the AJAX page that answer client lookups by writing raw text or HTML
' fragments straight into the response. Two of them build autocomplete lists. They fetch rows
' through business-layer objects, highlight each space-separated filter token in the display text,
' and emit list items whose javascript: hrefs call client functions with arguments passed through
' JsArg. The third writes a single Y or N telling the client whether a medicine is blocked for the
' patient's age. Each handler catches and only logs its own exceptions, so a failure normally
' leaves the response empty rather than producing an error page.
Imports System.IO
Imports System.Text
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.CodeDom
Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Writes a list of blood bag numbers matching sFilter for the session's hospital code, with
    ''' status passed through to GetBagNumbers. Each item shows the bag number, its expiry
    ''' (dd/MM/yyyy, blank when null) and its group alias. Clicking it passes the bag number,
    ''' volume, component name, expiry and days to expiry to InsertBagNumbers on the client.
    ''' </summary>
    Private Sub Bbank_BagNumbers(ByVal sFilter As String, Optional ByVal status As String = "")
        Try
            Dim dtBagNumbers As New DataTable
            Dim sb As New StringBuilder
            Dim sDepName As String = ""
            Dim sItemNameArr As String()
            dtBagNumbers = (New BloodBankBLL).GetBagNumbers(Session("HoCode"), sFilter, status)
            sb.AppendLine("<Ul>")
            If (dtBagNumbers.Rows.Count > 0) Then
                For Each drw As DataRow In dtBagNumbers.Rows
                    ' Splitting on single spaces yields empty tokens for repeated spaces, e.g. "A
                    ' B" gives "A", "", "B". The length check below skips them, so HighlightWord
                    ' never receives an empty word.
                    sItemNameArr = sFilter.Split(" "c)
                    sDepName = drw("BCSD_FINALBAGNO").ToString & "(Expiry:" & IIf(IsDBNull(drw("BCSH_EXPIRYDATE")), "", (New GenFunction).GetDateString(drw("BCSH_EXPIRYDATE").ToString.Trim, "dd/MM/yyyy")) & "    Group:  " & IIf(IsDBNull(drw("BGC_ALIAS")), "", drw("BGC_ALIAS").ToString.Trim) & ")"
                    For n As Integer = 0 To sItemNameArr.Count - 1
                        If (sItemNameArr(n).Length > 0) Then
                            ' Tokens are applied one after another using the "<<{0}>>" format, so
                            ' later tokens run over text that already carries the markers from
                            ' earlier ones.
                            sDepName = GenFunction.HighlightWord(sDepName, sItemNameArr(n), "<<{0}>>")
                        End If
                    Next
                    ' The marked-up label goes through HighlightMarkup before it is placed inside
                    ' the anchor as its visible text.
                    sDepName = HighlightMarkup(sDepName)

                    ' Every value in the href goes through JsArg because it sits in a
                    ' single-quoted JavaScript string inside a double-quoted HTML attribute.
                    sb.AppendLine("<li><a href=""javascript:InsertBagNumbers('" & JsArg(drw("BCSD_FINALBAGNO").ToString.Trim) & "', '" & JsArg(drw("BCSD_BLOODVOLUME").ToString.Trim) & "', '" & JsArg(drw("BCC_COMPONENTNAME").ToString.Trim) & "','" & JsArg((New GenFunction).GetDateString(drw("BCSH_EXPIRYDATE").ToString.Trim, "dd/MM/yyyy")) & "','" & JsArg(drw("DAYSTOEXP").ToString.Trim) & "');"">" & sDepName & "</a></li>")
                Next
            Else
                ' An empty result still returns a list, with one red unclickable entry, so the
                ' client always receives a list to show.
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
            End If
            sb.AppendLine("</Ul>")
            ' The output is written only once the whole list is built, so an exception inside the
            ' loop leaves the response empty and is only logged.
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim gen As New GenFunction
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Encodes a value as a single-quoted JavaScript string argument inside a javascript: href.
    ''' JavaScriptStringEncode escapes quotes and backslashes. Turning % into \x25 stops the
    ''' browser's URL percent-decoding from changing the text. HtmlAttributeEncode then escapes
    ''' characters such as double quotes and ampersands for the attribute.
    ''' </summary>
    Private Shared Function JsArg(ByVal value As String) As String
        Return System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(value).Replace("%", "\x25"))
    End Function

    ''' <summary>
    ''' Writes "Y" only when two things hold: the doctor in session has age-group medicine blocking
    ''' enabled, and CheckAgeGroupWiseMedBlocked reports _medCode as blocked for the patient's age
    ''' in days. It writes "N" when the setting is off, when the patient is not found, or when the
    ''' medicine is not blocked.
    ''' </summary>
    Private Sub EMR_AgeGroupMedCheck(ByVal _ptno As String, ByVal _medCode As String)
        Dim gen As New GenFunction
        Try
            Dim _setBll As New SettingsBLL()
            Dim isAgeGroupBlocked = _setBll.GetDoctorSettings(Session("DoCode")).EnableAgeGroupMedBlock
            If isAgeGroupBlocked = True Then
                Dim _dtPatient As New DataTable
                Dim _ptBll As New PatientBLL
                Dim _medBll As New MedicineBLL
                _dtPatient = _ptBll.GetPatientById(_ptno, "", "", "", "")
                Dim _DoB As Date = Nothing
                Dim _dayAge As Integer = 0
                Dim _mthAge As Integer = 0
                Dim _yrAge As Integer = 0
                Dim _pt_age_days = 0
                If (_dtPatient.Rows.Count > 0) Then
                    If Not IsDBNull(_dtPatient.Rows(0).Item("PTD_DOB")) Then
                        _DoB = CType(_dtPatient.Rows(0).Item("PTD_DOB"), Date)
                        ' A recorded date of birth takes precedence, and the age is the day count
                        ' from birth to today.
                        _pt_age_days = (Date.Today - _DoB).TotalDays()
                    Else
                        If Not IsDBNull(_dtPatient.Rows(0).Item("PTN_DAYAGE")) Then
                            _dayAge = CType(_dtPatient.Rows(0).Item("PTN_DAYAGE"), Integer)
                        End If
                        If Not IsDBNull(_dtPatient.Rows(0).Item("PTN_MONTHAGE")) Then
                            _mthAge = CType(_dtPatient.Rows(0).Item("PTN_MONTHAGE"), Integer)
                        End If
                        If Not IsDBNull(_dtPatient.Rows(0).Item("PTN_YEARAGE")) Then
                            _yrAge = CType(_dtPatient.Rows(0).Item("PTN_YEARAGE"), Integer)
                        End If
                        ' Without a date of birth, the age is approximated with 30-day months and
                        ' 365-day years, and missing parts count as zero. For example, 2 years, 3
                        ' months and 5 days gives 5 + 90 + 730 = 825 days.
                        _pt_age_days = _dayAge + (_mthAge * 30) + (_yrAge * 365)
                    End If
                    Dim isMedGroupBlocked = _medBll.CheckAgeGroupWiseMedBlocked(_pt_age_days, _medCode)
                    If isMedGroupBlocked = True Then
                        Response.Write("Y")
                    Else
                        Response.Write("N")
                    End If
                Else
                    Response.Write("N")
                End If
            Else
                Response.Write("N")
            End If
        Catch ex As Exception
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Writes a list of saved outlets for the session's hospital whose name contains sFilter,
    ''' narrowed by type. D selects departments/wards keyed by DP_CODE, while N, T and O are keyed
    ''' by OU_CODE. Each item calls InsertDepartmentNursingStation with code, name and senderName,
    ''' so the client knows which field asked. Any other type yields an empty list.
    ''' </summary>
    Private Sub Laundry_GetDeptOuNames(ByVal type As String, ByVal sFilter As String, ByVal senderName As String)
        Using _dtListItemTemp As New DataTable
            Dim _Laundry_BLL As New Cylaza.Mediware.CAS.Domain.LaundryBLL
            Dim sb As New StringBuilder
            Dim sDepName As String = ""

            Try
                Dim sDepNameArr As String()
                ' The filter is uppercased once, so both the Select pattern and the highlight
                ' tokens below use the uppercase form.
                sFilter = sFilter.ToUpper()
                ' Single quotes are doubled so the filter stays inside the quoted LIKE literal
                ' passed to DataTable.Select.
                Dim sFilterExpr As String = sFilter.Replace("'", "''")
                Dim _dtListItem As DataTable = (New LaundryBLL).GetSavedOutlets(Session("HoCode"))
                ' With CaseSensitive off, the LIKE comparisons in Select ignore case, so the
                ' uppercased filter still matches mixed-case names.
                _dtListItem.CaseSensitive = False

                sb.AppendLine("<Ul>")

                Select Case type
                    Case "D" 'Departments/Wards
                        ' Rows are matched on the whole filter as one substring of DEPNAME, while
                        ' highlighting below works token by token. A row can therefore match
                        ' without every highlighted token appearing in order.
                        Dim _dtListItemDep() As DataRow = _dtListItem.Select("[DOC_TYPE]='D'  AND [DEPNAME] LIKE '%" & sFilterExpr & "%'")
                        For Each drw As DataRow In _dtListItemDep
                            sDepNameArr = sFilter.Split(" "c)
                            sDepName = drw("DEPNAME").ToString()
                            For n As Integer = 0 To sDepNameArr.Count - 1
                                If (sDepNameArr(n).Length > 0) Then
                                    sDepName = GenFunction.HighlightWord(sDepName, sDepNameArr(n), "<<{0}>>")
                                End If
                            Next
                            sDepName = HighlightMarkup(sDepName)
                            sb.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & JsArg(drw("DP_CODE").ToString.Trim()) & "','" & JsArg(drw("DEPNAME").ToString.Trim) & "','" & JsArg(senderName) & "');"">" & sDepName & "</a></li>")
                        Next
                    Case "N" 'NursingStation
                        Dim _dtListItemNursing() As DataRow = _dtListItem.Select("[DOC_TYPE]='N'  AND [DEPNAME] LIKE '%" & sFilterExpr & "%'")
                        For Each drw As DataRow In _dtListItemNursing
                            sDepNameArr = sFilter.Split(" "c)
                            sDepName = drw("DEPNAME").ToString()
                            For n As Integer = 0 To sDepNameArr.Count - 1
                                If (sDepNameArr(n).Length > 0) Then
                                    sDepName = GenFunction.HighlightWord(sDepName, sDepNameArr(n), "<<{0}>>")
                                End If
                            Next
                            sDepName = HighlightMarkup(sDepName)
                            sb.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & JsArg(drw("OU_CODE").ToString.Trim()) & "','" & JsArg(drw("DEPNAME").ToString.Trim) & "','" & JsArg(senderName) & "');"">" & sDepName & "</a></li>")
                        Next


                    Case "T" 'Theatre
                        Dim _dtListItemTheatre() As DataRow = _dtListItem.Select("[DOC_TYPE]='T'  AND [DEPNAME] LIKE '%" & sFilterExpr & "%'")
                        For Each drw As DataRow In _dtListItemTheatre
                            sDepNameArr = sFilter.Split(" "c)
                            sDepName = drw("DEPNAME").ToString()
                            For n As Integer = 0 To sDepNameArr.Count - 1
                                If (sDepNameArr(n).Length > 0) Then
                                    sDepName = GenFunction.HighlightWord(sDepName, sDepNameArr(n), "<<{0}>>")
                                End If
                            Next
                            sDepName = HighlightMarkup(sDepName)
                            sb.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & JsArg(drw("OU_CODE").ToString.Trim()) & "','" & JsArg(drw("DEPNAME").ToString.Trim) & "','" & JsArg(senderName) & "');"">" & sDepName & "</a></li>")
                        Next

                    Case "O" 'ot room
                        ' The O type covers rows with DOC_TYPE O or C, while the other cases match
                        ' a single type.
                        Dim _dtListItemOTRoom() As DataRow = _dtListItem.Select("[DOC_TYPE] in ('O','C')  AND [DEPNAME] LIKE '%" & sFilterExpr & "%'")
                        For Each drw As DataRow In _dtListItemOTRoom
                            sDepNameArr = sFilter.Split(" "c)
                            sDepName = drw("DEPNAME").ToString()
                            For n As Integer = 0 To sDepNameArr.Count - 1
                                If (sDepNameArr(n).Length > 0) Then
                                    sDepName = GenFunction.HighlightWord(sDepName, sDepNameArr(n), "<<{0}>>")
                                End If
                            Next
                            sDepName = HighlightMarkup(sDepName)
                            sb.AppendLine("<li><a href=""javascript:InsertDepartmentNursingStation('" & JsArg(drw("OU_CODE").ToString.Trim()) & "','" & JsArg(drw("DEPNAME").ToString.Trim) & "','" & JsArg(senderName) & "');"">" & sDepName & "</a></li>")
                        Next

                End Select
                sb.AppendLine("</Ul>")
                ' As in the bag list, nothing is written until the list is complete, so a failing
                ' Select or row access leaves the response empty.
                Response.Write(sb.ToString)
            Catch ex As Exception
                Dim gen As New GenFunction
                gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try
        End Using
    End Sub

End Class
