Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports MySqlConnector

''' <summary>
''' Starts the application as the README does (start.sh), on a fresh database in a folder of
''' its own and on free loopback ports, and stops it at the end. Sessions come from the
''' sign-in stand-in.
''' </summary>
Public Class AppFixture
    Implements IDisposable

    ''' <summary>
    ''' The folder that holds start.sh; RunScript runs the script from here.
    ''' </summary>
    Public ReadOnly Root As String
    Public ReadOnly RunDir As String
    Public ReadOnly BaseUrl As String
    ''' <summary>An FTP server on loopback (Debian's pyftpdlib) serving FtpRoot to FtpUser/FtpPassword.</summary>
    Public ReadOnly FtpUrl As String
    Public ReadOnly FtpRoot As String
    Public Const FtpUser As String = "his"
    Public Const FtpPassword As String = "his"
    Private ReadOnly env As New Dictionary(Of String, String)
    Private ReadOnly ftp As Process

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        ' BaseDirectory ends in a separator, so it is trimmed before each climb:
        ' "/repo/tests/bin/" becomes "/repo/tests/bin", whose parent is "/repo/tests". Past the
        ' file system root the walk ends in an exception rather than looping.
        Do Until File.Exists(Path.Combine(Root, "start.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        ' A fresh GUID folder per fixture keeps the database and files of runs apart.
        RunDir = Path.Combine(Path.GetTempPath(), "his-test-" & Guid.NewGuid().ToString("N"))
        ' The four ports are chosen separately; each is released before it is used, so start.sh
        ' can bind it.
        Dim port As Integer = FreePort()
        BaseUrl = "http://127.0.0.1:" & port & "/"
        ' start.sh sees these values only through env, which RunScript copies into its
        ' environment, so they must all be set before the first RunScript.
        env("PORT") = port.ToString()
        env("FCGI_PORT") = FreePort().ToString()
        env("DB_PORT") = FreePort().ToString()
        env("RUN_DIR") = RunDir
        env("NO_BUILD") = "1"
        Dim output As String = Nothing
        ' Any exit code other than 0 stops the fixture, and the exception carries the script's
        ' standard output followed by its error output.
        If RunScript("", output) <> 0 Then Throw New Exception("start.sh failed: " & output)
        FtpRoot = Path.Combine(RunDir, "ftp")
        Directory.CreateDirectory(FtpRoot)
        Dim ftpPort As Integer = FreePort()
        FtpUrl = "ftp://127.0.0.1:" & ftpPort
        Dim ftpInfo As New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & ftpPort & " -w -d " & Chr(34) & FtpRoot & Chr(34) & " -u " & FtpUser & " -P " & FtpPassword)
        ftpInfo.UseShellExecute = False
        ftp = Process.Start(ftpInfo)
        ' Waits at most 50 tries of 100 ms for the FTP port to accept a connection; if it never
        ' does, the constructor still returns without an error.
        For i As Integer = 1 To 50
            Try
                Using c As New TcpClient("127.0.0.1", ftpPort)
                End Using
                Exit For
            Catch
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>Runs SQL on the application's database, @p0, @p1, ... standing for the values.</summary>
    Public Function Sql(ByVal sSql As String, ByVal ParamArray values() As Object) As Integer
        ' Each call opens its own connection on DB_PORT and closes it before returning.
        Using con As New MySqlConnection("Server=127.0.0.1;Port=" & env("DB_PORT") & ";Database=his;User ID=his;Password=his")
            con.Open()
            Using cmd As New MySqlCommand(sSql, con)
                For i As Integer = 0 To values.Length - 1
                    ' Nothing is bound as DBNull.Value, so Sql("UPDATE T SET A = @p0 WHERE B =
                    ' @p1", Nothing, 5) sets A to NULL where B is 5. The result is the count of
                    ' rows affected.
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>Calls a page method as a browser does: POST JSON to AjaxRequest.aspx/NAME; the JSON answer.</summary>
    Public Function PageMethod(ByVal client As HttpClient, ByVal name As String, ByVal json As String) As String
        Dim content As New StringContent(json, Text.Encoding.UTF8, "application/json")
        ' The path has no leading slash, so it joins onto BaseUrl. A non-success status does not
        ' throw, so an error page comes back as text.
        Dim response As HttpResponseMessage = client.PostAsync("src/AjaxRequest.aspx/" & name, content).Result
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>
    ''' Port 0 lets the system choose a free loopback port, which is read and then released.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    Private Function RunScript(ByVal args As String, ByRef output As String) As Integer
        Dim info As New ProcessStartInfo("bash", """" & Path.Combine(Root, "start.sh") & """ " & args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        For Each kv In env
            info.EnvironmentVariables(kv.Key) = kv.Value
        Next
        Using p As Process = Process.Start(info)
            ' Error output is read in the background while standard output is read here, so
            ' neither pipe fills up and holds the script. The two are joined one after the other,
            ' not interleaved.
            Dim errTask = p.StandardError.ReadToEndAsync()
            output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            output &= errTask.Result
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>A client with a session of its own, not signed in.</summary>
    Public Function NewClient() As HttpClient
        ' Each client has a cookie container of its own, so each keeps its own session cookie.
        Dim handler As New HttpClientHandler With {.CookieContainer = New CookieContainer()}
        Return New HttpClient(handler) With {.BaseAddress = New Uri(BaseUrl)}
    End Function

    ''' <summary>A client signed in through the sign-in stand-in.</summary>
    Public Function SignedInClient(Optional ByVal userCode As String = "U1", Optional ByVal hoCode As String = "H1", Optional ByVal doCode As String = "D1") As HttpClient
        Dim client As HttpClient = NewClient()
        Dim answer As String = client.GetStringAsync("stubs/SignIn.aspx?UserCode=" & userCode & "&UserName=user&UserRealName=User&HoCode=" & hoCode & "&DoCode=" & doCode & "&DocName=Doctor").Result
        If Not answer.StartsWith("Signed in") Then Throw New Exception("Sign-in failed: " & answer)
        Return client
    End Function

    ''' <summary>What the page answers to the request type with the query's other values.</summary>
    Public Function Ask(ByVal client As HttpClient, ByVal reqType As String, Optional ByVal query As String = "") As String
        ' Only reqType is escaped here; query is appended as given, so callers must escape its
        ' values.
        Return client.GetStringAsync("src/AjaxRequest.aspx?ReqType=" & Uri.EscapeDataString(reqType) & If(query = "", "", "&" & query)).Result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim output As String = Nothing
        ' The app is stopped before RunDir is removed, since the folder holds its database. The
        ' exit code of stop is ignored.
        RunScript("stop", output)
        Try
            ' A failure to kill the FTP process or to delete the folder is swallowed, so the rest
            ' of the teardown still runs.
            ftp.Kill()
        Catch
        End Try
        Try
            Directory.Delete(RunDir, True)
        Catch
        End Try
    End Sub

End Class

''' <summary>
''' With xUnit, every test class marked Collection("App") shares one AppFixture, made before the
''' first test and disposed after the last. The tests of one collection do not run in parallel.
''' </summary>
<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class
