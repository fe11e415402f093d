Imports System.IO

''' <summary>
''' frmYourMain is tested in process through WithYourMain, which answers its licence first. It is
''' also run as its own built program to test the licence's No.
''' </summary>
Public Class FrmYourMainTests

    ''' <summary>The second program, which `dotnet build src -c YourMain` builds, from the test's folder.</summary>
    Private Const YourMainProgram As String = "../../../../../src/bin/YourMain/net48/YourDir.exe"

    ''' <summary>
    ''' Shows frmYourMain as its program starts it, answering its licence agreement Yes and then
    ''' the dialogs with the steps; the body sees only the messages after the agreement.
    ''' </summary>
    Friend Shared Sub WithYourMain(body As Action(Of frmYourMain, Dialogs), ParamArray steps() As Action(Of Form))
        WithForm(Function() New frmYourMain,
            Sub(form, d)
                ' The licence arrives as a message box, answered by the Yes step placed ahead of
                ' the test's own steps.
                Assert.StartsWith(MyName & " is provided", d.Messages(0))
                ' Removing the licence text lets each body check its messages with Single and with
                ' fixed indexes.
                d.Messages.RemoveAt(0)
                body(form, d)
            End Sub, {Press("Yes")}.Concat(steps).ToArray())
    End Sub

    <Fact>
    Public Sub NoToTheLicenceEndsTheProgramWithNothingWritten()
        Dim folder As String = MakeFolder("y1")
        Dim window As String = Nothing
        Using program As Process = StartProgram(folder, "Software License Agreement", window, YourMainProgram)
            ' Tab then space presses No, which must end the program.
            Xdotool("windowfocus " & window & " key Tab space")
            Assert.True(Ended(program, window))
        End Using
        ' The folder stays empty, so No writes neither a data file nor anything else.
        Assert.Empty(Directory.GetFileSystemEntries(folder))
    End Sub

    <Fact>
    Public Sub StartShowsThePlaceholderTreeAndDefaults()
        WithYourMain(
            Sub(form, d)
                ' Before any folder is chosen, the tree holds one placeholder node, and the limit,
                ' levels and Files box show their defaults.
                Assert.Equal("Please click on a disk button to create folder tree", form.TVMain.Nodes(0).Text)
                Assert.Equal("1000", form.TextBoxLimit.Text)
                Assert.Equal("10", form.TextBoxLevels.Text)
                Assert.False(form.CheckFiles.Checked)
            End Sub)
    End Sub

    <Fact>
    Public Sub NewFolderJoinsTheUsedFoldersOnceAndBuildsItsTree()
        Dim root As String = MakeFolder("y2", "a/one.txt", "b/")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                ' The same folder chosen twice must appear only once among the used folders.
                form.bDisk.PerformClick()
                Assert.Equal({root}, form.ComboPaths.Items.Cast(Of String)())
                Assert.Equal(root, form.TVMain.Nodes(0).Text)
                Assert.Equal({"a", "b"}, FrmMainTests.Paths(form.TVMain))
                ' Files are off, so the 3 items are the root, "a" and "b"; one.txt is not in the
                ' tree.
                Assert.Equal("Your Directory Tree Structure 3 Items Found", form.Text)
            End Sub, PickFolder(root), PickFolder(root))
    End Sub

    ''' <summary>Sets this thread's file access user (65534 is nobody; 0 gives root its rights back).</summary>
    <Runtime.InteropServices.DllImport("libc")> Private Shared Function setfsuid(uid As Integer) As Integer
    End Function
    ''' <summary>
    ''' Mode 0 clears every permission bit, so listing the folder needs root's rights, which
    ''' setfsuid(65534) takes away.
    ''' </summary>
    <Runtime.InteropServices.DllImport("libc")> Private Shared Function chmod(path As String, mode As Integer) As Integer
    End Function

    <Fact>
    Public Sub AFolderThatCannotBeAccessedLeavesTheTree()
        ' The step deletes "gone" after the dialog selects it and before OK, so the dialog returns
        ' a folder that no longer exists.
        Dim gone As String = MakeFolder("y2gone")
        Dim locked As String = MakeFolder("y2locked", "a/")
        ' The folder is locked before the window opens. The dialog, still working with root's
        ' rights, can reach it.
        chmod(locked, 0)
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                Assert.Equal(gone & " can't be accessed", d.Messages.Single())
                ' The failed folder joins neither the used folders nor the tree, so the
                ' placeholder stays.
                Assert.Empty(form.ComboPaths.Items)
                Assert.Equal("Please click on a disk button to create folder tree", form.TVMain.Nodes(0).Text)
                ' A folder that a user without rights can't list: the root alone, and the toolbar still works.
                Try
                    ' The step drops this thread's rights just before OK, so the listing fails.
                    ' Finally gives them back even if the click throws, so later tests can delete
                    ' the folder.
                    form.bDisk.PerformClick()
                Finally
                    setfsuid(0)
                End Try
                ' The second message belongs to the locked folder; the first belonged to the gone
                ' folder.
                Assert.Equal(locked & " can't be accessed", d.Messages(1))
                Assert.True(form.TVMain.Visible)
                ' Unlike the gone folder, the locked one becomes the root, shown alone.
                Assert.Equal(locked, form.TVMain.Nodes(0).Text)
                ' With rights restored, Refresh lists the folder's contents.
                form.bRefresh.PerformClick()
                Assert.Equal({"a"}, FrmMainTests.Paths(form.TVMain))
            End Sub, PickFolder(gone, Sub() Directory.Delete(gone)), Press("OK"), PickFolder(locked, Sub() setfsuid(65534)), Press("OK"))
    End Sub

    <Fact>
    Public Sub RefreshRebuildsTheCurrentFolder()
        Dim root As String = MakeFolder("y3", "a/")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                ' The folder is added after the tree is built, so only the rebuild can show it.
                Directory.CreateDirectory(Path.Combine(root, "new"))
                form.bRefresh.PerformClick()
                Assert.Equal({"a", "new"}, FrmMainTests.Paths(form.TVMain))
            End Sub, PickFolder(root))
    End Sub

    <Fact>
    Public Sub ChoosingAnotherUsedFolderRebuildsItsTree()
        Dim first As String = MakeFolder("y4first", "one/")
        Dim second As String = MakeFolder("y4second", "two/")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                form.bDisk.PerformClick()
                ' Choosing a used folder from the list rebuilds its tree without a folder dialog,
                ' since only two folder steps are given.
                form.ComboPaths.SelectedItem = first
                Assert.Equal(first, form.TVMain.Nodes(0).Text)
                Assert.Equal({"one"}, FrmMainTests.Paths(form.TVMain))
            End Sub, PickFolder(first), PickFolder(second))
    End Sub

    <Fact>
    Public Sub ShowFilesRebuildsAtOnce()
        Dim root As String = MakeFolder("y5", "a/one.txt")
        WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                ' Checking Files rebuilds the tree at once, with no button press.
                form.CheckFiles.Checked = True
                Assert.Equal({"a", "a/one.txt"}, FrmMainTests.Paths(form.TVMain))
            End Sub, PickFolder(root))
    End Sub

    <Fact>
    Public Sub LimitCutsTheTreeAndSaysSo()
        Dim root As String = MakeFolder("ylimit", "f1.txt", "f2.txt", "f3.txt", "f4.txt", "f5.txt")
        WithYourMain(
            Sub(form, d)
                form.CheckFiles.Checked = True
                ' The new limit is read when the disk button is pressed, without the box losing
                ' focus.
                form.TextBoxLimit.Text = "4"
                form.bDisk.PerformClick()
                ' A limit of 4 with five files leaves 2 nodes under the root, as in frmMain.
                Assert.Equal(2, form.TVMain.Nodes(0).Nodes.Count)
                Assert.StartsWith("Number of items exceeds the system limit of 4", d.Messages.Single())
            End Sub, PickFolder(root), Press("OK"))
    End Sub

    <Fact>
    Public Sub LeavingTheLimitBoxResetsANonPositiveNumber()
        WithYourMain(
            Sub(form, d)
                form.TextBoxLimit.Text = "-5"
                ' The box is left the way focus moving away leaves it, and -5 goes back to the
                ' default 1000.
                Invoke(form.TextBoxLimit, "OnLostFocus", EventArgs.Empty)
                Assert.Equal("1000", form.TextBoxLimit.Text)
            End Sub)
    End Sub
End Class
