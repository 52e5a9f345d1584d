Namespace Cylaza.Mediware.CAS.Domain

    Public Class MedicineBLL

        ''' <summary>True when the medicine is blocked for a patient of the age value1 (in days).</summary>
        Public Function CheckAgeGroupWiseMedBlocked(ByVal value1 As Object, ByVal value2 As String) As Boolean
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM MEDICINE_AGE_BLOCK WHERE IT_CODE = @p0 AND @p1 BETWEEN MAB_FROMDAYS AND MAB_TODAYS",
                SqlText.Str(value2), CInt(value1))) > 0
        End Function

        Public Function GetDosageDesc(ByVal fMCode As String, ByVal filter As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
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
            Throw New NotImplementedException()
        End Function

        Public Function GetFluidsType(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetFrequency(ByVal sWord As String, ByVal prescRegLang As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetGenericItems(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal sWord As String, ByVal enableAllergyDisp As Boolean, ByVal pt_No As String, ByVal showPharmacywisemedicine As Boolean, ByVal pharmacyCode As String, ByVal isLoadPrcdAndMedcs As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetGenericWithSortOrder(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal sFilter As String, ByVal allergyDisp As Boolean, ByVal pt_No As String) As DataTable
            Throw New NotImplementedException()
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
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicineWithSortOrder(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal consultType As String, ByVal genericCode As String, ByVal sFilter As String, ByVal pharmacyCode As String, ByVal value7 As String, ByVal anyWhereSearch As String, ByVal value9 As Integer, ByVal allergyDisp As Boolean, ByVal pt_No As String, ByVal showStoreStock As Object, ByVal bHidenonsaleable As Boolean, ByVal oraConn As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRemarks(ByVal sWord As String, ByVal prescRegLang As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRoute(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GettemplateGenerics(ByVal pt_no As String, ByVal tempCode As String, ByVal doCode As String, ByVal sWord As String, ByVal allergyDisp As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetUOM(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
