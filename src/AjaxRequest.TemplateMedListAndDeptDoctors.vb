Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' In GENERIC mode, distinct generic names are listed; in any other mode, medicines are listed
    ''' with stock and drug-code notes. Both lists are written as links calling InsertMedicine. The
    ''' Optional parameters are passed as strings, and their flags are turned into Booleans below.
    ''' </summary>
    Private Sub EMR_GetAllTemplateMedList(ByVal DoCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String, ByVal sMode As String, Optional ByVal GenericCode As String = "", Optional ByVal PharmacyCode As String = "", Optional ByVal ConsultType As String = "O", Optional ByVal HideNonsaleable As String = "False", Optional ByVal OraConn As String = "") 'DTS2015021807935 added OraCon
        Dim gn As New GenFunction
        Dim oMedicineBLL As New MedicineBLL
        Dim dt As New DataTable
        Dim sbMedicineList As New System.Text.StringBuilder
        Dim sDisplayName As String = ""
        Dim dtMedi As New DataTable
        Dim oSettingBLL As New SettingsBLL
        Dim oDrSettings As New DoctorSettingsDto
        Dim aryFilter() As String
        Dim dStorestock As Double = 0.0
        Dim AllergyDisp As Boolean
        Dim bHidenonsaleable As Boolean = False
        Dim i As Integer

        ' Allergy display is on only when the AllergyDisp request value is exactly "Y".
        If Request("AllergyDisp") = "Y" Then
            AllergyDisp = True
        Else
            AllergyDisp = False
        End If

        ' Only the exact string "True" hides non-saleable items; any other text, including "true",
        ' leaves them shown.
        If HideNonsaleable = "True" Then
            bHidenonsaleable = True
        Else
            bHidenonsaleable = False
        End If
        Try

            oDrSettings = oSettingBLL.GetDoctorSettings(Session("DoCode")) 'DTS2015081010920
            ' The favourite flag is inverted before any lookup, so a caller's True reaches the
            ' data layer as False.
            bFavourite = Not bFavourite
            ' The filter is upper-cased once, so the highlight words below are upper-case too.
            If (Not sFilter Is Nothing) Then sFilter = sFilter.ToUpper()


            If sMode = "GENERIC" Then
                dt = oMedicineBLL.GetGenericWithSortOrder(DoCode, bFavourite, sFilter, AllergyDisp, Request("Pt_No"))
                ' Each GenericCode value appears once here even when several rows share it. The
                ' first matching row supplies the text for that code.
                Dim arrGenericCodes() As String = (From DataRow As DataRow In dt Select Code = DataRow.Item("GenericCode").ToString Distinct).ToArray

                If arrGenericCodes.Length > 0 Then
                    sbMedicineList.AppendLine("<Ul>")


                    For i = 0 To arrGenericCodes.Length - 1

                        If (Not sFilter Is Nothing) Then aryFilter = sFilter.Split(" ")


                        Dim dtrGeneric As DataRow = dt.Select("GenericCode='" & arrGenericCodes(i) & "'").FirstOrDefault

                        ' When GenericName is DBNull, sDisplayName keeps the value from the
                        ' previous item, or "" for the first.
                        If (Not IsDBNull(dtrGeneric.Item("GenericName"))) Then
                            sDisplayName = dtrGeneric.Item("GenericName")
                        End If

                        Dim j As Integer
                        If Not sFilter Is Nothing Then
                            For j = 0 To aryFilter.Count - 1
                                If aryFilter(j).Length > 0 Then sDisplayName = gn.HighlightWord(sDisplayName, aryFilter(j))
                            Next
                        End If

                        ' Apostrophes are removed from the name so it cannot end the quoted
                        ' argument. The item-code and item-name arguments are empty in this mode,
                        ' and sMode is passed fifth.
                        sbMedicineList.AppendLine("<li><a href=""javascript:InsertMedicine('" & dtrGeneric.Item("GenericCode").ToString.Trim & "','" & dtrGeneric.Item("GenericName").ToString.Trim.Replace("'", "") & "','','','" & sMode & "');"">" & sDisplayName & "</a></li>")

                    Next

                    sbMedicineList.AppendLine("<Ul>")
                End If

            Else
                ' At most 50 rows are requested. The ShowStoreStock doctor setting decides whether
                ' store stock is fetched and displayed.
                dtMedi = oMedicineBLL.GetMedicineWithSortOrder(DoCode, bFavourite, ConsultType, GenericCode, sFilter, PharmacyCode, "", Request("AnyWhereSearch"), 50, AllergyDisp, Request("Pt_No"), oDrSettings.ShowStoreStock, bHidenonsaleable, OraConn) 'DTS2015021807935 added OraCon
                Dim arrItemCodes() As String = (From DataRow As DataRow In dtMedi Select ItemCode = DataRow.Item("ITEMCODE").ToString Distinct).ToArray

                If arrItemCodes.Length > 0 Then
                    sbMedicineList.AppendLine("<Ul>")


                    For i = 0 To arrItemCodes.Length - 1

                        If (Not sFilter Is Nothing) Then aryFilter = sFilter.Split(" ")

                        Dim dtrMedicine As DataRow = dtMedi.Select("ITEMCODE='" & arrItemCodes(i) & "'").FirstOrDefault
                        ' dStorestock is reset for each item and filled only when ShowStoreStock
                        ' is on and the value is not null. Val turns non-numeric text into 0.
                        dStorestock = 0.0
                        If oDrSettings.ShowStoreStock AndAlso Not IsDBNull(dtrMedicine.Item("storestock")) Then
                            dStorestock = Val(dtrMedicine.Item("storestock"))
                        End If

                        If (Not IsDBNull(dtrMedicine.Item("ItemName"))) Then
                            sDisplayName = dtrMedicine.Item("ItemName")
                        End If
                        Dim j As Integer
                        If Not sFilter Is Nothing Then
                            For j = 0 To aryFilter.Count - 1
                                If aryFilter(j).Length > 0 Then sDisplayName = gn.HighlightWord(sDisplayName, aryFilter(j))
                            Next
                        End If

                        ' Pharmacy stock notes appear only when a PharmacyCode is given. Positive
                        ' stock shows its count. Zero or null stock shows "(No Stock)" only if
                        ' store stock is also 0. For example, stock 0 with store stock 5 shows no
                        ' "(No Stock)" but gets "( Store Stock: 5 )" below.
                        If PharmacyCode.Trim.Length > 0 Then
                            If (Not IsDBNull(dtrMedicine.Item("stock"))) Then
                                If Val(dtrMedicine.Item("stock")) > 0 Then

                                    sDisplayName = sDisplayName & " <span style='color:gray'>( Stock: " & dtrMedicine.Item("stock") & " )</span>"
                                Else
                                    If dStorestock = 0 Then sDisplayName = sDisplayName & " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>"
                                End If
                            Else
                                If dStorestock = 0 Then sDisplayName = sDisplayName & " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>"
                            End If
                        End If

                        If oDrSettings.ShowStoreStock AndAlso dStorestock > 0 Then sDisplayName = sDisplayName & " <span style='color:gray'>( Store Stock: " & dStorestock & " )</span>"


                        ' When eRx is supplied, it is combined with And as a Boolean. The red
                        ' label is added only if that is true and the item's InDrugList is "N".
                        If (Not IsNothing(Request("eRx")) AndAlso (Request("eRx") And dtrMedicine("InDrugList").ToString = "N")) Then  'DTS2019102801283
                            sDisplayName = sDisplayName & "  <span style='color:#F00;font-size: 11px;font-weight:bold'>(No Drug Code)</span>"
                        End If

                        ' InsertMedicine gets 23 positional arguments in a fixed order. MRP goes
                        ' through Val, so non-numeric text becomes 0. DOSAGE is "" when DBNull and
                        ' otherwise its Val. Names have apostrophes stripped.
                        sbMedicineList.AppendLine("<li><a href=""javascript:InsertMedicine('" & dtrMedicine.Item("GenericCode").ToString.Trim & "','" & _
                                                  dtrMedicine.Item("GenericName").ToString.Trim.Replace("'", "") & "','" & dtrMedicine.Item("ITEMCODE").ToString.Trim & "','" & dtrMedicine.Item("ItemName").ToString.Trim.Replace("'", "") & "','" & sMode & "','" & dtrMedicine.Item("Strength") & "','" & dtrMedicine.Item("FREQUENCYCODE").ToString.Trim & "','" & dtrMedicine.Item("FREQUENCY").ToString.Trim & "','" & dtrMedicine.Item("PERIODTYPE").ToString.Trim & "','" & dtrMedicine.Item("PERIOD").ToString.Trim & "','" & Val(dtrMedicine.Item("MRP").ToString()) & "','" & IIf(IsDBNull(dtrMedicine.Item("DOSAGE")), "", Val(dtrMedicine.Item("DOSAGE").ToString())) & "','" & dtrMedicine.Item("REMARKS").ToString.Trim & "','" & dtrMedicine.Item("UOMCode").ToString.Trim & "','" & dtrMedicine.Item("UOM").ToString.Trim & "','" & dtrMedicine.Item("RouteCode").ToString.Trim & "','" & dtrMedicine.Item("Route").ToString.Trim & "','" & dtrMedicine.Item("CATAGORY").ToString.Trim & "','" & dtrMedicine.Item("FMCODE").ToString.Trim & "','" & dtrMedicine.Item("favourite").ToString.Trim & "','" & dtrMedicine.Item("RM_CODE") & "','" & dtrMedicine.Item("ISCONSUMABLE") & "','" & dtrMedicine.Item("CATGALIAS") & "');"">" & sDisplayName & "</a></li>")
                    Next

                End If
                sbMedicineList.AppendLine("<Ul>")

            End If

            Response.Write(sbMedicineList.ToString)

        Catch ex As Exception
            ' Errors end the method without logging and without writing anything. Finally still
            ' disposes dt.
            Return
        Finally
            dt.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' A SQL filter fragment is built from the typed name and the optional dpcode, dptype and
    ''' reqdate request values. It is passed to GetDeptWiseAvailDoctors, and the result is rendered
    ''' as InsertDoctor links.
    ''' </summary>
    Private Sub EMR_DeptWiseDoctorList(ByVal sWord As String)
        Dim oDoctorBLL As New DoctorBLL
        Dim dt As New DataTable
        Dim sbMedicineList As New System.Text.StringBuilder
        Dim sFilter As String = ""

        Try
            ' Apostrophes are doubled so each value stays inside its SQL string literal. The name
            ' is upper-cased for the LIKE match.
            If sWord.Length > 0 Then sFilter = " AND DOCTOR.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' "
            If Not String.IsNullOrEmpty(Request.Item("dpcode")) Then
                sFilter = sFilter & " AND department.dp_code='" & Request.Item("dpcode").Replace("'", "''") & "' "
            End If

            If Not String.IsNullOrEmpty(Request.Item("dptype")) Then
                sFilter = sFilter & " AND department.DPC_DPTYPE='" & Request.Item("dptype").Replace("'", "''") & "' "
            End If

            ' For a dd/MM/yyyy reqdate, doctors on leave that day are dropped. So are doctors
            ' whose Doc_NonCon contains that date's day abbreviation from TO_CHAR 'DY', for
            ' example a Monday date excluding a doctor whose Doc_NonCon contains "MON".
            If Not String.IsNullOrEmpty(Request.Item("reqdate")) Then
                Dim strReqdate As String = Request.Item("reqdate").Replace("'", "''")
                sFilter = sFilter & " AND DOCTOR.DO_CODE NOT IN (SELECT DO_CODE FROM DOCLEAVE WHERE DO_DATE=TO_DATE('" & strReqdate & "','dd/MM/yyyy')) "
                sFilter = sFilter & " AND DOCTOR.DO_CODE NOT IN (select Do_Code from VW_DOCTOR where  mh_code ='" & Session("HoCode") & "' and upper(Doc_NonCon) like '%'|| to_char(to_date('" & strReqdate & "','dd/MM/yyyy'), 'DY')||'%')"
            End If

            dt = oDoctorBLL.GetDeptWiseAvailDoctors(sFilter)
            If dt.Rows.Count > 0 Then sbMedicineList.AppendLine("<Ul>")
            ' With a ctrlId, InsertDoctor gets (name, ctrlId, code); without one it gets (name,
            ' code). The code's position therefore depends on which call the client receives.
            If Request.Item("ctrlId") <> "" Then
                For Each dr As DataRow In dt.Rows
                    sbMedicineList.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr.Item("DocName").ToString().Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request.Item("ctrlId"))) & "','" & dr.Item("DoCode") & "');"">" & GenFunction.HighlightWord(dr.Item("DocName").ToString(), sWord) & "</a></li>")
                Next
            Else
                For Each dr As DataRow In dt.Rows
                    sbMedicineList.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr.Item("DocName").ToString().Replace("'", "\'") & "','" & dr.Item("DoCode") & "');"">" & GenFunction.HighlightWord(dr.Item("DocName").ToString(), sWord) & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                sbMedicineList.AppendLine("</Ul>")
            Else
                ' An empty result still returns a list holding a single "No Data Found" item with
                ' no click handler.
                sbMedicineList.AppendLine("<Ul>")
                sbMedicineList.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
                sbMedicineList.AppendLine("</Ul>")
            End If
            Response.Write(sbMedicineList.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' This works like EMR_DeptWiseDoctorList but is scoped to MhCode. When CheckConsultday is "Y"
    ''' and no ctrlId is given, it also works out each unavailable doctor's next consult date.
    ''' </summary>
    Private Sub EMR_DeptWiseDoctorListRefReq(ByVal sWord As String, ByVal MhCode As String, Optional ByVal ReqType As String = "")
        Dim gn As New GenFunction
        Dim oDoctorBLL As New DoctorBLL
        Dim dt As New DataTable
        Dim sbMedicineList As New System.Text.StringBuilder
        Dim sFilter As String = ""
        Dim refReqdate As DateTime
        Dim strReqDate As String
        Try
            If sWord.Length > 0 Then sFilter = " AND DOCTOR.DOC_NAME like '%" & sWord.ToUpper.Replace("'", "''") & "%' "
            If Not String.IsNullOrEmpty(Request.Item("dpcode")) Then
                sFilter = sFilter & " AND department.dp_code='" & Request.Item("dpcode").Replace("'", "''") & "' "
            End If

            ' Leave and non-consult exclusions are added only when ReqType is not "A" and
            ' CheckConsultday is not "Y". In the CheckConsultday case, unavailable doctors stay in
            ' the list and are flagged through LeaveDay and NonConsultDay instead.
            If (Not String.IsNullOrEmpty(Request.Item("reqdate"))) And (ReqType <> "A") And (Request.Item("CheckConsultday") <> "Y") Then 'DTS2015021811328 Reference data not need in Doctor based Date 
                strReqDate = Request.Item("reqdate").Replace("'", "''")
                sFilter = sFilter & " AND DOCTOR.DO_CODE NOT IN (SELECT DO_CODE FROM DOCLEAVE WHERE DO_DATE=TO_DATE('" & strReqDate & "','dd/MM/yyyy') And Doc_Mhcode = '" & Replace(MhCode, "'", "''") & "') "
                sFilter = sFilter & " AND DOCTOR.DO_CODE NOT IN (select Do_Code from VW_DOCTOR where  mh_code ='" & Replace(MhCode, "'", "''") & "' and upper(Doc_NonCon) like '%'|| to_char(to_date('" & strReqDate & "','dd/MM/yyyy'), 'DY')||'%')"
            End If

            If (Not String.IsNullOrEmpty(Request.Item("reqdate"))) And (ReqType <> "A") Then 'DTS2015021811328 Reference data not need in Doctor based Date 
                ' refReqdate is set only here. Otherwise it stays DateTime.MinValue, which also
                ' turns off the next-date search below.
                gn.ConvertToDate(Request.Item("reqdate"), refReqdate, "dd/MM/yyyy")
            End If

            dt = oDoctorBLL.GetDeptWiseAvailDoctorsRefReq(sFilter, MhCode, refReqdate)
            If dt.Rows.Count > 0 Then sbMedicineList.AppendLine("<Ul>")
            If Request.Item("ctrlId") <> "" Then
                For Each dr As DataRow In dt.Rows
                    sbMedicineList.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr.Item("DocName").ToString().Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request.Item("ctrlId"))) & "','" & dr.Item("DoCode") & "');"">" & GenFunction.HighlightWord(dr.Item("DocName").ToString(), sWord) & "<span style='color:gray;margin-left:5px;'>[" & dr.Item("DepartmentName").ToString() & "]</span>" & "</a></li>")
                Next
            Else
                ' md counts the days probed after reqdate for the current doctor and is reset to 1
                ' for each row.
                Dim md As Integer
                For Each dr As DataRow In dt.Rows
                    md = 1
                    Dim blnnotify As Boolean = False
                    Dim nextdate As DateTime
                    If (refReqdate <> DateTime.MinValue) And (Request.Item("CheckConsultday") = "Y") Then
                        nextdate = refReqdate
                        ' For a doctor flagged on reqdate, each following day is queried for that
                        ' doctor alone. The search stops at the first day that is not flagged or
                        ' returns no rows. For example, if days one and two are flagged and day
                        ' three is free, the next date is reqdate+3. If the first seven probed
                        ' days are all flagged, md reaches 8 and the search stops after the eighth
                        ' probe.
                        If (dr("LeaveDay") = "Y" Or (dr("NonConsultDay") = "Y")) Then
                            Dim sDocFilter As String = sFilter & " AND DOCTOR.DO_CODE='" & dr("docode") & "' "
                            While True
                                blnnotify = True
                                nextdate = nextdate.AddDays(1)
                                Dim dtNext As DataTable = oDoctorBLL.GetDeptWiseAvailDoctorsRefReq(sDocFilter, MhCode, nextdate)
                                If dtNext.Rows.Count > 0 AndAlso (dtNext.Rows(0)("LeaveDay") = "Y" Or dtNext.Rows(0)("NonConsultDay") = "Y") Then
                                    blnnotify = True
                                    If md > 7 Then
                                        Exit While
                                    End If
                                    md += 1
                                    Continue While
                                End If
                                Exit While
                            End While
                        End If
                    End If
                    ' nextdate becomes InsertDoctor's third argument only when a search ran. An md
                    ' above 7 shows "Leave for Next 7 Days"; otherwise a finished search shows the
                    ' next consult date.
                    sbMedicineList.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & dr.Item("DocName").ToString().Replace("'", "\'") & "','" & dr.Item("DoCode") & "','" & IIf(blnnotify, nextdate.ToString("dd/MM/yyyy"), "") & "');"">" & GenFunction.HighlightWord(dr.Item("DocName").ToString(), sWord) & "<span style='color:gray;margin-left:5px;'>[" & dr.Item("DepartmentName").ToString() & "]</span>" & IIf(md > 7, "<span style='color:red;'>Leave for Next 7 Days</span>", IIf(blnnotify, "<span style='color:red;'>Next Consult date : " + nextdate.ToString("dd/MM/yyyy") + "</span>", "")) & "</a></li>")
                Next
            End If

            ' Unlike EMR_DeptWiseDoctorList, an empty result here writes an empty body.
            If dt.Rows.Count > 0 Then sbMedicineList.AppendLine("</Ul>")
            Response.Write(sbMedicineList.ToString)
        Catch ex As Exception
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

End Class
