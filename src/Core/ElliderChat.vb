Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Flat properties with no logic; ChatTime is a String and ChatTimeID an Object, so neither is
    ''' parsed as a time here.
    ''' </summary>
    Public Class ElliderChat

        Public Property ChatTime As String

        Public Property ChatTimeID As Object

        Public Property FromUserName As Object

        Public Property GroupChat As Object

        Public Property GroupChatUsCode As String

        Public Property msg As String

        Public Property ToUsCode As String

        Public Property ToUsname As Object

        Public Property Uscode As String

        Public Property Viewed As String

    End Class

End Namespace
