' Builds a tree view of a chosen folder's subfolders, and optionally its files, and lets the user
' export it to CSV, print or preview it across pages, or save it as an image. Each toolbar handler
' sets the bIsLoading guard and calls MaxLimit to copy the item limit, level limit and file option
' into fields. Loading then runs NewDirectoryTree, which uses DirTree, mDirTree and mFileTree, all
' of which draw on one shared mCount budget. Export copies the tree into MyExp, rebuilds disk
' paths from each node's FullPath, labels files from a FileTypes table read from the registry, and
' sums folder sizes. sNowFolder holds the current root, and refresh, export and the context menu
' all work from it.
Option Compare Text
Option Explicit On
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data


Public Class frmYourMain
    Private mParentNode As TreeNode
    Private mPrintListing As Boolean
    Private mFileIsNotSaved As Boolean
    ''' <summary>
    ''' Its PrintPage events are handled by mTreeviewPrintDoc_PrintPage, which prints one slice of
    ''' the tree bitmap per page.
    ''' </summary>
    Private WithEvents mTreeviewPrintDoc As New PrintDocument
    ''' <summary>
    ''' Pixel row in mTreeviewPrintBMP where the next page's slice begins. It is reset to 0 on the
    ''' first page of each job and advanced by each page's slice height.
    ''' </summary>
    Private mTreeviewPrintStartY As Integer
    ''' <summary>
    ''' The whole tree drawn once per print job by gPrintTreeview.DrawTree. Every page copies from
    ''' it, and it is disposed after the last page.
    ''' </summary>
    Private mTreeviewPrintBMP As Bitmap

    ''' <summary>
    ''' mCount counts items visited during a load and is compared with mMaxFileNumber. mCountActual
    ''' counts the nodes actually in the tree, for the window title.
    ''' </summary>
    Private mCount, mCountActual As Integer
    ''' <summary>
    ''' Cap on visited items, set from TextBoxLimit by MaxLimit. Input that is not positive or can't
    ''' be parsed falls back to 1000.
    ''' </summary>
    Private mMaxFileNumber As Integer = 1000
    ''' <summary>
    ''' Folder depth from TextBoxLevels. 0 means no limit, because DirTree turns it into -1 in
    ''' mMaxFolderLevelExtract.
    ''' </summary>
    Private mMaxFolderLevel As Integer = 0
    ''' <summary>
    ''' Equals mMaxFolderLevel minus 1 during a load. A negative value tells NestingLevelContinue
    ''' that depth is unlimited.
    ''' </summary>
    Private mMaxFolderLevelExtract As Integer = -1
    ''' <summary>
    ''' True while NewDirectoryTree sets ComboPaths, so ComboPaths_SelectedIndexChanged does not
    ''' start a second load.
    ''' </summary>
    Private bComboLoad As Boolean = False
    ''' <summary>
    ''' Root path of the tree on screen. It stays empty until the first load, and export, the
    ''' checkbox and the context menu do nothing while it is empty.
    ''' </summary>
    Private sNowFolder As String = ""

    ''' <summary>
    ''' Guard set around each toolbar action so a second click during a long load, export or print
    ''' is ignored.
    ''' </summary>
    Private bIsLoading As Boolean = False
    ''' <summary>
    ''' Whether mFileTree adds file nodes. MaxLimit copies it from CheckFiles.
    ''' </summary>
    Private bOptFileShow As Boolean = False
    Private iPrintPageNumber As Integer
    Private bPrintFirstTime As Boolean
    ''' <summary>
    ''' File system path of the node under the context menu, set when the menu opens.
    ''' </summary>
    Private sSelectedPath As String = ""

    ''' <summary>
    ''' Image indexes also mark what a node is. File nodes carry iIconFile and folders carry one of
    ''' the other two, and ExportNode and the context menu rely on this.
    ''' </summary>
    Private Const iIconFolderOpen As Integer = 0
    Private Const iIconFolderClosed As Integer = 1
    Private Const iIconFile As Integer = 2
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub 'New

    ''' <summary>
    ''' Replaces the tree with two instruction nodes, one nested under the other, shown before any
    ''' folder is loaded.
    ''' </summary>
    Private Sub FileNew()
        'This code creates a New Document. 

        Dim nodX As TreeNode
        Dim node As TreeNode

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        node = New TreeNode("?")
        node.ImageIndex = iIconFolderOpen
        node.Text = "Please click on a disk button to create folder tree"
        node.SelectedImageIndex = node.ImageIndex
        nodX = New TreeNode("?")
        nodX.ImageIndex = iIconFolderClosed
        nodX.SelectedImageIndex = nodX.ImageIndex
        nodX.Text = "Please note that after changing options you need to refresh the folder tree"

        ' The tree is hidden during the rebuild and shown again once it is filled and selected.
        TVMain.Visible = False

        TVMain.BeginUpdate()
        TVMain.Nodes.Clear()
        TVMain.Nodes.Add(node)
        node.Nodes.Add(nodX)
        TVMain.ExpandAll()
        TVMain.EndUpdate()
        TVMain.SelectedNode = TVMain.Nodes(0)
        TVMain.Visible = True
        TextBoxLimit.Visible = True
        TextBoxLevels.Visible = True
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    Private Sub frmYourMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Runs first. Unless the user answers Yes, SoftAgree ends the program before any other
            ' setup.
            SoftAgree()
            ' Must run only once per form, because adding a column name a second time to the same
            ' DataTable throws.
            CreateExportTables()
            TextBoxLimit.Text = mMaxFileNumber.ToString

            gIcons = Icons

            ' FullPath joins node texts with gSep. The export splits on it, and the
            ' context menu replaces it with backslashes.
            TVMain.PathSeparator = gSep

            FileNew()
            ' bOptFileShow starts False. If this changes the checkbox, CheckedChanged returns at
            ' once because sNowFolder is still empty.
            CheckFiles.Checked = bOptFileShow
            TextBoxLimit.Text = "1000"
            TextBoxLevels.Text = "10"
            System.Windows.Forms.Cursor.Current = Cursors.Default

        Catch ex As Exception
            MsgBox("error: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Defines the columns of MyExp, which holds one row per exported tree node, and of FileTypes,
    ''' which maps an extension to a display label. Both tables are added to MyDS.
    ''' </summary>
    Private Sub CreateExportTables()

        Dim mCol As DataColumn

        mCol = New DataColumn("Index", GetType(Integer))
        mCol.AllowDBNull = False
        MyExp.Columns.Add(mCol)

        mCol = New DataColumn("Path", GetType(String))
        mCol.AllowDBNull = False
        MyExp.Columns.Add(mCol)

        mCol = New DataColumn("FileName", GetType(String))
        mCol.AllowDBNull = True
        MyExp.Columns.Add(mCol)

        mCol = New DataColumn("Size", GetType(Int64))
        mCol.AllowDBNull = True
        MyExp.Columns.Add(mCol)

        mCol = New DataColumn("Type", GetType(String))
        mCol.AllowDBNull = True
        MyExp.Columns.Add(mCol)

        mCol = New DataColumn("LastWriteTime", GetType(String))
        mCol.AllowDBNull = True
        MyExp.Columns.Add(mCol)

        mCol = New DataColumn("Folder", GetType(Boolean))
        mCol.AllowDBNull = True
        MyExp.Columns.Add(mCol)
        MyDS.Tables.Add(MyExp)

        ' Making Extension the primary key is what lets ExportToCSV look up a label with
        ' FileTypes.Rows.Find.
        Dim mPrimarycol(0) As DataColumn
        mCol = New DataColumn("Extension", GetType(String))
        mCol.AllowDBNull = False
        mPrimarycol(0) = mCol
        FileTypes.Columns.Add(mCol)

        FileTypes.PrimaryKey = mPrimarycol

        mCol = New DataColumn("FileType", GetType(String))
        mCol.AllowDBNull = False
        FileTypes.Columns.Add(mCol)
        MyDS.Tables.Add(FileTypes)
    End Sub

    ''' <summary>
    ''' Prints one page per call. It crops the next band of the tree bitmap, draws the heading and
    ''' page number, places the band one line below, and asks for more pages until the band passes
    ''' the bitmap's end.
    ''' </summary>
    Private Sub mTreeviewPrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles mTreeviewPrintDoc.PrintPage
        Dim printFont As System.Drawing.Font

        Dim croppage, viewpage As Rectangle
        Dim pageBitmap As Bitmap

        Dim newheight As Single
        Dim printHeight As Integer
        Dim sHeading As String
        Dim y2, x2 As Single
        Dim yd As Single

        Try

            printFont = New System.Drawing.Font("Microsoft Sans Serif", 8)
            ' One line step is the icon height plus 2 pixels. Page heights below are rounded to
            ' whole steps so a row is not cut across pages.
            yd = gIcons.ImageSize.Height + 2
            y2 = mTreeviewPrintDoc.DefaultPageSettings.Margins.Top
            x2 = mTreeviewPrintDoc.DefaultPageSettings.Margins.Left
            ' Finds the bottom of the usable area. In landscape this is the paper width minus the
            ' left margin; otherwise it is the paper height minus the bottom margin.
            If mTreeviewPrintDoc.DefaultPageSettings.Landscape Then
                printHeight = mTreeviewPrintDoc.DefaultPageSettings.PaperSize.Width - mTreeviewPrintDoc.DefaultPageSettings.Margins.Left

            Else
                printHeight = mTreeviewPrintDoc.DefaultPageSettings.PaperSize.Height - mTreeviewPrintDoc.DefaultPageSettings.Margins.Bottom
            End If

            ' bPrintFirstTime is True at the start of every job, set by PrintToPrinter,
            ' PrintDirect and the last page below. Only then is the counter reset and the tree
            ' bitmap fetched; later pages reuse the same bitmap and advance mTreeviewPrintStartY
            ' through it.
            If bPrintFirstTime Then
                iPrintPageNumber = 0
                mTreeviewPrintStartY = 0
                mTreeviewPrintBMP = gPrintTreeview.DrawTree(TVMain)
            End If

            ' Usable height minus the top margin and three line steps, rounded down to whole
            ' steps. For example, with a 1100 height, 100 margins and 16-pixel icons (step 18),
            ' 1000 - 100 - 54 = 846, and 846 \ 18 = 47 lines of 18, which is 846.
            newheight = (CInt(printHeight - y2 - 3 * yd) \ CInt(yd)) * CInt(yd)
            pageBitmap = New Bitmap(mTreeviewPrintBMP.Width, CInt(newheight))
            Dim g As Graphics = Graphics.FromImage(pageBitmap)
            g.Clear(Color.White)
            ' When at least a full page of bitmap remains, a page-sized band is copied. Otherwise
            ' the whole bitmap height is used, which moves mTreeviewPrintStartY past the end so
            ' the check below ends the job.
            If Not pageBitmap.Height > (mTreeviewPrintBMP.Height - mTreeviewPrintStartY) Then
                printHeight = pageBitmap.Height
            Else
                printHeight = mTreeviewPrintBMP.Height
            End If

            croppage = New Rectangle(0, mTreeviewPrintStartY, mTreeviewPrintBMP.Width, printHeight)
            viewpage = New Rectangle(0, 0, mTreeviewPrintBMP.Width, printHeight)
            g.DrawImage(mTreeviewPrintBMP, viewpage, croppage, GraphicsUnit.Pixel)
            mTreeviewPrintStartY = mTreeviewPrintStartY + printHeight

            ' The heading goes at the top margin and the tree band one line step below it.
            y2 = mTreeviewPrintDoc.DefaultPageSettings.Margins.Top
            iPrintPageNumber += 1
            sHeading = PrintHeading() & " Page " & iPrintPageNumber.ToString

            e.Graphics.DrawString(sHeading, printFont, System.Drawing.Brushes.Black, x2, y2)
            y2 += yd

            e.Graphics.DrawImage(pageBitmap, x2, y2)
            g.Dispose()
            pageBitmap.Dispose()
            printFont.Dispose()
            ' Last page. bPrintFirstTime is set again so a later print, such as one from the
            ' preview window, fetches a new bitmap instead of using the disposed one.
            If mTreeviewPrintStartY >= mTreeviewPrintBMP.Height Then
                e.HasMorePages = False
                mTreeviewPrintBMP.Dispose()
                bPrintFirstTime = True
                Exit Sub
            End If


            e.HasMorePages = True
            ' Keeps the bitmap and offset for the next PrintPage call of this job.
            bPrintFirstTime = False

        Catch ex As Exception

            MsgBox("error: " & ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Loads the tree for sPath, asking the user for a folder when sPath is empty. A cancelled
    ''' dialog or a folder that doesn't exist leaves the current tree unchanged.
    ''' </summary>
    Private Sub NewDirectoryTree(Optional ByVal sPath As String = "")
        Dim bOK As Boolean

        If sPath = "" Then
            'Load folder and sub folder
            Dim folderDlg As New FolderBrowserDialog
            folderDlg.Description = "Creating full disk tree may take some time" & Chr(13) & Chr(10) & "Please select root folder of a directory tree"

            folderDlg.ShowDialog()
            sPath = folderDlg.SelectedPath
            folderDlg.Dispose()
            folderDlg = Nothing
        End If
        If sPath = "" Then Exit Sub

        bOK = False
        Try
            bOK = Directory.Exists(sPath)

        Catch ex As Exception
            ' Error if directory none existent
        End Try
        If Not bOK Then
            MsgBox(sPath & " can't be accessed")
            Exit Sub
        End If

        ' The folder is added to the combo list only once, and bComboLoad keeps the text change
        ' from firing a reload.
        sNowFolder = sPath
        bComboLoad = True
        If ComboPaths.Items.IndexOf(sNowFolder) < 0 Then
            ComboPaths.Items.Add(sNowFolder)
        End If
        ComboPaths.Text = sNowFolder
        bComboLoad = False
        Cursor.Current = Cursors.WaitCursor

        TVMain.Visible = False

        TVMain.BeginUpdate()
        TVMain.Nodes.Clear()
        ' A root that can't be listed keeps its node alone, and the tree still comes back below.
        Try
            DirTree(sPath)
        Catch ex As Exception
            MsgBox(sPath & " can't be accessed")
        End Try

        ' DirTree adds the root node before listing anything, so Nodes(0) exists here. If listing
        ' failed, the root has no children and mDirAdjustIcons never ran, so the closed icon is
        ' set here.
        If IsNothing(TVMain.Nodes(0).FirstNode) Then
            TVMain.Nodes(0).ImageIndex = iIconFolderClosed
            TVMain.Nodes(0).SelectedImageIndex = iIconFolderClosed
        End If
        TVMain.ExpandAll()
        TVMain.EndUpdate()
        TVMain.Nodes(0).ExpandAll()
        TVMain.SelectedNode = TVMain.Nodes(0)

        TVMain.SelectedNode = TVMain.Nodes(0)
        TVMain.Visible = True
        ' Updates the title bar with the node count.
        NumberOfNodes()
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Adds the root node and lists its subfolders through mDirTree, then its own files. Because of
    ''' this order, folders use up the item budget before the root's files do.
    ''' </summary>
    Private Sub DirTree(ByVal dir As String)

        'Load folder and sub folder

        Dim d As String
        Cursor.Current = Cursors.WaitCursor

        ' The root node counts as the first item.
        mCount = 1
        ' With the default of 10 levels this is 9. With 0 levels it is -1, which means no depth
        ' limit.
        mMaxFolderLevelExtract = mMaxFolderLevel - 1
        Dim parentNode As TreeNode = TVMain.Nodes.Add(dir)
        TVMain.Nodes(0).ImageIndex = iIconFolderOpen
        For Each d In Directory.GetDirectories(dir)
            mDirTree(d, parentNode)
        Next d
        mFileTree(dir, parentNode)

        ' Closed icons for empty folders are set in one pass after the whole tree is built.
        mDirAdjustIcons(TVMain.Nodes(0))

        ' mCount only reaches the limit when items were dropped, so this message appears only for
        ' a truncated tree.
        If mCount >= mMaxFileNumber Then
            MsgBox("Number of items exceeds the system limit of " & mMaxFileNumber & " only the first " & mMaxFileNumber & " items will be displayed. Please refine your path selection for more details.")
        End If

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub mDirTree(ByVal dir As String, ByVal parentNode As TreeNode)

        ' Every visited item is counted before the check, so mCount reaches the limit when items
        ' were dropped. DirTree reports the overflow from that. With the default 1000, counting
        ' starts at 1 for the root and stops adding at 1000.
        mCount = mCount + 1
        If mCount >= mMaxFileNumber Then Exit Sub
        ' Make directory in the parent node and set its flag as a directory.
        Dim d As String
        ' A folder that can't be listed keeps its node with no children, because the empty Catch
        ' ignores the error.
        Try

            ' The node shows only the last path segment. The full disk path is rebuilt later from
            ' FullPath.
            Dim thisNode As TreeNode = New TreeNode(Path.GetFileName(dir))
            parentNode.Nodes.Add(thisNode)

            thisNode.ImageIndex = iIconFolderOpen

            ' Depth check. A node directly under the root is level 1, and its children are listed
            ' only while its level is at most mMaxFolderLevelExtract. With 2 levels (extract 1),
            ' level-1 folders list their contents and level-2 folders show as empty.
            If NestingLevelContinue(thisNode) Then
                ' Recursive call to process subfolders.
                For Each d In Directory.GetDirectories(dir)
                    thisNode.ImageIndex = iIconFolderOpen
                    mDirTree(d, thisNode)
                Next d

                ' No recursive call for files.
                mFileTree(dir, thisNode)
            End If

        Catch
        End Try
    End Sub 'mDirTree

    ''' <summary>
    ''' Returns True when nodes below N may be listed. The level counts N's ancestors, not counting
    ''' the root, so a child of the root is level 1 and a grandchild is level 2.
    ''' </summary>
    Private Function NestingLevelContinue(ByVal N As TreeNode) As Boolean
        If mMaxFolderLevelExtract < 0 Then Return True

        Dim iLevel As Integer = 1
        Dim TNx As TreeNode = N.Parent
        Do While Not IsNothing(TNx)
            TNx = TNx.Parent
            If Not IsNothing(TNx) Then iLevel = iLevel + 1
        Loop
        Return iLevel <= mMaxFolderLevelExtract
    End Function

    ''' <summary>
    ''' Walks every node recursively: folders without children get the closed icon, each node's
    ''' selected icon is made to match, and the text is trimmed.
    ''' </summary>
    Private Sub mDirAdjustIcons(ByVal n As TreeNode)
        ' Empty folders get the closed folder icon
        If n.ImageIndex = iIconFolderOpen AndAlso IsNothing(n.FirstNode) Then
            n.ImageIndex = iIconFolderClosed
        End If
        n.SelectedImageIndex = n.ImageIndex
        n.Text = RTrim(LTrim(n.Text))

        For Each thisNode As TreeNode In n.Nodes
            mDirAdjustIcons(thisNode)
        Next
    End Sub

    ''' <summary>
    ''' Adds one node per file in dir under parentNode, each counted against the same mCount budget
    ''' as folders. When files are hidden, no file nodes exist, so exported folder sizes all come
    ''' out as 0.
    ''' </summary>
    Private Sub mFileTree(ByVal dir As String, ByVal parentNode As TreeNode)
        If Not bOptFileShow Then Exit Sub
        ' Add each file in directory to the parent node.
        Dim thisNode As TreeNode

        Dim d As String
        For Each d In Directory.GetFiles(dir)
            mCount = mCount + 1
            ' Once the limit is reached, the rest of this folder's files are dropped. Later calls
            ' stop at their own first count.
            If mCount >= mMaxFileNumber Then Exit Sub

            thisNode = New TreeNode(Path.GetFileName(d))
            thisNode.ImageIndex = iIconFile
            thisNode.SelectedImageIndex = iIconFile
            parentNode.Nodes.Add(thisNode)
        Next d
    End Sub 'mFileTree

    ''' <summary>
    ''' Copies the checkbox and both text boxes into fields and writes the cleaned numbers back to
    ''' the boxes. Val reads a leading number, so "250abc" gives 250 and "abc" gives 0, which falls
    ''' back to 1000.
    ''' </summary>
    Private Sub MaxLimit()
        Dim X As Double

        bOptFileShow = CheckFiles.Checked

        Try
            X = Val(TextBoxLimit.Text)

            ' A value too large for Integer makes CInt throw, and the Catch restores 1000.
            mMaxFileNumber = CInt(X)
            If mMaxFileNumber <= 0 Then mMaxFileNumber = 1000
            TextBoxLimit.Text = mMaxFileNumber.ToString
        Catch ex As Exception
            mMaxFileNumber = 1000
            TextBoxLimit.Text = mMaxFileNumber.ToString
        End Try

        Try
            X = Val(TextBoxLevels.Text)

            mMaxFolderLevel = CInt(X)

            ' Negative levels become 0, which means no depth limit.
            If mMaxFolderLevel <= 0 Then mMaxFolderLevel = 0
            TextBoxLevels.Text = mMaxFolderLevel.ToString

        Catch ex As Exception
            mMaxFolderLevel = 0
            TextBoxLevels.Text = mMaxFolderLevel.ToString
        End Try

    End Sub

    Private Sub TextBoxLimit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxLimit.LostFocus
        MaxLimit()
    End Sub

    Private Sub NumberOfNodes()
        mCountActual = 0
        CountNodes(TVMain.Nodes(0))
        Me.Text = "Your Directory Tree Structure " & mCountActual.ToString & " Items Found"

    End Sub

    ''' <summary>
    ''' Counts n and every node below it into mCountActual, the root included.
    ''' </summary>
    Private Sub CountNodes(ByVal n As TreeNode)
        mCountActual = mCountActual + 1
        For Each thisNode As TreeNode In n.Nodes
            CountNodes(thisNode)
        Next
    End Sub


    ' Export to CSV file
    Private Sub ExportToCSV()
        ' Nothing has been loaded until a folder was chosen.
        If sNowFolder.Length = 0 Then
            MsgBox("There is nothing to export")
            Exit Sub
        End If

        Dim sFileName As String
        Dim I As Integer

        Dim oOutFile As StreamWriter
        Dim drRow As DataRow
        Dim sPath, sPathsplit() As String
        Dim fin As FileInfo
        Dim sEXT As String

        sFileName = FilePick()
        If sFileName.Length = 0 Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        ' Clears rows left from an earlier export. Index then runs from 1 in the tree's
        ' depth-first order.
        MyExp.Rows.Clear()
        MyExp.AcceptChanges()
        MyIndex = 0


        ' File type labels are read again from the registry on each export.
        FileTypesReadRegistry()
        ExportNode(TVMain.Nodes(0))
        For Each drRow In MyExp.Rows

            drRow.Item("Size") = 0
            ' Part 0 of the split is the root node's text, so it is replaced by sNowFolder without
            ' a trailing backslash. For example, parts "D:\Work", "Docs", "a.txt" for a file give
            ' Path "D:\Work\Docs" and FileName "a.txt".
            sPathsplit = Split(drRow.Item("Path").ToString, gSep)
            If CBool(drRow.Item("Folder")) Then

                sPath = sNowFolder.TrimEnd("\"c)
                ' Folders use every part after the root. The root's own row has no further parts,
                ' so its Path is just sNowFolder trimmed.
                For I = 1 To UBound(sPathsplit)
                    sPath = sPath & "\" & sPathsplit(I).TrimEnd("\"c)
                Next
                drRow.Item("Path") = sPath
                drRow.Item("FileName") = ""
                drRow.Item("Type") = "File folder"
                fin = New FileInfo(sPath)
                drRow.Item("LastWriteTime") = FormatTime(fin.LastWriteTime)

            Else
                ' Files use the middle parts as the folder and the last part as the name. A file
                ' directly under the root gets the root as its Path.
                sPath = sNowFolder.TrimEnd("\"c)
                For I = 1 To UBound(sPathsplit) - 1
                    sPath = sPath & "\" & sPathsplit(I).TrimEnd("\"c)
                Next
                drRow.Item("Path") = sPath
                drRow.Item("FileName") = sPathsplit(UBound(sPathsplit))

                ' A file that vanished or can't be read keeps Size 0 and leaves Type and
                ' LastWriteTime empty.
                Try
                    fin = New FileInfo(drRow.Item("Path").ToString & "\" & drRow.Item("FileName").ToString)
                    drRow.Item("Size") = fin.Length
                    drRow.Item("LastWriteTime") = FormatTime(fin.LastWriteTime)


                    ' Matches the keys FileTypesReadRegistry stores: lower case with no leading
                    ' dot, so ".TXT" gives "txt".
                    sEXT = fin.Extension.Trim.ToLower.TrimStart("."c)
                    Dim drP As DataRow = FileTypes.Rows.Find(sEXT)
                    If IsNothing(drP) Then
                        drRow.Item("Type") = "File"
                    Else
                        drRow.Item("Type") = drP.Item("FileType")
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
        MyExp.AcceptChanges()

        ' Runs after every file row has a size, because folder totals are built from those sizes.
        SumFolderSizes()
        Try
            oOutFile = New System.IO.StreamWriter(sFileName)
            ' The LastWriteTime column is written under the header "Modified". Size is the only
            ' field written without quotes.
            oOutFile.WriteLine("""Index"",""Path"",""FileName"",""Size"",""Type"",""Modified""")


            For Each drRow In MyExp.Rows
                oOutFile.WriteLine("""" & drRow.Item("Index").ToString & """" & "," & """" & drRow.Item("Path").ToString & """" & "," & """" & drRow.Item("FileName").ToString & """" & "," & drRow.Item("Size").ToString & "," & """" & drRow.Item("Type").ToString & """" & "," & """" & drRow.Item("LastWriteTime").ToString & """")
            Next

            oOutFile.Close()

            ' Both tables are emptied once the file is written. Each export rebuilds them from the
            ' tree and the registry.
            MyExp.Rows.Clear()
            FileTypes.Rows.Clear()
            MyDS.AcceptChanges()
            Cursor.Current = Cursors.Default

            MsgBox("Exported to " & sFileName)
        Catch ex As Exception
            MsgBox("error:" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a row for n and then its children, so a folder's row always comes before its contents.
    ''' The Folder flag comes only from whether the node has the file icon.
    ''' </summary>
    Private Sub ExportNode(ByVal n As TreeNode)
        Dim drRow As DataRow

        drRow = MyExp.NewRow
        MyIndex += 1
        drRow.Item("Index") = MyIndex
        drRow.Item("Path") = n.FullPath
        If n.ImageIndex = iIconFile Then
            drRow.Item("Folder") = False
        Else
            drRow.Item("Folder") = True
        End If
        MyExp.Rows.Add(drRow)

        For Each thisNode As TreeNode In n.Nodes
            ExportNode(thisNode)
        Next

    End Sub
    ''' <summary>
    ''' Gives each folder row the total size of all file rows at or under its path. Writing Size
    ''' does not change Folder or Index, so the filtered, sorted view keeps the same rows in order
    ''' while it is updated. Any error stops the pass quietly.
    ''' </summary>
    Private Sub SumFolderSizes()

        ' Declare variables.
        Dim dvExport As DataView
        Dim I As Integer
        Dim sPath As String

        Try
            dvExport = New DataView(MyExp)
            dvExport.Sort = "Index"
            dvExport.RowFilter = "Folder = True"

            For I = 0 To dvExport.Count - 1
                sPath = dvExport.Item(I)("Path").ToString
                dvExport.Item(I)("Size") = SumFileSizes(sPath)
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Sums Size over file rows whose Path equals sPath or begins with sPath and a backslash. For
    ''' example, "C:\A" counts files in "C:\A" and "C:\A\B" but not "C:\AB". No matching rows gives
    ''' 0.
    ''' </summary>
    Private Function SumFileSizes(ByVal sPath As String) As Int64

        ' Declare variables.
        Dim dvExport As DataView
        Dim I As Integer

        Dim Isum As Int64

        ' Quote the path for the filter; LIKE also needs its wildcards escaped
        Dim sEquals As String = sPath.Replace("'", "''")
        Dim sLike As String = ""
        ' Brackets make LIKE treat these characters literally. For example, "C:\Data[1]" becomes
        ' "C:\Data[[]1[]]".
        For Each ch As Char In sEquals
            If ch = "["c Or ch = "]"c Or ch = "*"c Or ch = "%"c Then
                sLike = sLike & "[" & ch & "]"
            Else
                sLike = sLike & ch
            End If
        Next

        dvExport = New DataView(MyExp)
        dvExport.Sort = "Index"
        dvExport.RowFilter = "Folder = False AND (Path = '" & sEquals & "' OR Path Like '" & sLike & "\*')"

        For I = 0 To dvExport.Count - 1
            Isum = Isum + CLng(dvExport.Item(I)("Size"))
        Next


        SumFileSizes = Isum
    End Function


    ''' <summary>
    ''' Asks for the CSV file name and returns "" when the dialog is cancelled. The title tells the
    ''' user whether file nodes exist to build folder sizes from.
    ''' </summary>
    Private Function FilePick() As String
        FilePick = ""

        Dim mySaveDialog As SaveFileDialog
        Dim myFile As String = ""
        mySaveDialog = New SaveFileDialog
        If CheckFiles.Checked Then
            mySaveDialog.Title = "Export - Folder sizes will be calculated"

        Else
            mySaveDialog.Title = "Export - Folder sizes will not be calculated"
        End If

        mySaveDialog.DefaultExt = "csv"

        mySaveDialog.FileName = ""
        mySaveDialog.InitialDirectory = Environment.CurrentDirectory 'Initial location of dialog.
        mySaveDialog.Filter = "Data files (*.csv)|*.csv"
        mySaveDialog.FilterIndex = 2
        mySaveDialog.RestoreDirectory = True
        If mySaveDialog.ShowDialog = DialogResult.OK Then
            myFile = mySaveDialog.FileName
        End If
        myFile = Trim(myFile)
        mySaveDialog.Dispose()
        mySaveDialog = Nothing
        FilePick = myFile
    End Function

    'Toolbar
    Private Sub bExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bExport.Click
        If bIsLoading Then Exit Sub
        bIsLoading = True
        ' MaxLimit updates the settings, but the export uses the tree as it was last loaded.
        MaxLimit()
        ExportToCSV()
        bIsLoading = False
    End Sub

    Private Sub bRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRefresh.Click
        MyRefresh()
    End Sub
    ''' <summary>
    ''' Reloads the tree at sNowFolder with the current settings. When sNowFolder is empty,
    ''' NewDirectoryTree opens the folder dialog instead.
    ''' </summary>
    Private Sub MyRefresh()
        If bIsLoading Then Exit Sub
        bIsLoading = True
        MaxLimit()
        NewDirectoryTree(sNowFolder)
        bIsLoading = False
    End Sub

    'send user to a web page
    Private Sub bHome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bHome.Click
        ' Launch failures are ignored.
        Try
            Process.Start("http://www.melmetor.example/FreewareYourDir.htm")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPrint.Click
        If bIsLoading Then Exit Sub
        bIsLoading = True
        MaxLimit()

        ' PrintPage takes the line step from gIcons.
        gIcons = Icons
        Cursor.Current = Cursors.WaitCursor
        ' PrintDirect shows page setup and then prints without a preview. bIsLoading is cleared
        ' only after it returns.
        PrintDirect(mTreeviewPrintDoc)
        bIsLoading = False
    End Sub

    Private Sub bPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPic.Click
        If bIsLoading Then Exit Sub
        bIsLoading = True
        MaxLimit()
        ' Saves a freshly drawn tree bitmap in the format given by the file's extension.
        ' bIsLoading is cleared on every path out of this handler.
        Dim sFilename, sExt As String

        sFilename = FileImageFile()
        If sFilename.Length = 0 Then
            bIsLoading = False
            Exit Sub
        End If
        Try


            sExt = Path.GetExtension(sFilename)

            sExt = sExt.TrimStart("."c).TrimEnd("."c)

            Cursor.Current = Cursors.WaitCursor

            ' Option Compare Text makes these cases ignore letter case, so a name ending in ".bmp"
            ' matches "Bmp". Any other extension is refused.
            Select Case sExt
                Case "Bmp"

                    gPrintTreeview.DrawTree(TVMain).Save(sFilename, System.Drawing.Imaging.ImageFormat.Bmp)
                Case "Gif"

                    gPrintTreeview.DrawTree(TVMain).Save(sFilename, System.Drawing.Imaging.ImageFormat.Gif)

                Case "Jpeg"

                    gPrintTreeview.DrawTree(TVMain).Save(sFilename, System.Drawing.Imaging.ImageFormat.Jpeg)

                Case "Tiff"

                    gPrintTreeview.DrawTree(TVMain).Save(sFilename, System.Drawing.Imaging.ImageFormat.Tiff)

                Case "Wmf"

                    gPrintTreeview.DrawTree(TVMain).Save(sFilename, System.Drawing.Imaging.ImageFormat.Wmf)

                Case Else

                    Cursor.Current = Cursors.Default
                    MsgBox("error:" & sFilename & " invalid image format")
                    bIsLoading = False
                    Exit Sub
            End Select

            Cursor.Current = Cursors.Default
            MsgBox(sFilename & " created")

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox("error:Creating " & sFilename & " " & ex.Message)
        End Try
        bIsLoading = False
    End Sub

    Private Sub bDisk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDisk.Click
        If bIsLoading Then Exit Sub
        bIsLoading = True
        MaxLimit()
        ' With no argument, NewDirectoryTree asks for a root folder.
        NewDirectoryTree()
        bIsLoading = False
    End Sub

    Private Sub bPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPreview.Click
        If bIsLoading Then Exit Sub
        bIsLoading = True
        MaxLimit()

        gIcons = Icons
        Cursor.Current = Cursors.WaitCursor
        ' PrintToPrinter shows page setup and then a print preview.
        PrintToPrinter(mTreeviewPrintDoc)
        bIsLoading = False
    End Sub

    ''' <summary>
    ''' Asks for an image file name and returns "" on cancel or error. AddExtension appends the
    ''' default extension when the user types none.
    ''' </summary>
    Private Function FileImageFile() As String
        Try
            Dim myFile As String = ""
            Dim mySaveDialog As SaveFileDialog

            mySaveDialog = New SaveFileDialog
            mySaveDialog.Title = "Please specify image file name"

            mySaveDialog.InitialDirectory = Environment.CurrentDirectory
            mySaveDialog.Filter = "Bmp (*.Bmp)|*.Bmp|Gif (*.Gif)|*.Gif|Jpeg (*.Jpeg)|*.Jpeg|Tiff (*.Tiff)|*.Tiff|Wmf (*.Wmf)|*.Wmf"

            mySaveDialog.DefaultExt = "Bmp"

            mySaveDialog.AddExtension = True
            mySaveDialog.ValidateNames = True

            mySaveDialog.FilterIndex = 6


            mySaveDialog.RestoreDirectory = True

            If mySaveDialog.ShowDialog = DialogResult.OK Then
                myFile = mySaveDialog.FileName
            End If

            mySaveDialog.Dispose()
            mySaveDialog = Nothing

            myFile = Trim(myFile)

            FileImageFile = Trim(myFile)

        Catch ex As Exception
            FileImageFile = ""
        End Try
    End Function

    ''' <summary>
    ''' Shows the disclaimer with a Yes/No choice. Any answer other than Yes closes the program.
    ''' </summary>
    Private Sub SoftAgree()
        Dim Sa As String
        Sa = MyName & " is provided by ZenveTro Pty Ltd ‘as is’ and any express or implied warranties, including,"
        Sa = Sa & " but not limited to, the implied warranties of merchantability, fitness for a particular purpose,"
        Sa = Sa & " or non-infringement, are disclaimed. In no event shall ZenveTro Pty Ltd be liable for any direct,"
        Sa = Sa & " indirect, incidental, special, exemplary, or consequential damages (including, but not limited to,"
        Sa = Sa & " procurement of substitute goods or services; loss of use, data, or profits; or business interruption)"
        Sa = Sa & " however caused and on any theory of liability, whether in contract, strict liability, or"
        Sa = Sa & " tort (including negligence or otherwise) arising in any way out of the use of " & MyName
        Sa = Sa & " even if advised of the possibility of such damage."
        Sa = Sa & vbCrLf & vbCrLf & "I agree"

        If MessageBox.Show(Sa, _
       "Software License Agreement", _
       MessageBoxButtons.YesNo, _
       MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
            ' End stops the program at once. Application.Exit alone would return here and let the
            ' Load handler go on.
            Application.Exit()
            End
        End If
    End Sub


    ''' <summary>
    ''' Fills FileTypes with one row per extension key under HKEY_CLASSES_ROOT that has a default
    ''' value and no NoOpen-style flag. The label is taken from PerceivedType, or else from Content
    ''' Type, and is capitalised.
    ''' </summary>
    Private Sub FileTypesReadRegistry()
        Dim bFileOpen As Boolean
        Dim sSub, sPrime, sContent, sPerceived, sTemp As String


        Dim drRow As DataRow
        Dim iOffset As Integer
        Dim rkRoot As Microsoft.Win32.RegistryKey

        Try
            rkRoot = Microsoft.Win32.Registry.ClassesRoot
            ' Subkey names are the root name, a backslash, then the key. The root's length plus 2
            ' is the 1-based position of the key's first character. For "HKEY_CLASSES_ROOT" (17
            ' characters), that is position 19.
            iOffset = rkRoot.Name.Length + 2
            FileTypes.Rows.Clear()
            FileTypes.AcceptChanges()

            Dim sSubname As String
            Dim rkSub As Microsoft.Win32.RegistryKey
            For Each sSubname In rkRoot.GetSubKeyNames()

                ' A key that can't be opened or read is passed over, and each key is closed.
                Try
                    rkSub = rkRoot.OpenSubKey(sSubname)

                    If Mid(rkSub.Name, iOffset, 1) = "." Then
                        sSub = Mid(rkSub.Name, iOffset + 1)
                        bFileOpen = True
                        sPrime = ""
                        sPerceived = ""
                        sContent = ""
                        Dim sNamex As String
                        For Each sNamex In rkSub.GetValueNames()

                            Select Case sNamex.ToLower
                                Case ""
                                    sPrime = RegistryToken(rkSub.GetValue(sNamex).ToString)
                                Case "noopen", "backuphiddenFiles", "cachevalue"
                                    bFileOpen = False
                                Case "perceivedtype"
                                    sPerceived = RegistryToken(rkSub.GetValue(sNamex).ToString)
                                Case "content type"
                                    sContent = RegistryToken(rkSub.GetValue(sNamex).ToString)
                            End Select

                        Next



                        sSub = sSub.Trim.ToLower
                        ' A key is stored only if it is not flagged and has both a default value
                        ' and a non-empty extension.
                        If bFileOpen And sPrime.Length > 0 And sSub.Length > 0 Then

                            sTemp = ""
                            If sPerceived.Length > 0 Then
                                sTemp = sPerceived
                            Else
                                sTemp = sContent
                            End If

                            drRow = FileTypes.NewRow

                            drRow.Item("Extension") = sSub
                            ' For example, a content type of "image/png" gives the token "image"
                            ' and the label "Image". With neither value present, the label is
                            ' "File".
                            Select Case sTemp.Length
                                Case 0
                                    drRow.Item("FileType") = "File"
                                Case 1
                                    drRow.Item("FileType") = sTemp.ToUpper
                                Case Else
                                    drRow.Item("FileType") = Mid(sTemp, 1, 1).ToUpper & Mid(sTemp, 2).ToLower
                            End Select

                            FileTypes.Rows.Add(drRow)

                        End If
                    End If
                Catch
                Finally
                    If Not IsNothing(rkSub) Then rkSub.Close()
                End Try
            Next
            FileTypes.AcceptChanges()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the part of s before the first dot and then before the first slash, in lower case.
    ''' "text/plain" gives "text" and "Word.Document.8" gives "word".
    ''' </summary>
    Private Function RegistryToken(ByVal s As String) As String

        s = s.Trim
        If s.Length = 0 Then Return ""

        Return Split(Split(s, ".")(0).Trim, "/")(0).Trim.ToLower

    End Function

    Private Function PrintHeading() As String


        ' The heading is the program name and the current date and time in the short general
        ' format "g".
        PrintHeading = MyName & " " & Format(Now, "g")

    End Function
    ''' <summary>
    ''' Shows page setup with all margins preset to 100, which is one inch because page margins are
    ''' in hundredths of an inch. It then opens a maximised print preview, which drives PrintPage.
    ''' Cancelling page setup ends without printing.
    ''' </summary>
    Private Sub PrintToPrinter(ByVal xDoc As PrintDocument)

        Dim page As Windows.Forms.PageSetupDialog

        Try
            System.Windows.Forms.Cursor.Current = Cursors.Default

            iPrintPageNumber = 0
            bPrintFirstTime = True
            page = New PageSetupDialog

            With page
                .AllowPrinter = True
                .Document = xDoc
                .PrinterSettings = xDoc.PrinterSettings
                .PageSettings = xDoc.DefaultPageSettings

                ' Page settings are edited through the document's own DefaultPageSettings object,
                ' so the preset margins apply before the dialog opens.
                .PageSettings.Margins.Left = 100
                .PageSettings.Margins.Top = .PageSettings.Margins.Left
                .PageSettings.Margins.Bottom = .PageSettings.Margins.Left
                .PageSettings.Margins.Right = .PageSettings.Margins.Left

            End With

            If page.ShowDialog <> DialogResult.OK Then
                Exit Sub

            End If

            xDoc.DefaultPageSettings = page.PageSettings

            xDoc.PrinterSettings = page.PrinterSettings

            ' Reset again after the dialog, so the first PrintPage call draws a new bitmap and
            ' starts at page 1.
            iPrintPageNumber = 0
            bPrintFirstTime = True

            Dim dd As System.Windows.Forms.PrintPreviewDialog = New System.Windows.Forms.PrintPreviewDialog

            dd.Document = xDoc
            dd.UseAntiAlias = True
            dd.AutoScale = True

            dd.ShowInTaskbar = False

            dd.WindowState = Windows.Forms.FormWindowState.Maximized
            ' Mono's preview leaves its own controller on the document, so a later Print would only preview.
            Dim printController As PrintController = xDoc.PrintController
            dd.ShowDialog()
            xDoc.PrintController = printController

            xDoc.Dispose()
            xDoc = Nothing
            page.Dispose()
            page = Nothing
            dd.Dispose()
            dd = Nothing
        Catch ex As Exception
            MsgBox("An error occurred while trying to load the document for Printing. " & _
                   "Make sure you currently have access to a printer. A printer must be " & _
                   "connected and accessible for Print Preview to work error - " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same page setup as PrintToPrinter, but it then prints straight away. Print raises PrintPage
    ''' until HasMorePages is False.
    ''' </summary>
    Private Sub PrintDirect(ByVal xDoc As PrintDocument)

        Dim page As Windows.Forms.PageSetupDialog

        Try
            System.Windows.Forms.Cursor.Current = Cursors.Default

            iPrintPageNumber = 0
            bPrintFirstTime = True
            page = New PageSetupDialog

            With page

                .AllowPrinter = True
                .Document = xDoc
                .PrinterSettings = xDoc.PrinterSettings
                .PageSettings = xDoc.DefaultPageSettings

                .PageSettings.Margins.Left = 100
                .PageSettings.Margins.Top = .PageSettings.Margins.Left
                .PageSettings.Margins.Bottom = .PageSettings.Margins.Left
                .PageSettings.Margins.Right = .PageSettings.Margins.Left

            End With

            If page.ShowDialog <> DialogResult.OK Then
                Exit Sub

            End If

            xDoc.DefaultPageSettings = page.PageSettings

            xDoc.PrinterSettings = page.PrinterSettings

            iPrintPageNumber = 0
            bPrintFirstTime = True

            xDoc.Print()

        Catch ex As Exception
            MsgBox("An error occurred while trying to load the document for Printing. " & _
                   "Make sure you currently have access to a printer. A printer must be " & _
                   "connected and accessible for Print Preview to work error - " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Year-first with a 24-hour clock, so the text sorts in date order. The "/" is replaced by the
    ''' current culture's date separator.
    ''' </summary>
    Private Function FormatTime(ByVal d As DateTime) As String
        FormatTime = Format(d, "yyyy/MM/dd HH:mm:ss")
    End Function

    ''' <summary>
    ''' Picking an earlier root from the list reloads the tree there, unless NewDirectoryTree itself
    ''' is setting the list.
    ''' </summary>
    Private Sub ComboPaths_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboPaths.SelectedIndexChanged
        If bComboLoad Then Exit Sub

        sNowFolder = ComboPaths.Text
        bRefresh_Click(sender, e)

    End Sub


    Private Sub ContextMenuTVMain_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuTVMain.Opening
        ' While a load runs or before any folder is loaded, both submenus are disabled.
        If bIsLoading Or sNowFolder = "" Then
            ContextMenuTVMainFolder.Enabled = False
            ContextMenuTVMainFile.Enabled = False
        Else
            Try

                Dim TNx As TreeNode = TVMain.SelectedNode

                ' Only one submenu is enabled: the file one for file nodes and the folder one for
                ' anything else.
                ContextMenuTVMainFile.Enabled = (TNx.ImageIndex = iIconFile)
                ContextMenuTVMainFolder.Enabled = Not ContextMenuTVMainFile.Enabled
                ' Turns the node path into a file system path. A root text ending in a backslash
                ' (such as a drive root) drops it before the separator, so a network path keeps its
                ' leading double backslash.
                sSelectedPath = TNx.FullPath.Replace("\" & gSep, gSep).Replace(gSep, "\")

            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Re-roots the tree at the selected folder, asking first when it differs from the current
    ''' root. Option Compare Text makes this comparison ignore case.
    ''' </summary>
    Private Sub ContextMenuTVMainFolderZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuTVMainFolderZoom.Click
        If sSelectedPath <> sNowFolder Then
            If MsgBox("Change root folder from" & vbNewLine & vbNewLine & sNowFolder & vbNewLine & vbNewLine & "To" & vbNewLine & _
                      vbNewLine & sSelectedPath, MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

        End If
        sNowFolder = sSelectedPath
        MyRefresh()

    End Sub

    Private Sub ContextMenuTVMainFolderOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuTVMainFolderOpen.Click
        Try

            ' The path is quoted so that spaces in it reach explorer as a single argument.
            Process.Start("explorer.exe", """" & sSelectedPath & """")
        Catch ex As Exception
            MsgBox("Fail to launch explorer error: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Re-roots the tree at the folder that holds the selected file.
    ''' </summary>
    Private Sub ContextMenuTVMainFileZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuTVMainFileZoom.Click

        Try

            Dim TNx As TreeNode = TVMain.SelectedNode.Parent

            sSelectedPath = TNx.FullPath.Replace("\" & gSep, gSep).Replace(gSep, "\")
            If sSelectedPath <> sNowFolder Then
                If MsgBox("Change root folder from " & vbNewLine & sNowFolder & vbNewLine & "To" & vbNewLine & _
                          sSelectedPath, MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

            End If
            sNowFolder = sSelectedPath
            MyRefresh()

        Catch ex As Exception

        End Try

    End Sub
    Private Sub ContextMenuTVMainFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuTVMainFileOpen.Click
        Try
            Dim TNx As TreeNode = TVMain.SelectedNode.Parent

            ' sSelectedPath now holds the parent folder rather than the file.
            sSelectedPath = TNx.FullPath.Replace("\" & gSep, gSep).Replace(gSep, "\")

            Process.Start("explorer.exe", """" & sSelectedPath & """")
        Catch ex As Exception
            MsgBox("Fail to launch explorer error: " & ex.Message)
        End Try
    End Sub

    Private Sub ContextMenuTVMainFileOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuTVMainFileOpenFile.Click
        Try


            ' Starting a document path opens it with the program associated with its type.
            Process.Start(sSelectedPath)
        Catch ex As Exception
            MsgBox("Fail to start " & sSelectedPath & " error: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Reloads the tree so that file nodes appear or disappear to match the checkbox, but only once
    ''' a folder has been loaded.
    ''' </summary>
    Private Sub CheckFiles_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckFiles.CheckedChanged
        If bIsLoading Then Exit Sub
        If sNowFolder = "" Then Exit Sub
        bRefresh_Click(sender, e)
    End Sub
End Class
