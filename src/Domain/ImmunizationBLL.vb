Namespace Cylaza.Mediware.CAS.Domain

    Public Class ImmunizationBLL

        ''' <summary>The standard remarks (imm_remarks) of the vaccination of the immunization immnSlno that contain sWord.</summary>
        Public Function GetImmnRemarks(ByVal immnSlno As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT R.IMM_REMARKS AS imm_remarks FROM IMMUNIZATION_REMARK R JOIN IMMUNIZATION I ON I.VACCINATION = R.VACCINATION WHERE I.IMMN_SLNO = @p0 AND UPPER(R.IMM_REMARKS) LIKE @p1 ORDER BY R.IMM_REMARKS", immnSlno, "%" & UCase(If(sWord, "")) & "%")
        End Function

        ''' <summary>
        ''' The vaccinations of a patient (given_date, VACCINATION, Due_DATE, END_DueDATE, given_remarks), by due date:
        ''' sVaccination limits them to one vaccine; bDueOnly keeps those not given; bWithGiven False leaves out those given;
        ''' sDoctor, when given, those that the doctor recorded.
        ''' </summary>
        Public Function LoadImmunization(ByVal pt_no As String, ByVal sVaccination As String, ByVal bDueOnly As Boolean, ByVal bWithGiven As Boolean, ByVal sVisitNo As String, ByVal sDoctor As String) As DataTable
            Dim sql As String = "SELECT IMMN_SLNO, TO_CHAR(GIVEN_DATE, 'DD/MM/YYYY') AS given_date, VACCINATION, TO_CHAR(DUE_DATE, 'DD/MM/YYYY') AS Due_DATE, TO_CHAR(END_DUEDATE, 'DD/MM/YYYY') AS END_DueDATE, GIVEN_REMARKS AS given_remarks, DO_CODE FROM IMMUNIZATION WHERE PT_NO = @p0"
            If sVaccination <> "" Then sql &= " AND VACCINATION = @p1"
            If bDueOnly Then sql &= " AND GIVEN_DATE IS NULL"
            If Not bWithGiven Then sql &= " AND GIVEN_DATE IS NULL"
            Return DataHelper.GetTable(sql & " ORDER BY DUE_DATE, IMMN_SLNO", pt_no, sVaccination)
        End Function

    End Class

End Namespace
