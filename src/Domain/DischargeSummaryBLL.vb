Namespace Cylaza.Mediware.CAS.Domain

    Public Class DischargeSummaryBLL

        Public Sub DeletePatientFile(ByVal fileid As String)
            Throw New NotImplementedException()
        End Sub

        Public Function GetDischargeSummaryDept(ByVal sFilter As String, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmployeMaster(ByVal sWord As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The active referral (outside) doctors whose name holds the word, of the referral hospital when one is given.</summary>
        Public Function GetReffDoctors(ByVal sWord As String, ByVal rhCode As String) As DataTable
            Return DataHelper.GetTable("SELECT RD_CODE AS DoCode, RDC_NAME AS DocName FROM REF_DOCTOR WHERE NVL(RDC_STATUS, 'Y') = 'Y' AND RDC_NAME LIKE @p0" &
                If(String.IsNullOrEmpty(rhCode), "", " AND RH_CODE = @p1") & " ORDER BY RDC_NAME", "%" & sWord & "%", rhCode)
        End Function

        Public Function GetTemplateDesc(ByVal sDpcode As String, ByVal sWord As String, ByVal sActiveOnly As String, ByVal value4 As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Loadfile(ByVal pT_NO As String, ByVal dsslno As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
