Namespace Cylaza.Mediware.CAS.Domain

    Public Class HouseKeepingBLL

        ''' <summary>The departments whose name holds sFilter.</summary>
        Public Function GetDepartment(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT DP_CODE, DPC_DESC FROM DEPARTMENT WHERE UPPER(DPC_DESC) LIKE @p0 ORDER BY DPC_DESC", SqlText.LikeWord(sFilter))
        End Function

        ''' <summary>
        ''' The employees of a module (value1, e.g. "HK"; all when empty) and department (value2; all when
        ''' empty) that the condition value3 (given SQL on EMPLOYEE, starting with "and") keeps, as
        ''' EMPCODE and EMPNAME.
        ''' </summary>
        Public Function GetEmployee(ByVal value1 As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            Return DataHelper.GetTable("SELECT EM_CODE AS EMPCODE, EMC_NAME AS EMPNAME FROM EMPLOYEE WHERE (NVL(@p0, '') = '' OR EMC_MODULE = @p0) AND (NVL(@p1, '') = '' OR DP_CODE = @p1) " & value3 & " ORDER BY EMC_NAME", value1, value2)
        End Function

        ''' <summary>
        ''' The housekeeping locations (only value2, when given) whose name holds value1, each with
        ''' its STATUS, Active or Inactive. value1 comes with its quotes doubled, as for SQL text.
        ''' </summary>
        Public Function RetriveHKLocation(ByVal value1 As String, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT HL_CODE, HLC_LOCATION, CASE WHEN NVL(HLC_STATUS, 'Y') = 'Y' THEN 'Active' ELSE 'Inactive' END AS STATUS " &
                "FROM HK_LOCATION WHERE (@p0 = '' OR HL_CODE = @p0) AND UPPER(HLC_LOCATION) LIKE @p1 ORDER BY HLC_LOCATION",
                SqlText.Str(value2), SqlText.LikeWord(SqlText.Str(value1).Replace("''", "'")))
        End Function

    End Class

End Namespace
