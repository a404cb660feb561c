Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports update

' Each job of the program through its window, against the MariaDB database `update` (user lecture) and a FileServer.
Public Class DownloadPictureTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test and calls Dispose after it, so each test gets its
    ''' own server, port and form.
    ''' </summary>
    Private ReadOnly Server As New FileServer()
    ''' <summary>
    ''' Table names such as "files/a" are relative to the program folder, so they land here.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Application.StartupPath, "files")
    Private ReadOnly Form As New download_picture()

    Public Sub New()
        Form.SQLDataSource = "localhost"
        Form.SQLInitialCatalog = "update"
        Form.user_host = "lecture"
        Form.psw_host = "lecture"
        ' Each test starts with no downloaded files.
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        For Each Name In {"a", "b", "c"}
            ' AscW gives 97, 98 and 99, so a, b and c are 97000, 98000 and 99000 bytes.
            Server.Files("/" & Name) = Content(1000 * AscW(Name))
        Next
        ' With Delay 10 this is 245 blocks of 8 KB, about 2.5 s, long enough to act while it is
        ' still running.
        Server.Files("/big") = Content(2000000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Server.Stop()
    End Sub

    Private Shared Function Content(ByVal Length As Integer) As Byte()
        Dim Data(Length - 1) As Byte
        ' Seeded by the length, so the same length always gives the same bytes, and random content
        ' catches any misplaced byte.
        Call New Random(Length).NextBytes(Data)
        Return Data
    End Function

    ' Fills table dramevel with rows "name url etat type"; a url that starts with / is the FileServer's.
    Private Sub Table(ParamArray Rows As String())
        Using Conn As New MySqlConnection("Server=localhost;Database=update;User Id=lecture;Password=lecture")
            Conn.Open()
            Call New MySqlCommand("DELETE FROM dramevel", Conn).ExecuteNonQuery()
            For Each Row In Rows
                ' Fields are split on spaces, so no field may contain one, and every row needs all
                ' four.
                Dim Values = Row.Split(" "c)
                Dim Cmd As New MySqlCommand("INSERT INTO dramevel (nom, url, etat, type) VALUES (@nom, @url, @etat, @type)", Conn)
                Cmd.Parameters.AddWithValue("@nom", Values(0))
                ' The server's port is chosen at run time, so it is filled in here.
                Cmd.Parameters.AddWithValue("@url", If(Values(1).StartsWith("/"), Server.Url & Values(1), Values(1)))
                Cmd.Parameters.AddWithValue("@etat", Values(2))
                Cmd.Parameters.AddWithValue("@type", Values(3))
                Cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Polls on the test thread with DoEvents so the form's timer and the posted row updates can
    ''' run. It gives up after 30 s and then fails the assertion.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal Condition As Func(Of Boolean))
        Dim Clock = Stopwatch.StartNew()
        While Not Condition() AndAlso Clock.Elapsed.TotalSeconds < 30
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Assert.True(Condition())
    End Sub

    ' Shows the window and waits until its timer has read the table.
    Private Sub Start()
        Form.Show()
        WaitFor(Function() Not Form.Timer1.Enabled)
    End Sub

    Private Function Download(ByVal Name As String) As DownloadFileAsyncExtended
        ' Matches on the end of the file column; Single fails if no row matches or more than one
        ' does.
        Return Form.ListViewExtended1.Items.Cast(Of ListViewItem).Single(Function(Item) Item.Text.EndsWith("files/" & Name)).Tag
    End Function

    Private Sub WaitUntilDone()
        ' Besides idle workers, every state cell must show the worker's State, which means its
        ' last posted update has been drawn.
        WaitFor(Function() Form.ListViewExtended1.Items.Cast(Of ListViewItem).All(Function(Item) Not Item.Tag.IsBusy AndAlso Item.SubItems(2).Text = Item.Tag.State))
    End Sub

    Private Function OnDisk(ByVal Name As String) As Byte()
        Return File.ReadAllBytes(Path.Combine(Folder, Name))
    End Function

    Private Function PartialBig() As DownloadFileAsyncExtended
        ' Slows the server so the download is still running when the test acts.
        Server.Delay = 10
        Table("files/big /big 1 update")
        Start()
        ' Waits for the first bytes, so whatever follows leaves a partial file.
        WaitFor(Function() File.Exists(Path.Combine(Folder, "big")) AndAlso New FileInfo(Path.Combine(Folder, "big")).Length > 0)
        Return Download("big")
    End Function

    <Fact>
    Public Sub Start_ResumesEveryRowIntoTheProgramFolder_InSetupMode()
        ' The row with etat 0 is not listed. The complete file "a" is answered 416, the 1000-byte
        ' "b" is resumed with a 206, and the missing "c" gets a full 200.
        Table("files/a /a 1 update", "files/b /b 1 setup", "files/c /c 1 update", "files/off /a 0 update")
        Directory.CreateDirectory(Folder)
        File.WriteAllBytes(Path.Combine(Folder, "a"), Server.Files("/a"))
        File.WriteAllBytes(Path.Combine(Folder, "b"), Server.Files("/b").Take(1000).ToArray())
        Start()
        WaitUntilDone()
        Assert.Equal("SETUP DRAMEVEL", Form.Text)
        Assert.Equal(3, Form.ListViewExtended1.Items.Count)
        For Each Name In {"a", "b", "c"}
            Assert.Equal(Server.Files("/" & Name), OnDisk(Name))
        Next
        ' Sorted, because the three downloads run at once and finish in any order.
        Assert.Equal({"/a 416", "/b 206", "/c 200"}, Server.Requests.OrderBy(Function(Request) Request))
    End Sub

    <Fact>
    Public Sub UpdateExe_ReadsOnlyTheUpdateRows()
        Table("files/a /a 1 update", "files/b /b 1 setup")
        Dim Own = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "files")
        If Directory.Exists(Own) Then Directory.Delete(Own, True)
        ' Runs the built program as its own process under mono, in its own folder.
        Dim Program = Process.Start(New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "update.exe")) With {.UseShellExecute = False})
        Try
            WaitFor(Function() File.Exists(Path.Combine(Own, "a")) AndAlso File.ReadAllBytes(Path.Combine(Own, "a")).SequenceEqual(Server.Files("/a")))
            ' xwininfo lists the titles of the open X windows.
            Dim Windows = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Assert.Contains("""UPDATE DRAMEVEL""", Windows.StandardOutput.ReadToEnd())
            Assert.False(File.Exists(Path.Combine(Own, "b")))
            ' A single request shows that the setup row was never fetched.
            Assert.Equal({"/a 200"}, Server.Requests)
        Finally
            Program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseSettings_PointTheProgramAtTheServer_ElseTheBuiltInOneIsTriedAndFails()
        Table("files/a /a 1 update")
        ' With an empty server name the read fails, and console output is captured to see that it
        ' was reported.
        Form.SQLDataSource = ""
        Dim Output As New StringWriter(), Console = System.Console.Out
        System.Console.SetOut(Output)
        Try
            Start()
        Finally
            System.Console.SetOut(Console)
        End Try
        Assert.NotEqual("", Output.ToString())
        Assert.True(Form.Visible)
        Assert.Equal(0, Form.ListViewExtended1.Items.Count)
        Form.SQLDataSource = "localhost"
        ' Once the setting is fixed, the button reads the table again.
        Form.btnStartDownload.PerformClick()
        WaitUntilDone()
        Assert.Equal(Server.Files("/a"), OnDisk("a"))
    End Sub

    <Fact>
    Public Sub StartDownload_DownloadsEveryFileAfresh_AndEveryRowWithTheKey()
        Table("files/a /a 1 update", "files/b /b 0 update")
        Start()
        WaitUntilDone()
        ' A different 500000-byte file is longer than the 97000 on the server, so a resume would
        ' get a 416 and keep it. Only a fresh download restores "a".
        File.WriteAllBytes(Path.Combine(Folder, "a"), Content(500000))
        Form.DomainProxy.Text = "78062633778"
        Form.btnStartDownload.PerformClick()
        WaitUntilDone()
        ' Both rows, including b with etat 0, are listed and downloaded after the click.
        Assert.Equal(2, Form.ListViewExtended1.Items.Count)
        Assert.Equal(Server.Files("/a"), OnDisk("a"))
        Assert.Equal(Server.Files("/b"), OnDisk("b"))
    End Sub

    <Fact>
    Public Sub PauseAll_StopsEveryDownloadAndKeepsThePartialFile()
        Dim Big = PartialBig()
        Form.btnPauseAll.PerformClick()
        WaitFor(Function() Not Big.IsBusy)
        Dim Length = OnDisk("big").Length
        ' Proves that nothing more is written after the pause.
        Thread.Sleep(300)
        Assert.Equal(Length, OnDisk("big").Length)
        ' Partial: at least one byte, short of the 2000000.
        Assert.InRange(Length, 1, 1999999)
        Assert.Equal("paused", Big.State)
    End Sub

    <Fact>
    Public Sub ResumeAll_GoesOnFromWhereEachDownloadStopped()
        Dim Big = PartialBig()
        Form.btnPauseAll.PerformClick()
        WaitFor(Function() Not Big.IsBusy)
        Server.Delay = 0
        Form.btnResumeAll.PerformClick()
        WaitUntilDone()
        Assert.Equal(Server.Files("/big"), OnDisk("big"))
        ' One full 200 for the first run, then a single 206 from the partial length.
        Assert.Equal({"/big 200", "/big 206"}, Server.Requests)
    End Sub

    <Fact>
    Public Sub RemoveAll_StopsEveryDownloadAndEmptiesTheList()
        Dim Big = PartialBig()
        Form.btnRemoveAll.PerformClick()
        ' The list empties at once, before the worker has stopped.
        Assert.Equal(0, Form.ListViewExtended1.Items.Count)
        WaitFor(Function() Not Big.IsBusy)
        Assert.InRange(OnDisk("big").Length, 1, 1999999)
    End Sub

    <Fact>
    Public Sub DoubleClick_DownloadsThatRowAgainFromTheStart()
        Table("files/a /a 1 update", "files/b-c /b 1 update", "files/bb /c 1 update") ' the list sorts b-c after bb, the query before
        Start()
        WaitUntilDone()
        ' Zeros of the right length make a resume answer 416 and keep them, so only a fresh
        ' download restores the content.
        File.WriteAllBytes(Path.Combine(Folder, "b-c"), New Byte(Server.Files("/b").Length - 1) {})
        ' Index 2 is the b-c row, after a and bb.
        Form.ListViewExtended1.Items(2).Selected = True
        ' OnDoubleClick is protected, so reflection raises the double click as a user would.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form.ListViewExtended1, {EventArgs.Empty})
        WaitUntilDone()
        Assert.Equal(3, Form.ListViewExtended1.Items.Count)
        Assert.Equal(Server.Files("/b"), OnDisk("b-c"))
        Assert.Equal("/b 200", Server.Requests.Last())
    End Sub

    <Fact>
    Public Sub Closing_StopsEveryRunningDownload()
        Dim Big = PartialBig()
        Form.Close()
        WaitFor(Function() Not Big.IsBusy)
        Assert.InRange(OnDisk("big").Length, 1, 1999999)
    End Sub

    <Fact>
    Public Sub List_DrawsEachRowWithItsProgressAndState()
        Table("files/a /a 1 update")
        Start()
        WaitUntilDone()
        Dim Row = Form.ListViewExtended1.Items(0)
        Assert.Equal({"100 %", "done"}, {Row.SubItems(1).Text, Row.SubItems(2).Text})
        Dim Picture As New Bitmap(Form.ListViewExtended1.Width, Form.ListViewExtended1.Height)
        Form.ListViewExtended1.Refresh()
        ' CopyFromScreen reads what is on screen, so this needs a shown window and a display.
        Graphics.FromImage(Picture).CopyFromScreen(Form.ListViewExtended1.PointToScreen(Point.Empty), Point.Empty, Picture.Size)
        Dim Bar = Row.SubItems(1).Bounds
        ' Five pixels in from the cell's right edge lies inside a full bar and clear of the
        ' centred text.
        Assert.Equal(Color.LimeGreen.ToArgb(), Picture.GetPixel(Bar.Right - 5, Bar.Top + Bar.Height \ 2).ToArgb())
    End Sub

    <Fact>
    Public Sub Proxy_AnswersWithTheLoginTypedInTheWindow()
        Dim Proxy = WebRequest.DefaultWebProxy
        ' Every request now goes through the server as a proxy. The setting is process-wide, so it
        ' is restored in Finally.
        WebRequest.DefaultWebProxy = New WebProxy(Server.Url)
        Try
            Server.ProxyLogin = "corp\bob:secret"
            ' The host is reached only through the proxy, which serves it by path, here "/a".
            Table("files/a http://files.test/a 1 update")
            Form.UserProxy.Text = "bob"
            Form.PswProxy.Text = "secret"
            Form.DomainProxy.Text = "corp"
            Start()
            WaitUntilDone()
            Assert.Equal(Server.Files("/a"), OnDisk("a"))
            ' A wrong password makes the proxy answer 407, which shows in the row's state.
            Form.PswProxy.Text = "wrong"
            Form.btnStartDownload.PerformClick()
            WaitUntilDone()
            Assert.Contains("407", Download("a").State)
        Finally
            WebRequest.DefaultWebProxy = Proxy
        End Try
    End Sub

    <Fact>
    Public Sub Errors_AnEscapingNameIsSkipped_AFailingUrlShowsInItsRowAndTheOthersGoOn()
        ' "../escape" would leave the program folder, so it is not listed. "/missing" answers 404.
        Table("../escape /a 1 update", "files/a /missing 1 update", "files/b /b 1 update")
        Start()
        WaitUntilDone()
        Assert.Equal(2, Form.ListViewExtended1.Items.Count)
        Assert.False(File.Exists(Path.Combine(Application.StartupPath, "../escape")))
        Assert.Contains("404", Download("a").State)
        Assert.Equal(Server.Files("/b"), OnDisk("b"))
    End Sub
End Class
