Namespace Cylaza.Mediware.CAS.Domain

    Public Class PAssessmentBLL

        ''' <summary>The reasons for admission (REASON of kind A; only value2, when given) that hold sWord.</summary>
        Public Function GetAdmissionReason(ByVal sWord As String, ByVal value2 As String) As DataTable
            Return DataHelper.GetTable("SELECT RS_CODE, RSC_DESC, RSC_COLOR FROM REASON WHERE RSC_TYPE = 'A' AND (@p0 = '' OR RS_CODE = @p0) AND UPPER(RSC_DESC) LIKE @p1 ORDER BY RSC_DESC",
                SqlText.Str(value2), SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The patient types whose name contains the filter.</summary>
        Public Function LoadPatientype(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT PT_CODE, PTC_DESC FROM PATIENT_TYPE WHERE UPPER(PTC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY PTC_DESC", sFilter)
        End Function

        ''' <summary>The room categories whose name contains the filter.</summary>
        Public Function LoadRoomCat(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT RC_CODE, RCC_DESC FROM ROOM_CATEGORY WHERE UPPER(RCC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY RCC_DESC", sFilter)
        End Function

    End Class

End Namespace
