Namespace Cylaza.Mediware.CAS.Core

    Public Class DiagnosisDto

        Public Property Do_Code As String

        ''' <summary>
        ''' Reads False unless set; ICD_Code and ICD_Version are kept as separate strings.
        ''' </summary>
        Public Property Favourite As Boolean

        Public Property ICD_Code As String

        Public Property ICD_Version As String

    End Class

End Namespace
