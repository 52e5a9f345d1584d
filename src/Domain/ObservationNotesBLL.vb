Namespace Cylaza.Mediware.CAS.Domain

    Public Class ObservationNotesBLL

        ''' <summary>The observation note oNNSLNO (OBSERVATION_NOTES).</summary>
        Public Function LoadObservationNotes(ByVal oNNSLNO As String) As DataTable
            ' The key is passed as a parameter and compared exactly, and the result carries the
            ' key back alongside the note text.
            Return DataHelper.GetTable("SELECT ONN_SLNO, ONC_OBSERNOTES FROM OBSERVATION_NOTES WHERE ONN_SLNO = @p0", oNNSLNO)
        End Function

    End Class

End Namespace
