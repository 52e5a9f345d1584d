Namespace Cylaza.Mediware.CAS.Domain

    Public Class GraphicalRadiologyBLL

        Public Function AddRemoveFavourites(ByVal pdCode As String, ByVal doCode As String, ByVal sMode As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function GetRadiologyMenu(ByVal peCode As String, ByVal menutype As String, ByVal leftRight As String, ByVal blnFav As Boolean, ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
