Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPVerbalOrderBLL

        ''' <summary>How many of the doctor's verbal orders wait for approval.</summary>
        Public Function Get_VerbalOrderCount(ByVal doCode As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM VERBAL_ORDER WHERE DO_CODE = @p0 AND NVL(VOC_APPROVED, 'N') = 'N'", doCode))
        End Function

        ''' <summary>Active doctors whose name holds the word, the doctor doCode first.</summary>
        Public Function GetDoctorList(ByVal doCode As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE, DOC_NAME FROM DOCTOR WHERE NVL(DOC_STATUS, 'Y') = 'Y' AND UPPER(DOC_NAME) LIKE @p1 " &
                "ORDER BY CASE WHEN DO_CODE = @p0 THEN 0 ELSE 1 END, DOC_NAME", If(doCode, ""), "%" & If(sWord, "").ToUpper() & "%")
        End Function

        ''' <summary>The outlet of the nursing station where the admission's patient lies now; "" when none.</summary>
        Public Function GetPatientOutlet(ByVal iP_No As String) As Object
            Dim value As Object = DataHelper.GetScalar("SELECT N.OU_CODE FROM RMALL R JOIN BED B ON B.BD_CODE = R.BD_CODE JOIN NURSING_STATION N ON N.NS_CODE = B.NS_CODE " &
                "WHERE R.IP_NO = @p0 AND R.RMC_OCCUPBY = 'P' ORDER BY R.RMD_RELESEDATE IS NULL DESC, R.RMA_SLNO DESC LIMIT 1", iP_No)
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString()
        End Function

        ''' <summary>
        ''' The verbal orders of the admission since iPdDate (of the order value2 when above 0 and of the
        ''' doctor docode when given) with the doctor, nurse, verifying user and approving doctor; allData
        ''' "Y" keeps the approved ones too.
        ''' </summary>
        Public Function Load_VerbalOrder(ByVal docode As String, ByVal value2 As Integer, ByVal iP_No As String, ByVal iPdDate As Date, ByVal callType As String, ByVal allData As String) As DataTable
            Return DataHelper.GetTable("SELECT V.VO_SLNO AS Von_Slno, V.IP_NO, V.PT_NO, V.VOD_CALLDATE, D.DOC_NAME AS CALLEDDOCTOR, NVL(N.NR_NAME, V.VOC_NURSE) AS CALLEDNURSE, " &
                "NVL(V.VOC_DBLVERIFIED, 'N') AS DblVerified, U.USC_NAME AS DblVerifUserName, V.VOC_INSTRCTIONS, NVL(V.VOC_APPROVED, 'N') AS VOC_APPROVED, " &
                "A.DOC_NAME AS ApprDr, V.VOC_APPRREMARKS FROM VERBAL_ORDER V LEFT JOIN DOCTOR D ON D.DO_CODE = V.DO_CODE LEFT JOIN NURSE N ON N.NR_SLNO = V.VOC_NURSE " &
                "LEFT JOIN USERS U ON U.US_CODE = V.VOC_DBLVERIFUSER LEFT JOIN DOCTOR A ON A.DO_CODE = V.VOC_APPRDOCODE " &
                "WHERE V.IP_NO = @p0 AND (@p1 = 0 OR V.VO_SLNO = @p1) AND (@p2 = '' OR V.DO_CODE = @p2) AND (@p3 = 'Y' OR NVL(V.VOC_APPROVED, 'N') <> 'Y') " &
                "AND (@p4 IS NULL OR V.VOD_CALLDATE >= @p4) ORDER BY V.VOD_CALLDATE DESC",
                iP_No, value2, If(docode, ""), If(allData, ""), If(iPdDate = Date.MinValue, Nothing, CObj(iPdDate)))
        End Function

    End Class

End Namespace
