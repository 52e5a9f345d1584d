#Region "Imports"

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text

#End Region

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Maps a period-type enum value to the unit word used in display text, e.g. PeriodTypes.Weeks
    ''' gives "Weeks". Any value not listed falls to Case Else and yields an empty string, so
    ''' callers get no unit word rather than an error.
    ''' </summary>
    Private Function GetPeriodType(ByVal nCode As EMRItemDto.PeriodTypes) As String
        Select Case (nCode)
            Case EMRItemDto.PeriodTypes.Days
                Return "Days"
            Case EMRItemDto.PeriodTypes.Weeks
                Return "Weeks"
            Case EMRItemDto.PeriodTypes.Hours
                Return "Hours"
            Case EMRItemDto.PeriodTypes.Months
                Return "Months"
            Case EMRItemDto.PeriodTypes.Years
                Return "Years"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Builds an inline script block that renders a FusionCharts chart into the element named by
    ''' sDivId, using the JavaScript renderer. This helper and the four below differ only in the
    ''' fixed chart id they register, so each id is one chart slot on the page and different slots
    ''' can coexist.
    ''' </summary>
    Private Function GetChart(sChartType As String, sWidth As String, sHeight As String, sDivId As String, sXml As String) As String
        Dim str As String = ""
        str = "<script type='text/javascript'>  "

        str += "FusionCharts.setCurrentRenderer('javascript');"
        ' Disposing any chart already registered under this id lets the same AJAX call run
        ' repeatedly; creating a second chart while the id is still in use would clash with the
        ' earlier instance.
        str += "if (FusionCharts('ChartId_flash')) FusionCharts('ChartId_flash').dispose();"

        str += "var chart = new FusionCharts('" & sChartType & "', 'ChartId_flash', '" & sWidth & "', '" & sHeight & "', '0', '1');"
        ' sXml is placed verbatim inside a double-quoted JavaScript literal, so the caller has to
        ' supply XML with single-quoted attributes and no double quotes or line breaks.
        str += "chart.setXMLData( """ & sXml & """ );"
        str += "chart.render('" & sDivId & "');"
        str += "</script>"
        Return str
    End Function

    ''' <summary>
    ''' Same script as GetChart but registered under 'ChartId_flashAll', so it can sit beside the
    ''' chart GetChart draws without disposing it.
    ''' </summary>
    Private Function GetChartAll(sChartType As String, sWidth As String, sHeight As String, sDivId As String, sXml As String) As String
        Dim str As String = ""
        str = "<script type='text/javascript'>  "

        str += "FusionCharts.setCurrentRenderer('javascript');"
        str += "if (FusionCharts('ChartId_flashAll')) FusionCharts('ChartId_flashAll').dispose();"

        str += "var chart = new FusionCharts('" & sChartType & "', 'ChartId_flashAll', '" & sWidth & "', '" & sHeight & "', '0', '1');"
        str += "chart.setXMLData( """ & sXml & """ );"
        str += "chart.render('" & sDivId & "');"
        str += "</script>"
        Return str
    End Function
    ''' <summary>
    ''' Same script, registered under 'ChartId_RBSflash'; only a later call to this same helper
    ''' replaces the chart it draws.
    ''' </summary>
    Private Function GetRBSChart(sChartType As String, sWidth As String, sHeight As String, sDivId As String, sXml As String) As String
        Dim str As String = ""
        str = "<script type='text/javascript'>  "

        str += "FusionCharts.setCurrentRenderer('javascript');"
        str += "if (FusionCharts('ChartId_RBSflash')) FusionCharts('ChartId_RBSflash').dispose();"

        str += "var chart = new FusionCharts('" & sChartType & "', 'ChartId_RBSflash', '" & sWidth & "', '" & sHeight & "', '0', '1');"
        str += "chart.setXMLData( """ & sXml & """ );"
        str += "chart.render('" & sDivId & "');"
        str += "</script>"
        Return str
    End Function
    ''' <summary>
    ''' Same script, registered under 'ChartId_AllDaysflash'.
    ''' </summary>
    Private Function GetChartAllDays(sChartType As String, sWidth As String, sHeight As String, sDivId As String, sXml As String) As String
        Dim str As String = ""
        str = "<script type='text/javascript'>  "

        str += "FusionCharts.setCurrentRenderer('javascript');"
        str += "if (FusionCharts('ChartId_AllDaysflash')) FusionCharts('ChartId_AllDaysflash').dispose();"

        str += "var chart = new FusionCharts('" & sChartType & "', 'ChartId_AllDaysflash', '" & sWidth & "', '" & sHeight & "', '0', '1');"
        str += "chart.setXMLData( """ & sXml & """ );"
        str += "chart.render('" & sDivId & "');"
        str += "</script>"
        Return str
    End Function
    ''' <summary>
    ''' Same script, registered under 'ChartId_RBSflashAll'.
    ''' </summary>
    Private Function GetAllRBSChart(sChartType As String, sWidth As String, sHeight As String, sDivId As String, sXml As String) As String
        Dim str As String = ""
        str = "<script type='text/javascript'>  "

        str += "FusionCharts.setCurrentRenderer('javascript');"
        str += "if (FusionCharts('ChartId_RBSflashAll')) FusionCharts('ChartId_RBSflashAll').dispose();"

        str += "var chart = new FusionCharts('" & sChartType & "', 'ChartId_RBSflashAll', '" & sWidth & "', '" & sHeight & "', '0', '1');"
        str += "chart.setXMLData( """ & sXml & """ );"
        str += "chart.render('" & sDivId & "');"
        str += "</script>"
        Return str
    End Function

    ''' <summary>
    ''' Writes the EMR patient header HTML straight to the response: photo, ID, name, gender and
    ''' age, mobile number, then the row of patient tool buttons. The type argument decides which
    ''' buttons appear; nothing is written if the patient lookup returns no rows or any step throws.
    ''' </summary>
    Private Sub EMR_LoadPatientInfo(ByVal sPatientNo As String, Optional ByVal type As String = "")
        Dim objPatientBLL As New PatientBLL
        Dim dtPatients As New DataTable
        Dim objGeneric As New GenFunction
        Dim dto As New HospitalSettingsDto
        Dim sAge As String
        Dim objSetting As Cylaza.Mediware.CAS.Domain.SettingsBLL
        objSetting = New Cylaza.Mediware.CAS.Domain.SettingsBLL()

        Dim strInfo As New StringBuilder()

        Try
            dto = objSetting.GetHospitalSettings()
            ' For in-patient requests the lookup is narrowed to the visit given by the VisitSlno
            ' request value; otherwise only the patient number is passed.
            If Request("OPIP") = "IP" Then
                dtPatients = objPatientBLL.GetPatientById(sPatientNo, "IP", Request("VisitSlno"), "", "")
            Else
                dtPatients = objPatientBLL.GetPatientById(sPatientNo, "", "", "", "")
            End If


            ' Unknown patient: leave without writing anything, so the client receives an empty
            ' response body.
            If dtPatients.Rows.Count = 0 Then Exit Sub

            ' Age text joins only the non-zero parts with ", ": 2 years, 0 months, 5 days gives "2
            ' Years, 5 Days". sAge starts as Nothing, which VB compares equal to "", so the first
            ' part gets no leading comma; if all three parts are zero the age text is empty.
            If dtPatients.Rows(0)("PTN_YEARAGE") > 0 Then sAge = dtPatients.Rows(0)("PTN_YEARAGE") & " Years"
            If dtPatients.Rows(0)("PTN_MONTHAGE") > 0 Then
                If sAge <> "" Then sAge &= ", "
                sAge &= dtPatients.Rows(0)("PTN_MONTHAGE") & " Months"
            End If
            If dtPatients.Rows(0)("PTN_DAYAGE") > 0 Then
                If sAge <> "" Then sAge &= ", "
                sAge &= dtPatients.Rows(0)("PTN_DAYAGE") & " Days"
            End If

            strInfo.AppendLine("<div id='divPatDG' style='width:100%;margin-bottom: 20px;'>")
            strInfo.AppendLine(" <img  id='PatimgPhoto' class='LGShadow LGBorder' ")
            ' A stored photo file name is served from the PatientPhoto folder under the hospital's
            ' configured web image path; a null falls back to the placeholder image.
            If Not IsDBNull(dtPatients.Rows(0)("PatientPhoto")) Then
                strInfo.AppendLine("src='" & dto.WebImagePath + "\PatientPhoto\" & dtPatients.Rows(0)("PatientPhoto") & "'")
            Else
                strInfo.AppendLine("src='../Img/nophoto.png'")
            End If
            strInfo.AppendLine("style='padding: 4px;border-color: rgb(168, 168, 168);margin-bottom: 5px;height:88px;float:left; margin-right:10px' align='middle'>")
            strInfo.AppendLine("<div id='lblPatId' style='color: rgb(255, 0, 41);'>" & dtPatients.Rows(0)("PT_NO") & "</div>")
            ' The name is converted to proper case, so "JOHN DOE" displays as "John Doe".
            strInfo.AppendLine("  <div id='lblPatName' style='font-weight: bold;'>" + StrConv(dtPatients.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase) + " </div>")
            strInfo.AppendLine(" <div id='lblPatDOB'>" & GetGender(dtPatients.Rows(0)("PTC_SEX")) & ", " & sAge & "</div>")
            strInfo.AppendLine("<div id='lblPatContact' style=''>" + dtPatients.Rows(0)("PTC_MOBILE").ToString + "</div>   ")
            strInfo.AppendLine(" </div>") 'divPatDG


            strInfo.AppendLine("<div id='divPatientToolBar'>")
            strInfo.AppendLine(" <div style='float:right;'>")
            strInfo.AppendLine("  <img src='../img/Info.png' id='btnToolInfo' class='NewButton PToolClick' title='Patient Information' />")
            strInfo.AppendLine("  <img src='../img/LabResult.png' id='btnToolLab' class='NewButton PToolClick' title='Lab Result'/>")
            strInfo.AppendLine("  <img src='../img/RdioResult.png' id='btnToolRadio' class='NewButton PToolClick' title='Radiology Result'/>")
            strInfo.AppendLine("  <img src='../img/PatientLog.png' id='btnToolPLog' class='NewButton PToolClick' title='Patient Log' />")
            strInfo.AppendLine(" <img src='../img/Letters.png' id='btnToolLetters' class='NewButton PToolClick' title='Letters & Certificates' />")
            ' Patient Files button only for the default empty type; any other type value,
            ' including "IP", omits it.
            If type = "" Then
                strInfo.AppendLine(" <img src='../img/Attach.png' id='btnToolAttach' class='NewButton PToolClick' title='Patient Files' />")
            End If
            ' In-patient mode swaps the treatment summary button id to btnToolTreatmentIP, so
            ' client script can tell the two summaries apart while the icon and title stay the
            ' same.
            If type <> "IP" Then
                strInfo.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatment' class='NewButton PToolClick' title='Treatment Summary' />")
            Else
                strInfo.AppendLine(" <img src='../img/TreatmentSum.png' id='btnToolTreatmentIP' class='NewButton PToolClick' title='Treatment Summary' />")
            End If
            strInfo.AppendLine(" <img src='../img/ExtTreatmentSum.png' id='btnToolExternalTreatment' class='NewButton PToolClick' title='External Treatment Summary' />")
            strInfo.AppendLine(" <img src='../img/ExamSummary.png' id='btnExamSummary' class='NewButton PToolClick' title='Examination  Summary' />")
            strInfo.AppendLine(" <img src='../img/Tool-PMessage.png' id='btnPatientmsg' style='width:16px;' class='NewButton PToolClick' title='Patient Message' />")
            ' Hidden fields carry the visit number, visit date and doctor code of this request
            ' into the page, HTML-encoded, so client-side script can read them back.
            strInfo.AppendLine("<input type='hidden' id='hdnVisitNo' value='" & HttpUtility.HtmlEncode(Request("VisitSlno")) & "'/>")
            strInfo.AppendLine("<input type='hidden' id='hdnVisitDate' value='" & HttpUtility.HtmlEncode(Request("VisitDate")) & "'/>")
            strInfo.AppendLine("<input type='hidden' id='hdnDo_Code' value='" & HttpUtility.HtmlEncode(Request("docode")) & "'/>")

            strInfo.AppendLine(" </div>")
            strInfo.AppendLine("</div>")

            ' All markup is buffered and written in one call at the end, so an exception part-way
            ' leaves the response empty rather than half-built.
            Response.Write(strInfo.ToString())
        Catch ex As Exception
            Dim objGen As New GenFunction
            ' Failures are only logged with method name, message and request URL; the caller sees
            ' an empty response.
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes a "Merged Records" panel listing the patient's related records (ID, name, relation)
    ''' as an HTML table. When the relation lookup returns no rows an empty string is written, so
    ''' the client can test for an empty body.
    ''' </summary>
    Private Sub EMR_LoadTreatment_Sum_Relation(ByVal sPatiantno As String)
        Dim dtRelation As DataTable


        Dim objGen As New GenFunction
        Dim objPatientBLL As New PatientBLL()
        Dim objSetting As SettingsBLL
        objSetting = New SettingsBLL()

        Dim strTable As New StringBuilder()
        Try
            dtRelation = objPatientBLL.GetPatientRelations(sPatiantno, "N")

            If dtRelation.Rows.Count > 0 Then

                ' The close image in the heading carries the id btnRelationList for client script
                ' to attach to.
                strTable.AppendLine(" <div  class='divHeading' style='text-align: left;'>Merged Records <img src='../img/whiteclose.png' id='btnRelationList' style='background-color:rgb(211, 71, 27); position: absolute; right: 3px;cursor:pointer;' /></div>")

                strTable.AppendLine("        <div id='DivFileList'>")
                strTable.AppendLine("<table border='0'  cellspacing='0' cellpadding='5' style='width:100%; float:right;' class='CommonTable' id='tblFileList'>  ")
                strTable.AppendLine("    <thead>")
                strTable.AppendLine("      <tr> ")
                strTable.AppendLine("        <th>Patient ID</th>  ")
                strTable.AppendLine("        <th>Patient Name</th> ")
                strTable.AppendLine("        <th>Relation</th>")
                strTable.AppendLine("      </tr>                ")
                strTable.AppendLine("     </thead>              ")
                strTable.AppendLine("     <tbody>")
                Dim i As Integer = 0
                ' Select() with no filter returns every row in table order, each becoming one
                ' table row.
                For Each dr As DataRow In dtRelation.Select()

                    i = i + 1
                    strTable.AppendLine("<tr>")
                    strTable.AppendLine("<td style='cursor:pointer;white-space:normal;word-break: break-word;max-width:450px;'>" & dr("PTC_SUBPTNO") & "</td>")
                    strTable.AppendLine("<td style='cursor:pointer;white-space: pre-wrap;' >" & dr("PTC_PTNAME") & "</td>")
                    strTable.AppendLine("<td style='cursor:pointer' >" & dr("PTC_RELATION") & "</td>")
                    strTable.AppendLine("</tr>")
                Next
                strTable.AppendLine("      </tbody></table>")

            End If

            ' Written whether or not rows were found; with none, the builder is empty.
            Response.Write(strTable.ToString())

        Catch ex As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the whole number of medicine units needed for a prescription line, as computed by
    ''' PrescriptionBLL from frequency, dose, unit, period and item or generic code. Any remainder
    ''' left after two-decimal formatting is rounded up to one more unit.
    ''' </summary>
    Private Sub EMR_CalcToatalMedCount(ByVal nFreqCode As Integer, ByVal nDosage As Double, ByVal nPeriod As Double, ByVal speriodType As String, ByVal sGenCode As String, ByVal sItemCode As String, ByVal sUnitCode As String)
        Dim objPres As New PrescriptionBLL
        Dim fTotal, nval As Double

        Try
            ' A zero dose is treated as one unit per intake, so a missing dosage does not force
            ' the total to zero.
            If nDosage = 0 Then nDosage = 1
            fTotal = objPres.GetTotalMedCount(nFreqCode, nDosage, sUnitCode, nPeriod, speriodType, sItemCode, sGenCode)

            ' Format returns a string that VB converts back to Double, cutting the value to two
            ' decimals first; a tiny remainder such as 7.001 becomes 7.00 and is not rounded up.
            fTotal = Format(fTotal, "0.00")

            ' Ceiling step: 7.33 has remainder 0.33 and gives 8; 7.00 has remainder 0 and stays 7.
            ' Int rounds toward negative infinity, so the remainder is never negative and a total
            ' of -2.5 gives -2.
            If (fTotal - Int(fTotal)) > 0 Then
                nval = Int(fTotal) + 1
            ElseIf (fTotal - Int(fTotal)) = 0 Then
                nval = fTotal
            End If

            ' nval is already whole here, so Math.Round leaves the value unchanged for output.
            Response.Write(Math.Round(nval))
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Writes an autocomplete list of users whose name starts with the typed word, as an unordered
    ''' list of links that call the client InsertUName function.
    ''' </summary>
    Private Sub EMR_GetUser(ByVal sWord As String)

        Dim objGen As New GenFunction
        Dim objUser As New UserProfileBLL
        Dim objdoc As New DoctorBLL
        Dim lstDoc As New List(Of DoctorDto)
        Dim tbl As New DataTable
        Dim str As New StringBuilder
        Dim objCriteria As New Criteria

        Try
            ' Prefix match on the trimmed, upper-cased word, with single quotes doubled so the
            ' word stays inside the SQL string literal; e.g. "o'ne" becomes 'O''NE%'.
            tbl = objUser.GetDatatable(" A.USC_NAME like '" & sWord.Trim.ToUpper().Replace("'", "''") & "%' ")

            ' The list element is opened and closed only when there are matches, so no matches
            ' gives an empty response.
            If tbl.Rows.Count > 0 Then str.AppendLine("<Ul>")
            Dim sCtrlId As String
            ' Rows are ordered by UserName before output.
            For Each dr As DataRow In tbl.Select("", "UserName ASC")
                sCtrlId = Request("ctrlId")

                ' With a ctrlId request value, the target control id is passed as the second
                ' argument and the user code moves to third; without it InsertUName receives only
                ' name and code.
                If sCtrlId <> "" Then
                    str.AppendLine("<li><a href=""javascript:InsertUName('" & JsAttrArg(dr("UserName").ToString()) & "','" & JsAttrArg(sCtrlId) & "','" & dr("Usercode") & "');"">" & GenFunction.HighlightWord(dr("Username").ToString(), sWord, "") & "</a></li>")
                Else
                    str.AppendLine("<li><a href=""javascript:InsertUName('" & JsAttrArg(dr("UserName").ToString()) & "','" & dr("Usercode") & "');"">" & GenFunction.HighlightWord(dr("Username").ToString(), sWord, "") & "</a></li>")
                End If
            Next

            If tbl.Rows.Count > 0 Then str.AppendLine("</Ul>")
            Response.Write(str.ToString())

        Catch ex As Exception
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Shared Function JsAttrArg(ByVal s As String) As String
        Return HttpUtility.HtmlEncode(HttpUtility.JavaScriptStringEncode(s).Replace("%", "\u0025"))
    End Function

End Class
