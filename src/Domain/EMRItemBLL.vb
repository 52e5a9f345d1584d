Namespace Cylaza.Mediware.CAS.Domain

    Public Class EMRItemBLL

        Public Function AddRemoveCompMandatory(ByVal doCode As String, ByVal value2 As EMRItemDto, ByVal check As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function AddRemoveFavourite(ByVal doCode As String, ByVal eMRItems As EMRItemDto, ByVal nType As Integer) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function AddRemovePrevious(ByVal doCode As String, ByVal objEmritemDto As EMRItemDto, ByVal check As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function CheckPrevious(ByVal doCode As String, ByVal objEmritemDto As EMRItemDto) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Create(ByVal eMRItems As EMRItemDto) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function DeleteFavourite(ByVal doCode As String, ByVal eMRItems As EMRItemDto) As String
            Throw New NotImplementedException()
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
            Throw New NotImplementedException()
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
            Throw New NotImplementedException()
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
            Throw New NotImplementedException()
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
