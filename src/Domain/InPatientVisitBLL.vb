Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatientVisitBLL

        ''' <summary>The visit types; visitPara is the page's given condition on VISITYPE.</summary>
        Public Function GetVisitTypeAsDt(ByVal visitPara As String) As DataTable
            Return DataHelper.GetTable("SELECT VISITYPE.VS_CODE, VISITYPE.VSC_DESC, VISITYPE.VSC_CONSULT FROM VISIT_TYPE VISITYPE" &
                If(String.IsNullOrWhiteSpace(visitPara), "", " WHERE " & visitPara) & " ORDER BY VISITYPE.VSC_DESC")
        End Function

    End Class

End Namespace
