Namespace Cylaza.Mediware.CAS.Domain

    Public Class MRDRequestChartBLL

        ''' <summary>
        ''' The charts requested from the MRD for the day and not yet out, with the patient, the
        ''' doctor (or who asked) and the outlet; of the doctor, the outlet and the requester when given.
        ''' </summary>
        Public Function LodRequestChartList(ByVal sheduleDate As Date, ByVal doCode As String, ByVal outletCode As String, ByVal requestedBy As String) As DataTable
            Return DataHelper.GetTable("SELECT M.RR_SLNO, M.PTD_DATETIME, M.PT_NO, P.PTC_PTNAME, NVL(A.DOC_NAME, M.RRC_REQUESTEDBY) AS DOC_NAME, O.OUC_DESC" &
                " FROM MRD_CHART_REQUEST M LEFT JOIN PATIENT P ON P.PT_NO = M.PT_NO LEFT JOIN DOCTOR A ON A.DO_CODE = M.DO_CODE LEFT JOIN OUTLET O ON O.OU_CODE = M.OU_CODE" &
                " WHERE M.RRC_STATUS = 'R' AND M.PTD_DATETIME >= @p0 AND M.PTD_DATETIME < @p1" &
                If(String.IsNullOrEmpty(doCode), "", " AND M.DO_CODE = @p2") & If(String.IsNullOrEmpty(outletCode), "", " AND M.OU_CODE = @p3") &
                If(String.IsNullOrEmpty(requestedBy), "", " AND M.RRC_REQUESTEDBY = @p4") & " ORDER BY M.PTD_DATETIME",
                sheduleDate.Date, sheduleDate.Date.AddDays(1), doCode, outletCode, requestedBy)
        End Function

    End Class

End Namespace
