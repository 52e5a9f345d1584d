Namespace Cylaza.Mediware.CAS.Domain

    Public Class AyurvedaBLL

        ''' <summary>The ayurveda booking (AYURVEDA_BOOKING) with the serial bkslno.</summary>
        Public Function GetAppoinmentDTO(ByVal bkslno As Long) As AyurvedaDto
            Return BookingRows.Fill(Of AyurvedaDto)(DataHelper.GetTable("SELECT PT_NO AS PatientNo, PTC_PTNAME AS PatientName, PTD_DOB AS DOB, PTC_SEX AS Gender, " &
                "PTC_ADD1 AS Address1, PTC_EMAIL AS Email, PTC_MOBILE AS Mobile, DO_CODE AS DoCode, ABD_BOOKDATE AS BookDate, ABD_FROMTIME AS FromTime, " &
                "ABD_TOTIME AS ToTime, PTC_CONFIRM, PTC_MARK, ABD_ENTDATE AS EntryDate, ABD_EDITDATE AS EditDate, US_CODE AS UserCode " &
                "FROM AYURVEDA_BOOKING WHERE AB_SLNO = @p0", bkslno))
        End Function

        Public Function GetAyurvedaTechnicians(ByVal sword As String) As DataTable
            ' Employees marked as ayurveda technicians whose name holds the word.
            Return DataHelper.GetTable("SELECT EM_CODE, EMC_NAME FROM EMPLOYEE WHERE EMC_AVTECH = 'Y' AND UPPER(EMC_NAME) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY EMC_NAME", sword & "")
        End Function

        ''' <summary>
        ''' The doctors who consult at the hospital hoCode (VW_DOCTOR), with their speciality;
        ''' sFilter, when given, is a condition on them (alias A for DOCTOR).
        ''' </summary>
        Public Function GetDatatableAyur(ByVal hoCode As Object, ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT A.DO_CODE AS DoCode, A.DOC_NAME AS DocName, NVL(S.SPC_DESC, '') AS DocSpeciality FROM DOCTOR A " &
                "LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE WHERE A.DO_CODE IN (SELECT DO_CODE FROM VW_DOCTOR WHERE MH_CODE = @p0)" &
                If(Trim(sFilter & "") = "", "", " AND " & sFilter) & " ORDER BY A.DOC_NAME", hoCode)
        End Function

    End Class

End Namespace
