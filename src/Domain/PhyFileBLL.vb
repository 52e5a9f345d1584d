Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhyFileBLL

        Public Function GetPhyFileCategory(ByVal value1 As String, ByVal patientNo As String, ByVal value3 As Integer, ByVal value4 As Boolean, ByVal value5 As Boolean, ByVal value6 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The folder of a file category: its folder name when value2 is "Y", else its description; "" when there is none.</summary>
        Public Function GetPhyFolderName(ByVal hidphyslno As Object, ByVal value2 As String) As String
            Dim value As Object = DataHelper.GetScalar("SELECT CASE WHEN @p1 = 'Y' THEN PHC_FOLDERNAME ELSE PHC_DESC END FROM PHY_FILE WHERE PHY_SLNO = @p0", Convert.ToString(hidphyslno), value2)
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString()
        End Function

    End Class

End Namespace
