' These page members build HTML list fragments of medicines, generics and referral hospitals for
' suggestion boxes, and write them straight to the response. Each one fetches a DataTable from a
' business-layer object and turns each row into an li link whose click calls a client-side
' function (InsertMedicine, InsertWord or InsertRefHospitals) with the row's codes and names. The
' rows are wrapped in a Ul. Display text is HTML-encoded before the search word is highlighted,
' while every script argument goes through ToScriptArgument so it can sit inside a single-quoted
' JavaScript string within an attribute. Several inputs, such as AllergyDisp, Pt_No, ShowRate, eRx
' and callfrom, are read from the current Request rather than passed in.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Text
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR(M)"

    ''' <summary>
    ''' Lists generics when sMode is "GENERIC"; in any other mode it lists brand items. Doctor
    ''' settings decide whether department-wise loading, store stock and stock-status wording apply,
    ''' and hospital settings supply the pharmacy-wise flag and the decimal places for rates. Brand
    ''' rows are then decorated with scheme icons, stock labels, an eRx drug-code warning, HR/HV
    ''' badges and an optional rate.
    ''' </summary>
    Private Sub EMR_GetMedicineList(ByVal DoCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String, ByVal sMode As String, Optional ByVal GenericCode As String = "", Optional ByVal PharmacyCode As String = "", Optional ByVal ConsultType As String = "O", Optional ByVal HideNonSaleable As String = "False", Optional ByVal AccessFrom As String = "", Optional ByVal SchemeCode As String = "", Optional ByVal Insured As String = "", Optional ByVal OraConn As String = "")

        Dim EnableAllergyDisp As Boolean

        Dim oGF As New GenFunction
        Dim oMedicine As New MedicineBLL
        Dim dt As New DataTable
        Dim sbItems As New StringBuilder
        Dim sItemName As String = ""
        Dim ItemName() As String
        Dim dtStoreStock As New DataTable()
        Dim StoreStock As Double = 0


        Dim SettingsBLL As New SettingsBLL
        Dim DoctorSettings As New DoctorSettingsDto
        Dim cbHideNonSaleable As Boolean = False
        Dim isLoadPrcdAndMedcs As Boolean = False
        Dim ShowPharmacywisemedicine As Boolean = False
        Dim HospitalSettings As New HospitalSettingsDto
        Dim SchemeImage As String = ""

        ' Only the value "Y" turns allergy display on; a missing parameter or any other value
        ' leaves it off.
        If Request("AllergyDisp") = "Y" Then EnableAllergyDisp = True Else EnableAllergyDisp = False

        Try

            DoctorSettings = SettingsBLL.GetDoctorSettings(DoCode)

            isLoadPrcdAndMedcs = DoctorSettings.LoadDeptWisePrcdAndMedc

            HospitalSettings = SettingsBLL.GetHospitalSettings()
            ShowPharmacywisemedicine = HospitalSettings.Pharmacywisemedicine

            ' Val reads the leading number of the setting and returns 0 for non-numeric text, so
            ' "2" gives two decimal places in the rate label and "abc" gives none.
            Dim NumberDoc As Decimal = Val(HospitalSettings.HospitalDecimal)


            ' The caller's flag is negated here, and every later use, including the
            ' department-wise branch test below, sees the negated value.
            bFavourite = Not (bFavourite)

            ' Upper-casing once means the query and HighlightWord receive the same text; a Nothing
            ' filter stays Nothing.
            If sFilter IsNot Nothing Then sFilter = sFilter.ToUpper()

            ' The BLL receives the text "false" rather than an empty string when no insurance flag
            ' was passed.
            If Insured = "" Then Insured = "false"

            If HideNonSaleable = "True" Then
                cbHideNonSaleable = True
            Else
                cbHideNonSaleable = False
            End If
            ' In Visual Basic, comparing a string to Nothing with = also matches "", so this only
            ' turns a Nothing scheme code into "".
            If SchemeCode = Nothing Then
                SchemeCode = ""
            End If


            If sMode = "GENERIC" Then
                dt = oMedicine.GetGenericItems(DoCode, bFavourite, sFilter, EnableAllergyDisp, Request("Pt_No"), ShowPharmacywisemedicine, PharmacyCode, isLoadPrcdAndMedcs)
            Else
                ' The two calls differ only in the fourteenth argument, which is True only when
                ' department-wise loading is on and the negated favourite flag is False.
                If isLoadPrcdAndMedcs = True And bFavourite = False Then
                    dt = oMedicine.GetMedicineItems(DoCode, bFavourite, ConsultType, GenericCode, sFilter, PharmacyCode, "", Request("AnyWhereSearch"), 50, EnableAllergyDisp, Request("Pt_No"), DoctorSettings.ShowStoreStock, cbHideNonSaleable, True, AccessFrom, SchemeCode, Insured, ShowPharmacywisemedicine, OraConn, DoctorSettings.ShowAllPharmacyStockInPresc, "")
                Else
                    dt = oMedicine.GetMedicineItems(DoCode, bFavourite, ConsultType, GenericCode, sFilter, PharmacyCode, "", Request("AnyWhereSearch"), 50, EnableAllergyDisp, Request("Pt_No"), DoctorSettings.ShowStoreStock, cbHideNonSaleable, False, AccessFrom, SchemeCode, Insured, ShowPharmacywisemedicine, OraConn, DoctorSettings.ShowAllPharmacyStockInPresc, "")
                End If
            End If

            ' The opening and closing Ul are both gated on the row count, so an empty result
            ' writes an empty response.
            If dt.Rows.Count > 0 Then sbItems.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows

                If sFilter IsNot Nothing Then
                    ItemName = sFilter.Split(" ")
                End If
                ' Reset per row so one row's scheme icon does not carry over to the next.
                SchemeImage = ""
                If sMode = "GENERIC" Then
                    sItemName = HttpUtility.HtmlEncode(dr("GenericName").ToString())
                Else
                    ' "I" shows the insured icon and "Y" the scheme icon. Any other value shows a
                    ' plain placeholder image, but only when a scheme code was passed in.
                    If dr("Scheme") = "I" Then
                        SchemeImage = " <span><img src='../Img/umbrella.png' alt='' title='Insured' /></span> "
                    ElseIf dr("Scheme") = "Y" Then
                        SchemeImage = " <span><img src='../Img/Scheme.png' alt='' title='Scheme' /></span> "
                    ElseIf SchemeCode <> "" Then
                        SchemeImage = " <span><img src='../Img/NoImage16.png' alt='' /></span> "
                    End If
                    sItemName = HttpUtility.HtmlEncode(dr("ItemName").ToString())
                End If


                ' Highlighting runs after encoding, so any markup HighlightWord adds is not itself
                ' encoded.
                sItemName = GenFunction.HighlightWord(sItemName, sFilter, "")
                If sMode = "GENERIC" Then
                    ' Generic rows pass only the generic code and name; the item-code and
                    ' item-name slots are left empty.
                    sbItems.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertMedicine('" & Server.UrlEncode(dr("GenericCode")) & "','" & ToScriptArgument(dr("GenericName").ToString().Trim.Replace("'", "")) & "','','','" & ToScriptArgument(sMode) & "');"">" & sItemName & "</a></li>")
                Else
                    ' Store stock is reset for each row and read only when the doctor setting
                    ' shows it; a DBNull value stays 0.
                    StoreStock = 0
                    If DoctorSettings.ShowStoreStock = True Then
                        If Not IsDBNull(dr("Storestock")) Then StoreStock = Val(dr("Storestock"))
                    End If
                    ' Pharmacy stock labels appear only when a pharmacy code is given. For
                    ' example, a stock of 5 without the status setting gives "( Stock: 5 )". A
                    ' stock of 0 with a store stock of 3 adds no out-of-stock label here, and the
                    ' block below then adds the store-stock label.
                    If PharmacyCode.Trim().Length > 0 Then
                        If Not IsDBNull(dr("stock")) Then
                            If Val(dr("stock")) > 0 Then
                                If DoctorSettings.ShowStockStatus = True Then
                                    sItemName += " <span style='color:green'>( Stock: Yes)</span>"
                                Else
                                    sItemName = sItemName & " <span style='color:gray'>( Stock: " & dr("stock") & " )</span>"
                                End If
                            ElseIf DoctorSettings.ShowStockStatus = True Then
                                If StoreStock = 0 Then sItemName += " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(Stock: No)</span>"
                            Else
                                If StoreStock = 0 Then sItemName += " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>"
                            End If
                        Else
                            If StoreStock = 0 Then
                                If DoctorSettings.ShowStockStatus = True Then
                                    sItemName += " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(Stock: No)</span>"
                                Else
                                    sItemName += " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>"
                                End If
                            End If
                        End If
                    End If
                    ' This is independent of the pharmacy label above, so a row can carry both a
                    ' pharmacy label and a store-stock label.
                    If DoctorSettings.ShowStoreStock = True Then
                        If StoreStock > 0 Then
                            If DoctorSettings.ShowStockStatus = True Then
                                sItemName += " <span style='color:green'>( Store Stock: Yes)</span>"
                            Else
                                sItemName += " <span style='color:gray'>( Store Stock: " & StoreStock & " )</span>"
                            End If
                        End If
                    End If
                    ' eRx must convert to Boolean, for example "True", "False" or a number. Any
                    ' other text makes the conversion throw, and the Catch then logs it and
                    ' nothing is written.
                    If Not IsNothing(Request("eRx")) Then
                        If Request("eRx") And dr("InDrugList").ToString() = "N" Then sItemName += "  <span style='color:#F00;font-size: 11px;font-weight:bold'>(No Drug Code)</span>"
                    End If
                    ' A "Y" adds the red HR badge and any other non-null value adds an empty span;
                    ' a DBNull column adds nothing.
                    If Not IsDBNull(dr("CMC_DOUBLEVERIFICATION")) Then
                        If dr("CMC_DOUBLEVERIFICATION").ToString().Trim() = "Y" Then
                            sItemName += "&nbsp<span class='Legend LGShadow Priority'  style='float:none;background-color:red;color:white;width:10px;height:5px;font-size:8px;font-weight:bold;padding:1px;'>HR</span>"
                        Else
                            sItemName += "<span></span>"
                        End If
                    End If

                    ' Follows the same rule as the HR badge above, using the HighValue column and
                    ' a green HV badge.
                    If Not IsDBNull(dr("HighValue")) Then
                        If dr("HighValue").ToString().Trim() = "Y" Then
                            sItemName += "&nbsp<span class='Legend LGShadow Priority'  style='float:none;background-color:green;color:white;width:10px;height:5px;font-size:8px;font-weight:bold;padding:1px;'>HV</span>"
                        Else
                            sItemName += "<span></span>"
                        End If


                    End If


                    ' The rate uses the hospital's decimal places; with an MRP of 12.5 and a
                    ' setting of "2", the label reads 12.50.
                    If Request("ShowRate") = "Y" Then
                        sItemName += " <span style='color:black;'>[Rate: " & FormatNumber(dr("MRP").ToString(), NumberDoc) & "]</span>"
                    End If
                    ' Both branches emit the same markup, so callfrom does not change the output
                    ' unless one branch is edited. The 27 arguments follow InsertMedicine's order,
                    ' with an empty 26th slot. Val turns a non-numeric MRP into 0, and a DBNull
                    ' dosage is sent as an empty string.
                    If Not IsNothing(Request("callfrom")) Then
                        sbItems.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertMedicine('" & Server.UrlEncode(dr("GenericCode")) & "','" & ToScriptArgument(dr("GenericName").ToString().Trim.Replace("'", "")) & "','" & Server.UrlEncode(dr("ItemCode")) & "','" & ToScriptArgument(dr("ItemName").ToString().Trim.Replace("'", "")) & "','" & ToScriptArgument(sMode) & "','" & ToScriptArgument(dr("Strength")) & "','" & ToScriptArgument(dr("FREQUENCYCODE").ToString().Trim()) & "','" & ToScriptArgument(dr("FREQUENCY").ToString().Trim()) & "','" & ToScriptArgument(dr("PERIODTYPE").ToString().Trim()) & "','" & ToScriptArgument(dr("PERIOD").ToString().Trim()) & "','" & Val(dr("MRP").ToString()) & "','" & IIf(IsDBNull(dr("DOSAGE")), "", Val(dr("DOSAGE").ToString())) & "','" & ToScriptArgument(dr("REMARKS").ToString().Trim()) & "','" & ToScriptArgument(dr("UOMCode").ToString().Trim()) & "','" & ToScriptArgument(dr("UOM").ToString().Trim()) & "','" & ToScriptArgument(dr("RouteCode").ToString().Trim()) & "','" & ToScriptArgument(dr("Route").ToString().Trim()) & "','" & ToScriptArgument(dr("CATAGORY").ToString().Trim()) & "','" & ToScriptArgument(dr("FMCODE").ToString().Trim()) & "','" & ToScriptArgument(dr("favourite").ToString().Trim()) & "','" & ToScriptArgument(dr("RM_CODE")) & "','" & ToScriptArgument(dr("ISCONSUMABLE")) & "','" & ToScriptArgument(dr("CATGALIAS")) & "','" & ToScriptArgument(dr("ITC_MEDICINE")) & "','" & ToScriptArgument(dr("Scheme")) & "','','" & ToScriptArgument(dr("firstDoseTime")) & "');"">" & SchemeImage & sItemName & "</a></li>")
                    Else
                        sbItems.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertMedicine('" & Server.UrlEncode(dr("GenericCode")) & "','" & ToScriptArgument(dr("GenericName").ToString().Trim.Replace("'", "")) & "','" & Server.UrlEncode(dr("ItemCode")) & "','" & ToScriptArgument(dr("ItemName").ToString().Trim.Replace("'", "")) & "','" & ToScriptArgument(sMode) & "','" & ToScriptArgument(dr("Strength")) & "','" & ToScriptArgument(dr("FREQUENCYCODE").ToString().Trim()) & "','" & ToScriptArgument(dr("FREQUENCY").ToString().Trim()) & "','" & ToScriptArgument(dr("PERIODTYPE").ToString().Trim()) & "','" & ToScriptArgument(dr("PERIOD").ToString().Trim()) & "','" & Val(dr("MRP").ToString()) & "','" & IIf(IsDBNull(dr("DOSAGE")), "", Val(dr("DOSAGE").ToString())) & "','" & ToScriptArgument(dr("REMARKS").ToString().Trim()) & "','" & ToScriptArgument(dr("UOMCode").ToString().Trim()) & "','" & ToScriptArgument(dr("UOM").ToString().Trim()) & "','" & ToScriptArgument(dr("RouteCode").ToString().Trim()) & "','" & ToScriptArgument(dr("Route").ToString().Trim()) & "','" & ToScriptArgument(dr("CATAGORY").ToString().Trim()) & "','" & ToScriptArgument(dr("FMCODE").ToString().Trim()) & "','" & ToScriptArgument(dr("favourite").ToString().Trim()) & "','" & ToScriptArgument(dr("RM_CODE")) & "','" & ToScriptArgument(dr("ISCONSUMABLE")) & "','" & ToScriptArgument(dr("CATGALIAS")) & "','" & ToScriptArgument(dr("ITC_MEDICINE")) & "','" & ToScriptArgument(dr("Scheme")) & "','','" & ToScriptArgument(dr("firstDoseTime")) & "');"">" & SchemeImage & sItemName & "</a></li>")
                    End If
                End If
            Next
            If dt.Rows.Count > 0 Then sbItems.AppendLine("</Ul>")

            ' The response is written only after every row has been built. Any exception before
            ' this point means nothing is written, and the Catch logs the exception.
            Response.Write(sbItems.ToString())

        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL.
            oGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' The table is disposed whether the rows were written or an exception was logged.
            dt.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Lists external medicines the same way as EMR_GetMedicineList, but without settings, stock
    ''' labels, badges or rate. Its generic code comes from the EMC_GEN_CODE column, and brand rows
    ''' pass 17 script arguments rather than 27.
    ''' </summary>
    Private Sub EMR_GetExternalMedicineList(ByVal DoCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String, ByVal sMode As String, ByVal SearchMode As Boolean, ByVal GenericCode As String, Optional ByVal OraConn As String = "")

        Dim EnableAllergyDisp As Boolean

        Dim oGF As New GenFunction
        Dim oMedicine As New MedicineBLL
        Dim dt As New DataTable
        Dim sbItems As New StringBuilder
        Dim sItemName As String = ""

        If Request("AllergyDisp") = "Y" Then EnableAllergyDisp = True Else EnableAllergyDisp = False

        Try
            bFavourite = Not (bFavourite)
            ' sFilter must not be Nothing here. Otherwise the exception is logged and nothing
            ' is written.
            sFilter = sFilter.ToUpper()
            ' Pt_no must be present in the request, because ToString on a missing value throws;
            ' that exception is logged and nothing is written. The consult type is fixed to "O".
            dt = oMedicine.GetExternalMedicineItems(sMode, DoCode, bFavourite, "O", sFilter, SearchMode, EnableAllergyDisp, Request("Pt_no").ToString().Trim(), GenericCode, OraConn)
            If dt.Rows.Count > 0 Then sbItems.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows

                If sMode = "GENERIC" Then
                    sItemName = HttpUtility.HtmlEncode(dr("GenericName").ToString())
                Else
                    sItemName = HttpUtility.HtmlEncode(dr("ItemName").ToString())
                End If


                sItemName = GenFunction.HighlightWord(sItemName, sFilter, "")
                If sMode = "GENERIC" Then
                    ' These anchors have no href; the click is handled only through onclick.
                    sbItems.AppendLine("<li><a onclick=""javascript:InsertMedicine('" & Server.UrlEncode(dr("EMC_GEN_CODE").ToString()) & "','" & ToScriptArgument(dr("GenericName").ToString().Trim.Replace("'", "")) & "','','','" & ToScriptArgument(sMode) & "');"">" & sItemName & "</a></li>")
                Else
                    sbItems.AppendLine("<li><a onclick=""javascript:InsertMedicine('" & Server.UrlEncode(dr("EMC_GEN_CODE").ToString()) & "','" & ToScriptArgument(dr("GenericName").ToString().Trim.Replace("'", "")) & "','" & Server.UrlEncode(dr("ItemCode").ToString()) & "','" & ToScriptArgument(dr("ItemName").ToString().Trim) & "','" & ToScriptArgument(sMode) & "','" & ToScriptArgument(dr("Strength")) & "','" & ToScriptArgument(dr("FREQUENCYCODE").ToString().Trim()) & "','" & ToScriptArgument(dr("FREQUENCY").ToString().Trim()) & "','" & ToScriptArgument(dr("PERIODTYPE").ToString().Trim()) & "','" & ToScriptArgument(dr("PERIOD").ToString().Trim()) & "','" & Val(dr("MRP").ToString()) & "','" & IIf(IsDBNull(dr("DOSAGE")), "", Val(dr("DOSAGE").ToString())) & "','" & ToScriptArgument(dr("REMARKS").ToString().Trim()) & "','" & ToScriptArgument(dr("UOMCode").ToString().Trim()) & "','" & ToScriptArgument(dr("UOM").ToString().Trim()) & "','" & ToScriptArgument(dr("RouteCode").ToString().Trim()) & "','" & ToScriptArgument(dr("Route").ToString().Trim()) & "');"">" & sItemName & "</a></li>")

                End If
            Next
            If dt.Rows.Count > 0 Then sbItems.AppendLine("</Ul>")

            Response.Write(sbItems.ToString())

        Catch ex As Exception
            oGF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The external medicines (generics when the box is the generic one) whose name holds the word,
    ''' for the allergy boxes; each item calls InsertWord as EMR_Allergy's do.
    ''' </summary>
    Private Sub EMR_AllergyGetExternalMedicineList(ByVal Word As String, ByVal TextObj As String, ByVal DoCode As String)
        ' The mode depends only on the text box name; for example "txtAllergyGeneric" gives
        ' GENERIC, and any name not ending in "Generic" gives BRAND.
        Dim sMode As String = IIf(TextObj.EndsWith("Generic"), "GENERIC", "BRAND")
        ' There is no Try here, so a Nothing word or a failing query throws to the caller. The
        ' call searches with the patient, generic code and connection left empty and allergy
        ' display off.
        Dim dt As DataTable = New MedicineBLL().GetExternalMedicineItems(sMode, DoCode, False, "O", Word.ToUpper(), True, False, "", "", "")
        Dim sbItems As New StringBuilder
        sbItems.AppendLine("<Ul>")
        For Each dr As DataRow In dt.Rows
            If sMode = "GENERIC" Then
                sbItems.AppendLine("<li><a href=""javascript:InsertWord('" & ToScriptArgument(dr("GenericName")) & "','" & Server.UrlEncode(dr("EMC_GEN_CODE").ToString()) & "','','','" & ToScriptArgument(TextObj) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("GenericName").ToString()), Word, "") & "</a></li>")
            Else
                sbItems.AppendLine("<li><a href=""javascript:InsertWord('" & ToScriptArgument(dr("GenericName")) & "','" & Server.UrlEncode(dr("EMC_GEN_CODE").ToString()) & "','" & ToScriptArgument(dr("ItemName")) & "','" & Server.UrlEncode(dr("ItemCode").ToString()) & "','" & ToScriptArgument(TextObj) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("ItemName").ToString()), Word, "") & "</a></li>")
            End If
        Next
        ' Unlike the other lists, this one always writes the Ul, and an empty result gets a single
        ' "No Data Found" item.
        If dt.Rows.Count = 0 Then sbItems.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
        sbItems.AppendLine("</Ul>")
        Response.Write(sbItems.ToString())
    End Sub

    ''' <summary>
    ''' Lists referral hospitals that match the word; each item passes the hospital code and
    ''' description to InsertRefHospitals.
    ''' </summary>
    Private Sub EMR_LoadRefHospitals(ByVal Word As String)
        Dim oGF As New GenFunction
        Dim oEMRItemBLL As New EMRItemBLL
        Dim dt As New DataTable
        Dim sbItems As New StringBuilder
        Dim sItemName As String = ""
        Try
            ' The Catch is empty, so a failing query writes nothing and logs nothing.
            dt = oEMRItemBLL.GetRefHospitals(Word)
            If dt.Rows.Count > 0 Then sbItems.AppendLine("<Ul>")
            For Each dr As DataRow In dt.Rows
                sItemName = HttpUtility.HtmlEncode(dr("RHC_DESC").ToString())
                ' Apostrophes are removed from the description passed to the script, while the
                ' displayed text keeps them in encoded form.
                sbItems.AppendLine("<li><a href=""javascript:InsertRefHospitals('" & ToScriptArgument(dr("RH_CODE").ToString().Trim()) & "','" & ToScriptArgument(dr("RHC_DESC").ToString().Trim.Replace("'", "")) & "');"">" & sItemName & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then sbItems.AppendLine("</Ul>")

            Response.Write(sbItems.ToString())

        Catch ex As Exception

        Finally
            dt.Dispose()
        End Try
    End Sub

    Private Shared Function ToScriptArgument(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)).Replace("%", "\u0025"))
    End Function
#End Region
End Class
