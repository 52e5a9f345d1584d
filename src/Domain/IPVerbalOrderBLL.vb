Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPVerbalOrderBLL

        Public Function Get_VerbalOrderCount(ByVal doCode As String) As Integer
            Throw New NotImplementedException()
        End Function

        ''' <summary>Active doctors whose name holds the word, the doctor doCode first.</summary>
        Public Function GetDoctorList(ByVal doCode As String, ByVal sWord As String) As DataTable
            Return DataHelper.GetTable("SELECT DO_CODE, DOC_NAME FROM DOCTOR WHERE NVL(DOC_STATUS, 'Y') = 'Y' AND UPPER(DOC_NAME) LIKE @p1 " &
                "ORDER BY CASE WHEN DO_CODE = @p0 THEN 0 ELSE 1 END, DOC_NAME", If(doCode, ""), "%" & If(sWord, "").ToUpper() & "%")
        End Function

        Public Function GetPatientOutlet(ByVal iP_No As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function Load_VerbalOrder(ByVal docode As String, ByVal value2 As Integer, ByVal iP_No As String, ByVal iPdDate As Date, ByVal callType As String, ByVal allData As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
