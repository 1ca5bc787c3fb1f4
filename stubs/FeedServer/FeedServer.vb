' Stand-in for the scores feed server (a small working replacement, not the real service): serves
' one feed XML file over HTTP on 127.0.0.1, only to a request whose Basic credentials match the
' user and password it was started with, and answers 401 to any other.
' Usage: FeedServer <feed.xml> <user> <password> [port, default 8080]
Imports System.IO
Imports System.Net
Imports System.Text

Module FeedServer

    Sub Main(args As String())
        If args.Length < 3 Then
            Console.WriteLine("usage: FeedServer <feed.xml> <user> <password> [port]")
            Return
        End If
        Dim port As Integer = If(args.Length > 3, CInt(args(3)), 8080)
        Dim expected As String = "Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes(args(1) & ":" & args(2)))

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Feed stand-in serving " & args(0) & " on http://127.0.0.1:" & port & "/")

        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim body As Byte() = {}
            If context.Request.Headers("Authorization") = expected Then
                body = File.ReadAllBytes(args(0))
                context.Response.ContentType = "text/xml"
            Else
                context.Response.StatusCode = 401
                context.Response.AddHeader("WWW-Authenticate", "Basic realm=""scores""")
            End If
            Console.WriteLine(context.Request.HttpMethod & " " & context.Request.RawUrl & " -> " & context.Response.StatusCode)
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

End Module
