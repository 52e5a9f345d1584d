Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Lists dosage frequencies for prescribing, with dose count, first dose time and quantity.
    ''' </summary>
    Public Class FrequencyBLL

        ''' <summary>
        ''' Matching and ordering always use DSC_ALIAS, even when the regional alias is shown in its
        ''' place. A Nothing word becomes "" through &amp; "", so the pattern is %% and every
        ''' frequency matches.
        ''' </summary>
        Public Function GetFrequencies(ByVal doCode As String, ByVal bFavourite As Boolean, ByVal sWord As String, ByVal consultType As String, ByVal prescRegLang As String) As DataTable
            ' Frequencies whose alias holds the word; bFavourite: only the doctor's favourites. The regional
            ' alias when prescRegLang is "Y".
            Return DataHelper.GetTable("SELECT Q.DS_CODE, " & If(prescRegLang = "Y", "NVL(Q.DSC_REGALIAS, Q.DSC_ALIAS)", "Q.DSC_ALIAS") & " AS DSC_ALIAS, Q.FM_CODE, " &
                "Q.DSN_DOSAGECOUNT AS dosagecount, Q.DSC_FIRSTDOSE AS firstDoseTime, Q.DSN_QTY AS Qty, Q.DSC_ONETIMEONLY FROM DOSAGE_FREQUENCY Q " &
                "WHERE UPPER(Q.DSC_ALIAS) LIKE CONCAT('%', UPPER(@p0), '%')" & If(bFavourite, " AND Q.DS_CODE IN (SELECT DS_CODE FROM FREQUENCY_FAV WHERE DO_CODE = @p1)", "") &
                " ORDER BY Q.DSC_ALIAS", sWord & "", doCode & "")
        End Function

    End Class

End Namespace
