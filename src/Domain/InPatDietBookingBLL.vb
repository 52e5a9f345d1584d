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

        Public Function GetDietGroupList(ByVal searchval As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDietTypeList(ByVal searchval As String, ByVal csCode As String) As DataTable
            Throw New NotImplementedException()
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

        Public Function GetSupplyTimeList(ByVal searchval As String, ByVal dietCode As String, ByVal value3 As String, ByVal dgCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDietDetails(ByVal value1 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDietmasterDetails(ByVal inPatDietBookingDto As InPatDietBookingDto) As Object
            Throw New NotImplementedException()
        End Function

        Public Function LoadDietStopDetails(ByVal sPatientNo As String, ByVal visitIpNo As String, ByVal oPIP As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadNpoDetails(ByVal sPatientNo As String, ByVal visitIpNo As String, ByVal oPIP As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
