Imports System
Imports System.Data.Odbc
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Web.Services
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.SessionState
Imports System.Data
Imports System.IO
Imports System.Text.RegularExpressions
Imports Cylaza.Mediware.Security

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region "EMR"

    ''' <summary>
    ''' Looks up referring doctors matching Word and writes a list of links that call
    ''' InsertRefDoctors. Each link passes the code, the proper-cased name, the hospital description
    ''' (RHC_DESC) and the department description (DPC_DESC). An empty result writes an empty
    ''' response.
    ''' </summary>
    Private Sub EMR_LoadRefDoctors(Word As String, ReffHosp As String)

        Dim Gen As New GenFunction
        Dim Emr As New EMRItemBLL()
        Dim objInfo As New DataTable
        Dim sBuilder As New System.Text.StringBuilder
        Dim DocName As String = ""
        Try
            ' Only Word drives the lookup; the other two arguments are passed as empty strings.
            objInfo = Emr.GetRefDoctors(Word, "", "")
            If objInfo.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            For Each objRow As DataRow In objInfo.Rows
                DocName = objRow("DOC_NAME").ToString()
                ' The name argument has apostrophes removed so it cannot end the JavaScript
                ' string. The two description arguments go through ScriptArgument instead. The
                ' visible link text keeps the original name, proper-cased.
                sBuilder.AppendLine("<li><a href=""javascript:InsertRefDoctors('" + objRow("DO_CODE").ToString().Trim() + "','" + StrConv(objRow("DOC_NAME").ToString().Trim().Replace("'", ""), VbStrConv.ProperCase) + "','" + ScriptArgument(StrConv(objRow("RHC_DESC").ToString(), VbStrConv.ProperCase)) + "','" + ScriptArgument(StrConv(objRow("DPC_DESC").ToString(), VbStrConv.ProperCase)) + "');"">" + StrConv(DocName, VbStrConv.ProperCase) & "</a></li>")
            Next
            If objInfo.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            ' Errors are logged and swallowed. Because Response.Write is the last step in the Try,
            ' a failure mid-loop writes nothing.
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' The table is disposed whether the lookup succeeded or failed.
            objInfo.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same lookup as EMR_LoadRefDoctors. Here the visible text also shows department and
    ''' hospital, and the caller's ReffDocId, DoctorCode, DepId and HospId are echoed into
    ''' InsertReqDoctors. Note that DoctorCode is placed before DepId, unlike in the parameter list.
    ''' </summary>
    Private Sub EMR_LoadRequestDoctor(Word As String, ReffDocId As String, DepId As String, HospId As String, DoctorCode As String)
        Dim Gen As New GenFunction
        Dim Emr As New EMRItemBLL()
        Dim objInfo As New DataTable
        Dim sBuilder As New System.Text.StringBuilder
        Dim DocName As String = ""
        Try
            objInfo = Emr.GetRefDoctors(Word, "", "")
            If objInfo.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            For Each objRow As DataRow In objInfo.Rows
                DocName = objRow("DOC_NAME").ToString()
                ' A comma is added only for a non-DBNull value, and DBNull.ToString gives "", so a
                ' missing part adds nothing. Example: department "CARDIOLOGY" and hospital DBNull
                ' give "Name, Cardiology". A non-null but empty value still adds ", ".
                If Not IsDBNull(objRow("DPC_DESC")) Then
                    DocName += ", "
                End If
                DocName += StrConv(objRow("DPC_DESC").ToString().Trim(), VbStrConv.ProperCase)
                If Not IsDBNull(objRow("RHC_DESC")) Then
                    DocName += ", "
                End If
                DocName += StrConv(objRow("RHC_DESC").ToString().Trim(), VbStrConv.ProperCase)
                sBuilder.AppendLine("<li><a href=""javascript:InsertReqDoctors('" + objRow("DO_CODE").ToString().Trim() + "','" + StrConv(objRow("DOC_NAME").ToString().Trim().Replace("'", ""), VbStrConv.ProperCase) + "','" & ScriptArgument(ReffDocId) & "','" & ScriptArgument(DoctorCode) & "','" & ScriptArgument(DepId) & "','" & ScriptArgument(HospId) & "','" + ScriptArgument(StrConv(objRow("DPC_DESC").ToString().Trim(), VbStrConv.ProperCase)) + "','" + ScriptArgument(StrConv(objRow("RHC_DESC").ToString().Trim(), VbStrConv.ProperCase)) + "');"">" + StrConv(DocName, VbStrConv.ProperCase) + "</a></li>")
            Next
            If objInfo.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            objInfo.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A Format request value of exactly "LIST" (case-sensitive) writes a full template table with
    ''' edit and add icons. Any other value writes an autocomplete list of InsertTemplate links with
    ''' sWord highlighted.
    ''' </summary>
    Private Sub GetPrescTemplate(Type As String, MhCode As String, DoCode As String, ByVal sWord As String)
        Dim emr As New PrescriptionBLL
        Dim dtTemplates As New DataTable
        Dim strVal As New System.Text.StringBuilder
        Dim index As Integer
        Try
            Dim Format As String = ""
            If Len(Request("Format")) > 0 Then
                Format = Request("Format")
            End If
            index = 0
            dtTemplates = emr.GetPrescriptionTemplate(Type, MhCode, DoCode, sWord)
            If Format = "LIST" Then
                strVal.Append("<table style='width:100%;margin-bottom:10px;' id='tblPrescTemplates' border='0' cellspacing='0' cellpadding='2' class='TableData FS11 TableDataHover'>")
                strVal.Append("<thead>")
                strVal.Append("<tr class='TableHead' style='height:28px' >")
                strVal.Append("<th style='width: 2%; height: 18px;' nowrap='nowrap'>SI#</th>")
                strVal.Append("<th style='width: 64%; height: 18px;' align='left'>Description</th>")
                strVal.Append("<th style='width: 30%; height: 18px;' align='left'>Created By</th>")
                strVal.Append("<th style='width: 2%; height: 18px;' align='left'></th>")
                strVal.Append("<th style='width: 2%; height: 18px;' align='left'></th>")
                strVal.Append("</tr>")
                strVal.Append("</thead>")
                strVal.Append("<tbody>")
                For Each ItemRow As DataRow In dtTemplates.Rows
                    ' The SI# column numbers rows 1, 2, 3 … in the order the templates were
                    ' returned.
                    index = index + 1
                    strVal.Append("<tr class='TableData'>")
                    ' The template code is repeated as data-cocode on each clickable cell and on
                    ' both icons, so any of them identifies the row's template.
                    strVal.Append("<td style='text-align: left;' class='clsaddpresc'  data-cocode='" & ItemRow("Co_code") & "'>")
                    strVal.Append(String.Concat("", index.ToString(), " </td>"))
                    strVal.Append("<td style='word-wrap:break-word;cursor:pointer;' align='left' class='clsaddpresc'  data-cocode='" & ItemRow("Co_code") & "'> ")
                    strVal.Append("<input type='hidden' id='hidPrescTempCode' value='" & ItemRow("Co_code") & "'>")
                    ' The description and creator name are HTML-encoded here, while Co_code is
                    ' inserted as returned.
                    strVal.Append("" & HttpUtility.HtmlEncode(ItemRow("Coc_desc").ToString()) & "</td>")
                    strVal.Append("<td style='word-wrap:break-word;cursor:pointer;' align='left' class='clsaddpresc'  data-cocode='" & ItemRow("Co_code") & "'> " & HttpUtility.HtmlEncode(ItemRow("username").ToString()) & "</td>")
                    strVal.Append("<td style='word-wrap:break-word;cursor:pointer;' align='left'>")
                    strVal.Append(" <img src='../img/edit.png' alt='' class='clsTemplateEdit NewButton' style='padding: 0px;'  data-cocode='" & ItemRow("Co_code") & "' title='Choose medicines from template' /></td>")
                    strVal.Append("<td style='word-wrap:break-word;cursor:pointer;' align='left'> " &
                                              "<img src='../img/AddToList.png' alt='' class='clsTemplateSel NewButton' style='padding: 0px;' data-cocode='" & ItemRow("Co_code") & "' title='Add template to Prescription' /></td>")
                    strVal.Append("</tr>")
                Next
                strVal.Append("</tbody>")
                strVal.Append("</table>")
            Else
                ' The list wrapper is opened only when rows exist, and closed under the same
                ' row-count test below.
                If Not dtTemplates Is Nothing Then
                    If dtTemplates.Rows.Count > 0 Then
                        strVal.AppendLine("<Ul>")
                    End If
                End If
                For Each objRow As DataRow In dtTemplates.Rows
                    ' InsertTemplate receives the code and the script-encoded description, while
                    ' the link text is the description with sWord highlighted by
                    ' GenFunction.HighlightWord.
                    strVal.AppendLine("<li><a href=""javascript:InsertTemplate('" & objRow("Co_code").ToString() & "','" & ScriptArgument(objRow("Coc_desc").ToString()) & "');"">" & GenFunction.HighlightWord(objRow("Coc_desc").ToString(), sWord, "") & "</a></li>")
                Next
                If dtTemplates.Rows.Count > 0 Then
                    strVal.AppendLine("</Ul>")
                End If
            End If
            Response.Write(strVal.ToString())
        Catch ex As Exception
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes complaint or examination items of type Typ matching sWord. Each item carries its
    ''' control data and control type as attributes, with DBNull written as "". The link passes the
    ''' description, EDN_SLNO and control type to InsertComplaint.
    ''' </summary>
    Private Sub EMR_CompaintExamItemList(sWord As String, Typ As String)
        Dim EmrItemBll As New EMRItemBLL
        Dim dt As New DataTable
        Dim sBuilder As New System.Text.StringBuilder
        Try
            dt = EmrItemBll.GetEmrItems(Typ, "", sWord, "")
            If dt.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            For Each objRow As DataRow In dt.Rows
                sBuilder.AppendLine("<li class='startpoint' data-controlData='" & IIf(Not IsDBNull(objRow("EDC_CONTROLDATA")), objRow("EDC_CONTROLDATA").ToString(), "") & "' data-controlType='" & IIf(Not IsDBNull(objRow("EDC_CONTROLTYPE")), objRow("EDC_CONTROLTYPE").ToString(), "") & "'><a href=""javascript:InsertComplaint('" & ScriptArgument(objRow("EDC_DESC").ToString()) & "','" & objRow("EDN_SLNO") & "','" & IIf(Not IsDBNull(objRow("EDC_CONTROLTYPE")), objRow("EDC_CONTROLTYPE").ToString(), "") & "');"">" & GenFunction.HighlightWord(objRow("EDC_DESC").ToString(), sWord, "") & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Chooses among four link shapes. MultiDosage "Y" selects InsertMultiDosageFrequency, any
    ''' other value selects InsertFrequency, and a non-empty controlId request value adds a third
    ''' argument. PrescRegLang goes to the lookup and defaults to "N".
    ''' </summary>
    Private Sub EMR_FrequencyList(ByVal sWord As String, Optional MultiDosage As String = "", Optional PrescRegLang As String = "N")
        Dim MedBLL As New MedicineBLL
        Dim objInfo As New DataTable
        Dim sBuilder As New System.Text.StringBuilder
        Try
            objInfo = MedBLL.GetFrequency(sWord, PrescRegLang)
            If objInfo.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            ' In VB, "" equals Nothing, so only an exact, case-sensitive "Y" reaches the
            ' multi-dosage branch.
            If Not MultiDosage = Nothing AndAlso MultiDosage = "Y" Then
                If Request("controlId") <> "" Then
                    For Each objRow As DataRow In objInfo.Rows
                        sBuilder.AppendLine("<li><a href=""javascript:InsertMultiDosageFrequency('" & objRow("DSC_ALIAS") & "','" & objRow("DS_CODE") & "','" & ScriptArgument(Request("controlId")) & "');"">" & GenFunction.HighlightWord(objRow("DSC_ALIAS").ToString(), sWord, "") & "</a></li>")
                    Next
                Else
                    For Each objRow As DataRow In objInfo.Rows
                        sBuilder.AppendLine("<li><a href=""javascript:InsertMultiDosageFrequency('" & objRow("DSC_ALIAS") & "','" & objRow("DS_CODE") & "');"">" & GenFunction.HighlightWord(objRow("DSC_ALIAS").ToString(), sWord, "") & "</a></li>")
                    Next
                End If
            Else
                If Request("controlId") <> "" Then
                    For Each objRow As DataRow In objInfo.Rows
                        sBuilder.AppendLine("<li><a href=""javascript:InsertFrequency('" & objRow("DSC_ALIAS") & "','" & objRow("DS_CODE") & "','" & ScriptArgument(Request("controlId")) & "');"">" & GenFunction.HighlightWord(objRow("DSC_ALIAS").ToString(), sWord, "") & "</a></li>")
                    Next
                Else
                    For Each objRow As DataRow In objInfo.Rows
                        sBuilder.AppendLine("<li><a href=""javascript:InsertFrequency('" & objRow("DSC_ALIAS") & "','" & objRow("DS_CODE") & "');"">" & GenFunction.HighlightWord(objRow("DSC_ALIAS").ToString(), sWord, "") & "</a></li>")
                    Next
                End If
            End If
            If objInfo.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub EMR_IPFrequencyList(ByVal sWord As String, Optional DoCode As String = "", Optional bFavourite As Boolean = False, Optional ConsultType As String = "")
        Dim MedBLL As New FrequencyBLL
        Dim objInfo As New DataTable
        Dim sBuilder As New System.Text.StringBuilder
        Try
            ' The caller's flag is inverted before the lookup, so bFavourite False reaches
            ' GetFrequencies as True, and True as False.
            bFavourite = Not bFavourite
            objInfo = MedBLL.GetFrequencies(DoCode, bFavourite, sWord, ConsultType, "N")
            If objInfo.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            If Request("controlId") <> "" Then
                For Each objRow As DataRow In objInfo.Rows
                    ' With a controlId, the arguments are: alias, DS_CODE, FM_CODE, controlId,
                    ' dosagecount, firstDoseTime, Qty, DSC_ONETIMEONLY. The branch below drops
                    ' controlId and puts sIndex after Qty, so InsertFrequency receives two
                    ' different orders. The highlight escapes sWord for a literal,
                    ' case-insensitive match, and doubles "$" so the replacement isn't read as a
                    ' group reference; typing "bd" against "BD daily" shows a red "bd". An empty
                    ' sWord matches at every position.
                    sBuilder.AppendLine("<li><a href=""javascript:InsertFrequency('" & objRow("DSC_ALIAS") & "','" & objRow("DS_CODE") & "','" & objRow("FM_CODE") & "','" & ScriptArgument(Request("controlId")) & "','" & objRow("dosagecount") & "','" & objRow("firstDoseTime") & "','" & objRow("Qty") & "','" & objRow("DSC_ONETIMEONLY") & "');"">" & Regex.Replace(objRow("DSC_ALIAS").ToString(), Regex.Escape(sWord), "<span style='color:red'>" & HttpUtility.HtmlEncode(sWord).Replace("$", "$$") & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
            Else
                For Each objRow As DataRow In objInfo.Rows
                    sBuilder.AppendLine("<li><a href=""javascript:InsertFrequency('" & objRow("DSC_ALIAS") & "','" & objRow("DS_CODE") & "','" & objRow("FM_CODE") & "','" & objRow("dosagecount") & "','" & objRow("firstDoseTime") & "','" & objRow("Qty") & "','" & ScriptArgument(Request("sIndex")) & "','" & objRow("DSC_ONETIMEONLY") & "');"">" & Regex.Replace(objRow("DSC_ALIAS").ToString(), Regex.Escape(sWord), "<span style='color:red'>" & HttpUtility.HtmlEncode(sWord).Replace("$", "$$") & "</span>", RegexOptions.IgnoreCase) & "</a></li>")
                Next
            End If
            If objInfo.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            Dim Gen As New GenFunction
            Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

    Private Shared Function ScriptArgument(value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025"))
    End Function
#End Region
End Class
