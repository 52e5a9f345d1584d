Namespace Cylaza.Mediware.CAS.Domain

    Public Class GynecologyBLL

        ''' <summary>The doctor's gynecology entries of the patient's visit and consultation, with the consultation's complaint and its visit date.</summary>
        Public Function GetGynacData(ByVal ptno As String, ByVal visitNo As String, ByVal opnkey As String, ByVal docode As String) As DataTable
            Return DataHelper.GetTable(GynecSelect & " WHERE G.PT_NO = @p0 AND G.VISIT_NO = @p1 AND G.OPN_KEY = @p2 AND G.DO_CODE = @p3 ORDER BY G.GY_SLNO",
                                       ptno, visitNo, Val(opnkey & ""), docode)
        End Function

        ''' <summary>The gynecology rows with the complaint and outside investigations of their consultation and the date of their visit.</summary>
        Private Const GynecSelect As String = "SELECT G.*, O.OPC_COMPLAINT, O.OPC_OUTSIDEINV, V.VSD_DATE FROM GYNECOLOGY G" &
            " LEFT JOIN OPCONSULT O ON O.OPN_KEY = G.OPN_KEY LEFT JOIN VISIT V ON V.VS_SLNO = G.VISIT_NO"

        ''' <summary>The doctor's gynecology entries of the patient whose visit falls from fromDate to toDate (no bound where a date is Date.MinValue), latest first.</summary>
        Public Function GetGynacDataByDate(ByVal ptno As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal docode As String) As DataTable
            Return DataHelper.GetTable(GynecSelect & " WHERE G.PT_NO = @p0 AND G.DO_CODE = @p1" &
                " AND (@p2 IS NULL OR V.VSD_DATE >= @p2) AND (@p3 IS NULL OR V.VSD_DATE < @p3) ORDER BY V.VSD_DATE DESC, G.GY_SLNO",
                ptno, docode, If(fromDate = Date.MinValue, Nothing, CObj(fromDate.Date)), If(toDate = Date.MinValue, Nothing, CObj(toDate.Date.AddDays(1))))
        End Function

        ''' <summary>The name of the marital status code (DBNull when the code is unknown).</summary>
        Public Function GetMarritalstatus(ByVal msCode As Object) As Object
            Dim name As Object = DataHelper.GetScalar("SELECT MARITALSTATUS FROM MARITAL_STATUS WHERE MARITALSTATUSCODE = @p0", msCode)
            Return If(name, DBNull.Value)
        End Function

    End Class

End Namespace
