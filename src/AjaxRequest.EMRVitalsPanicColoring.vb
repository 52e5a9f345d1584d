' Builds HTML table rows showing one patient's vital signs from a single data row, and colours a
' value red when it falls outside its own panic range. The one function reads the hospital
' settings once to get the temperature unit. It then goes through a fixed sequence of readings,
' each paired with its own min and max panic columns in the same row, and appends one row per
' non-zero reading in that order. A reading is coloured only when the reading and both of its
' bounds are positive; otherwise it is shown plain. A non-empty callFrom leaves out the BSA and
' waist-circumference rows, and a Nothing row or any exception gives an empty string.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Data.SqlClient
Imports System.IO
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "EMR"
#Region "Vital Signs"

    ''' <summary>
    ''' Returns only &lt;tr&gt; elements with no enclosing table element, so the receiving markup
    ''' must supply the table. Each row has a grey label cell and a bold value cell. A reading whose
    ''' Val is zero appends an empty line instead of a row, so the output can contain bare line
    ''' breaks between rows. The row must expose every column read below; a missing column throws
    ''' and ends in the catch block.
    ''' </summary>
    Private Function EMRVitalswithPanicDataColorIndication(ByVal dtRow As DataRow, Optional ByVal callFrom As String = "") As String
        ' Used only by the catch block for logging.
        Dim gn As New GenFunction
        Try
            Dim strVitalSigns As New System.Text.StringBuilder
            Dim objHSettingDto As New HospitalSettingsDto
            Dim objSettingsBLL As New SettingsBLL

            ' Fetched on every call, before the Nothing check, and only DefaultUnitOfTemp is read
            ' from it. If this call fails, the whole method returns an empty string through the
            ' catch block.
            objHSettingDto = objSettingsBLL.GetHospitalSettings()
            ' A Nothing row gives an empty string without touching any column.
            If Not dtRow Is Nothing Then

                ' This is the gate used for every coloured reading. The value must be non-null and
                ' positive, and both bounds must be positive. A zero or non-numeric bound turns
                ' colouring off for that reading, so the value is shown plain. Val reads only the
                ' leading numeric part of the text with a "." decimal separator: "38.5 C" gives
                ' 38.5, and text that does not start with a number gives 0.
                If IsDBNull(dtRow.Item("TEMPERATURE")) = False AndAlso Val(dtRow.Item("TEMPERATURE")) > 0 _
                        AndAlso Val(dtRow.Item("TEMP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("TEMP_PANIC_MAX")) > 0 Then
                    ' Both comparisons are strict, so a value exactly on a bound stays black. For
                    ' example, with min 35 and max 38, a temperature of 38 is plain and 38.1 is
                    ' red.
                    If Val(dtRow.Item("TEMPERATURE")) < Val(dtRow.Item("TEMP_PANIC_MIN")) Or Val(dtRow.Item("TEMPERATURE")) > Val(dtRow.Item("TEMP_PANIC_MAX")) Then
                        ' The inner non-zero test always passes here because the gate already
                        ' required a positive value. The unit shows F only when the setting is
                        ' exactly "F"; any other setting shows C. The stored number is printed
                        ' as-is and is never converted between units.
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("TEMPERATURE")) <> 0, "<tr ><td style='background-color: #E7E4E4;'>Temperature</td><td  style='color:red;'> <b> " & dtRow.Item("TEMPERATURE") & "<sup> O</sup> " & IIf(objHSettingDto.DefaultUnitOfTemp = "F", "F", "C") & "</b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("TEMPERATURE")) <> 0, "<tr ><td style='background-color: #E7E4E4;'>Temperature</td><td> <b> " & dtRow.Item("TEMPERATURE") & "<sup> O</sup> " & IIf(objHSettingDto.DefaultUnitOfTemp = "F", "F", "C") & "</b></td></tr>", ""))
                    End If
                Else
                    ' Reached when the temperature is null or not positive, or when either bound
                    ' is not positive. A zero value still produces no row.
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("TEMPERATURE")) <> 0, "<tr ><td style='background-color: #E7E4E4;'>Temperature</td><td> <b> " & dtRow.Item("TEMPERATURE") & "<sup> O</sup> " & IIf(objHSettingDto.DefaultUnitOfTemp = "F", "F", "C") & "</b></td></tr>", ""))
                End If

                ' Pulse follows the same gate and strict-range rule as temperature, using its
                ' PULSE_PANIC_ bounds.
                If IsDBNull(dtRow.Item("PULSE")) = False AndAlso Val(dtRow.Item("PULSE")) > 0 _
                       AndAlso Val(dtRow.Item("PULSE_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("PULSE_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("PULSE")) < Val(dtRow.Item("PULSE_PANIC_MIN")) Or Val(dtRow.Item("PULSE")) > Val(dtRow.Item("PULSE_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("PULSE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pulse</td><td style='color:red;'>  <b> " & dtRow.Item("PULSE") & "/min </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("PULSE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pulse</td><td>  <b> " & dtRow.Item("PULSE") & "/min </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("PULSE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pulse</td><td>  <b> " & dtRow.Item("PULSE") & "/min </b></td></tr>", ""))
                End If

                ' Respiration follows the same pattern, using the RESP_PANIC_ bounds.
                If IsDBNull(dtRow.Item("RESPIRATION")) = False AndAlso Val(dtRow.Item("RESPIRATION")) > 0 _
                        AndAlso Val(dtRow.Item("RESP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("RESP_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("RESPIRATION")) < Val(dtRow.Item("RESP_PANIC_MIN")) Or Val(dtRow.Item("RESPIRATION")) > Val(dtRow.Item("RESP_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("RESPIRATION")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Respiration</td><td style='color:red;'>  <b> " & dtRow.Item("RESPIRATION") & "/min </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("RESPIRATION")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Respiration</td><td>  <b> " & dtRow.Item("RESPIRATION") & "/min </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("RESPIRATION")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Respiration</td><td>  <b> " & dtRow.Item("RESPIRATION") & "/min </b></td></tr>", ""))
                End If


                ' Blood pressure has two readings, so each one gets its own 1/0 flag using the
                ' same gate as the other readings. The flags are kept separate so that a side
                ' without bounds is never compared.
                Dim bHasSBPValidRange As Integer = IIf(IsDBNull(dtRow.Item("SBP")) = False AndAlso Val(dtRow.Item("SBP")) > 0 AndAlso Val(dtRow.Item("SBP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("SBP_PANIC_MAX")) > 0, 1, 0)
                Dim bHasDBPValidRange As Integer = IIf(IsDBNull(dtRow.Item("DBP")) = False AndAlso Val(dtRow.Item("DBP")) > 0 AndAlso Val(dtRow.Item("DBP_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("DBP_PANIC_MAX")) > 0, 1, 0)

                ' The flags are Integers, so Or here is bitwise and any non-zero result counts as
                ' True. This branch runs when at least one side has a usable range.
                If bHasSBPValidRange Or bHasDBPValidRange Then
                    ' The row is red when any comparison fails, so one reading out of range
                    ' colours both values. A reading's bounds are compared only when its own
                    ' flag is set.
                    If (bHasSBPValidRange = 1 AndAlso (Val(dtRow.Item("SBP")) < Val(dtRow.Item("SBP_PANIC_MIN")) Or Val(dtRow.Item("SBP")) > Val(dtRow.Item("SBP_PANIC_MAX")))) Or (bHasDBPValidRange = 1 AndAlso (Val(dtRow.Item("DBP")) < Val(dtRow.Item("DBP_PANIC_MIN")) Or Val(dtRow.Item("DBP")) > Val(dtRow.Item("DBP_PANIC_MAX")))) Then
                        ' Whether the row appears at all depends only on SBP. If SBP is zero, no
                        ' row is written even when DBP has a value. For example, SBP 120 within
                        ' 90–140 with DBP 110 above a max of 90 makes the whole "120 / 110 mm Hg"
                        ' red.
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("SBP")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td style='color:red;'>  <b> " & dtRow.Item("SBP") & " / " & dtRow.Item("DBP") & " mm Hg </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("SBP")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td>  <b> " & dtRow.Item("SBP") & " / " & dtRow.Item("DBP") & " mm Hg </b></td></tr>", ""))
                    End If
                Else
                    ' Reached when neither side has a usable range, so the pair is always plain.
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("SBP")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td>  <b> " & dtRow.Item("SBP") & " / " & dtRow.Item("DBP") & " mm Hg </b></td></tr>", ""))
                End If

                ' Weight uses the same gate and strict comparison, with the WEIGHT_PANIC_ bounds.
                If IsDBNull(dtRow.Item("WEIGHT")) = False AndAlso Val(dtRow.Item("WEIGHT")) > 0 _
                        AndAlso Val(dtRow.Item("WEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("WEIGHT_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("WEIGHT")) < Val(dtRow.Item("WEIGHT_PANIC_MIN")) Or Val(dtRow.Item("WEIGHT")) > Val(dtRow.Item("WEIGHT_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("WEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Weight</td><td style='color:red;'>  <b> " & dtRow.Item("WEIGHT") & " kg </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("WEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Weight</td><td>  <b> " & dtRow.Item("WEIGHT") & " kg </b></td></tr>", ""))
                    End If
                Else
                    ' The " kg" text is built from two pieces here, but the result matches the
                    ' other weight branches.
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("WEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Weight</td><td>  <b> " & dtRow.Item("WEIGHT") & " kg" & " </b></td></tr>", ""))
                End If

                ' Height uses the same pattern, with the HEIGHT_PANIC_ bounds.
                If IsDBNull(dtRow.Item("HEIGHT")) = False AndAlso Val(dtRow.Item("HEIGHT")) > 0 _
                        AndAlso Val(dtRow.Item("HEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("HEIGHT_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("HEIGHT")) < Val(dtRow.Item("HEIGHT_PANIC_MIN")) Or Val(dtRow.Item("HEIGHT")) > Val(dtRow.Item("HEIGHT_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Height</td><td style='color:red;'>  <b> " & dtRow.Item("HEIGHT") & " cm </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Height</td><td>  <b> " & dtRow.Item("HEIGHT") & " cm </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("HEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Height</td><td>  <b> " & dtRow.Item("HEIGHT") & " cm </b></td></tr>", ""))
                End If

                ' BMI has no panic range, so it is never coloured and is shown only when non-zero.
                strVitalSigns.AppendLine(If(Val(dtRow.Item("BMI")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BMI</td><td>  <b> " & dtRow.Item("BMI") & " kg/m<sup>2</sup> </b></td></tr>", ""))

                ' BSA is written only when callFrom is empty; any non-empty value leaves it out.
                If callFrom = "" Then
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("BSA")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BSA</td><td>  <b> " & dtRow.Item("BSA") & " m<sup>2</sup> </b></td></tr>", ""))
                End If

                ' HR uses the same gate and strict-range rule as pulse, but against its own
                ' HR_PANIC_ bounds.
                If IsDBNull(dtRow.Item("HR")) = False AndAlso Val(dtRow.Item("HR")) > 0 _
                        AndAlso Val(dtRow.Item("HR_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("HR_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("HR")) < Val(dtRow.Item("HR_PANIC_MIN")) Or Val(dtRow.Item("HR")) > Val(dtRow.Item("HR_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HR")) <> 0, "<tr><td style='background-color: #E7E4E4;'>HR</td><td style='color:red;'>  <b> " & dtRow.Item("HR") & "/min </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HR")) <> 0, "<tr><td style='background-color: #E7E4E4;'>HR</td><td>  <b> " & dtRow.Item("HR") & "/min </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("HR")) <> 0, "<tr><td style='background-color: #E7E4E4;'>HR</td><td>  <b> " & dtRow.Item("HR") & "/min </b></td></tr>", ""))
                End If

                ' Head circumference uses the HEADC_PANIC_ bounds.
                If IsDBNull(dtRow.Item("HEADC")) = False AndAlso Val(dtRow.Item("HEADC")) > 0 _
                       AndAlso Val(dtRow.Item("HEADC_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("HEADC_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("HEADC")) < Val(dtRow.Item("HEADC_PANIC_MIN")) Or Val(dtRow.Item("HEADC")) > Val(dtRow.Item("HEADC_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HEADC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Circum</td><td style='color:red;'>  <b> " & dtRow.Item("HEADC") & " cm </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HEADC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Circum</td><td>  <b> " & dtRow.Item("HEADC") & " cm </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("HEADC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Circum</td><td>  <b> " & dtRow.Item("HEADC") & " cm </b></td></tr>", ""))
                End If

                ' Birth weight uses the BIRTHWEIGHT_PANIC_ bounds and is labelled in kg, like
                ' weight.
                If IsDBNull(dtRow.Item("BIRTHWEIGHT")) = False AndAlso Val(dtRow.Item("BIRTHWEIGHT")) > 0 _
                        AndAlso Val(dtRow.Item("BIRTHWEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("BIRTHWEIGHT_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("BIRTHWEIGHT")) < Val(dtRow.Item("BIRTHWEIGHT_PANIC_MIN")) Or Val(dtRow.Item("BIRTHWEIGHT")) > Val(dtRow.Item("BIRTHWEIGHT_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("BIRTHWEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Birth Weight</td><td style='color:red;'>  <b> " & dtRow.Item("BIRTHWEIGHT") & " kg </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("BIRTHWEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Birth Weight</td><td>  <b> " & dtRow.Item("BIRTHWEIGHT") & " kg </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("BIRTHWEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Birth Weight</td><td>  <b> " & dtRow.Item("BIRTHWEIGHT") & " kg </b></td></tr>", ""))
                End If

                ' Waist circumference is subject to the same callFrom rule as BSA. With a
                ' non-empty callFrom it is neither checked nor written, and no empty line is added
                ' for it.
                If callFrom = "" Then
                    If IsDBNull(dtRow.Item("WAISTC")) = False AndAlso Val(dtRow.Item("WAISTC")) > 0 _
                           AndAlso Val(dtRow.Item("WAISTC_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("WAISTC_PANIC_MAX")) > 0 Then
                        If Val(dtRow.Item("WAISTC")) < Val(dtRow.Item("WAISTC_PANIC_MIN")) Or Val(dtRow.Item("WAISTC")) > Val(dtRow.Item("WAISTC_PANIC_MAX")) Then
                            strVitalSigns.AppendLine(If(Val(dtRow.Item("WAISTC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Waist Circum</td><td style='color:red;'>  <b> " & dtRow.Item("WAISTC") & " cm </b></td></tr>", ""))
                        Else
                            strVitalSigns.AppendLine(If(Val(dtRow.Item("WAISTC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Waist Circum</td><td>  <b> " & dtRow.Item("WAISTC") & " cm </b></td></tr>", ""))
                        End If
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("WAISTC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Waist Circum</td><td>  <b> " & dtRow.Item("WAISTC") & " cm </b></td></tr>", ""))
                    End If
                End If

                ' Hip circumference uses the HIPC_PANIC_ bounds.
                If IsDBNull(dtRow.Item("HIPC")) = False AndAlso Val(dtRow.Item("HIPC")) > 0 _
                       AndAlso Val(dtRow.Item("HIPC_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("HIPC_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("HIPC")) < Val(dtRow.Item("HIPC_PANIC_MIN")) Or Val(dtRow.Item("HIPC")) > Val(dtRow.Item("HIPC_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HIPC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Hip Circum</td><td style='color:red;'>  <b> " & dtRow.Item("HIPC") & " cm </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HIPC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Hip Circum</td><td>  <b> " & dtRow.Item("HIPC") & " cm </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("HIPC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Hip Circum</td><td>  <b> " & dtRow.Item("HIPC") & " cm </b></td></tr>", ""))
                End If

                ' The reading column is MIDARMC but its bounds are MIDARM_PANIC_MIN and
                ' MIDARM_PANIC_MAX, so renaming either column in the query requires changing these
                ' names to match.
                If IsDBNull(dtRow.Item("MIDARMC")) = False AndAlso Val(dtRow.Item("MIDARMC")) > 0 _
                       AndAlso Val(dtRow.Item("MIDARM_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("MIDARM_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("MIDARMC")) < Val(dtRow.Item("MIDARM_PANIC_MIN")) Or Val(dtRow.Item("MIDARMC")) > Val(dtRow.Item("MIDARM_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("MIDARMC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Mid-Arm Circum</td><td style='color:red;'>  <b> " & dtRow.Item("MIDARMC") & " cm </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("MIDARMC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Mid-Arm Circum</td><td>  <b> " & dtRow.Item("MIDARMC") & " cm </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("MIDARMC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Mid-Arm Circum</td><td>  <b> " & dtRow.Item("MIDARMC") & " cm </b></td></tr>", ""))
                End If

                ' Head-neck circumference uses the HEADNECKC_PANIC_ bounds.
                If IsDBNull(dtRow.Item("HEADNECKC")) = False AndAlso Val(dtRow.Item("HEADNECKC")) > 0 _
                       AndAlso Val(dtRow.Item("HEADNECKC_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("HEADNECKC_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("HEADNECKC")) < Val(dtRow.Item("HEADNECKC_PANIC_MIN")) Or Val(dtRow.Item("HEADNECKC")) > Val(dtRow.Item("HEADNECKC_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HEADNECKC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Neck Circum</td><td style='color:red;'>  <b> " & dtRow.Item("HEADNECKC") & " cm </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("HEADNECKC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Neck Circum</td><td>  <b> " & dtRow.Item("HEADNECKC") & " cm </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("HEADNECKC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Neck Circum</td><td>  <b> " & dtRow.Item("HEADNECKC") & " cm </b></td></tr>", ""))
                End If

                ' SpO2 uses the same strict range rule. For example, with a min of 92, a reading
                ' of 91 is red and 92 is plain.
                If IsDBNull(dtRow.Item("SPO2")) = False AndAlso Val(dtRow.Item("SPO2")) > 0 _
                      AndAlso Val(dtRow.Item("SPO2_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("SPO2_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("SPO2")) < Val(dtRow.Item("SPO2_PANIC_MIN")) Or Val(dtRow.Item("SPO2")) > Val(dtRow.Item("SPO2_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("SPO2")) <> 0, "<tr><td style='background-color: #E7E4E4;'>SpO<sub>2</sub></td><td style='color:red;'>  <b> " & dtRow.Item("SPO2") & " % </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("SPO2")) <> 0, "<tr><td style='background-color: #E7E4E4;'>SpO<sub>2</sub></td><td>  <b> " & dtRow.Item("SPO2") & " % </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("SPO2")) <> 0, "<tr><td style='background-color: #E7E4E4;'>SpO<sub>2</sub></td><td>  <b> " & dtRow.Item("SPO2") & " % </b></td></tr>", ""))
                End If

                ' CRT uses the CRT_PANIC_ bounds and is shown in seconds.
                If IsDBNull(dtRow.Item("CRT")) = False AndAlso Val(dtRow.Item("CRT")) > 0 _
                      AndAlso Val(dtRow.Item("CRT_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("CRT_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("CRT")) < Val(dtRow.Item("CRT_PANIC_MIN")) Or Val(dtRow.Item("CRT")) > Val(dtRow.Item("CRT_PANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("CRT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>CRT</td><td style='color:red;'>  <b>" & dtRow.Item("CRT") & " sec </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("CRT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>CRT</td><td>  <b>" & dtRow.Item("CRT") & " sec </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("CRT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>CRT</td><td>  <b>" & dtRow.Item("CRT") & " sec </b></td></tr>", ""))
                End If

                ' The reading column is BGLEVEL, but its bounds come from the BLOODGLUCOSE_PANIC_
                ' columns.
                If IsDBNull(dtRow.Item("BGLEVEL")) = False AndAlso Val(dtRow.Item("BGLEVEL")) > 0 AndAlso Val(dtRow.Item("BLOODGLUCOSE_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("BLOODGLUCOSE_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("BGLEVEL")) < Val(dtRow.Item("BLOODGLUCOSE_PANIC_MIN")) Or Val(dtRow.Item("BGLEVEL")) > Val(dtRow.Item("BLOODGLUCOSE_PANIC_MAX")) Then

                        strVitalSigns.AppendLine(If(Val(dtRow.Item("BGLEVEL")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BG Level</td><td style='color:red;'>  <b>" & dtRow.Item("BGLEVEL") & " mg/dl </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("BGLEVEL")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BG Level</td><td>  <b>" & dtRow.Item("BGLEVEL") & " mg/dl </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("BGLEVEL")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BG Level</td><td>  <b>" & dtRow.Item("BGLEVEL") & " mg/dl </b></td></tr>", ""))
                End If

                If IsDBNull(dtRow.Item("PAINSCORE")) = False AndAlso Val(dtRow.Item("PAINSCORE")) > 0 _
                     AndAlso Val(dtRow.Item("PAINSCORE_PANIC_MIN")) > 0 AndAlso Val(dtRow.Item("PAINSCORE_PANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("PAINSCORE")) < Val(dtRow.Item("PAINSCORE_PANIC_MIN")) Or Val(dtRow.Item("PAINSCORE")) > Val(dtRow.Item("PAINSCORE_PANIC_MAX")) Then
                        ' The pain score is rounded to a whole number for display, but the range
                        ' test uses the unrounded Val. For example, 8.4 against a max of 8 shows
                        ' "8" in red.
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("PAINSCORE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pain Score</td><td style='color:red;'>  <b>" & Format(dtRow.Item("PAINSCORE"), "0") & " </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("PAINSCORE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pain Score</td><td>  <b>" & Format(dtRow.Item("PAINSCORE"), "0") & " </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("PAINSCORE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pain Score</td><td>  <b>" & Format(dtRow.Item("PAINSCORE"), "0") & " </b></td></tr>", ""))
                End If

                ' The EWS bounds come from the VNN_EWSPANIC_ columns rather than EWS-prefixed
                ' ones.
                If IsDBNull(dtRow.Item("EWS")) = False AndAlso Val(dtRow.Item("EWS")) > 0 _
                   AndAlso Val(dtRow.Item("VNN_EWSPANIC_MIN")) > 0 AndAlso Val(dtRow.Item("VNN_EWSPANIC_MAX")) > 0 Then
                    If Val(dtRow.Item("EWS")) < Val(dtRow.Item("VNN_EWSPANIC_MIN")) Or Val(dtRow.Item("EWS")) > Val(dtRow.Item("VNN_EWSPANIC_MAX")) Then
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("EWS")) <> 0, "<tr><td style='background-color: #E7E4E4;'>EWS<sub></sub></td><td style='color:red;'>  <b> " & dtRow.Item("EWS") & " </b></td></tr>", ""))
                    Else
                        strVitalSigns.AppendLine(If(Val(dtRow.Item("EWS")) <> 0, "<tr><td style='background-color: #E7E4E4;'>EWS<sub></sub></td><td>  <b> " & dtRow.Item("EWS") & " </b></td></tr>", ""))
                    End If
                Else
                    strVitalSigns.AppendLine(If(Val(dtRow.Item("EWS")) <> 0, "<tr><td style='background-color: #E7E4E4;'>EWS<sub></sub></td><td>  <b> " & dtRow.Item("EWS") & " </b></td></tr>", ""))
                End If

                ' Rows come out in the fixed order of the checks above, not in the order of the
                ' columns in the row.
                Return strVitalSigns.ToString()
            Else
                Return ""
            End If
        Catch ex As Exception
            ' The log entry holds the method name, the exception message and the raw request URL.
            ' This relies on HttpContext.Current being set, which holds while serving a page
            ' request.
            gn.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Any failure discards the rows already built. Callers cannot tell an error apart from
            ' a Nothing row, because both return an empty string.
            Return ""
        End Try
    End Function

#End Region
#End Region
End Class
