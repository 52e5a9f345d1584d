Imports System
Imports System.Web
Imports System.Web.Services
Imports SautinSoft
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.UI
Imports System.IO
Imports System.Net.NetworkInformation
Imports SautinSoft.RtfToHtml
Imports ASP
Imports Cylaza.Mediware.Security
Imports System.Data
Imports System.Web.UI.WebControls

Partial Class AjaxRequest
    Inherits System.Web.UI.Page


#Region "IP Relieve Request"
    ''' <summary>
    ''' Writes the pending relieve requests for one outlet as an HTML table straight to the
    ''' response, one row per record from GetRelieveRequestList, in the order the table holds them.
    ''' Each row carries its identifiers both as data- attributes and as hidden cells, so page
    ''' script can read them without showing them.
    ''' </summary>
    Private Sub NS_RelieveRequestList(ByVal OutletCode As String, Optional ByVal SearchText As String = "")
        Dim objGenFunction As New GenFunction
        Try
            Dim dtReliveRequestList As New DataTable
            Dim ipBLL As New CylaZa.Mediware.CAS.Domain.InPatientBLL

            Dim sb As New Text.StringBuilder

            Dim objSettingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
            Dim hospitalSettingsDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto

            ' Both branches call the same lookup, and an empty search text is passed on as an
            ' empty string. A SearchText of Nothing would throw on Length; the Catch logs it and
            ' no table is written.
            If SearchText.Length > 0 Then
                dtReliveRequestList = ipBLL.GetRelieveRequestList(OutletCode, SearchText)
            Else
                dtReliveRequestList = ipBLL.GetRelieveRequestList(OutletCode, "")
            End If

            hospitalSettingsDto = objSettingsBLL.GetHospitalSettings()

            ' The header declares 13 columns, and each row below emits 13 cells in the same order,
            ' three of them hidden. Adding or moving a column means changing the header and the
            ' row together.
            sb.AppendLine(" <div id='DivDashBoard022' class='LGShadow' style='height:100%;width:100%;box-sizing:border-box'>")
            sb.AppendLine("<table width='100%' border='0' style='padding:0px;margin-top:5px' cellspacing='0' cellpadding='0' class='CommonTable dataTable' id='tblReliveRequest'>  ")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr> ")
            sb.AppendLine("        <th align='left'>Sl#</th>  ")
            ' These two hidden header cells sit over each row's IPC_SLNO and IP_NO cells. The last
            ' hidden header sits over the remarks cell.
            sb.AppendLine("        <th style='width:1px;display:none'></th>        ")
            sb.AppendLine("        <th style='width:1px;display:none'></th>        ")
            sb.AppendLine("        <th align='left'style='width:13%' >Relieve Request Date </th>")
            sb.AppendLine("        <th align='left'style='width:10%'>Bill Date</th>")
            sb.AppendLine("        <th align='left'style='width:10%'>Admit Date</th>  ")
            sb.AppendLine("        <th align='left'style='width:10%'>Patient ID</th>  ")
            sb.AppendLine("        <th align='left'>Patient Name</th>  ")
            sb.AppendLine("        <th align='left'style='width:10%'>Age/Gender</th>     ")
            sb.AppendLine("        <th align='left'style='width:6%'>Room</th>        ")
            sb.AppendLine("        <th align='left'style='width:6%'>Bed</th>        ")
            sb.AppendLine("        <th align='left'>Doctor</th> ")
            sb.AppendLine("        <th style='width:1px;display:none'></th>        ")
            sb.AppendLine("      </tr>                ")
            sb.AppendLine("     </thead>              ")
            sb.AppendLine("     <tbody>")

            Dim strItemCode As String = ""
            Dim strItemName As String = ""
            Dim intIndex As Integer
            Dim strHospitalName As String = ""

            ' Select with no filter returns every row, so an empty result writes only the header
            ' and an empty body.
            For Each dr As DataRow In dtReliveRequestList.Select
                ' intIndex starts at zero and is raised before use, so the first row is numbered 1
                ' and the numbering follows the result order.
                intIndex += 1
                Dim strOtherInfo As String
                strOtherInfo = ""
                ' The patient and inpatient numbers are always written, while admit date, BD_CODE
                ' and RT_CODE are added only when not null. These match the Ip_no, Pt_no, BD_CODE
                ' and RT_CODE values that NS_RelieveRequestClose reads from the request.
                strOtherInfo += "data-ipno='" & dr("IP_NO") & "' "
                strOtherInfo += "data-ptno='" & dr("PT_NO") & "' "

                If IsDBNull(dr("IPD_DATE")) = False Then
                    ' The data- attribute uses the same dd/MM/yyyy HH:mm:ss format as the visible
                    ' cells, a 24-hour clock, so afternoon hours appear as 13 through 23.
                    strOtherInfo += "data-admitdate='" & objGenFunction.GetDateString(CDate(dr("IPD_DATE")), "dd/MM/yyyy HH:mm:ss") & "' "
                End If

                If IsDBNull(dr("BD_CODE")) = False Then
                    strOtherInfo += "data-bdcode='" & dr("BD_CODE") & "' "
                End If

                If IsDBNull(dr("RT_CODE")) = False Then
                    strOtherInfo += "data-rtcode='" & dr("RT_CODE") & "' "
                End If

                ' strOtherInfo is rebuilt from empty for each row, so attributes never carry over
                ' from one row to the next.
                sb.AppendLine("<tr class='RwData' style='cursor:default' " & strOtherInfo & " >")
                sb.AppendLine("<td class='tblRwIndx'>" & intIndex & "</td>")
                sb.AppendLine("<td  style='display:none'>" & dr("IPC_SLNO") & "</td>")
                sb.AppendLine("<td style='display:none'>" & dr("IP_NO") & "</td>")
                sb.AppendLine("<td>" & objGenFunction.GetDateString(dr("IRD_DATE"), "dd/MM/yyyy HH:mm:ss") & "</td>")

                ' A null bill date still emits an empty cell, so the cells after it stay under
                ' their headers.
                If IsDBNull(dr("DMD_DATE")) = False Then
                    sb.AppendLine("<td>" & objGenFunction.GetDateString(CDate(dr("DMD_DATE")), "dd/MM/yyyy HH:mm:ss") & "</td>")
                Else
                    sb.AppendLine("<td></td>")
                End If

                sb.AppendLine("<td>" & objGenFunction.GetDateString(dr("IPD_DATE"), "dd/MM/yyyy HH:mm:ss") & "</td>")
                sb.AppendLine("<td>" & dr("PT_NO") & "</td>")
                sb.AppendLine("<td style='vertical-align:middle;' class='PInfoTd' valign='middle'>")
                ' Patient name, doctor name and remarks go through HtmlText; codes, numbers and
                ' room and bed values are appended as the row holds them.
                sb.AppendLine("<span class='spnPatientName'>" & HtmlText(dr("PatientName")) & "</span></td>")

                ' Age is built from year, month and day parts, each added only when it is not null
                ' and above zero. For 0 years, 3 months and 12 days the cell reads 3M 12D with the
                ' numbers in orange-red. With all three zero or null, the age is empty and the
                ' cell shows only the slash and the gender.
                Dim strAge As String
                strAge = ""

                ' The year part assigns rather than appends; being first, it replaces only the
                ' empty starting string.
                If Not IsDBNull(dr("PTN_YEARAGE")) Then
                    If dr("PTN_YEARAGE") > 0 Then
                        strAge = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                    End If
                End If

                If Not IsDBNull(dr("PTN_MONTHAGE")) Then
                    If dr("PTN_MONTHAGE") > 0 Then
                        strAge += "<span style='color:orangered;'>" & dr("PTN_MONTHAGE") & "</span>" & "M "
                    End If
                End If

                If Not IsDBNull(dr("PTN_DAYAGE")) Then
                    If dr("PTN_DAYAGE") > 0 Then
                        strAge += "<span style='color:orangered;'>" & dr("PTN_DAYAGE") & "</span>" & "D"
                    End If
                End If

                sb.AppendLine("<td>" & strAge & " / " & GetGender(dr("PTC_SEX")) & "</td>")

                ' A null room description gives an empty cell rather than dropping the cell.
                If IsDBNull(dr("RMC_DESC")) = False Then
                    sb.AppendLine("<td>" & dr("RMC_DESC") & "</td>")
                Else
                    sb.AppendLine("<td></td>")
                End If

                sb.AppendLine("<td>" & dr("BedNo") & "</td>")
                ' The "Dr." prefix is written for every row, whatever DOC_NAME holds.
                sb.AppendLine("<td>" & "Dr." + HtmlText(dr("DOC_NAME")) & "</td>")
                sb.AppendLine("<td style='display:none'>" & HtmlText(dr("IRC_REMARKS")) & "</td>")
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine("    </div>")
            ' The whole table is built before this one write, so an exception while building rows
            ' sends none of it.
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' The log entry combines the method name, the exception message and the raw request
            ' URL. The method then returns normally with nothing written.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes closed relieve requests for one outlet, from GetRelieveRequestCloseList, using the
    ''' same column headers, element ids, row classes and data- attribute names as
    ''' NS_RelieveRequestList. Code that reads one table's cells and attributes therefore finds the
    ''' same names in the other.
    ''' </summary>
    Private Sub NS_RelieveRequestCompletedList(ByVal OutletCode As String, Optional ByVal SearchText As String = "")
        Dim objGenFunction As New GenFunction
        Try
            Dim dtReliveRequestList As New DataTable
            Dim ipBLL As New CylaZa.Mediware.CAS.Domain.InPatientBLL

            Dim sb As New Text.StringBuilder

            Dim objSettingsBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
            Dim hospitalSettingsDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto

            If SearchText.Length > 0 Then
                dtReliveRequestList = ipBLL.GetRelieveRequestCloseList(OutletCode, SearchText)
            Else
                dtReliveRequestList = ipBLL.GetRelieveRequestCloseList(OutletCode, "")
            End If

            hospitalSettingsDto = objSettingsBLL.GetHospitalSettings()

            sb.AppendLine(" <div id='DivDashBoard022' class='LGShadow' style='height:100%;width:100%;box-sizing:border-box'>")
            ' Unlike the pending list, this table carries only the CommonTable class, not
            ' dataTable.
            sb.AppendLine("<table  border='0' cellspacing='0' style='padding:0px;margin-top:5px;width:100%' cellpadding='0' class='CommonTable' id='tblReliveRequest'>  ")
            sb.AppendLine("    <thead>")
            sb.AppendLine("      <tr> ")
            sb.AppendLine("        <th align='left'>Sl#</th>  ")
            sb.AppendLine("        <th align='left' style='display:none'></th>  ")
            sb.AppendLine("        <th align='left' style='display:none'></th>  ")
            sb.AppendLine("        <th align='left'style='width:13%' >Relieve Request Date </th>")
            sb.AppendLine("        <th align='left'style='width:10%'>Bill Date</th>")
            sb.AppendLine("        <th align='left'style='width:10%'>Admit Date</th>  ")
            sb.AppendLine("        <th align='left'style='width:10%'>Patient ID</th>  ")
            sb.AppendLine("        <th align='left'>Patient Name</th>  ")
            sb.AppendLine("        <th align='left'style='width:10%'>Age/Gender</th>     ")
            sb.AppendLine("        <th align='left'style='width:6%'>Room</th>        ")
            sb.AppendLine("        <th align='left'style='width:6%'>Bed</th>        ")
            sb.AppendLine("        <th align='left'>Doctor</th> ")
            sb.AppendLine("        <th align='left' style='display:none'></th>  ")
            sb.AppendLine("      </tr>                ")
            sb.AppendLine("     </thead>              ")
            sb.AppendLine("     <tbody>")

            Dim strItemCode As String = ""
            Dim strItemName As String = ""
            Dim intIndex As Integer
            Dim strHospitalName As String = ""

            ' Row numbering and data- attributes are built the same way as in the pending list.
            For Each dr As DataRow In dtReliveRequestList.Select
                intIndex += 1
                Dim strOtherInfo As String
                strOtherInfo = ""
                strOtherInfo += "data-ipno='" & dr("IP_NO") & "' "
                strOtherInfo += "data-ptno='" & dr("PT_NO") & "' "

                If IsDBNull(dr("IPD_DATE")) = False Then
                    strOtherInfo += "data-admitdate='" & objGenFunction.GetDateString(CDate(dr("IPD_DATE")), "dd/MM/yyyy HH:mm:ss") & "' "
                End If

                If IsDBNull(dr("BD_CODE")) = False Then
                    strOtherInfo += "data-bdcode='" & dr("BD_CODE") & "' "
                End If

                If IsDBNull(dr("RT_CODE")) = False Then
                    strOtherInfo += "data-rtcode='" & dr("RT_CODE") & "' "
                End If

                sb.AppendLine("<tr class='RwData' style='cursor:default' " & strOtherInfo & " >")
                sb.AppendLine("<td class='tblRwIndx'>" & intIndex & "</td>")
                sb.AppendLine("<td  style='display:none'>" & dr("IPC_SLNO") & "</td>")
                sb.AppendLine("<td style='display:none'>" & dr("IP_NO") & "</td>")
                ' Here each of the three date cells is written only when its value is not null,
                ' with no empty cell in its place.
                If IsDBNull(dr("IRD_DATE")) = False Then
                    sb.AppendLine("<td>" & objGenFunction.GetDateString(CDate(dr("IRD_DATE")), "dd/MM/yyyy HH:mm:ss") & "</td>")
                End If

                If IsDBNull(dr("DMD_DATE")) = False Then
                    sb.AppendLine("<td>" & objGenFunction.GetDateString(CDate(dr("DMD_DATE")), "dd/MM/yyyy HH:mm:ss") & "</td>")
                End If

                If IsDBNull(dr("IPD_DATE")) = False Then
                    sb.AppendLine("<td>" & objGenFunction.GetDateString(CDate(dr("IPD_DATE")), "dd/MM/yyyy HH:mm:ss") & "</td>")
                End If
                sb.AppendLine("<td>" & dr("PT_NO") & "</td>")
                sb.AppendLine("<td style='vertical-align:middle;' class='PInfoTd' valign='middle'>")
                sb.AppendLine("<span class='spnPatientName'>" & HtmlText(dr("PatientName")) & "</span></td>")

                Dim strAge As String
                strAge = ""

                ' Age text follows the same rules as in the pending list. For example, 2 years
                ' with zero months and days gives 2Y.
                If Not IsDBNull(dr("PTN_YEARAGE")) Then
                    If dr("PTN_YEARAGE") > 0 Then
                        strAge = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                    End If
                End If

                If Not IsDBNull(dr("PTN_MONTHAGE")) Then
                    If dr("PTN_MONTHAGE") > 0 Then
                        strAge += "<span style='color:orangered;'>" & dr("PTN_MONTHAGE") & "</span>" & "M "
                    End If
                End If

                If Not IsDBNull(dr("PTN_DAYAGE")) Then
                    If dr("PTN_DAYAGE") > 0 Then
                        strAge += "<span style='color:orangered;'>" & dr("PTN_DAYAGE") & "</span>" & "D"
                    End If
                End If

                sb.AppendLine("<td>" & strAge & " / " & GetGender(dr("PTC_SEX")) & "</td>")

                If IsDBNull(dr("RMC_DESC")) = False Then
                    sb.AppendLine("<td>" & dr("RMC_DESC") & "</td>")
                Else
                    sb.AppendLine("<td></td>")
                End If

                sb.AppendLine("<td>" & dr("BedNo") & "</td>")
                sb.AppendLine("<td>" & "Dr." + HtmlText(dr("DOC_NAME")) & "</td>")
                sb.AppendLine("<td style='display:none'>" & HtmlText(dr("IRC_REMARKS")) & "</td>")
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine("    </div>")
            ' As in the pending list, the table goes out in a single write after every row is
            ' built.
            Response.Write(sb.ToString())
        Catch ex As Exception
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Set Outlet"
    ''' <summary>
    ''' Makes OutCode the session's current outlet and loads the values tied to it into session: the
    ''' outlet name, plus LabCounterCode, PHCode and PHCounter from the nurse parameters. Returns
    ''' OutCode unchanged.
    ''' </summary>
    Private Function NS_SetOutLet(ByVal OutCode As String) As String
        ' Session.Add replaces any existing value under the same key. Both keys must be set first,
        ' because the outlet lookup below reads IndentOutletCode and GetNurseParam reads
        ' OutletCode back from session.
        Session.Add("OutletCode", OutCode)
        Session.Add("IndentOutletCode", OutCode)
        Dim objDt As New DataTable
        objDt = New Cylaza.Mediware.CAS.Domain.DialysisBLL().GetOutlets(Trim(Session("IndentOutletCode")), "")
        ' When no outlet row is found, IndentOutletName is left as it was, so it may still hold a
        ' previously chosen outlet's name. If several rows match, only the first is used.
        If objDt.Rows.Count > 0 Then
            Session("IndentOutletName") = Trim(objDt.Rows(0)("OUC_DESC"))
        End If
        Dim GenNSStnDto As New Cylaza.Mediware.CAS.Core.NurseStationDto
        Dim NSStnBLL As Cylaza.Mediware.CAS.Domain.NurseStationBLL

        NSStnBLL = New Cylaza.Mediware.CAS.Domain.NurseStationBLL

        GenNSStnDto = NSStnBLL.GetNurseParam(Session("OutletCode"))

        ' Each of these three values is stored only when non-empty; otherwise the earlier session
        ' value is kept rather than cleared. In Visual Basic a Nothing string compares equal to an
        ' empty one, so Nothing is treated the same way.
        If GenNSStnDto.CNLABCODE <> "" Then
            Session.Add("LabCounterCode", GenNSStnDto.CNLABCODE)
        End If


        If GenNSStnDto.OU_PHCODE <> "" Then
            Session("PHCode") = GenNSStnDto.OU_PHCODE
        End If

        If GenNSStnDto.CN_PHCODE <> "" Then
            Session("PHCounter") = GenNSStnDto.CN_PHCODE
        End If
        Return OutCode
    End Function

    ''' <summary>
    ''' Stores NSCode in session and returns it. Called with no argument, it stores an empty string,
    ''' replacing any earlier NSCode.
    ''' </summary>
    Private Function NS_SetNSCodeSession(Optional ByVal NSCode As String = "") As String
        Session.Add("NSCode", NSCode)
        Return NSCode
    End Function
#End Region

End Class
