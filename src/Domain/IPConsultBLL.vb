Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPConsultBLL

        ''' <summary>
        ''' The doctors' visits of the admission iP_NO, the latest first: VSD_DATE, OPN_KEY, DO_CODE, DOC_NAME, PT_NO,
        ''' VSC_SLNO (the IP number), AdmitDate and MHC_DESC (its hospital).
        ''' </summary>
        Public Function EMR_IPAdmitList(ByVal iP_NO As String, ByVal value2 As String, ByVal value3 As String, ByVal value4 As Integer) As DataTable
            Return DataHelper.GetTable("SELECT C.VSD_DATE, C.OPN_KEY, C.DO_CODE, D.DOC_NAME, A.PT_NO, A.IP_NO AS VSC_SLNO, A.IPD_DATE AS AdmitDate, H.MHC_NAME AS MHC_DESC FROM IPADMISS A JOIN IP_CONSULT C ON C.IP_NO = A.IP_NO LEFT JOIN DOCTOR D ON D.DO_CODE = C.DO_CODE LEFT JOIN MULTI_HOSPITAL H ON H.MH_CODE = A.IPC_MHCODE WHERE A.IP_NO = @p0 ORDER BY C.VSD_DATE DESC, C.OPN_KEY DESC", iP_NO)
        End Function

        ''' <summary>The food categories whose name contains the word.</summary>
        Public Function GetFoodCategory(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT FC_CODE, FCC_DESC FROM FOOD_CATEGORY WHERE UPPER(FCC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY FCC_DESC", sWord)
        End Function

        ''' <summary>The doctor's latest consultation of the admission (IP_CONSULT): its key and date.</summary>
        Public Function GetIPConsultation(ByVal ipNo As String, ByVal pt_no As String, ByVal doCode As String) As IPConsultDto
            Dim dto As New IPConsultDto
            Dim dt As DataTable = DataHelper.GetTable("SELECT OPN_KEY, VSD_DATE FROM IP_CONSULT WHERE IP_NO = @p0 AND PT_NO = @p1 AND DO_CODE = @p2 ORDER BY VSD_DATE DESC LIMIT 1", ipNo, pt_no, doCode)
            If dt.Rows.Count > 0 Then
                dto.OpnKey = dt.Rows(0)("OPN_KEY")
                If Not IsDBNull(dt.Rows(0)("VSD_DATE")) Then dto.VisitDate = CDate(dt.Rows(0)("VSD_DATE"))
            End If
            Return dto
        End Function

    End Class

End Namespace
