Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPVerbalOrderBLL

        Public Function Get_VerbalOrderCount(ByVal doCode As String) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorList(ByVal doCode As String, ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientOutlet(ByVal iP_No As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function Load_VerbalOrder(ByVal docode As String, ByVal value2 As Integer, ByVal iP_No As String, ByVal iPdDate As Date, ByVal callType As String, ByVal allData As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
