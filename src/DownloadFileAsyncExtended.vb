Imports System.Net
Imports System.Threading

' One file downloaded over HTTP in the background: afresh, or on from the bytes already on disk.
Public Class DownloadFileAsyncExtended

    Public Url As String
    Public ReadOnly Target As String
    ''' <summary>
    ''' Bytes of the target file so far. On a resume it starts at the file's length, and it goes
    ''' back to 0 when the server answers anything other than 206.
    ''' </summary>
    Public BytesReceived As Long
    ''' <summary>
    ''' -1 means the length is unknown. Otherwise it is the bytes already on disk plus the
    ''' response's Content-Length: 1000 bytes on disk and a 206 with Content-Length 1000 give 2000.
    ''' </summary>
    Public TotalBytes As Long = -1
    ''' <summary>
    ''' Holds the text last passed to Report: "downloading", "paused", "done" or an exception's
    ''' message.
    ''' </summary>
    Public State As String = "waiting"
    ''' <summary>
    ''' Raised on the worker thread, so a handler that touches controls must marshal to its own
    ''' thread.
    ''' </summary>
    Public Event ProgressChanged(ByVal sender As DownloadFileAsyncExtended)

    Private Worker As Thread
    ''' <summary>
    ''' Read by the worker between chunks; setting it is the only way to stop a download.
    ''' </summary>
    Private Cancelled As Boolean

    Public Sub New(ByVal Target As String)
        Me.Target = Target
    End Sub

    Public ReadOnly Property IsBusy As Boolean
        Get
            Return Worker IsNot Nothing AndAlso Worker.IsAlive
        End Get
    End Property

    ''' <summary>
    ''' Reuses the stored Url, so Url must be set, by Run or directly, before this is called.
    ''' </summary>
    Public Sub ResumeAsync()
        Run(Url, True)
    End Sub

    ''' <summary>
    ''' Only sets the flag. The worker sees it after its next read, reports "paused" and leaves the
    ''' partial file on disk for a later resume.
    ''' </summary>
    Public Sub CancelAsync()
        Cancelled = True
    End Sub

    ' Stops the running download of this file, then downloads it from Url, afresh or on from the file's length.
    Friend Sub Run(ByVal Url As String, ByVal FromDisk As Boolean)
        ' Waits for the old worker to end, so two threads never write the same file at once.
        If IsBusy Then
            Cancelled = True
            Worker.Join()
        End If
        Me.Url = Url
        ' Reset after the Join, or the new worker would stop at its first chunk.
        Cancelled = False
        ' A background thread, so an unfinished download does not keep the process alive.
        Worker = New Thread(Sub() Download(FromDisk)) With {.IsBackground = True}
        Worker.Start()
    End Sub

    Private Sub Download(ByVal FromDisk As Boolean)
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Target))
            ' The resume offset is the existing file's length; it is 0 when FromDisk is False or
            ' there is no file yet.
            BytesReceived = If(FromDisk AndAlso IO.File.Exists(Target), New IO.FileInfo(Target).Length, 0)
            TotalBytes = -1
            Report("downloading")
            Dim Request As HttpWebRequest = WebRequest.Create(Url)
            ' Asks only for the bytes from the offset to the end.
            If BytesReceived > 0 Then Request.AddRange(BytesReceived)
            Dim Response As HttpWebResponse
            Try
                Response = Request.GetResponse()
            Catch Ex As WebException When Ex.Response IsNot Nothing AndAlso CType(Ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.RequestedRangeNotSatisfiable
                ' A 416 means the offset is at or past the end, so the file on disk is taken as
                ' complete.
                TotalBytes = BytesReceived
                Report("done")
                Return
            End Try
            Using Response
                ' A server that ignores the range sends the whole file, so counting restarts at 0
                ' and the file is opened with Create below, which truncates it.
                If Response.StatusCode <> HttpStatusCode.PartialContent Then BytesReceived = 0
                If Response.ContentLength >= 0 Then TotalBytes = BytesReceived + Response.ContentLength
                Using Input = Response.GetResponseStream(), Output As New IO.FileStream(Target, If(BytesReceived > 0, IO.FileMode.Append, IO.FileMode.Create))
                    Dim Buffer(65535) As Byte
                    Dim Count = Input.Read(Buffer, 0, Buffer.Length)
                    While Count > 0
                        ' The chunk just read is dropped, not written, and Abort closes the
                        ' connection.
                        If Cancelled Then
                            Request.Abort()
                            Report("paused")
                            Return
                        End If
                        Output.Write(Buffer, 0, Count)
                        BytesReceived += Count
                        Report("downloading")
                        Count = Input.Read(Buffer, 0, Buffer.Length)
                    End While
                End Using
            End Using
            Report("done")
        Catch Ex As Exception
            ' Any failure, such as an HTTP error from the server or an IO error, ends the download
            ' with its message as the State.
            Report(Ex.Message)
        End Try
    End Sub

    Private Sub Report(ByVal State As String)
        Me.State = State
        RaiseEvent ProgressChanged(Me)
    End Sub
End Class
