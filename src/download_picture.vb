Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Public Class download_picture

    ''' <summary>
    ''' Fallback connection string, used only while the registry DataSource value is empty. Lecture
    ''' overwrites this field once a DataSource is set, so later calls keep the built string. It is
    ''' declared without a type, so it is an Object holding a String.
    ''' </summary>
    Dim ConnexionSql = "Database =update;Data Source = sql.example; User Id=lecture; Password=YOUR_PASSWORD;Connection Timeout=40"

    Friend Property psw_host As String
        Get
            ' Each read goes to the registry at least twice. A missing value is first created as
            ' an empty string, so the first read returns "" and later reads find the value
            ' present.
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "psw_host", Nothing) Is Nothing Then

                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "psw_host", "")
                Return ""
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "psw_host", Nothing).ToString
            End If
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "psw_host", Value)
        End Set
    End Property
    Friend Property user_host As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "user_host", Nothing) Is Nothing Then

                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "user_host", "")
                Return ""
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "user_host", Nothing).ToString
            End If
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "user_host", Value)
        End Set
    End Property
    Friend Property SQLDataSource As String
        Get
            ' An empty DataSource is what makes Lecture keep the hard-coded ConnexionSql rather
            ' than building a connection from these four registry values.
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "DataSource", Nothing) Is Nothing Then

                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "DataSource", "")
                Return ""
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "DataSource", Nothing).ToString
            End If
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "DataSource", Value)
        End Set
    End Property
    Friend Property SQLInitialCatalog As String
        Get
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "InitialCatalog", Nothing) Is Nothing Then

                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "InitialCatalog", "")
                Return ""
            Else
                Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "InitialCatalog", Nothing).ToString
            End If
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\MyDrabevik\Database", "InitialCatalog", Value)
        End Set
    End Property
    ''' <summary>
    ''' Returns the absolute path of name inside baseFolder, or Nothing if it resolves outside.
    ''' Example: base "C:\App" becomes "C:\App\". Then "img\a.png" gives "C:\App\img\a.png", while
    ''' "..\x.exe" gives "C:\x.exe" and is rejected. A rooted name replaces root in Combine, so it
    ''' passes only if it already lies under root.
    ''' </summary>
    Private Shared Function ResolveInFolder(ByVal baseFolder As String, ByVal name As String) As String
        Dim root As String = IO.Path.GetFullPath(baseFolder)
        ' The trailing separator stops a sibling such as "C:\App2\f" from passing the StartsWith
        ' check against "C:\App".
        If Not root.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then root &= IO.Path.DirectorySeparatorChar
        Dim full As String = IO.Path.GetFullPath(IO.Path.Combine(root, name))
        If Not full.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return full
    End Function

    Private Sub download_picture_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Raises the per-host HTTP connection limit so many downloads can run in parallel.
        ServicePointManager.DefaultConnectionLimit = 40
        ' Starts the timer rather than calling Lecture directly, so the first load runs from the
        ' message loop after Load returns.
        Timer1.Enabled = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Lecture(False)
    End Sub

    ''' <summary>
    ''' Reads the file list from MySQL and hands each row to the list view. Column 0 is a file name
    ''' relative to the startup folder and column 2 is the URL. Etat True calls StartDownload and
    ''' False calls ResumeDownload. Any exception is only written to the console.
    ''' </summary>
    Sub Lecture(ByVal Etat As Boolean)

        Dim conn As MySqlConnection = Nothing
        Try
            Dim queryString As String

            ' When the proxy domain field holds this fixed value, the query drops the etat filter
            ' and returns every row.
            If DomainProxy.Text = "78062633778" Then

                queryString = "SELECT * FROM dramevel "

            ElseIf IO.Path.GetFileName(Application.ExecutablePath).ToLower = "update.exe" Then
                Me.Text = "UPDATE DRAMEVEL"

                queryString = "SELECT * FROM dramevel where etat <> 0 and type = 'update'"
            Else
                queryString = "SELECT * FROM dramevel where etat <> 0 "
                Me.Text = "SETUP DRAMEVEL"
            End If


            Dim cmd As MySqlCommand
            Dim Path As String


            ' Builds the connection from the registry values, with user and password from the
            ' user_host and psw_host properties.
            If SQLDataSource <> "" Then ConnexionSql = New MySqlConnectionStringBuilder With {.Server = SQLDataSource, .Database = SQLInitialCatalog, .UserID = user_host, .Password = psw_host}.ConnectionString
            conn = New MySqlConnection(ConnexionSql)
            cmd = New MySqlCommand(queryString, conn)
            ' The trailing backslash matches what ResolveInFolder appends, so the root check works
            ' either way.
            Path = Application.StartupPath & "\"
            ' The proxy credentials come from the three text boxes and apply to later web requests
            ' that use the default proxy.
            WebRequest.DefaultWebProxy.Credentials = New NetworkCredential(UserProxy.Text, PswProxy.Text, DomainProxy.Text)

            conn.Open()

            ' Cleared before reading, so ListBox1 lists only the URLs of this run.
            ListBox1.Items.Clear()

            Dim reader As MySqlDataReader
            reader = cmd.ExecuteReader()
            Dim Url As String


            While reader.Read()
                Dim Target As String = ResolveInFolder(Path, reader.GetString(0))
                ' Rows whose name resolves outside the startup folder are skipped entirely and are
                ' not listed.
                If Target Is Nothing Then Continue While

                Url = reader.GetString(2)
                ListBox1.Items.Add(Url)

                If Etat = False Then
                    ListViewExtended1.ResumeDownload(Url, Target)
                Else
                    ListViewExtended1.StartDownload(Url, Target)
                End If

            End While

            cmd.Dispose()
            reader.Close()
            conn.Close()
        Catch Ex As Exception
            Console.WriteLine(Ex.Message)
        Finally
            ' Closes the connection even when an exception skipped the Close in the Try block.
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub


    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        For i = 0 To ListBox1.Items.Count - 1

            Dim W As DownloadFileAsyncExtended

            ' Only items whose Tag holds a downloader are resumed, and only if that downloader is
            ' not busy.
            If ListBox1.Items(i).Tag Is Nothing = False Then
                W = ListBox1.Items(i).Tag

                If W.IsBusy = False Then
                    W.ResumeAsync()
                End If
            End If
        Next
    End Sub

    '#######################################Start download a selected#########################################################
    Private Sub btnStartDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartDownload.Click

        ' Walks backwards because each Remove shifts the indices of later items. Lecture(True)
        ' then refills the view with StartDownload for every row.
        For i = ListViewExtended1.Items.Count - 1 To 0 Step -1

            ListViewExtended1.Items(i).Remove()

        Next
        Lecture(True)
    End Sub
    Private Sub btnResumeAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResumeAll.Click

        ' Resumes every idle downloader. Busy ones are left alone so a running transfer is not
        ' restarted.
        For i = 0 To ListViewExtended1.Items.Count - 1

            Dim W As DownloadFileAsyncExtended

            If ListViewExtended1.Items(i).Tag Is Nothing = False Then
                W = ListViewExtended1.Items(i).Tag

                If W.IsBusy = False Then
                    W.ResumeAsync()
                End If
            End If
        Next
    End Sub
    Private Sub btnPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPause.Click
        ' Forward iteration is fine here because nothing is removed from SelectedItems.
        For i = 0 To ListViewExtended1.SelectedItems.Count - 1

            Dim W As DownloadFileAsyncExtended

            If ListViewExtended1.SelectedItems(i).Tag Is Nothing = False Then
                W = ListViewExtended1.SelectedItems(i).Tag

                W.CancelAsync()

            End If
        Next
    End Sub
    Private Sub btnPauseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPauseAll.Click
        For i = 0 To ListViewExtended1.Items.Count - 1

            Dim W As DownloadFileAsyncExtended

            If ListViewExtended1.Items(i).Tag Is Nothing = False Then
                W = ListViewExtended1.Items(i).Tag

                W.CancelAsync()

            End If
        Next
    End Sub
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' Backwards, since removing a selected item shrinks SelectedItems. Each downloader is
        ' cancelled and its Tag cleared before the item goes.
        For i = ListViewExtended1.SelectedItems.Count - 1 To 0 Step -1

            Dim W As DownloadFileAsyncExtended

            If ListViewExtended1.SelectedItems(i).Tag Is Nothing = False Then
                W = ListViewExtended1.SelectedItems(i).Tag

                W.CancelAsync()

                ListViewExtended1.SelectedItems(i).Tag = Nothing
                ListViewExtended1.SelectedItems(i).Remove()
            Else
                ListViewExtended1.SelectedItems(i).Remove()
            End If
        Next
    End Sub
    Private Sub btnRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAll.Click
        ' Same as btnRemove_Click, but over all items instead of the selection.
        For i = ListViewExtended1.Items.Count - 1 To 0 Step -1

            Dim W As DownloadFileAsyncExtended

            If ListViewExtended1.Items(i).Tag Is Nothing = False Then
                W = ListViewExtended1.Items(i).Tag

                W.CancelAsync()

                ListViewExtended1.Items(i).Tag = Nothing
                ListViewExtended1.Items(i).Remove()
            Else
                ListViewExtended1.Items(i).Remove()
            End If
        Next
    End Sub
    Private Sub download_picture_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancels every downloader while the form closes. Items are left in place.
        For i = 0 To ListViewExtended1.Items.Count - 1

            Dim W As DownloadFileAsyncExtended

            If ListViewExtended1.Items(i).Tag Is Nothing = False Then
                W = ListViewExtended1.Items(i).Tag

                W.CancelAsync()

            End If
        Next

    End Sub

    Private Sub download_picture_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Restarts the download of the first selected item with StartDownload. The item text is its
    ''' relative file name, and Url is read late-bound from the downloader in Tag.
    ''' </summary>
    Private Sub ListViewExtended1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewExtended1.DoubleClick

        Dim path = Application.StartupPath & "\"

        Dim Target As String = ResolveInFolder(path, ListViewExtended1.SelectedItems(0).Text)
        ' Applies the same containment check as Lecture, so a double-click cannot write outside
        ' the startup folder.
        If Target Is Nothing Then Exit Sub

        Dim Url As Object

        Url = ListViewExtended1.SelectedItems(0).Tag.Url
        ListViewExtended1.StartDownload(Url, Target)

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' Runs the initial load once, with ResumeDownload, then disables the timer so the tick
        ' does not repeat.
        Lecture(False)
        Timer1.Enabled = False
    End Sub
End Class
