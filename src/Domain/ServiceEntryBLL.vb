Namespace Cylaza.Mediware.CAS.Domain

    Public Class ServiceEntryBLL

        ''' <summary>The discount authorities; searchStr is the page's given condition on DISCOUNTAUTHORITY.</summary>
        Public Function GetDiscountAuthlist(ByVal searchStr As String) As DataTable
            Return DataHelper.GetTable("SELECT DISCOUNTAUTHORITY.DA_CODE AS AuthCode, DISCOUNTAUTHORITY.DAC_DESC AS AuthDesc FROM DISCOUNTAUTHORITY" &
                If(String.IsNullOrWhiteSpace(searchStr), "", " WHERE " & searchStr) & " ORDER BY DISCOUNTAUTHORITY.DAC_DESC")
        End Function

        ''' <summary>The discount categories; searchStr is the page's given condition on DCC_DESC.</summary>
        Public Function GetDiscountCategList(ByVal searchStr As String) As DataTable
            Return DataHelper.GetTable("SELECT DC_CODE AS AuthCode, DCC_DESC AS AuthDesc FROM DISCOUNT_CATEGORY" &
                If(String.IsNullOrWhiteSpace(searchStr), "", " WHERE " & searchStr) & " ORDER BY DCC_DESC")
        End Function

        ''' <summary>The equipment of the hospital whose name holds the word, by name.</summary>
        Public Function GetEquipmentlist(ByVal sWord As String, ByVal hoCode As String) As DataTable
            Return DataHelper.GetTable("SELECT EQ_CODE, EQ_NAME FROM EQUIPMENT WHERE EQ_NAME LIKE @p0 AND MH_CODE = @p1 ORDER BY EQ_NAME", "%" & sWord & "%", hoCode)
        End Function

        ''' <summary>Equipment procedures whose name or alias holds the word, insured when the scheme scode covers them.</summary>
        Public Function GetEquipProListByProDesc(ByVal procedureName As String, ByVal scode As String, ByVal rccode As String, ByVal hoCode As String) As DataTable
            Return ProcedureRows(procedureName, scode, hoCode, " AND P.PDC_EQUIPMENT = 'Y'")
        End Function

        ''' <summary>Procedures whose name, alias or CPT code holds the word, with rate, tax and discount, insured when the scheme resCode covers them.</summary>
        Public Function GetMultiProListByProDesc(ByVal procedureName As String, ByVal resCode As String, ByVal repCode As String, ByVal hoCode As String, ByVal value5 As String, ByVal schemeNameDisplay As String) As DataTable
            Return ProcedureRows(procedureName, resCode, hoCode, "")
        End Function

        ''' <summary>The procedures of the package pKCODE whose name holds the word; value6 "Y" keeps the equipment ones.</summary>
        Public Function GetMultiProListByProDescPK(ByVal iPNO As String, ByVal pKCODE As String, ByVal procedureName As String, ByVal hoCode As String, Optional ByVal value5 As String = "", Optional ByVal value6 As String = "") As DataTable
            Dim extra As String = " AND P.PD_CODE IN (SELECT K.PD_CODE FROM PACKAGE_PROCEDURE K WHERE K.PK_CODE = @p3)"
            If value6 = "Y" Then extra &= " AND P.PDC_EQUIPMENT = 'Y'"
            Return ProcedureRows(procedureName, "", hoCode, extra, If(pKCODE, ""))
        End Function

        Private Function ProcedureRows(ByVal word As String, ByVal schemeCode As String, ByVal hoCode As String, ByVal extra As String, ParamArray more() As Object) As DataTable
            Dim values As New List(Of Object) From {"%" & If(word, "").ToUpper() & "%", If(schemeCode, ""), If(hoCode, "")}
            values.AddRange(more)
            Return DataHelper.GetTable("SELECT P.PD_CODE AS ProCode, P.PDC_DESC AS ProDesc, NVL(P.PDC_ALIAS, '') AS ProAlias, P.PDC_CPTCODE AS CptCode, " &
                "(SELECT MAX(R.PDN_RATE) FROM PROCEDURE_RATE R WHERE R.PD_CODE = P.PD_CODE AND R.MH_CODE = @p2) AS ProRate, " &
                "CASE WHEN EXISTS (SELECT 1 FROM SCHEME_PROCEDURE S WHERE S.PD_CODE = P.PD_CODE AND S.SCHEMECODE = @p1) THEN 'Y' ELSE 'N' END AS insured, " &
                "P.DA_CODE, P.DC_CODE, A.DAC_DESC AS DisAuthority, DC.DCC_DESC AS DisCategory, NVL(P.PDC_RATEDIT, 'N') AS PDC_RATEDIT, " &
                "P.TX_CODE, T.TXC_DESC, T.TXN_PURPER, T.TXN_SALPER, T.TXN_MRPPER, T.TXC_SPLITPER AS TAXSPLITPER, C.PCC_DESC, P.PDC_HOUR, P.PDC_MINHOUR " &
                "FROM PROCEDURES P LEFT JOIN PROCEDURE_CATEGORY C ON C.PC_CODE = P.PC_CODE LEFT JOIN DISCOUNTAUTHORITY A ON A.DA_CODE = P.DA_CODE " &
                "LEFT JOIN DISCOUNT_CATEGORY DC ON DC.DC_CODE = P.DC_CODE LEFT JOIN TAX T ON T.TX_CODE = P.TX_CODE " &
                "WHERE NVL(P.PDC_STATUS, 'Y') = 'Y' AND (UPPER(P.PDC_DESC) LIKE @p0 OR UPPER(NVL(P.PDC_ALIAS, ' ')) LIKE @p0 OR UPPER(NVL(P.PDC_CPTCODE, ' ')) LIKE @p0)" &
                extra & " ORDER BY P.PDC_DESC", values.ToArray())
        End Function

    End Class

End Namespace
