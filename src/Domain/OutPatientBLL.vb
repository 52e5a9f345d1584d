Namespace Cylaza.Mediware.CAS.Domain

    Public Class OutPatientBLL

        Public Function GetEmpanelledAdmitList(ByVal doCode As String, ByVal fromDt As Object, ByVal toDt As Date, ByVal value4 As String, ByVal value5 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetEmpanelledPatientProgressNotes(ByVal pTNo As String, ByVal eacSlno As String, ByVal docCode As String, ByVal value4 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmpanelledRequestList(ByVal doCode As String, ByVal fromDt As Object, ByVal toDt As Date, ByVal value4 As String, ByVal value5 As String) As Object
            Throw New NotImplementedException()
        End Function

        ''' <summary>The insurance queries that wait for the doctor's answer.</summary>
        Public Function GetInsuranceQuery(ByVal callFrom As String, ByVal doCode As String, ByVal value3 As String) As DataTable
            Return DataHelper.GetTable("SELECT IQ_SLNO, PT_NO, DO_CODE, IQC_QUERY FROM INSURANCE_QUERY WHERE DO_CODE = @p0 AND IQC_STATUS = 'P' ORDER BY IQ_SLNO", doCode)
        End Function

        Public Function GetOutPatientList(ByVal doCode As String, ByVal docLstDate As Date, ByVal stToDate As Date, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal triageCat As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The pending requests of the hospital to stop a consultation on the day sDate (dd/MM/yyyy).</summary>
        Public Function GetStopConsultationDet(ByVal hoCode As Object, ByVal sDate As String) As DataTable
            Return DataHelper.GetTable("SELECT SC_SLNO, DO_CODE, PT_NO, SCD_DATE FROM OP_STOP_CONSULT_REQUEST WHERE MH_CODE = @p0 AND SCC_STATUS = 'P' " &
                "AND SCD_DATE >= TO_DATE(@p1, 'dd/MM/yyyy') AND SCD_DATE < TO_DATE(@p1, 'dd/MM/yyyy') + INTERVAL 1 DAY ORDER BY SC_SLNO", hoCode, sDate)
        End Function

    End Class

End Namespace
