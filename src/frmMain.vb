' Builds a Windows Forms tree of the folders, and optionally the files, under a chosen root
' folder, then prints it, saves it as an image or exports it to CSV. Toolbar clicks first go
' through MaxLimit, which turns the text boxes and the files check box into mMaxFileNumber,
' mMaxFolderLevel and gbFileScan. NewDirectoryTree then clears the view, and DirTree, mDirTree and
' mFileTree fill it recursively while mCount enforces the item limit. The root of the last tree is
' kept in mNowPath, which both refresh and export reuse. Export turns the finished nodes into
' MyExp rows, maps each row back to a disk path, reads sizes and types, and totals the folders
' before writing. Options are loaded into gOptions when the form loads and saved when it closes,
' and printing cuts one rendered bitmap of the tree into page-high strips across successive
' PrintPage events.
Option Compare Text
Option Explicit On
Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' STAThread puts the UI thread in a single-threaded apartment, which Windows Forms needs for
    ''' dialogs such as the FolderBrowserDialog and SaveFileDialog used below.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New frmMain)
    End Sub

    ''' <summary>
    ''' Both print buttons hand this document to PrintDirect or PrintToPrinter, and every page it
    ''' asks for is drawn by mTreeviewPrintDoc_PrintPage.
    ''' </summary>
    Private WithEvents mTreeviewPrintDoc As New Drawing.Printing.PrintDocument

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    Private mParentNode As TreeNode
    Private mPrintListing As Boolean
    Private mFileIsNotSaved As Boolean
    ''' <summary>
    ''' Pixel row in mTreeviewPrintBMP where the next printed page starts; it carries over between
    ''' the PrintPage events of one job.
    ''' </summary>
    Private mTreeviewPrintStartY As Integer
    ''' <summary>
    ''' The whole tree, rendered once when a print job starts and cut into page strips; it is
    ''' disposed after the last page.
    ''' </summary>
    Private mTreeviewPrintBMP As Bitmap
    ''' <summary>
    ''' Running count during a build: the root counts as 1, and every folder or file tried adds 1,
    ''' including those then left out for the limit.
    ''' </summary>
    Private mCount As Integer
    Private mCountActual As Integer
    ''' <summary>
    ''' Item limit for one build; MaxLimit sets it back to 1000 whenever the text box holds zero, a
    ''' negative or an unreadable number.
    ''' </summary>
    Private mMaxFileNumber As Integer = 1000

    ''' <summary>
    ''' Folder levels to show below the root, taken from TextBoxLevels; 0 means no limit.
    ''' </summary>
    Private mMaxFolderLevel As Integer = 0
    ''' <summary>
    ''' Set by DirTree to mMaxFolderLevel minus one; any negative value turns off the check in
    ''' NestingLevelContinue.
    ''' </summary>
    Private mMaxFolderLevelExtract As Integer = -1

    ''' <summary>
    ''' Root folder of the current tree, empty until the first build; refresh rebuilds from it and
    ''' export uses it to turn node paths back into disk paths.
    ''' </summary>
    Private mNowPath As String = ""

    Private Sub ToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar.ButtonClick
        Try
            ' Runs before every button, so the limits and the file scan flag match the current
            ' inputs; changed options only show in the tree after a refresh or a new build.
            MaxLimit()
            ' Option Compare Text makes these Tag matches ignore case.
            Select Case e.Button.Tag
                Case Is = "butExport" ' export to csv file
                    Call ExportToCSV()
                Case Is = "butRefresh" ' refresh
                    Application.DoEvents()
                    ' While mNowPath is still empty, NewDirectoryTree falls back to the folder
                    ' browser, so refreshing before any build acts like the disk button.
                    Call NewDirectoryTree(mNowPath)
                Case Is = "butDirectPrint" ' print to printer
                    ' The page code takes its row height from gIcons, so it is set before printing
                    ' starts.
                    gIcons = Me.Icons
                    MsgWait()
                    PrintDirect(mTreeviewPrintDoc)
                Case Is = "butHome"  'home page          
                    Try
                        System.Diagnostics.Process.Start("http://www.freeware-author.example/")
                    Catch Ex As Exception

                    End Try
                Case Is = "ButPic"  '  create image file
                    Dim mFile As String
                    mFile = FileImageFile()
                    If mFile.Length = 0 Then Exit Sub
                    Try
                        Dim mType As String
                        Dim mTreeview As Bitmap
                        '-----------------------------
                        mType = System.IO.Path.GetExtension(mFile)
                        ' GetExtension keeps the leading dot: "tree.BMP" gives ".BMP", which is
                        ' trimmed here to "BMP".
                        mType = mType.TrimStart(".")
                        mType = mType.TrimEnd(".")
                        MsgWait()
                        ' Matching ignores case under Option Compare Text, so "BMP" takes the Bmp
                        ' branch, but only these five spellings are accepted; "tree.jpg" gives
                        ' "jpg", falls to Case Else and is reported as an invalid format with
                        ' nothing saved.
                        Select Case mType
                            Case Is = "Bmp"
                                mTreeview = gPrintTreeview.DrawTree(Me.TVMain)
                                mTreeview.Save(mFile, Drawing.Imaging.ImageFormat.Bmp)
                            Case Is = "Gif"
                                mTreeview = gPrintTreeview.DrawTree(Me.TVMain)
                                mTreeview.Save(mFile, Drawing.Imaging.ImageFormat.Gif)
                            Case Is = "Jpeg"
                                mTreeview = gPrintTreeview.DrawTree(Me.TVMain)
                                mTreeview.Save(mFile, Drawing.Imaging.ImageFormat.Jpeg)
                            Case Is = "Tiff"
                                mTreeview = gPrintTreeview.DrawTree(Me.TVMain)
                                mTreeview.Save(mFile, Drawing.Imaging.ImageFormat.Tiff)
                            Case Is = "Wmf"
                                mTreeview = gPrintTreeview.DrawTree(Me.TVMain)
                                mTreeview.Save(mFile, Drawing.Imaging.ImageFormat.Wmf)
                            Case Else
                                MsgReady()
                                MsgError(mFile & " invalid image format")
                                Exit Sub
                        End Select
                        MsgReady()
                        MsgNotify(mFile & " created")

                    Catch Ex As Exception
                        MsgReady()
                        MsgError("Creating " & mFile & " " & Ex.Message)

                    End Try
                Case Is = "butDisk"
                    ' Create complete tree
                    Call NewDirectoryTree()
                Case Is = "butAbout"  ' about box
                    Dim mSep As String
                    Dim mMessage As String
                    mSep = vbCrLf
                    mMessage = "Name: " & MyName
                    mMessage = mMessage & mSep & "Version: " & Format(Val(System.Windows.Forms.Application.ProductVersion), "#.#")
                    mMessage = mMessage & mSep & "License: Unsupported Freeware"
                    mMessage = mMessage & mSep & "My folder: " & Environment.CurrentDirectory
                    mMessage = mMessage & mSep & "My file: " & gDataFile
                    MsgNotify(mMessage)
                Case Is = "ButPrint"
                    gIcons = Me.Icons
                    MsgWait()
                    PrintToPrinter(mTreeviewPrintDoc)
                Case Else
                    MsgBox("??? " & e.Button.Text)
            End Select
        Catch Ex As Exception
            MsgError(Ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a two-node placeholder tree asking the user to build one; mNowPath is left as it is,
    ''' so export still reports nothing to export until a real tree has been built.
    ''' </summary>
    Private Sub FileNew()

        MsgWait()
        Dim tn As New TreeNode("?")
        tn.ImageIndex = gIconFolderOpen
        tn.Text = "Please click on a disk button to create directory tree"
        tn.SelectedImageIndex = tn.ImageIndex
        '---------------------------------------
        Dim mNotice As New TreeNode("?")
        mNotice.ImageIndex = gIconFolderClosed
        mNotice.SelectedImageIndex = mNotice.ImageIndex
        mNotice.Text = "Please note that after changing any options you need to refresh or recreate the directory tree"
        '----------------------------------
        Me.TVMain.Visible = False
        ' Hiding the view and batching the changes between BeginUpdate and EndUpdate stops the
        ' control from redrawing after every node change.
        Me.TVMain.BeginUpdate()
        Me.TVMain.Nodes.Clear()
        Me.TVMain.Nodes.Add(tn)
        tn.Nodes.Add(mNotice)
        Me.TVMain.ExpandAll()
        Me.TVMain.EndUpdate()
        Me.TVMain.SelectedNode = Me.TVMain.Nodes(0)
        Me.TVMain.Visible = True
        Me.TextBoxLimit.Visible = True
        Me.TextBoxLevels.Visible = True
        MsgReady()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' -----------------------------
            ' Check existing data file
            If Not System.IO.File.Exists(gDataFile) Then
                ' With no data file yet, SoftAgree runs and a data file is written before anything
                ' reads it, so DatFileRead below has a file to load.
                SoftAgree()
                DatFileWrite()
            End If
            '------------------------------
            CreateExportTables()
            DatFileRead()
            ' The saved limit from gOptions replaces this value a few lines further down.
            Me.TextBoxLimit.Text = mMaxFileNumber.ToString
            '-----------------------------
            gIcons = Me.Icons
            ' FullPath joins node names with gSep, and ExportToCSV splits on the same separator,
            ' so the two must agree.
            Me.TVMain.PathSeparator = gSep
            FileNew()
            '----------------------
            Me.CheckFiles.Checked = gOptions(gOptFileShow) = 1
            Me.CheckTimeStamp.Checked = gOptions(gOptTimeStamp) = 1
            Me.TextBoxLimit.Text = gOptions(gOptMaxLimit).ToString
            Me.TextBoxLevels.Text = gOptions(gOptMaxLevels).ToString
            ' -------------------------------
            MsgReady()
            Me.WindowState = FormWindowState.Maximized
        Catch Ex As Exception
            MsgError(Ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' print the treeview image page by page
    ''' </summary>
    Private Sub mTreeviewPrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles mTreeviewPrintDoc.PrintPage
        Try
            'http://support.microsoft.com/default.aspx?scid=kb;EN-US;322148
            Dim mBMP As Bitmap
            Dim mFont As New Font("Microsoft Sans Serif", 8)
            Dim mGraphics As Graphics
            Dim mBottomY As Integer

            Dim mRF As Rectangle

            ' Height of one tree row, the icon height plus 2 pixels; it sets the gap under the
            ' heading and the unit that pages are cut in.
            Dim mItem As Single = gIcons.ImageSize.Height + 2
            Dim mCellNew As Single

            Dim mHeading As String

            Dim mRFT As Rectangle

            Dim mWidthMargin As Single
            Dim mTopMargin As Single
            Dim mPrintHeight As Integer

            mTopMargin = mTreeviewPrintDoc.DefaultPageSettings.Margins.Top
            mWidthMargin = mTreeviewPrintDoc.DefaultPageSettings.Margins.Left

            ' mPrintHeight is the vertical extent in both branches. PaperSize is not swapped for
            ' landscape, so there its Width is the page height.
            If mTreeviewPrintDoc.DefaultPageSettings.Landscape = True Then
                ' in landscape mode the width should be Height? Weird, Huh?
                ' So I would calculate the margins as you appear to be doing.
                mPrintHeight = mTreeviewPrintDoc.DefaultPageSettings.PaperSize.Width - mTreeviewPrintDoc.DefaultPageSettings.Margins.Left
            Else
                mPrintHeight = mTreeviewPrintDoc.DefaultPageSettings.PaperSize.Height - mTreeviewPrintDoc.DefaultPageSettings.Margins.Bottom
            End If


            ' The first page of a job renders the whole tree once and resets the page counter and
            ' the strip start; later pages reuse that bitmap.
            If gPrintFirstTime Then
                gPrintPageNumber = 0
                mTreeviewPrintStartY = 0
                mTreeviewPrintBMP = gPrintTreeview.DrawTree(Me.TVMain)
            End If

            ' Usable strip height, rounded down to whole rows with three rows kept back for the
            ' heading and spacing. Example with 16-pixel icons (18-pixel rows): a portrait page
            ' 1169 high with a bottom margin of 100 gives 1069; subtracting a top margin of 100
            ' and 3 × 18 leaves 915; 915 \ 18 = 50 rows, so each strip is 900 high.
            mCellNew = (CInt(mPrintHeight - mTopMargin - (3 * mItem)) \ CInt(mItem)) * CInt(mItem)

            mBMP = New Bitmap(mTreeviewPrintBMP.Width, CInt(mCellNew))
            mGraphics = Graphics.FromImage(mBMP)
            mGraphics.Clear(Color.White) ' background color

            ' On the last strip the rest of the bitmap is shorter than a page; mBottomY then takes
            ' the full bitmap height, so the addition below carries mTreeviewPrintStartY past the
            ' end and the job stops.
            If mBMP.Height > (mTreeviewPrintBMP.Height - mTreeviewPrintStartY) Then
                mBottomY = mTreeviewPrintBMP.Height
            Else
                mBottomY = mBMP.Height
            End If

            ' The source rectangle starts at the current strip offset, and the destination is the
            ' top of the fresh white page bitmap.
            mRF = New Rectangle(0, mTreeviewPrintStartY, mTreeviewPrintBMP.Width, mBottomY)
            mRFT = New Rectangle(0, 0, mTreeviewPrintBMP.Width, mBottomY)
            mGraphics.DrawImage(mTreeviewPrintBMP, mRFT, mRF, GraphicsUnit.Pixel)

            mTreeviewPrintStartY += mBottomY

            mTopMargin = mTreeviewPrintDoc.DefaultPageSettings.Margins.Top

            gPrintPageNumber += 1

            mHeading = PrintHeading() & " Page " & gPrintPageNumber.ToString

            ' The heading sits at the top margin, and the strip is drawn one row below it.
            e.Graphics.DrawString(mHeading, mFont, Brushes.Black, mWidthMargin, mTopMargin)
            mTopMargin = mTopMargin + mItem
            e.Graphics.DrawImage(mBMP, mWidthMargin, mTopMargin)
            mGraphics.Dispose()
            mBMP.Dispose()
            mFont.Dispose()

            ' gPrintFirstTime goes back to True after the last page, so the next job renders a
            ' fresh bitmap of the tree.
            If (mTreeviewPrintStartY) >= mTreeviewPrintBMP.Height Then
                ' No Remaing Pages, So Set HasMorePages To False
                e.HasMorePages = False
                mTreeviewPrintBMP.Dispose()
                gPrintFirstTime = True 'new print job
            Else
                ' More Pages Are Left, Print From Where We Left
                ' We Have Not Reset mTreeviewPrintStartY
                e.HasMorePages = True
                gPrintFirstTime = False
            End If


        Catch Ex As Exception
            MsgError(Ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the tree from sPath, or from a folder the user picks when sPath is empty;
    ''' cancelling the picker leaves SelectedPath empty, and nothing changes. After the build, the
    ''' root may get a timestamp, every node is expanded and the node total goes into the title.
    ''' </summary>
    Private Sub NewDirectoryTree(Optional ByVal sPath As String = "")

        If sPath = "" Then
            Dim mfBrowse As New FolderBrowserDialog()
            mfBrowse.Description = "Creating full disk tree may take some time" & vbCrLf & _
             "Please select root folder of a directory tree"
            mfBrowse.ShowDialog()
            sPath = mfBrowse.SelectedPath
            mfBrowse.Dispose()
            mfBrowse = Nothing
        End If

        If sPath = "" Then Exit Sub
        ' Stored before the build, so refresh and export use this root even when listing it fails.
        mNowPath = sPath
        MsgWait()
        Me.TVMain.Visible = False
        Me.TVMain.BeginUpdate()
        Me.TVMain.Nodes.Clear()
        ' A root that can't be listed keeps its node alone; the error is shown and the tree
        ' still comes back below.
        Try
            DirTree(sPath)
        Catch Ex As Exception
            MsgError(Ex.Message)
        End Try

        ' ExportToCSV replaces part 0 of every node path, so this suffix on the root's text never
        ' reaches the exported paths.
        If Me.CheckTimeStamp.Checked Then
            Me.TVMain.Nodes(0).Text = Me.TVMain.Nodes(0).Text & " as at " & Format(Now, "yyyy/M/d h:mm:ss tt")
        Else
            Me.TVMain.Nodes(0).Text = Me.TVMain.Nodes(0).Text
        End If
        ' This also covers a root whose listing threw inside DirTree before mDirAdjustIcons could
        ' run.
        If IsNothing(Me.TVMain.Nodes(0).FirstNode) Then
            ' no folder and no file
            Me.TVMain.Nodes(0).ImageIndex = gIconFolderClosed
            Me.TVMain.Nodes(0).SelectedImageIndex = gIconFolderClosed
        End If
        TVMain.ExpandAll()
        Me.TVMain.EndUpdate()
        Me.TVMain.Nodes(0).ExpandAll()
        Me.TVMain.SelectedNode = Me.TVMain.Nodes(0)
        Me.TVMain.SelectedNode = Me.TVMain.Nodes(0)
        Me.TVMain.Visible = True

        ' Counts the nodes actually present, which can be fewer than mCount once the limit has
        ' been hit.
        Call NumberOfNodes()
        MsgReady()
    End Sub
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' Normalises the text boxes first, so only checked values are saved in
            ' gOptions(gOptMaxLimit) and gOptions(gOptMaxLevels).
            MaxLimit()
            ' Check boxes are saved as 1 or 0, the values that frmMain_Load compares against.
            gOptions(gOptFileShow) = IIf(Me.CheckFiles.Checked, 1, 0)
            gOptions(gOptTimeStamp) = IIf(Me.CheckTimeStamp.Checked, 1, 0)
            gOptions(gOptMaxLimit) = Val(Me.TextBoxLimit.Text)
            gOptions(gOptMaxLevels) = Val(Me.TextBoxLevels.Text)
            ' DatFileWrite stores gOptions; if it or any step above throws, the error is ignored,
            ' and the End in Finally still closes the program.
            DatFileWrite()
        Catch Ex As Exception

        Finally
            'only way to guarantee exit gracefully'
            End 'VB6 method
        End Try
        Application.Exit()
        End 'VB6 method

    End Sub
    ''' <summary>
    ''' build the directory tree from a root folder
    ''' </summary>
    ''' <param name="dir"></param>
    Private Sub DirTree(ByVal dir As String)


        MsgWait()
        ' The root node counts as the first item.
        mCount = 1
        ' A level setting of 0 gives -1, which lets NestingLevelContinue allow any depth; a
        ' setting of 2 gives 1, so two levels of folders appear under the root and the second
        ' level is not opened.
        mMaxFolderLevelExtract = mMaxFolderLevel - 1

        '------------------------------
        Dim s As String
        Dim tn As TreeNode
        ' Added before any listing, so Nodes(0) exists for NewDirectoryTree even when
        ' GetDirectories below throws.
        tn = Me.TVMain.Nodes.Add(dir)
        Me.TVMain.Nodes(0).ImageIndex = gIconFolderOpen

        ' The root listing is outside any Try, so an error here reaches the Catch in
        ' NewDirectoryTree.
        For Each s In System.IO.Directory.GetDirectories(dir)
            'loop thru subDirs & recursively call self '
            mDirTree(s, tn)
        Next
        'add all files '
        mFileTree(dir, tn)
        '--------------------------------------------
        'loop thru all nodes and if a folder node contains '
        'no children then give it the empty folder icon'

        mDirAdjustIcons(Me.TVMain.Nodes(0))

        ' mCount reaches the limit only when an item was left out.
        If mCount >= mMaxFileNumber Then
            MsgNotify("Number of items exceeds the system limit of " & _
             mMaxFileNumber & " only the first " & mMaxFileNumber & " items will be displayed. Please refine your path selection for more details.")
        End If

        MsgReady()

    End Sub
    ''' <summary>
    ''' Adds one folder node under parentNode and, while the level limit allows, its subfolders
    ''' first and then its files. The count is raised before the node is added, so once mCount
    ''' reaches mMaxFileNumber the folder is skipped. Example with a limit of 1000: mCount starts at
    ''' 1 for the root, so at most 998 folders and files are added.
    ''' </summary>
    Private Sub mDirTree(ByVal dir As String, ByVal parentNode As TreeNode)
        mCount += 1
        If mCount >= mMaxFileNumber Then Exit Sub
        Try
            Dim s As String
            Dim tn As New TreeNode(System.IO.Path.GetFileName(dir))
            ' Attached before listing, so a folder that can't be read still appears, empty, and
            ' later gets the closed icon.
            parentNode.Nodes.Add(tn)
            tn.ImageIndex = gIconFolderOpen

            ' A folder past the level limit is added but not opened, so it also ends up with the
            ' empty-folder icon.
            If NestingLevelContinue(tn) Then
                For Each s In System.IO.Directory.GetDirectories(dir)
                    'loop thru subDirs & recursively call self'
                    tn.ImageIndex = gIconFolderOpen
                    mDirTree(s, tn)
                Next
                mFileTree(dir, tn)
            End If

        Catch
            ' ignore any directory error (eg. permission denied)
        End Try
    End Sub
    ''' <summary>
    ''' mLevel ends as N's depth under the root: 1 for a direct child, 2 for a grandchild. With
    ''' mMaxFolderLevelExtract at 1, a direct child is opened (1 ≤ 1) but a grandchild is not (2
    ''' &gt; 1).
    ''' </summary>
    Private Function NestingLevelContinue(ByVal N As TreeNode) As Boolean
        If mMaxFolderLevelExtract < 0 Then Return True
        Dim mLevel As Integer = 1
        Dim mN As TreeNode = N.Parent
        Do Until IsNothing(mN)
            mN = mN.Parent
            If Not IsNothing(mN) Then mLevel += 1
        Loop
        If mLevel <= mMaxFolderLevelExtract Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Visits the whole subtree: a node still showing the open folder icon with no children
    ''' switches to the closed icon, each node's selected icon is set to match its normal icon, and
    ''' outer spaces are trimmed from the text.
    ''' </summary>
    Private Sub mDirAdjustIcons(ByVal n As TreeNode)

        If n.ImageIndex = gIconFolderOpen Then
            If IsNothing(n.FirstNode) Then
                n.ImageIndex = gIconFolderClosed
            End If
        End If
        n.SelectedImageIndex = n.ImageIndex

        n.Text = RTrim(LTrim(n.Text))

        Dim nr As TreeNode
        For Each nr In n.Nodes
            mDirAdjustIcons(nr)
        Next

    End Sub
    ''' <summary>
    ''' Counts each file against mMaxFileNumber and stops the whole listing at the limit. Files get
    ''' gIconFile, which ExportNode later uses to tell files from folders. An exception from
    ''' GetFiles is not caught here: under mDirTree it is ignored, and under DirTree it reaches
    ''' NewDirectoryTree.
    ''' </summary>
    Private Sub mFileTree(ByVal dir As String, ByVal parentNode As TreeNode)

        Dim s As String

        ' gbFileScan is copied from the files check box by MaxLimit.
        If Not gbFileScan Then Exit Sub  '-----------------------------------

        For Each s In System.IO.Directory.GetFiles(dir)
            'add each file to parent dir '
            Dim tn As TreeNode
            mCount = mCount + 1 'add each file to parent dir'
            If mCount >= mMaxFileNumber Then Exit Sub
            tn = New TreeNode(System.IO.Path.GetFileName(s))
            tn.ImageIndex = gIconFile
            tn.SelectedImageIndex = gIconFile
            parentNode.Nodes.Add(tn)
        Next

    End Sub
    ''' <summary>
    ''' Turns both text boxes into numbers and writes the accepted values back, so the boxes show
    ''' what will be used. Val stops at the first character it can't read: "250x" gives 250, while
    ''' "abc" gives 0 and so becomes 1000. A number too big for Integer throws and also falls back
    ''' to 1000. For levels, zero, negatives and unreadable text all become 0, which means no level
    ''' limit.
    ''' </summary>
    Private Sub MaxLimit()

        Try
            gbFileScan = Me.CheckFiles.Checked
            Dim mValue As Integer = Val(Me.TextBoxLimit.Text)
            If mValue <= 0 Then
                mMaxFileNumber = 1000
            Else
                mMaxFileNumber = mValue
            End If
            Me.TextBoxLimit.Text = mMaxFileNumber.ToString
        Catch Ex As Exception
            mMaxFileNumber = 1000
            Me.TextBoxLimit.Text = mMaxFileNumber.ToString
        End Try

        Try
            Dim mValue As Integer = Val(Me.TextBoxLevels.Text)
            If mValue <= 0 Then
                mMaxFolderLevel = 0
            Else
                mMaxFolderLevel = mValue
            End If
            Me.TextBoxLevels.Text = mMaxFolderLevel.ToString
        Catch Ex As Exception
            mMaxFolderLevel = 0
            Me.TextBoxLevels.Text = mMaxFolderLevel.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Only the limit box is checked on leaving it; the levels box is checked the next time
    ''' MaxLimit runs, from a toolbar click or on closing.
    ''' </summary>
    Private Sub TextBoxLimit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxLimit.LostFocus
        MaxLimit()
    End Sub

    ''' <summary>
    ''' Counts every node from the root down, the root included.
    ''' </summary>
    Private Sub NumberOfNodes()

        mCountActual = 0
        CountNodes(Me.TVMain.Nodes(0))
        Me.Text = "Your Directory Tree Structure " & mCountActual.ToString & " Items Found"

    End Sub
    Private Sub CountNodes(ByVal n As TreeNode)
        Dim c As TreeNode
        mCountActual = mCountActual + 1
        For Each c In n.Nodes
            CountNodes(c)
        Next
    End Sub

    ''' <summary>
    ''' Writes one row per tree node, in tree order. ExportNode first records each node's FullPath
    ''' and whether it is a folder. The loop then rebuilds a disk path from mNowPath and reads size,
    ''' time and type from the disk, and SumFolderSizes fills in the folder totals before the rows
    ''' are written.
    ''' </summary>
    Private Sub ExportToCSV()

        ' mNowPath stays empty until a tree is built, which covers the placeholder tree.
        If mNowPath.Length = 0 Then
            MsgNotify("There is nothing to export")
            Exit Sub
        End If
        Dim sFile As String = FilePick()
        If sFile.Length = 0 Then Exit Sub
        MsgWait()
        MyExp.Rows.Clear()
        MyExp.AcceptChanges()
        MyIndex = 0
        ' Fills FileTypes, which the loop below searches by extension.
        FileTypesReadRegistry()
        ExportNode(Me.TVMain.Nodes(0))
        Dim vDR As DataRow
        Dim mI As Integer
        Dim mD As String
        ' update file sizes
        For Each vDR In MyExp.Rows
            ' Every row starts at 0: folders get their totals from SumFolderSizes, and a file
            ' whose details can't be read keeps 0.
            vDR("Size") = 0
            ' Part 0 is the root node's own text, which may carry the timestamp, so both branches
            ' skip it and build on mNowPath instead.
            Dim mRoot() As String = Split(vDR("Path").ToString, gSep)
            If vDR("Folder") Then
                ' this is a folder
                mD = mNowPath.TrimEnd("\")
                ' A folder path is mNowPath plus every later part; parts root, Sub and Deep under
                ' C:\Data give C:\Data\Sub\Deep. For the root row UBound is 0, the loop does not
                ' run, and Path is mNowPath without a trailing backslash.
                For mI = 1 To UBound(mRoot)
                    mD = mD & "\" & mRoot(mI).TrimEnd("\")
                Next
                vDR("Path") = mD
                vDR("FileName") = ""
                vDR("Type") = "File folder"
                Dim mFileF As New System.IO.FileInfo(mD)
                vDR("LastWriteTime") = FormatTime(mFileF.LastWriteTime)
            Else
                mD = mNowPath.TrimEnd("\")
                ' For a file the last part is the name, so the folder path stops one part earlier:
                ' root, Sub and a.txt give Path C:\Data\Sub and FileName a.txt.
                For mI = 1 To UBound(mRoot) - 1
                    mD = mD & "\" & mRoot(mI).TrimEnd("\")
                Next
                vDR("Path") = mD
                vDR("FileName") = mRoot(UBound(mRoot))

                Try
                    Dim mFile As New System.IO.FileInfo(vDR("Path").ToString & "\" & vDR("FileName").ToString)
                    Dim mDRT As DataRow
                    vDR("Size") = mFile.Length
                    vDR("LastWriteTime") = FormatTime(mFile.LastWriteTime)

                    ' Rows.Find needs a primary key on FileTypes. The key looked up is the
                    ' lower-case extension without the dot, so ".TXT" gives "txt". With no match
                    ' the type is "File".
                    mDRT = FileTypes.Rows.Find(mFile.Extension.Trim.ToLower.TrimStart("."))
                    If IsNothing(mDRT) Then
                        vDR("Type") = "File"
                    Else
                        vDR("Type") = mDRT("FileType")
                    End If

                Catch Ex As Exception

                End Try

            End If
        Next
        ' Folder totals are summed only after this loop, because SumFileSizes matches file rows on
        ' the folder paths written above.
        MyExp.AcceptChanges()
        '---------------------------------------------------------
        SumFolderSizes()

        Try
            Dim sw As IO.StreamWriter
            sw = New IO.StreamWriter(sFile)
            ' The Modified column holds LastWriteTime, and Size is the only field written without
            ' quotes.
            sw.WriteLine("""Index"",""Path"",""FileName"",""Size"",""Type"",""Modified""")
            'write out data rows here
            For Each vDR In MyExp.Rows
                sw.WriteLine("""" & vDR("Index").ToString & """,""" & _
                vDR("Path").ToString & """,""" & vDR("FileName").ToString & """," & vDR("Size").ToString & _
                                            ",""" & vDR("Type").ToString & """,""" & vDR("LastWriteTime").ToString & """")
            Next
            sw.Close()
            ' Both tables are emptied once the file is written; MyExp is also cleared at the start
            ' of every export.
            MyExp.Rows.Clear()
            ' Cleared after writing. FileTypesReadRegistry runs again at the start of every export.
            FileTypes.Rows.Clear()

            MyDS.AcceptChanges()
            MsgReady()
            MsgNotify("Exported to " & sFile)

        Catch Ex As Exception
            MsgError(Ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Depth first, so Index numbers follow the tree from top to bottom and a folder always comes
    ''' before its contents. Any node without the file icon is marked as a folder, the root
    ''' included.
    ''' </summary>
    Private Sub ExportNode(ByVal n As TreeNode)

        Dim vDT As DataRow
        Dim c As TreeNode

        vDT = MyExp.NewRow

        MyIndex += 1
        vDT("Index") = MyIndex
        vDT("Path") = n.FullPath
        If n.ImageIndex = gIconFile Then
            vDT("Folder") = False
        Else
            vDT("Folder") = True  ' folder
        End If


        MyExp.Rows.Add(vDT)

        For Each c In n.Nodes
            ExportNode(c)
        Next

    End Sub
    ''' <summary>
    ''' Sets each folder row's Size to the total of the file rows at or below its path, changing the
    ''' rows through the filtered view. An exception ends the loop and leaves the remaining folders
    ''' at 0.
    ''' </summary>
    Private Sub SumFolderSizes()

        Dim mV As DataView
        Dim i As Integer
        Try
            mV = New DataView(MyExp)
            mV.Sort = "Index"
            mV.RowFilter = "Folder = True"
            For i = 0 To mV.Count - 1
                mV.Item(i)("Size") = SumFileSizes(mV.Item(i)("Path").ToString)
            Next
        Catch Ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Adds the sizes of all file rows whose Path is sPath or a subfolder of it, so a folder total
    ''' includes its subfolders but not a sibling whose name starts the same. It relies on file rows
    ''' already holding their containing folder in Path.
    ''' </summary>
    Private Function SumFileSizes(ByVal sPath As String) As Long

        Dim mV As DataView
        Dim i As Integer
        Dim mSize As Long
        Dim mPattern As String = ""
        Dim mChar As Char

        ' Builds a Like pattern from sPath: [, ], * and % are each wrapped in brackets so they
        ' match literally, and a quote is doubled for the filter string. Example: C:\a[1] becomes
        ' C:\a[[]1[]], which matches only paths inside C:\a[1].
        For Each mChar In sPath
            Select Case mChar
                Case "["c, "]"c, "*"c, "%"c
                    mPattern = mPattern & "[" & mChar & "]"
                Case "'"c
                    mPattern = mPattern & "''"
                Case Else
                    mPattern = mPattern & mChar
            End Select
        Next

        mV = New DataView(MyExp)
        mV.Sort = "Index"
        ' The equality test only needs its quotes doubled; the trailing \* limits Like to paths
        ' inside the folder, so C:\Data matches C:\Data\Sub but not C:\Data2.
        mV.RowFilter = "Folder = False AND (Path = '" & sPath.Replace("'", "''") & "' OR Path Like '" & mPattern & "\*')"
        mSize = 0
        For i = 0 To mV.Count - 1
            mSize += mV.Item(i)("Size")
        Next

        Return mSize

    End Function
    ''' <summary>
    ''' Returns the chosen CSV path trimmed, or an empty string on cancel, because LTrim and RTrim
    ''' turn Nothing into an empty string.
    ''' </summary>
    Private Function FilePick() As String

        Dim mShared As String
        Dim mFile As String
        ' Create a new instance of the SaveFileDialog control and set its
        ' properties.
        Dim mfSave As New SaveFileDialog()
        ' Without the files option the tree has no file rows, so every folder total comes out as
        ' 0; the title warns about this.
        If Me.CheckFiles.Checked Then
            mfSave.Title = "Export - Folder sizes will be calculated"
        Else
            mfSave.Title = "Export - Folder sizes will not be calculated"
        End If
        mfSave.DefaultExt = "csv" 'Default extension is csv
        mfSave.FileName = "" ' start blank
        mfSave.InitialDirectory = Environment.CurrentDirectory
        ' Set the Filter property to only show files with this extension (name filter)
        mfSave.Filter = "Data files (*.csv)|*.csv" ' File Filter
        mfSave.FilterIndex = 2 ' Default Filter File Type
        mfSave.RestoreDirectory = True ' do not change original startup directory

        'Open the dialog and check for the OK. 
        If mfSave.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' shared file'
            mShared = mfSave.FileName
        End If
        ' Add any code here that needs to be executed once the user
        ' selects a file or cancels out of the dialog.
        mFile = LTrim(RTrim(mShared))

        mfSave.Dispose()
        mfSave = Nothing
        'Return the file for use.
        Return mFile

    End Function

End Class
