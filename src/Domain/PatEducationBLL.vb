Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatEducationBLL

        Public Function LoadDocuments(ByVal doCode As String, ByVal shareType As PatEducationDto.ShareTypes, ByVal filter As String, ByVal fileType As Object, ByVal value5 As Integer, ByVal value6 As String, ByVal value7 As Integer) As DataTable
            ' Education documents whose subject holds the filter: the doctor's own, or those of the share
            ' type when one is given; each with its files (of fileType when one is given), one row a file.
            Return DataHelper.GetTable("SELECT D.PE_SLNO AS DocSlNo, D.PEC_SUBJECT AS Subject, D.PEC_DESC AS Description, D.DO_CODE AS DoCode, NVL(DR.DOC_NAME, D.DO_CODE) AS DoctorName, D.PED_DATE AS CreatedDate, " &
                "F.PEF_SLNO AS FileSlno, F.PEC_FILETYPE AS FileType, F.PEC_DOCTYPE AS DocType, F.PEC_FILENAME AS FileName, F.PEC_EMBEDLINK AS EmbedLink, F.PEC_FILEDESC AS FileDescription " &
                "FROM PAT_EDU_DOC D LEFT JOIN DOCTOR DR ON DR.DO_CODE = D.DO_CODE LEFT JOIN PAT_EDU_FILE F ON F.PE_SLNO = D.PE_SLNO AND (@p2 = 0 OR F.PEN_FILETYPE = @p2) " &
                "WHERE ((@p1 = 0 AND D.DO_CODE = @p0) OR (@p1 <> 0 AND D.PEN_SHARETYPE = @p1)) AND UPPER(D.PEC_SUBJECT) LIKE CONCAT('%', UPPER(@p3), '%') " &
                "ORDER BY D.PE_SLNO, F.PEF_SLNO", doCode & "", CInt(shareType), CInt(Val(fileType & "")), filter & "")
        End Function

    End Class

End Namespace
