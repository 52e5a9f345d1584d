Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPNursingNotesBLL

        ''' <summary>The department of the doctor, through the doctor's speciality (DOCTOR, SPECIALITY); "" for an unknown doctor.</summary>
        Public Function GetDepartmentByDoCode(ByVal docode As String) As String
            Return DataHelper.GetScalar("SELECT S.DP_CODE FROM DOCTOR D JOIN SPECIALITY S ON S.SP_CODE = D.SP_CODE WHERE D.DO_CODE = @p0", docode) & ""
        End Function

        ''' <summary>
        ''' The nurses' progress notes of an in-patient stay. sSource "ORA": the notes migrated from the old
        ''' system (MgNs_Note), oldest first, from dtFrom on when a date is given.
        ''' </summary>
        Public Function GetNursingNotes(ByVal ip_no As String, ByVal dtFrom As Object, ByVal sSource As String) As DataTable
            Return DataHelper.GetTable("SELECT MN_SLNO, IP_NO, MGNS_DATE AS MgNs_Date, MGNS_NOTE AS MgNs_Note FROM MIGRATED_IP_NURSING_NOTES WHERE IP_NO = @p0 AND (@p1 IS NULL OR MGNS_DATE >= @p1) ORDER BY MGNS_DATE, MN_SLNO", ip_no, If(dtFrom Is Nothing OrElse IsDBNull(dtFrom), Nothing, dtFrom))
        End Function

        ''' <summary>
        ''' The templates of a type (value1), of the department dmCode when it is given and of the dynamic
        ''' template dtnSlNo when it is above 0. TempType 1 is a one-line template; TempDesc is its full text.
        ''' </summary>
        Public Function LoadTemplate(ByVal value1 As String, ByVal dmCode As String, ByVal dtnSlNo As Integer) As DataTable
            Return DataHelper.GetTable("SELECT TMN_SLNO, TMC_DESC, NVL(TMC_TEMPTYPE, '1') AS TempType, NVL(TMC_TEMPDESC, TMC_DESC) AS TempDesc FROM TEMPLATE_MASTER " &
                "WHERE TMC_TYPE = @p0 AND (NVL(@p1, '') = '' OR DP_CODE = @p1) AND (@p2 <= 0 OR DTN_SLNO = @p2) ORDER BY TMN_SLNO", value1, dmCode, dtnSlNo)
        End Function

    End Class

End Namespace
