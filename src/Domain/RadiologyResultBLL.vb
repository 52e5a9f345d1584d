Namespace Cylaza.Mediware.CAS.Domain

    Public Class RadiologyResultBLL

        ''' <summary>The active organs whose name contains the word.</summary>
        Public Function GetActiveOrgans(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT PO_CODE, POC_DESC FROM ORGAN WHERE NVL(POC_ACTIVE, 'Y') = 'Y' AND UPPER(POC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY POC_DESC", sWord)
        End Function

        ''' <summary>The active radiology procedures (PROCEDURES of module RAD) whose name contains the word.</summary>
        Public Function GetActiveProcedureList(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT PD_CODE, PDC_DESC FROM PROCEDURES WHERE PDC_MODULE = 'RAD' AND NVL(PDC_STATUS, 'Y') = 'Y' AND UPPER(PDC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY PDC_DESC", sWord)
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

        ''' <summary>The radiology examinations whose name contains the word.</summary>
        Public Function GetRadiologyDescriptions(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT PE_CODE, PEC_DESC, PEC_ALIAS, PEC_STATUS FROM RADIOLOGY_EXAM WHERE UPPER(PEC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY PEC_DESC", sWord)
        End Function

        ''' <summary>The radiology types whose name contains the word.</summary>
        Public Function GetRadiologyTypes(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT PRC_CODE, PRC_DESC FROM RADIOLOGY_TYPE WHERE UPPER(PRC_DESC) LIKE '%' || UPPER(NVL(@p0, '')) || '%' ORDER BY PRC_DESC", sWord)
        End Function

    End Class

End Namespace
