Namespace Global

    ' The list of downloads: one row per target file, with its progress bar and its state.
    Public Class ListViewExtended
        Inherits ListView

        ''' <summary>
        ''' Keyed by target path. A downloader stays here after its row leaves Items, so a later
        ''' request for that target reuses it.
        ''' </summary>
        Private ReadOnly Downloads As New Dictionary(Of String, update.DownloadFileAsyncExtended)

        Public Sub New()
            ' Column indexes 0, 1 and 2 are the ones ShowProgress and OnDrawSubItem write and
            ' draw.
            Columns.Add("File", 500)
            Columns.Add("Progress", 220)
            Columns.Add("State", 200)
        End Sub

        Public Sub StartDownload(ByVal Url As String, ByVal Target As String)
            ' FromDisk False overwrites any file already at Target.
            Row(Target).Run(Url, False)
        End Sub

        Public Sub ResumeDownload(ByVal Url As String, ByVal Target As String)
            Row(Target).Run(Url, True)
        End Sub

        ' The downloader of that target, in its row; both are made the first time.
        Private Function Row(ByVal Target As String) As update.DownloadFileAsyncExtended
            Dim W As update.DownloadFileAsyncExtended = Nothing
            ' The handler is attached only when the downloader is made, so it is never attached
            ' twice.
            If Not Downloads.TryGetValue(Target, W) Then
                W = New update.DownloadFileAsyncExtended(Target)
                AddHandler W.ProgressChanged, AddressOf Progress
                Downloads.Add(Target, W)
            End If
            ' A row is added again if the list was cleared; its Tag is the link that Find and the
            ' drawing code use.
            If Find(W) Is Nothing Then Items.Add(New ListViewItem(New String() {Target, "", W.State}) With {.Tag = W})
            Return W
        End Function

        ''' <summary>
        ''' A linear search by reference through every row.
        ''' </summary>
        Private Function Find(ByVal W As update.DownloadFileAsyncExtended) As ListViewItem
            For Each Item As ListViewItem In Items
                If Item.Tag Is W Then Return Item
            Next
            Return Nothing
        End Function

        ' Called on the download's thread: the row is shown anew on the list's own thread.
        Private Sub Progress(ByVal W As update.DownloadFileAsyncExtended)
            Try
                ' BeginInvoke posts without waiting, so the worker never blocks on the list's
                ' thread.
                BeginInvoke(New Action(Of update.DownloadFileAsyncExtended)(AddressOf ShowProgress), W)
            Catch Ex As InvalidOperationException ' the list is closed: no row to show it in
            End Try
        End Sub

        Private Sub ShowProgress(ByVal W As update.DownloadFileAsyncExtended)
            Dim Item = Find(W)
            ' The row may have been removed after the update was posted.
            If Item Is Nothing Then Return
            ' Integer division: 1000 of 2000 bytes shows "50 %". An unknown total (-1) or 0 shows
            ' the byte count instead.
            Item.SubItems(1).Text = If(W.TotalBytes > 0, (100 * W.BytesReceived \ W.TotalBytes) & " %", W.BytesReceived & " bytes")
            Item.SubItems(2).Text = W.State
        End Sub

        Protected Overrides Sub OnDrawColumnHeader(ByVal e As DrawListViewColumnHeaderEventArgs)
            ' These draw overrides run only while owner drawing is on.
            e.DrawDefault = True
        End Sub

        Protected Overrides Sub OnDrawSubItem(ByVal e As DrawListViewSubItemEventArgs)
            Dim W As update.DownloadFileAsyncExtended = e.Item.Tag
            If e.ColumnIndex <> 1 OrElse W Is Nothing Then
                e.DrawDefault = True
                Return
            End If
            Dim Bar = e.Bounds
            ' The bar is inset by 2 px on each side of the cell.
            Bar.Inflate(-2, -2)
            e.Graphics.DrawRectangle(Pens.Gray, Bar)
            ' Floating division, then CInt: a bar 201 px wide at half done is filled 100 px.
            If W.TotalBytes > 0 Then e.Graphics.FillRectangle(Brushes.LimeGreen, Bar.X + 1, Bar.Y + 1, CInt((Bar.Width - 1) * W.BytesReceived / W.TotalBytes), Bar.Height - 1)
            ' The cell's text, such as "50 %", is drawn centred over the bar.
            e.DrawText(TextFormatFlags.HorizontalCenter)
        End Sub
    End Class
End Namespace
