Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppBlockBLL

        Public Function GetAppSlotBlockingForDoctor(ByVal hospital As String, ByVal sDoctors As String, ByVal ldHolidayDate As Date, ByVal ldHolidayDate2 As Date) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
