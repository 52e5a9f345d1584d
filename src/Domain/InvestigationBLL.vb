Namespace Cylaza.Mediware.CAS.Domain

    Public Class InvestigationBLL

        Public Function AddRemoveFavourites(ByVal pdCode As String, ByVal doCode As String, ByVal sMode As String, ByVal consultType As String, ByVal coCode As String) As Boolean
            Throw New NotImplementedException()
        End Function

        ''' <summary>The procedure groups of a type (all types when value1 is empty) whose name contains the word.</summary>
        Public Function GetGroupwiseProcedures(ByVal value1 As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT PG_CODE, PGC_DESC FROM PROCEDURE_GROUP WHERE (NVL(@p0, '') = '' OR PGC_TYPE = @p0) AND UPPER(PGC_DESC) LIKE '%' || UPPER(NVL(@p1, '')) || '%' ORDER BY PGC_DESC", value1, sWord)
        End Function

        Public Function GetOutsideProcedure(ByVal doCode As String, ByVal value2 As String, ByVal value3 As String, ByVal value4 As String, ByVal fromOPDate As Object, ByVal toOPDate As Date, ByVal value7 As Integer, ByVal nSCode As String, ByVal value9 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetResultAlerts(ByVal doCode As String, ByVal value2 As String, ByVal pt_no As String, ByVal ns_Code As String, ByVal ouCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>How many lab reports (BMC_SLNO) of the doctor's patients are ready and not yet viewed by the doctor;
        ''' value2, when given, keeps those of one patient.</summary>
        Public Function GetResultCount(ByVal doCode As String, ByVal value2 As String, ByVal value3 As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(DISTINCT BMC_SLNO) FROM LAB_RESULT WHERE DO_CODE = @p0 AND NVL(BMC_DOCVIEWED, 'N') = 'N' AND (NVL(@p1, '') = '' OR PT_NO = @p1)", doCode, value2))
        End Function

        Public Function GetResults(ByVal doCode As String, ByVal pt_no As String, ByVal value3 As String, ByVal value4 As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal status As Integer, ByVal nSCode As String, ByVal value9 As String, ByVal value10 As Object, ByVal value11 As String, ByVal value12 As Object, ByVal value13 As String, ByVal value14 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>Nursing procedures whose name or alias holds the word.</summary>
        Public Function LoadNursProcedures(ByVal searchVal As String, ByVal ouCode As String) As DataTable
            Return DataHelper.GetTable("SELECT PD_CODE, PDC_DESC, NVL(PDC_ALIAS, '') AS PDC_ALIAS FROM PROCEDURES WHERE PDC_NURSEPROC = 'Y' AND NVL(PDC_STATUS, 'Y') = 'Y' " &
                "AND (UPPER(PDC_DESC) LIKE @p0 OR UPPER(NVL(PDC_ALIAS, ' ')) LIKE @p0) ORDER BY PDC_DESC", "%" & If(searchVal, "").ToUpper() & "%")
        End Function

        ''' <summary>Active procedures whose name or alias holds the word (value2 "ALL": of every kind; else the physiotherapy ones).</summary>
        Public Function LoadProcedureForFavourite(ByVal doCode As String, ByVal value2 As String, ByVal sWord As String, ByVal value4 As Boolean, ByVal value5 As String, ByVal value6 As String) As DataTable
            Return DataHelper.GetTable("SELECT PD_CODE, PDC_DESC, PDC_ALIAS FROM PROCEDURES WHERE NVL(PDC_STATUS, 'Y') = 'Y' " &
                "AND (UPPER(PDC_DESC) LIKE @p0 OR UPPER(NVL(PDC_ALIAS, ' ')) LIKE @p0)" & If(value2 = "ALL", "", " AND PDC_PHYSIO = 'Y'") & " ORDER BY PDC_DESC",
                "%" & If(sWord, "").ToUpper() & "%")
        End Function

    End Class

End Namespace
