Imports System.IO

''' <summary>frmYourMain's tree menu, opened on the selected node as a right click opens it.</summary>
Public Class TreeMenuTests

    Private Shared Sub OpenMenu(form As frmYourMain, Optional nodePath As String = Nothing)
        If nodePath IsNot Nothing Then
            form.TVMain.SelectedNode = form.TVMain.Nodes(0).Nodes.Cast(Of TreeNode)().
                SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of TreeNode)())).
                Single(Function(n) n.FullPath.EndsWith(gSep & nodePath.Replace("/", gSep)))
        End If
        form.ContextMenuTVMain.Show(form.TVMain, New Point(5, 5))
        form.ContextMenuTVMain.Close()
    End Sub

    <Fact>
    Public Sub MenuIsOffBeforeAFolderIsLoaded()
        FrmYourMainTests.WithYourMain(
            Sub(form, d)
                OpenMenu(form)
                Assert.False(form.ContextMenuTVMainFolder.Enabled)
                Assert.False(form.ContextMenuTVMainFile.Enabled)
            End Sub)
    End Sub

    ''' <summary>
    ''' Makes folder "zoom" with the entry under its folder "a", opens the menu on the node (the folder
    ''' "a", or the file, shown with the files), checks that only its submenu is on, then zooms twice:
    ''' answered No the root stays, answered Yes "a" becomes the root.
    ''' </summary>
    Private Shared Sub ZoomAsksThenMakesFolderATheRoot(entry As String, nodePath As String, zoom As Func(Of frmYourMain, ToolStripMenuItem))
        Dim root As String = MakeFolder("zoom", entry)
        Dim isFile As Boolean = nodePath <> "a"
        FrmYourMainTests.WithYourMain(
            Sub(form, d)
                form.CheckFiles.Checked = isFile
                form.bDisk.PerformClick()
                OpenMenu(form, nodePath)
                Assert.Equal(Not isFile, form.ContextMenuTVMainFolder.Enabled)
                Assert.Equal(isFile, form.ContextMenuTVMainFile.Enabled)
                zoom(form).PerformClick()
                Assert.Equal(root, form.TVMain.Nodes(0).Text)
                zoom(form).PerformClick()
                Assert.Equal(root & "\a", form.TVMain.Nodes(0).Text)
                Assert.Equal({entry.Substring(2).TrimEnd("/"c)}, FrmMainTests.Paths(form.TVMain))
            End Sub, PickFolder(root), Press("No"), Press("Yes"))
    End Sub

    <Fact>
    Public Sub FolderZoomAsksThenMakesTheFolderTheRoot()
        ZoomAsksThenMakesFolderATheRoot("a/b/", "a", Function(form) form.ContextMenuTVMainFolderZoom)
    End Sub

    <Fact>
    Public Sub FileZoomAsksThenMakesTheFilesFolderTheRoot()
        ZoomAsksThenMakesFolderATheRoot("a/one.txt", "a/one.txt", Function(form) form.ContextMenuTVMainFileZoom)
    End Sub

    <Fact>
    Public Sub OpenExplorerOpensTheSelectedFolder()
        Dim root As String = MakeFolder("explorer", "a/b/")
        Dim log As String = Path.Combine(Workspace, "explorer.log")
        File.Delete(log)
        Environment.SetEnvironmentVariable("YOURDIR_EXPLORER_LOG", log)
        FrmYourMainTests.WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                OpenMenu(form, "a/b")
                form.ContextMenuTVMainFolderOpen.PerformClick()
            End Sub, PickFolder(root))
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do Until File.Exists(log) OrElse waited.ElapsedMilliseconds > 10000
            Threading.Thread.Sleep(100)
        Loop
        Assert.Equal("exists " & root & "/a/b", File.ReadAllText(log).Trim())
    End Sub
End Class
