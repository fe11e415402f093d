Imports System.IO

''' <summary>
''' frmMain is tested in two ways. In process, WithMain writes the data file and shows the form on a
''' UI thread. As the built program, it runs under Mono and is driven through xdotool.
''' </summary>
Public Class FrmMainTests
    ''' <summary>
    ''' The window's caption, which is also the start of form.Text, followed by the item count.
    ''' </summary>
    Private Const Title As String = "Your Directory Tree Structure"

    Private Shared Sub DataFile(options As String)
        ' WithMain writes this file before it creates the form, so the form's start reads these
        ' options.
        File.WriteAllText(gDataFile, options & vbCrLf)
    End Sub

    Friend Shared Sub Click(form As frmMain, button As ToolBarButton)
        ' ToolBarButton has no PerformClick, so the toolbar's protected OnButtonClick is called by
        ' reflection to raise ButtonClick for this button.
        Invoke(form.ToolBar, "OnButtonClick", New ToolBarButtonClickEventArgs(button))
    End Sub

    ''' <summary>Every node's path below the root, sorted, since folders are listed in disk order.</summary>
    Friend Shared Function Paths(tree As TreeView) As String()
        Dim all As New List(Of String)
        Dim walk As Action(Of TreeNode) =
            Sub(n)
                For Each c As TreeNode In n.Nodes
                    ' Cutting the root's text and one separator, then turning each gSep into "/",
                    ' makes a node whose FullPath is the root, gSep, "a", gSep, "b" come out as
                    ' "a/b".
                    all.Add(c.FullPath.Substring(tree.Nodes(0).Text.Length + 1).Replace(gSep, "/"))
                    walk(c)
                Next
            End Sub
        ' The walk starts below the root node, so a root without children gives an empty array.
        walk(tree.Nodes(0))
        ' Ordinal order puts a folder before its contents: "a" < "a/b" < "a/b/two.txt" <
        ' "a/one.txt".
        all.Sort(StringComparer.Ordinal)
        Return all.ToArray()
    End Function

    ''' <summary>Shows frmMain with these options in its data file, answering the dialogs with the steps.</summary>
    Friend Shared Sub WithMain(options As String, body As Action(Of frmMain, Dialogs), ParamArray steps() As Action(Of Form))
        DataFile(options)
        WithForm(Function() New frmMain, body, steps)
    End Sub

    <Fact>
    Public Sub FirstStartShowsTheLicenceAndOnlyYesWritesTheDataFile()
        Dim folder As String = MakeFolder("f1")
        Dim window As String = Nothing
        Using program As Process = StartProgram(folder, "Software License Agreement", window)
            ' Tab moves off the default button and space presses the next one. The program must
            ' then end without writing YourDir.sys.
            Xdotool("windowfocus " & window & " key Tab space")
            Assert.True(Ended(program, window))
        End Using
        Assert.False(File.Exists(Path.Combine(folder, "YourDir.sys")))

        ' No data file was written, so the second start in the same folder shows the licence
        ' again.
        Using program As Process = StartProgram(folder, "Software License Agreement", window)
            ' The window list is taken before Return, so NewWindow can tell apart the main window
            ' that Yes opens.
            Dim before As String() = Windows(Title)
            Xdotool("windowfocus " & window & " key Return")
            window = NewWindow(Title, before)
            ' The file is read while the program still runs, so it holds what Yes wrote, not what
            ' closing saves.
            Assert.Equal("0,0,1,1000,0,0,0,0,0,0,0", File.ReadAllText(Path.Combine(folder, "YourDir.sys")).Trim())
            program.Kill()
            Assert.True(Ended(program, window))
        End Using
    End Sub

    <Fact>
    Public Sub LaterStartReadsTheOptionsFromTheDataFile()
        ' The second to fifth fields set the Files box, the time stamp box, the limit and the
        ' levels.
        WithMain("0,1,0,250,3,0,0,0,0,0,0",
            Sub(form, d)
                Assert.True(form.CheckFiles.Checked)
                Assert.False(form.CheckTimeStamp.Checked)
                Assert.Equal("250", form.TextBoxLimit.Text)
                Assert.Equal("3", form.TextBoxLevels.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub DiskButtonBuildsTheChosenFoldersTree()
        ' "c/" makes an empty folder. With the root included, the tree holds 7 items, the count
        ' that the caption shows.
        Dim root As String = MakeFolder("f2", "a/one.txt", "a/b/two.txt", "c/", "top.txt")
        WithMain("0,1,1,1000,0,0,0,0,0,0,0",
            Sub(form, d)
                Click(form, form.butDisk)
                ' The third option field is 1 here, so the root's text carries " as at " and a
                ' time. With that field 0, as in the cancel test, the text is the path alone.
                Assert.StartsWith(root & " as at ", form.TVMain.Nodes(0).Text)
                Assert.Equal({"a", "a/b", "a/b/two.txt", "a/one.txt", "c", "top.txt"}, Paths(form.TVMain))
                Assert.Equal(Title & " 7 Items Found", form.Text)
            End Sub, PickFolder(root))
    End Sub

    <Fact>
    Public Sub CancelledFolderDialogKeepsTheTree()
        Dim root As String = MakeFolder("f2cancel", "a/")
        WithMain("0,0,0,1000,0,0,0,0,0,0,0",
            Sub(form, d)
                Click(form, form.butDisk)
                ' The second click's folder dialog is cancelled, which must leave the first tree
                ' unchanged.
                Click(form, form.butDisk)
                Assert.Equal(root, form.TVMain.Nodes(0).Text)
                Assert.Equal({"a"}, Paths(form.TVMain))
            End Sub, PickFolder(root), Press("Cancel"))
    End Sub

    <Fact>
    Public Sub LevelsCutFoldersBelowTheDepth()
        Dim root As String = MakeFolder("levels", "a/b/c/deep.txt", "a/b/inb.txt", "a/ina.txt")
        ' Levels 2 keeps "a", "a/b" and "a/ina.txt", but nothing inside "a/b", which would be a
        ' third level.
        WithMain("0,1,0,1000,2,0,0,0,0,0,0",
            Sub(form, d)
                Click(form, form.butDisk)
                Assert.Equal({"a", "a/b", "a/ina.txt"}, Paths(form.TVMain))
            End Sub, PickFolder(root))
    End Sub

    <Fact>
    Public Sub LimitCutsTheTreeAndSaysSo()
        Dim root As String = MakeFolder("limit", "f1.txt", "f2.txt", "f3.txt", "f4.txt", "f5.txt")
        ' A limit of 4 with five files leaves 2 nodes under the root and one message box.
        WithMain("0,1,0,4,0,0,0,0,0,0,0",
            Sub(form, d)
                Click(form, form.butDisk)
                Assert.Equal(2, form.TVMain.Nodes(0).Nodes.Count)
                Assert.StartsWith("Number of items exceeds the system limit of 4", d.Messages.Single())
            End Sub, PickFolder(root), Press("OK"))
    End Sub

    <Fact>
    Public Sub RefreshRebuildsTheSameRootWithTheCurrentOptions()
        Dim root As String = MakeFolder("f3", "a/one.txt")
        WithMain("0,0,0,1000,0,0,0,0,0,0,0",
            Sub(form, d)
                ' With no tree yet, this first Refresh opens the folder dialog that the first step
                ' answers. Later refreshes reuse the same root without a dialog.
                Click(form, form.butRefresh)
                Assert.Equal({"a"}, Paths(form.TVMain))
                form.CheckFiles.Checked = True
                Click(form, form.butRefresh)
                Assert.Equal({"a", "a/one.txt"}, Paths(form.TVMain))
                ' A root that is gone shows the error, and the tree comes back with the root alone.
                Directory.Delete(root, True)
                Click(form, form.butRefresh)
                ' After the error the tree is shown again, with the root node and no children.
                Assert.True(form.TVMain.Visible)
                Assert.Empty(Paths(form.TVMain))
                Assert.Contains(root, d.Messages.Single())
            End Sub, PickFolder(root), Press("OK"))
    End Sub

    <Fact>
    Public Sub AboutShowsTheFolderAndDataFile()
        WithMain("0,0,0,1000,0,0,0,0,0,0,0",
            Sub(form, d)
                Click(form, form.butAbout)
                Dim about As String = d.Messages.Single()
                Assert.StartsWith("Name: YourDir" & vbCrLf & "Version: ", about)
                ' MakeWorkspace sets the working directory to the workspace, so "My folder" is
                ' that path.
                Assert.Contains(vbCrLf & "License: Unsupported Freeware" & vbCrLf & "My folder: " & Workspace & vbCrLf, about)
                Assert.EndsWith(vbCrLf & "My file: " & gDataFile, about)
            End Sub, Press("OK"))
    End Sub

    <Fact>
    Public Sub CloseSavesTheOptions()
        Dim folder As String = MakeFolder("f10")
        ' The data file starts with files off, so the saved second field shows that the click
        ' changed it.
        File.WriteAllText(Path.Combine(folder, "YourDir.sys"), "0,0,1,1000,0,0,0,0,0,0,0")
        Dim window As String = Nothing
        Using program As Process = StartProgram(folder, Title, window)
            ' The Files box, designed at (320, 0), stands at about (410, 0) once the form scales to its font.
            Xdotool("mousemove --window " & window & " 416 10 click 1")
            ' The close comes as the window manager's close request, so the program takes its own
            ' closing path and writes the options.
            CloseWindow(window)
            Assert.True(Ended(program, window))
        End Using
        Assert.Equal("0,1,1,1000,0,0,0,0,0,0,0", File.ReadAllText(Path.Combine(folder, "YourDir.sys")).Trim())
    End Sub

    Private Shared Function LimitAfterLeaving(form As frmMain, limit As String, Optional levels As String = "0") As String
        form.TextBoxLimit.Text = limit
        form.TextBoxLevels.Text = levels
        ' Only the limit box loses focus, yet both boxes are returned, because leaving it also
        ' normalises the levels box.
        Invoke(form.TextBoxLimit, "OnLostFocus", EventArgs.Empty)
        Return form.TextBoxLimit.Text & "/" & form.TextBoxLevels.Text
    End Function

    <Fact>
    Public Sub LeavingTheLimitBoxResetsANonNumber()
        WithMain("0,0,0,1000,0,0,0,0,0,0,0",
            Sub(form, d) Assert.Equal("1000/0", LimitAfterLeaving(form, "abc")))
    End Sub

    <Fact>
    Public Sub MaxLimitReadsLeadingNumbersAndFallsBack()
        WithMain("0,0,0,1000,0,0,0,0,0,0,0",
            Sub(form, d)
                ' Leading digits are kept: "250abc" gives 250 and "3x" gives 3.
                Assert.Equal("250/3", LimitAfterLeaving(form, "250abc", "3x"))
                ' A limit of 0 falls back to 1000, and negative levels fall back to 0.
                Assert.Equal("1000/0", LimitAfterLeaving(form, "0", "-2"))
                ' Eleven digits are too large for either box, so both fall back.
                Assert.Equal("1000/0", LimitAfterLeaving(form, "99999999999", "99999999999"))
            End Sub)
    End Sub

    <Fact>
    Public Sub DatFileReadRewritesAFileWithTheWrongNumberOfFields()
        DataFile("1,2,3")
        ' The options are captured before the read, so the assertion shows that the three-field
        ' file is replaced by the options already held, not by its own fields.
        Dim before As String = String.Join(",", gOptions)
        DatFileRead()
        Assert.Equal(before, File.ReadAllText(gDataFile).Trim())
    End Sub

    <Fact>
    Public Sub RegistryTokenKeepsTheFirstWordInLowerCase()
        ' RegistryToken is not public, so it is called by reflection on the ModMain type.
        Dim token As Func(Of String, Object) = Function(s) InvokeShared(GetType(frmMain).Assembly.GetType("YourDir.ModMain"), "RegistryToken", s)
        ' Surrounding spaces are dropped and only the first word is kept, in lower case: "word"
        ' from a dotted name, "text" from a MIME type. Blanks give an empty string.
        Assert.Equal("word", token(" Word.Document.8 "))
        Assert.Equal("text", token("text/plain"))
        Assert.Equal("", token("   "))
    End Sub
End Class

