Imports System.IO
Imports System.Text

Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Reflection


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Private Method"

    ''' <summary>
    ''' To Load Lab Result Tab
    ''' </summary>
    ''' <param name="hidFdte"></param>
    ''' <param name="hidTdte"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LoadLabResult(ByVal hidFdte As String, ByVal hidTdte As String) As Boolean

        ' PrevPD_Code is set to the current row's PD_CODE once that row passes the report-type
        ' filter. PrevPDC_DESC is set to the row's PD_CODE at the end of each rendered pass.
        ' Comparing the two tells the loop when a new investigation code begins, which is when a
        ' group heading is written.
        Dim PrevPD_Code As String = "", PrevPDC_DESC As String = ""
        Dim m_objLab As New LabResultBLL
        ' Each per-type table is refilled from its own LabResultBLL query whenever a row of the
        ' matching report type is reached, and is reused for later rows of that type.
        Dim m_dtLab, m_dtNormal, m_dtMicroScopy, m_dtMicro, m_dtGluCo, m_dtDiffControl, m_dtFreeFormResult, m_dtFormatedFormResult As DataTable
        Dim m_objGenFun As New GenFunction, i As Integer, m_blnHide As Boolean = False

        Dim m_datStrtDte, m_datEndDte, m_datStr As DateTime
        Dim m_drLabResult, m_drNormalResult, drLabResult, m_drCancerCheck As DataRow()
        Dim sblabResult As New StringBuilder
        Dim m_strText As New StringBuilder
        ' i_lngCproCount counts the rows that went through the I, N, X branch, including rows
        ' whose display was suppressed. It is passed to NIXString before every section and once
        ' more after the loop.
        Dim i_lngMCount As Integer, i_lngNormCount As Integer
        ' m_lngCounter numbers the normal-value entries inside one cell so that a line break is
        ' written before the second and each later entry. It is reset to 1 for every type-I row.
        Dim m_lngCounter As Integer = 1, i_lngCproCount As Integer = 0
        Dim strPD_code As String = "", strTestGroup As String = "", strPD_tempTestGroup As String = "", strMain_PD_Code As String = ""
        ' Set to True once any provisional row has been met. Unlike IsProvisional and isProv, it
        ' is never reset within the call.
        Dim m_blnProvResult As Boolean = False
        Dim IsProvisional As String = "", isProv As String = ""
        Dim documentpath, time As String
        Dim m_strFreeForm, m_strText1, m_strText2, m_strText3, m_strText4 As String

        ' The tables start empty so their row counts can be tested safely. With blank dates no
        ' query runs, m_dtLab stays empty, and the method writes an empty builder.
        m_dtLab = New DataTable
        m_dtNormal = New DataTable
        m_dtMicroScopy = New DataTable
        m_dtMicro = New DataTable
        m_dtGluCo = New DataTable
        m_dtDiffControl = New DataTable
        m_dtFreeFormResult = New DataTable
        m_dtFormatedFormResult = New DataTable

        Dim m_dtHisto As New DataTable
        Dim m_objHospital As New HospitalBLL

        Try
            ' Both date strings must be non-empty. Otherwise the query and the sorted row array
            ' are skipped, and the later row-count test sees zero.
            If hidFdte <> "" And hidTdte <> "" Then
                ' Both dates are read in dd/MM/yyyy form. The Boolean results of the conversions
                ' do not change the flow.
                If m_objGenFun.ConvertToDate(hidFdte, m_datStrtDte, "dd/MM/yyyy") Then
                End If
                If m_objGenFun.ConvertToDate(hidTdte, m_datEndDte, "dd/MM/yyyy") Then
                End If

                ' Results are fetched for the PT_NO request value between the two dates. The
                ' remaining filters are passed as blanks, "N" or zero.
                m_dtLab = m_objLab.GetLabResults(Request("PT_NO"), m_datStrtDte, m_datEndDte, "", "", "", "", "", "N", 0, "", 0, "")
                ' An empty filter returns every current row, sorted by group order, group code,
                ' item order, item code and report type. The loop depends on this order: rows of
                ' one group and code must be adjacent for the code-change tests to open each
                ' heading and table once.
                m_drLabResult = m_dtLab.Select("", "PGN_ORDER,PG_CODE,PDN_ORDER,PD_CODE,PDC_REPTYPE", DataViewRowState.CurrentRows)
            End If

            ' With no lab rows nothing is appended, and the empty builder is still written below.
            If m_dtLab.Rows.Count > 0 Then

                ' The dashboard wrapper and the inner scroll area opened here are both closed only
                ' after the main loop ends.
                sblabResult.Append("<div class='TSDashBoard W98 LGBorder LGShadow' style=' box-shadow: 2px 2px 2px 2px rgb(153, 146, 146);'>")
                ' When Result is "ALL" the heading has no date. Otherwise it shows the start of
                ' the range in dd/MM/yyyy, formatted with the invariant culture so the separators
                ' do not depend on server settings.
                If Request("Result") = "ALL" Then
                    sblabResult.Append("<h4>" & "Investigation Result <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View' /></h4>")
                Else
                    sblabResult.Append("<h4>" & "Investigation Result - " & m_datStrtDte.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View' /></h4>")
                End If
                ' The result area is capped at 200px high and scrolls horizontally when wide
                ' tables overflow.
                sblabResult.Append("<div style='max-height: 200px;overflow-x: auto;width:100%;'>")
                ' Both remarks are read from the first row of m_dtLab in query order, not from the
                ' sorted array. Each is trimmed and HTML-encoded, and a line break separates them
                ' only when both are present.
                If ((Not IsDBNull(m_dtLab.Rows(0)("DoctorViewRemarks"))) Or (Not IsDBNull(m_dtLab.Rows(0)("PatientInformRemarks")))) Then
                    sblabResult.Append("<div style='right:10px; width:50%; float:right;margin-top:-10px'>")
                    If (Not IsDBNull(m_dtLab.Rows(0)("DoctorViewRemarks"))) Then
                        sblabResult.Append("    <span class='TLabel'>Doctor Viewed Remarks</span> ")
                        sblabResult.Append("    <span class='TValue'>" & Server.HtmlEncode(Trim(m_dtLab.Rows(0)("DoctorViewRemarks"))) & "</span> ")
                    End If
                    If (Not IsDBNull(m_dtLab.Rows(0)("PatientInformRemarks"))) Then
                        If Not IsDBNull(m_dtLab.Rows(0)("DoctorViewRemarks")) Then sblabResult.Append("<br/>")
                        sblabResult.Append("    <span class='TLabel'>Patient Informed Remarks</span> ")
                        sblabResult.Append("    <span class='TValue'>" & Server.HtmlEncode(Trim(m_dtLab.Rows(0)("PatientInformRemarks"))) & "</span> ")
                    End If
                    sblabResult.Append("</div>")

                End If

                ' Main pass over the sorted rows. Each iteration may add a group heading, a
                ' sub-item heading and a body whose layout depends on PDC_REPTYPE.
                For i = 0 To m_drLabResult.Length - 1
                    ' A TSC_CHECKED value of "P" marks a provisional result. The badge and row
                    ' styling are prepared for this row only, and any other value clears both so
                    ' they do not carry over to later rows.
                    If m_drLabResult(i)("TSC_CHECKED") = "P" Then
                        IsProvisional = "<span class='Provisional' title='Provisional Result'>P</span>"
                        isProv = "class='ProvisionalColor' title='Provisional Result' "
                        m_blnProvResult = True
                    Else
                        IsProvisional = ""
                        isProv = ""
                    End If

                    ' Only the 18 listed report types are rendered. Any other type goes to
                    ' Continue For, which also skips the end-of-pass assignments. PrevPDC_DESC and
                    ' strMain_PD_Code therefore keep the values of the last rendered row.
                    Select Case m_drLabResult(i)("PDC_REPTYPE").ToString

                        Case "I", "N", "X", "H", "J", "K", "M", "C", "G", "D", "P", "L", "F", "R", "S", "Y", "E", "U"
                            ' strPD_code is compared with strMain_PD_Code, the code of the
                            ' previous rendered row, to decide whether a new sub-heading and table
                            ' are needed.
                            strPD_code = m_drLabResult(i)("PD_CODE")
                            PrevPD_Code = m_drLabResult(i)("PD_CODE")
                        Case Else
                            Continue For
                    End Select
                    ' A group heading is considered whenever PD_CODE differs from the last
                    ' rendered row's code. For codes A, A, B, the headings come before the first A
                    ' and before B. Because the heading text is PGC_DESC, one group can be titled
                    ' more than once.
                    If PrevPDC_DESC <> PrevPD_Code Then
                        ' NIXString is given the running numeric-row count before each new group
                        ' heading.
                        sblabResult.Append(NIXString(i_lngCproCount))
                        ' In module "WE", a group is shown only when another doctor's unhidden
                        ' numeric rows also exist in the same group, if it holds numeric rows
                        ' hidden by a doctor other than the docode in the request. Otherwise the
                        ' group is shown. For example, viewer D1 with only a hidden row by D2 in
                        ' "Lipids" gets no heading. Quotes in docode are doubled so the filter
                        ' parses, and the first Select runs even outside WE because And does not
                        ' short-circuit.
                        If m_dtLab.Select("TSC_RESULTHIDE='Y' and do_code<>'" & Replace(Request("docode"), "'", "''") & "' and PDC_REPTYPE='N' and PGC_DESC='" & m_drLabResult(i)("PGC_DESC").ToString & "'", "", DataViewRowState.CurrentRows).Length > 0 And Request("Module") = "WE" Then
                            drLabResult = m_dtLab.Select("TSC_RESULTHIDE='N' and do_code<>'" & Replace(Request("docode"), "'", "''") & "' and PDC_REPTYPE='N' and PGC_DESC='" & m_drLabResult(i)("PGC_DESC").ToString & "'", "", DataViewRowState.CurrentRows)
                            If drLabResult.Length > 0 Then
                                m_blnHide = True
                            Else
                                m_blnHide = False
                            End If
                        Else
                            m_blnHide = True
                        End If

                        ' Here m_blnHide being True means shown. The flag keeps its value for
                        ' later rows until the next code change sets it again.
                        If m_blnHide = True Then
                            sblabResult.Append("<div  id='DivGroup' class='SubText' >" & m_drLabResult(i)("PGC_DESC").ToString & "</div><br>")
                        End If
                    End If
                    If m_blnHide = True Then
                        ' A sub-item heading from TESTGROUPDESC is written only when the code
                        ' changed and the row's PD_CODE differs from its tsc_pdcodesub. Rows whose
                        ' two codes are equal get no sub-heading.
                        If strPD_code <> strMain_PD_Code Then
                            If m_drLabResult(i)("PD_CODE") <> m_drLabResult(i)("tsc_pdcodesub") Then
                                sblabResult.Append(NIXString(i_lngCproCount))
                                sblabResult.Append("<div  id='DivItem' class='Items'>" & m_drLabResult(i)("TESTGROUPDESC").ToString & "</div>")
                            End If
                        End If
                    End If

                    ' This second dispatch renders the body for the row's report type. The first
                    ' Select only filtered the types and set the current codes.
                    Select Case m_drLabResult(i)("PDC_REPTYPE")

                        Case "I", "N", "X"
                            ' A new numeric table is opened when the code changes or before the
                            ' first numeric row. Its column header row is written only when the
                            ' group is shown. No closing tag is added in this branch; each later
                            ' section starts with a NIXString call given the running count.
                            If (strPD_code <> strMain_PD_Code) Or (i_lngCproCount = 0) Then
                                sblabResult.Append("<div id='LabTable' class='InnTable'>")
                                sblabResult.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                sblabResult.Append("<tbody>")
                                If m_blnHide = True Then
                                    sblabResult.Append("<tr> <td class='TableHead' width='20%'>Date</td>")
                                    sblabResult.Append("<td class='TableHead' width='30%'>Test Name</td>")
                                    sblabResult.Append("<td width='10%' class='TableHead'>Result</td><td width='15%' class='TableHead'>Normal Value</td><td width='10%' class='TableHead'>Unit</td><td width='20%' class='TableHead'>Remarks</td><td width='15%' class='TableHead'>Advice</td></tr>")
                                End If
                            End If
                            ' In WE, a hidden row ordered by a doctor other than the viewer
                            ' produces no table row at all. Every other row forces m_blnHide to
                            ' True and is written.
                            If Request("Module") = "WE" And m_drLabResult(i)("TSC_RESULTHIDE") = "Y" And m_drLabResult(i)("DO_CODE") <> Request("docode") Then
                            Else
                                m_blnHide = True
                                ' The collection date is shown with a 12-hour time, for example
                                ' 05/03/2024 02:15:00 PM.
                                m_datStr = m_drLabResult(i)("BMD_DATE")
                                sblabResult.Append("<tr " & isProv & "><td class='TableData' >" & m_objGenFun.GetDateString(m_datStr, "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                                sblabResult.Append("<td class='TableData' nowrap=''>" & m_drLabResult(i)("PDC_PRINT") & "</td>")
                                ' The value cell is filled when the row is not hidden or the
                                ' module is WE; otherwise it shows a restricted icon. WE rows
                                ' reaching this point are either unhidden or belong to the viewing
                                ' doctor.
                                If m_drLabResult(i)("TSC_RESULTHIDE") = "N" Or Request("Module") = "WE" Then
                                    ' A text result in TSC_RESULT takes precedence. A numeric
                                    ' TSN_RESULT is used next, and if neither has content an empty
                                    ' cell is written.
                                    If Not IsDBNull(m_drLabResult(i)("TSC_RESULT")) And (m_drLabResult(i)("TSC_RESULT").ToString.Trim <> "") Then
                                        sblabResult.Append("<td  class='TableData FB'>" & IsProvisional & "" & m_drLabResult(i)("TSC_RESULT") & " " & IIf(IsDBNull(m_drLabResult(i)("tsc_resultsymbol")), "", m_drLabResult(i)("tsc_resultsymbol")) & "</td>")
                                    ElseIf Not IsDBNull(m_drLabResult(i)("TSN_RESULT")) And (m_drLabResult(i)("TSN_RESULT").ToString.Trim <> "") Then
                                        ' The value is shown in red when it lies strictly outside
                                        ' the bounds. With bounds 3.5 to 5.1, a result of 5.6 is
                                        ' red but 5.1 is not. When either bound is not numeric,
                                        ' the value is shown plain. Val reduces the stored value
                                        ' to a number, so 5.60 is shown as 5.6.
                                        If IsNumeric(m_drLabResult(i)("TSN_FROM_NORM")) And IsNumeric(m_drLabResult(i)("TSN_TO_NORM")) Then
                                            If (m_drLabResult(i)("TSN_RESULT") < m_drLabResult(i)("TSN_FROM_NORM") Or (m_drLabResult(i)("TSN_RESULT") > m_drLabResult(i)("TSN_TO_NORM"))) Then
                                                sblabResult.Append("<td  class='TableData FB'>" & IsProvisional & "<span style='color:red'>" & Val(m_drLabResult(i)("TSN_RESULT")) & "  " & IIf(IsDBNull(m_drLabResult(i)("tsc_resultsymbol")), "", m_drLabResult(i)("tsc_resultsymbol")) & "</span></td>")
                                            Else
                                                sblabResult.Append("<td  class='TableData FB'>" & IsProvisional & "" & Val(m_drLabResult(i)("TSN_RESULT")) & "  " & IIf(IsDBNull(m_drLabResult(i)("tsc_resultsymbol")), "", m_drLabResult(i)("tsc_resultsymbol")) & "</td>")
                                            End If
                                        Else
                                            sblabResult.Append("<td  class='TableData FB'>" & IsProvisional & "" & Val(m_drLabResult(i)("TSN_RESULT")) & "  " & IIf(IsDBNull(m_drLabResult(i)("tsc_resultsymbol")), "", m_drLabResult(i)("tsc_resultsymbol")) & "</td>")
                                        End If
                                    Else
                                        sblabResult.Append("<td  class='TableData FB'></td>")
                                    End If
                                Else
                                    sblabResult.Append("<td  class='TableData FB' title='Restricted Result'><img src=../img/hidden.png></td>")
                                End If
                                If m_drLabResult(i)("PDC_REPTYPE") = "I" Then
                                    m_dtNormal = m_objLab.GetNormalValue(m_drLabResult(i)("BMC_SLNO"), "")
                                    sblabResult.Append("<td class='TableData'  >")
                                    m_drNormalResult = m_dtNormal.Select("BMC_CNT=" & m_drLabResult(i)("BMC_CNT").ToString, "", DataViewRowState.CurrentRows)

                                    m_lngCounter = 1
                                    For i_lngNormCount = 0 To m_drNormalResult.Length - 1
                                        If m_drNormalResult(i_lngNormCount)("PDC_REPTYPE").ToString = "I" Then
                                            If m_lngCounter >= 2 Then
                                                sblabResult.Append(" <br/> ")
                                            End If
                                            If Trim(m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_DESC").ToString) <> "" Then
                                                sblabResult.Append(IIf(IsDBNull(m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_DESC")), "", m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_DESC") & " "))
                                            End If
                                            ' The range is formatted from the two bounds: 10 and
                                            ' 40 give "10 - 40", 10 and 0 give "10", and 0 and 40
                                            ' give "40". When both are zero, only the description,
                                            ' if any, is shown.
                                            If m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_from") > 0 And m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_to") > 0 Then
                                                sblabResult.Append(m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_from"))
                                                sblabResult.Append(" - ")
                                                sblabResult.Append(m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_to"))
                                            ElseIf m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_from") > 0 And m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_to") = 0 Then
                                                sblabResult.Append(m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_from"))
                                            ElseIf m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_from") = 0 And m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_to") > 0 Then
                                                sblabResult.Append(m_drNormalResult(i_lngNormCount)("IMM_NORMVAL_to"))
                                            End If
                                            m_lngCounter = m_lngCounter + 1
                                        End If
                                    Next
                                    sblabResult.Append("</td>")
                                ElseIf Not IsDBNull(m_drLabResult(i)("TSC_RESULT")) And (m_drLabResult(i)("TSC_RESULT").ToString.Trim <> "") Then
                                    sblabResult.Append("<td class='TableData'>" & IIf(IsDBNull(m_drLabResult(i)("TSC_NORMAL")), "", m_drLabResult(i)("TSC_NORMAL")) & "</td>")
                                ElseIf Not IsDBNull(m_drLabResult(i)("TSN_RESULT")) And (m_drLabResult(i)("TSN_RESULT").ToString.Trim <> "") Then

                                    ' A numeric result with numeric bounds shows "from-to" when
                                    ' the upper bound is zero or more; for example, 3.5 and 12.50
                                    ' give "3.5-12.5" under the ###0.## format. A lower bound of 0
                                    ' is written as "0". A negative upper bound shows only that
                                    ' bound.
                                    If IsNumeric(m_drLabResult(i)("TSN_FROM_NORM")) And IsNumeric(m_drLabResult(i)("TSN_TO_NORM")) Then

                                        If m_drLabResult(i)("TSN_TO_NORM") >= 0 Then
                                            If m_drLabResult(i)("TSN_FROM_NORM") = 0 Then
                                                sblabResult.Append("<td class='TableData'>0")
                                            Else
                                                sblabResult.Append("<td class='TableData'>" & Format(m_drLabResult(i)("TSN_FROM_NORM"), "###0.##"))
                                            End If
                                            sblabResult.Append("-" & Format(m_drLabResult(i)("TSN_TO_NORM"), "###0.##") & "</td>")
                                        Else
                                            sblabResult.Append("<td class='TableData'>" & Format(m_drLabResult(i)("TSN_TO_NORM"), "###0.##") & "</td>")
                                        End If
                                    Else
                                        sblabResult.Append("<td class='TableData'></td>")
                                    End If
                                Else
                                    sblabResult.Append("<td class='TableData'></td>")
                                End If

                                ' Units, remarks and advice are appended as stored, which closes
                                ' the row.
                                sblabResult.Append("<td class='TableData'>" & m_drLabResult(i)("TSC_UNITS") & "      </td>" & "<td class='TableData TValue '>" & m_drLabResult(i)("TESTREMARKS") & "</td>" & "<td class='TableData TValue '>" & m_drLabResult(i)("tsc_advice") & "</td>" & "</tr>")
                            End If
                            ' The counter increases for every I, N or X row, including rows
                            ' suppressed for WE, because this line is outside the suppression
                            ' test.
                            i_lngCproCount += 1

                        ' Histopathology types H, J and K share one layout. Rows from
                        ' GetHistopathology are kept only when TSC_MAIN_PDCODESUB equals this
                        ' row's PD_CODE.
                        Case "H", "J", "K"
                            sblabResult.Append(NIXString(i_lngCproCount))
                            m_strText.Clear()
                            m_strText.Append("")
                            m_drCancerCheck = m_objLab.GetHistopathology(m_drLabResult(i)("BMC_SLNO"), "").Select("TSC_MAIN_PDCODESUB='" & m_drLabResult(i)("PD_CODE") & "'")
                            ' CopyToDataTable is called only when rows matched, because it throws
                            ' on an empty set. Otherwise an empty table makes the loop below write
                            ' nothing.
                            If m_drCancerCheck.Count > 0 Then
                                m_dtMicroScopy = m_drCancerCheck.CopyToDataTable
                            Else
                                m_dtMicroScopy = New DataTable
                            End If
                            For i_lngMCount = 0 To m_dtMicroScopy.Rows.Count - 1
                                ' Each matching specimen gets its own Categorize header, a dates
                                ' table and the report sections. The same HPC_DIAGNOSIS column
                                ' fills both the provisional diagnosis section and the diagnosis
                                ' section.
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strText.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                m_strText.Append("<tr><td class='TableData'>" & "Specimen#:" & m_dtMicroScopy.Rows(i_lngMCount)("HPC_SPECIMEN") & "</td>")
                                m_strText.Append("<td class='TableData'>" & "Received Date:" & m_objGenFun.GetDateString(m_dtMicroScopy.Rows(i_lngMCount)("HPD_RECVD"), "dd/MM/yyyy") & "</td>")
                                m_strText.Append("<td class='TableData'>" & "Reported Date:" & m_objGenFun.GetDateString(m_dtMicroScopy.Rows(i_lngMCount)("HPD_REPORTON"), "dd/MM/yyyy") & "</td></tr></tbody></table>")
                                m_strText.Append("<div class='ReportHeader'>Type of Specimen:</div></br>")
                                m_strText.Append("<div><article>" & m_dtMicroScopy.Rows(i_lngMCount)("HPC_SITETAKEN") & "</article></div>")
                                m_strText.Append("<div class='ReportHeader'>Clinical Details:</div></br>")
                                m_strText.Append("<div ><article>" & m_dtMicroScopy.Rows(i_lngMCount)("HPC_CLINICAL") & "</article></div>")
                                m_strText.Append("<div class='ReportHeader'>Provisional Clinical Diagonosis:</div></br>")
                                m_strText.Append("<div><article>" & m_dtMicroScopy.Rows(i_lngMCount)("HPC_DIAGNOSIS") & "</article></div>")
                                m_strText.Append("<div class='ReportHeader'>Gross Description:</div></br>")
                                m_strText.Append("<div ><article>" & m_dtMicroScopy.Rows(i_lngMCount)("HPC_HISTORY") & "</article></div>")
                                m_strText.Append("<div class='ReportHeader'>Microscopic Description:</div></br>")
                                m_strText.Append("<div ><article>" & m_dtMicroScopy.Rows(i_lngMCount)("HPC_MICROSCOPIC") & "</article></div>")
                                m_strText.Append("<div class='ReportHeader'>Diagonosis:</div></br>")
                                m_strText.Append("<div><article>" & m_dtMicroScopy.Rows(i_lngMCount)("HPC_DIAGNOSIS") & "</article></div>")
                                m_strText.Append("<div class='ReportHeader'>Comment:</div></br>")
                                m_strText.Append("<div ><article>" & m_dtMicroScopy.Rows(i_lngMCount)("HDC_COMMENT") & "</article></div>")
                            Next
                            sblabResult.Append(m_strText.ToString)

                        ' For types M and C, GetMicrobiology is called with the sample and count.
                        ' Investigation, specimen and the four fixed organism and growth slots
                        ' come from the first row only. Every row then adds one antibiotic line
                        ' with four sensitivity columns and the minimum zone.
                        Case "M", "C"
                            sblabResult.Append(NIXString(i_lngCproCount))

                            m_dtMicro = m_objLab.GetMicrobiology(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtMicro.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strText.Append("<div class='ReportHeader'>Investigation:</div>" & m_dtMicro.Rows(0)("MIC_DESC") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>Specimen:</div>" & m_dtMicro.Rows(0)("SMC_DESC") & "</br>")
                                m_strText.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                m_strText.Append("<tr><td class='TableHead'>Organism Isolated: </td><td class='TableHead'>Growth/colony/ml:</td><tr/>")
                                m_strText.Append("<tr><td class='TableData'>" & "1." & m_dtMicro.Rows(0)("ORC_DESC1") & " </td><td class='TableData'>" & "1." & m_dtMicro.Rows(0)("GRC_DESC1") & "</td><tr/>")
                                m_strText.Append("<tr><td class='TableData'>" & "2." & m_dtMicro.Rows(0)("ORC_DESC2") & " </td><td class='TableData'>" & "2." & m_dtMicro.Rows(0)("GRC_DESC2") & "</td><tr/>")
                                m_strText.Append("<tr><td class='TableData'>" & "3." & m_dtMicro.Rows(0)("ORC_DESC3") & " </td><td class='TableData'>" & "3." & m_dtMicro.Rows(0)("GRC_DESC3") & "</td><tr/>")
                                m_strText.Append("<tr><td class='TableData'>" & "4." & m_dtMicro.Rows(0)("ORC_DESC4") & " </td><td class='TableData'>" & "4." & m_dtMicro.Rows(0)("GRC_DESC4") & "</td><tr/>")
                                m_strText.Append("</tbody></table>")

                                m_strText.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")
                                m_strText.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                m_strText.Append("<tr><td class='TableHead' width='40%'>Antibiotics </td><td class='TableHead' colspan='4' width='40%' align='center'>Sensitivity</td><td class='TableHead' width='20%'>Min. Zone</td></tr>")
                            End If
                            ' With no microbiology rows the loop runs zero times and m_strText
                            ' stays empty, so only the NIXString output is added for this row.
                            For i_lngMCount = 0 To m_dtMicro.Rows.Count - 1
                                m_strText.Append("<tr><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("ANC_DESC") & " </td><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_SEN1") & "</td>")
                                m_strText.Append("<td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_SEN2") & "</td><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_SEN3") & "</td>")
                                m_strText.Append("<td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_SEN4") & "</td><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("ANC_MINIMUM") & "</td></tr>")
                            Next
                            ' The sensitivity table and the S/R/I/MS legend are closed only when
                            ' rows exist, matching the opening done under the same condition.
                            If m_dtMicro.Rows.Count > 0 Then
                                m_strText.Append("</tbody></table>")
                                m_strText.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span></br>")
                            End If
                            sblabResult.Append(m_strText.ToString)
                        ' Type G builds a glucose tolerance report from GetGlucoseToleranceTest.
                        ' Sample date and time come from the first row's BMD_COLL, and each
                        ' returned row adds one stage with its blood and urine values.
                        Case "G"
                            sblabResult.Append(NIXString(i_lngCproCount))

                            m_dtGluCo = m_objLab.GetGlucoseToleranceTest(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtGluCo.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                ' m_datStr is reused to hold the collection time, which is
                                ' formatted as a 12-hour clock with the invariant culture, for
                                ' example 08:30:00 AM.
                                m_datStr = m_dtGluCo.Rows(0)("BMD_COLL")
                                time = m_datStr.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                                m_strText.Append("<div class='ReportHeader'>Sample Date:</div>" & m_objGenFun.GetDateString(m_dtGluCo.Rows(0)("BMD_COLL"), "dd/MM/yyyy") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>Time:</div>" & time & "</br>")
                                m_strText.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>GTT Report</b></h4>")
                                m_strText.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                m_strText.Append("<tr><td class='' width='30%'> </td>")
                                m_strText.Append("<td class='' colspan='2' width='10%' align='center'>Blood Glouse</td>")
                                m_strText.Append("<td class=''  width='10%' align='center'></td>")
                                m_strText.Append("<td class='' colspan='2' width='10%' align='center'>Urine Glouse</td></tr>")

                                m_strText.Append("<tr><td class='TableHead' > Test</td>")
                                m_strText.Append("<td class='TableHead'  align='right'>Result</td>")
                                m_strText.Append("<td class='TableHead'  align='left'>Unit</td>")
                                m_strText.Append("<td class='TableHead'  align='center'>Normal</td>")
                                m_strText.Append("<td class='TableHead' align='right'>Result</td></td>")
                                m_strText.Append("<td class='TableHead' align='left'>Unit</td></tr>")
                            End If
                            For i_lngMCount = 0 To m_dtGluCo.Rows.Count - 1
                                m_strText.Append("<tr><td class='TableData'>" & m_dtGluCo.Rows(i_lngMCount)("gtc_desc") & " </td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtGluCo.Rows(i_lngMCount)("GTC_FAST") & "</td><td class='TableData' align='left'>" & m_dtGluCo.Rows(i_lngMCount)("GTC_UNIT") & "</td>")
                                m_strText.Append("<td class='TableData' align='center'>" & m_dtGluCo.Rows(i_lngMCount)("GTC_NORMAL") & "</td><td class='TableData' align='right'>" & m_dtGluCo.Rows(i_lngMCount)("GTC_URINE") & "</td>")
                                m_strText.Append("<td class='TableData' align='left'>" & m_dtGluCo.Rows(i_lngMCount)("gtc_urunit") & "</td></tr>")
                            Next

                            sblabResult.Append(m_strText.ToString)
                        ' Type D writes a differential count table with ten fixed cell-type
                        ' columns, one data row per returned row. The table is closed only when
                        ' rows were returned.
                        Case "D"
                            sblabResult.Append(NIXString(i_lngCproCount))
                            m_dtDiffControl = m_objLab.GetDifferentialCountResult(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtDiffControl.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strText.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                m_strText.Append("<tr><td class='TableHead' width='10%'  align='right'>Neutro</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='right'>Lymph</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='right'>Eosin</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='right'>Mono</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='right'>Baso</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='right'>Blast</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='right'>P.Myelo</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='right'>Myelo</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='right'>Mmyelo</td>")
                                m_strText.Append("<td class='TableHead'  width='10%' align='left'>Others</td></tr>")
                            End If
                            For i_lngMCount = 0 To m_dtDiffControl.Rows.Count - 1
                                m_strText.Append("<tr><td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_neutro") & " </td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_lymph") & "</td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_eosin") & "</td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_mono") & "</td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_baso") & "</td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_blast") & "</td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_pmyelo") & "</td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_myelo") & "</td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_mmyelo") & "</td>")
                                m_strText.Append("<td class='TableData' align='left'>" & m_dtDiffControl.Rows(i_lngMCount)("dcc_others") & "</td></tr>")
                            Next
                            If m_dtDiffControl.Rows.Count > 0 Then
                                m_strText.Append("</tbody></table>")
                            End If
                            sblabResult.Append(m_strText.ToString)
                        ' Type P reads the same microbiology source as M and C but shows a
                        ' different table: antibiotic taken, antibiotic, dose and duration per
                        ' row. The legend and the first row's MRC_OPINION follow.
                        Case "P"

                            sblabResult.Append(NIXString(i_lngCproCount))
                            m_dtMicro = m_objLab.GetMicrobiology(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtMicro.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strText.Append("<div class='ReportHeader'>Investigation:</div>" & m_dtMicro.Rows(0)("MIC_DESC") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>Specimen:</div>" & m_dtMicro.Rows(0)("SMC_DESC") & "</br>")
                                m_strText.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")
                                m_strText.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                m_strText.Append("<tr><td class='TableHead' width='10%'>Antibiotics Taken </td><td class='TableHead' width='40%'>Antibiotics </td><td class='TableHead'  width='20%' align='right'>Doze</td><td class='TableHead' align='right' width='20%'>Duration</td></tr>")
                            End If
                            For i_lngMCount = 0 To m_dtMicro.Rows.Count - 1
                                m_strText.Append("<tr><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_ANTITAKEN") & " </td><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("ANC_DESC") & "</td>")
                                m_strText.Append("<td class='TableData' align='right'>" & m_dtMicro.Rows(i_lngMCount)("DOZE") & "</td><td class='TableData'align='right' >" & m_dtMicro.Rows(i_lngMCount)("DURATION") & "</td></tr>")
                            Next
                            If m_dtMicro.Rows.Count > 0 Then
                                m_strText.Append("</tbody></table>")
                                m_strText.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span></br>")
                                m_strText.Append("<div class='ReportHeader'>Opinion:</div>" & m_dtMicro.Rows(0)("MRC_OPINION") & "<br>")
                            End If
                            sblabResult.Append(m_strText.ToString)

                        ' Type L matches the M and C layout except that the last column shows each
                        ' row's MRC_OPINION instead of the minimum zone.
                        Case "L"
                            sblabResult.Append(NIXString(i_lngCproCount))

                            m_dtMicro = m_objLab.GetMicrobiology(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtMicro.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strText.Append("<div class='ReportHeader'>Investigation:</div>" & m_dtMicro.Rows(0)("MIC_DESC") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>Specimen:</div>" & m_dtMicro.Rows(0)("SMC_DESC") & "</br>")
                                m_strText.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                m_strText.Append("<tr><td class='TableHead'>Organism Isolated: </td><td class='TableHead'>Growth/colony/ml:</td><tr/>")
                                m_strText.Append("<tr><td class='TableData'>" & "1." & m_dtMicro.Rows(0)("ORC_DESC1") & " </td><td class='TableData'>" & "1." & m_dtMicro.Rows(0)("GRC_DESC1") & "</td><tr/>")
                                m_strText.Append("<tr><td class='TableData'>" & "2." & m_dtMicro.Rows(0)("ORC_DESC2") & " </td><td class='TableData'>" & "2." & m_dtMicro.Rows(0)("GRC_DESC2") & "</td><tr/>")
                                m_strText.Append("<tr><td class='TableData'>" & "3." & m_dtMicro.Rows(0)("ORC_DESC3") & " </td><td class='TableData'>" & "3." & m_dtMicro.Rows(0)("GRC_DESC3") & "</td><tr/>")
                                m_strText.Append("<tr><td class='TableData'>" & "4." & m_dtMicro.Rows(0)("ORC_DESC4") & " </td><td class='TableData'>" & "4." & m_dtMicro.Rows(0)("GRC_DESC4") & "</td><tr/>")
                                m_strText.Append("</tbody></table>")
                                m_strText.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")
                                m_strText.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>")
                                m_strText.Append("<tr><td class='TableHead' width='40%'>Antibiotics </td><td class='TableHead' colspan='4' width='40%' align='center'>Sensitivity</td><td class='TableHead' width='20%'>Comments</td></tr>")
                            End If

                            For i_lngMCount = 0 To m_dtMicro.Rows.Count - 1
                                m_strText.Append("<tr><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("ANC_DESC") & " </td><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_SEN1") & "</td>")
                                m_strText.Append("<td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_SEN2") & "</td><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_SEN3") & "</td>")
                                m_strText.Append("<td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_SEN4") & "</td><td class='TableData'>" & m_dtMicro.Rows(i_lngMCount)("MRC_OPINION") & "</td></tr>")
                            Next
                            If m_dtMicro.Rows.Count > 0 Then
                                m_strText.Append("</tbody></table>")
                                m_strText.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span></br>")
                            End If
                            sblabResult.Append(m_strText.ToString)

                        ' Type F shows free-form text from the first row's FREEFORMRESULT, with
                        ' null read as empty. The text is passed through ConvertRtfToText and then
                        ' NL2BR before it is appended.
                        Case "F"
                            sblabResult.Append(NIXString(i_lngCproCount))
                            m_strFreeForm = String.Empty
                            m_dtFreeFormResult = m_objLab.GetFreeFormResult(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtFreeFormResult.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strFreeForm = If(IsDBNull(m_dtFreeFormResult.Rows(0)("FREEFORMRESULT")) = True, "", m_dtFreeFormResult.Rows(0)("FREEFORMRESULT"))
                                m_strFreeForm = ConvertRtfToText(m_strFreeForm, False, False)
                                m_strFreeForm = NL2BR(m_strFreeForm)
                                m_strText.Append(m_strFreeForm)
                            End If
                            sblabResult.Append(m_strText.ToString)

                        ' Type R renders each row returned by GetFormatedFormResult for this
                        ' sample, count, code and sub-code. Rows flagged tsc_resultinfile "Y" take
                        ' their text from a file; all other rows take it from Scandata.
                        Case "R"
                            sblabResult.Append(NIXString(i_lngCproCount))
                            m_strText1 = String.Empty
                            m_dtFormatedFormResult = m_objLab.GetFormatedFormResult(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString, m_drLabResult(i)("pd_code").ToString, m_drLabResult(i)("tsc_pdcodesub").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtFormatedFormResult.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                For i_lngMCount = 0 To m_dtFormatedFormResult.Rows.Count - 1
                                    ' The text is reset for each row, so a flagged row with a null
                                    ' file name contributes nothing instead of repeating the
                                    ' previous row's text.
                                    m_strText1 = String.Empty
                                    If m_dtFormatedFormResult.Rows(i_lngMCount)("tsc_resultinfile") = "Y" Then
                                        If Not IsDBNull(m_dtFormatedFormResult.Rows(i_lngMCount)("tsc_resultfilename")) Then
                                            ' The file path is the stored folder joined to the
                                            ' stored file name with a backslash.
                                            documentpath = m_dtFormatedFormResult.Rows(i_lngMCount)("tsc_resultfilePATH") & "\" & m_dtFormatedFormResult.Rows(i_lngMCount)("tsc_resultfilename")
                                            ' A missing file yields empty text, which is still
                                            ' passed to ConvertRtfToText. File text is converted
                                            ' with True as the second argument and is not passed
                                            ' through NL2BR, unlike the Scandata path.
                                            If File.Exists(documentpath) Then
                                                m_strText1 = File.ReadAllText(documentpath)
                                            Else
                                                m_strText1 = ""
                                            End If
                                            m_strText1 = ConvertRtfToText(m_strText1, True, False)

                                        End If

                                    Else
                                        m_strText1 = If(IsDBNull(m_dtFormatedFormResult.Rows(i_lngMCount)("Scandata")) = True, "", m_dtFormatedFormResult.Rows(i_lngMCount)("Scandata"))
                                        m_strText1 = ConvertRtfToText(m_strText1, False, False)
                                        m_strText1 = NL2BR(m_strText1)
                                    End If
                                    m_strText.Append(m_strText1)

                                Next

                            End If
                            sblabResult.Append(m_strText.ToString)

                        ' Type S shows one stool test row from GetStoolTestResult, using the first
                        ' returned row only, with seven fixed columns.
                        Case "S"
                            sblabResult.Append(NIXString(i_lngCproCount))
                            m_strText2 = String.Empty
                            m_dtFormatedFormResult = m_objLab.GetStoolTestResult(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtFormatedFormResult.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strText2 = m_strText2 & " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                m_strText2 = m_strText2 & "   <tr>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableHead'>PusCells</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableHead'>RBC</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableHead'>OVA</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableHead'>Cyst</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableHead'>Truphozoite</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableHead'>Others</td>"
                                m_strText2 = m_strText2 & "   <td class='TableHead'>OccultBlood</td>"
                                m_strText2 = m_strText2 & "   </tr>"
                                m_strText2 = m_strText2 & "   <tr>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableData'>" & m_dtFormatedFormResult.Rows(0)("SRC_PUS") & "</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableData'>" & m_dtFormatedFormResult.Rows(0)("SRC_RBC") & "</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableData'>" & m_dtFormatedFormResult.Rows(0)("SRC_OVA") & "</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableData'>" & m_dtFormatedFormResult.Rows(0)("SRC_CYST") & "</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableData'>" & m_dtFormatedFormResult.Rows(0)("SRC_TRUPO") & "</td>"
                                m_strText2 = m_strText2 & "   <td width='14%' class='TableData'>" & m_dtFormatedFormResult.Rows(0)("SRC_OTHERS") & "</td>"
                                m_strText2 = m_strText2 & "   <td class='TableData'>" & m_dtFormatedFormResult.Rows(0)("SRC_OCCULT") & "</td>"
                                m_strText2 = m_strText2 & "   </tr></tbody>"
                                m_strText2 = m_strText2 & "</Table>"
                                m_strText.Append(m_strText2)
                            End If
                            sblabResult.Append(m_strText.ToString)


                        ' Type Y adds only the NIXString output and no body of its own.
                        Case "Y"
                            sblabResult.Append(NIXString(i_lngCproCount))
                        ' Type E reads the first row of GetSemenAnalysis. It writes the physical
                        ' examination as labelled lines, then three tables: motility at the first
                        ' and second hour, sperm morphology, and general microscopic findings.
                        Case "E"
                            sblabResult.Append(NIXString(i_lngCproCount))

                            m_strText3 = String.Empty
                            m_dtFormatedFormResult = m_objLab.GetSemenAnalysis(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtFormatedFormResult.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strText.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Physical Examination</b></h4>")
                                m_strText.Append("<div class='ReportHeader'>Color:</div>" & m_dtFormatedFormResult.Rows(0)("COLOUR") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>Volume:</div>" & m_dtFormatedFormResult.Rows(0)("VOLUME") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>Reaction:</div>" & m_dtFormatedFormResult.Rows(0)("REACTION") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>Odour:</div>" & m_dtFormatedFormResult.Rows(0)("ODOUR") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>LiquifAction:</div>" & m_dtFormatedFormResult.Rows(0)("LIQUIFICATION") & "</br>")
                                m_strText.Append("<div class='ReportHeader'>Viscosity:</div>" & m_dtFormatedFormResult.Rows(0)("VISCOSITY") & "</br>")
                                m_strText.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Microscopic Examination</b></h4>")
                                m_strText3 = m_strText3 & " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                m_strText3 = m_strText3 & "   <tr>"
                                m_strText3 = m_strText3 & "   <td width='20%' class='TableHead' ></td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableHead' align='right'>First Hr.</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableHead'align='right'>Secon Hr.</td>"
                                m_strText3 = m_strText3 & "   </tr>"
                                m_strText3 = m_strText3 & "   <tr>"
                                m_strText3 = m_strText3 & "   <td width='20%' class='TableData'  >Actively Motile</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("ACT_MOTLE_FIRST") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("ACT_MOTLE_SECOND") & "</td>"
                                m_strText3 = m_strText3 & "   </tr><tr>"
                                m_strText3 = m_strText3 & "   <td width='20%' class='TableData'  >Sluggish Motile</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("SLUG_MOTLE_FIRST") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("SLUG_MOTLE_SECOND") & "</td>"
                                m_strText3 = m_strText3 & "   </tr><tr>"
                                m_strText3 = m_strText3 & "   <td width='20%' class='TableData'  >Non-Motile</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("NON_MOTLE_FIRST") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("NON_MOTLE_SECOND") & "</td>"
                                m_strText3 = m_strText3 & "   </tr></tbody>"
                                m_strText3 = m_strText3 & "</table>"
                                m_strText.Append(m_strText3)

                                ' m_strText3 is cleared between the tables so each table is
                                ' appended exactly once.
                                m_strText3 = ""
                                m_strText.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Sperm Morphology</b></h4>")
                                m_strText3 = m_strText3 & " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                m_strText3 = m_strText3 & "   <tr>"
                                m_strText3 = m_strText3 & "   <td width='20%' class='TableHead' >Sperm Morphology</td>"
                                m_strText3 = m_strText3 & "   <td width='50%' class='TableHead' colspan='2' align='right'>Referencial Range</td>"
                                m_strText3 = m_strText3 & "   </tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Normal Forms</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("NORMAL_FORMS") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Abnormal Forms</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("ABNORMAL_FORMS") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Giant Head</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("GIANT_HEAD") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Micro Head</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("MICRO_HEAD") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Double Head</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("DOUBLE_HEAD") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Long Neck</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("LONG_NECK") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Long & Bifid Tail</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("LONG_BIFID_TAIL") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td>"
                                m_strText3 = m_strText3 & "   </tr></tbody>"
                                m_strText3 = m_strText3 & "</table>"
                                m_strText.Append(m_strText3)
                                m_strText.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>General Microscopic Examination</b></h4>")
                                m_strText3 = ""
                                m_strText3 = m_strText3 & " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                m_strText3 = m_strText3 & "   <tr>"
                                m_strText3 = m_strText3 & "   <td width='20%' class='TableData'  >Pus Cells</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("PUS_CELLS") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("PUC_CELLS_UNIT") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("PUC_CELLS_NORMAL") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData' >RBCs</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("RBCS") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("RBCS_UNIT") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("RBCS_NORMAL") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Parasites</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("PARASITES") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("PARASITES_UNIT") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("PARASITES_NORMAL") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Epethelial Cells</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("EPITH_CELLS") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("EPITH_CELLS_UNIT") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("EPITH_CELLS_NORMAL") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Immature Cells</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("IMMATURE_CELLS") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Approx. Sperm Count</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("APPROX_SPERM") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("APRX_SPERM_UNIT") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("APRX_SPERM_NORMAL") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData'  >Absolute Sperm Count</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("ABS_SPERM_COUNT") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("ABS_SPERM_UNIT") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("ABS_SPERM_NORMAL") & "</td></tr>"
                                m_strText3 = m_strText3 & "   <tr><td width='20%' class='TableData' >Fructose Estimation</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' ></td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("FRUCT_ESTIMATION") & "</td>"
                                m_strText3 = m_strText3 & "   <td width='25%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("FRUCT_ESTIMATION_NORMAL") & "</td>"
                                m_strText3 = m_strText3 & "   </tr></tbody>"
                                m_strText3 = m_strText3 & "</table>"
                                m_strText.Append(m_strText3)
                            End If
                            sblabResult.Append(m_strText.ToString)

                        ' Type U shows one urine microscopy row from GetUrineMicroResult, using
                        ' the first returned row only, with six values and a remarks column.
                        Case "U"
                            sblabResult.Append(NIXString(i_lngCproCount))
                            m_strText4 = String.Empty
                            m_dtFormatedFormResult = m_objLab.GetUrineMicroResult(m_drLabResult(i)("BMC_SLNO"), m_drLabResult(i)("BMC_CNT").ToString)
                            m_strText.Clear()
                            m_strText.Append("")
                            If m_dtFormatedFormResult.Rows.Count > 0 Then
                                m_strText.Append(Categorize(PrevPDC_DESC, PrevPD_Code, m_drLabResult(i)("PGC_DESC"), m_drLabResult(i)("BMD_DATE"), m_drLabResult(i)("PDC_PRINT")))
                                m_strText4 = m_strText4 & " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'><tbody>"
                                m_strText4 = m_strText4 & "   <tr>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableHead' align='right'>Pus Cells</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableHead'align='right'>RBC</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableHead'align='right'>Epith</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableHead'align='right'>Crystal</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableHead'align='right'>Cast</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableHead'align='right'>Parasite</td>"
                                m_strText4 = m_strText4 & "   <td  class='TableHead'>Remarks</td>"
                                m_strText4 = m_strText4 & "   </tr>"
                                m_strText4 = m_strText4 & "   <tr>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("URC_PUS") & "</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("URC_RBC") & "</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("URC_EPITH") & "</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("URC_CRYSTAL") & "</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("URC_CAST") & "</td>"
                                m_strText4 = m_strText4 & "   <td width='15%' class='TableData' align='right' >" & m_dtFormatedFormResult.Rows(0)("URC_PARASITE") & "</td>"
                                m_strText4 = m_strText4 & "   <td  class='TableData'>" & m_dtFormatedFormResult.Rows(0)("remarks") & "</td>"
                                m_strText4 = m_strText4 & "   </tr></tbody>"
                                m_strText4 = m_strText4 & "</Table>"
                                m_strText.Append(m_strText4)
                            End If
                            sblabResult.Append(m_strText.ToString)
                    End Select
                    ' At the end of each rendered pass, this row's PD_CODE becomes the value the
                    ' next group-heading test compares against. Its code becomes strMain_PD_Code,
                    ' so the next numeric row opens a new table and sub-heading only when its code
                    ' differs.
                    PrevPDC_DESC = m_drLabResult(i)("PD_CODE")
                    strMain_PD_Code = strPD_code
                Next i
                ' A last NIXString call with the final count follows the loop. Then the scroll
                ' area and the dashboard wrapper opened before the loop are closed.
                sblabResult.Append(NIXString(i_lngCproCount))
                sblabResult.Append("</div>")
                sblabResult.Append("</div>")

            End If
            ' The builder is written even when it is empty, so blank dates or no results produce
            ' an empty response.
            Response.Write(sblabResult)
        Catch ex As Exception
            ' Exceptions are logged with the method name and raw URL and then swallowed. Because
            ' the write sits at the end of the Try block, a failure in the loop means nothing is
            ' written.
            m_objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        ' The function returns False on every path, whether or not any results were written.
        Return False
    End Function
#End Region

End Class
