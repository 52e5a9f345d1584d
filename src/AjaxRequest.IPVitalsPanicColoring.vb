' Builds the HTML table cells for one row of inpatient vital signs, turning a reading red when it
' falls outside the panic minimum and maximum stored in the same row. Hospital settings are loaded
' once to choose the temperature column. The function then walks the readings in a fixed order,
' appending one td per reading to a StringBuilder, so that order is the column order of the
' output. The callFrom argument changes which cells appear. When it is empty, the function adds
' cells for height, head circumference, APGAR, abdominal girth and bowel wash. Any other value
' adds an RBS cell instead. A null row or any exception returns an empty string.
Imports System
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web
Imports Telerik.Web.UI
Imports System.Reflection
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Math
Imports System.Web.Services
Imports System.IO
Imports Microsoft.VisualBasic
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports RtfToHtml
Imports System.Security.AccessControl

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    ''APPLYING LOW COLOR FOR THE PATIENTC VITALS BLOOD PRESSURE ON ALL NON EMR IP SHEETS ACCROSS OTHE SITE
    Private Function EMRIPVitalswithPanicDataColorIndication(ByVal dtRow As DataRow, Optional ByVal callFrom As String = "") As String ''ie NON EMR
        ' The GenFunction instance is used only in the Catch block, to write the log entry.
        Dim Generallist As New GenFunction
        Dim htmlTable = New Text.StringBuilder
        Try
            ' Settings are fetched on every call. Only DefaultUnitOfTemp is read from them below,
            ' so a caller looping over many rows pays for this lookup once per row.
            Dim objHospitalSettings As New HospitalSettingsDto
            Dim objHospitalSettingsBLL As New SettingsBLL
            objHospitalSettings = objHospitalSettingsBLL.GetHospitalSettings()
            ' A Nothing row skips all markup and falls through to the empty-string return. The
            ' caller therefore gets no cells at all rather than a row of blank cells.
            If Not dtRow Is Nothing Then
                ' sbp and dbp act as flags: 1 means the reading and both of its panic limits are
                ' present and positive. Val returns 0 for text with no leading number, so a
                ' non-numeric limit disables colouring just like a zero limit. For example, SBP
                ' 150 with SBP_PANIC_MIN 0 is never coloured.
                Dim sbp As Integer
                If Not IsDBNull(dtRow.Item("SBP")) AndAlso Val(dtRow.Item("SBP")) > 0 AndAlso Val(dtRow.Item("SBP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("SBP_PANIC_MAX")) > 0 Then
                    sbp = 1
                Else
                    sbp = 0
                End If
                Dim dbp As Integer
                If Not IsDBNull(dtRow.Item("DBP")) AndAlso Val(dtRow.Item("DBP")) > 0 AndAlso Val(dtRow.Item("DBP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("DBP_PANIC_MAX")) > 0 Then
                    dbp = 1
                Else
                    dbp = 0
                End If
                ' sbp and dbp are Integers, so Or is a bitwise Or and the If treats any non-zero
                ' result as True. The range check is entered when at least one pressure qualified.
                If (sbp Or dbp) Then
                    ' Each reading is compared against its own limits only when its own guard passed.
                    ' Example: SBP 85 against limits 90 to 140 gives a red "85 / 60" even when DBP
                    ' 60 is within its own range.
                    If (sbp = 1 AndAlso (Val(dtRow.Item("SBP")) < Val(dtRow.Item("SBP_PANIC_MIN")) Or Val(dtRow.Item("SBP")) > Val(dtRow.Item("SBP_PANIC_MAX")))) Or (dbp = 1 AndAlso (Val(dtRow.Item("DBP")) < Val(dtRow.Item("DBP_PANIC_MIN")) Or Val(dtRow.Item("DBP")) > Val(dtRow.Item("DBP_PANIC_MAX")))) Then
                        ' Systolic and diastolic share a single cell, so one out-of-range value
                        ' colours the whole "SBP / DBP" text. This cell, SpO2 and every cell after
                        ' SpO2 carry the Hidevitalcol and flagclass classes. Pulse, temperature,
                        ' respiration, weight and height use TableData alone.
                        htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("SBP")) <> 0, dtRow.Item("SBP") & " / " & dtRow.Item("DBP") & "</td>", ""))
                    Else
                        htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("SBP")) <> 0, dtRow.Item("SBP") & " / " & dtRow.Item("DBP") & "</td>", ""))
                    End If
                Else
                    ' This is reached when neither pressure has a usable value and limits. The
                    ' cell is written uncoloured with the same content rule as the coloured
                    ' branch.
                    htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("SBP")) <> 0, dtRow.Item("SBP") & " / " & dtRow.Item("DBP") & "</td>", ""))
                End If
                ' Pulse follows the pattern shared by every checked reading below: a DBNull or
                ' non-positive value, or either limit not positive, skips the check. The
                ' comparisons are strict, so a value equal to a limit stays black. For example,
                ' pulse 100 with PULSE_PANIC_MAX 100 is black, while 101 is red.
                If Not IsDBNull(dtRow.Item("Pulse")) AndAlso Val(dtRow.Item("Pulse")) > 0 AndAlso Val(dtRow.Item("PULSE_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("PULSE_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("Pulse")) < Val(dtRow.Item("PULSE_PANIC_MIN")) Or Val(dtRow.Item("Pulse")) > Val(dtRow.Item("PULSE_PANIC_MAX")) Then
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("Pulse")) <> 0, dtRow.Item("Pulse") & "</td>", ""))
                    Else
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("Pulse")) <> 0, dtRow.Item("Pulse") & "</td>", ""))
                    End If
                Else
                    htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("Pulse")) <> 0, dtRow.Item("Pulse") & "</td>", ""))
                End If
                ' Only the exact string "F" selects the FarenHeat column. Any other setting reads
                ' Temperature. Both branches compare against the same TEMP_PANIC_MIN and
                ' TEMP_PANIC_MAX columns. With FarenHeat 103 and limits 97 to 100, the cell is
                ' red.
                If (objHospitalSettings.DefaultUnitOfTemp = "F") Then
                    If Not IsDBNull(dtRow.Item("FarenHeat")) AndAlso Val(dtRow.Item("FarenHeat")) > 0 AndAlso Val(dtRow.Item("TEMP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("TEMP_PANIC_MAX")) > 0 Then
                        If Val(dtRow.Item("FarenHeat")) < Val(dtRow.Item("TEMP_PANIC_MIN")) Or Val(dtRow.Item("FarenHeat")) > Val(dtRow.Item("TEMP_PANIC_MAX")) Then
                            htmlTable.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("FarenHeat")) <> 0, dtRow.Item("FarenHeat") & "</td>", ""))
                        Else
                            htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("FarenHeat")) <> 0, dtRow.Item("FarenHeat") & "</td>", ""))
                        End If
                    Else
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("FarenHeat")) <> 0, dtRow.Item("FarenHeat") & "</td>", ""))
                    End If
                Else
                    ' This is the non-"F" branch. It applies the same guard and strict range test
                    ' as the Fahrenheit branch, but on the Temperature column.
                    If Not IsDBNull(dtRow.Item("Temperature")) AndAlso Val(dtRow.Item("Temperature")) > 0 AndAlso Val(dtRow.Item("TEMP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("TEMP_PANIC_MAX")) > 0 Then
                        If Val(dtRow.Item("Temperature")) < Val(dtRow.Item("TEMP_PANIC_MIN")) Or Val(dtRow.Item("Temperature")) > Val(dtRow.Item("TEMP_PANIC_MAX")) Then
                            htmlTable.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("Temperature")) <> 0, dtRow.Item("Temperature") & "</td>", ""))
                        Else
                            htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("Temperature")) <> 0, dtRow.Item("Temperature") & "</td>", ""))
                        End If

                    Else
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("Temperature")) <> 0, dtRow.Item("Temperature") & "</td>", ""))
                    End If
                End If
                ' Respiration uses RESP_PANIC_MIN and RESP_PANIC_MAX. For example, a rate of 8
                ' against a minimum of 12 is coloured red.
                If Not IsDBNull(dtRow.Item("Respiration")) AndAlso Val(dtRow.Item("Respiration")) > 0 AndAlso Val(dtRow.Item("RESP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("RESP_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("Respiration")) < Val(dtRow.Item("RESP_PANIC_MIN")) Or Val(dtRow.Item("Respiration")) > Val(dtRow.Item("RESP_PANIC_MAX")) Then
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("Respiration")) <> 0, dtRow.Item("Respiration") & "</td>", ""))
                    Else
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("Respiration")) <> 0, dtRow.Item("Respiration") & "</td>", ""))
                    End If
                Else
                    htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("Respiration")) <> 0, dtRow.Item("Respiration") & "</td>", ""))
                End If
                ' Weight is checked on every call, whatever callFrom holds. It is compared against
                ' WEIGHT_PANIC_MIN and WEIGHT_PANIC_MAX.
                If Not IsDBNull(dtRow.Item("VTN_WEIGHT")) AndAlso Val(dtRow.Item("VTN_WEIGHT")) > 0 AndAlso Val(dtRow.Item("WEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("WEIGHT_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("VTN_WEIGHT")) < Val(dtRow.Item("WEIGHT_PANIC_MIN")) Or Val(dtRow.Item("VTN_WEIGHT")) > Val(dtRow.Item("WEIGHT_PANIC_MAX")) Then
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("VTN_WEIGHT")) <> 0, dtRow.Item("VTN_WEIGHT") & "</td>", ""))
                    Else
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("VTN_WEIGHT")) <> 0, dtRow.Item("VTN_WEIGHT") & "</td>", ""))
                    End If
                Else
                    htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("VTN_WEIGHT")) <> 0, dtRow.Item("VTN_WEIGHT") & "</td>", ""))
                End If
                ' The height cell exists only when callFrom is empty. With any other callFrom, the
                ' row has one cell fewer at this position.
                If (callFrom = "") Then
                    If Not IsDBNull(dtRow.Item("VTN_HEIGHT")) AndAlso Val(dtRow.Item("VTN_HEIGHT")) > 0 AndAlso Val(dtRow.Item("HEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("HEIGHT_PANIC_MAX")) > 0 Then
                        If Val(dtRow.Item("VTN_HEIGHT")) < Val(dtRow.Item("HEIGHT_PANIC_MIN")) Or Val(dtRow.Item("VTN_HEIGHT")) > Val(dtRow.Item("HEIGHT_PANIC_MAX")) Then
                            htmlTable.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("VTN_HEIGHT")) <> 0, dtRow.Item("VTN_HEIGHT") & "</td>", ""))
                        Else
                            htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("VTN_HEIGHT")) <> 0, dtRow.Item("VTN_HEIGHT") & "</td>", ""))
                        End If
                    Else
                        htmlTable.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow.Item("VTN_HEIGHT")) <> 0, dtRow.Item("VTN_HEIGHT") & "</td>", ""))
                    End If
                End If


                ' SpO2 is checked like the other readings. Val parses the leading digits of the
                ' stored value, so a value such as "95" compares numerically against the limits.
                If Not IsDBNull(dtRow.Item("SPO2")) AndAlso Val(dtRow.Item("SPO2")) > 0 AndAlso Val(dtRow.Item("SPO2_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("SPO2_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("SPO2")) < Val(dtRow.Item("SPO2_PANIC_MIN")) Or Val(dtRow.Item("SPO2")) > Val(dtRow.Item("SPO2_PANIC_MAX")) Then
                        htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("SPO2")) <> 0, dtRow.Item("SPO2") & "</td>", ""))
                    Else
                        htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("SPO2")) <> 0, dtRow.Item("SPO2") & "</td>", ""))
                    End If
                Else
                    htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("SPO2")) <> 0, dtRow.Item("SPO2") & "</td>", ""))
                End If
                ' PCO2, CVP, ETCO2, HCO3, PH and FHS have no panic check. Each gets its own
                ' opening and closing tags. When the value is DBNull, only the content is skipped,
                ' so the cell stays present and empty.
                htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass'style='text-align:center'>")
                If Not IsDBNull(dtRow.Item("PCO2")) Then htmlTable.AppendLine(dtRow.Item("PCO2"))
                htmlTable.AppendLine("</td>")
                htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow.Item("CVP")) Then htmlTable.AppendLine(dtRow.Item("CVP"))
                htmlTable.AppendLine("</td>")
                htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow.Item("ETCO2")) Then htmlTable.AppendLine(dtRow.Item("ETCO2"))
                htmlTable.AppendLine("</td>")
                htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow.Item("HCO3")) Then htmlTable.AppendLine(dtRow.Item("HCO3"))
                htmlTable.AppendLine("</td>")
                htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow.Item("PH")) Then htmlTable.AppendLine(dtRow.Item("PH"))
                htmlTable.AppendLine("</td>")
                htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow.Item("FHS")) Then htmlTable.AppendLine(dtRow.Item("FHS"))
                htmlTable.AppendLine("</td>")

                ' Head circumference appears only when callFrom is empty. It is compared against
                ' HEADC_PANIC_MIN and HEADC_PANIC_MAX.
                If (callFrom = "") Then
                    If Not IsDBNull(dtRow.Item("VTN_HC")) AndAlso Val(dtRow.Item("VTN_HC")) > 0 AndAlso Val(dtRow.Item("HEADC_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("HEADC_PANIC_MAX")) > 0 Then
                        If Val(dtRow.Item("VTN_HC")) < Val(dtRow.Item("HEADC_PANIC_MIN")) Or Val(dtRow.Item("VTN_HC")) > Val(dtRow.Item("HEADC_PANIC_MAX")) Then
                            htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("VTN_HC")) <> 0, dtRow.Item("VTN_HC") & "</td>", ""))
                        Else
                            htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("VTN_HC")) <> 0, dtRow.Item("VTN_HC") & "</td>", ""))
                        End If
                    Else
                        htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("VTN_HC")) <> 0, dtRow.Item("VTN_HC") & "</td>", ""))
                    End If
                End If

                ' RBS appears only when callFrom is non-empty. It sits where head circumference
                ' would otherwise be, and it has no range check.
                If (callFrom <> "") Then
                    htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center;'>")
                    If Not IsDBNull(dtRow.Item("RBS")) Then htmlTable.AppendLine(dtRow.Item("RBS"))
                    htmlTable.AppendLine("</td>")
                End If

                ' APGAR and abdominal girth read their limits from the VNN_ prefixed columns, not
                ' from a VTN_ name. Both cells, like bowel wash, are emitted only when callFrom is
                ' empty.
                If (callFrom = "") Then
                    If Not IsDBNull(dtRow.Item("VTN_APGAR")) AndAlso Val(dtRow.Item("VTN_APGAR")) > 0 AndAlso Val(dtRow.Item("VNN_APGAR_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("VNN_APGAR_PANIC_MAX")) > 0 Then
                        If Val(dtRow.Item("VTN_APGAR")) < Val(dtRow.Item("VNN_APGAR_PANIC_MIN")) Or Val(dtRow.Item("VTN_APGAR")) > Val(dtRow.Item("VNN_APGAR_PANIC_MAX")) Then
                            htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("VTN_APGAR")) <> 0, dtRow.Item("VTN_APGAR") & "</td>", ""))
                        Else
                            htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("VTN_APGAR")) <> 0, dtRow.Item("VTN_APGAR") & "</td>", ""))
                        End If
                    Else
                        htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("VTN_APGAR")) <> 0, dtRow.Item("VTN_APGAR") & "</td>", ""))
                    End If
                    ' Abdominal girth is compared against VNN_ABDOMGIRTH_PANIC_MIN and
                    ' VNN_ABDOMGIRTH_PANIC_MAX. The guard and strict comparison rules are the same
                    ' as above.
                    If Not IsDBNull(dtRow.Item("VTN_ABDOMGIRTH")) AndAlso Val(dtRow.Item("VTN_ABDOMGIRTH")) > 0 AndAlso Val(dtRow.Item("VNN_ABDOMGIRTH_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("VNN_ABDOMGIRTH_PANIC_MAX")) > 0 Then
                        If Val(dtRow.Item("VTN_ABDOMGIRTH")) < Val(dtRow.Item("VNN_ABDOMGIRTH_PANIC_MIN")) Or Val(dtRow.Item("VTN_ABDOMGIRTH")) > Val(dtRow.Item("VNN_ABDOMGIRTH_PANIC_MAX")) Then
                            htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow.Item("VTN_ABDOMGIRTH")) <> 0, dtRow.Item("VTN_ABDOMGIRTH") & "</td>", ""))
                        Else
                            htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("VTN_ABDOMGIRTH")) <> 0, dtRow.Item("VTN_ABDOMGIRTH") & "</td>", ""))
                        End If
                    Else
                        htmlTable.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow.Item("VTN_ABDOMGIRTH")) <> 0, dtRow.Item("VTN_ABDOMGIRTH") & "</td>", ""))
                    End If
                    ' The bowel wash value is written as stored with no range check. The closing
                    ' tag is written even when the value is DBNull.
                    htmlTable.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                    If Not IsDBNull(dtRow.Item("BowelWash")) Then htmlTable.AppendLine(dtRow.Item("BowelWash"))
                    htmlTable.AppendLine("</td>")
                End If

                ' The result is a sequence of td fragments with no enclosing tr. Each AppendLine
                ' adds a line break between them.
                Return htmlTable.ToString
            Else
                Return ""
            End If

        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL. Because the method then returns an empty string, a failure partway through
            ' discards any cells already built for the row.
            Generallist.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

End Class
