Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhyFileBLL

        ''' <summary>
        ''' The file categories (PHY_FILE) that hold files of the patient, active ones only when
        ''' sActive is "Y", and the one category when physlno is not 0.
        ''' </summary>
        Public Function GetPhyFileCategory(ByVal sActive As String, ByVal patientNo As String, ByVal physlno As Integer, ByVal value4 As Boolean, ByVal value5 As Boolean, ByVal value6 As String) As DataTable
            Return DataHelper.GetTable("SELECT C.PHY_SLNO, C.PHC_DESC, C.PHC_FOLDERNAME FROM PHY_FILE C WHERE EXISTS (SELECT 1 FROM PATIENT_FILE F WHERE F.PHY_SLNO = C.PHY_SLNO AND F.PT_NO = @p0)" &
                If(sActive = "Y", " AND C.PHC_ACTIVE = 'Y'", "") & If(physlno <> 0, " AND C.PHY_SLNO = @p1", "") & " ORDER BY C.PHC_DESC", patientNo, physlno.ToString())
        End Function

        ''' <summary>The folder of a file category: its folder name when value2 is "Y", else its description; "" when there is none.</summary>
        Public Function GetPhyFolderName(ByVal hidphyslno As Object, ByVal value2 As String) As String
            Dim value As Object = DataHelper.GetScalar("SELECT CASE WHEN @p1 = 'Y' THEN PHC_FOLDERNAME ELSE PHC_DESC END FROM PHY_FILE WHERE PHY_SLNO = @p0", Convert.ToString(hidphyslno), value2)
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString()
        End Function

    End Class

End Namespace
