Namespace Cylaza.Mediware.CAS.Core

    Public Class GenFunction

        Public Shared Function AddToLogFile(ByVal value1 As String, ByVal ex As Object, Optional ByVal value3 As String = "", Optional ByVal value4 As String = "") As Object
            Throw New NotImplementedException()
        End Function

        Public Function ConvertToDate(ByVal sDate As Object, ByVal ldHolidayDate As Date, ByVal value3 As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Sub ConvertToTime(ByVal sNewAppTime As String, ByVal timeFromDate As Date, ByVal value3 As String)
            Throw New NotImplementedException()
        End Sub

        Public Function GetConfiguration(ByVal value1 As String) As String
            Throw New NotImplementedException()
        End Function

        Public Shared Function GetDateString(ByVal nStartH As Object, ByVal value2 As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetLocalTime(ByVal consultStartTimeLocal As Date, ByVal value2 As String) As String
            Throw New NotImplementedException()
        End Function

        Public Shared Function HighlightWord(ByVal sValue As String, ByVal sWord As String, Optional ByVal value3 As String = "") As String
            Throw New NotImplementedException()
        End Function

        Public Function SendRequest(ByVal value1 As String, ByVal jsonData As String, ByVal value3 As String, ByVal jsonResponseString As String, ByVal headers As Dictionary(Of String, String)) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
