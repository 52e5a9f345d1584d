Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>The session check of Page_Load and the date and time request types.</summary>
<Collection("App")>
Public Class StartTests

    Private ReadOnly app As AppFixture

    ''' <summary>
    ''' xUnit injects the App collection's single shared AppFixture.
    ''' </summary>
    Public Sub New(ByVal fixture As AppFixture)
        app = fixture
    End Sub

    <Fact>
    Public Sub RequestWithoutSignInAnswersSessionExpired()
        Using client = app.NewClient()
            ' Without sign-in the whole answer is exactly this text, hence Assert.Equal rather
            ' than Contains.
            Assert.Equal("Session Expired.", app.Ask(client, "EMR-GetDateTime"))
        End Using
    End Sub

    <Fact>
    Public Sub EmrGetDateTimeAnswersTodayAndTheTime()
        Using client = app.SignedInClient()
            Dim answer As String = app.Ask(client, "EMR-GetDateTime")
            ' Invariant culture keeps English day and month names on any machine.
            Dim today As String = Date.Today.ToString("dd dddd, MMM yyyy", CultureInfo.InvariantCulture)
            Assert.Contains("<span id='spnServerDate' class='ServerDate'>" & today & "</span>", answer)
            ' The clock moves, so the time is checked by shape only: hour 01 to 12, minutes 00 to
            ' 59, then AM or PM.
            Assert.Matches("<span id='spnServerTime' class='ServerTime'>(0[1-9]|1[0-2]):[0-5][0-9] (AM|PM)</span>", answer)
        End Using
    End Sub

    <Fact>
    Public Sub GetDateTimeAnswersTheTimeAndToday()
        Using client = app.SignedInClient()
            Dim answer As String = app.Ask(client, "GetDateTime")
            ' Here the short weekday comes first, unlike the day-number-first format of the EMR-
            ' variant.
            Dim today As String = Date.Today.ToString("ddd, dd MMM yyyy", CultureInfo.InvariantCulture)
            ' The caret requires the time heading to open the answer, while the date heading may
            ' appear anywhere in it.
            Assert.Matches("^<h1 id='TimeDispDiv' class='TimeStyle'>(0[1-9]|1[0-2]):[0-5][0-9] (AM|PM)</h1>", answer)
            Assert.Contains("<h1 id='DateDispDiv' class='TimeStyle'>" & today & "</h1>", answer)
        End Using
    End Sub

End Class
