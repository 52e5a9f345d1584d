Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskBLL

        Public Function EMR_NursesAssessment(ByVal pt_no As String, ByVal doCode As String, ByVal opn_key As String, ByVal hoCode As String, ByVal cModule As String, ByVal visitNo As String, ByVal entryDate As String, ByVal entryFrom As String, ByVal value9 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetNurseNotes(ByVal sPatientNo As String, ByVal visitno As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNurseProc(ByVal value1 As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientKinDetails(ByVal pt_no As String, ByVal visitNo As String) As DataTable
            Throw New NotImplementedException()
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
