Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSPatientSearchBLL

        ''' <summary>The salutations whose alias holds the word, in their order.</summary>
        Public Function GetSalutaionList(ByVal userCode As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SA_CODE AS salcode, SAC_ALIAS AS Salname FROM SALUTATION WHERE SAC_ALIAS LIKE @p0 ORDER BY SAN_ORDER, SAC_ALIAS", "%" & sWord & "%")
        End Function

        Public Function GetVisitDoctorName(ByVal pt_no As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
