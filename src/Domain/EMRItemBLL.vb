Namespace Cylaza.Mediware.CAS.Domain

    Public Class EMRItemBLL

        Public Function AddRemoveCompMandatory(ByVal doCode As String, ByVal value2 As EMRItemDto, ByVal check As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function AddRemoveFavourite(ByVal doCode As String, ByVal eMRItems As EMRItemDto, ByVal nType As Integer) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function AddRemovePrevious(ByVal doCode As String, ByVal objEmritemDto As EMRItemDto, ByVal check As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function CheckPrevious(ByVal doCode As String, ByVal objEmritemDto As EMRItemDto) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Create(ByVal eMRItems As EMRItemDto) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function DeleteFavourite(ByVal doCode As String, ByVal eMRItems As EMRItemDto) As String
            Throw New NotImplementedException()
        End Function

        Public Function DeleteTemplate(ByVal sTemplateSlno As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function GetDictionaryWords(ByVal value1 As Object, ByVal value2 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmrItems(ByVal emrType As Object, ByVal doCode As String, ByVal sFilter As String, ByVal value4 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmrTemplate(ByVal sWord As String, ByVal value2 As String, ByVal sFrom As String, ByVal docode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRefDoctors(ByVal word As String, ByVal value2 As String, ByVal value3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTemplates(ByVal sectionCode As String, ByVal sWord As String, ByVal value3 As String, ByVal doCode As String, ByVal value5 As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTemplatesByType(ByVal templateType As String, ByVal sWord As String) As Object
            Throw New NotImplementedException()
        End Function

        Public Function SaveItemOrder(ByVal doCode As String, ByVal eMRItems As EMRItemDto) As String
            Throw New NotImplementedException()
        End Function

        Public Function SaveTemplate(ByVal value1 As Object, ByVal value2 As Object, ByVal sTmpSlno As String, ByVal value4 As Object) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
