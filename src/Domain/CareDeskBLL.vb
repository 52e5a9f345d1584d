Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskBLL

        ''' <summary>The nurses' assessments of kind naCode (e.g. ERASSESSMENT) of the patient's visit (NA_SLNO, ENT_DATE), the first entered first.</summary>
        Public Function GetNurseNotes(ByVal sPatientNo As String, ByVal visitno As String, ByVal naCode As String) As DataTable
            Return DataHelper.GetTable("SELECT NA_SLNO, ENT_DATE FROM NURSES_ASSESSMENT WHERE PT_NO = @p0 AND VISIT_NO = @p1 AND NA_CODE = @p2 ORDER BY ENT_DATE, NA_SLNO", sPatientNo, visitno, naCode)
        End Function

        ''' <summary>The active procedures whose description holds the filter (PdCode, pdcdesc), by description.</summary>
        Public Function GetProcedureList(ByVal sFilter As String) As DataTable
            Return DataHelper.GetTable("SELECT PD_CODE AS PdCode, PDC_DESC AS pdcdesc FROM PROCEDURES WHERE NVL(PDC_STATUS, 'Y') = 'Y' AND UPPER(PDC_DESC) LIKE @p0 ORDER BY PDC_DESC", SqlText.LikeWord(sFilter))
        End Function

        ''' <summary>The procedures done at a nurses' assessment (PD_CODE, PDC_DESC).</summary>
        Public Function GetNurseProc(ByVal naSlno As Object) As DataTable
            Return DataHelper.GetTable("SELECT N.PD_CODE, P.PDC_DESC FROM NURSE_PROCEDURE N LEFT JOIN PROCEDURES P ON P.PD_CODE = N.PD_CODE WHERE N.NA_SLNO = @p0 ORDER BY N.NPR_SLNO", naSlno)
        End Function

        ''' <summary>The patient's next of kin (ContactPerson, ContactNo).</summary>
        Public Function GetPatientKinDetails(ByVal pt_no As String, ByVal visitNo As String) As DataTable
            Return DataHelper.GetTable("SELECT CONTACTPERSON AS ContactPerson, CONTACTNO AS ContactNo FROM PATIENT WHERE PT_NO = @p0 AND (CONTACTPERSON IS NOT NULL OR CONTACTNO IS NOT NULL)", pt_no)
        End Function

        ''' <summary>
        ''' The arrival time (NAD_ARRIVALTIME) recorded on the nurses' assessment nurseNotesSlno (0: the patient's first of
        ''' kind naCode for the visit); currenttimetouse when it has none.
        ''' </summary>
        Public Function LoadArrivalDate(ByVal currenttimetouse As Date, ByVal nurseNotesSlno As Integer, ByVal userProf As String, ByVal pt_no As String, ByVal doCode As String, ByVal visitno As String, ByVal naCode As String) As DataTable
            Return DataHelper.GetTable("SELECT NA_SLNO, NVL(NAD_ARRIVALTIME, @p0) AS NAD_ARRIVALTIME FROM NURSES_ASSESSMENT WHERE (NA_SLNO = @p1 OR (@p1 = 0 AND PT_NO = @p2 AND VISIT_NO = @p3 AND NA_CODE = @p4)) ORDER BY ENT_DATE, NA_SLNO LIMIT 1", currenttimetouse, nurseNotesSlno, pt_no, visitno, naCode)
        End Function

        ''' <summary>The doctor's ER discharge summary of the patient's visit, the latest.</summary>
        Public Function loadERDischargeSummary(ByVal sDoctor As String, ByVal sPatientNo As String, ByVal visitno As String, ByVal hoCode As Object) As DataTable
            Return DataHelper.GetTable("SELECT * FROM ER_DISCHARGE_SUMMARY WHERE PT_NO = @p0 AND VISIT_NO = @p1 AND DO_CODE = @p2 ORDER BY ODC_SLNO DESC LIMIT 1", sPatientNo, visitno, sDoctor)
        End Function

        Public Function LoadNurseProcedure(ByVal e As String, ByVal value2 As String, ByVal value3 As Integer) As DataTable
            ' Nursing procedures (PDC_NURSEPROC Y) that the given condition (" and PDC_DESC like ...")
            ' keeps, at most value3.
            Return DataHelper.GetTable("SELECT PD_CODE, PDC_DESC FROM PROCEDURES WHERE PDC_NURSEPROC = 'Y' " & e & " ORDER BY PDC_DESC LIMIT " & value3)
        End Function

    End Class

End Namespace
