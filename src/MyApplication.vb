Namespace My

    ' The program starts with the download window.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.update.download_picture
        End Sub
    End Class
End Namespace
