Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>The helpers of the clinical summaries for values read from the database.</summary>
    Public Class ClassDbFunctions

        ''' <summary>A date column's value written in sFormat; "" for DBNull.</summary>
        Public Function GetDateString(ByVal oDate As Object, ByVal sFormat As String) As String
            Return GenFunction.GetDateString(oDate, sFormat)
        End Function

    End Class

End Namespace
