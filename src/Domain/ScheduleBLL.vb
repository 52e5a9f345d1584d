Namespace Cylaza.Mediware.CAS.Domain

    Public Class ScheduleBLL

        Public Function GetScheduleForDoctor(ByVal sDoctors As String, ByVal actStart As Date, ByVal dtAppDate As Date, ByVal hospital As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
