Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading

' Every test that starts frmMain listens on 127.0.0.1:1001, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Listens on 127.0.0.1:1001 as the graphics server does and keeps every byte it is sent.
''' </summary>
Public Class GraphicsListener
    Implements IDisposable

    ''' <summary>
    ''' The port is fixed at 1001, where the form links. The assembly attribute above keeps two
    ''' listeners from binding it at once.
    ''' </summary>
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 1001)
    ''' <summary>
    ''' received also serves as the lock for Clients, so one SyncLock guards both the text and the
    ''' client list.
    ''' </summary>
    Private ReadOnly received As New StringBuilder()
    Public ReadOnly Clients As New List(Of TcpClient)
    ''' <summary>
    ''' Counts the reader threads that have ended. Each reader increments it through Interlocked,
    ''' and tests wait on it to see the link close.
    ''' </summary>
    Public Closed As Integer

    Public Sub New()
        ' ReuseAddress lets the next test bind port 1001 again while the previous test's closed
        ' socket may still linger.
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        ' The acceptor is a background thread, so a blocked AcceptTcpClient does not keep the test
        ' process alive.
        Dim acceptor As New Thread(AddressOf AcceptAll) With {.IsBackground = True}
        acceptor.Start()
    End Sub

    ''' <summary>
    ''' Accepts until listener.Stop in Dispose makes AcceptTcpClient throw. The empty Catch turns
    ''' that exception into the end of the thread.
    ''' </summary>
    Private Sub AcceptAll()
        Try
            While True
                Dim client As TcpClient = listener.AcceptTcpClient()
                SyncLock received
                    Clients.Add(client)
                End SyncLock
                Dim reader As New Thread(Sub() ReadAll(client)) With {.IsBackground = True}
                reader.Start()
            End While
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Read returns 0 when the peer closes. An exception, such as a reset or Dispose closing the
    ''' client, also ends the loop. Either way, Closed is counted once for this client.
    ''' </summary>
    Private Sub ReadAll(client As TcpClient)
        Dim buffer(4095) As Byte
        Try
            Dim count As Integer = client.GetStream().Read(buffer, 0, buffer.Length)
            While count > 0
                SyncLock received
                    ' Chunks are appended as they arrive, so a command split across two reads
                    ' appears whole in Text.
                    received.Append(Encoding.ASCII.GetString(buffer, 0, count))
                End SyncLock
                count = client.GetStream().Read(buffer, 0, buffer.Length)
            End While
        Catch ex As Exception
        End Try
        Interlocked.Increment(Closed)
    End Sub

    Public ReadOnly Property Text As String
        Get
            SyncLock received
                Return received.ToString()
            End SyncLock
        End Get
    End Property

    ''' <summary>The "[P...]" commands received so far, heartbeats left out.</summary>
    Public Function Commands() As List(Of String)
        ' Removes each "heartbeat" line, splits on "]" and adds the "]" back, so
        ' "[P0*a**][P1*b**]" becomes "[P0*a**]" and "[P1*b**]". A trailing partial command also
        ' gets a "]".
        Return Text.Replace("heartbeat" & vbLf, "").Split({"]"}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) c & "]").ToList()
    End Function

    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim giveUp As DateTime = Now.AddSeconds(seconds)
        ' Polls every 20 ms. DoEvents runs the form's message loop on this test thread, so Windows
        ' Forms timers and posted work can proceed while the test waits.
        While Not condition() And Now < giveUp
            If Application.OpenForms.Count > 0 Then Application.DoEvents()
            Thread.Sleep(20)
        End While
        ' Checks once more after the deadline, so the result reflects the final state.
        Return condition()
    End Function

    Public Function WaitForCommands(count As Integer) As List(Of String)
        ' Uses the default ten seconds. If time runs out, the list can hold fewer than count
        ' commands, and the caller's assertion then shows what did arrive.
        WaitFor(Function() Commands().Count >= count)
        Return Commands()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener ends AcceptAll. Closing each client then ends its reader, which
        ' adds to Closed.
        listener.Stop()
        SyncLock received
            For Each client In Clients
                client.Close()
            Next
        End SyncLock
    End Sub
End Class

