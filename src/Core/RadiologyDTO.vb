Namespace Cylaza.Mediware.CAS.Core

    Public Class RadiologyDTO

        Public Property Address1 As String

        Public Property BookDate As Date

        Public Property DOB As Object

        Public Property DoCode As String

        ''' <summary>
        ''' Typed Object here, unlike PhysioDTO, so an absent edit date can be held as DBNull
        ''' instead of Date.MinValue.
        ''' </summary>
        Public Property EditDate As Object

        Public Property Email As Object

        Public Property EntryDate As Date

        Public Property FromTime As Date

        ''' <summary>
        ''' Gender and Mobile are strings here, whereas PhysioDTO types them as Object.
        ''' </summary>
        Public Property Gender As String

        Public Property Mobile As String

        Public Property PatientName As Object

        Public Property PatientNo As String

        Public Property PTC_CONFIRM As Object

        Public Property PTC_MARK As Object

        Public Property ToTime As Date

        Public Property UserCode As String

    End Class

End Namespace
