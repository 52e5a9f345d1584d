Namespace Cylaza.Mediware.CAS.Domain

    Public Class ObservationNotesBLL

        Public Function LoadObservationNotes(ByVal oNNSLNO As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
