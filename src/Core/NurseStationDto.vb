Namespace Cylaza.Mediware.CAS.Core

    Public Class NurseStationDto

        Public Property BLOCKZEROSTOCKMEDICINE As Boolean

        Public Property CN_PHCODE As String

        Public Property CNLABCODE As String

        Public Property DefaultPharmacy As Boolean

        ''' <summary>
        ''' Typed Object, so it takes whatever value is assigned, including DBNull.
        ''' </summary>
        Public Property DISCHARGEDPATIENTS As Object

        ''' <summary>
        ''' A string, unlike the Boolean notification flag below, so callers compare its text.
        ''' </summary>
        Public Property ENABLENOTIFICATION As String

        Public Property EnableSampleRejectNotify As Boolean

        Public Property OU_PHCODE As String

        Public Property VERBALORDEREYEWITNESS As Boolean

    End Class

End Namespace
