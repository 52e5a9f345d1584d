Namespace Cylaza.Mediware.CAS.Domain

    Public Class OperationNotesBLL

        Public Function GeOpNotesDPCode(ByVal strDPCodes As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The anaesthesia airways whose description holds sWord.</summary>
        Public Function GetAnasthesiaAirwayMast(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT AI_CODE, AI_DESC FROM ANAESTHESIA_AIRWAY WHERE UPPER(AI_DESC) LIKE @p0 ORDER BY AI_DESC", "%" & (sWord & "").ToUpper() & "%")
        End Function

        ''' <summary>The anaesthesia IV accesses whose description holds sWord.</summary>
        Public Function GetAnasthesiaIVAccessMast(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT IV_CODE, IV_DESC FROM ANAESTHESIA_IVACCESS WHERE UPPER(IV_DESC) LIKE @p0 ORDER BY IV_DESC", "%" & (sWord & "").ToUpper() & "%")
        End Function

        ''' <summary>
        ''' The regional anaesthesia entries of the type sType (T techniques, others the local
        ''' anaesthetics administered) whose description holds sWord.
        ''' </summary>
        Public Function GetAnasthesiaRegionalMast(ByVal sType As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT RE_CODE, RE_DESC FROM ANAESTHESIA_REGIONAL WHERE REC_TYPE = @p0 AND UPPER(RE_DESC) LIKE @p1 ORDER BY RE_DESC", sType, "%" & (sWord & "").ToUpper() & "%")
        End Function

        Public Function GetImplants(ByVal sCondition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOperationDate(ByVal pt_no As String, ByVal doCode As String, ByVal opip As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOperationNotesTemplates(ByVal value1 As String, ByVal strSlnos As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetStutureMaterial(ByVal strWhere As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The surgeries of a department (all when dp_Code is empty) that strFilter (given SQL on SURGERY, starting with "and") keeps.</summary>
        Public Function GetSurProceduresByDpCode(ByVal dp_Code As String, ByVal strFilter As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT SR_CODE, SRC_DESC FROM SURGERY WHERE (NVL(@p0, '') = '' OR DP_CODE = @p0) " & strFilter & " ORDER BY SRC_DESC", dp_Code)
        End Function

        Public Function GetWoundClosureMaster(ByVal strWhere As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
