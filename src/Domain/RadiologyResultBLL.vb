Namespace Cylaza.Mediware.CAS.Domain

    Public Class RadiologyResultBLL

        Public Function GetActiveOrgans(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetActiveProcedureList(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The active radiologists whose name holds the word, by name; a department type, when
        ''' one is given, keeps those of departments of that type.
        ''' </summary>
        Public Function GetDoctorList(ByVal sWord As String, ByVal dpType As String) As DataTable
            Return DataHelper.GetTable("SELECT A.DO_CODE, A.DOC_NAME FROM DOCTOR A LEFT JOIN SPECIALITY S ON S.SP_CODE = A.SP_CODE LEFT JOIN DEPARTMENT D ON D.DP_CODE = S.DP_CODE" &
                " WHERE A.DOC_STATUS = 'Y' AND A.DOC_RADIOLOGIST = 'Y' AND A.DOC_NAME LIKE @p0" &
                If(String.IsNullOrEmpty(dpType), "", " AND D.DPC_DPTYPE = @p1") & " ORDER BY A.DOC_NAME", "%" & sWord & "%", dpType)
        End Function

        Public Function GetRadiologyDescriptions(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRadiologyTypes(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
