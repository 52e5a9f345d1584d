Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSPatientSearchBLL

        Public Function GetSalutaionList(ByVal userCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetVisitDoctorName(ByVal pt_no As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
