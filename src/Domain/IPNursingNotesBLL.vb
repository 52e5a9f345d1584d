Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPNursingNotesBLL

        Public Function GetDepartmentByDoCode(ByVal docode As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetNursingNotes(ByVal ip_no As String, ByVal value2 As Object, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadTemplate(ByVal value1 As String, ByVal dmCode As String, ByVal dtnSlNo As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
