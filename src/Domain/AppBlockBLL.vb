Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppBlockBLL

        ''' <summary>
        ''' The blockings of the doctors' (a comma list) slots from fromDate to toDate at the hospital:
        ''' time ranges (also as HHmm numbers AB_AppNFrom/To) and token ranges of a session.
        ''' </summary>
        Public Function GetAppSlotBlockingForDoctor(ByVal hospital As String, ByVal sDoctors As String, ByVal fromDate As Date, ByVal toDate As Date) As DataTable
            Return DataHelper.GetTable("SELECT B.APBLK_NO, B.AB_DOCTORCODE AS AB_DoctorCode, B.AB_DATE, DATE_FORMAT(B.AB_DATE, '%d/%m/%Y') AS datestring," &
                " B.AB_APPFROM AS AB_AppFrom, B.AB_APPTO AS AB_AppTo," &
                " CAST(DATE_FORMAT(B.AB_APPFROM, '%H%i') AS SIGNED) AS AB_AppNFrom, CAST(DATE_FORMAT(B.AB_APPTO, '%H%i') AS SIGNED) AS AB_AppNTo," &
                " B.AB_SESSIONCODE AS AB_SessionCode, B.APN_FROMTOKEN, B.APN_TOTOKEN, B.AB_BLOCKREMARKS AS AB_BlockRemarks" &
                " FROM APP_BLOCK B WHERE B.AB_HOSPITALCODE = @p0 AND FIND_IN_SET(B.AB_DOCTORCODE, @p1) > 0 AND B.AB_DATE >= @p2 AND B.AB_DATE < @p3" &
                " ORDER BY B.AB_DATE, B.AB_APPFROM, B.APN_FROMTOKEN",
                hospital, AppointmentBLL.CodeList(sDoctors), fromDate.Date, toDate.Date.AddDays(1))
        End Function

    End Class

End Namespace
