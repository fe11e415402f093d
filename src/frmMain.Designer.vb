Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarImages As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Icons As System.Windows.Forms.ImageList
    Friend WithEvents TVMain As System.Windows.Forms.TreeView
    Friend WithEvents ButPrint As System.Windows.Forms.ToolBarButton
    Friend WithEvents butDisk As System.Windows.Forms.ToolBarButton
    Friend WithEvents butAbout As System.Windows.Forms.ToolBarButton
    Friend WithEvents TextBoxLimit As System.Windows.Forms.TextBox
    Friend WithEvents ButPic As System.Windows.Forms.ToolBarButton
    Friend WithEvents CheckFiles As System.Windows.Forms.CheckBox
    Friend WithEvents butHome As System.Windows.Forms.ToolBarButton
    Friend WithEvents CheckTimeStamp As System.Windows.Forms.CheckBox
    Friend WithEvents butDirectPrint As System.Windows.Forms.ToolBarButton
    Friend WithEvents butRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents butExport As System.Windows.Forms.ToolBarButton
    Friend WithEvents TextBoxLevels As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.ToolBar = New System.Windows.Forms.ToolBar
        Me.butDisk = New System.Windows.Forms.ToolBarButton
        Me.butRefresh = New System.Windows.Forms.ToolBarButton
        Me.ButPrint = New System.Windows.Forms.ToolBarButton
        Me.butDirectPrint = New System.Windows.Forms.ToolBarButton
        Me.ButPic = New System.Windows.Forms.ToolBarButton
        Me.butExport = New System.Windows.Forms.ToolBarButton
        Me.butHome = New System.Windows.Forms.ToolBarButton
        Me.butAbout = New System.Windows.Forms.ToolBarButton
        Me.ToolBarImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TextBoxLimit = New System.Windows.Forms.TextBox
        Me.CheckFiles = New System.Windows.Forms.CheckBox
        Me.CheckTimeStamp = New System.Windows.Forms.CheckBox
        Me.TextBoxLevels = New System.Windows.Forms.TextBox
        Me.TVMain = New System.Windows.Forms.TreeView
        Me.Icons = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ToolBar
        '
        Me.ToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBar.AutoSize = False
        Me.ToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.butDisk, Me.butRefresh, Me.ButPrint, Me.butDirectPrint, Me.ButPic, Me.butExport, Me.butHome, Me.butAbout})
        Me.ToolBar.ButtonSize = New System.Drawing.Size(20, 20)
        Me.ToolBar.Cursor = System.Windows.Forms.Cursors.Default
        Me.ToolBar.Divider = False
        Me.ToolBar.DropDownArrows = True
        Me.ToolBar.ImageList = Me.ToolBarImages
        Me.ToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar.Name = "ToolBar"
        Me.ToolBar.ShowToolTips = True
        Me.ToolBar.Size = New System.Drawing.Size(664, 24)
        Me.ToolBar.TabIndex = 1
        Me.ToolBar.Wrappable = False
        '
        'butDisk
        '
        Me.butDisk.ImageIndex = 0
        Me.butDisk.Tag = "butDisk"
        Me.butDisk.ToolTipText = "Create directory tree"
        '
        'butRefresh
        '
        Me.butRefresh.ImageIndex = 6
        Me.butRefresh.Tag = "butRefresh"
        Me.butRefresh.ToolTipText = "Refresh"
        '
        'ButPrint
        '
        Me.ButPrint.ImageIndex = 1
        Me.ButPrint.Tag = "ButPrint"
        Me.ButPrint.ToolTipText = "Print preview"
        '
        'butDirectPrint
        '
        Me.butDirectPrint.ImageIndex = 5
        Me.butDirectPrint.Tag = "butDirectPrint"
        Me.butDirectPrint.ToolTipText = "Print"
        '
        'ButPic
        '
        Me.ButPic.ImageIndex = 2
        Me.ButPic.Tag = "ButPic"
        Me.ButPic.ToolTipText = "Create image file"
        '
        'butExport
        '
        Me.butExport.ImageIndex = 8
        Me.butExport.Tag = "butExport"
        Me.butExport.ToolTipText = "Export to CSV file"
        '
        'butHome
        '
        Me.butHome.ImageIndex = 4
        Me.butHome.Tag = "butHome"
        Me.butHome.ToolTipText = "More Freeware On Internet"
        '
        'butAbout
        '
        Me.butAbout.ImageIndex = 3
        Me.butAbout.Tag = "butAbout"
        Me.butAbout.ToolTipText = "About me"
        '
        'ToolBarImages
        '
        Me.ToolBarImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.ToolBarImages.ImageStream = CType(resources.GetObject("ToolBarImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolBarImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'TextBoxLimit
        '
        Me.TextBoxLimit.BackColor = System.Drawing.Color.White
        Me.TextBoxLimit.ForeColor = System.Drawing.Color.Black
        Me.TextBoxLimit.Location = New System.Drawing.Point(184, 0)
        Me.TextBoxLimit.Name = "TextBoxLimit"
        Me.TextBoxLimit.Size = New System.Drawing.Size(72, 20)
        Me.TextBoxLimit.TabIndex = 11
        Me.TextBoxLimit.TabStop = False
        Me.TextBoxLimit.Text = "1000"
        Me.ToolTip1.SetToolTip(Me.TextBoxLimit, "Maximum number of items displayed; Large number will use more memory")
        Me.TextBoxLimit.Visible = False
        '
        'CheckFiles
        '
        Me.CheckFiles.Location = New System.Drawing.Point(320, 0)
        Me.CheckFiles.Name = "CheckFiles"
        Me.CheckFiles.Size = New System.Drawing.Size(48, 20)
        Me.CheckFiles.TabIndex = 2
        Me.CheckFiles.TabStop = False
        Me.CheckFiles.Text = "Files"
        Me.ToolTip1.SetToolTip(Me.CheckFiles, "Show/hide files")
        '
        'CheckTimeStamp
        '
        Me.CheckTimeStamp.Location = New System.Drawing.Point(376, 0)
        Me.CheckTimeStamp.Name = "CheckTimeStamp"
        Me.CheckTimeStamp.Size = New System.Drawing.Size(80, 20)
        Me.CheckTimeStamp.TabIndex = 12
        Me.CheckTimeStamp.TabStop = False
        Me.CheckTimeStamp.Text = "Timestamp"
        Me.ToolTip1.SetToolTip(Me.CheckTimeStamp, "Timestamp the main mode")
        '
        'TextBoxLevels
        '
        Me.TextBoxLevels.BackColor = System.Drawing.Color.White
        Me.TextBoxLevels.ForeColor = System.Drawing.Color.Black
        Me.TextBoxLevels.Location = New System.Drawing.Point(264, 0)
        Me.TextBoxLevels.Name = "TextBoxLevels"
        Me.TextBoxLevels.Size = New System.Drawing.Size(40, 20)
        Me.TextBoxLevels.TabIndex = 13
        Me.TextBoxLevels.TabStop = False
        Me.TextBoxLevels.Text = "0"
        Me.ToolTip1.SetToolTip(Me.TextBoxLevels, "Maximum levels of sub folders displayed; 0 is all levels")
        Me.TextBoxLevels.Visible = False
        '
        'TVMain
        '
        Me.TVMain.BackColor = System.Drawing.Color.White
        Me.TVMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TVMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TVMain.ForeColor = System.Drawing.Color.Black
        Me.TVMain.HideSelection = False
        Me.TVMain.ImageList = Me.Icons
        Me.TVMain.Indent = 20
        Me.TVMain.ItemHeight = 18
        Me.TVMain.Location = New System.Drawing.Point(0, 24)
        Me.TVMain.Name = "TVMain"
        Me.TVMain.ShowRootLines = False
        Me.TVMain.Size = New System.Drawing.Size(664, 285)
        Me.TVMain.TabIndex = 0
        Me.TVMain.Visible = False
        '
        'Icons
        '
        Me.Icons.ImageSize = New System.Drawing.Size(16, 16)
        Me.Icons.ImageStream = CType(resources.GetObject("Icons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Icons.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(664, 309)
        Me.Controls.Add(Me.TextBoxLevels)
        Me.Controls.Add(Me.CheckTimeStamp)
        Me.Controls.Add(Me.CheckFiles)
        Me.Controls.Add(Me.TextBoxLimit)
        Me.Controls.Add(Me.TVMain)
        Me.Controls.Add(Me.ToolBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Your Directory Tree Structure"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
