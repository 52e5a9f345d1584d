Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSProcedureBLL

        ''' <summary>
        ''' The samples of the outlet ouCode (and of the nursing station ns_Code when given) that the
        ''' lab rejected from fromDate to toDate (whole days): the query SampleCount.
        ''' </summary>
        Public Function GetItems(ByVal value1 As String, ByVal value2 As String, ByVal value3 As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal value6 As String, ByVal value7 As String, ByVal value8 As Integer, ByVal querySample As String, ByVal ouCode As String, ByVal ns_Code As String, ByVal value12 As String) As DataTable
            Return DataHelper.GetTable("SELECT SJ_SLNO, PT_NO, BMC_SLNO, SJD_DATE, SJC_REASON FROM SAMPLE_REJECTION WHERE OU_CODE = @p0 AND (@p1 = '' OR NS_CODE = @p1) AND SJD_DATE >= @p2 AND SJD_DATE < @p3 ORDER BY SJ_SLNO",
                ouCode, ns_Code & "", fromDate.Date, toDate.Date.AddDays(1))
        End Function

        ''' <summary>The nursing stations (NURSING_STATION) whose name holds sWord.</summary>
        Public Function GetNursingStations(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT NS_CODE, NSC_DESC, OU_CODE FROM NURSING_STATION WHERE NSC_DESC LIKE @p0 ORDER BY NSC_DESC", "%" & sWord & "%")
        End Function

        ''' <summary>Frequencies whose name holds the word.</summary>
        Public Function GetProcedureFrequencyList(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT FM_CODE, FMC_DESC FROM FREQUENCY WHERE UPPER(FMC_DESC) LIKE @p0 ORDER BY FMC_DESC", "%" & If(sWord, "").ToUpper() & "%")
        End Function

        ''' <summary>The users (of the user group value2 when given) whose login or real name contains the word; Realname falls back to the login name.</summary>
        Public Function GetUsers(ByVal sWord As String, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT US_CODE, USC_NAME, NVL(USC_REALNAME, USC_NAME) AS Realname FROM USERS " &
                "WHERE (UPPER(USC_NAME) LIKE '%' || UPPER(NVL(@p0, '')) || '%' OR UPPER(USC_REALNAME) LIKE '%' || UPPER(NVL(@p0, '')) || '%') AND (NVL(@p1, '') = '' OR UG_CODE = @p1) ORDER BY USC_NAME", sWord, value2)
        End Function

    End Class

End Namespace
