Namespace Cylaza.Mediware.CAS.Domain

    Public Class POAMasterBLL

        ''' <summary>
        ''' The present-on-admission indicators whose code begins with the search criteria and,
        ''' when a second word is given, whose description holds it; by code.
        ''' </summary>
        Public Function POARetrieveAsDt(ByVal searchCriteria As String, ByVal searchAll As Object) As DataTable
            Dim sAll As String = If(searchAll, "").ToString()
            Return DataHelper.GetTable("SELECT PA_CODE, PAC_DESC FROM POA_MASTER WHERE PA_CODE LIKE @p0" &
                If(sAll = "", "", " AND PAC_DESC LIKE @p1") & " ORDER BY PA_CODE", searchCriteria & "%", "%" & sAll & "%")
        End Function

    End Class

End Namespace
