Namespace Cylaza.Mediware.CAS.Core

    Public Class IPConsultDto

        ''' <summary>
        ''' Typed Object, so it can hold any key value, including DBNull.
        ''' </summary>
        Public Property OpnKey As Object

        Public Property VisitDate As Date

    End Class

End Namespace
