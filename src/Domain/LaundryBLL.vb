Namespace Cylaza.Mediware.CAS.Domain

    Public Class LaundryBLL

        ''' <summary>Departments whose name holds the word.</summary>
        Public Function GetDepartments(ByVal sFilter As String, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT DP_CODE, DPC_DESC FROM DEPARTMENT WHERE UPPER(DPC_DESC) LIKE @p0 ORDER BY DPC_DESC", "%" & If(sFilter, "").ToUpper() & "%")
        End Function

        ''' <summary>The laundry documents of the type made for the location on the day.</summary>
        Public Function GetDocNumbers(ByVal value1 As String, ByVal dEPTnsName As String, ByVal newDate As Date) As DataTable
            Return DataHelper.GetTable("SELECT DISTINCT LLM_DOCNO AS DocNumbers FROM LL_STOCK_MOVEMENT WHERE LLM_DOCTYPE = @p0 AND LLM_LOCCODE = @p1 " &
                "AND LLM_DATE >= @p2 AND LLM_DATE < @p3 ORDER BY LLM_DOCNO", SqlText.Str(value1), SqlText.Str(dEPTnsName), newDate.Date, newDate.Date.AddDays(1))
        End Function

        Public Function GetIroningRateOFvendor(ByVal vendorCode As String, ByVal itemCode As String) As Double
            Return CDbl(DataHelper.GetScalar("SELECT NVL(MAX(IRONINGRATE), 0) FROM LL_VENDOR_RATE WHERE VENDORCODE = @p0 AND ITEMCODE = @p1", SqlText.Str(vendorCode), SqlText.Str(itemCode)))
        End Function

        ''' <summary>The stock of each item in each department (all when strnscode is empty): the sum of its movements there.</summary>
        Public Function GetLaundryDepartmentStock(ByVal strnscode As String) As DataTable
            Return DataHelper.GetTable("SELECT D.DPC_DESC, I.ITEMNAME, I.ITEM_TYPE, SUM(M.LLN_QTY) AS LLN_STOCK FROM LL_STOCK_MOVEMENT M " &
                "JOIN LL_ITEM I ON I.ITEMCODE = M.ITEMCODE JOIN DEPARTMENT D ON D.DP_CODE = M.LLM_LOCCODE " &
                "WHERE M.LLM_LOCTYPE = 'D' AND (@p0 = '' OR M.LLM_LOCCODE = @p0) GROUP BY D.DPC_DESC, I.ITEMCODE, I.ITEMNAME, I.ITEM_TYPE ORDER BY D.DPC_DESC, I.ITEMNAME",
                SqlText.Str(strnscode))
        End Function

        ''' <summary>The stock of each item in the linen and laundry main store: the sum of its movements there.</summary>
        Public Function GetLaundryMainStock() As DataTable
            Return DataHelper.GetTable("SELECT I.ITEMNAME, I.ITEM_TYPE, SUM(M.LLN_QTY) AS LLN_STOCK FROM LL_STOCK_MOVEMENT M JOIN LL_ITEM I ON I.ITEMCODE = M.ITEMCODE " &
                "WHERE M.LLM_LOCTYPE = 'M' GROUP BY I.ITEMCODE, I.ITEMNAME, I.ITEM_TYPE ORDER BY I.ITEMNAME")
        End Function

        Public Function GetLaundryNursingStationStock(ByVal strnscode As String) As DataTable
            Return OutletStock("'N'", strnscode)
        End Function

        Public Function GetLaundryOthersStock(ByVal strnscode As String) As DataTable
            Return OutletStock("'O', 'C'", strnscode)
        End Function

        Public Function GetLaundryTheatreStock(ByVal strnscode As String) As DataTable
            Return OutletStock("'T'", strnscode)
        End Function

        ''' <summary>The nursing stations (of the outlet, when given) whose name holds sFilter.</summary>
        Public Function GetNurseStations(ByVal value1 As String, ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT NS_CODE, NSC_DESC FROM NURSING_STATION WHERE (@p0 = '' OR OU_CODE = @p0) AND UPPER(NSC_DESC) LIKE @p1 ORDER BY NSC_DESC",
                SqlText.Str(value1), SqlText.LikeWord(sFilter))
        End Function

        ''' <summary>Outlets of the type value3 (N nursing station, T theatre, O other) whose name holds the word, of the hospital value1 when given.</summary>
        Public Function GetOutlets(ByVal value1 As String, ByVal sFilter As String, ByVal value3 As String) As DataTable
            If String.IsNullOrEmpty(value1) Then
                Return DataHelper.GetTable("SELECT OU_CODE, OUC_DESC, OUC_TYPE FROM OUTLET WHERE OUC_TYPE = @p0 AND UPPER(OUC_DESC) LIKE @p1 ORDER BY OUC_DESC", value3, "%" & If(sFilter, "").ToUpper() & "%")
            End If
            Return DataHelper.GetTable("SELECT OU_CODE, OUC_DESC, OUC_TYPE FROM OUTLET WHERE OUC_TYPE = @p0 AND UPPER(OUC_DESC) LIKE @p1 AND MH_CODE = @p2 ORDER BY OUC_DESC", value3, "%" & If(sFilter, "").ToUpper() & "%", value1)
        End Function

        ''' <summary>The laundry's locations saved for the hospital, each with its name (the department's or the outlet's).</summary>
        Public Function GetSavedOutlets(ByVal hoCode As Object) As DataTable
            Return DataHelper.GetTable("SELECT L.DOC_TYPE, L.DP_CODE, L.OU_CODE, CASE WHEN L.DOC_TYPE = 'D' THEN D.DPC_DESC ELSE O.OUC_DESC END AS DEPNAME " &
                "FROM LL_OUTLET L LEFT JOIN DEPARTMENT D ON D.DP_CODE = L.DP_CODE LEFT JOIN OUTLET O ON O.OU_CODE = L.OU_CODE WHERE L.MH_CODE = @p0 ORDER BY DEPNAME",
                SqlText.Str(hoCode))
        End Function

        Public Function GetTailoringRateOFTailor(ByVal tailorCode As String, ByVal itemCode As String) As Double
            Return CDbl(DataHelper.GetScalar("SELECT NVL(MAX(TAILORINGRATE), 0) FROM LL_TAILOR_RATE WHERE TAILORCODE = @p0 AND ITEMCODE = @p1", SqlText.Str(tailorCode), SqlText.Str(itemCode)))
        End Function

        ''' <summary>The hospital's washing requests that wait to be accepted or rejected.</summary>
        Public Function GetWahingListforAcceptReject(ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT WR_SLNO, WRD_DATE FROM LL_WASHING_REQUEST WHERE MH_CODE = @p0 AND WRC_STATUS = 'P' ORDER BY WR_SLNO", hoCode)
        End Function

        Public Function GetWashingRateOFvendor(ByVal vendorCode As String, ByVal itemCode As String) As Double
            Return CDbl(DataHelper.GetScalar("SELECT NVL(MAX(WASHINGRATE), 0) FROM LL_VENDOR_RATE WHERE VENDORCODE = @p0 AND ITEMCODE = @p1", SqlText.Str(vendorCode), SqlText.Str(itemCode)))
        End Function

        ''' <summary>
        ''' The employees (of the department and of the designation, when given) whose name or alias
        ''' holds sFilter.
        ''' </summary>
        Public Function loadEmployees(ByVal deptCode As String, ByVal sFilter As String, ByVal desig As String) As DataTable
            Return DataHelper.GetTable("SELECT EM_CODE, EMC_NAME, EMC_ALIAS FROM EMPLOYEE WHERE (@p0 = '' OR DP_CODE = @p0) AND (@p1 = '' OR EMC_DESIG = @p1) " &
                "AND (UPPER(EMC_NAME) LIKE @p2 OR UPPER(EMC_ALIAS) LIKE @p2) ORDER BY EMC_NAME", SqlText.Str(deptCode), SqlText.Str(desig), SqlText.LikeWord(sFilter))
        End Function

        ''' <summary>
        ''' The laundry items (of the type, when given) whose name holds sFilter, with their stock at
        ''' the location ouCode (the main store when it is empty) and the quantity they are required in.
        ''' </summary>
        Public Function loadItemData(ByVal sFilter As String, ByVal value2 As String, ByVal value3 As String, ByVal ouCode As String) As DataTable
            Return DataHelper.GetTable("SELECT I.ITEMCODE, I.ITEMNAME, I.ITEM_TYPE, NVL(I.LLN_REQUIREDQTY, 0) AS REQUIREDQTY, " &
                "(SELECT NVL(SUM(M.LLN_QTY), 0) FROM LL_STOCK_MOVEMENT M WHERE M.ITEMCODE = I.ITEMCODE AND " &
                "((@p0 = '' AND M.LLM_LOCTYPE = 'M') OR (@p0 <> '' AND M.LLM_LOCTYPE <> 'M' AND M.LLM_LOCCODE = @p0))) AS STOCK " &
                "FROM LL_ITEM I WHERE (@p1 = '' OR I.ITEM_TYPE = @p1) AND UPPER(I.ITEMNAME) LIKE @p2 ORDER BY I.ITEMNAME",
                SqlText.Str(ouCode), SqlText.Str(value3), SqlText.LikeWord(sFilter))
        End Function

        ''' <summary>The laundry items whose name holds sFilter, with their stock in the main store.</summary>
        Public Function loadLaundryItems(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT I.ITEMCODE, I.ITEMNAME, (SELECT NVL(SUM(M.LLN_QTY), 0) FROM LL_STOCK_MOVEMENT M WHERE M.ITEMCODE = I.ITEMCODE AND M.LLM_LOCTYPE = 'M') AS LLN_STOCK " &
                "FROM LL_ITEM I WHERE UPPER(I.ITEMNAME) LIKE @p0 ORDER BY I.ITEMNAME", SqlText.LikeWord(sFilter))
        End Function

        Public Function loadTailors(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT TAILORCODE, TAILORNAME FROM LL_TAILOR WHERE UPPER(TAILORNAME) LIKE @p0 ORDER BY TAILORNAME", SqlText.LikeWord(sFilter))
        End Function

        Public Function loadVendors(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT VENDORCODE, VENDORNAME FROM LL_VENDOR WHERE UPPER(VENDORNAME) LIKE @p0 ORDER BY VENDORNAME", SqlText.LikeWord(sFilter))
        End Function

        ''' <summary>
        ''' The stock of each item at each outlet of the kinds given (all outlets when strnscode is
        ''' empty): the sum of its movements there.
        ''' </summary>
        Private Function OutletStock(ByVal sLocTypes As String, ByVal strnscode As String) As DataTable
            Return DataHelper.GetTable("SELECT O.OUC_DESC, I.ITEMNAME, I.ITEM_TYPE, SUM(M.LLN_QTY) AS LLN_STOCK FROM LL_STOCK_MOVEMENT M " &
                "JOIN LL_ITEM I ON I.ITEMCODE = M.ITEMCODE JOIN OUTLET O ON O.OU_CODE = M.LLM_LOCCODE " &
                "WHERE M.LLM_LOCTYPE IN (" & sLocTypes & ") AND (@p0 = '' OR M.LLM_LOCCODE = @p0) GROUP BY O.OUC_DESC, I.ITEMCODE, I.ITEMNAME, I.ITEM_TYPE ORDER BY O.OUC_DESC, I.ITEMNAME",
                SqlText.Str(strnscode))
        End Function

    End Class

End Namespace
