Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskBLL

        Public Function GetNurseNotes(ByVal sPatientNo As String, ByVal visitno As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        ''' <summary>The procedures done at a nurses' assessment (PD_CODE, PDC_DESC).</summary>
        Public Function GetNurseProc(ByVal naSlno As Object) As DataTable
            Return DataHelper.GetTable("SELECT N.PD_CODE, P.PDC_DESC FROM NURSE_PROCEDURE N LEFT JOIN PROCEDURES P ON P.PD_CODE = N.PD_CODE WHERE N.NA_SLNO = @p0 ORDER BY N.NPR_SLNO", naSlno)
        End Function

        ''' <summary>The patient's next of kin (ContactPerson, ContactNo).</summary>
        Public Function GetPatientKinDetails(ByVal pt_no As String, ByVal visitNo As String) As DataTable
            Return DataHelper.GetTable("SELECT CONTACTPERSON AS ContactPerson, CONTACTNO AS ContactNo FROM PATIENT WHERE PT_NO = @p0 AND (CONTACTPERSON IS NOT NULL OR CONTACTNO IS NOT NULL)", pt_no)
        End Function

        Public Function LoadArrivalDate(ByVal currenttimetouse As Date, ByVal nurseNotesSlno As Integer, ByVal userProf As String, ByVal pt_no As String, ByVal doCode As String, ByVal visitno As String, ByVal value7 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function loadERDischargeSummary(ByVal sDoctor As String, ByVal sPatientNo As String, ByVal visitno As String, ByVal hoCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadNurseProcedure(ByVal e As String, ByVal value2 As String, ByVal value3 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
