Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        Public Function GetAssesmentPlan(ByVal ipNo As String, ByVal ednType As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The remarks that doctors wrote on the patient (DOC_PATIENT_REMARKS), newest first; docode, when given, keeps that doctor's.</summary>
        Public Function GetDocWisePatientRemarks(ByVal ptNo As String, ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT R.PT_NO, R.DO_CODE, R.DRD_DATE, R.DRC_REMARKS, D.DOC_NAME FROM DOC_PATIENT_REMARKS R LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE " &
                "WHERE R.PT_NO = @p0 AND (@p1 = '' OR R.DO_CODE = @p1) ORDER BY R.DRD_DATE DESC", ptNo, If(docode, ""))
        End Function

        ''' <summary>The patient ptNo (PATIENT).</summary>
        Public Function GetPatientById(ByVal ptNo As String, Optional ByVal value2 As String = "", Optional ByVal visitNo As String = "", Optional ByVal value4 As String = "", Optional ByVal value5 As String = "") As DataTable
            Return DataHelper.GetTable("SELECT P.* FROM PATIENT P WHERE P.PT_NO = @p0", ptNo)
        End Function

        Public Function GetPatientCardListDt(ByVal sFilter1 As String, ByVal indexNo As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientExternalAdmit(ByVal visitNo As String, ByVal docCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientRelations(ByVal sPatiantno As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The expected discharge date (IPD_PREDISDATE) of the patient's in-patient stay visitNo.</summary>
        Public Function LoadApproxDisDate(ByVal ptNo As String, ByVal visitNo As String) As DataTable
            Return DataHelper.GetTable("SELECT IP_NO, IPD_PREDISDATE FROM IPADMISS WHERE PT_NO = @p0 AND IP_NO = @p1", ptNo, visitNo)
        End Function

        Public Sub PatientExternalAdmitCancel(ByVal visitNo As String, ByVal docCode As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub RemoveFlagPatientInfoAccess(ByVal userCode As Object, ByVal hoCode As Object, ByVal value3 As String)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
