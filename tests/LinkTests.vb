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

        Graphics.Clients(0).Client.Close()
        Dim dropped As DateTime = Now
        ' The first write after the drop meets the reset, the second one fails.
        Send("[lost]")
        Threading.Thread.Sleep(200)
        Send("[lost]")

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
