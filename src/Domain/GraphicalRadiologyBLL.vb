Namespace Cylaza.Mediware.CAS.Domain

    Public Class GraphicalRadiologyBLL

        ''' <summary>Marks (sMode "A") or unmarks (any other mode) the organ pdCode as a favourite of the doctor; True when a row changed.</summary>
        Public Function AddRemoveFavourites(ByVal pdCode As String, ByVal doCode As String, ByVal sMode As String) As Boolean
            Dim removed As Integer = DataHelper.Execute("DELETE FROM RADIOLOGY_ORGAN_FAV WHERE DO_CODE = @p0 AND PO_CODE = @p1", doCode, pdCode)
            If sMode = "A" Then
                Return DataHelper.Execute("INSERT INTO RADIOLOGY_ORGAN_FAV (DO_CODE, PO_CODE) VALUES (@p0, @p1)", doCode, pdCode) > 0
            End If
            Return removed > 0
        End Function

        ''' <summary>
        ''' The radiology procedures of the menu (PROCEDURES of module RAD) by examination and organ: of
        ''' the examination peCode, the radiology type menutype and the side leftRight when these are
        ''' given, and only of the doctor's favourite organs when blnFav.
        ''' </summary>
        Public Function GetRadiologyMenu(ByVal peCode As String, ByVal menutype As String, ByVal leftRight As String, ByVal blnFav As Boolean, ByVal doCode As String) As DataTable
            Return DataHelper.GetTable("SELECT E.PEC_DESC, P.PO_CODE, P.PE_CODE, T.PRC_DESC, O.POC_DESC, P.PD_CODE, E.PEC_ALLOWDUPLICATE FROM PROCEDURES P " &
                "JOIN RADIOLOGY_EXAM E ON E.PE_CODE = P.PE_CODE JOIN ORGAN O ON O.PO_CODE = P.PO_CODE LEFT JOIN RADIOLOGY_TYPE T ON T.PRC_CODE = E.PRC_CODE " &
                "WHERE P.PDC_MODULE = 'RAD' AND NVL(P.PDC_STATUS, 'Y') = 'Y' AND (NVL(@p0, '') = '' OR P.PE_CODE = @p0) AND (NVL(@p1, '') = '' OR E.PRC_CODE = @p1) " &
                "AND (NVL(@p2, '') = '' OR P.PDC_LEFTRIGHT = @p2) AND (@p3 = 0 OR P.PO_CODE IN (SELECT F.PO_CODE FROM RADIOLOGY_ORGAN_FAV F WHERE F.DO_CODE = @p4)) " &
                "ORDER BY E.PEC_DESC, O.POC_DESC", peCode, menutype, leftRight, If(blnFav, 1, 0), doCode)
        End Function

    End Class

End Namespace
