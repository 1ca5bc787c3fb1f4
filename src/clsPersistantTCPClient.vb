#Region "Imports"

Imports System.Text
Imports System.Net.Sockets
Imports System.ComponentModel
#End Region

''' <summary>
''' Holds one TcpClient open. A single background loop reads incoming data, sends queued commands
''' one per pass, queues a heartbeat after idle time, and reconnects when the link drops.
''' </summary>
Public Class clsPersistantTCPClient 
    Private client As TcpClient
    Private backgroundWorker As BackgroundWorker

    ''' <summary>
    ''' Milliseconds without a read or send before a heartbeat is queued; 10000 is 10 seconds.
    ''' </summary>
    Private heartbeat_timeout As Integer = 10000
    Public Server_Port As Integer = 1001
    Public Server_IPAddress As String = ""
    Public OnConnectMessage As String = ""

    #Region "Events"


    Public Event DataReceived(ByVal sMessage As Byte())
    Public Event Connected()
    Public Event ReConnect()
    Public Event ConnectError(ByVal Description As String)

#End Region


    ''' <summary>
    ''' Commands are sent in queue order, one per loop pass, and the queue is emptied on each
    ''' reconnect.
    ''' </summary>
    Private commandQueue As New List(Of Byte())

    ''' <summary>
    ''' When True, the worker loop ends after its current pass.
    ''' </summary>
    Private DisconnectRequest As Boolean = False

    ''' <summary>
    ''' Time of the last read, send or heartbeat; drives the heartbeat timer.
    ''' </summary>
    Private dtLastIO As DateTime


    #Region "Properties"

    #End Region

    #Region "Public Methods"

    Public Sub New()

        backgroundWorker = New BackgroundWorker()
        backgroundWorker.WorkerReportsProgress = True
        AddHandler backgroundWorker.DoWork, AddressOf BackgroundWorker_DoWork
        AddHandler backgroundWorker.ProgressChanged, AddressOf BackgroundWorker_ProgressChanged
        AddHandler backgroundWorker.RunWorkerCompleted, AddressOf BackgroundWorker_RunWorkerCompleted

    End Sub

    'Queue a command to be sent to the server.
    Public Sub EnqueueCommand(ByVal bCommand As Byte())
        SyncLock commandQueue
            commandQueue.Add(bCommand)
        End SyncLock
    End Sub

    Public Sub ConnectToServer()

        DisconnectRequest = False

        Try
            client = New TcpClient()
            client.Connect(Server_IPAddress, Server_Port)
            RaiseEvent Connected()

            If OnConnectMessage.Trim <> "" Then
                EnqueueCommand(Encoding.ASCII.GetBytes(OnConnectMessage))
            End If

        Catch ex As Exception
            Console.WriteLine("Error connecting to the server: " + ex.Message)
            Dim strDescr As String = ""
            If ex.Message IsNot Nothing Then strDescr = ex.Message

            ' A failed connect still falls through to start the worker, whose loop then keeps
            ' retrying.
            RaiseEvent ConnectError(strDescr) 'so we don't get exception here
        End Try

        ' Runs whether or not the connect succeeded, so reconnecting is left to the loop. A loop
        ' still running from before a disconnect carries on, or is started again when it ends.
        If backgroundWorker.IsBusy = False Then backgroundWorker.RunWorkerAsync()

    End Sub

    Public Sub DisconnectFromServer()

        ' The worker writes what is still queued first; a dead link holds this for 5 seconds at most.
        Dim dtGiveUp As DateTime = Now.AddSeconds(5)
        While commandQueue.Count > 0 And Now < dtGiveUp
            System.Threading.Thread.Sleep(10)
        End While
        DisconnectRequest = True

        If client IsNot Nothing Then
            If client.Connected = True Then
                client.Close()
                client = Nothing
            End If
        End If

    End Sub
    #End Region

    #Region "Private Methods"

    'Main communciation logic.
    Private Sub BackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Const BUFFER_LENGTH As Integer = 1024

        dtLastIO = Now

        ' VB array bounds are upper indexes, so this holds 1025 bytes, not 1024.
        Dim readBuffer As Byte() = New Byte(BUFFER_LENGTH) {} 'Data buffer for incoming data.

        'while thread is not canceled or application is not exiting, loop
        While (False = DisconnectRequest)
            Try
                If client Is Nothing OrElse client.Connected = False Then
                    ' Waits 5 seconds before each reconnect attempt; a disconnect meanwhile ends the loop.
                    System.Threading.Thread.Sleep(5000)
                    If DisconnectRequest = True Then Exit While
                    ' Commands queued for the old connection are dropped; only the on-connect
                    ' message is queued again.
                    SyncLock commandQueue
                        commandQueue.Clear()
                    End SyncLock
                    RaiseEvent ReConnect()

                    If client IsNot Nothing Then client.Close()
                    client = New TcpClient()
                    client.Connect(Server_IPAddress, Server_Port)

                    If OnConnectMessage.Trim <> "" Then
                        EnqueueCommand(Encoding.ASCII.GetBytes(OnConnectMessage))
                    End If
                End If

                ' Reading only when bytes are waiting keeps Read from blocking, so sends and
                ' heartbeats keep running.
                If client.Available > 0 Then
                    Dim bytesRead As Integer = client.GetStream().Read(readBuffer, 0, readBuffer.Length)
                    'Pass the bytes read from the socket to the main thread for processing.
                    Dim bytes(bytesRead - 1) As Byte

                    ' Copies to an array of the exact length, e.g. 300 bytes read gives a 300-byte
                    ' array.
                    For i As Integer = 0 To bytesRead - 1
                        bytes(i) = readBuffer(i)
                    Next
                    ' DataReceived is raised from ProgressChanged, on the thread that started the
                    ' worker when it has a synchronization context.
                    backgroundWorker.ReportProgress(0, bytes)
                    dtLastIO = Now
                ElseIf commandQueue.Count > 0 Then
                    If commandQueue(0) IsNot Nothing Then
                        Try
                            client.GetStream().Write(commandQueue(0), 0, commandQueue(0).Length)
                        Catch ex As Exception
                            Console.WriteLine("Error sending TCP packet: " + ex.Message)
                        End Try

                        ' Removed even if the write failed, so a failed command is not retried.
                        SyncLock commandQueue
                            commandQueue.RemoveAt(0)
                        End SyncLock
                    End If
                    dtLastIO = Now
                ElseIf Now > dtLastIO.AddMilliseconds(heartbeat_timeout) Then
                    ' Goes through the queue and is written on the next pass.
                    EnqueueCommand(System.Text.Encoding.ASCII.GetBytes("heartbeat" & vbLf))
                    dtLastIO = Now
                End If
            Catch ex As Exception
                Console.WriteLine("Error: " + ex.Message)
                ' Closing the client makes the next pass reconnect.
                If client IsNot Nothing AndAlso client.Connected = True Then client.Close()
                Dim strDescr As String = ""
                If ex.Message IsNot Nothing Then strDescr = ex.Message
                RaiseEvent ConnectError(strDescr) 'so we don't get exception here
            End Try

            ' The 1 ms pause keeps the loop from spinning a core.
            System.Threading.Thread.Sleep(1)

        End While
    End Sub

    'Called by the background thread to be processed on the main thread.
    Public Sub BackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Dim sMessage As Byte() = DirectCast(e.UserState, Byte())
        RaiseEvent DataReceived(sMessage)

    End Sub

    'A connect that came while the loop was ending starts it again.
    Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        If DisconnectRequest = False Then backgroundWorker.RunWorkerAsync()
    End Sub

    #End Region


End Class
