Namespace Cylaza.Mediware.CAS.Domain

    Public Class TheaterBLL

        Public Function GetDiagnosisatAdmittime(ByVal ptNo As String, ByVal ipNo As String) As Object
            Throw New NotImplementedException()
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

        Public Function Getoutlets(ByVal value1 As String, ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPendingApprovalRequestsAsDT() As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPendingPostPoneRequests(ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPendingReleaseRequest(ByVal mhCode As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetResourcesForTimePeriod(ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
