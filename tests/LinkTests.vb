Imports System.Text
Imports Xunit

''' <summary>Job 8: keeping the link to the graphics server.</summary>
Public Class LinkTests
    Implements IDisposable

    Private ReadOnly Graphics As New GraphicsListener()
    Private ReadOnly Link As New clsPersistantTCPClient With {.Server_IPAddress = "127.0.0.1", .Server_Port = 1001}

    ''' <summary>
    ''' Connects as the window does. xunit's own context would hold each test open until the worker
    ''' ends, so a plain context stands in for the window's.
    ''' </summary>
    Private Sub Connect()
        Threading.SynchronizationContext.SetSynchronizationContext(New Threading.SynchronizationContext())
        Link.ConnectToServer()
    End Sub

    Private Sub Send(command As String)
        Link.EnqueueCommand(Encoding.ASCII.GetBytes(command))
    End Sub

    ''' <summary>The server drops the link; the first write after it meets the reset, the second one fails.</summary>
    Private Sub DropLink()
        Graphics.Clients(0).Client.Close()
        Send("[lost]")
        Threading.Thread.Sleep(200)
        Send("[lost]")
    End Sub

    <Fact>
    Public Sub CommandsGoOutInQueueOrderAfterTheOnConnectMessage()
        Link.OnConnectMessage = "[hello]"
        Connect()
        Send("[P0*a**]")
        Send("[P1*b**]")
        Send("[P2*c**]")

        Assert.True(Graphics.WaitFor(Function() Graphics.Text.Length >= 31))
        Assert.Equal("[hello][P0*a**][P1*b**][P2*c**]", Graphics.Text)
    End Sub

    <Fact>
    Public Sub CommandsQueuedWhileTheLinkSendsAreNeitherLostNorRepeated()
        Connect()
        Dim expected As New StringBuilder()
        For i As Integer = 1 To 4000
            Send("[" & i & "]")
            expected.Append("[" & i & "]")
            ' The last thousand go in while the link is sending the first ones.
            If i > 3000 Then Threading.Thread.SpinWait(2000)
        Next

        Graphics.WaitFor(Function() Graphics.Text.Length >= expected.Length, 30)
        Assert.Equal(expected.ToString(), Graphics.Text)
    End Sub

    <Fact>
    Public Sub AConnectAfterADisconnectOpensTheLinkAgain()
        Link.OnConnectMessage = "[hello]"
        Connect()
        Assert.True(Graphics.WaitFor(Function() Graphics.Text = "[hello]"))
        DropLink()
        Threading.Thread.Sleep(200)

        ' The worker is waiting to reconnect when the link is closed and opened again.
        Link.DisconnectFromServer()
        Link.ConnectToServer()

        Assert.True(Graphics.WaitFor(Function() Graphics.Text = "[hello][hello]", 10))
    End Sub

    <Fact>
    Public Sub AHeartbeatGoesOutAfterTenIdleSeconds()
        Connect()

        Assert.False(Graphics.WaitFor(Function() Graphics.Text <> "", 9))
        Assert.True(Graphics.WaitFor(Function() Graphics.Text = "heartbeat" & vbLf, 3))
    End Sub

    <Fact>
    Public Sub ADroppedLinkIsOpenedAgainWithTheOnConnectMessage()
        Link.OnConnectMessage = "[hello]"
        Connect()
        Assert.True(Graphics.WaitFor(Function() Graphics.Text = "[hello]"))

        Dim dropped As DateTime = Now
        DropLink()

        Assert.True(Graphics.WaitFor(Function() Graphics.Text = "[hello][hello]", 10))
        Assert.True(Now - dropped > TimeSpan.FromSeconds(4.5))
    End Sub

    <Fact>
    Public Sub IncomingBytesAreRaisedAsDataReceived()
        Dim received As Byte() = Nothing
        AddHandler Link.DataReceived, Sub(bytes) received = bytes
        Connect()
        Assert.True(Graphics.WaitFor(Function() Graphics.Clients.Count = 1))

        Graphics.Clients(0).GetStream().Write({1, 2, 3}, 0, 3)

        Assert.True(Graphics.WaitFor(Function() received IsNot Nothing))
        Assert.Equal(New Byte() {1, 2, 3}, received)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Link.DisconnectFromServer()
        Graphics.Dispose()
    End Sub

End Class
