Namespace Cylaza.Mediware.CAS.Core

    Public Class PatientFileDto

        ''' <summary>
        ''' Typed Object, so any kind of identifier, or DBNull, can be stored.
        ''' </summary>
        Public Property ftpFilePathID As Object

    End Class

End Namespace
