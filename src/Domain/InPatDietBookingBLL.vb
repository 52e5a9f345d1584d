Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatDietBookingBLL

        ''' <summary>Diet types whose name or alias holds the word, of the supply time csCode and of the diet group dg_Code when given.</summary>
        Public Function GetDietGroupCombList(ByVal searchval As String, ByVal dg_Code As String, ByVal csCode As String) As DataTable
            Dim values As New List(Of Object) From {"%" & If(searchval, "").ToUpper() & "%"}
            Dim sql As String = "SELECT T.DT_CODE AS DietCode, T.DTC_DESC AS DietDesc, NVL(T.DTC_ALIAS, '') AS DietAlias FROM DIET_TYPE T " &
                "LEFT JOIN DIET_SUPPLY_TIME S ON S.CS_CODE = T.CS_CODE WHERE (UPPER(T.DTC_DESC) LIKE @p0 OR UPPER(NVL(T.DTC_ALIAS, ' ')) LIKE @p0)"
            If Not String.IsNullOrEmpty(csCode) Then
                values.Add(csCode)
                sql &= " AND T.CS_CODE = @p" & (values.Count - 1)
            End If
            If Not String.IsNullOrEmpty(dg_Code) Then
                values.Add(dg_Code)
                sql &= " AND S.DG_CODE = @p" & (values.Count - 1)
            End If
            Return DataHelper.GetTable(sql & " ORDER BY T.DTC_DESC", values.ToArray())
        End Function

        ''' <summary>The diet groups whose name or alias contains the search.</summary>
        Public Function GetDietGroupList(ByVal searchval As String) As DataTable
            Return DataHelper.GetTable("SELECT DG_CODE, DGC_DESC, DGC_ALIAS FROM DIET_GROUP WHERE UPPER(DGC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' OR UPPER(DGC_ALIAS) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY DGC_DESC", searchval)
        End Function

        ''' <summary>The diet types (served at the supply time csCode, when given) whose name or alias holds searchval.</summary>
        Public Function GetDietTypeList(ByVal searchval As String, ByVal csCode As String) As DataTable
            Return DataHelper.GetTable("SELECT DT_CODE AS DietCode, DTC_DESC AS DietDesc, DTC_ALIAS AS DietAlias FROM DIET_TYPE " &
                "WHERE (UPPER(DTC_DESC) LIKE @p0 OR UPPER(DTC_ALIAS) LIKE @p0) AND (@p1 = '' OR NVL(CS_CODE, '') = '' OR CS_CODE = @p1) ORDER BY DTC_DESC",
                SqlText.LikeWord(searchval), SqlText.Str(csCode))
        End Function

        ''' <summary>Extra food items whose name or alias holds the word, of the diet group and supply time when given (items without one serve all).</summary>
        Public Function GetExtraFoodTypeList(ByVal searchval As String, ByVal value2 As String, ByVal dgcode As String, ByVal csCode As String) As DataTable
            Dim values As New List(Of Object) From {"%" & If(searchval, "").ToUpper() & "%"}
            Dim sql As String = "SELECT FI_CODE AS FdCode, FIC_DESC AS FdDesc, NVL(FIC_ALIAS, '') AS FdAlias FROM FOOD_ITEM WHERE (UPPER(FIC_DESC) LIKE @p0 OR UPPER(NVL(FIC_ALIAS, ' ')) LIKE @p0)"
            If Not String.IsNullOrEmpty(dgcode) Then
                values.Add(dgcode)
                sql &= " AND (DG_CODE IS NULL OR DG_CODE = @p" & (values.Count - 1) & ")"
            End If
            If Not String.IsNullOrEmpty(csCode) Then
                values.Add(csCode)
                sql &= " AND (CS_CODE IS NULL OR CS_CODE = @p" & (values.Count - 1) & ")"
            End If
            Return DataHelper.GetTable(sql & " ORDER BY FIC_DESC", values.ToArray())
        End Function

        ''' <summary>
        ''' The supply times whose name holds searchval: of the diet group dgCode (or of every group),
        ''' when it is given; those at which the diet type dietCode is served, when it is given.
        ''' </summary>
        Public Function GetSupplyTimeList(ByVal searchval As String, ByVal dietCode As String, ByVal value3 As String, ByVal dgCode As String) As DataTable
            Return DataHelper.GetTable("SELECT S.CS_CODE AS SuplyCode, S.CSC_DESC AS SuplyTimDesc FROM DIET_SUPPLY_TIME S WHERE UPPER(S.CSC_DESC) LIKE @p0 " &
                "AND (@p1 = '' OR NVL(S.DG_CODE, '') = '' OR S.DG_CODE = @p1) " &
                "AND (@p2 = '' OR EXISTS (SELECT 1 FROM DIET_TYPE T WHERE T.DT_CODE = @p2 AND (NVL(T.CS_CODE, '') = '' OR T.CS_CODE = S.CS_CODE))) ORDER BY S.CS_CODE",
                SqlText.LikeWord(searchval), SqlText.Str(dgCode), SqlText.Str(dietCode))
        End Function

        ''' <summary>The supply lines of the diet booking, with the names of their group, supply time, diet type and extra food.</summary>
        Public Function LoadDietDetails(ByVal value1 As Object) As DataTable
            Return DataHelper.GetTable("SELECT DATE_FORMAT(D.DBD_DATE, '%d/%m/%Y') AS DBDDATE, D.DG_CODE, G.DGC_DESC, D.CS_CODE, S.CSC_DESC, T.DTC_DESC, F.FIC_DESC, " &
                "NVL(D.DBC_STOP, 'N') AS DBC_STOP, NVL(D.DBC_CANCEL, 'N') AS DBC_CANCEL, D.DBC_APPROVED AS Approved FROM DIET_BOOKING_DETAIL D " &
                "LEFT JOIN DIET_GROUP G ON G.DG_CODE = D.DG_CODE LEFT JOIN DIET_SUPPLY_TIME S ON S.CS_CODE = D.CS_CODE " &
                "LEFT JOIN DIET_TYPE T ON T.DT_CODE = D.DT_CODE LEFT JOIN FOOD_ITEM F ON F.FI_CODE = D.FI_CODE " &
                "WHERE D.DB_SLNO = @p0 ORDER BY D.DBD_DATE, D.DG_CODE, D.CS_CODE", SqlText.Str(value1))
        End Function

        ''' <summary>The diet bookings of the patient (of the admission, when given), the first booked first.</summary>
        Public Function LoadDietmasterDetails(ByVal inPatDietBookingDto As InPatDietBookingDto) As DataTable
            Return DataHelper.GetTable("SELECT DB_SLNO AS DietSlno, DBD_FROMDATE AS BOOKEDFROMDATE, NVL(DBC_CANCEL, 'N') AS DBC_CANCEL FROM DIET_BOOKING " &
                "WHERE PT_NO = @p0 AND (@p1 = '' OR IP_NO = @p1) ORDER BY DBD_FROMDATE, DB_SLNO",
                SqlText.Str(inPatDietBookingDto.PatientNo), SqlText.Str(inPatDietBookingDto.InPatNo))
        End Function

        ''' <summary>The stopped supply lines of the patient's diet bookings (of the admission and of OP or IP, when given).</summary>
        Public Function LoadDietStopDetails(ByVal sPatientNo As String, ByVal visitIpNo As String, ByVal oPIP As String) As DataTable
            Return DataHelper.GetTable("SELECT DATE_FORMAT(D.DBD_DATE, '%d/%m/%Y') AS DBD_DATE, B.DBC_TYPE, T.DTC_DESC, S.CSC_DESC FROM DIET_BOOKING_DETAIL D " &
                "JOIN DIET_BOOKING B ON B.DB_SLNO = D.DB_SLNO LEFT JOIN DIET_TYPE T ON T.DT_CODE = D.DT_CODE LEFT JOIN DIET_SUPPLY_TIME S ON S.CS_CODE = D.CS_CODE " &
                "WHERE B.PT_NO = @p0 AND (@p1 = '' OR B.IP_NO = @p1) AND (@p2 = '' OR B.DBC_OPIP = @p2) AND D.DBC_STOP = 'Y' ORDER BY D.DBD_DATE, D.CS_CODE",
                SqlText.Str(sPatientNo), SqlText.Str(visitIpNo), SqlText.Str(oPIP))
        End Function

        ''' <summary>The NPO / no food starts and stops of the patient (of the admission and of OP or IP, when given), the first first.</summary>
        Public Function LoadNpoDetails(ByVal sPatientNo As String, ByVal visitIpNo As String, ByVal oPIP As String) As DataTable
            Return DataHelper.GetTable("SELECT SDD_DATE, NVL(SDC_NPO, 'N') AS SDC_NPO, NVL(SDC_RESTART, 'N') AS SDC_RESTART FROM NPO_DETAIL " &
                "WHERE PT_NO = @p0 AND (@p1 = '' OR IP_NO = @p1) AND (@p2 = '' OR SDC_OPIP = @p2) ORDER BY SDD_DATE",
                SqlText.Str(sPatientNo), SqlText.Str(visitIpNo), SqlText.Str(oPIP))
        End Function

    End Class

End Namespace
