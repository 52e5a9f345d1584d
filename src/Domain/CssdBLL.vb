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
            ' CSSD kits whose name holds the word; with an outlet, only those it has in stock.
            Return DataHelper.GetTable("SELECT I.IT_CODE, I.ITC_DESC, I.ITN_ORIGINALMRP FROM ITEM_MASTER I WHERE I.ITC_CSSDKIT = 'Y' AND UPPER(I.ITC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') " &
                "AND (NVL(@p1, '') = '' OR EXISTS (SELECT 1 FROM ITEM_BATCH_STOCK S WHERE S.IT_CODE = I.IT_CODE AND S.OU_CODE = @p1 AND S.ITN_QTY > 0)) ORDER BY I.ITC_DESC", value1 & "", Convert.ToString(outletCode))
        End Function

        Public Function GetKitforOutlets(ByVal outlet As String, ByVal hoCode As String, ByVal word As String) As DataTable
            ' Batches of CSSD kits of the outlet (of the hospital) whose kit name holds the word.
            Return DataHelper.GetTable("SELECT I.IT_CODE, I.ITC_DESC, S.ITC_BATCHNO, S.ITN_QTY, S.ITC_DOCNO, S.ITD_DOCDT, S.ITC_DOCTYPE, S.ITC_SLNO, S.OU_CODE " &
                "FROM ITEM_BATCH_STOCK S JOIN ITEM_MASTER I ON I.IT_CODE = S.IT_CODE JOIN OUTLET O ON O.OU_CODE = S.OU_CODE " &
                "WHERE I.ITC_CSSDKIT = 'Y' AND S.OU_CODE = @p0 AND O.MH_CODE = @p1 AND UPPER(I.ITC_DESC) LIKE CONCAT('%', UPPER(@p2), '%') ORDER BY I.ITC_DESC, S.ITC_BATCHNO", outlet & "", hoCode & "", word & "")
        End Function

        ''' <summary>The machines of the kind value1 (C: CSSD) whose name holds sFilter, with their schedule times.</summary>
        Public Function GetMachinesWithScheduleTimes(ByVal value1 As String, ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT EQ_CODE, EQ_NAME, SCH_TIME_FROM, SCH_TIME_TO, SCH_BREAK_FROM, SCH_BREAK_TO, SCH_DURATION FROM EQUIPMENT " &
                "WHERE EQ_TYPE = @p0 AND UPPER(EQ_NAME) LIKE @p1 ORDER BY EQ_NAME", SqlText.Str(value1), SqlText.LikeWord(sFilter))
        End Function

        Public Function GetOutlets(ByVal sWord As String) As DataTable
            ' Outlets whose name holds the word, with whether they keep stock (OUC_STOCK Y).
            Return DataHelper.GetTable("SELECT OU_CODE, OUC_DESC, NVL(OUC_STOCK, 'N') AS OUC_STOCK FROM OUTLET WHERE UPPER(OUC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY OUC_DESC", sWord & "")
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
