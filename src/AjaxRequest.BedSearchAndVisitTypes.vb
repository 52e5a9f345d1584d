' Builds HTML fragments for client-side autocomplete popups and writes each one straight into the
' page response instead of returning it. Each routine asks a business-layer object for a
' DataTable, loops over its rows and appends markup to a StringBuilder. Values are escaped with
' HtmlText for markup and with JsArg for arguments to inline JavaScript. The bed routines emit a
' table with id TblAutocomplte whose first cell carries data-* attributes for the client to read,
' while the list routines emit ul items whose onclick passes the row's codes to a client function.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.Security
Imports Cylaza.Mediware.CAS.Domain.Masters
Imports Cylaza.Mediware.CAS.Domain.Common
Imports System.Text
Imports System.IO
Imports System.Web.Script.Serialization
Imports ajaxrequest
Imports System.Math
Imports System.Data.SqlClient


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "NS functions"
    ''' <summary>
    ''' The beds listed depend on Callfrom. For "BEDALLOC", the ipc_bed setting chooses whether
    ''' SearchRoom runs without the "A" argument (multioccup "Y") or with it (multioccup "N"). Other
    ''' callers use AllBed instead, and rtCode is not passed on that path. The patient from ptno
    ''' changes only the markers drawn in the Info cell.
    ''' </summary>
    Private Sub NS_BedTypeSearch(Optional ByVal Search_Code As String = "", Optional ByVal Callfrom As String = "", Optional ByVal ptno As String = "", Optional ByVal AllBed As String = "", Optional ByVal NsCode As String = "", Optional ByVal rtCode As String = "") ' Bed/Room Type Search for Bed Allocation
        Dim InPatientBLL As New InPatientBLL
        Dim IPADBLL As New IPAdmissionBLL
        Dim dtvip As New DataTable
        Dim parambll As New ParameterSettingsBLL
        ' Only two things are read from this result below: whether it has any rows, and PTC_PTTYPE
        ' of its first row.
        dtvip = IPADBLL.checkvip(ptno)
        Dim sb As System.Text.StringBuilder
        Dim count As Integer = 1
        Dim dtBedOfHO As DataTable = InPatientBLL.SearchRoom(Search_Code, , NsCode, , rtCode)
        Dim multioccup As String = ""
        If Callfrom = "BEDALLOC" Then
            Dim dtparam As New DataTable
            ' Session("HoCode") must hold a value here, because it is read with ToString before
            ' the parameter lookup.
            dtparam = parambll.RetrieveparamData(Session("HoCode").ToString().Trim())
            If dtparam.Rows.Count > 0 Then
                ' A null ipc_bed is turned into an empty string, so it counts as not "Y" and the
                ' "A" search is used.
                If IIf(Not IsDBNull(dtparam.Rows(0).Item("ipc_bed")), dtparam.Rows(0).Item("ipc_bed"), "") = "Y" Then
                    dtBedOfHO = InPatientBLL.SearchRoom(Search_Code, , NsCode, , rtCode)
                    multioccup = "Y"
                Else
                    dtBedOfHO = InPatientBLL.SearchRoom(Search_Code, "A", NsCode, , rtCode)
                    multioccup = "N"
                End If
            Else
                ' With no parameter row the "A" search is used, but multioccup stays empty, so the
                ' client gets data-multioccup=''.
                dtBedOfHO = InPatientBLL.SearchRoom(Search_Code, "A", NsCode, , rtCode)
            End If
        Else
            ' AllBed "Y" leaves out the "A" argument. Any other value, including the empty
            ' default, passes "A".
            If AllBed = "Y" Then
                dtBedOfHO = InPatientBLL.SearchRoom(Search_Code, , NsCode, , )
            Else
                dtBedOfHO = InPatientBLL.SearchRoom(Search_Code, "A", NsCode, , )
            End If
        End If
        sb = New System.Text.StringBuilder()
        If (dtBedOfHO.Rows.Count > 0) Then
            sb.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;' id='TblAutocomplte'>")

            sb.AppendLine("<tbody>")

            sb.AppendLine("<tr><td><b>Bed</b></td><td><b>Ward</b></td><td><b>Room Type</b></td><td><b>Info</b></td></tr>")
            For Each _dr As DataRow In dtBedOfHO.Rows
                Dim dtOccupBed As New DataTable
                Dim dtSharebedzero As String = ""

                ' Only shared beds are looked up. ShareZero becomes "Y" when GetRmallDetails
                ' returns at least one row and "N" when it returns none; for beds that are not
                ' shared it stays empty.
                If _dr("BDC_SHAREDBED") = "Y" Then
                    dtOccupBed = InPatientBLL.GetRmallDetails(_dr("BD_CODE").ToString())
                    If dtOccupBed.Rows.Count >= 1 Then
                        dtSharebedzero = "Y"
                    Else
                        dtSharebedzero = "N"
                    End If
                End If

                ' Holds the shared-bed "S" marker and the occupied-bed icon. It is filled only
                ' when the patient lookup returned rows, so otherwise it stays empty.
                Dim strsbedpat As String = ""
                '28339 UAT Changes
                If dtvip.Rows.Count <> 0 Then
                    If _dr("BDC_SHAREDBED") = "Y" Then
                        strsbedpat = "<b class='SharedBed' style='float:left;'>S</b>"
                        ' bdc_occup "O" adds the occupied icon after the "S" marker. A shared,
                        ' occupied bed therefore shows both.
                        If _dr("bdc_occup") = "O" Then
                            strsbedpat = strsbedpat & "<img src='../img/Admit.png' style='float:left;right: 48px;' title='Occupied Bed'></img>"
                        End If
                    Else
                        If _dr("bdc_occup") = "O" Then
                            strsbedpat = strsbedpat & "<img src='../img/Admit.png' style='float:left;right: 48px;' title='Occupied Bed'></img>"
                        End If
                        '210881
                    End If
                    ' Both branches put the same attributes, ICU and VIP tags and marker into the
                    ' Info cell. The VV/VI branch differs only in whitespace after the room type
                    ' and in where count is incremented.
                    If (IIf(Not IsDBNull(dtvip.Rows(0).Item("PTC_PTTYPE")), dtvip.Rows(0).Item("PTC_PTTYPE"), "") = "VV") Or (IIf(Not IsDBNull(dtvip.Rows(0).Item("PTC_PTTYPE")), dtvip.Rows(0).Item("PTC_PTTYPE"), "") = "VI") Then

                        ' The first cell's data-* attributes carry the bed, room and flag codes
                        ' for the client. count gives each row a sequential tabindex starting at
                        ' 1, so the third bed row gets tabindex 3.
                        sb.AppendLine("<tr class='trclass'tabindex='" & count & "'><td data-bedcode='" & HtmlText(_dr("BD_CODE")) & "' data-sharedbed='" & HtmlText(_dr("BDC_SHAREDBED")) & "' data-multioccup='" & multioccup & "' data-roomcategory='" & HtmlText(_dr("Room_Category")) & "' data-roomtype='" & HtmlText(_dr("Room_TypeCode")) & "' data-ShareZero='" & dtSharebedzero & "' data-ICU='" & HtmlText(_dr("ICU")) & "' data-CATGCHNGE='" & HtmlText(_dr("BDC_ALLOWCATGCHANGE")) & "' data-SHAREDROOMTYPE='" & HtmlText(_dr("RMC_SHAREDROOMTYPE")) & "'>" & HtmlText(_dr("Bed_Number")) & "</td><td>" & HtmlText(_dr("Ward")) & "</td><td>" & HtmlText(_dr("Room_Type")) & "</td>")
                        sb.AppendLine("<td style='text-align:left'>")
                        If _dr("ICU").ToString() = "Y" Then
                            '283393
                            sb.AppendLine("<div id='ICU' style='height: 12px;padding: 1px;border-radius: 5px;font-size: 10px;font-weight: bold;'>ICU</div>")
                        End If
                        If _dr("BDC_VIPBED") = "Y" Then
                            sb.AppendLine("<div id='viplegend' class='VIP'>VIP</div>")
                        End If
                        sb.AppendLine("" & strsbedpat & " </td></tr>")
                        count = count + 1
                    Else
                        sb.AppendLine("<tr class='trclass'tabindex='" & count & "'><td data-bedcode='" & HtmlText(_dr("BD_CODE")) & "' data-sharedbed='" & HtmlText(_dr("BDC_SHAREDBED")) & "' data-multioccup='" & multioccup & "' data-roomcategory='" & HtmlText(_dr("Room_Category")) & "' data-roomtype='" & HtmlText(_dr("Room_TypeCode")) & "' data-ShareZero='" & dtSharebedzero & "' data-ICU='" & HtmlText(_dr("ICU")) & "' data-CATGCHNGE='" & HtmlText(_dr("BDC_ALLOWCATGCHANGE")) & "' data-SHAREDROOMTYPE='" & HtmlText(_dr("RMC_SHAREDROOMTYPE")) & "'>" & HtmlText(_dr("Bed_Number")) & "</td><td>" & HtmlText(_dr("Ward")) & "</td><td>" & HtmlText(_dr("Room_Type")) & " </td>")
                        count = count + 1
                        sb.AppendLine("<td style='text-align:left'>")

                        If _dr("ICU").ToString() = "Y" Then
                            '283393
                            sb.AppendLine("<div id='ICU' style='height: 12px;padding: 1px;border-radius: 5px;font-size: 10px;font-weight: bold;'>ICU</div>")
                        End If
                        If _dr("BDC_VIPBED") = "Y" Then
                            sb.AppendLine("<div id='viplegend' class='VIP'>VIP</div>")
                        End If

                        sb.AppendLine("" & strsbedpat & " </td></tr>")
                    End If
                Else
                    ' In this path strsbedpat is always empty, so only a space is added to the
                    ' room type cell and the Info cell holds just the ICU and VIP tags.
                    sb.AppendLine("<tr class='trclass'tabindex='" & count & "'><td data-bedcode='" & HtmlText(_dr("BD_CODE")) & "' data-sharedbed='" & HtmlText(_dr("BDC_SHAREDBED")) & "' data-multioccup='" & multioccup & "' data-roomcategory='" & HtmlText(_dr("Room_Category")) & "' data-roomtype='" & HtmlText(_dr("Room_TypeCode")) & "' data-ShareZero='" & dtSharebedzero & "' data-ICU='" & HtmlText(_dr("ICU")) & "' data-CATGCHNGE='" & HtmlText(_dr("BDC_ALLOWCATGCHANGE")) & "' data-SHAREDROOMTYPE='" & HtmlText(_dr("RMC_SHAREDROOMTYPE")) & "'>" & HtmlText(_dr("Bed_Number")) & "</td><td>" & HtmlText(_dr("Ward")) & "</td><td>" & HtmlText(_dr("Room_Type")) & " " & strsbedpat & " </td>")
                    count = count + 1
                    sb.AppendLine("<td style='text-align:left'>")
                    If _dr("ICU").ToString() = "Y" Then
                        '283393
                        sb.AppendLine("<div id='ICU' style='height: 12px;padding: 1px;border-radius: 5px;font-size: 10px;font-weight: bold;'>ICU</div>")
                    End If
                    If _dr("BDC_VIPBED") = "Y" Then
                        sb.AppendLine("<div id='viplegend' class='VIP'>VIP</div>")
                    End If
                    sb.AppendLine("</td></tr>")
                End If

            Next
            sb.AppendLine("</tbody>")

            sb.AppendLine("</table>")
        Else

            ' An empty search still writes a one-cell table with the same id, so the client always
            ' receives a TblAutocomplte element.
            sb.AppendLine("<table  cellspacing='1' border='1px'  id='TblAutocomplte'><tbody><tr><td><b>No bed/room found on search</b></td></tr></tbody></table>")

        End If
        ' Output goes into the response rather than a return value, so the caller must not write
        ' anything else after it.
        Response.Write(sb.ToString())
    End Sub
    ''' <summary>
    ''' Lists only those of the patient's beds whose RMC_OCCUPBY is 'B'. The columns read here
    ''' differ from those in the bed search: Room_CategoryCode, RT_CODE, BED_NO and Room_TypeAlias.
    ''' </summary>
    Private Sub NS_BedReleaseByStanderBeds(ByVal IPNO As String, Optional ByVal Search_Code As String = "", Optional ByVal ptno As String = "") 'Bed Release of Admitted Beds Grid
        Dim InPatientBLL As New InPatientBLL
        Dim IPADBLL As New IPAdmissionBLL
        Dim parambll As New ParameterSettingsBLL
        Dim sb As System.Text.StringBuilder
        Dim count As Integer = 1
        sb = New System.Text.StringBuilder()
        Dim multioccup As String = ""
        Dim dtBeds As New DataTable
        dtBeds = InPatientBLL.GetBedDetailsOfPatientByIpNo(IPNO)
        If (dtBeds.Rows.Count > 0) Then
            Dim dtStanderbeds As New DataTable
            ' CopyToDataTable throws on an empty row array, hence the Length check. With no match
            ' dtStanderbeds stays an empty table and the message branch runs.
            Dim standerRows As DataRow() = dtBeds.Select("RMC_OCCUPBY='B'")
            If standerRows.Length > 0 Then
                dtStanderbeds = standerRows.CopyToDataTable()
            End If
            If (dtStanderbeds.Rows.Count > 0) Then
                sb.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;' id='TblAutocomplte'>")
                sb.AppendLine("<tbody>")
                sb.AppendLine("<tr><td><b>Bed</b></td><td><b>Ward</b></td><td><b>Room Type</b></td></tr>")
                For Each _dr As DataRow In dtStanderbeds.Rows
                    Dim dtOccupBed As String = ""
                    sb.AppendLine("<tr class='trclass'tabindex='" & count & "'><td data-bedcode='" & HtmlText(_dr("BD_CODE")) & "' data-roomcategory='" & HtmlText(_dr("Room_CategoryCode")) & "' data-roomtype='" & HtmlText(_dr("RT_CODE")) & "'>" & HtmlText(_dr("BED_NO")) & "</td><td>" & HtmlText(_dr("Ward")) & "</td><td>" & HtmlText(_dr("Room_TypeAlias")) & "</td>")
                    count = count + 1
                Next
                sb.AppendLine("</tbody>")
                sb.AppendLine("</table>")
            Else

                sb.AppendLine("<table  cellspacing='1' border='1px'  id='TblAutocomplte'><tbody><tr><td><b>No bed/room found on search</b></td></tr></tbody></table>")
            End If
        Else
            ' Reached when the IP number has no beds at all. It writes the same message as when no
            ' bed matches the 'B' filter.
            sb.AppendLine("<table  cellspacing='1' border='1px'  id='TblAutocomplte'><tbody><tr><td><b>No bed/room found on search</b></td></tr></tbody></table>")
        End If
        Response.Write(sb.ToString())
    End Sub
    ''' <summary>
    ''' Always returns Nothing. The list is written to the response, and nothing is written when no
    ''' visit type matches.
    ''' </summary>
    Private Function NS_GetVisitTypeList(Optional visitName As String = "") As String
        Dim VisitBll As New InPatientVisitBLL
        Dim dtvisit As New DataTable
        Dim sb As New StringBuilder
        Try
            Dim VisitPara As String
            If visitName.Length > 0 Then
                ' The search text is uppercased and each single quote is doubled before it is put
                ' into the LIKE fragment. For example, "child's" becomes VISITYPE.VSC_DESC like
                ' '%CHILD''S%'.
                VisitPara = "VISITYPE.VSC_DESC like '%" + visitName.ToUpper.Replace("'", "''") + "%'"
            Else
                VisitPara = ""
            End If

            ' An empty filter string is passed when no name is given.
            dtvisit = VisitBll.GetVisitTypeAsDt(VisitPara)
            ' The ul tags are written only when rows exist, so an empty result writes an empty
            ' string.
            If dtvisit.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dtvisit.Rows
                ' JsArg prepares each value as a single-quoted JavaScript argument inside the
                ' double-quoted onclick. HighlightWord gets both the description and the search
                ' text already HTML-escaped, so it matches them in the same form.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertVisitDesc('" & JsArg(dr("VSC_DESC")) & "','" & JsArg(dr("VS_CODE")) & "','" & JsArg(dr("VSC_CONSULT")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("VSC_DESC")), HtmlText(visitName), "") & "</a></li>")
            Next
            If dtvisit.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' Exceptions are logged with the method name and the raw URL, then swallowed.
            ' Response.Write is the last step in the Try, so a failure while building writes no
            ' partial list.
            Dim genfun As New GenFunction
            genfun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' With Package true, items come from a package lookup keyed by IPNO and PKCODE from the
    ''' request. Otherwise they come from a general lookup filtered by ScCode and RcCode. Either way
    ''' the result is written as a ul list.
    ''' </summary>
    Private Function NS_GetEquipProcedureList(Optional ProcedureName As String = "") As String 'Get Equipment/Procedure List
        Dim ServiceEntryBLL As New ServiceEntryBLL
        Dim dtEquiProDt As New DataTable
        Dim sb As New StringBuilder
        Try
            Dim scode As String = ""
            Dim rccode As String = ""
            Dim Package As Boolean
            ' Absent ScCode or RcCode values leave scode and rccode as empty strings.
            If Request("ScCode") <> "" Or Not IsNothing(Request("ScCode")) Then
                scode = Request("ScCode").Trim()
            End If
            If Request("RcCode") <> "" Or Not IsNothing(Request("RcCode")) Then
                rccode = Request("RcCode").Trim()
            End If
            If Request("Package") <> "" Or Not IsNothing(Request("Package")) Then
                ' The request text is converted to Boolean here. Text that cannot convert throws
                ' and ends in the Catch block, so nothing is written.
                Package = Request("Package")
            End If
            If Package = True Then 'Equip-Procedure(Alphabetical Order)
                dtEquiProDt = ServiceEntryBLL.GetMultiProListByProDescPK(Request("IPNO"), Request("PKCODE"), ProcedureName, Session("HoCode").ToString().Trim(), , "Y")
            Else 'Equip-Procedure(Alphabetical Order)
                dtEquiProDt = ServiceEntryBLL.GetEquipProListByProDesc(ProcedureName, scode, rccode, Session("HoCode").ToString().Trim())
            End If

            If dtEquiProDt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each dr As DataRow In dtEquiProDt.Rows
                    ' Rows with insured "Y" get a green background. Apart from that, both branches
                    ' emit the same item, passing insured on to the client as well.
                    If dr("insured") = "Y" Then
                        sb.AppendLine("<li style='background-color:rgb(191, 247, 200)'><a href='javascript:void(0)' onclick=""javascript:InsertProForEquipment('" & JsArg(dr("ProDesc")) & "','" & JsArg(dr("ProCode")) & "','" & JsArg(dr("PDC_HOUR")) & "','" & JsArg(dr("PDC_MINHOUR")) & "','" & JsArg(dr("insured")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("ProDesc")), HtmlText(ProcedureName), "") & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(HtmlText(dr("ProAlias")), HtmlText(ProcedureName), "") & ")</span></a></li>")
                    Else


                        sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProForEquipment('" & JsArg(dr("ProDesc")) & "','" & JsArg(dr("ProCode")) & "','" & JsArg(dr("PDC_HOUR")) & "','" & JsArg(dr("PDC_MINHOUR")) & "','" & JsArg(dr("insured")) & "');"">" & GenFunction.HighlightWord(HtmlText(dr("ProDesc")), HtmlText(ProcedureName), "") & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(HtmlText(dr("ProAlias")), HtmlText(ProcedureName), "") & ")</span></a></li>")


                    End If

                Next
                sb.AppendLine("</Ul>")
            Else
                ' Unlike the visit list, an empty result here writes a red message item inside the
                ' ul.
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No Procedures listed in Database</span></li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim genfun As New GenFunction
            genfun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex)
        End Try
        ' Always returns Nothing, whether the list was written or an exception was logged.
        Return Nothing
    End Function

#End Region

End Class
