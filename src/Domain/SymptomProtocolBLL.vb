Namespace Cylaza.Mediware.CAS.Domain

    Public Class SymptomProtocolBLL

        Public Function GetSymptomDetails(ByVal sFilter As String) As DataTable
            ' The word may fall anywhere in the description, in any case; a Nothing or empty
            ' filter gives "%%", which matches every described symptom.
            Return DataHelper.GetTable("SELECT SPN_CODE, SPC_DESC FROM SYMPTOM WHERE UPPER(SPC_DESC) LIKE @p0 ORDER BY SPC_DESC", SqlText.LikeWord(sFilter))
        End Function

    End Class

End Namespace
