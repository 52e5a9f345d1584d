Namespace Cylaza.Mediware.CAS.Domain

    Public Class LinesAndTubesCareBLL

        ''' <summary>
        ''' The active doctors, or the active nurses when userMode is "N", that sFilter (given SQL starting
        ''' with "AND", on DOCTOR's Doc_Name/Do_Code or NURSE's NR_NAME/NR_SLNO) keeps, as Do_Code and Doc_Name.
        ''' </summary>
        Public Function GetDoctorsList(ByVal sFilter As String, ByVal userMode As String) As DataTable
            If userMode = "N" Then
                Return DataHelper.GetTable("SELECT NR_SLNO AS Do_Code, NR_NAME AS Doc_Name FROM NURSE WHERE NVL(NR_ACTIVE, 'Y') = 'Y' " & sFilter & " ORDER BY NR_NAME")
            End If
            Return DataHelper.GetTable("SELECT DO_CODE AS Do_Code, DOC_NAME AS Doc_Name FROM DOCTOR WHERE NVL(DOC_STATUS, 'Y') = 'Y' " & sFilter & " ORDER BY DOC_NAME")
        End Function

    End Class

End Namespace
