Namespace Cylaza.Mediware.CAS.Domain

    Public Class MedProductionBLL

        Public Function GetNonSteriliazedCSSDBatches(ByVal strKit As String, ByVal strStoreCode As String, ByVal strSearch As String, ByVal steril As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNonSteriliazedCSSDKits(ByVal item_Desc As String, ByVal steril As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
