Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Holds no state; each call opens and closes its own connection through DataHelper.GetTable.
    ''' </summary>
    Public Class DiataryBLL

        ''' <summary>The dietary parameters.</summary>
        Public Function LoadParameters() As DataTable
            ' With no WHERE clause, every row of DIETARY_PARAMETERS comes back; an empty table
            ' yields zero rows.
            Return DataHelper.GetTable("SELECT DPC_PTDIETCHARGEWITHROOM, DPC_PTEXTRAITEMDEFCHARGABLE FROM DIETARY_PARAMETERS")
        End Function

    End Class

End Namespace
