Namespace Cylaza.Mediware.CAS.Core

    Public Class CSSDbookingSaveDto

        Public Property endTime As Date

        Public Property Equipment As String

        Public Property Remarks As String

        Public Property Slno As Long

        Public Property startTime As Date

    End Class

End Namespace
