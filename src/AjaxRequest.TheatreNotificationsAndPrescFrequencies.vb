Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports System.Web

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region " Method "

#Region " Multidosage change "

    ''' <summary>
    ''' Writes an HTML list of frequency suggestions for the typed word. Each item links to a client
    ''' script call: the script function is chosen by MultiDosage, and the number of arguments
    ''' depends on whether the request carries a controlId. If the method fails, the exception is
    ''' logged and nothing is written.
    ''' </summary>
    Private Sub EMR_PrescFrequencyList(ByVal sWord As String, Optional ByVal MultiDosage As String = "", Optional ByVal PrescRegLang As String = "N", Optional ByVal DoCode As String = "", Optional ByVal bfavourite As Boolean = False, Optional ByVal ConsultType As String = "")
        Dim objMed As New MedicineBLL
        Dim objFre As New FrequencyBLL
        Dim dtFre As New DataTable
        Dim objstr As New StringBuilder
        Dim drFre As DataRow
        Try
            ' The flag is inverted before it reaches GetFrequencies, so the default False is sent
            ' as True and an explicit True is sent as False.
            bfavourite = Not bfavourite
            dtFre = objFre.GetFrequencies(DoCode, bfavourite, sWord, ConsultType, PrescRegLang)

            ' The list wrapper is opened only when rows exist, and the close below uses the same
            ' test, so an empty result writes an empty string rather than an empty list.
            If dtFre.Rows.Count > 0 Then
                objstr.AppendLine("<Ul>")
            End If

            ' VB treats Nothing as an empty string here, so the default "" fails the first test.
            ' Only exactly "Y" selects InsertMultiDosageFrequency; any other value, including
            ' lowercase "y", falls through to InsertFrequency.
            If Not MultiDosage = Nothing AndAlso MultiDosage = "Y" Then
                ' A missing controlId comes back as Nothing, which VB compares equal to "", so it
                ' takes the shorter call that omits the control argument.
                If Request.Item("controlId") <> "" Then
                    For Each drFre In dtFre.Rows
                        ' The request values controlId and sIndex pass through ScriptUrlArgument,
                        ' while the alias and code from the row are placed inside the quotes as
                        ' they stand. The visible link text is the alias with the search word
                        ' marked by HighlightWord.
                        objstr.AppendLine("<li><a href=""javascript:InsertMultiDosageFrequency('" & drFre.Item("DSC_ALIAS") & "','" & drFre.Item("DS_CODE") & "','" & ScriptUrlArgument(Request.Item("controlId")) & "','" & ScriptUrlArgument(Request.Item("sIndex")) & "');"">" & GenFunction.HighlightWord(drFre.Item("DSC_ALIAS").ToString, sWord, "") & "</a></li>")
                    Next
                Else
                    For Each drFre In dtFre.Rows
                        objstr.AppendLine("<li><a href=""javascript:InsertMultiDosageFrequency('" & drFre.Item("DSC_ALIAS") & "','" & drFre.Item("DS_CODE") & "','" & ScriptUrlArgument(Request.Item("sIndex")) & "');"">" & GenFunction.HighlightWord(drFre.Item("DSC_ALIAS").ToString, sWord, "") & "</a></li>")
                    Next
                End If
            Else
                If Request.Item("controlId") <> "" Then
                    For Each drFre In dtFre.Rows
                        objstr.AppendLine("<li><a href=""javascript:InsertFrequency('" & drFre.Item("DSC_ALIAS") & "','" & drFre.Item("DS_CODE") & "','" & ScriptUrlArgument(Request.Item("controlId")) & "','" & ScriptUrlArgument(Request.Item("sIndex")) & "');"">" & GenFunction.HighlightWord(drFre.Item("DSC_ALIAS").ToString, sWord, "") & "</a></li>")
                    Next
                Else
                    For Each drFre In dtFre.Rows
                        objstr.AppendLine("<li><a href=""javascript:InsertFrequency('" & drFre.Item("DSC_ALIAS") & "','" & drFre.Item("DS_CODE") & "','" & ScriptUrlArgument(Request.Item("sIndex")) & "');"">" & GenFunction.HighlightWord(drFre.Item("DSC_ALIAS").ToString, sWord, "") & "</a></li>")
                    Next
                End If

            End If

            If dtFre.Rows.Count > 0 Then
                objstr.AppendLine("</Ul>")
            End If
            Response.Write(objstr.ToString)

        Catch ex As Exception
            Dim objG As GenFunction
            objG = New GenFunction
            objG.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Two encodings are applied because the value sits inside a quoted script literal within a
    ''' javascript: href. The value is first encoded for a JavaScript string, then percent-encoded
    ''' so the URL stays intact; the browser removes the percent-escapes before it runs the script.
    ''' Example: "a b" becomes "a%20b" and reaches the script as "a b".
    ''' </summary>
    Private Shared Function ScriptUrlArgument(ByVal value As String) As String
        Return Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(value))
    End Function
    ''' <summary>
    ''' Maps a one-letter gender code to its label. "O" and every unlisted value, including
    ''' lowercase letters and Nothing, return "Other".
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function
#End Region

#Region "LAB Request"
    ''' <summary>
    ''' Writes lab-result alert cards for the hospital code held in Session("HoCode"). Only the
    ''' first row of the count table is read. A DBNull count column produces no card for that alert
    ''' type, but a count of 0 still produces a card.
    ''' </summary>
    Public Sub LR_GetNotifications()
        Try
            Dim gen As New GenFunction()
            Dim dtgetNotifyAlerts As New DataTable()
            Dim objLR As LabResultBLL
            Dim _sbNotification As New System.Text.StringBuilder()
            objLR = New LabResultBLL()
            dtgetNotifyAlerts = objLR.getLabResultAlertCount(CStr(Session("HoCode")))
            If Not IsNothing(dtgetNotifyAlerts) AndAlso dtgetNotifyAlerts.Rows.Count > 0 Then
                If Not IsDBNull(dtgetNotifyAlerts.Rows(0).Item("ABNORMALCOUNT")) Then
                    _sbNotification.AppendLine(MakeNotificationCard("DivAbnormalAlerts", "Abnormal Results", 0, CInt(dtgetNotifyAlerts.Rows(0).Item("ABNORMALCOUNT")), "../LabResult/LabResultAlerts.aspx?reqType=Abnormal", False))
                End If
                If Not IsDBNull(dtgetNotifyAlerts.Rows(0).Item("PANICCOUNT")) Then
                    _sbNotification.AppendLine(MakeNotificationCard("DivPanicAlert", "Panic Results", 1, CInt(dtgetNotifyAlerts.Rows(0).Item("PANICCOUNT")), "../LabResult/LabResultAlerts.aspx?reqType=Panic", False))
                End If
            End If
            ' When the table is Nothing or has no rows, an empty string is written. Output happens
            ' only here, so an exception before this point writes nothing and is only logged.
            Response.Write(_sbNotification.ToString())
        Catch ex As Exception
            Dim objG As GenFunction
            objG = New GenFunction
            objG.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Theatre Notifications"

    ''' <summary>
    ''' Builds the theatre notification cards in a fixed order: postpone, release, recalled kits,
    ''' resource overlap, pending approval. Each query runs whatever the flags say, but a card
    ''' appears only when its flag is exactly "Y" and its table has rows. All cards are written
    ''' together at the end, so any exception leaves the response empty.
    ''' </summary>
    Private Sub TH_GetNotifications(ByVal MhCode As String, ByVal ShowPostponeRequests As String, ByVal ShowReleaseRequests As String, ByVal ShowRecalledKits As String, ByVal ShowResourceOverlapping As String, ByVal PendingApproval As String)
        Dim gen As New GenFunction()
        Dim dtNotifyPostPone As New DataTable()
        Dim _sbNotification As New System.Text.StringBuilder()
        Try
            ' For Postpone Surgery Count
            dtNotifyPostPone = New TheaterBLL().GetPendingPostPoneRequests(MhCode)
            If Not IsNothing(dtNotifyPostPone) AndAlso dtNotifyPostPone.Rows.Count > 0 AndAlso ShowPostponeRequests = "Y" Then
                ' The number on the card is the row count of the pending table, one per request.
                _sbNotification.AppendLine(MakeNotificationCard("DivPostponerequestNew", "Postpone Requests", 0, dtNotifyPostPone.Rows.Count, "../Theatre/TheatrePendingSurgeryPostponeList.aspx", True))
            End If
            ' For Release request count
            dtNotifyPostPone = New TheaterBLL().GetPendingReleaseRequest(MhCode, "", "")
            If Not IsNothing(dtNotifyPostPone) AndAlso dtNotifyPostPone.Rows.Count > 0 AndAlso ShowReleaseRequests = "Y" Then
                _sbNotification.AppendLine(MakeNotificationCard("DivpatreleaseRequest1", "Release Requests", 0, dtNotifyPostPone.Rows.Count, "../Theatre/TheatrePendingReleaseRequests.aspx", True))
            End If
            ' For Recalled Kits count
            dtNotifyPostPone = New CssdBLL().GetRecalledKitsfromCSSD("", "TH")
            If Not IsNothing(dtNotifyPostPone) AndAlso dtNotifyPostPone.Rows.Count > 0 AndAlso ShowRecalledKits = "Y" Then
                _sbNotification.AppendLine(MakeNotificationCard("DivRecallKitsNew", "Recalled Kits", 0, dtNotifyPostPone.Rows.Count, "../CSSD/RecalledKitsfromCSSD.aspx?reqFrom=TH", True))
            End If
            ' For Resources Overlapping count
            dtNotifyPostPone = New TheaterBLL().GetResourcesForTimePeriod(MhCode)
            Dim totalOverlapping As Int32 = 0
            Dim drNurseRelease() As DataRow
            Dim drDocRelease() As DataRow
            Dim dtDocRelease As DataTable
            Dim dtNurseRelease As DataTable
            Dim dtTemp As DataTable
            Dim drOtherNurseRelease() As DataRow
            Dim dtOtherNurseRelease As DataTable

            Dim drOtherDocRelease() As DataRow
            Dim dtOtherDocRelease As DataTable

            Dim drNRSchedule() As DataRow
            Dim drNRSL As DataRow
            Dim drNRSLSchedule() As DataRow
            Dim drOtherNRSLSchedule As DataRow

            Dim dr As DataRow
            ' The overlap total adds three resource kinds. SR and AN rows are matched on DO_CODE,
            ' and SN rows on NR_SLNO. For each row of a kind, the other rows of that kind with a
            ' different TB_SLNO but the same resource are collected. The distinct (resource,
            ' TB_SLNO) pairs are then counted. TBD_DATE and TBD_ENDDATE are carried along but
            ' never compared in these loops.
            If Not IsNothing(dtNotifyPostPone) AndAlso dtNotifyPostPone.Rows.Count > 0 AndAlso ShowResourceOverlapping = "Y" Then
                dtNurseRelease = New DataTable
                dtDocRelease = New DataTable
                dtOtherNurseRelease = New DataTable
                dtTemp = New DataTable
                dtOtherDocRelease = New DataTable
                dtOtherNurseRelease.Columns.Add("DO_CODE")
                dtOtherNurseRelease.Columns.Add("TB_SLNO")

                ' Example: SR rows (slot 1, D1), (slot 2, D1), (slot 3, D2). Slot 1 finds slot 2,
                ' slot 2 finds slot 1, and slot 3 finds nothing, giving pairs (D1,2) and (D1,1),
                ' so 2 is added.
                drDocRelease = New DataView(dtNotifyPostPone).ToTable(True, "TB_SLNO", "DO_CODE", "TBC_TYPE", "TBD_DATE", "TBD_ENDDATE").Select("[TBC_TYPE]='SR'")
                ' Without SR rows the table stays the empty one created above, so the loop body
                ' never runs and nothing is added.
                If drDocRelease.Count > 0 Then
                    dtNurseRelease = drDocRelease.CopyToDataTable()
                End If
                For Each dr1 As DataRow In dtNurseRelease.Rows
                    ' The search runs over the full result rather than the distinct copy, so the
                    ' same pair can be added more than once; the distinct step below removes the
                    ' repeats.
                    drOtherNurseRelease = dtNotifyPostPone.Select("[TB_SLNO] <> '" & dr1("TB_SLNO") & "' AND [TBC_TYPE]='SR'")
                    For Each otherdr As DataRow In drOtherNurseRelease
                        If otherdr("DO_CODE") = dr1("DO_CODE") Then
                            dr = dtOtherNurseRelease.NewRow()
                            dr("DO_CODE") = otherdr("DO_CODE")
                            dr("TB_SLNO") = otherdr("TB_SLNO")
                            dtOtherNurseRelease.Rows.Add(dr)
                        End If
                    Next
                Next
                ' Because repeats are removed, a slot that clashes with several others still
                ' counts once for each resource it shares.
                dtTemp = New DataView(dtOtherNurseRelease).ToTable(True, "DO_CODE", "TB_SLNO")
                If dtTemp.Rows.Count > 0 Then
                    totalOverlapping += dtTemp.Rows.Count
                End If
                ' Both tables are cleared so the AN pass starts empty. dtOtherNurseRelease keeps
                ' its two columns and is reused for every kind.
                dtTemp.Clear()
                dtOtherNurseRelease.Clear()

                drNurseRelease = New DataView(dtNotifyPostPone).ToTable(True, "TB_SLNO", "DO_CODE", "TBC_TYPE", "TBD_DATE", "TBD_ENDDATE").Select("[TBC_TYPE]='AN'")
                If drNurseRelease.Count > 0 Then
                    dtDocRelease = drNurseRelease.CopyToDataTable()
                End If
                ' The AN pass repeats the SR logic against dtDocRelease. If there are no AN rows,
                ' that table is the empty one created earlier.
                For Each dr1 As DataRow In dtDocRelease.Rows
                    drOtherDocRelease = dtNotifyPostPone.Select("[TB_SLNO] <> '" & dr1("TB_SLNO") & "' AND [TBC_TYPE]='AN'")
                    For Each otherdr As DataRow In drOtherDocRelease
                        If otherdr("DO_CODE") = dr1("DO_CODE") Then
                            dr = dtOtherNurseRelease.NewRow()
                            dr("DO_CODE") = otherdr("DO_CODE")
                            dr("TB_SLNO") = otherdr("TB_SLNO")
                            dtOtherNurseRelease.Rows.Add(dr)
                        End If
                    Next
                Next
                dtTemp = New DataView(dtOtherNurseRelease).ToTable(True, "DO_CODE", "TB_SLNO")
                If dtTemp.Rows.Count > 0 Then
                    totalOverlapping += dtTemp.Rows.Count
                End If
                dtTemp.Clear()
                dtOtherNurseRelease.Clear()

                ' Scheduled-nurse rows are keyed by NR_SLNO instead of DO_CODE. Matches are still
                ' stored in the DO_CODE column of the shared table, so the same distinct step
                ' applies.
                drNRSchedule = New DataView(dtNotifyPostPone).ToTable(True, "TB_SLNO", "NR_SLNO", "TBC_TYPE", "TBD_DATE", "TBD_ENDDATE").Select("[TBC_TYPE]='SN'")
                If drNRSchedule.Count > 0 Then
                    dtOtherDocRelease = drNRSchedule.CopyToDataTable()
                End If
                For Each drNRSL In dtOtherDocRelease.Rows
                    drNRSLSchedule = dtNotifyPostPone.Select("[TB_SLNO] <> '" & drNRSL("TB_SLNO") & "' AND [TBC_TYPE]='SN'")
                    For Each drOtherNRSLSchedule In drNRSLSchedule
                        If drOtherNRSLSchedule("NR_SLNO") = drNRSL("NR_SLNO") Then
                            dr = dtOtherNurseRelease.NewRow()
                            dr("DO_CODE") = drOtherNRSLSchedule("NR_SLNO")
                            dr("TB_SLNO") = drOtherNRSLSchedule("TB_SLNO")
                            dtOtherNurseRelease.Rows.Add(dr)
                        End If
                    Next
                Next
                dtTemp = New DataView(dtOtherNurseRelease).ToTable(True, "DO_CODE", "TB_SLNO")
                If dtTemp.Rows.Count > 0 Then
                    totalOverlapping += dtTemp.Rows.Count
                End If

                ' The resource-overlap card appears only when at least one pair was found in the
                ' three passes combined.
                If totalOverlapping > 0 Then
                    _sbNotification.AppendLine(MakeNotificationCard("DivResourceOverlapping1", "Resources Overlapping", 0, totalOverlapping, "../Theatre/TheatreOverlappingDetails.aspx", True))
                End If
            End If
            ' For Pending Surgery Approvals count
            dtNotifyPostPone = New TheaterBLL().GetPendingApprovalRequestsAsDT()
            ' The pending-approval query takes no MhCode, so its count is not filtered by the code
            ' passed in.
            If Not IsNothing(dtNotifyPostPone) AndAlso dtNotifyPostPone.Rows.Count > 0 AndAlso PendingApproval = "Y" Then
                _sbNotification.AppendLine(MakeNotificationCard("InvestigationResultView1", "Pending Approval", 0, dtNotifyPostPone.Rows.Count, "../Theatre/TheaterPendingSurgeryApprovalList.aspx", True))
            End If

            Response.Write(_sbNotification.ToString())
        Catch ex As Exception
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Writes "status|LockSession" for the client to split. Status 2 means the user does not match
    ''' the session, 1 means the module counter differs from CurCode or is empty, and 0 means it
    ''' matches. On an exception only "0" is written, with no lock value.
    ''' </summary>
    Private Sub CheckModuleSession(ByVal ModuleCode As String, ByVal CurCode As String, ByVal CurUserCode As String)
        Dim gen As New GenFunction()
        Dim CurModCode As String = ""
        Try
            ' The expected identity is Usercode followed directly by HoCode with no separator:
            ' "U1" and "H9" must arrive as "U1H9". An empty CurUserCode skips this check entirely.
            If CurUserCode <> "" And CurUserCode <> Session("Usercode") & Session("HoCode") Then
                Response.Write("2|" & Session("LockSession"))
                Exit Sub
            End If
            ' Some modules compare against two session values joined with "|". With both missing,
            ' the result is "|", which is not empty. Any module code not listed leaves CurModCode
            ' as "", so it always answers 1.
            Select Case ModuleCode
                Case "OP"
                    CurModCode = Session("OpCounter") & "|" & Session("CounterName")
                Case "BL"
                    CurModCode = Session("OutletCode") & "|" & Session("CounterCode")
                Case "PB"
                    CurModCode = Session("PHCode") & "|" & Session("PHCounter")
                Case "IP"
                    CurModCode = Session("IpCounter") & "|" & Session("CounterName")
                Case "NS"
                    CurModCode = Session("OutletCode")
                Case "PS"
                    CurModCode = Session("StoreCounter")
                Case "IT"
                    CurModCode = Session("IndentOutletCode")
                Case "CL"
                    CurModCode = Session("OpCounter")
            End Select
            ' A single-value session entry that is missing leaves CurModCode as Nothing. Nothing
            ' equals "" in VB, so this also answers 1.
            If CurCode <> CurModCode Or CurModCode = "" Then
                Response.Write("1|" & Session("LockSession"))
            Else
                Response.Write("0|" & Session("LockSession"))
            End If
        Catch ex As Exception
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("0")
        End Try
    End Sub

#Region " EMR "
    ''' <summary>
    ''' Writes an HTML list of EMR templates matching the word. Each entry calls InsertEMRTemplate
    ''' with the template's description, keyword and status, and shows the description with the word
    ''' highlighted.
    ''' </summary>
    Private Sub EMR_CompaintExamTemplate(ByVal sWord As String, ByVal Type As String, ByVal sFrom As String, ByVal docode As String)
        Dim objDT As New EMRItemBLL
        Dim objEmrTemplate As New DataTable
        Dim objstr As New StringBuilder
        Try

            ' Each comma in the type list becomes "','": "A,B" becomes "A','B". A Nothing Type
            ' throws here, and the exception is logged with nothing written.
            Type = Type.Replace(",", "','")
            objEmrTemplate = objDT.GetEmrTemplate(sWord, Type, sFrom, docode)
            ' As with the frequency list, the list wrapper is written only when rows were
            ' returned, so an empty match writes an empty string.
            If objEmrTemplate.Rows.Count > 0 Then
                objstr.AppendLine("<Ul>")
            End If

            For Each dr1 As DataRow In objEmrTemplate.Rows
                objstr.AppendLine("<li class='startpoint'><a href=""javascript:InsertEMRTemplate('" + dr1.Item("TMC_MAINDESC").ToString + "','" + dr1.Item("TMC_KEYWORD").ToString + "','" + dr1.Item("TMC_STATUS").ToString + "');"">" + GenFunction.HighlightWord(dr1.Item("TMC_MAINDESC").ToString, sWord, "") + "</a></li>")
            Next

            If objEmrTemplate.Rows.Count > 0 Then
                objstr.AppendLine("</Ul>")
            End If

            Response.Write(objstr.ToString)

        Catch ex As Exception
            Dim objGen As GenFunction
            objGen = New GenFunction
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
#End Region
End Class
