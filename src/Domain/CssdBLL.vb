Namespace Cylaza.Mediware.CAS.Domain

    Public Class CssdBLL

        ''' <summary>Cancels the radiology booking Slno of the Dto, with its Remarks as the reason.</summary>
        Public Sub CancelCSSDAppoinment(ByVal objCSSDbookingSaveDtoOld As CSSDbookingSaveDto)
            DataHelper.Execute("UPDATE RADIOLOGY_BOOKING SET PTC_CANCEL = 'Y', PTC_CANCELREMARKS = @p0, RBD_EDITDATE = SYSDATE WHERE RB_SLNO = @p1", objCSSDbookingSaveDtoOld.Remarks, objCSSDbookingSaveDtoOld.Slno)
        End Sub

        ''' <summary>The radiology booking (RADIOLOGY_BOOKING) with the serial bkslno.</summary>
        Public Function GetAppoinmentDTO(ByVal bkslno As Long) As RadiologyDTO
            Return BookingRows.Fill(Of RadiologyDTO)(DataHelper.GetTable("SELECT PT_NO AS PatientNo, PTC_PTNAME AS PatientName, PTD_DOB AS DOB, PTC_SEX AS Gender, " &
                "PTC_ADD1 AS Address1, PTC_EMAIL AS Email, PTC_MOBILE AS Mobile, DO_CODE AS DoCode, DATE(RBD_FROMTIME) AS BookDate, RBD_FROMTIME AS FromTime, " &
                "RBD_TOTIME AS ToTime, PTC_CONFIRM, PTC_MARK, RBD_ENTDATE AS EntryDate, RBD_EDITDATE AS EditDate, US_CODE AS UserCode " &
                "FROM RADIOLOGY_BOOKING WHERE RB_SLNO = @p0", bkslno))
        End Function

        ''' <summary>The radiology booking nAppBlockSlno (RADIOLOGY_BOOKING) with every field that a copy of it carries.</summary>
        Public Function GetAppointmentDetailsDto(ByVal nAppBlockSlno As Long) As CSSDbookingSaveDto
            Return BookingRows.Fill(Of CSSDbookingSaveDto)(DataHelper.GetTable("SELECT RB_SLNO AS Slno, EQ_CODE AS Equipment, RBD_FROMTIME AS startTime, RBD_TOTIME AS endTime, " &
                "PTC_REMARKS AS Remarks, PT_NO AS PatientNo, PTC_PTNAME AS PatientName, DO_CODE AS DoCode, PTD_DOB AS DOB, PTC_SEX AS Gender, PTC_ADD1 AS Address1, " &
                "PTC_EMAIL AS Email, PTC_MOBILE AS Mobile, PTC_CONFIRM AS Confirm, US_CODE AS UserCode FROM RADIOLOGY_BOOKING WHERE RB_SLNO = @p0", nAppBlockSlno))
        End Function

        Public Function GetCSSDBatchno(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT ITC_BATCHNO, ITC_DOCNO, ITC_DOCTYPE, ITC_SLNO FROM CSSD_BATCH WHERE UPPER(ITC_BATCHNO) LIKE @p0 ORDER BY ITC_BATCHNO", SqlText.LikeWord(sFilter))
        End Function

        Public Function GetCssdKitsForIssue(ByVal value1 As String, ByVal outletCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetKitforOutlets(ByVal outlet As String, ByVal hoCode As String, ByVal word As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The machines of the kind value1 (C: CSSD) whose name holds sFilter, with their schedule times.</summary>
        Public Function GetMachinesWithScheduleTimes(ByVal value1 As String, ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT EQ_CODE, EQ_NAME, SCH_TIME_FROM, SCH_TIME_TO, SCH_BREAK_FROM, SCH_BREAK_TO, SCH_DURATION FROM EQUIPMENT " &
                "WHERE EQ_TYPE = @p0 AND UPPER(EQ_NAME) LIKE @p1 ORDER BY EQ_NAME", SqlText.Str(value1), SqlText.LikeWord(sFilter))
        End Function

        Public Function GetOutlets(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The kits that the CSSD recalled from the requester reqFrom (NS, TH) and that are not returned yet.</summary>
        Public Function GetRecalledKitsfromCSSD(ByVal value1 As String, ByVal reqFrom As String) As DataTable
            Return DataHelper.GetTable("SELECT RK_SLNO, IT_CODE, PMC_BATCHNO FROM CSSD_RECALL WHERE RKC_REQFROM = @p0 AND RKC_STATUS = 'P' ORDER BY RK_SLNO", reqFrom)
        End Function

        ''' <summary>The remarks whose text holds value1 (all when it is empty).</summary>
        Public Function GetRemarks(ByVal value1 As String) As DataTable
            Return DataHelper.GetTable("SELECT REMARKS_KEY, REMARKS FROM REMARKS_MASTER WHERE UPPER(REMARKS) LIKE @p0 ORDER BY REMARKS", "%" & If(value1, "").ToUpper() & "%")
        End Function

        ''' <summary>The CSSD staff (employees with EMC_CSSDSTAFF Y) whose name holds sFilter.</summary>
        Public Function GetStaff(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT EM_CODE, EMC_NAME FROM EMPLOYEE WHERE NVL(EMC_CSSDSTAFF, 'N') = 'Y' AND UPPER(EMC_NAME) LIKE @p0 ORDER BY EMC_NAME", SqlText.LikeWord(sFilter))
        End Function

        ''' <summary>
        ''' Saves the booking as a new radiology booking of its equipment from startTime to endTime,
        ''' under the next serial.
        ''' </summary>
        Public Sub SaveCSSDbooking(ByVal objCSSDbookingSaveDto As CSSDbookingSaveDto, ByVal value2 As String)
            Dim o As CSSDbookingSaveDto = objCSSDbookingSaveDto
            o.Slno = CLng(DataHelper.GetScalar("SELECT NVL(MAX(RB_SLNO), 0) + 1 FROM RADIOLOGY_BOOKING"))
            DataHelper.Execute("INSERT INTO RADIOLOGY_BOOKING (RB_SLNO, EQ_CODE, RBD_FROMTIME, RBD_TOTIME, PTC_REMARKS, PT_NO, PTC_PTNAME, DO_CODE, PTD_DOB, PTC_SEX, PTC_ADD1, PTC_EMAIL, PTC_MOBILE, PTC_CONFIRM, US_CODE, RBD_ENTDATE) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, SYSDATE)",
                o.Slno, o.Equipment, o.startTime, o.endTime, o.Remarks, o.PatientNo, o.PatientName, o.DoCode, If(IsDBNull(o.DOB), Nothing, o.DOB), o.Gender, o.Address1, o.Email, o.Mobile, If(o.Confirm = "", "N", o.Confirm), o.UserCode)
        End Sub

    End Class

End Namespace
