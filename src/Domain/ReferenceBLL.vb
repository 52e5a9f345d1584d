Namespace Cylaza.Mediware.CAS.Domain

    Public Class ReferenceBLL

        ''' <summary>How many medicines wait for the doctor's approval (MAC_STATUS P).</summary>
        Public Function CheckMedicineApprovalPendingCount(ByVal doCode As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM MEDICINE_APPROVAL WHERE DO_CODE = @p0 AND MAC_STATUS = 'P'", doCode))
        End Function

        Public Function GetReferencePatient(ByVal doCode As String, ByVal value2 As String, ByVal dichargeHours As Object, ByVal value4 As String) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
