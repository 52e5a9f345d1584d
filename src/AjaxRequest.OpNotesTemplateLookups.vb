Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Text
Imports System.Linq
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes an HTML list of operation-note templates to the response, in two lookups: the first
    ''' gets department codes for the supplied codes, and the second gets the templates of the given
    ''' Type for those departments. When the second lookup returns no rows, nothing but an empty
    ''' string is written.
    ''' </summary>
    Private Sub EMR_OPNotesTemplates(ByVal Type As String, ByVal StrDPCodes As String)

        Dim objDoctor As DoctorBLL = New DoctorBLL
        Dim objOperationNotesMaster As OperationNotesBLL
        Dim _OPMasterDo As New DataTable
        Dim _OpMasterDt As DataRow
        Dim sb As New StringBuilder
        Dim Finrow As Integer
        Dim saa As String = ""
        objOperationNotesMaster = New OperationNotesBLL
        Dim StrSlnos As String = ""
        Try
            ' Turns the comma-separated input into the body of a quoted SQL list. Double quotes
            ' become single quotes, every single quote is doubled, and each comma becomes "','".
            ' For example, A,B becomes A','B, ready for outer quotes.
            StrDPCodes = StrDPCodes.Replace("""", "'")
            StrDPCodes = StrDPCodes.Replace("'", "''")
            StrDPCodes = StrDPCodes.Replace(",", "','")
            _OPMasterDo = objOperationNotesMaster.GeOpNotesDPCode(StrDPCodes)
            ' With no matching departments, StrSlnos stays empty and the template lookup below
            ' still runs with an empty list.
            If _OPMasterDo.Rows.Count > 0 Then
                ' Finrow starts at 0 here, so it indexes the same row the loop is on. The result
                ' is a list such as 'D1','D2', with quotes inside each code doubled.
                For Each dr As Object In _OPMasterDo.Rows
                    If StrSlnos <> "" Then
                        StrSlnos = StrSlnos + ","
                    End If
                    StrSlnos = StrSlnos + "'" & _OPMasterDo.Rows(Finrow)("Dp_code").ToString.Replace("'", "''") & "'"
                    Finrow = Finrow + 1
                Next

            End If
            _OPMasterDo = objOperationNotesMaster.GetOperationNotesTemplates(Type, StrSlnos)
            ' Finrow is reused as the 1-based serial number shown in the first column, so the
            ' first template is numbered 1.
            Finrow = 1
            ' The opening tags are written only when there are rows, and the closing tags below
            ' use the same test. This keeps the markup balanced and leaves the output empty when
            ' nothing matches.
            If _OPMasterDo.Rows.Count > 0 Then

                sb.AppendLine("<Ul>")
                sb.AppendLine("<li>")
                sb.AppendLine("<div height='150px'>")
                sb.AppendLine("<table width='100%'>")
                sb.AppendLine("<h>slno</h><h>Description</h><h>Select</h>")
            End If
            ' Each template row becomes one table row with its serial number, its OPDESC text as
            ' read from the row, and a checkbox.
            For Each _OpMasterDt In _OPMasterDo.Rows

                sb.AppendLine("<tr>")
                sb.AppendLine("<td> " & Finrow & "</td>")
                sb.AppendLine("<td>" & _OpMasterDt("OPDESC") & "</td>")
                sb.AppendLine("<td nowrap><input type='checkbox' runat='server' id='chkSelect' /></td>")

                sb.AppendLine("</tr>")
                Finrow = Finrow + 1
            Next


            If _OPMasterDo.Rows.Count > 0 Then

                sb.AppendLine("</table>")
                sb.AppendLine("</div>")
                sb.AppendLine("</li>")
                sb.AppendLine("</Ul>")
                sb.AppendLine("<input type='button' style='margin-top: 10px;margin-right: 5px;float:right;' id='btnClose' value='Close' title='Close' class='NewButton' runat='server' />")
                sb.AppendLine("<input type='button' style='margin-top: 10px;margin-right: 14px;float:right;'  id='btnAddTreatment' value='Add' title='Add Treatment' class='NewButton' />")

            End If
            ' The response is written only after the whole string is built, so an exception
            ' anywhere above writes nothing and is only logged.
            Response.Write(sb.ToString)

        Catch exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, exp, "", "")
        End Try

    End Sub


    ''' <summary>
    ''' Writes a list of nurses whose names contain sWord. Each entry calls InsertNurse on the
    ''' client, and the NurCode list names nurses to leave out.
    ''' </summary>
    Private Sub EMR_NurseList(ByVal sWord As String, Optional ByVal NurCode As String = "")
        Dim objNurseList As NurseStationBLL = New NurseStationBLL
        Dim _Nusresdt As New DataTable
        Dim sb As New StringBuilder
        Dim strWhere As String
        Try

            ' The name filter is a substring match on the upper-cased word. For example, "ann"
            ' gives NR_NAME like '%ANN%'. When the NrSlno request value is present, the result is
            ' also restricted to that one serial number.
            If Request("NrSlno") <> "" Then
                strWhere = " AND NR_NAME like '%" + sWord.ToUpper.Replace("'", "''") + "%'  AND NR_SLNO='" + Request("NrSlno").Trim.Replace("'", "''") + "' "
            Else
                strWhere = " AND NR_NAME like '%" + sWord.ToUpper.Replace("'", "''") + "%' "

            End If
            ' In Visual Basic, comparing a string with Nothing treats Nothing as an empty string,
            ' so both tests pass only for a non-empty list.
            If NurCode <> Nothing Then
                If NurCode <> "" Then
                    ' Uses the same quoting as the template list. For example, N1,N2 becomes not
                    ' in ( 'N1','N2'), which leaves both nurses out of the result.
                    NurCode = NurCode.Replace("""", "'")
                    NurCode = NurCode.Replace("'", "''")
                    NurCode = NurCode.Replace(",", "','")
                    strWhere = strWhere + " AND nr_slno not in ( '" + NurCode + "')"
                End If
            End If
            _Nusresdt = objNurseList.GetNurses(strWhere)
            If _Nusresdt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' When the ctrlId request value is present, it is passed to InsertNurse as the second
            ' argument, ahead of the serial number and user code. Otherwise the call has three
            ' arguments.
            If Request("ctrlId") <> "" Then
                For Each DoctorsDt As DataRow In _Nusresdt.Rows

                    ' Single quotes in the name are escaped as \' so the name stays one JavaScript
                    ' string literal inside the onclick handler. The visible text comes from
                    ' GenFunction.HighlightWord applied to sWord.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertNurse('" & DoctorsDt("nr_name").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & DoctorsDt("nr_Slno") & "','" & DoctorsDt("UserCode") & "');"">" & GenFunction.HighlightWord(DoctorsDt("nr_name").ToString, sWord, "") & "</a></li>")

                Next
            Else

                For Each DoctorsDt As DataRow In _Nusresdt.Rows

                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertNurse('" & DoctorsDt("nr_name").ToString.Replace("'", "\'") & "','" & DoctorsDt("nr_slno") & "','" & DoctorsDt("UserCode") & "');"">" & GenFunction.HighlightWord(DoctorsDt("nr_name").ToString, sWord, "") & "</a></li>")

                Next
            End If
            If _Nusresdt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)

        Catch exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, exp, "", "")
        End Try


    End Sub
    ''' <summary>
    ''' Writes a list of doctors for the ER lookup. The query uses the Word and CallFrom request
    ''' values directly, while sWord is used only for highlighting.
    ''' </summary>
    Private Sub CD_LoadERDoctor(ByVal sWord As String)
        Dim ptRegBll As CANewRegistrationBLL = New CANewRegistrationBLL
        Dim _doctorsdt As New DataTable
        Dim sb As New StringBuilder
        Try
            _doctorsdt = ptRegBll.GetDoctors(Request("Word"), Request("CallFrom"))
            If _doctorsdt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' The second argument of InsertERDoctors is the search word when one was sent, and "N"
            ' when it was not. Within each case, the ctrlId request value only adds a fourth
            ' argument.
            If Request("Word") <> "" Then
                For Each DoctorsDt As DataRow In _doctorsdt.Rows
                    If Request("ctrlId") <> "" Then
                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertERDoctors('" & DoctorsDt("DOC_NAME").ToString.Replace("'", "\'") & "','" & JsArg(Request("Word")) & "','" & DoctorsDt("DO_CODE") & "','" & JsArg(Request("ctrlId")) & "');"">" & GenFunction.HighlightWord(DoctorsDt("DOC_NAME").ToString, sWord, "") & "</a></li>")
                    Else
                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertERDoctors('" & DoctorsDt("DOC_NAME").ToString.Replace("'", "\'") & "','" & JsArg(Request("Word")) & "','" & DoctorsDt("DO_CODE") & "');"">" & GenFunction.HighlightWord(DoctorsDt("DOC_NAME").ToString, sWord, "") & "</a></li>")
                    End If
                Next
            Else
                For Each DoctorsDt As DataRow In _doctorsdt.Rows
                    If Request("ctrlId") <> "" Then
                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertERDoctors('" & DoctorsDt("DOC_NAME").ToString.Replace("'", "\'") & "','N','" & DoctorsDt("DO_CODE") & "','" & JsArg(Request("ctrlId")) & "');"">" & GenFunction.HighlightWord(DoctorsDt("DOC_NAME").ToString, sWord, "") & "</a></li>")
                    Else
                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertERDoctors('" & DoctorsDt("DOC_NAME").ToString.Replace("'", "\'") & "','N','" & DoctorsDt("DO_CODE") & "');"">" & GenFunction.HighlightWord(DoctorsDt("DOC_NAME").ToString, sWord, "") & "</a></li>")
                    End If
                Next
            End If
            If _doctorsdt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, exp, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Writes a list of anaesthesia entries that match sWord. TblFrom chooses both the query and
    ''' the column pair used for each entry.
    ''' </summary>
    Private Sub EMR_AnaesthasiaList(ByVal sWord As String, Optional ByVal ctrlId As String = "", Optional ByVal TblFrom As String = "")
        Dim objNurseList As NurseStationBLL = New NurseStationBLL
        Dim _Anaesthasiadt As New DataTable
        Dim sb As New StringBuilder
        Dim strWhere As String
        Try

            ' When TblFrom is "Y", the entries are matched and shown through ANC_DESC and AN_CODE.
            ' Any other value, including the empty default, uses AS_DESC and AS_CODE. TblFrom is
            ' also passed on to GetAnaesthasia, so the filter column and the table it queries
            ' change together.
            If TblFrom = "Y" Then
                strWhere = " AND ANC_DESC like '%" + sWord.ToUpper.Replace("'", "''") + "%'"
            Else
                strWhere = " AND AS_DESC like '%" + sWord.ToUpper.Replace("'", "''") + "%'"
            End If

            _Anaesthasiadt = objNurseList.GetAnaesthasia(strWhere, TblFrom)
            If _Anaesthasiadt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' The branch depends on the ctrlId request value, not on the ctrlId parameter. When
            ' the request value is present, it becomes the second argument of InsertAnaesthasia.
            If Request("ctrlId") <> "" Then
                For Each AnaDt As DataRow In _Anaesthasiadt.Rows

                    If TblFrom = "Y" Then
                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAnaesthasia('" & AnaDt("ANC_DESC").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & AnaDt("AN_CODE") & "');"">" & GenFunction.HighlightWord(AnaDt("ANC_DESC").ToString, sWord, "") & "</a></li>")
                    Else
                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAnaesthasia('" & AnaDt("AS_DESC").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & AnaDt("AS_CODE") & "');"">" & GenFunction.HighlightWord(AnaDt("AS_DESC").ToString, sWord, "") & "</a></li>")
                    End If

                Next
            Else

                For Each AnaDt As DataRow In _Anaesthasiadt.Rows

                    If TblFrom = "Y" Then
                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAnaesthasia('" & AnaDt("ANC_DESC").ToString.Replace("'", "\'") & "','" & AnaDt("AN_CODE") & "');"">" & GenFunction.HighlightWord(AnaDt("ANC_DESC").ToString, sWord, "") & "</a></li>")
                    Else
                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAnaesthasia('" & AnaDt("AS_DESC").ToString.Replace("'", "\'") & "','" & AnaDt("AS_CODE") & "');"">" & GenFunction.HighlightWord(AnaDt("AS_DESC").ToString, sWord, "") & "</a></li>")
                    End If
                Next
            End If
            If _Anaesthasiadt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)

        Catch exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, exp, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Writes a list of wound-closure entries whose description contains sWord. Each entry calls
    ''' InsertWoundClosure on the client.
    ''' </summary>
    Private Sub EMR_GetWoundClosure(ByVal sWord As String, Optional ByVal deptCode As String = "")
        Dim objOperation As OperationNotesBLL = New OperationNotesBLL
        Dim _WoundClosueDt As New DataTable
        Dim sb As New StringBuilder
        Dim strWhere As String
        Try
            ' This fragment starts its own WHERE clause, unlike the nurse filter, which starts
            ' with AND.
            strWhere = " where WO_DESC like '%" + sWord.ToUpper.Replace("'", "''") + "%'"
            ' The department and the status check WO_STATUS='Y' are added together, and only when
            ' deptCode is given. For example, with no deptCode, matches from every department and
            ' of any status are listed.
            If deptCode <> "" Then
                strWhere = strWhere + " AND DP_CODE='" + deptCode.Replace("'", "''") + "' AND WO_STATUS='Y'"
            End If

            _WoundClosueDt = objOperation.GetWoundClosureMaster(strWhere)
            If _WoundClosueDt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            ' When the ctrlId request value is present, it is passed between the description and
            ' WO_CODE. Otherwise the call gets only those two values.
            If Request("ctrlId") <> "" Then
                For Each WclosureDt As DataRow In _WoundClosueDt.Rows

                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertWoundClosure('" & WclosureDt("WO_DESC").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & WclosureDt("WO_CODE") & "');"">" & GenFunction.HighlightWord(WclosureDt("WO_DESC").ToString, sWord, "") & "</a></li>")
                Next
            Else

                For Each WclosureDt As DataRow In _WoundClosueDt.Rows

                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertWoundClosure('" & WclosureDt("WO_DESC").ToString.Replace("'", "\'") & "','" & WclosureDt("WO_CODE") & "');"">" & GenFunction.HighlightWord(WclosureDt("WO_DESC").ToString, sWord, "") & "</a></li>")
                Next
            End If
            If _WoundClosueDt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)

        Catch exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, exp, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Writes a list of suture materials whose description contains sWord. It uses the same filter,
    ''' list and ctrlId rules as the wound-closure lookup, with the sm_ columns.
    ''' </summary>
    Private Sub EMR_GetStutureMaterial(ByVal sWord As String, Optional ByVal deptCode As String = "")

        Dim objOperation As OperationNotesBLL = New OperationNotesBLL
        Dim _SutureMaterial As New DataTable
        Dim sb As New StringBuilder
        Dim strWhere As String
        Try

            strWhere = " where sm_DESC like '%" + sWord.ToUpper.Replace("'", "''") + "%'"
            ' As with wound closure, the department and the status SM_STATUS='Y' are both added
            ' only when deptCode is given, so an empty deptCode also lifts the status filter.
            If deptCode <> "" Then
                strWhere = strWhere + " AND DP_CODE='" + deptCode.Replace("'", "''") + "' AND SM_STATUS='Y'"
            End If

            _SutureMaterial = objOperation.GetStutureMaterial(strWhere)
            If _SutureMaterial.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If Request("ctrlId") <> "" Then
                For Each sureDt As DataRow In _SutureMaterial.Rows

                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertStutureMaterial('" & sureDt("sm_DESC").ToString.Replace("'", "\'") & "','" & JsArg(Request("ctrlId")) & "','" & sureDt("sm_code") & "');"">" & GenFunction.HighlightWord(sureDt("sm_DESC").ToString, sWord, "") & "</a></li>")
                Next
            Else
                For Each sureDt As DataRow In _SutureMaterial.Rows

                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertStutureMaterial('" & sureDt("sm_DESC").ToString.Replace("'", "\'") & "','" & sureDt("sm_code") & "');"">" & GenFunction.HighlightWord(sureDt("sm_DESC").ToString, sWord, "") & "</a></li>")
                Next
            End If

            If _SutureMaterial.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            ' If nothing matched, the response is an empty string, because no list tags were
            ' opened.
            Response.Write(sb.ToString)

        Catch exp As Exception
            Dim gn As New GenFunction
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & exp.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, exp, "", "")
        End Try

    End Sub

End Class
