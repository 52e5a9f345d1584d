Namespace Cylaza.Mediware.CAS.Domain

    Public Class AntenatalBLL

        ''' <summary>The antenatal course visits of the patient (of the consultation opnKey when it is not 0), by date (ascending unless sAscendOrder is N); dates as dd/MM/yyyy.</summary>
        Public Function LoadAntenatalCourse(ByVal opnKey As Integer, ByVal patientNo As String, ByVal sAscendOrder As String) As DataTable
            Return DataHelper.GetTable("SELECT AC_SLNO, PT_NO, OPN_KEY, DATE_FORMAT(AC_DATE, '%d/%m/%Y') AS AC_DATE, NVL(AC_WEIGHT, 0) AS AC_WEIGHT, AC_BP, ACC_COMPLAINTS, AC_GESTAGE, AC_GESTAGEU," &
                " AC_FUNDALHT, AC_URINESUG, AC_HB, AC_PRESENTN, AC_FH, AC_ODEMAFT, AC_HRISK, AC_SIGN, AC_COMM, ACC_LIQUORSTATE, DATE_FORMAT(AND_RETVISIT, '%d/%m/%Y') AS AND_RETVISIT" &
                " FROM ANTENATAL_COURSE WHERE PT_NO = @p0 AND (@p1 = 0 OR OPN_KEY = @p1) ORDER BY ANTENATAL_COURSE.AC_DATE " & If(sAscendOrder = "N", "DESC", "ASC") & ", AC_SLNO",
                patientNo, opnKey)
        End Function

        ''' <summary>The antenatal notes of the consultation opnKey.</summary>
        Public Function LoadAntenatalNotes(ByVal opnKey As Integer, ByVal value2 As String, ByVal value3 As String, ByVal minValue As Object, ByVal minValue2 As Object, ByVal value6 As String) As DataTable
            Return DataHelper.GetTable("SELECT * FROM ANTENATAL_NOTES WHERE OPN_KEY = @p0", opnKey)
        End Function

        ''' <summary>The obstetric lab remarks of the patient, by date; the date as dd/MM/yyyy.</summary>
        Public Function LoadObstetricsRemarks(ByVal opnKey As Integer, ByVal patientNo As String) As DataTable
            Return DataHelper.GetTable("SELECT OR_SLNO, DATE_FORMAT(ORD_DATE, '%d/%m/%Y') AS ORD_Date, ORC_BLOODGROUP AS ORC_BloodGroup, ORC_HAEMOGLOBIN AS ORC_Haemoglobin," &
                " ORC_URINE AS ORC_Urine, ORC_RBS, ORC_GCT, ORC_GTT, ORC_HBSAG, ORC_HIV, ORC_VRDL, ORC_TSH, ORC_PLATELET AS ORC_Platelet, ORC_HCV, ORC_HBA1C, ORC_FBS, ORC_PPBS" &
                " FROM OBSTETRICS_REMARKS WHERE PT_NO = @p0 ORDER BY OBSTETRICS_REMARKS.ORD_DATE, OR_SLNO", patientNo)
        End Function

        ''' <summary>The previous pregnancies: of the patient for the summary (sMode "SUMMARY"), else those entered in the consultation opnKey; by year.</summary>
        Public Function LoadPrevPregnancyDetails(ByVal opnKey As Integer, ByVal patientNo As String, ByVal sMode As String, ByVal minValue As Object, ByVal minValue2 As Object) As DataTable
            Return DataHelper.GetTable("SELECT PP_SLNO, PT_NO, OPN_KEY, PP_YEAR, PP_GENDER, PP_GESTAGE, NVL(PP_BIRTHWT, 0) AS PP_BIRTHWT, PP_DELTYPE, PP_BIRTHPLACE," &
        " PP_DURATION, PPC_CURRSTATUS, PP_COMMENTS FROM ANTENATAL_PREV_PREGNANCY WHERE PT_NO = @p0 AND (@p1 = 'SUMMARY' OR OPN_KEY = @p2) ORDER BY PP_YEAR, PP_SLNO",
                                       patientNo, If(sMode, ""), opnKey)
        End Function

    End Class

End Namespace
