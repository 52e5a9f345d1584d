Namespace Cylaza.Mediware.CAS.Core

    Public Class CareDeskSettingsDto

        Public Property MedHistHead As String

        Public Property PAINSCALE As String

        Public Property PastMedHistHead As String

        ''' <summary>
        ''' Reads False unless set; DoctorSettingsDto has a member of the same name.
        ''' </summary>
        Public Property ShowSignificantData As Boolean

    End Class

End Namespace
