Imports System.Windows.Forms

Partial Class frmYourMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ToolBarImages As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Icons As System.Windows.Forms.ImageList
    Friend WithEvents TextBoxLimit As System.Windows.Forms.TextBox
    Friend WithEvents CheckFiles As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxLevels As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmYourMain))
        Me.ToolBarImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TextBoxLimit = New System.Windows.Forms.TextBox
        Me.CheckFiles = New System.Windows.Forms.CheckBox
        Me.TextBoxLevels = New System.Windows.Forms.TextBox
        Me.bDisk = New System.Windows.Forms.Button
        Me.bHome = New System.Windows.Forms.Button
        Me.bExport = New System.Windows.Forms.Button
        Me.bPic = New System.Windows.Forms.Button
        Me.bPrint = New System.Windows.Forms.Button
        Me.bPreview = New System.Windows.Forms.Button
        Me.bRefresh = New System.Windows.Forms.Button
        Me.ComboPaths = New System.Windows.Forms.ComboBox
        Me.Icons = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TVMain = New System.Windows.Forms.TreeView
        Me.ContextMenuTVMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ContextMenuTVMainFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuTVMainFolderZoom = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuTVMainFolderOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuTVMainFile = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuTVMainFileZoom = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuTVMainFileOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuTVMainFileOpenFile = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1.SuspendLayout()
        Me.ContextMenuTVMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolBarImages
        '
        Me.ToolBarImages.ImageStream = CType(resources.GetObject("ToolBarImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolBarImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ToolBarImages.Images.SetKeyName(0, "")
        Me.ToolBarImages.Images.SetKeyName(1, "")
        Me.ToolBarImages.Images.SetKeyName(2, "")
        Me.ToolBarImages.Images.SetKeyName(3, "")
        Me.ToolBarImages.Images.SetKeyName(4, "")
        Me.ToolBarImages.Images.SetKeyName(5, "")
        Me.ToolBarImages.Images.SetKeyName(6, "")
        Me.ToolBarImages.Images.SetKeyName(7, "")
        Me.ToolBarImages.Images.SetKeyName(8, "")
        Me.ToolBarImages.Images.SetKeyName(9, "IndLeft.ico")
        Me.ToolBarImages.Images.SetKeyName(10, "Indright.ico")
        Me.ToolBarImages.Images.SetKeyName(11, "Rec80.ico")
        '
        'TextBoxLimit
        '
        Me.TextBoxLimit.BackColor = System.Drawing.Color.White
        Me.TextBoxLimit.ForeColor = System.Drawing.Color.Black
        Me.TextBoxLimit.Location = New System.Drawing.Point(206, 4)
        Me.TextBoxLimit.Name = "TextBoxLimit"
        Me.TextBoxLimit.Size = New System.Drawing.Size(64, 20)
        Me.TextBoxLimit.TabIndex = 11
        Me.TextBoxLimit.TabStop = False
        Me.TextBoxLimit.Text = "1000"
        Me.ToolTip1.SetToolTip(Me.TextBoxLimit, "Maximum number of items displayed; Large number will use more memory")
        Me.TextBoxLimit.Visible = False
        '
        'CheckFiles
        '
        Me.CheckFiles.Location = New System.Drawing.Point(360, 4)
        Me.CheckFiles.Name = "CheckFiles"
        Me.CheckFiles.Size = New System.Drawing.Size(80, 20)
        Me.CheckFiles.TabIndex = 2
        Me.CheckFiles.TabStop = False
        Me.CheckFiles.Text = "Show files"
        Me.ToolTip1.SetToolTip(Me.CheckFiles, "Show/hide files")
        '
        'TextBoxLevels
        '
        Me.TextBoxLevels.BackColor = System.Drawing.Color.White
        Me.TextBoxLevels.ForeColor = System.Drawing.Color.Black
        Me.TextBoxLevels.Location = New System.Drawing.Point(322, 4)
        Me.TextBoxLevels.Name = "TextBoxLevels"
        Me.TextBoxLevels.Size = New System.Drawing.Size(28, 20)
        Me.TextBoxLevels.TabIndex = 13
        Me.TextBoxLevels.TabStop = False
        Me.TextBoxLevels.Text = "0"
        Me.ToolTip1.SetToolTip(Me.TextBoxLevels, "Maximum levels of sub folders displayed; 0 is all levels")
        Me.TextBoxLevels.Visible = False
        '
        'bDisk
        '
        Me.bDisk.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.bDisk.ImageIndex = 0
        Me.bDisk.ImageList = Me.ToolBarImages
        Me.bDisk.Location = New System.Drawing.Point(0, 0)
        Me.bDisk.Name = "bDisk"
        Me.bDisk.Size = New System.Drawing.Size(24, 26)
        Me.bDisk.TabIndex = 14
        Me.bDisk.TabStop = False
        Me.ToolTip1.SetToolTip(Me.bDisk, "New folder")
        Me.bDisk.UseVisualStyleBackColor = True
        '
        'bHome
        '
        Me.bHome.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.bHome.ImageIndex = 4
        Me.bHome.ImageList = Me.ToolBarImages
        Me.bHome.Location = New System.Drawing.Point(144, 0)
        Me.bHome.Name = "bHome"
        Me.bHome.Size = New System.Drawing.Size(24, 26)
        Me.bHome.TabIndex = 20
        Me.bHome.TabStop = False
        Me.ToolTip1.SetToolTip(Me.bHome, "Home")
        Me.bHome.UseVisualStyleBackColor = True
        '
        'bExport
        '
        Me.bExport.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.bExport.ImageIndex = 8
        Me.bExport.ImageList = Me.ToolBarImages
        Me.bExport.Location = New System.Drawing.Point(120, 0)
        Me.bExport.Name = "bExport"
        Me.bExport.Size = New System.Drawing.Size(24, 26)
        Me.bExport.TabIndex = 19
        Me.bExport.TabStop = False
        Me.ToolTip1.SetToolTip(Me.bExport, "Save to CSV file")
        Me.bExport.UseVisualStyleBackColor = True
        '
        'bPic
        '
        Me.bPic.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.bPic.ImageIndex = 2
        Me.bPic.ImageList = Me.ToolBarImages
        Me.bPic.Location = New System.Drawing.Point(96, 0)
        Me.bPic.Name = "bPic"
        Me.bPic.Size = New System.Drawing.Size(24, 26)
        Me.bPic.TabIndex = 18
        Me.bPic.TabStop = False
        Me.ToolTip1.SetToolTip(Me.bPic, "Create a picture")
        Me.bPic.UseVisualStyleBackColor = True
        '
        'bPrint
        '
        Me.bPrint.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.bPrint.ImageIndex = 5
        Me.bPrint.ImageList = Me.ToolBarImages
        Me.bPrint.Location = New System.Drawing.Point(72, 0)
        Me.bPrint.Name = "bPrint"
        Me.bPrint.Size = New System.Drawing.Size(24, 26)
        Me.bPrint.TabIndex = 17
        Me.bPrint.TabStop = False
        Me.ToolTip1.SetToolTip(Me.bPrint, "Print")
        Me.bPrint.UseVisualStyleBackColor = True
        '
        'bPreview
        '
        Me.bPreview.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.bPreview.ImageIndex = 1
        Me.bPreview.ImageList = Me.ToolBarImages
        Me.bPreview.Location = New System.Drawing.Point(48, 0)
        Me.bPreview.Name = "bPreview"
        Me.bPreview.Size = New System.Drawing.Size(24, 26)
        Me.bPreview.TabIndex = 16
        Me.bPreview.TabStop = False
        Me.ToolTip1.SetToolTip(Me.bPreview, "Print preview")
        Me.bPreview.UseVisualStyleBackColor = True
        '
        'bRefresh
        '
        Me.bRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.bRefresh.ImageIndex = 6
        Me.bRefresh.ImageList = Me.ToolBarImages
        Me.bRefresh.Location = New System.Drawing.Point(24, 0)
        Me.bRefresh.Name = "bRefresh"
        Me.bRefresh.Size = New System.Drawing.Size(24, 26)
        Me.bRefresh.TabIndex = 15
        Me.bRefresh.TabStop = False
        Me.ToolTip1.SetToolTip(Me.bRefresh, "Refresh")
        Me.bRefresh.UseVisualStyleBackColor = True
        '
        'ComboPaths
        '
        Me.ComboPaths.BackColor = System.Drawing.Color.Silver
        Me.ComboPaths.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ComboPaths.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPaths.FormattingEnabled = True
        Me.ComboPaths.Location = New System.Drawing.Point(0, 27)
        Me.ComboPaths.Name = "ComboPaths"
        Me.ComboPaths.Size = New System.Drawing.Size(592, 21)
        Me.ComboPaths.Sorted = True
        Me.ComboPaths.TabIndex = 24
        Me.ToolTip1.SetToolTip(Me.ComboPaths, "Used folders;Select display")
        '
        'Icons
        '
        Me.Icons.ImageStream = CType(resources.GetObject("Icons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Icons.TransparentColor = System.Drawing.Color.Transparent
        Me.Icons.Images.SetKeyName(0, "")
        Me.Icons.Images.SetKeyName(1, "")
        Me.Icons.Images.SetKeyName(2, "")
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ComboPaths)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.TextBoxLevels)
        Me.Panel1.Controls.Add(Me.CheckFiles)
        Me.Panel1.Controls.Add(Me.bHome)
        Me.Panel1.Controls.Add(Me.bExport)
        Me.Panel1.Controls.Add(Me.bPic)
        Me.Panel1.Controls.Add(Me.TextBoxLimit)
        Me.Panel1.Controls.Add(Me.bPrint)
        Me.Panel1.Controls.Add(Me.bPreview)
        Me.Panel1.Controls.Add(Me.bRefresh)
        Me.Panel1.Controls.Add(Me.bDisk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(592, 48)
        Me.Panel1.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.Panel1, "YourDir version 2.0")
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(270, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 20)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Nesting"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(168, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 20)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Limit"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TVMain
        '
        Me.TVMain.BackColor = System.Drawing.Color.White
        Me.TVMain.ContextMenuStrip = Me.ContextMenuTVMain
        Me.TVMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TVMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TVMain.ForeColor = System.Drawing.Color.Black
        Me.TVMain.HideSelection = False
        Me.TVMain.ImageIndex = 0
        Me.TVMain.ImageList = Me.Icons
        Me.TVMain.Indent = 20
        Me.TVMain.ItemHeight = 18
        Me.TVMain.Location = New System.Drawing.Point(0, 48)
        Me.TVMain.Name = "TVMain"
        Me.TVMain.SelectedImageIndex = 0
        Me.TVMain.ShowRootLines = False
        Me.TVMain.Size = New System.Drawing.Size(592, 325)
        Me.TVMain.TabIndex = 16
        Me.TVMain.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TVMain, "Right click the mouse for more commands")
        Me.TVMain.Visible = False
        '
        'ContextMenuTVMain
        '
        Me.ContextMenuTVMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuTVMainFolder, Me.ContextMenuTVMainFile})
        Me.ContextMenuTVMain.Name = "ContextMenuTVMain"
        Me.ContextMenuTVMain.Size = New System.Drawing.Size(114, 48)
        '
        'ContextMenuTVMainFolder
        '
        Me.ContextMenuTVMainFolder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuTVMainFolderZoom, Me.ContextMenuTVMainFolderOpen})
        Me.ContextMenuTVMainFolder.Name = "ContextMenuTVMainFolder"
        Me.ContextMenuTVMainFolder.Size = New System.Drawing.Size(152, 22)
        Me.ContextMenuTVMainFolder.Text = "Folder"
        '
        'ContextMenuTVMainFolderZoom
        '
        Me.ContextMenuTVMainFolderZoom.Name = "ContextMenuTVMainFolderZoom"
        Me.ContextMenuTVMainFolderZoom.Size = New System.Drawing.Size(110, 22)
        Me.ContextMenuTVMainFolderZoom.Text = "Zoom"
        '
        'ContextMenuTVMainFolderOpen
        '
        Me.ContextMenuTVMainFolderOpen.Name = "ContextMenuTVMainFolderOpen"
        Me.ContextMenuTVMainFolderOpen.Size = New System.Drawing.Size(157, 22)
        Me.ContextMenuTVMainFolderOpen.Text = "Open Explorer"
        '
        'ContextMenuTVMainFile
        '
        Me.ContextMenuTVMainFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuTVMainFileZoom, Me.ContextMenuTVMainFileOpen, Me.ContextMenuTVMainFileOpenFile})
        Me.ContextMenuTVMainFile.Name = "ContextMenuTVMainFile"
        Me.ContextMenuTVMainFile.Size = New System.Drawing.Size(152, 22)
        Me.ContextMenuTVMainFile.Text = "File"
        '
        'ContextMenuTVMainFileZoom
        '
        Me.ContextMenuTVMainFileZoom.Name = "ContextMenuTVMainFileZoom"
        Me.ContextMenuTVMainFileZoom.Size = New System.Drawing.Size(146, 22)
        Me.ContextMenuTVMainFileZoom.Text = "Zoom"
        '
        'ContextMenuTVMainFileOpen
        '
        Me.ContextMenuTVMainFileOpen.Name = "ContextMenuTVMainFileOpen"
        Me.ContextMenuTVMainFileOpen.Size = New System.Drawing.Size(157, 22)
        Me.ContextMenuTVMainFileOpen.Text = "Open Explorer"
        '
        'ContextMenuTVMainFileOpenFile
        '
        Me.ContextMenuTVMainFileOpenFile.Name = "ContextMenuTVMainFileOpenFile"
        Me.ContextMenuTVMainFileOpenFile.Size = New System.Drawing.Size(146, 22)
        Me.ContextMenuTVMainFileOpenFile.Text = "Open File"
        '
        'frmYourMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(592, 373)
        Me.Controls.Add(Me.TVMain)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = "frmYourMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Your Directory Tree Structure"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ContextMenuTVMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bDisk As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents bHome As System.Windows.Forms.Button
    Friend WithEvents bExport As System.Windows.Forms.Button
    Friend WithEvents bPic As System.Windows.Forms.Button
    Friend WithEvents bPrint As System.Windows.Forms.Button
    Friend WithEvents bPreview As System.Windows.Forms.Button
    Friend WithEvents bRefresh As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboPaths As System.Windows.Forms.ComboBox
    Friend WithEvents ContextMenuTVMain As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ContextMenuTVMainFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuTVMainFolderZoom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuTVMainFolderOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuTVMainFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuTVMainFileZoom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuTVMainFileOpenFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuTVMainFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TVMain As System.Windows.Forms.TreeView

End Class
