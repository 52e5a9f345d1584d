Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientFileBLL

        Public Sub DeletePatientFile(ByVal fileid As String, ByVal ptno As String)
            DataHelper.Execute("DELETE FROM PATIENT_FILE WHERE PFILEID = @p0 AND PT_NO = @p1", fileid & "", ptno & "")
        End Sub

        ''' <summary>The HTTP base (SFC_HTTPPATH) under which the patient's scanned files are served, and the FTP store (path and sign-in) that keeps them.</summary>
        Public Function GetScannedFilePath(ByVal patientNo As String) As DataTable
            Return DataHelper.GetTable("SELECT SFC_HTTPPATH, SFN_PATHID, SFC_FTPPATH, SFC_FTPPATHUSNAME, SFC_FTPPATHPWD FROM SCANNED_FILE_PATH WHERE PT_NO = @p0", patientNo)
        End Function

        ''' <summary>
        ''' The patient's files of one category (PHY_FILE), or of every category when none is
        ''' given, oldest first, with their category (PHYSLNO, PHY_DESC).
        ''' </summary>
        Public Function Loadfile(ByVal pT_NO As String, ByVal hidphyslno As String) As DataTable
            Return DataHelper.GetTable("SELECT F.PFILEID, F.FILENAME, F.FTPFILENAME, F.FILESIZE, F.FILETYPE, F.DOCDATE, F.DESCRIPTION, F.EDITDATE, F.PHY_SLNO AS PHYSLNO, C.PHC_DESC AS PHY_DESC" &
                " FROM PATIENT_FILE F LEFT JOIN PHY_FILE C ON C.PHY_SLNO = F.PHY_SLNO WHERE F.PT_NO = @p0" &
                If(String.IsNullOrEmpty(hidphyslno), " AND F.PHY_SLNO IS NOT NULL", " AND F.PHY_SLNO = @p1") & " ORDER BY F.PFILEID", pT_NO, hidphyslno)
        End Function

        ''' <summary>The patient's nursing-station case sheets: the files of folder NS_IPCaseSheet.</summary>
        Public Function LoadNSCaseSheet(ByVal pT_NO As String) As DataTable
            Return DataHelper.GetTable("SELECT PFILEID, FILENAME, FTPFILENAME, FILESIZE, FILETYPE, DOCDATE, DESCRIPTION, EDITDATE FROM PATIENT_FILE WHERE PT_NO = @p0 AND PFC_FOLDER = 'NS_IPCaseSheet' ORDER BY PFILEID", pT_NO)
        End Function

    End Class

End Namespace
