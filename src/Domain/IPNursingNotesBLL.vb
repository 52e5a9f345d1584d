Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPNursingNotesBLL

        ''' <summary>The department of the doctor, through the doctor's speciality (DOCTOR, SPECIALITY); "" for an unknown doctor.</summary>
        Public Function GetDepartmentByDoCode(ByVal docode As String) As String
            Return DataHelper.GetScalar("SELECT S.DP_CODE FROM DOCTOR D JOIN SPECIALITY S ON S.SP_CODE = D.SP_CODE WHERE D.DO_CODE = @p0", docode) & ""
        End Function

        Public Function GetNursingNotes(ByVal ip_no As String, ByVal value2 As Object, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadTemplate(ByVal value1 As String, ByVal dmCode As String, ByVal dtnSlNo As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
