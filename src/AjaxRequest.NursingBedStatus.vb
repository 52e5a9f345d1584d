Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Drawing
Imports System.Web.Security
Imports System.Text
Imports System.Data.OleDb

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Nurse Station"

    ''' <summary>
    ''' Builds the nurse-station bed dashboard as one HTML string and writes it to the response. The
    ''' optional arguments are first turned into SQL filter text for the bed query. The method then
    ''' loads the bed rows and the current inpatient list, and walks the beds sorted by room type.
    ''' For each bed it picks a status CSS class, opens a new group whenever the room type changes,
    ''' and attaches occupant details from the inpatient list. A summary panel follows, with
    ''' per-status counts taken from the bed table, plus a bystander count gathered during the loop.
    ''' </summary>
    Private Sub NS_GetBedStatus(ByVal OutletCode As String, Optional ByVal RcCatCode As String = "", Optional ByVal Callfrom As String = "", Optional ByVal bedStatusFilter As String = "", Optional ByVal NsCode As String = "")
        Dim objDb As New GenFunction

        Try
            Dim dtBedStatus As New DataTable
            Dim dtInpatient As New DataTable

            Dim ipBll As New InPatientBLL
            Dim strHtml As StringBuilder = New StringBuilder()
            Dim settingsBLL As New SettingsBLL

            Dim hospitalSettings = New HospitalSettingsDto


            Dim strtype As String = ""
            Dim bystanderstatus As String = ""
            Dim strCondition As String = ""
            Dim intBystander As Integer = 0

            Dim cnt As Integer
            ' Settings are loaded before the filter is built because the "S" filter needs
            ' DichargeHours.
            hospitalSettings = settingsBLL.GetHospitalSettings()

            '--- Build Condition for filtering the Beds
            If RcCatCode.Trim().Length > 0 Then
                ' Each fragment starts with AND so that GetBedStatus can append the whole string
                ' to its own WHERE clause. Embedded single quotes are doubled before the value
                ' goes into the literal.
                strCondition = strCondition + "  AND ROOMTYPE.RC_CODE='" & RcCatCode.Replace("'", "''") & "'"
            End If

            If bedStatusFilter.Trim().Length > 0 Then

                ' "O" keeps beds marked occupied that have at most one open allocation (an rmall
                ' row with no release date). "M" ignores BDC_OCCUP and keeps any bed with more
                ' than one open allocation.
                If bedStatusFilter = "O" Then
                    strCondition = strCondition + " and BED.BDC_OCCUP='" & bedStatusFilter & "' and  (select count(bd_code) from rmall where rmall.bd_code=bed.bd_code and rmall.RMD_RELESEDATE is null)<=1"
                ElseIf bedStatusFilter = "M" Then
                    strCondition = strCondition + " and  (select count(bd_code) from rmall where rmall.bd_code=bed.bd_code and rmall.RMD_RELESEDATE is null)>1"
                ElseIf bedStatusFilter = "H" Then
                    ' "H" matches on the bed's request status rather than its occupancy code,
                    ' which is the same precedence the loop gives Hold.
                    strCondition = strCondition + " and REQ_STATUS='H' "
                ElseIf bedStatusFilter = "S" Then
                    ' "S" keeps beds with an allocation occupied by 'B' whose admission status is
                    ' 'N', blank or null. The admission must also belong to the hospital code held
                    ' in the session.
                    strCondition = strCondition + " and BED.BD_CODE In (Select Rmall.Bd_Code From Rmall,Ipadmiss Where Rmall.Ip_No = Ipadmiss.Ip_No And Rmall.Rmc_Occupby = 'B' "
                    strCondition = strCondition + " And Decode(Nvl(Ipadmiss.Ipc_Status,'N'),'N','N',Trim(Ipadmiss.Ipc_Status),'','N') ='N' "
                    strCondition = strCondition & " And Ipadmiss.Ipc_Mhcode = '" & HttpContext.Current.Session("hoCode") & "' "

                    ' Nvl turns a missing discharge date into Sysdate, so admissions not yet
                    ' discharged always pass. With DichargeHours = 3 at 14:30, the cutoff becomes
                    ' today at 11:30:00 AM, written with hh and tt to match Oracle's hh:mi:ss am.
                    ' With DichargeHours = 0, the cutoff is midnight at the start of today.
                    If hospitalSettings.DichargeHours <> 0 Then
                        strCondition = strCondition + " And Nvl(Ipd_Disc,Sysdate) >= To_Date('" & (DateTime.Now.AddHours(-1 * hospitalSettings.DichargeHours).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture)) & "', 'dd/MM/yyyy hh:mi:ss am'))  "
                    Else
                        strCondition = strCondition + " And Nvl(Ipd_Disc,Sysdate) >= To_Date('" & (DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "', 'dd/MM/yyyy'))  "
                    End If


                Else
                    ' Any other filter value is compared directly with the bed's occupancy code.
                    strCondition = strCondition + " and BED.BDC_OCCUP='" & bedStatusFilter.Replace("'", "''") & "'"
                End If

            End If

            If NsCode <> "" Then
                ' Embedded quotes are doubled, so the whole argument is matched as a single
                ' literal inside the IN list.
                strCondition = strCondition + " and NURSTATION.NS_CODE in ('" & NsCode.Replace("'", "''") & "') "
            End If
            '--- Get the Bed Status
            If strCondition <> "" Then
                dtBedStatus = ipBll.GetBedStatus(OutletCode, strCondition, "Y")
            Else
                dtBedStatus = ipBll.GetBedStatus(OutletCode, "", "Y")
            End If
            Dim nsParam = New NurseStationDto
            Dim nsParambll As New NurseStationBLL
            ' The nurse-station parameters supply the DISCHARGEDPATIENTS setting passed to the
            ' inpatient query below.
            nsParam = nsParambll.GetNurseParam(OutletCode)

            '--- Get latest Inpatientlist
            If NsCode <> "" Then
                ' This one inpatient table serves three later lookups: bystander detection,
                ' occupant data attributes, and hidden patient-detail rows.
                dtInpatient = ipBll.GetInPatientList(OutletCode, NsCode, nsParam.DISCHARGEDPATIENTS, DateTime.MinValue, False, "", "", "", False, "BS")
            Else
                dtInpatient = ipBll.GetInPatientList(OutletCode, "", nsParam.DISCHARGEDPATIENTS, DateTime.MinValue, False, "", "", "", False, "BS")
            End If

            strHtml.AppendLine("<div style='height:100%;background: white !important;' id='DivDashBoard022' class='DivDashBoard022'> ")
            ' A caller passing "WE" gets the dashboard without its heading.
            If Callfrom <> "WE" Then
                strHtml.AppendLine("<h1>Bed Status</h1>")
            End If

            strHtml.AppendLine("<div class='DivDashContainer'>")
            strHtml.AppendLine("<input type='text' name='search' class='input_single dispNone' placeholder='Search'>")
            ' Sorting by RTC_DESC keeps beds of one room type adjacent. The group open/close logic
            ' further down depends on this order.
            For Each rowBedDtl In dtBedStatus.Select("", "RTC_DESC")

                Dim colourFace As String = "Black"

                ' cnt rises for every row, including rows later skipped by the "S" check. It
                ' therefore also gives each group a distinct id suffix.
                cnt = cnt + 1
                ' Fill Status of Bed
                If rowBedDtl("REQ_STATUS").ToString = "H" Then
                    bystanderstatus = "Hold"
                Else
                    ' bystanderstatus is declared outside the loop and is not reset per row. In
                    ' Case Else without a bystander match, the previous row's value carries over.
                    Select Case rowBedDtl("BDC_OCCUP")
                        Case "M"
                            bystanderstatus = "Multiple"
                        Case "O"
                            bystanderstatus = "occupied"
                            Dim bystander As Boolean = False
                            ' An occupied bed is relabelled Bystander when the inpatient list has
                            ' a 'B' occupancy row for it. intBystander counts such beds once each
                            ' for the summary.
                            Dim rowBystander() As DataRow = dtInpatient.Select("BD_CODE='" & rowBedDtl("BD_CODE") & "' And Rmc_Occupby = 'B' ")

                            If rowBystander.Count > 0 Then
                                intBystander = intBystander + 1
                                bystanderstatus = "Bystander"

                            End If

                        Case "A"
                            bystanderstatus = "Available"
                        Case "T"
                            bystanderstatus = "Discharged"
                        Case "R"
                            bystanderstatus = "Renovation"
                        Case "N"
                            bystanderstatus = "NotReady"
                        Case "F"
                            bystanderstatus = "Fumigation"
                        Case "B"
                            bystanderstatus = "Blocked"
                            ' Only Blocked switches the room-description text colour from black to
                            ' white.
                            colourFace = "White"
                        Case Else
                            Dim bystander As Boolean = False
                            Dim rowBystander() As DataRow = dtInpatient.Select("BD_CODE='" & rowBedDtl("BD_CODE") & "' And Rmc_Occupby = 'B' ")

                            If rowBystander.Count > 0 Then
                                intBystander = intBystander + 1
                                bystanderstatus = "Bystander"

                            End If
                    End Select

                End If

                ' With the "S" filter, the loop renders only beds that the inpatient list confirms
                ' as Bystander. A bed under Hold therefore never appears here.
                If bedStatusFilter = "S" Then
                    If bystanderstatus = "Bystander" Then
                    Else
                        Continue For
                    End If
                End If

                ' On a room-type change, the previous group div is closed (unless this is the
                ' first group), then a header and a new group are opened. For example, the first
                ' row produces id divTableStatus1.
                If strtype <> rowBedDtl("RTC_DESC") Then
                    If strtype <> "" Then
                        strHtml.AppendLine("</div>")
                    End If
                    strHtml.AppendLine("<div class='divRoomStatusHeader'>" & rowBedDtl("RTC_DESC") & "</div><div class='divRoomStatusGroup' id='divTableStatus" & cnt & "'>")
                End If

                strtype = rowBedDtl("RTC_DESC")

                Dim patNo As String = ""
                Dim ptName As String = ""
                Dim ipNo As String = ""
                Dim doCode As String = ""
                Dim ipdDate As String = ""
                Dim ipccurstatus As String = ""
                Dim select_string = ""

                ' Occupant data attributes are built only for single-occupancy occupied beds. They
                ' use the first undischarged inpatient row whose dmc_slno is null.
                If rowBedDtl("BDN_OCCNO") = "1" And rowBedDtl("BDC_OCCUP") = "O" Then
                    Dim rowOccupied() As DataRow = dtInpatient.Select("BD_CODE='" & rowBedDtl("BD_CODE") & "' and dmc_slno is null and DISCDATE is null")

                    If rowOccupied.Count > 0 Then

                        patNo = rowOccupied(0)("PT_NO")
                        ptName = rowOccupied(0)("PatientName")
                        ipNo = rowOccupied(0)("IP_NO")
                        doCode = rowOccupied(0)("DO_CODE")
                        ipdDate = objDb.GetDateString(rowOccupied(0)("IPD_DATE"), "dd/MM/yyyy")
                        ' Concatenating with "" turns a DBNull status into an empty string instead
                        ' of throwing.
                        ipccurstatus = rowOccupied(0)("IPC_CURSTATUS") & ""
                        ' These data- attributes sit on the bed tile for client script to read.
                        ' The name passes through HtmlText, and &#13 breaks the tooltip into two
                        ' lines.
                        select_string = "data-ptno='" & patNo & "' data-ptname='" & HtmlText(ptName) & "'  data-ipno='" & ipNo & "' data-docode='" & doCode & "' data-admitdate='" & ipdDate & "' data-ipccurstatus='" & ipccurstatus & "' title='Patient ID: " & rowOccupied(0)("PT_NO") & "&#13Patient Name: " & HtmlText(rowOccupied(0)("PatientName")) & "'"

                    End If

                End If

                Dim Rowid As String = ""

                ' For example, BDC_NO "10 A" with BDN_OCCNO 1 gives "10 A_1", which becomes
                ' "10A_1" once spaces are removed. An empty occupancy number leaves the id empty.
                If rowBedDtl("BDN_OCCNO").ToString <> "" Then
                    Rowid = (rowBedDtl("BDC_NO") + "_" + rowBedDtl("BDN_OCCNO").ToString).ToString
                End If

                Rowid = Rowid.Replace(" ", "")

                ' Beds with a room description get the tall tile showing the room label and icon,
                ' and VIP beds add an orange badge. Both branches, like the plain tile below,
                ' leave the bed div open until the patient-detail step closes it.
                If Not IsDBNull(rowBedDtl("RMC_DESC")) Then

                    If rowBedDtl("BDC_VIPBED") = "Y" Then
                        strHtml.AppendLine("<div id='" & Rowid & "' " & rowBedDtl("BDC_NO") & " " & rowBedDtl("RMC_DESC") & "    " & IIf(rowBedDtl("BDN_OCCNO") = "1" And rowBedDtl("BDC_OCCUP") = "O", select_string, "") & "  style='line-height: 14px;text-align: left;overflow:hidden' data-bedtype='" & rowBedDtl("BDC_OCCUP") & "' data-call='" & rowBedDtl("RTC_BEDRELEASEFROM") & "'data-bedcode='" & rowBedDtl("BD_CODE") & "'data-roomcode='" & rowBedDtl("RT_CODE") & "' data-statusclass='" & bystanderstatus & "' class='bedno_clm " & bystanderstatus & "' ><label style='margin-left:5px'>" & rowBedDtl("BDC_NO") & " </label><br><div style='text-align:right;width: 94px;'><span style='color: " & colourFace & ";font-size: 11px;'> " & rowBedDtl("RMC_DESC") & "  </span><img src='../img/R.png' title='Room' style='width:15px;height:15px;opacity: 1.4;margin-top: 5px;' id='imgRom'/></div> <div class='VIP' style='display:table; color: black; margin-left:-20px; border:1px solid white; margin-right:5px;line-height:33px; margin-top:-35px;height:33px;background-color:orange'>VIP </div>")
                    Else
                        strHtml.AppendLine("<div id='" & Rowid & "' " & rowBedDtl("BDC_NO") & " " & rowBedDtl("RMC_DESC") & " " & IIf(rowBedDtl("BDN_OCCNO") = "1" And rowBedDtl("BDC_OCCUP") = "O", select_string, "") & "  style='line-height: 14px;text-align: left;overflow:hidden' data-bedtype='" & rowBedDtl("BDC_OCCUP") & "' data-call='" & rowBedDtl("RTC_BEDRELEASEFROM") & "'data-bedcode='" & rowBedDtl("BD_CODE") & "'data-roomcode='" & rowBedDtl("RT_CODE") & "' data-statusclass='" & bystanderstatus & "' class='bedno_clm " & bystanderstatus & "' ><label>" & rowBedDtl("BDC_NO") & " </label><br><div style='text-align:right;width: 94px;'><span style='color: " & colourFace & ";font-size: 11px;'> " & rowBedDtl("RMC_DESC") & "  </span><img src='../img/R.png' title='Room' style='width:15px;height:15px;opacity: 1.4;margin-top: 5px;' id='imgRom'/></div> ")
                    End If
                Else

                    Dim varbedtemplate As String
                    varbedtemplate = ""

                    ' Beds without a room description get a minimal tile holding only the bed
                    ' number.
                    varbedtemplate = "<div id='" & Rowid & "' " & rowBedDtl("BDC_NO") & " " & IIf(rowBedDtl("BDN_OCCNO") = "1" And rowBedDtl("BDC_OCCUP") = "O", select_string, "") & "  data-bedtype='" & rowBedDtl("BDC_OCCUP") & "' data-call='" & rowBedDtl("RTC_BEDRELEASEFROM") & "'data-bedcode='" & rowBedDtl("BD_CODE") & "'data-roomcode='" & rowBedDtl("RT_CODE") & "' data-statusclass='" & bystanderstatus & "' class='bedno_clm " & bystanderstatus & "' > <label>" & rowBedDtl("BDC_NO") & "</label>"

                    strHtml.AppendLine(varbedtemplate)
                End If

                Dim tableHTML As DataTable = New DataTable()

                ' Unlike the occupant lookup above, this match does not exclude discharged rows.
                ' Every non-dmc inpatient row for the bed becomes a hidden PatDetails line.
                If dtInpatient.Select("BD_CODE='" & rowBedDtl("BD_CODE") & "' and dmc_slno is null ").Count > 0 Then

                    tableHTML = New DataTable()
                    tableHTML = dtInpatient.Select("BD_CODE='" & rowBedDtl("BD_CODE") & "' and dmc_slno is null ").CopyToDataTable()

                    For Each detailrows As DataRow In tableHTML.Rows

                        strHtml.AppendLine("<div class='PatDetails' style='display:none' >" & detailrows("pt_no") & "   " & HtmlText(detailrows("PatientName")) & "</div>")

                    Next
                    ' Both branches close the bed tile opened above. Without this close, the next
                    ' tile would nest inside this one.
                    strHtml.AppendLine("</div>")
                Else
                    strHtml.AppendLine("</div>")

                End If
            Next
            ' Because cnt counts every fetched row, this message appears only when the bed query
            ' returned nothing, not when "S" skipped every row.
            If cnt = 0 Then
                strHtml.AppendLine("<div>")
                strHtml.AppendLine("Bed Status Not Avaialbe !")
                strHtml.AppendLine("</div>")
            End If
            ' When beds were rendered, these three tags close the last room-type group, the
            ' container and the dashboard div, in that order.
            strHtml.AppendLine("</div>")
            strHtml.AppendLine("</div>")
            strHtml.AppendLine("</div>")

            Dim strCurrentRoomCat As String = ""
            Dim summaryCount As Integer

            strHtml.AppendLine("   <div id='DivRightSummary022' class='LGShadow'>                  ")
            strHtml.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Informations</h1>             ")
            strHtml.AppendLine("         <div id='DivSummaryCap'> <img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 238px;position: absolute;left: -3px;'/></div>     ")
            strHtml.AppendLine("      <!-- Summary Values and Notes -->                               ")

            ' The summary counts come from the filtered bed table, not from the rendered tiles.
            ' "Beds Occupied" counts both O and M, so a multiple-occupancy bed is counted here and
            ' again in the next tile.
            summaryCount = dtBedStatus.Select("[BDC_OCCUP]in ('O','M')").Count
            strHtml.AppendLine("  <div style='height:90%; overflow-y:auto;'>")
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Beds Occupied</div>          ")
            strHtml.AppendLine("     </div>")

            summaryCount = dtBedStatus.Select("[BDC_OCCUP]in ('M')").Count
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Multiple Occupancy</div>          ")
            strHtml.AppendLine("     </div>")

            ' Each remaining tile counts one occupancy code with the same DataTable filter. Hold
            ' is a request status, not an occupancy code, so it has no tile.
            summaryCount = dtBedStatus.Select("[BDC_OCCUP]in ('T')").Count
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Discharged</div>          ")
            strHtml.AppendLine("     </div>")

            summaryCount = dtBedStatus.Select("[BDC_OCCUP]in ('N')").Count
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Not Ready</div>          ")
            strHtml.AppendLine("     </div>")

            summaryCount = dtBedStatus.Select("[BDC_OCCUP]in ('F')").Count
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Fumigation</div>          ")
            strHtml.AppendLine("     </div>")

            summaryCount = dtBedStatus.Select("[BDC_OCCUP]in ('R')").Count
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Renovation</div>          ")
            strHtml.AppendLine("     </div>")

            summaryCount = dtBedStatus.Select("[BDC_OCCUP]in ('A')").Count
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Available</div>          ")
            strHtml.AppendLine("     </div>")

            summaryCount = dtBedStatus.Select("[BDC_OCCUP]in ('B')").Count
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Blocked</div>          ")
            strHtml.AppendLine("     </div>")

            ' The bystander tile uses the count accumulated in the loop, because bystander status
            ' comes from the inpatient list rather than from a column in the bed table.
            summaryCount = intBystander
            strHtml.AppendLine("     <div class='SummaryMain'>                                        ")
            strHtml.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & summaryCount & "</div>")
            strHtml.AppendLine("         <div class='SummaryNote'>Bystander</div>          ")
            strHtml.AppendLine("     </div>")

            strHtml.AppendLine("     </div>")
            strHtml.AppendLine("     </div>")


            ' All markup is written in this one call, so an exception anywhere earlier sends none
            ' of it.
            Response.Write(strHtml.ToString())
        Catch ex As Exception
            ' The exception is logged with the method name and the raw request URL, then
            ' swallowed. The caller receives an empty response rather than an error.
            objDb.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
