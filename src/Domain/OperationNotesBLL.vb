Namespace Cylaza.Mediware.CAS.Domain

    Public Class OperationNotesBLL

        Public Function GeOpNotesDPCode(ByVal strDPCodes As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAnasthesiaAirwayMast(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAnasthesiaIVAccessMast(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAnasthesiaRegionalMast(ByVal sType As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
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

        Public Function GetSurProceduresByDpCode(ByVal dp_Code As String, ByVal strFilter As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetWoundClosureMaster(ByVal strWhere As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
