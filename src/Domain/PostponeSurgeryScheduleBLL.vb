Namespace Cylaza.Mediware.CAS.Domain

    Public Class PostponeSurgeryScheduleBLL

        Public Function DocSurType(ByVal doCode As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function SurgeryApprovalCount(ByVal doCode As String, ByVal ps_Type As String) As String
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
