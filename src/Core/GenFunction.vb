Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Hosting

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' The general helpers that the pages call: dates and times in the hospital's formats,
    ''' highlighting of a search word, settings, the error log and HTTP requests to services.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>Appends a line with the time, the message and the exception to the application's log file.</summary>
        Public Shared Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, Optional ByVal sModule As String = "", Optional ByVal sUser As String = "")
            Try
                Dim sFile As String = LogFilePath()
                Directory.CreateDirectory(Path.GetDirectoryName(sFile))
                Dim sb As New StringBuilder()
                sb.Append(DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture)).Append(" ").Append(sMessage)
                If sModule <> "" Then sb.Append(" Module : ").Append(sModule)
                If sUser <> "" Then sb.Append(" User : ").Append(sUser)
                If ex IsNot Nothing Then sb.Append(Environment.NewLine).Append(ex.ToString())
                File.AppendAllText(sFile, sb.ToString() & Environment.NewLine)
            Catch
                ' Logging must never break the request that logs.
            End Try
        End Sub

        ''' <summary>The log file: the setting LogFile, else App_Data/Logs/Error.log under the application.</summary>
        Public Shared Function LogFilePath() As String
            Dim sFile As String = ConfigurationManager.AppSettings("LogFile")
            If String.IsNullOrEmpty(sFile) Then
                Dim sRoot As String = If(HostingEnvironment.ApplicationPhysicalPath, AppDomain.CurrentDomain.BaseDirectory)
                sFile = Path.Combine(sRoot, "App_Data", "Logs", "Error.log")
            End If
            Return sFile
        End Function

        ''' <summary>Reads sDate in the format sFormat into dResult; False when it is not such a date.</summary>
        Public Function ConvertToDate(ByVal sDate As String, ByRef dResult As Date, ByVal sFormat As String) As Boolean
            Return Date.TryParseExact(Trim(sDate & ""), sFormat, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dResult)
        End Function

        ''' <summary>Reads a time of day in the format sFormat into dResult (on today's date).</summary>
        Public Function ConvertToTime(ByVal sTime As String, ByRef dResult As Date, ByVal sFormat As String) As Boolean
            Dim dTime As Date
            If Not Date.TryParseExact(Trim(sTime & ""), sFormat, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dTime) Then Return False
            dResult = Date.Today.Add(dTime.TimeOfDay)
            Return True
        End Function

        ''' <summary>A value of appSettings in Web.config, "" when it is not set.</summary>
        Public Function GetConfiguration(ByVal sKey As String) As String
            Return ConfigurationManager.AppSettings(sKey) & ""
        End Function

        ''' <summary>A date written in sFormat; "" for Nothing, DBNull or what is not a date.</summary>
        Public Shared Function GetDateString(ByVal oDate As Object, ByVal sFormat As String) As String
            If oDate Is Nothing OrElse IsDBNull(oDate) OrElse Not IsDate(oDate) Then Return ""
            Return CDate(oDate).ToString(sFormat, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The time of day of dTime written in sFormat.</summary>
        Public Function GetLocalTime(ByVal dTime As Date, ByVal sFormat As String) As String
            Return dTime.ToString(sFormat, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Puts every occurrence of sWord in sValue, whatever its case, into sFormat ({0} stands for
        ''' the occurrence as it is written in sValue); the default format is a red span.
        ''' </summary>
        Public Shared Function HighlightWord(ByVal sValue As String, ByVal sWord As String, Optional ByVal sFormat As String = "") As String
            If String.IsNullOrEmpty(sValue) OrElse String.IsNullOrEmpty(sWord) Then Return sValue & ""
            If sFormat = "" Then sFormat = "<span style='color:red'>{0}</span>"
            Return Regex.Replace(sValue, Regex.Escape(sWord), Function(m) String.Format(sFormat, m.Value), RegexOptions.IgnoreCase)
        End Function

        ''' <summary>
        ''' Sends sData to sUrl with the method sMethod and the headers, as JSON; the body of the
        ''' answer comes back in sResponse; a URL that begins with ~/ is this application's. False when the service can't be reached or answers an error.
        ''' </summary>
        Public Function SendRequest(ByVal sUrl As String, ByVal sData As String, ByVal sMethod As String, ByRef sResponse As String, ByVal headers As Dictionary(Of String, String)) As Boolean
            Try
                ' A URL that begins with ~/ is one of this application's.
                If sUrl.StartsWith("~/") Then sUrl = New Uri(HttpContext.Current.Request.Url, VirtualPathUtility.ToAbsolute("~/") & sUrl.Substring(2)).ToString()
                Dim request As HttpWebRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
                request.Method = sMethod
                request.ContentType = "application/json"
                If headers IsNot Nothing Then
                    For Each kv As KeyValuePair(Of String, String) In headers
                        If kv.Key.Equals("Content-Type", StringComparison.OrdinalIgnoreCase) Then
                            request.ContentType = kv.Value
                        Else
                            request.Headers(kv.Key) = kv.Value
                        End If
                    Next
                End If
                If sMethod <> "GET" AndAlso sData IsNot Nothing Then
                    Dim body As Byte() = Encoding.UTF8.GetBytes(sData)
                    Using stream As Stream = request.GetRequestStream()
                        stream.Write(body, 0, body.Length)
                    End Using
                End If
                Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                    Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                        sResponse = reader.ReadToEnd()
                    End Using
                End Using
                Return True
            Catch ex As Exception
                AddToLogFile("Method : SendRequest , Exception: " & ex.Message & " Url : " & sUrl, ex)
                Return False
            End Try
        End Function

    End Class

End Namespace
