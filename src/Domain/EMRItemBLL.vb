Namespace Cylaza.Mediware.CAS.Domain

    Public Class EMRItemBLL

        Public Function AddRemoveCompMandatory(ByVal doCode As String, ByVal value2 As EMRItemDto, ByVal check As String) As Boolean
            ' The doctor's "mandatory complaints" setting of a favourite item (Y/N as the page sends it).
            Return DataHelper.Execute("UPDATE EMR_ITEM_FAV SET EDC_MANDATORYCOMPLAINTS = @p0 WHERE DO_CODE = @p1 AND EDN_SLNO = @p2", check, doCode, value2.SerialNo) > 0
        End Function

        Public Function AddRemoveFavourite(ByVal doCode As String, ByVal eMRItems As EMRItemDto, ByVal nType As Integer) As Boolean
            ' nType 0 adds the item to the doctor's favourites at the given order; 1 removes it.
            If nType = 0 Then
                If DataHelper.Execute("UPDATE EMR_ITEM_FAV SET EDN_ORDER = @p0 WHERE DO_CODE = @p1 AND EDN_SLNO = @p2", eMRItems.SortOrder, doCode, eMRItems.SerialNo) > 0 Then Return True
                Return DataHelper.Execute("INSERT INTO EMR_ITEM_FAV (DO_CODE, EDN_SLNO, EDN_ORDER) VALUES (@p0, @p1, @p2)", doCode, eMRItems.SerialNo, eMRItems.SortOrder) > 0
            End If
            Return DataHelper.Execute("DELETE FROM EMR_ITEM_FAV WHERE DO_CODE = @p0 AND EDN_SLNO = @p1", doCode, eMRItems.SerialNo) > 0
        End Function

        Public Function AddRemovePrevious(ByVal doCode As String, ByVal objEmritemDto As EMRItemDto, ByVal check As String) As Boolean
            ' The doctor's "load previous complaints" setting of a favourite item (Y/N as the page sends it).
            Return DataHelper.Execute("UPDATE EMR_ITEM_FAV SET EDC_LOADPREVCOMPLAINTS = @p0 WHERE DO_CODE = @p1 AND EDN_SLNO = @p2", check, doCode, objEmritemDto.SerialNo) > 0
        End Function

        Public Function CheckPrevious(ByVal doCode As String, ByVal objEmritemDto As EMRItemDto) As DataTable
            ' The item with the doctor's settings on it (N when he has not set them).
            Return DataHelper.GetTable("SELECT I.EDN_SLNO, NVL(F.EDC_LOADPREVCOMPLAINTS, 'N') AS EDC_LOADPREVCOMPLAINTS, NVL(F.EDC_MANDATORYCOMPLAINTS, 'N') AS EDC_MANDATORYCOMPLAINTS FROM EMR_ITEM I LEFT JOIN EMR_ITEM_FAV F ON F.EDN_SLNO = I.EDN_SLNO AND F.DO_CODE = @p0 WHERE I.EDN_SLNO = @p1", doCode, objEmritemDto.SerialNo)
        End Function

        Public Function Create(ByVal eMRItems As EMRItemDto) As Integer
            ' A new item of the given type; its serial number.
            DataHelper.Execute("INSERT INTO EMR_ITEM (EDN_TYPE, EDC_DESC, EDC_REPKEY, EDC_USERCODE) VALUES (@p0, @p1, @p2, @p3)", Val(eMRItems.ItemType), eMRItems.Description, eMRItems.EdnRepKey, Convert.ToString(eMRItems.UserCode))
            Return CInt(DataHelper.GetScalar("SELECT MAX(EDN_SLNO) FROM EMR_ITEM WHERE EDC_USERCODE = @p0", Convert.ToString(eMRItems.UserCode)))
        End Function

        Public Function DeleteFavourite(ByVal doCode As String, ByVal eMRItems As EMRItemDto) As String
            ' Deletes an item that the user created, with its favourite rows; "1" when it was deleted.
            If DataHelper.Execute("DELETE FROM EMR_ITEM WHERE EDN_SLNO = @p0 AND EDC_USERCODE = @p1", eMRItems.SerialNo, Convert.ToString(eMRItems.UserCode)) = 0 Then Return "0"
            DataHelper.Execute("DELETE FROM EMR_ITEM_FAV WHERE EDN_SLNO = @p0", eMRItems.SerialNo)
            Return "1"
        End Function

        ''' <summary>Drops the template; True when there was one.</summary>
        Public Function DeleteTemplate(ByVal sTemplateSlno As String) As Object
            Return DataHelper.Execute("DELETE FROM TEMPLATE_MASTER WHERE TMN_SLNO = @p0", sTemplateSlno) > 0
        End Function

        ''' <summary>The words of the medical dictionary that begin with the word, at most nMax of them.</summary>
        Public Function GetDictionaryWords(ByVal sWord As Object, ByVal nMax As Integer) As DataTable
            Return DataHelper.GetTable("SELECT MDC_WORD FROM MEDICAL_DICTIONARY WHERE MDC_WORD LIKE @p0 ORDER BY MDC_WORD LIMIT " & nMax, CStr(sWord) & "%")
        End Function

        Public Function GetEmrItems(ByVal emrType As Object, ByVal doCode As String, ByVal sFilter As String, ByVal value4 As String) As DataTable
            ' Items of the type whose description holds the filter; with a doctor, his favourites
            ' first (Favourite "1") in their order.
            Return DataHelper.GetTable("SELECT I.EDN_SLNO, I.EDC_DESC, I.EDC_CONTROLTYPE, I.EDC_CONTROLDATA, I.EDC_USERCODE, " &
                "CASE WHEN F.EDN_SLNO IS NULL THEN '0' ELSE '1' END AS Favourite, F.EDN_ORDER " &
                "FROM EMR_ITEM I LEFT JOIN EMR_ITEM_FAV F ON F.EDN_SLNO = I.EDN_SLNO AND F.DO_CODE = @p0 " &
                "WHERE I.EDN_TYPE = @p1 AND UPPER(I.EDC_DESC) LIKE CONCAT('%', UPPER(@p2), '%') " &
                "ORDER BY CASE WHEN F.EDN_SLNO IS NULL THEN 1 ELSE 0 END, F.EDN_ORDER, I.EDC_DESC", doCode & "", Val(emrType & ""), sFilter & "")
        End Function

        ''' <summary>
        ''' The complaint and examination templates of the types (one code, or codes as a quoted list
        ''' without its outer quotes, "A','B") for the doctor (their own and those of no doctor) whose
        ''' text or keyword contains the word.
        ''' </summary>
        Public Function GetEmrTemplate(ByVal sWord As String, ByVal types As String, ByVal sFrom As String, ByVal docode As String) As DataTable
            Return DataHelper.GetTable("SELECT TMC_DESC AS TMC_MAINDESC, TMC_KEYWORD, TMC_STATUS FROM TEMPLATE_MASTER WHERE FIND_IN_SET(TMC_TYPE, @p0) > 0 " &
                "AND (DO_CODE IS NULL OR DO_CODE = '' OR DO_CODE = @p1) AND (UPPER(TMC_DESC) LIKE '%' || UPPER(NVL(@p2, '')) || '%' OR UPPER(TMC_KEYWORD) LIKE '%' || UPPER(NVL(@p2, '')) || '%') " &
                "ORDER BY TMC_KEYWORD, TMC_DESC", Convert.ToString(types).Replace("','", ","), docode, sWord)
        End Function

        Public Function GetRefDoctors(ByVal word As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            ' Referral doctors whose name holds the word, with their hospital and department.
            Return DataHelper.GetTable("SELECT D.RD_CODE AS DO_CODE, D.RDC_NAME AS DOC_NAME, H.RHC_DESC, D.RDC_DEPARTMENT AS DPC_DESC " &
                "FROM REF_DOCTOR D LEFT JOIN REF_HOSPITAL H ON H.RH_CODE = D.RH_CODE " &
                "WHERE UPPER(D.RDC_NAME) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY D.RDC_NAME", word & "")
        End Function

        ''' <summary>Referral hospitals whose name holds the word.</summary>
        Public Function GetRefHospitals(ByVal word As String) As DataTable
            Return DataHelper.GetTable("SELECT RH_CODE, RHC_DESC FROM REF_HOSPITAL WHERE UPPER(RHC_DESC) LIKE CONCAT('%', UPPER(@p0), '%') ORDER BY RHC_DESC", word & "")
        End Function

        ''' <summary>
        ''' The templates of the sections (sectionCode: one code, or codes as a quoted list without its
        ''' outer quotes, "A','B") for the doctor (their own and those of no doctor) whose text or keyword
        ''' contains the word.
        ''' </summary>
        Public Function GetTemplates(ByVal sectionCode As String, ByVal sWord As String, ByVal value3 As String, ByVal doCode As String, ByVal value5 As Boolean) As DataTable
            Dim sections As String = Convert.ToString(sectionCode).Replace("','", ",").Replace("''", "'")
            Return DataHelper.GetTable("SELECT TMN_SLNO, TMC_TYPE, TMC_KEYWORD, TMC_DESC FROM TEMPLATE_MASTER WHERE FIND_IN_SET(TMC_TYPE, @p0) > 0 " &
                "AND (DO_CODE IS NULL OR DO_CODE = '' OR DO_CODE = @p1) AND (UPPER(TMC_DESC) LIKE '%' || UPPER(NVL(@p2, '')) || '%' OR UPPER(TMC_KEYWORD) LIKE '%' || UPPER(NVL(@p2, '')) || '%') " &
                "ORDER BY TMC_KEYWORD, TMC_DESC", sections, doCode, sWord)
        End Function

        ''' <summary>The text templates of the type whose keyword begins with the word, by keyword.</summary>
        Public Function GetTemplatesByType(ByVal templateType As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT TMC_KEYWORD, TMC_DESC FROM TEMPLATE_MASTER WHERE TMC_TYPE = @p0 AND TMC_KEYWORD LIKE @p1 ORDER BY TMC_KEYWORD",
                                       templateType, If(sWord, "") & "%")
        End Function

        Public Function SaveItemOrder(ByVal doCode As String, ByVal eMRItems As EMRItemDto) As String
            ' The order of a favourite item of the doctor; "1" when it was saved.
            Return If(DataHelper.Execute("UPDATE EMR_ITEM_FAV SET EDN_ORDER = @p0 WHERE DO_CODE = @p1 AND EDN_SLNO = @p2", eMRItems.SortOrder, doCode, eMRItems.SerialNo) > 0, "1", "0")
        End Function

        ''' <summary>
        ''' Saves a template of a type (value1) with its text (value2) and keyword (value4): a new one when
        ''' sTmpSlno is empty, else the template of that number.
        ''' </summary>
        Public Function SaveTemplate(ByVal value1 As Object, ByVal value2 As Object, ByVal sTmpSlno As String, ByVal value4 As Object) As Boolean
            If String.IsNullOrEmpty(sTmpSlno) Then
                Return DataHelper.Execute("INSERT INTO TEMPLATE_MASTER (TMC_TYPE, TMC_DESC, TMC_KEYWORD) VALUES (@p0, @p1, @p2)", value1, value2, value4) > 0
            End If
            Return DataHelper.Execute("UPDATE TEMPLATE_MASTER SET TMC_TYPE = @p0, TMC_DESC = @p1, TMC_KEYWORD = @p2 WHERE TMN_SLNO = @p3", value1, value2, value4, sTmpSlno) > 0
        End Function

    End Class

End Namespace
