' Stand-in for the graphics server (a renderer, not rebuilt here): listens on 127.0.0.1:1001 and
' prints every command it receives, one a line, as it arrives. It draws nothing.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module GraphicsServer

    Sub Main()
        Dim listener As New TcpListener(IPAddress.Loopback, 1001)
        listener.Start()
        Console.WriteLine("Graphics stand-in listening on 127.0.0.1:1001")

        While True
            Using client As TcpClient = listener.AcceptTcpClient()
                Console.WriteLine("connected")
                Dim stream As NetworkStream = client.GetStream()
                Dim buffer(4095) As Byte
                Dim command As New StringBuilder()
                Dim count As Integer = 0
                Try
                    count = stream.Read(buffer, 0, buffer.Length)
                Catch ex As IO.IOException
                End Try
                While count > 0
                    ' A command ends with "]", a heartbeat with a line feed.
                    For Each c As Char In Encoding.ASCII.GetString(buffer, 0, count)
                        If c <> vbLf Then command.Append(c)
                        If c = "]"c Or c = vbLf Then
                            Console.WriteLine(command.ToString())
                            command.Clear()
                        End If
                    Next
                    Try
                        count = stream.Read(buffer, 0, buffer.Length)
                    Catch ex As IO.IOException
                        count = 0
                    End Try
                End While
                Console.WriteLine("disconnected")
            End Using
        End While
    End Sub

End Module
