Namespace Cylaza.Mediware.CAS.Domain

    Public Class ImmunizationBLL

        Public Function GetImmnRemarks(ByVal immnSlno As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadImmunization(ByVal pt_no As String, ByVal value2 As String, ByVal value3 As Boolean, ByVal value4 As Boolean, ByVal value5 As String, ByVal sDoctor As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
