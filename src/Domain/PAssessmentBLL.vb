Namespace Cylaza.Mediware.CAS.Domain

    Public Class PAssessmentBLL

        Public Function GetAdmissionReason(ByVal sWord As String, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadPatientype(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadRoomCat(ByVal sFilter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
