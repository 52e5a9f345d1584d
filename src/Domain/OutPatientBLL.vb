Namespace Cylaza.Mediware.CAS.Domain

    Public Class OutPatientBLL

        Public Function GetEmpanelledAdmitList(ByVal doCode As String, ByVal fromDt As Object, ByVal toDt As Date, ByVal value4 As String, ByVal value5 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetEmpanelledPatientProgressNotes(ByVal pTNo As String, ByVal eacSlno As String, ByVal docCode As String, ByVal value4 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmpanelledRequestList(ByVal doCode As String, ByVal fromDt As Object, ByVal toDt As Date, ByVal value4 As String, ByVal value5 As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceQuery(ByVal value1 As String, ByVal doCode As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOutPatientList(ByVal doCode As String, ByVal docLstDate As Date, ByVal stToDate As Date, ByVal value4 As String, ByVal value5 As String, ByVal value6 As String, ByVal triageCat As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetStopConsultationDet(ByVal hoCode As Object, ByVal value2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
