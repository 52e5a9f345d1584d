Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPAdmissionBLL

        ''' <summary>The patient's row with its type (PTC_PTTYPE: VI VIP, VV VVIP).</summary>
        Public Function checkvip(ByVal ptno As String) As DataTable
            Return DataHelper.GetTable("SELECT PT_NO, PTTYPE AS PTC_PTTYPE FROM PATIENT WHERE PT_NO = @p0", If(ptno, ""))
        End Function

    End Class

End Namespace
