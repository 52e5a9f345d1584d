Namespace Cylaza.Mediware.CAS.Domain

    Public Class ReferenceBLL

        ''' <summary>How many medicines wait for the doctor's approval (MAC_STATUS P).</summary>
        Public Function CheckMedicineApprovalPendingCount(ByVal doCode As String) As Integer
            Return CInt(DataHelper.GetScalar("SELECT COUNT(*) FROM MEDICINE_APPROVAL WHERE DO_CODE = @p0 AND MAC_STATUS = 'P'", doCode))
        End Function

        ''' <summary>
        ''' The in-patients referred to the doctors (doCodes is the inside of a quoted IN list, e.g.
        ''' D1','D2) that are still in or were discharged within the last dichargeHours hours, in the
        ''' nursing station nsCode when one is given; openOnly "Y" keeps the references not yet closed.
        ''' </summary>
        Public Function GetReferencePatient(ByVal doCodes As String, ByVal nsCode As String, ByVal dichargeHours As Object, ByVal openOnly As String) As DataTable
            Dim values As New List(Of Object) From {doCodes, Date.Now.AddHours(-Val(dichargeHours & "")), If(nsCode, ""), If(openOnly, "")}
            Dim sDoctors As String = SqlText.InMarks(doCodes, values)
            Return DataHelper.GetTable(InPatientBLL.InPatientSelect &
                " JOIN IP_REFERENCE CV ON CV.IP_NO = I.IP_NO LEFT JOIN IP_TRANSFER TR ON TR.IP_NO = I.IP_NO AND 1 = 0" &
                " WHERE CV.REF_DOCODE IN (" & sDoctors & ") AND (NVL(I.IPC_STATUS, 'N') = 'N' OR I.IPD_DISC >= @p1)" &
                " AND (@p2 = '' OR B.NS_CODE = @p2) AND (@p3 <> 'Y' OR CV.CVC_CLOSE = 'N')" &
                " ORDER BY CV.CVD_DATE", values.ToArray())
        End Function

    End Class

End Namespace
