Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Reflection
Imports Microsoft.Reporting.WebForms
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls.WebControl
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports CrystalDecisions.ReportSource

Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Cylaza.Sysatro.CAS.Domain
Imports CylazaFx40.Sysatro.CAS.Core
Imports CylazaFx40.Sysatro.Security
Imports System.Web.Mail
Imports System.Drawing
Imports System.Text
Imports System.Data.SqlTypes
Imports System.Web.Services.Protocols
Imports System.Web.UI.WebControls.Expressions
Imports System.Xml.XPath
Imports System.Xml.Serialization



Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Searches diet types by Searchval, Dg_Code and CsCode. Each link calls InsertDietTypeList
    ''' with the description and code and shows the description with its alias in gray parentheses,
    ''' both highlighted. When nothing matches, a list with a red "No Data Found" item is written
    ''' instead of an empty body.
    ''' </summary>
    Private Sub NS_GetDietGroupCombList(Optional ByVal Searchval As String = "", Optional ByVal Dg_Code As String = "", Optional ByVal CsCode As String = "")
        Dim oDT As DataTable
        Dim ocls As New InPatDietBookingBLL
        oDT = New DataTable
        Dim HTML As New StringBuilder
        Try
            oDT = ocls.GetDietGroupCombList(Searchval, Dg_Code, CsCode)
            If oDT.Rows.Count > 0 Then
                HTML.AppendLine("<Ul>")
                For Each srow As DataRow In oDT.Rows
                    ' Single quotes in DietDesc are escaped with a backslash to keep the
                    ' JavaScript literal intact. DietCode is inserted as it comes from the table.
                    HTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDietTypeList('" & srow("DietDesc").ToString().Replace("'", "\'") & "','" & srow("DietCode") & "');"">" &
                GenFunction.HighlightWord(srow("DietDesc").ToString(), Searchval) &
                "<span style='color:gray;margin-left: 7px;'>(" &
                GenFunction.HighlightWord(srow("DietAlias").ToString(), Searchval) &
                ")</span></a></li>")
                Next
                HTML.AppendLine("</Ul>")
            Else
                HTML.AppendLine("<Ul>")
                HTML.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                HTML.AppendLine("</Ul>")
            End If
            ' One write at the end, so the client receives either the whole list or nothing from
            ' this path.
            Response.Write(HTML.ToString())
        Catch ex As Exception
            ' On failure the exception message itself becomes the response body. The client
            ' receives it in place of the list HTML.
            Response.Write(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists nurse stations for ou_code that match sWord, optionally narrowed by rtCode. Each link
    ''' calls InsertNSList with the escaped description and NS_CODE.
    ''' </summary>
    Private Sub NS_NursingstationList(sWord As String, ou_code As String, Optional rtCode As String = "")
        Dim ocls As New NurseStationBLL
        Dim oDt As New DataTable
        Dim Html As New StringBuilder
        Try
            oDt = ocls.GetNurseStations(ou_code, sWord, rtCode)
            ' The list tags are added only when rows exist, so no match gives an empty body
            ' instead of an empty list.
            If oDt.Rows.Count > 0 Then
                Html.AppendLine("<Ul>")
            End If

            For Each srow As DataRow In oDt.Rows
                ' Apostrophes in NSC_DESC become \' for the JavaScript argument. The visible text
                ' is highlighted with the raw search word.
                Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertNSList('" & srow("NSC_DESC").ToString().Replace("'", "\'") & "','" & srow("NS_CODE") & "');"">" & GenFunction.HighlightWord(srow("NSC_DESC").ToString(), sWord) & "</a></li>")
            Next
            If oDt.Rows.Count > 0 Then
                Html.AppendLine("</Ul>")
            End If

            Response.Write(Html.ToString())
        Catch ex As Exception
            Dim ogen As New GenFunction
            ogen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " " + "Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes procedure links that call InsertProcedure with PDC_DESC and PD_CODE. The rows come
    ''' from one of two sources, chosen by the AllProcedure request flag. Both sources must return
    ''' PDC_DESC and PD_CODE columns, because the loop reads those names in either case.
    ''' </summary>
    Private Sub PhysioTherapyProcedures()

        Dim ocls As New PhysiotherapyBLL
        Dim oDt As New DataTable
        Dim Html As New StringBuilder
        Dim PatHIGHLIGHTFirstName As String = ""
        Dim syr As New GenFunction

        Try
            Dim PsnNo As String = Request("PsnNo")
            Dim doDate As DateTime
            Dim doCode As String = ""
            ' A missing Resultdate compares equal to "" in VB string comparison, so no parse is
            ' attempted. doDate then keeps its default value, DateTime.MinValue.
            If Request("Resultdate") <> "" Then
                Call syr.ConvertToDate(Request("Resultdate"), doDate, "dd/MM/yyyy")
            End If
            ' With AllProcedure = "Y", the favourite procedure list of DoCode is loaded with the
            ' fixed arguments "ALL", True, "O" and "N". Otherwise the procedures of PhysioCode are
            ' loaded for the result date, filtered by PsnNo, sWord, Pt_No and OPIP.
            If (Request("AllProcedure") = "Y") Then
                Dim ocls1 As New InvestigationBLL()
                oDt = ocls1.LoadProcedureForFavourite(Request("DoCode"), "ALL", Request("sWord"), True, "O", "N")
            Else
                oDt = ocls.GetPhysioTherapyProcedures(Request("PhysioCode"), doDate, Request("PsnNo"), Request("sWord"), Request("Pt_No"), Request("OPIP"))
            End If
            If oDt.Rows.Count > 0 Then
                Html.AppendLine("<Ul>")
            End If
            ' The highlight word is the same sWord that filtered the rows.
            PatHIGHLIGHTFirstName = Request("sWord")
            For Each srow As DataRow In oDt.Rows
                Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProcedure('" & srow("PDC_DESC").ToString().Replace("'", "\'") & "','" & srow("PD_CODE") & "');"">" & GenFunction.HighlightWord(srow("PDC_DESC").ToString(), PatHIGHLIGHTFirstName) & "</a></li>")
            Next
            If oDt.Rows.Count > 0 Then
                Html.AppendLine("</Ul>")
            End If

            Response.Write(Html.ToString())

        Catch ex As Exception
            syr.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " " + "Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the physiotherapy doctors as a list for multiple selection. Each item carries
    ''' data-docode and data-docname, a Doctor-class anchor and a hidden checkbox. Hidden Ok and
    ''' Cancel buttons follow the list. With no doctors, chk is still empty, so an empty body is
    ''' written.
    ''' </summary>
    Private Sub PhysioTherapyDoctors()

        Dim ocls As New PhysiotherapyBLL
        Dim oDt As New DataTable
        Dim Html As New StringBuilder
        Dim PatHIGHLIGHTFirstName As String = ""
        Dim style As String = ""
        Dim chk As String = ""
        Dim cls As String = ""

        Try

            oDt = ocls.PhysioTherapyDoctors()
            If oDt.Rows.Count > 0 Then
                chk = "<ul>"
                For Each srow As DataRow In oDt.Rows
                    cls = " class='Doctor' "
                    style = " checked='checked' "
                    ' data-docname is single-quoted, so apostrophes in the name become &#39;.
                    ' data-docode is unquoted, so it stays one attribute value only while DO_CODE
                    ' has no spaces or quotes.
                    chk = chk & "<li data-docode=" & srow("DO_CODE") & " data-docname='" & srow("DOC_NAME").ToString().Replace("'", "&#39;") & "'><a href='#' " & cls & style & " > " & srow("DOC_NAME").ToString() & "<input type='checkbox' " & cls & " style='float: right;margin-right: 19px;top: 3px;border-style: none;display:none'/></a></li>"
                Next
                chk += "</ul>"
                ' runat='server' is sent as a plain attribute. Markup written with Response.Write
                ' is not parsed as server controls.
                chk += "<input type='button' class='NewButton' id='btnDrOk' value='Ok' runat='server' style='width: 55px;margin-left: 101px;margin-top: 2px;display:none'/>"
                chk += "<input type='button' class='NewButton' id='btnDrClose' value='Cancel' runat='server' style='width: 55px;margin-left: 4px;display:none' />"
                Html.AppendLine(chk)
            Else
                Html.AppendLine(chk)
            End If
            Response.Write(Html.ToString())

        Catch ex As Exception
            Dim ogen As New GenFunction
            ogen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " " + "Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Searches anaesthesia types by the Word request value. Each link calls InsertAnestesiaType
    ''' with the escaped ANC_DESC and AN_CODE. With no rows, a list with a red "No Data Found" item
    ''' is written.
    ''' </summary>
    Private Sub NS_GetAnesthesiaType()
        Dim ocls As New DeliveryEntryBLL
        Dim dt As New DataTable
        Dim Html As New StringBuilder
        Dim PatHIGHLIGHTFirstName As String = ""
        Dim style As String = ""
        Dim chk As String = ""
        Dim cls As String = ""

        Try

            dt = ocls.GetAnesthesiaType(Request("Word"))
            If dt.Rows.Count > 0 Then
                Html.AppendLine("<Ul>")
            End If
            PatHIGHLIGHTFirstName = Request("Word")
            For Each srow As DataRow In dt.Rows
                ' The description is the visible text, highlighted with Word. Apostrophes are
                ' backslash-escaped only in the JavaScript argument.
                Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAnestesiaType('" & srow("ANC_DESC").ToString().Replace("'", "\'") & "','" & srow("AN_CODE") & "');"">" & GenFunction.HighlightWord(srow("ANC_DESC").ToString(), PatHIGHLIGHTFirstName) & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                Html.AppendLine("</Ul>")
            Else
                ' In the no-match case the item has no anchor, so there is nothing to click.
                Html.AppendLine("<Ul>")
                Html.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                Html.AppendLine("</Ul>")
            End If

            Response.Write(Html.ToString())

        Catch ex As Exception
            Dim ogen As New GenFunction
            ogen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " " + "Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup pattern as NS_GetAnesthesiaType, for delivery types. Links call
    ''' InsertDeliveryType with DTC_DESC and DT_CODE, and no match shows the red "No Data Found"
    ''' item.
    ''' </summary>
    Private Sub NS_GetDeliveryType()
        Dim ocls As New DeliveryEntryBLL
        Dim dt As New DataTable
        Dim Html As New StringBuilder
        Dim PatHIGHLIGHTFirstName As String = ""
        Dim style As String = ""
        Dim chk As String = ""
        Dim cls As String = ""

        Try

            dt = ocls.GetDeliveryType(Request("Word"))
            If dt.Rows.Count > 0 Then
                Html.AppendLine("<Ul>")
            End If
            PatHIGHLIGHTFirstName = Request("Word")
            For Each srow As DataRow In dt.Rows
                Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDeliveryType('" & srow("DTC_DESC").ToString().Replace("'", "\'") & "','" & srow("DT_CODE") & "');"">" & GenFunction.HighlightWord(srow("DTC_DESC").ToString(), PatHIGHLIGHTFirstName) & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                Html.AppendLine("</Ul>")
            Else
                Html.AppendLine("<Ul>")
                Html.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                Html.AppendLine("</Ul>")
            End If

            Response.Write(Html.ToString())

        Catch ex As Exception
            Dim ogen As New GenFunction
            ogen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " " + "Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup pattern for units. Links call InsertUnit with UTC_DESC and UT_CODE, and no match
    ''' shows the red "No Data Found" item.
    ''' </summary>
    Private Sub NS_GetUnits()
        Dim ocls As New DeliveryEntryBLL
        Dim dt As New DataTable
        Dim Html As New StringBuilder
        Dim PatHIGHLIGHTFirstName As String = ""
        Dim style As String = ""
        Dim chk As String = ""
        Dim cls As String = ""

        Try

            dt = ocls.GetUnits(Request("Word"))
            If dt.Rows.Count > 0 Then
                Html.AppendLine("<Ul>")
            End If
            PatHIGHLIGHTFirstName = Request("Word")
            For Each srow As DataRow In dt.Rows
                Html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertUnit('" & srow("UTC_DESC").ToString().Replace("'", "\'") & "','" & srow("UT_CODE") & "');"">" & GenFunction.HighlightWord(srow("UTC_DESC").ToString(), PatHIGHLIGHTFirstName) & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                Html.AppendLine("</Ul>")
            Else
                Html.AppendLine("<Ul>")
                Html.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                Html.AppendLine("</Ul>")
            End If

            Response.Write(Html.ToString())

        Catch ex As Exception
            Dim ogen As New GenFunction
            ogen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " " + "Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the physiotherapy equipment as a selection list in the same layout as
    ''' PhysioTherapyDoctors, with data-eqcode and data-eqname attributes. The Ok and Cancel buttons
    ''' here have the ids btnEqOk and btnEqClose. With no equipment rows, an empty body is written.
    ''' </summary>
    Private Sub PhysioTherapyEquipments()

        Dim ocls As New PhysiotherapyBLL
        Dim oDt As New DataTable
        Dim Html As New StringBuilder
        Dim PatHIGHLIGHTFirstName As String = ""
        Dim style As String = ""
        Dim chk As String = ""
        Dim cls As String = ""

        Try

            oDt = ocls.GetPhysioTherapyEquipments()
            If oDt.Rows.Count > 0 Then
                chk = "<ul>"
                For Each srow As DataRow In oDt.Rows
                    cls = " class='Doctor' "
                    style = " checked='checked' "
                    ' Names are trimmed and converted to proper case before display and before
                    ' going into data-eqname. For example, "  ULTRASOUND THERAPY " becomes
                    ' "Ultrasound Therapy". In the attribute copy only, apostrophes become &#39;.
                    chk = chk & "<li data-eqcode=" & srow("EQ_CODE") & " data-eqname='" & StrConv(Trim(srow("EQ_NAME")), VbStrConv.ProperCase).Replace("'", "&#39;") & "'><a href='#' " & cls & style & " >" & StrConv(Trim(srow("EQ_NAME")), VbStrConv.ProperCase) & "<input type='checkbox' " & cls & " style='float: right;margin-right: 19px;top: 3px;border-style: none;display:none'/></a></li>"
                Next
                chk += "</ul>"
                chk += "<input type='button' class='NewButton' id='btnEqOk' value='Ok' runat='server' style='width: 55px;margin-left: 101px;margin-top: 2px;display:none'/>"
                chk += "<input type='button' class='NewButton' id='btnEqClose' value='Cancel' runat='server' style='width: 55px;margin-left: 4px;display:none' />"
                Html.AppendLine(chk)
            Else
                Html.AppendLine(chk)
            End If
            Response.Write(Html.ToString())

        Catch ex As Exception
            Dim ogen As New GenFunction
            ogen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " " + "Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "")
        End Try
    End Sub

End Class
