Namespace Cylaza.Mediware.CAS.Domain

    Public Class InfertilityBLL

        ''' <summary>The doctor's infertility entries of the patient's visit and consultation, with the visit's date.</summary>
        Public Function GetInfertilityData(ByVal ptno As String, ByVal visitNo As String, ByVal opnkey As String, ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT I.*, V.VSD_DATE FROM INFERTILITY I LEFT JOIN VISIT V ON V.VS_SLNO = I.VSC_SLNO" &
                " WHERE I.PT_NO = @p0 AND I.VSC_SLNO = @p1 AND I.OPN_KEY = @p2 AND I.DO_CODE = @p3 ORDER BY I.IF_SLNO", ptno, visitNo, Val(opnkey & ""), docode)
        End Function

        ''' <summary>The doctor's infertility entries of the patient whose visit falls from fromDate to toDate (no bound where a date is Date.MinValue), latest first.</summary>
        Public Function GetInfertilityDatabyDate(ByVal ptno As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT I.*, V.VSD_DATE FROM INFERTILITY I LEFT JOIN VISIT V ON V.VS_SLNO = I.VSC_SLNO" &
                " WHERE I.PT_NO = @p0 AND I.DO_CODE = @p1 AND (@p2 IS NULL OR V.VSD_DATE >= @p2) AND (@p3 IS NULL OR V.VSD_DATE < @p3)" &
                " ORDER BY V.VSD_DATE DESC, I.IF_SLNO",
                ptno, docode, If(fromDate = Date.MinValue, Nothing, CObj(fromDate.Date)), If(toDate = Date.MinValue, Nothing, CObj(toDate.Date.AddDays(1))))
        End Function

        ''' <summary>The obstetric history rows of the doctor's infertility consultation of the patient's visit.</summary>
        Public Function GetObst_Data(ByVal ptno As String, ByVal visitNo As String, ByVal opnkey As String, ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM INFERTILITY_OBST WHERE PT_NO = @p0 AND VSC_SLNO = @p1 AND OPN_KEY = @p2 AND DO_CODE = @p3 ORDER BY OBST_SLNO",
                                       ptno, visitNo, Val(opnkey & ""), docode)
        End Function

        ''' <summary>The semen analyses of the doctor's infertility consultation of the patient's visit, by date.</summary>
        Public Function GetSemen_Data(ByVal ptno As String, ByVal visitNo As String, ByVal opnkey As String, ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM INFERTILITY_SEMEN WHERE PT_NO = @p0 AND VSC_SLNO = @p1 AND OPN_KEY = @p2 AND DO_CODE = @p3 ORDER BY ISD_DATE, ISN_SLNO",
                                       ptno, visitNo, Val(opnkey & ""), docode)
        End Function

    End Class

End Namespace
