' The request and response contracts of the drug database service, as the page methods
' GetDrugInfo and GetDrugInteraction send and read them (JSON).
Namespace DrugDatabase

    Public Class DrugInfoRequest
        Public Property authorisationId As String
        Public Property requestType As String
        Public Property requestId As String
        Public Property externalMedicine As String
    End Class

    ''' <summary>
    ''' data holds the drug's information as an HTML fragment.
    ''' </summary>
    Public Class DrugInfoHtml
        Public Property data As String
    End Class

    Public Class DrugInteractionRequest
        Public Property authorisationId As String
        Public Property genericCodes As List(Of String)
        Public Property allergyCodes As List(Of String)
        ''' <summary>
        ''' Each code goes as an object with icdCode and icdCodeType rather than as a bare string.
        ''' </summary>
        Public Property icdCodes As List(Of IcdCode)
        Public Property patientProfile As PatientProfile
    End Class

    Public Class IcdCode
        Public Property icdCode As String
        Public Property icdCodeType As String
    End Class

    Public Class PatientProfile
        Public Property patientId As String
        Public Property encounterID As String
        Public Property encounterType As String
        Public Property doctorCode As String
        Public Property gender As String
        Public Property dayAge As Integer
        Public Property monthAge As Integer
        Public Property yearAge As Integer
        Public Property lactating As Boolean
    End Class

    Public Class DrugInteractionHtml
        Public Property html As String
    End Class

    ''' <summary>
    ''' The interaction answer nests its HTML one level deeper than the drug information answer:
    ''' data.html rather than data.
    ''' </summary>
    Public Class DrugInteractionResponseHtml
        Public Property data As DrugInteractionHtml
    End Class

End Namespace
