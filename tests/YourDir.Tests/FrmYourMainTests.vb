Imports System.IO

Public Class FrmYourMainTests

    ''' <summary>Shows frmYourMain as its program starts it, answering the dialogs with the steps.</summary>
    Friend Shared Sub WithYourMain(body As Action(Of frmYourMain, Dialogs), ParamArray steps() As Action(Of Form))
        OnUiThread(
            Sub()
                Using d As New Dialogs(steps)
                    Dim form As frmYourMain = Shown(New frmYourMain)
                    Try
                        body(form, d)
                        Assert.Empty(d.Unexpected)
                        Assert.Equal(0, d.Left)
                    Finally
                        Leave(form)
                    End Try
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Y1_StartShowsThePlaceholderTreeAndDefaults()
        WithYourMain(
            Sub(form, d)
                Assert.Equal("Please click on a disk button to create folder tree", form.TVMain.Nodes(0).Text)
                Assert.Equal("1000", form.TextBoxLimit.Text)
                Assert.Equal("10", form.TextBoxLevels.Text)
                Assert.False(form.CheckFiles.Checked)
            End Sub)
    End Sub

    <Fact>
    Public Sub Y2_NewFolderJoinsTheUsedFoldersOnceAndBuildsItsTree()
        Dim root As String = MakeFolder("y2", "a/one.txt", "b/")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                form.bDisk.PerformClick()
                Assert.Equal({root}, form.ComboPaths.Items.Cast(Of String)())
                Assert.Equal(root, form.TVMain.Nodes(0).Text)
                Assert.Equal({"a", "b"}, FrmMainTests.Paths(form.TVMain))
                Assert.Equal("Your Directory Tree Structure 3 Items Found", form.Text)
            End Sub, PickFolder(root), PickFolder(root))
    End Sub

    <Fact>
    Public Sub Y2_AFolderThatCannotBeAccessedLeavesTheTree()
        Dim gone As String = MakeFolder("y2gone")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                Assert.Equal(gone & " can't be accessed", d.Messages.Single())
                Assert.Empty(form.ComboPaths.Items)
                Assert.Equal("Please click on a disk button to create folder tree", form.TVMain.Nodes(0).Text)
            End Sub, PickFolder(gone, Sub() Directory.Delete(gone)), Press("OK"))
    End Sub

    <Fact>
    Public Sub Y3_RefreshRebuildsTheCurrentFolder()
        Dim root As String = MakeFolder("y3", "a/")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                Directory.CreateDirectory(Path.Combine(root, "new"))
                form.bRefresh.PerformClick()
                Assert.Equal({"a", "new"}, FrmMainTests.Paths(form.TVMain))
            End Sub, PickFolder(root))
    End Sub

    <Fact>
    Public Sub Y4_ChoosingAnotherUsedFolderRebuildsItsTree()
        Dim first As String = MakeFolder("y4first", "one/")
        Dim second As String = MakeFolder("y4second", "two/")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                form.bDisk.PerformClick()
                form.ComboPaths.SelectedItem = first
                Assert.Equal(first, form.TVMain.Nodes(0).Text)
                Assert.Equal({"one"}, FrmMainTests.Paths(form.TVMain))
            End Sub, PickFolder(first), PickFolder(second))
    End Sub

    <Fact>
    Public Sub Y5_ShowFilesRebuildsAtOnce()
        Dim root As String = MakeFolder("y5", "a/one.txt")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                form.CheckFiles.Checked = True
                Assert.Equal({"a", "a/one.txt"}, FrmMainTests.Paths(form.TVMain))
            End Sub, PickFolder(root))
    End Sub

    <Fact>
    Public Sub Y2_LimitCutsTheTreeAndSaysSo()
        Dim root As String = MakeFolder("ylimit", "f1.txt", "f2.txt", "f3.txt", "f4.txt", "f5.txt")
        WithYourMain(
            Sub(form, d)
                form.CheckFiles.Checked = True
                form.TextBoxLimit.Text = "4"
                form.bDisk.PerformClick()
                Assert.Equal(2, form.TVMain.Nodes(0).Nodes.Count)
                Assert.StartsWith("Number of items exceeds the system limit of 4", d.Messages.Single())
            End Sub, PickFolder(root), Press("OK"))
    End Sub

    <Fact>
    Public Sub Y12_LeavingTheLimitBoxResetsANonPositiveNumber()
        WithYourMain(
            Sub(form, d)
                form.TextBoxLimit.Text = "-5"
                Invoke(form.TextBoxLimit, "OnLostFocus", EventArgs.Empty)
                Assert.Equal("1000", form.TextBoxLimit.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub Y6_PrintPreviewShowsTheTreePageByPage()
        Dim root As String = MakeFolder("y6", Enumerable.Range(1, 120).Select(Function(i) "file" & i & ".txt").ToArray())
        Dim pages As New List(Of Integer)
        Dim last As Boolean = False
        WithYourMain(
            Sub(form, d)
                form.CheckFiles.Checked = True
                form.bDisk.PerformClick()
                AddHandler CType(Member(form, "mTreeviewPrintDoc"), Printing.PrintDocument).PrintPage,
                    Sub(sender, e)
                        pages.Add(CInt(Member(form, "iPrintPageNumber")))
                        last = Not e.HasMorePages
                    End Sub
                form.bPrieview.PerformClick()
                Assert.Equal({1, 2, 3}, pages)
            End Sub, PickFolder(root), Press("OK"), CloseWhen(Function() last))
    End Sub

    Private Shared Function SavePicture(name As String) As String
        Dim root As String = MakeFolder("y8", "a/one.txt", "b/")
        Dim file As String = Path.Combine(Workspace, name)
        Dim message As String = Nothing
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                form.bPic.PerformClick()
                message = d.Messages.Single()
                If IO.File.Exists(file) Then
                    Using picture As Image = Image.FromFile(file)
                        Assert.Equal(gPrintTreeview.QueLoadTree(form.TVMain).Size, picture.Size)
                    End Using
                End If
            End Sub, PickFolder(root), SaveAs(file), Press("OK"))
        Return message
    End Function

    <Fact>
    Public Sub Y8_CreateAPictureSavesTheTreePicture()
        Assert.Equal(Path.Combine(Workspace, "yourtree.bmp") & " created", SavePicture("yourtree.bmp"))
    End Sub

    <Fact>
    Public Sub Y8_AnotherExtensionIsAnInvalidImageFormat()
        Assert.Equal("error:" & Path.Combine(Workspace, "yourtree.jpg") & " invalid image format", SavePicture("yourtree.jpg"))
    End Sub
End Class
