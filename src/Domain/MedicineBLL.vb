Namespace Cylaza.Mediware.CAS.Domain

    Public Class MedicineBLL

        ''' <summary>True when the medicine is blocked for a patient of the age value1 (in days).</summary>
        Public Function CheckAgeGroupWiseMedBlocked(ByVal value1 As Object, ByVal value2 As String) As Boolean
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM MEDICINE_AGE_BLOCK WHERE IT_CODE = @p0 AND @p1 BETWEEN MAB_FROMDAYS AND MAB_TODAYS",
                SqlText.Str(value2), CInt(value1))) > 0
        End Function

        Public Function GetDosageDesc(ByVal fMCode As String, ByVal filter As String, ByVal value3 As String) As DataTable
            ' Dosage descriptions of the frequency whose text holds the filter.
            Return DataHelper.GetTable("SELECT FSC_DESC FROM FREQUENCY_DOSAGE_DESC WHERE FM_CODE = @p0 AND UPPER(FSC_DESC) LIKE CONCAT('%', UPPER(@p1), '%') ORDER BY FSC_DESC", fMCode & "", filter & "")
        End Function

        ''' <summary>
        ''' The drug database's codes of the items requestId (one code or several, comma separated) of
        ''' the kind requestType (generic, medicine...), the external medicines' when externalMedicine.
        ''' </summary>
        Public Function GetDrugDbCode(ByVal requestType As String, ByVal requestId As Object, ByVal externalMedicine As Boolean) As DataTable
            Dim values As New List(Of Object) From {requestType & "", If(externalMedicine, "Y", "N")}
            Dim names As New List(Of String)
            For Each code As String In CStr(requestId & "").Split(","c)
                names.Add("@p" & values.Count)
                values.Add(code.Trim())
            Next
            Return DataHelper.GetTable("SELECT DRUGDBCODE, DM_ITEMCODE FROM DRUGDB_MAPPING WHERE DM_TYPE = @p0 AND DM_EXTERNAL = @p1 AND DM_ITEMCODE IN (" & String.Join(",", names) & ") ORDER BY DM_ITEMCODE", values.ToArray())
        End Function

        Public Function GetExternalMedicineItems(ByVal sMode As String, ByVal doCode As String, ByVal bFavourite As Boolean, ByVal value4 As String, ByVal sFilter As String, ByVal searchMode As Boolean, ByVal enableAllergyDisp As Boolean, ByVal pt_no As String, ByVal genericCode As String, ByVal oraConn As String) As DataTable
            ' External medicines (GENERIC mode: their generics) whose name begins with the filter,
            ' anywhere in it with searchMode; bFavourite: only the doctor's favourites.
            Dim values As New List(Of Object) From {If(searchMode, "%", "") & sFilter & "%", doCode & ""}
            Dim sWhere As String = If(sMode = "GENERIC", "UPPER(E.EMC_GENERICNAME)", "UPPER(E.EMC_DESC)") & " LIKE UPPER(@p0)"
            If bFavourite Then sWhere &= " AND F.EM_CODE IS NOT NULL"
            If Len(genericCode) > 0 Then values.Add(genericCode) : sWhere &= " AND E.EMC_GEN_CODE = @p2"
            If sMode = "GENERIC" Then
                Return DataHelper.GetTable("SELECT DISTINCT E.EMC_GEN_CODE, E.EMC_GENERICNAME AS GenericName FROM EXTERNAL_MEDICINE E " &
                    "LEFT JOIN EXTERNAL_MEDICINE_FAV F ON F.EM_CODE = E.EM_CODE AND F.DO_CODE = @p1 WHERE " & sWhere & " ORDER BY E.EMC_GENERICNAME", values.ToArray())
            End If
            Return DataHelper.GetTable("SELECT E.EM_CODE AS ItemCode, E.EMC_DESC AS ItemName, E.EMC_GEN_CODE, E.EMC_GENERICNAME AS GenericName, E.EMC_STRENGTH AS Strength, " &
                "NULL AS FREQUENCYCODE, NULL AS FREQUENCY, NULL AS PERIODTYPE, NULL AS PERIOD, 0 AS MRP, NULL AS DOSAGE, NULL AS REMARKS, " &
                "NULL AS UOMCode, NULL AS UOM, NULL AS RouteCode, NULL AS Route FROM EXTERNAL_MEDICINE E " &
                "LEFT JOIN EXTERNAL_MEDICINE_FAV F ON F.EM_CODE = E.EM_CODE AND F.DO_CODE = @p1 WHERE " & sWhere & " ORDER BY E.EMC_DESC", values.ToArray())
        End Function

        Public Function GetFluidsType(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT FTN_CODE, FTC_DESC, FTN_RATE AS Rate FROM FLUID_TYPE WHERE UPPER(FTC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY FTC_DESC", sWord & "")
        End Function

        Public Function GetFrequency(ByVal sWord As String, ByVal prescRegLang As String) As DataTable
            ' Frequencies whose alias holds the word; the regional alias when prescRegLang is "Y".
            Return DataHelper.GetTable("SELECT DS_CODE, " & If(prescRegLang = "Y", "NVL(DSC_REGALIAS, DSC_ALIAS)", "DSC_ALIAS") & " AS DSC_ALIAS FROM DOSAGE_FREQUENCY WHERE UPPER(DSC_ALIAS) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY DSC_ALIAS", sWord & "")
        End Function

        Public Function GetGenericItems(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal sWord As String, ByVal enableAllergyDisp As Boolean, ByVal pt_No As String, ByVal showPharmacywisemedicine As Boolean, ByVal pharmacyCode As String, ByVal isLoadPrcdAndMedcs As Boolean) As DataTable
            ' Generics whose name holds the word; bFavourite: only those of the doctor's favourite
            ' medicines; with pharmacy-wise medicines, only generics stocked in the pharmacy.
            Dim sSql As String = "SELECT G.CM_CODE AS GenericCode, G.CMC_DESC AS GenericName FROM GENERIC G WHERE UPPER(G.CMC_DESC) LIKE CONCAT('%', UPPER(@p0), '%')"
            If bFavourite Then sSql &= " AND G.CM_CODE IN (SELECT I.CM_CODE FROM MEDICINE_FAV F JOIN ITEM_MASTER I ON I.IT_CODE = F.IT_CODE WHERE F.DO_CODE = @p1)"
            If showPharmacywisemedicine AndAlso Len(pharmacyCode) > 0 Then sSql &= " AND G.CM_CODE IN (SELECT I.CM_CODE FROM ITEM_BATCH_STOCK S JOIN ITEM_MASTER I ON I.IT_CODE = S.IT_CODE WHERE S.OU_CODE = @p2)"
            Return DataHelper.GetTable(sSql & " ORDER BY G.CMC_DESC", sWord & "", doCode & "", pharmacyCode & "")
        End Function

        Public Function GetGenericWithSortOrder(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String, ByVal allergyDisp As Boolean, ByVal pt_No As String) As DataTable
            ' Generics whose name holds the filter, the doctor's favourites first in their order.
            Return DataHelper.GetTable("SELECT G.CM_CODE AS GenericCode, G.CMC_DESC AS GenericName FROM GENERIC G " &
                "LEFT JOIN (SELECT I.CM_CODE, MIN(F.MFN_ORDER) AS MFN_ORDER FROM MEDICINE_FAV F JOIN ITEM_MASTER I ON I.IT_CODE = F.IT_CODE WHERE F.DO_CODE = @p1 GROUP BY I.CM_CODE) F ON F.CM_CODE = G.CM_CODE " &
                "WHERE UPPER(G.CMC_DESC) LIKE CONCAT('%', UPPER(@p0), '%')" & If(bFavourite, " AND F.CM_CODE IS NOT NULL", "") &
                " ORDER BY CASE WHEN F.CM_CODE IS NULL THEN 1 ELSE 0 END, F.MFN_ORDER, G.CMC_DESC", sFilter & "", doCode & "")
        End Function

        ''' <summary>The medicine categories whose name holds the word, by name.</summary>
        Public Function GetMedCategory(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT MEDCATCODE, MEDCATDESC FROM MED_CATEGORY WHERE UPPER(MEDCATDESC) LIKE @p0 ORDER BY MEDCATDESC", "%" & sWord & "%")
        End Function

        ''' <summary>The medicine groups whose name contains the word.</summary>
        Public Function GetMedGroup(ByVal value1 As String) As DataTable
            Return DataHelper.GetTable("SELECT MEDGRPCODE, MEDGRPESC FROM MED_GROUP WHERE UPPER(MEDGRPESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY MEDGRPESC", value1)
        End Function

        Public Function GetMedicineItems(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal consultType As String, ByVal genericCode As String, ByVal sWord As String, ByVal pharmacyCode As String, ByVal value7 As String, ByVal anyWhereSearch As Object, ByVal value9 As Integer, ByVal enableAllergyDisp As Boolean, ByVal pt_No As String, ByVal showStoreStock As Boolean, ByVal cbHideNonSaleable As Boolean, ByVal value14 As Boolean, ByVal accessFrom As String, ByVal schemeCode As String, ByVal insured As Object, ByVal showPharmacywisemedicine As Boolean, ByVal oraConn As String, ByVal showAllPharmacyStockInPresc As String, ByVal value21 As String) As DataTable
            ' Medicines whose name begins with the word (anywhere in it with anyWhereSearch), at most
            ' value9 of them, with the doctor's default dosage, the stock in the pharmacy and in the stores.
            Return MedicineList(doCode, bFavourite, genericCode, sWord, pharmacyCode, anyWhereSearch, value9, cbHideNonSaleable, schemeCode, showPharmacywisemedicine)
        End Function

        Public Function GetMedicineWithSortOrder(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal consultType As String, ByVal genericCode As String, ByVal sFilter As String, ByVal pharmacyCode As String, ByVal value7 As String, ByVal anyWhereSearch As String, ByVal value9 As Integer, ByVal allergyDisp As Boolean, ByVal pt_No As String, ByVal showStoreStock As Object, ByVal bHidenonsaleable As Boolean, ByVal oraConn As String) As DataTable
            Return MedicineList(doCode, bFavourite, genericCode, sFilter, pharmacyCode, anyWhereSearch, value9, bHidenonsaleable, "", False)
        End Function

        Public Function GetRemarks(ByVal sWord As String, ByVal prescRegLang As String) As DataTable
            ' Remarks whose text holds the word; the regional text when prescRegLang is "Y".
            Return DataHelper.GetTable("SELECT RM_CODE, " & If(prescRegLang = "Y", "NVL(RMC_REGDESC, RMC_DESC)", "RMC_DESC") & " AS RMC_DESC FROM MEDICINE_REMARKS WHERE UPPER(RMC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY RMC_DESC", sWord & "")
        End Function

        Public Function GetRoute(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT MR_CODE, MR_DESC FROM MEDICINE_ROUTE WHERE UPPER(MR_DESC) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY MR_DESC", sWord & "")
        End Function

        Public Function GettemplateGenerics(ByVal pt_no As String, ByVal tempCode As String, ByVal doCode As String, ByVal sWord As String, ByVal allergyDisp As Boolean) As DataTable
            ' Generics of the medicines of a template whose name holds the word.
            Return DataHelper.GetTable("SELECT DISTINCT G.CM_CODE AS GenericCode, G.CMC_DESC AS GenericName FROM ORDER_TEMPLATE_ITEM T " &
                "JOIN ITEM_MASTER I ON I.IT_CODE = T.IT_CODE JOIN GENERIC G ON G.CM_CODE = I.CM_CODE " &
                "WHERE T.CO_CODE = @p0 AND UPPER(G.CMC_DESC) LIKE CONCAT('%', UPPER(@p1), '%') ORDER BY G.CMC_DESC", tempCode & "", sWord & "")
        End Function

        Public Function GetUOM(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT UT_CODE AS UN_CODE, UTC_DESC AS UNC_ALIAS, UTN_AUTOCALCULATE AS UN_AUTOCALCULATE FROM UNIT WHERE UPPER(UTC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY UTC_DESC", sWord & "")
        End Function

        ''' <summary>
        ''' Medicines (ITEM_MASTER rows with ITC_MEDICINE "Y") whose name begins with the word, or holds it
        ''' with anyWhereSearch; bFavourite: only the doctor's favourites; the dosage defaults come from the
        ''' doctor's favourite row, or from the template's row when a template code is given, empty or not
        ''' (then only its medicines). stock: in the pharmacy; Storestock: in the stores (OUTLET type S).
        ''' </summary>
        Friend Shared Function MedicineList(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal genericCode As String, ByVal sWord As String, ByVal pharmacyCode As String, ByVal anyWhereSearch As Object, ByVal nMax As Integer, ByVal bHideNonSaleable As Boolean, ByVal schemeCode As String, ByVal bPharmacyWise As Boolean, Optional ByVal tempCode As String = Nothing) As DataTable
            Dim bAnyWhere As Boolean = False
            Boolean.TryParse(Convert.ToString(anyWhereSearch), bAnyWhere)
            ' The row that gives the dosage defaults: the template's (D) or the doctor's favourite (F).
            Dim d As String = If(tempCode Is Nothing, "F", "D")
            Dim sSql As String = "SELECT I.IT_CODE AS ItemCode, I.ITC_DESC AS ItemName, I.ITC_DESC AS MedicineName, I.CM_CODE AS GenericCode, G.CMC_DESC AS GenericName, " &
                "I.ITC_STRENGTH AS Strength, I.ITN_ORIGINALMRP AS MRP, G.CMC_DOUBLEVERIFICATION, I.ITC_HIGHVALUE AS HighValue, " &
                d & ".DS_CODE AS FREQUENCYCODE, Q.DSC_ALIAS AS FREQUENCY, Q.FM_CODE AS FMCODE, Q.DSC_FIRSTDOSE AS firstDoseTime, " &
                d & ".PERIODTYPE, " & d & ".PERIOD, " & d & ".DOSAGE, " & d & ".RM_CODE, R.RMC_DESC AS REMARKS, I.UT_CODE AS UOMCode, U.UTC_DESC AS UOM, " &
                "I.MR_CODE AS RouteCode, M.MR_DESC AS Route, C.MEDCATDESC AS CATAGORY, C.MCC_ALIAS AS CATGALIAS, " &
                "CASE WHEN F.IT_CODE IS NULL THEN '0' ELSE '1' END AS favourite, I.ITC_ISCONSUMABLE AS ISCONSUMABLE, I.ITC_MEDICINE, " &
                "CASE WHEN SI.IT_CODE IS NULL THEN 'N' ELSE 'Y' END AS Scheme, CASE WHEN I.ITC_DRUGDBCODE IS NULL THEN 'N' ELSE 'Y' END AS InDrugList, " &
                "(SELECT SUM(S.ITN_QTY) FROM ITEM_BATCH_STOCK S WHERE S.IT_CODE = I.IT_CODE AND S.OU_CODE = @p2) AS stock, " &
                "(SELECT SUM(S.ITN_QTY) FROM ITEM_BATCH_STOCK S JOIN OUTLET O ON O.OU_CODE = S.OU_CODE WHERE S.IT_CODE = I.IT_CODE AND O.OUC_TYPE = 'S') AS Storestock " &
                "FROM ITEM_MASTER I LEFT JOIN GENERIC G ON G.CM_CODE = I.CM_CODE " &
                "LEFT JOIN MEDICINE_FAV F ON F.IT_CODE = I.IT_CODE AND F.DO_CODE = @p0 " &
                If(tempCode Is Nothing, "", "JOIN ORDER_TEMPLATE_ITEM D ON D.IT_CODE = I.IT_CODE AND D.CO_CODE = @p5 ") &
                "LEFT JOIN DOSAGE_FREQUENCY Q ON Q.DS_CODE = " & d & ".DS_CODE LEFT JOIN MEDICINE_REMARKS R ON R.RM_CODE = " & d & ".RM_CODE " &
                "LEFT JOIN UNIT U ON U.UT_CODE = I.UT_CODE LEFT JOIN MEDICINE_ROUTE M ON M.MR_CODE = I.MR_CODE " &
                "LEFT JOIN MED_CATEGORY C ON C.MEDCATCODE = I.MC_CODE " &
                "LEFT JOIN SCHEME_ITEM SI ON SI.IT_CODE = I.IT_CODE AND SI.SCHEMECODE = @p4 " &
                "WHERE I.ITC_MEDICINE = 'Y' AND UPPER(I.ITC_DESC) LIKE UPPER(@p1)"
            If bFavourite Then sSql &= " AND F.IT_CODE IS NOT NULL"
            If Len(genericCode) > 0 Then sSql &= " AND I.CM_CODE = @p3"
            If bHideNonSaleable Then sSql &= " AND NVL(I.ITC_SALEABLE, 'Y') <> 'N'"
            If bPharmacyWise AndAlso Len(pharmacyCode) > 0 Then sSql &= " AND EXISTS (SELECT 1 FROM ITEM_BATCH_STOCK S WHERE S.IT_CODE = I.IT_CODE AND S.OU_CODE = @p2)"
            sSql &= " ORDER BY CASE WHEN F.IT_CODE IS NULL THEN 1 ELSE 0 END, F.MFN_ORDER, I.ITC_DESC"
            If nMax > 0 Then sSql &= " LIMIT " & nMax
            Return DataHelper.GetTable(sSql, doCode & "", If(bAnyWhere, "%", "") & sWord & "%", pharmacyCode & "", genericCode & "", schemeCode & "", tempCode)
        End Function

    End Class

End Namespace
