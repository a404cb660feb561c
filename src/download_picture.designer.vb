<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class download_picture
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(download_picture))
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.MyToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnStartDownload = New System.Windows.Forms.ToolStripButton()
        Me.btnResumeAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnPause = New System.Windows.Forms.ToolStripButton()
        Me.btnPauseAll = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnRemoveAll = New System.Windows.Forms.ToolStripButton()
        Me.btnRemove = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ProxyUser = New System.Windows.Forms.Label()
        Me.ProxyPsw = New System.Windows.Forms.Label()
        Me.ProxyDomain = New System.Windows.Forms.Label()
        Me.UserProxy = New System.Windows.Forms.TextBox()
        Me.DomainProxy = New System.Windows.Forms.TextBox()
        Me.PswProxy = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ListViewExtended1 = New Global.ListViewExtended()
        Me.MyToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(120, 92)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(532, 173)
        Me.ListBox1.TabIndex = 1
        Me.ListBox1.Visible = False
        '
        'MyToolStrip
        '
        Me.MyToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnStartDownload, Me.btnResumeAll, Me.ToolStripSeparator2, Me.btnPause, Me.btnPauseAll, Me.ToolStripSeparator3, Me.btnRemoveAll, Me.btnRemove, Me.ToolStripSeparator6})
        Me.MyToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MyToolStrip.Name = "MyToolStrip"
        Me.MyToolStrip.Size = New System.Drawing.Size(966, 25)
        Me.MyToolStrip.TabIndex = 5
        Me.MyToolStrip.Text = "ToolStrip1"
        '
        'btnStartDownload
        '
        Me.btnStartDownload.Image = CType(resources.GetObject("btnStartDownload.Image"), System.Drawing.Image)
        Me.btnStartDownload.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStartDownload.Name = "btnStartDownload"
        Me.btnStartDownload.Size = New System.Drawing.Size(108, 22)
        Me.btnStartDownload.Text = "Start Download"
        '
        'btnResumeAll
        '
        Me.btnResumeAll.Image = CType(resources.GetObject("btnResumeAll.Image"), System.Drawing.Image)
        Me.btnResumeAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnResumeAll.Name = "btnResumeAll"
        Me.btnResumeAll.Size = New System.Drawing.Size(86, 22)
        Me.btnResumeAll.Text = "Resume All"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnPause
        '
        Me.btnPause.Enabled = False
        Me.btnPause.Image = CType(resources.GetObject("btnPause.Image"), System.Drawing.Image)
        Me.btnPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Size = New System.Drawing.Size(58, 22)
        Me.btnPause.Text = "Pause"
        Me.btnPause.Visible = False
        '
        'btnPauseAll
        '
        Me.btnPauseAll.Image = CType(resources.GetObject("btnPauseAll.Image"), System.Drawing.Image)
        Me.btnPauseAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPauseAll.Name = "btnPauseAll"
        Me.btnPauseAll.Size = New System.Drawing.Size(75, 22)
        Me.btnPauseAll.Text = "Pause All"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'btnRemoveAll
        '
        Me.btnRemoveAll.Image = CType(resources.GetObject("btnRemoveAll.Image"), System.Drawing.Image)
        Me.btnRemoveAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRemoveAll.Name = "btnRemoveAll"
        Me.btnRemoveAll.Size = New System.Drawing.Size(87, 22)
        Me.btnRemoveAll.Text = "Remove All"
        '
        'btnRemove
        '
        Me.btnRemove.Enabled = False
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(70, 22)
        Me.btnRemove.Text = "Remove"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ProxyUser
        '
        Me.ProxyUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProxyUser.AutoSize = True
        Me.ProxyUser.Location = New System.Drawing.Point(12, 470)
        Me.ProxyUser.Name = "ProxyUser"
        Me.ProxyUser.Size = New System.Drawing.Size(55, 13)
        Me.ProxyUser.TabIndex = 6
        Me.ProxyUser.Text = "ProxyUser"
        '
        'ProxyPsw
        '
        Me.ProxyPsw.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProxyPsw.AutoSize = True
        Me.ProxyPsw.Location = New System.Drawing.Point(209, 470)
        Me.ProxyPsw.Name = "ProxyPsw"
        Me.ProxyPsw.Size = New System.Drawing.Size(53, 13)
        Me.ProxyPsw.TabIndex = 7
        Me.ProxyPsw.Text = "ProxyPsw"
        '
        'ProxyDomain
        '
        Me.ProxyDomain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProxyDomain.AutoSize = True
        Me.ProxyDomain.Location = New System.Drawing.Point(410, 470)
        Me.ProxyDomain.Name = "ProxyDomain"
        Me.ProxyDomain.Size = New System.Drawing.Size(49, 13)
        Me.ProxyDomain.TabIndex = 8
        Me.ProxyDomain.Text = "Domaine"
        '
        'UserProxy
        '
        Me.UserProxy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UserProxy.Location = New System.Drawing.Point(67, 467)
        Me.UserProxy.Name = "UserProxy"
        Me.UserProxy.Size = New System.Drawing.Size(136, 20)
        Me.UserProxy.TabIndex = 0
        '
        'DomainProxy
        '
        Me.DomainProxy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DomainProxy.Location = New System.Drawing.Point(459, 467)
        Me.DomainProxy.Name = "DomainProxy"
        Me.DomainProxy.Size = New System.Drawing.Size(136, 20)
        Me.DomainProxy.TabIndex = 2
        '
        'PswProxy
        '
        Me.PswProxy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PswProxy.Location = New System.Drawing.Point(268, 467)
        Me.PswProxy.Name = "PswProxy"
        Me.PswProxy.Size = New System.Drawing.Size(136, 20)
        Me.PswProxy.TabIndex = 1
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'ListViewExtended1
        '
        Me.ListViewExtended1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewExtended1.BackColor = System.Drawing.Color.White
        Me.ListViewExtended1.FullRowSelect = True
        Me.ListViewExtended1.Location = New System.Drawing.Point(12, 28)
        Me.ListViewExtended1.Name = "ListViewExtended1"
        Me.ListViewExtended1.OwnerDraw = True
        Me.ListViewExtended1.ShowItemToolTips = True
        Me.ListViewExtended1.Size = New System.Drawing.Size(942, 418)
        Me.ListViewExtended1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListViewExtended1.TabIndex = 4
        Me.ListViewExtended1.UseCompatibleStateImageBehavior = False
        Me.ListViewExtended1.View = System.Windows.Forms.View.Details
        '
        'download_picture
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(966, 508)
        Me.Controls.Add(Me.PswProxy)
        Me.Controls.Add(Me.DomainProxy)
        Me.Controls.Add(Me.UserProxy)
        Me.Controls.Add(Me.ProxyDomain)
        Me.Controls.Add(Me.ProxyPsw)
        Me.Controls.Add(Me.ProxyUser)
        Me.Controls.Add(Me.MyToolStrip)
        Me.Controls.Add(Me.ListViewExtended1)
        Me.Controls.Add(Me.ListBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "download_picture"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Update DrameVel"
        Me.MyToolStrip.ResumeLayout(False)
        Me.MyToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ListViewExtended1 As Global.ListViewExtended
    Friend WithEvents MyToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnStartDownload As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnResumeAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPauseAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRemove As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRemoveAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ProxyUser As System.Windows.Forms.Label
    Friend WithEvents ProxyPsw As System.Windows.Forms.Label
    Friend WithEvents ProxyDomain As System.Windows.Forms.Label
    Friend WithEvents UserProxy As System.Windows.Forms.TextBox
    Friend WithEvents DomainProxy As System.Windows.Forms.TextBox
    Friend WithEvents PswProxy As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
