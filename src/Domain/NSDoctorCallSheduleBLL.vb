Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSDoctorCallSheduleBLL

        ''' <summary>The statuses of doctor calls that hold the word.</summary>
        Public Function GetDoctorCallStatus(ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT CALLSTATUS FROM DOCTOR_CALL_STATUS WHERE CALLSTATUS LIKE @p0 ORDER BY CALLSTATUS", "%" & sWord & "%")
        End Function

    End Class

End Namespace
