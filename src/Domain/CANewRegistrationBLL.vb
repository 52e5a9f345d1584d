Namespace Cylaza.Mediware.CAS.Domain

    Public Class CANewRegistrationBLL

        ''' <summary>
        ''' The active doctors whose name holds the word, by name; from the ER (CallFrom "ER") the
        ''' casualty doctors only.
        ''' </summary>
        Public Function GetDoctors(ByVal word As String, ByVal callFrom As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE, DOC_NAME FROM DOCTOR WHERE DOC_STATUS = 'Y' AND DOC_NAME LIKE @p0" &
                If(callFrom = "ER", " AND DOC_CASUALTY = 'Y'", "") & " ORDER BY DOC_NAME", "%" & word & "%")
        End Function

    End Class

End Namespace
