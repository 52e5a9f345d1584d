' Members of the page that its request types and lab result code call and that no file of the
' first commit holds. Each gets its real body in the issue of its module.
Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    Private Function NIXString(ByVal nCount As Integer) As String
        Throw New NotImplementedException()
    End Function

    Private Function Categorize(ByVal PrevPDC_DESC As String, ByVal PrevPD_Code As String, ByVal GroupDesc As Object, ByVal ResultDate As Object, ByVal PrintFlag As Object) As String
        Throw New NotImplementedException()
    End Function

    Private Function ConvertRtfToText(ByVal sRtf As String, ByVal bKeepFormat As Boolean, ByVal bPlainText As Boolean) As String
        Throw New NotImplementedException()
    End Function

    Private Function NL2BR(ByVal sText As String) As String
        Throw New NotImplementedException()
    End Function

    Private Sub Treatment_Summary(ByVal pt_no As String, ByVal DoCode As String, ByVal opn_key As String, ByVal IpDate As Date)
        Throw New NotImplementedException()
    End Sub

    Private Sub ER_NursesAssessment(ByVal pt_no As String, ByVal SelDoCode As String, ByVal opn_key As String, ByVal Mhcode As String, ByVal ER As String)
        Throw New NotImplementedException()
    End Sub

    Private Sub EMR_EyeExamSummary(ByVal pt_no As String, ByVal DoCode As String, ByVal VisitNo As String, ByVal Type As String)
        Throw New NotImplementedException()
    End Sub

    Private Sub EMR_EyeExaminSummary(ByVal pt_no As String, ByVal DoCode As String, ByVal VisitNo As String)
        Throw New NotImplementedException()
    End Sub

    Private Sub GetProcedureTemplates(ByVal DoCode As String, ByVal ShowAll As Boolean)
        Throw New NotImplementedException()
    End Sub

    Private Sub GetSpecialcareTemplates(ByVal DoCode As String, ByVal ShowAll As Boolean)
        Throw New NotImplementedException()
    End Sub

    Private Sub EMR_AllergyGetExternalMedicineList(ByVal Word As String, ByVal TextObj As String, ByVal DoCode As String)
        Throw New NotImplementedException()
    End Sub

    Private Sub GetTemplateMedicines(ByVal TempCode As String, ByVal DoCode As String, ByVal sWord As String, ByVal Mode As String, ByVal GenericCode As String, ByVal PharmacyCode As String, ByVal ConsultType As String, ByVal OraConn As String)
        Throw New NotImplementedException()
    End Sub

End Class
