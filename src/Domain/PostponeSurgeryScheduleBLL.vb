Namespace Cylaza.Mediware.CAS.Domain

    Public Class PostponeSurgeryScheduleBLL

        ''' <summary>The doctor's kind of theatre resource: AN for an anaesthetist, SR for a surgeon.</summary>
        Public Function DocSurType(ByVal doCode As String) As String
            Return If(CStr(DataHelper.GetScalar("SELECT DOC_SURGEON FROM DOCTOR WHERE DO_CODE = @p0", doCode) & "") = "N", "AN", "SR")
        End Function

        ''' <summary>How many theatre bookings wait for the doctor's approval as a resource of the kind ps_Type.</summary>
        Public Function SurgeryApprovalCount(ByVal doCode As String, ByVal ps_Type As String) As String
            Return CStr(DataHelper.GetScalar("SELECT COUNT(*) FROM THEATRE_RESOURCE R JOIN THEATRE_BOOKING B ON B.TB_SLNO = R.TB_SLNO " &
                "WHERE R.DO_CODE = @p0 AND R.TBC_TYPE = @p1 AND R.TRC_APPROVED = 'N' AND NVL(B.TB_CANCEL, 'N') <> 'Y'", doCode, ps_Type))
        End Function

    End Class

End Namespace
