Namespace Cylaza.Mediware.CAS.Domain

    Public Class DentalOrderingBLL

        ''' <summary>The active dental procedures (PROCEDURES of module DEN) whose name contains the word.</summary>
        Public Function GetActiveProcedures(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT PD_CODE, PDC_DESC, PDC_ALIAS FROM PROCEDURES WHERE PDC_MODULE = 'DEN' AND NVL(PDC_STATUS, 'Y') = 'Y' AND UPPER(PDC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY PDC_DESC", sWord)
        End Function

        ''' <summary>The dental categories whose name contains the word; the inactive ones too only when value2 is "Y".</summary>
        Public Function GetDentalCategories(ByVal sWord As String, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT DC_CODE, DCC_DESC, DCC_ALIAS FROM DENTAL_CATEGORY WHERE (NVL(@p1, 'N') = 'Y' OR NVL(DCC_ACTIVE, 'Y') = 'Y') AND UPPER(DCC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY DCC_DESC", sWord, value2)
        End Function

        ''' <summary>The active dental categories.</summary>
        Public Function GetDentalCategory() As DataTable
            Return DataHelper.GetTable("SELECT DC_CODE, DCC_DESC, DCC_ALIAS FROM DENTAL_CATEGORY WHERE NVL(DCC_ACTIVE, 'Y') = 'Y' ORDER BY DCC_DESC")
        End Function

        ''' <summary>
        ''' The dental procedures (teeth) of the dental category pdcCode whose name contains the word; the
        ''' inactive ones too only when value3 is "Y".
        ''' </summary>
        Public Function GetToothName(ByVal pdcCode As String, ByVal sWord As String, ByVal value3 As String) As DataTable
            Return DataHelper.GetTable("SELECT PD_CODE, PDC_DESC, PDC_ALIAS FROM PROCEDURES WHERE PDC_MODULE = 'DEN' AND PDC_DENTALCAT = @p0 AND (NVL(@p2, 'N') = 'Y' OR NVL(PDC_STATUS, 'Y') = 'Y') AND UPPER(PDC_DESC) LIKE '%' || UPPER(NVL(@p1, '')) || '%' ORDER BY PDC_DESC", pdcCode, sWord, value3)
        End Function

    End Class

End Namespace
