Namespace Cylaza.Mediware.CAS.Domain

    Public Class IncidentReportBLL

        ''' <summary>The incident reports of the status reported from fromdate to todate (whole days).</summary>
        Public Function GetIncidentReport(ByVal value1 As String, ByVal fromdate As Date, ByVal todate As Date, ByVal status As String, ByVal value5 As String, ByVal value6 As String, ByVal value7 As String, ByVal value8 As Boolean) As DataTable
            Return DataHelper.GetTable("SELECT IR_SLNO, IRD_DATE, INDSTATUS, IRC_CONCERNEDHOD, IM_CODE, ID_CODE, HL_CODE, IRC_DESC FROM INCIDENT_REPORT " &
                "WHERE IRD_DATE >= @p0 AND IRD_DATE < @p1 AND INDSTATUS = @p2 ORDER BY IRD_DATE", fromdate.Date, todate.Date.AddDays(1), status)
        End Function

        ''' <summary>The incident types of the category code (all when it is empty) whose description holds sWord.</summary>
        Public Function LoadIncidents(ByVal code As String, ByVal sWord As String, ByVal value3 As String) As DataTable
            Return DataHelper.GetTable("SELECT T.ID_CODE, T.IDC_DESC, C.IM_CODE, C.IMC_DESC FROM INCIDENT_TYPE T JOIN INCIDENT_CATEGORY C ON C.IM_CODE = T.IM_CODE " &
                "WHERE (@p0 = '' OR T.IM_CODE = @p0) AND UPPER(T.IDC_DESC) LIKE @p1 ORDER BY T.IDC_DESC", code & "", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The incident categories whose description holds sWord.</summary>
        Public Function LoadIncidentTypes(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT IM_CODE, IMC_DESC FROM INCIDENT_CATEGORY WHERE UPPER(IMC_DESC) LIKE @p0 ORDER BY IMC_DESC", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The hospital's locations whose name holds sWord.</summary>
        Public Function LoadIncidLocations(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT HL_CODE, HLC_LOCATION FROM HOSPITAL_LOCATION WHERE UPPER(HLC_LOCATION) LIKE @p0 ORDER BY HLC_LOCATION", SqlText.LikeWord(sWord))
        End Function

    End Class

End Namespace
