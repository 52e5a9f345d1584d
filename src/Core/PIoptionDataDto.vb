Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Filled from PIC_DATA1 and PIC_DATA2, or left as empty strings when no row matches.
    ''' </summary>
    Public Class PIoptionDataDto

        Public Property PIoptData1 As String

        Public Property PIoptData2 As String

    End Class

End Namespace
