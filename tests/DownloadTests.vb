Imports System.IO
Imports System.Text
Imports Xunit

''' <summary>Jobs 4 and 12: download the feed, and download on a timer.</summary>
Public Class DownloadTests
    Inherits FormTest

    ''' <summary>
    ''' Fills the three fields the download reads, then runs frmMain's private RequestScoresXML2
    ''' through reflection and returns its Boolean. The defaults "user" and "secret" are the
    ''' credentials the first test expects in the header.
    ''' </summary>
    Private Function Download(url As String, Optional user As String = "user", Optional password As String = "secret") As Boolean
        Form.txtURL.Text = url
        Form.txtUserName.Text = user
        Form.txtPassword.Text = password
        Return CallPrivate("RequestScoresXML2")
    End Function

    <Fact>
    Public Sub DownloadSendsBasicCredentialsAndKeepsTheBody()
        StartForm()
        Using server As New FeedListener(200, Feed(Game("Boston", "Miami")))
            Assert.True(Download(server.Url))

            ' The header must be "Basic " followed by the Base64 of "user:secret", built from the
            ' default credentials that Download fills in.
            Assert.Equal("Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes("user:secret")), server.Authorization)
            ' A successful download leaves the body, byte for byte, in ots.xml under DataFolder.
            ' Parse writes the feed tests' input to this same file.
            Assert.Equal(Feed(Game("Boston", "Miami")), File.ReadAllText(Path.Combine(DataFolder, "ots.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub ABlankFieldAnHttpErrorOrAnEmptyBodyFailsTheDownload()
        StartForm()
        Assert.False(Download(""))
        Assert.Contains("[ERROR] URL is Null", LogText())
        ' A user name that is a single space counts as blank, as the expected log line shows.
        Assert.False(Download("http://127.0.0.1:1/", user:=" "))
        Assert.Contains("[ERROR] UserName is Null", LogText())
        Assert.False(Download("http://127.0.0.1:1/", password:=""))
        Assert.Contains("[ERROR] Password is Null", LogText())

        ' Each of these must return False: a refusal, a success status other than 200 that still
        ' carries a feed, and a 200 whose body is only whitespace.
        Using refused As New FeedListener(401, "")
            Assert.False(Download(refused.Url))
        End Using
        Using accepted As New FeedListener(202, Feed(Game("Boston", "Miami")))
            Assert.False(Download(accepted.Url))
        End Using
        Using empty As New FeedListener(200, "  ")
            Assert.False(Download(empty.Url))
        End Using
    End Sub

    <Fact>
    Public Sub ACopyThatCannotBeWrittenFailsTheDownload()
        StartForm()
        ' A directory named ots.xml makes the local copy impossible to write, while the request
        ' itself still succeeds.
        Directory.CreateDirectory(Path.Combine(DataFolder, "ots.xml"))
        Using server As New FeedListener(200, Feed(Game("Boston", "Miami")))
            Assert.False(Download(server.Url))
        End Using
        Assert.Contains("[ERROR] Error Writing Local XML Copy.", LogText())
    End Sub

    <Fact>
    Public Sub TheDownloadTimerRebuildsTheListAndGoesToTheTray()
        StartForm()
        Using server As New FeedListener(200, Feed(Game("Boston", "Miami"), Game("Chicago", "Denver")))
            Form.txtURL.Text = server.Url
            Form.txtUserName.Text = "user"
            Form.txtPassword.Text = "secret"

            ' Tick raises the timer's Tick handler at once, so the download, the list rebuild and
            ' the hand-off to the tray all run here before the asserts.
            Tick(Form.tmrGetXML)
        End Using

        ' Home names in feed order show that the list was rebuilt from this download.
        Assert.Equal({"Boston", "Chicago"}, CType(Field("_lstRSSScores"), List(Of clsGame)).Select(Function(g) g.HomeName))
        Assert.Contains("Download sucessful. Building gamelist", LogText())
        Assert.True(Form.tmrGetXML.Enabled)
        ' WaitFor pumps window messages until the form is minimized and hidden, or until ten
        ' seconds pass.
        Assert.True(Graphics.WaitFor(Function() Form.WindowState = FormWindowState.Minimized And Not Form.Visible))
    End Sub

End Class
