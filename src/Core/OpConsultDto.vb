Namespace Cylaza.Mediware.CAS.Core

    Public Class OpConsultDto

        ''' <summary>
        ''' A string here, while IPConsultDto holds its key as Object.
        ''' </summary>
        Public Property OpnKey As String

        Public Property OtherDiagnosis As String

    End Class

End Namespace
