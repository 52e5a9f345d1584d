Namespace Cylaza.Mediware.CAS.Domain

    Public Class DischargeSummaryBLL

        Public Sub DeletePatientFile(ByVal fileid As String)
            DataHelper.Execute("DELETE FROM DISCHARGE_SUMMARY_FILE WHERE DSF_SLNO = @p0", fileid & "")
        End Sub

        ''' <summary>The departments (of the hospital mhCode when given) whose name contains the filter.</summary>
        Public Function GetDischargeSummaryDept(ByVal sFilter As String, ByVal mhCode As String) As DataTable
            Return DataHelper.GetTable("SELECT DP_CODE, DPC_DESC FROM DEPARTMENT WHERE UPPER(DPC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' AND (NVL(@p1, '') = '' OR MH_CODE = @p1) ORDER BY DPC_DESC", sFilter, mhCode)
        End Function

        ''' <summary>The employees (of department value2 when given) whose name contains the word.</summary>
        Public Function GetEmployeMaster(ByVal sWord As String, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT EM_CODE, EMC_NAME FROM EMPLOYEE WHERE UPPER(EMC_NAME) LIKE '%' || UPPER(NVL(@p0, '')) || '%' AND (NVL(@p1, '') = '' OR DP_CODE = @p1) ORDER BY EMC_NAME", sWord, value2)
        End Function

        ''' <summary>The active referral (outside) doctors whose name holds the word, of the referral hospital when one is given.</summary>
        Public Function GetReffDoctors(ByVal sWord As String, ByVal rhCode As String) As DataTable
            Return DataHelper.GetTable("SELECT RD_CODE AS DoCode, RDC_NAME AS DocName FROM REF_DOCTOR WHERE NVL(RDC_STATUS, 'Y') = 'Y' AND RDC_NAME LIKE @p0" &
                If(String.IsNullOrEmpty(rhCode), "", " AND RH_CODE = @p1") & " ORDER BY RDC_NAME", "%" & sWord & "%", rhCode)
        End Function

        ''' <summary>
        ''' The discharge summary templates of a department (all when sDpcode is empty) whose name
        ''' contains the word; only the active ones (DTC_STATUS Y) when sActiveOnly is "Y".
        ''' </summary>
        Public Function GetTemplateDesc(ByVal sDpcode As String, ByVal sWord As String, ByVal sActiveOnly As String, ByVal value4 As Boolean) As DataTable
            Return DataHelper.GetTable("SELECT DTN_NO, DTC_NAME, DTC_STATUS FROM DISCHARGE_TEMPLATE WHERE (NVL(@p0, '') = '' OR DP_CODE = @p0) AND UPPER(DTC_NAME) LIKE '%' || UPPER(NVL(@p1, '')) || '%' AND (NVL(@p2, 'N') <> 'Y' OR DTC_STATUS = 'Y') ORDER BY DTC_NAME", sDpcode, sWord, sActiveOnly)
        End Function

        ''' <summary>The patient's files of the discharge summary (PATIENT_FILE.DS_SLNO), oldest first, with their category.</summary>
        Public Function Loadfile(ByVal pT_NO As String, ByVal dsslno As String) As DataTable
            Return DataHelper.GetTable("SELECT F.PFILEID, F.FILENAME, F.FTPFILENAME, F.FILESIZE, F.FILETYPE, F.DOCDATE, F.DESCRIPTION, F.EDITDATE, F.PHY_SLNO AS PHYSLNO, C.PHC_DESC AS PHY_DESC" &
                " FROM PATIENT_FILE F LEFT JOIN PHY_FILE C ON C.PHY_SLNO = F.PHY_SLNO WHERE F.PT_NO = @p0 AND F.DS_SLNO = @p1 ORDER BY F.PFILEID", pT_NO, dsslno)
        End Function

    End Class

End Namespace
