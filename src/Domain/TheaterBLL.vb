Namespace Cylaza.Mediware.CAS.Domain

    Public Class TheaterBLL

        ''' <summary>The diagnosis marked when the patient was admitted under ipNo (Nothing when there is no such admission).</summary>
        Public Function GetDiagnosisatAdmittime(ByVal ptNo As String, ByVal ipNo As String) As Object
            Return DataHelper.GetScalar("SELECT IPC_ADMITDIAGNOSIS FROM IPADMISS WHERE PT_NO = @p0 AND IP_NO = @p1", SqlText.Str(ptNo), SqlText.Str(ipNo))
        End Function

        ''' <summary>
        ''' The active theatre doctors, surgeons ("Y") or anaesthetists ("N"), of the hospital
        ''' (VW_DOCTOR) and of the department when one is given, whose name holds the word.
        ''' </summary>
        Public Function GetDoctorByDepartment(ByVal sSurgeon As String, ByVal hoCode As Object, ByVal dpCode As String, ByVal sWord As Object) As DataTable
            Return DataHelper.GetTable("SELECT A.DO_CODE AS Do_Code, A.DOC_NAME AS Doc_Name FROM DOCTOR A LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE" &
                " WHERE A.DOC_STATUS = 'Y' AND A.DOC_SURGEON = @p0 AND A.DOC_NAME LIKE @p1" &
                " AND EXISTS (SELECT 1 FROM VW_DOCTOR V WHERE V.DO_CODE = A.DO_CODE AND V.MH_CODE = @p2)" &
                If(String.IsNullOrEmpty(dpCode), "", " AND S.DP_CODE = @p3") & " ORDER BY A.DOC_NAME", sSurgeon, "%" & sWord & "%", hoCode, dpCode)
        End Function

        ''' <summary>The outlets of the kind value1 (U: laundry) of the hospital.</summary>
        Public Function Getoutlets(ByVal value1 As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT OU_CODE, OUC_DESC FROM OUTLET WHERE OUC_TYPE = @p0 AND MH_CODE = @p1 ORDER BY OUC_DESC", SqlText.Str(value1), SqlText.Str(hoCode))
        End Function

        ''' <summary>The theatre bookings that wait for approval and are not cancelled.</summary>
        Public Function GetPendingApprovalRequestsAsDT() As DataTable
            Return DataHelper.GetTable("SELECT TB_SLNO, PT_NO, IP_NO, TBD_DATE, TBD_ENDDATE FROM THEATRE_BOOKING WHERE TBC_APPROVED = 'N' AND NVL(TB_CANCEL, 'N') <> 'Y' ORDER BY TBD_DATE")
        End Function

        ''' <summary>The pending requests of the hospital to postpone a surgery.</summary>
        Public Function GetPendingPostPoneRequests(ByVal mhCode As String) As DataTable
            Return DataHelper.GetTable("SELECT P.TP_SLNO, P.TB_SLNO, P.TPD_DATE FROM THEATRE_POSTPONE_REQUEST P WHERE P.MH_CODE = @p0 AND P.TPC_STATUS = 'P' ORDER BY P.TPD_DATE", mhCode)
        End Function

        ''' <summary>The pending requests of the hospital to release a patient from the theatre.</summary>
        Public Function GetPendingReleaseRequest(ByVal mhCode As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            Return DataHelper.GetTable("SELECT R.TR_SLNO, R.TB_SLNO, R.TRD_DATE FROM THEATRE_RELEASE_REQUEST R WHERE R.MH_CODE = @p0 AND R.TRC_STATUS = 'P' ORDER BY R.TRD_DATE", mhCode)
        End Function

        ''' <summary>
        ''' The resources (surgeons SR, anaesthetists AN, nurses SN) of the hospital's coming theatre
        ''' bookings whose time overlaps another booking of the same resource.
        ''' </summary>
        Public Function GetResourcesForTimePeriod(ByVal mhCode As String) As DataTable
            Return DataHelper.GetTable("SELECT R.TB_SLNO, R.DO_CODE, R.NR_SLNO, R.TBC_TYPE, B.TBD_DATE, B.TBD_ENDDATE FROM THEATRE_RESOURCE R JOIN THEATRE_BOOKING B ON B.TB_SLNO = R.TB_SLNO " &
                "WHERE B.MH_CODE = @p0 AND B.TBD_ENDDATE >= SYSDATE AND NVL(B.TB_CANCEL, 'N') <> 'Y' AND EXISTS (SELECT 1 FROM THEATRE_RESOURCE R2 JOIN THEATRE_BOOKING B2 ON B2.TB_SLNO = R2.TB_SLNO " &
                "WHERE R2.TB_SLNO <> R.TB_SLNO AND R2.TBC_TYPE = R.TBC_TYPE AND (R2.DO_CODE = R.DO_CODE OR R2.NR_SLNO = R.NR_SLNO) AND NVL(B2.TB_CANCEL, 'N') <> 'Y' " &
                "AND B2.TBD_DATE < B.TBD_ENDDATE AND B.TBD_DATE < B2.TBD_ENDDATE) ORDER BY R.TB_SLNO", mhCode)
        End Function

    End Class

End Namespace