''' <summary>
''' Serves one answer over HTTP on 127.0.0.1 and keeps the Authorization header it was sent.
''' </summary>
Public Class FeedListener
    Implements IDisposable

    Private ReadOnly listener As New HttpListener()
    Public ReadOnly Url As String
    Public Authorization As String

    Public Sub New(status As Integer, body As String)
        ' Binding port 0 lets the system pick a free port. The probe releases it, and the
        ' HttpListener reuses that number.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Url = "http://127.0.0.1:" & port & "/scores.xml"
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim server As New Thread(
            Sub()
                Try
                    While True
                        Dim context As HttpListenerContext = listener.GetContext()
                        ' Set on the server thread and read by the test after the request returns.
                        ' Only the header of the last request is kept.
                        Authorization = context.Request.Headers("Authorization")
                        context.Response.StatusCode = status
                        ' The same status and body answer every request until Dispose.
                        Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        context.Response.Close()
                    End While
                Catch ex As Exception
                End Try
            End Sub) With {.IsBackground = True}
        server.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing makes the blocked GetContext throw, which ends the server thread through the
        ' empty Catch.
        listener.Close()
    End Sub
End Class

''' <summary>
''' Runs frmMain as the program does, its settings in a folder of its own under a temporary
''' XDG_DATA_HOME, its link going to a GraphicsListener.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    ''' <summary>
    ''' A new GUID folder for each test instance keeps one test's settings and feed copy away from
    ''' the next test.
    ''' </summary>
    Protected ReadOnly DataHome As String = Path.Combine(Path.GetTempPath(), "ots-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Tests find otssettings.pgm, exclusions.txt, replace.txt and ots.xml under this folder.
    ''' </summary>
    Protected ReadOnly DataFolder As String = Path.Combine(DataHome, "ObraVia", "ots")
    ''' <summary>
    ''' Created as a field, so port 1001 is listening before any frmMain is built.
    ''' </summary>
    Protected ReadOnly Graphics As New GraphicsListener()
    Protected Form As frmMain
    Private answered As Integer

    Protected Sub New()
        ' Set in the constructor, before StartForm builds a form that keeps its files under this
        ' variable.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", DataHome)
    End Sub

    ''' <summary>Shows a new frmMain and holds back its start-up timer, which a test ticks itself.</summary>
    Protected Sub StartForm()
        Form = New frmMain()
        Form.Show()
        ' Disabling tmrStart after Show keeps the start-up from running on its own. Tests that
        ' need it call Tick(Form.tmrStart).
        Form.tmrStart.Enabled = False
    End Sub

    Protected Sub Restart()
        ' Builds a new form over the same DataFolder, so whatever was saved is read back at its
        ' start.
        Form.Close()
        StartForm()
    End Sub

    Protected ReadOnly Property Settings As clsTSNSettings
        Get
            Return Field("_OTSSettings")
        End Get
    End Property

    Protected Function Field(name As String) As Object
        ' Reads a private instance field by name. A misspelled name makes GetField return Nothing,
        ' and this line then throws.
        Return GetType(frmMain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    Protected Function CallPrivate(name As String, ParamArray args() As Object) As Object
        Return GetType(frmMain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, args)
    End Function

    Protected Shared Sub Tick(timer As System.Windows.Forms.Timer)
        ' Invokes the timer's protected OnTick, which raises Tick at once, without waiting for the
        ' interval or needing the timer enabled.
        GetType(System.Windows.Forms.Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(timer, {EventArgs.Empty})
    End Sub

    Protected Function LogText() As String
        ' Joins the status entries with line feeds, so Assert.Contains can find the text of any
        ' one entry.
        Return String.Join(vbLf, Form.lstStatus.Items.Cast(Of Object))
    End Function

    ''' <summary>Runs the action, clicking the named button of each message box it opens; returns how many opened.</summary>
    Protected Function AnswerMessageBoxes(button As String, action As Action) As Integer
        answered = 0
        ' The clicker runs on the test thread. Its ticks fire while a modal message box from
        ' action pumps messages, which is what lets the box be answered.
        Dim clicker As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler clicker.Tick,
            Sub()
                ' Every open form other than the main one is treated as a message box. Stripping
                ' "&" lets "&OK" match "OK".
                For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot Form).ToList()
                    For Each b As Button In box.Controls.OfType(Of Button)()
                        If b.Text.Replace("&", "") = button Then
                            answered += 1
                            b.PerformClick()
                        End If
                    Next
                Next
            End Sub
        clicker.Start()
        action()
        ' Disposing stops the clicker, so it cannot press buttons during a later step.
        clicker.Dispose()
        Return answered
    End Function

    ''' <summary>One game element in the shape the feed has; the team name is city + "s", the alias its first three letters.</summary>
    Protected Shared Function Game(home As String, visitor As String, Optional status As String = "2", Optional quarter As String = "1",
                                   Optional day As String = Nothing, Optional time As String = "19:30",
                                   Optional homeScore As String = "1", Optional visitorScore As String = "2") As String
        If day Is Nothing Then day = Date.Today.ToString("yyyy-M-d")
        Dim d As String() = day.Split("-"c)
        ' Appending ":" always gives at least two parts. "14:05" gives hour "14" and minute "05",
        ' and ":" gives an empty hour and minute.
        Dim t As String() = (time & ":").Split(":"c)
        Return String.Format("<game><date year=""{0}"" month=""{1}"" date=""{2}""/><time hour=""{3}"" minute=""{4}""/>" &
                             "<gamestate status-id=""{5}"" quarter=""{6}""/>{7}{8}</game>",
                             d(0), d(1), d(2), t(0), t(1), status, quarter,
                             Team("home-team", home, homeScore), Team("visiting-team", visitor, visitorScore))
    End Function

    Private Shared Function Team(element As String, city As String, score As String) As String
        ' For "Boston" this writes name "Bostons" and alias "BOS". The city must have at least
        ' three letters, or Substring throws.
        Return String.Format("<{0}><team-city city=""{1}""/><team-name name=""{1}s"" alias=""{2}""/><linescore score=""{3}""/></{0}>",
                             element, city, city.Substring(0, 3).ToUpper(), score)
    End Function

    Protected Shared Function Feed(ParamArray games() As String) As String
        Return "<sports-statistics><sports-scores><sport>" & String.Join("", games) & "</sport></sports-scores></sports-statistics>"
    End Function

    ''' <summary>Writes the games as the local copy of the feed and has frmMain read them.</summary>
    Protected Function Parse(ParamArray games() As String) As List(Of clsGame)
        ' Writes the feed where a download would leave it, then has the form read it. This relies
        ' on DataFolder already existing.
        File.WriteAllText(Path.Combine(DataFolder, "ots.xml"), Feed(games))
        CallPrivate("getGameBySport", "sports-statistics/sports-scores/*/*")
        Return Field("_lstRSSScores")
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed first, while the graphics listener is still open.
        If Form IsNot Nothing Then Form.Close()
        Graphics.Dispose()
        Try
            ' An IOException, such as one from a file still held open, leaves the folder behind
            ' instead of failing the test.
            Directory.Delete(DataHome, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
