Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

' A small HTTP server of the tests' own: serves Files with Range requests, waits Delay ms after each 8 KB,
' and, while ProxyLogin is set, answers as a proxy that asks for that Basic login first and keeps the connection for it.
Public Class FileServer
    ''' <summary>
    ''' Keys are absolute paths such as "/a".
    ''' </summary>
    Public ReadOnly Files As New Dictionary(Of String, Byte())
    ''' <summary>
    ''' One "path status" entry, such as "/b 206", per answer. Connections are served on their own
    ''' threads.
    ''' </summary>
    Public ReadOnly Requests As New Concurrent.ConcurrentQueue(Of String)
    ''' <summary>
    ''' Milliseconds to wait after each 8192-byte block.
    ''' </summary>
    Public Delay As Integer
    Public ProxyLogin As String
    ''' <summary>
    ''' Port 0 lets the system pick a free port, which Url reads back.
    ''' </summary>
    Private ReadOnly Listener As New TcpListener(IPAddress.Loopback, 0)

    Public Sub New()
        Listener.Start()
        Listener.BeginAcceptTcpClient(AddressOf Accept, Nothing)
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return "http://localhost:" & CType(Listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub [Stop]()
        Listener.Stop()
    End Sub

    Private Sub Accept(ByVal Result As IAsyncResult)
        Dim Client As TcpClient
        Try
            Client = Listener.EndAcceptTcpClient(Result)
        Catch Ex As ObjectDisposedException
            ' Stop ends the pending accept this way.
            Return
        End Try
        ' Re-armed before serving, so connections are served in parallel.
        Listener.BeginAcceptTcpClient(AddressOf Accept, Nothing)
        Try
            Using Stream = Client.GetStream()
                Dim Reader As New StreamReader(Stream, Encoding.ASCII)
                Dim Request = Reader.ReadLine()
                While Request IsNot Nothing
                    ' Resolving against a base gives "/a" for both a plain path and a proxy's
                    ' absolute URL.
                    Dim Path = New Uri(New Uri("http://files.test"), Request.Split(" "c)(1)).AbsolutePath
                    Dim Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    Dim Line = Reader.ReadLine()
                    While Line <> ""
                        Headers(Line.Split(":"c)(0)) = Line.Substring(Line.IndexOf(":"c) + 1).Trim()
                        Line = Reader.ReadLine()
                    End While
                    Dim Status = "200 OK", Extra = "", Data As Byte() = Nothing, Body As Byte() = {}, Login As String = Nothing
                    Headers.TryGetValue("Proxy-Authorization", Login)
                    If ProxyLogin IsNot Nothing AndAlso Login <> "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(ProxyLogin)) Then
                        Status = "407 Proxy Authentication Required"
                        Extra = "Proxy-Authenticate: Basic realm=""files""" & vbCrLf
                    ElseIf Not Files.TryGetValue(Path, Data) Then
                        Status = "404 Not Found"
                    ElseIf Not Headers.ContainsKey("Range") Then
                        Body = Data
                    Else
                        ' "bytes=" is six characters, so "bytes=1000-" gives 1000; only open-ended
                        ' ranges are parsed.
                        Dim From = CInt(Headers("Range").Substring(6).TrimEnd("-"c))
                        ' A complete 97000-byte "a" asks from 97000, which is answered 416 with no
                        ' body.
                        If From >= Data.Length Then
                            Status = "416 Range Not Satisfiable"
                        Else
                            Status = "206 Partial Content"
                            ' For "b" from 1000 this is "bytes 1000-97999/98000" with a 97000-byte
                            ' body.
                            Extra = $"Content-Range: bytes {From}-{Data.Length - 1}/{Data.Length}" & vbCrLf
                            Body = Data.Skip(From).ToArray()
                        End If
                    End If
                    Requests.Enqueue(Path & " " & Status.Substring(0, 3))
                    ' Every answer except a 407 closes the connection; a 407 leaves it open for
                    ' the retry with the login.
                    Dim Head = Encoding.ASCII.GetBytes($"HTTP/1.1 {Status}{vbCrLf}{Extra}Content-Length: {Body.Length}{vbCrLf}{If(Status.StartsWith("407"), "", "Connection: close" & vbCrLf)}{vbCrLf}")
                    Stream.Write(Head, 0, Head.Length)
                    ' Sends 8192 bytes at a time and waits Delay after each block.
                    For Offset = 0 To Body.Length - 1 Step 8192
                        Stream.Write(Body, Offset, Math.Min(8192, Body.Length - Offset))
                        Thread.Sleep(Delay)
                    Next
                    Request = If(Status.StartsWith("407"), Reader.ReadLine(), Nothing) ' a proxy's login is asked for on the same connection
                End While
            End Using
        Catch Ex As IOException ' the download was paused or removed
        End Try
    End Sub
End Class
