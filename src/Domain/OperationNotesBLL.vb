Namespace Cylaza.Mediware.CAS.Domain

    Public Class OperationNotesBLL

        ''' <summary>The departments of the given doctors (their codes as a quoted list: A','B).</summary>
        Public Function GeOpNotesDPCode(ByVal strDPCodes As String) As DataTable
            Dim values As New List(Of Object)
            Dim sDoctors As String = SqlText.InMarks(strDPCodes, values)
            Return DataHelper.GetTable("SELECT DISTINCT S.DP_CODE AS Dp_code FROM DOCTOR A JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE WHERE A.DO_CODE IN (" & sDoctors & ")", values.ToArray())
        End Function

        ''' <summary>The anaesthesia airways whose description holds sWord.</summary>
        Public Function GetAnasthesiaAirwayMast(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT AI_CODE, AI_DESC FROM ANAESTHESIA_AIRWAY WHERE UPPER(AI_DESC) LIKE @p0 ORDER BY AI_DESC", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The anaesthesia IV accesses whose description holds sWord.</summary>
        Public Function GetAnasthesiaIVAccessMast(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT IV_CODE, IV_DESC FROM ANAESTHESIA_IVACCESS WHERE UPPER(IV_DESC) LIKE @p0 ORDER BY IV_DESC", SqlText.LikeWord(sWord))
        End Function

        ''' <summary>
        ''' The regional anaesthesia entries of the type sType (T techniques, others the local
        ''' anaesthetics administered) whose description holds sWord.
        ''' </summary>
        Public Function GetAnasthesiaRegionalMast(ByVal sType As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT RE_CODE, RE_DESC FROM ANAESTHESIA_REGIONAL WHERE REC_TYPE = @p0 AND UPPER(RE_DESC) LIKE @p1 ORDER BY RE_DESC", sType, SqlText.LikeWord(sWord))
        End Function

        ''' <summary>The active implants that the given conditions (" and ...") keep, by name.</summary>
        Public Function GetImplants(ByVal sCondition As String) As DataTable
            Return DataHelper.GetTable("SELECT IMPLANT_CODE, IMPLANT_DESC FROM IMPLANT WHERE IMPLANT_STATUS = 'Y' " & sCondition & " ORDER BY IMPLANT_DESC")
        End Function

        ''' <summary>
        ''' The operation notes of the patient, the latest first, with the doctor's name; of the
        ''' doctor, of OP or IP, and from the date (dd/MM/yyyy) when these are given.
        ''' </summary>
        Public Function GetOperationDate(ByVal pt_no As String, ByVal doCode As String, ByVal opip As String, ByVal sFromDate As String) As DataTable
            Return DataHelper.GetTable("SELECT O.OTNOTE_CODE, O.OTD_DATE, O.DO_CODE, A.DOC_NAME FROM OPERATION_NOTES O LEFT JOIN DOCTOR A ON A.DO_CODE = O.DO_CODE WHERE O.PT_NO = @p0" &
                If(String.IsNullOrEmpty(doCode), "", " AND O.DO_CODE = @p1") & If(String.IsNullOrEmpty(opip), "", " AND O.OPIP = @p2") &
                If(String.IsNullOrEmpty(sFromDate), "", " AND O.OTD_DATE >= TO_DATE(@p3, 'dd/MM/yyyy')") & " ORDER BY O.OTD_DATE DESC", pt_no, doCode, opip, sFromDate)
        End Function

        ''' <summary>The operation-note templates of the type for the given departments (a quoted, comma-separated list).</summary>
        Public Function GetOperationNotesTemplates(ByVal sType As String, ByVal strSlnos As String) As DataTable
            If String.IsNullOrEmpty(strSlnos) Then Return DataHelper.GetTable("SELECT OT_SLNO, OPDESC FROM OPNOTE_TEMPLATE WHERE 1 = 0")
            Dim values As New List(Of Object) From {sType}
            Dim sDepartments As String = SqlText.InMarks(strSlnos.Substring(1, strSlnos.Length - 2), values)
            Return DataHelper.GetTable("SELECT OT_SLNO, OPDESC FROM OPNOTE_TEMPLATE WHERE OTC_TYPE = @p0 AND DP_CODE IN (" & sDepartments & ") ORDER BY OT_SLNO", values.ToArray())
        End Function

        ''' <summary>The suture materials that the given where-clause keeps, by name.</summary>
        Public Function GetStutureMaterial(ByVal strWhere As String) As DataTable
            Return DataHelper.GetTable("SELECT SM_CODE, SM_DESC, DP_CODE FROM SUTURE_MATERIAL " & strWhere & " ORDER BY SM_DESC")
        End Function

        ''' <summary>The surgeries of a department (all when dp_Code is empty) that strFilter (given SQL on SURGERY, starting with "and") keeps.</summary>
        Public Function GetSurProceduresByDpCode(ByVal dp_Code As String, ByVal strFilter As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SR_CODE, SRC_DESC FROM SURGERY WHERE (NVL(@p0, '') = '' OR DP_CODE = @p0) " & strFilter & " ORDER BY SRC_DESC", dp_Code)
        End Function

        ''' <summary>The wound closures that the given where-clause keeps, by name.</summary>
        Public Function GetWoundClosureMaster(ByVal strWhere As String) As DataTable
            Return DataHelper.GetTable("SELECT WO_CODE, WO_DESC, DP_CODE FROM WOUND_CLOSURE " & strWhere & " ORDER BY WO_DESC")
        End Function

    End Class

End Namespace
