Imports System.IO
Imports Microsoft.Win32

''' <summary>Export to CSV in both windows, with a file type the test writes in the registry.</summary>
Public Class ExportTests
    ''' <summary>
    ''' Each export writes here, and Export deletes it first, so the rows AssertRows reads always
    ''' come from the current run.
    ''' </summary>
    Private Shared ReadOnly Csv As String = Path.Combine(Workspace, "export.csv")

    ''' <summary>Makes a folder whose "a" has a sibling "ab", builds its tree and exports it.</summary>
    Private Shared Function Export(buildAndExport As Action(Of String, Action(Of Form)())) As String
        ' MakeFolder fills each file with one "x" per character of its entry, so one.txt holds 9
        ' bytes, two.ydt 10 and top.yzq 7. The folder "ab" sits beside "a", whose name is its
        ' prefix.
        Dim root As String = MakeFolder("csv", "a/one.txt", "ab/two.ydt", "top.yzq")
        File.Delete(Csv)
        ' Registering ".yzq" with PerceivedType VIDEO is what makes top.yzq's row say Video, while
        ' the unregistered ".ydt" says File.
        Dim key As RegistryKey = Registry.ClassesRoot.CreateSubKey(".yzq")
        Try
            key.SetValue("", "yzqfile")
            key.SetValue("PerceivedType", "VIDEO")
            ' The steps answer, in order, the folder dialog, the save dialog and the message box
            ' that reports the export.
            buildAndExport(root, {PickFolder(root), SaveAs(Csv), Press("OK")})
        Finally
            ' The key is closed and deleted even when the body fails, so no later test sees the
            ' file type.
            key.Close()
            Registry.ClassesRoot.DeleteSubKeyTree(".yzq")
        End Try
        Return root
    End Function

    ''' <summary>Checks the CSV's rows, which follow the tree (folders in disk order) with Index from 1.</summary>
    Private Shared Sub AssertRows(root As String)
        Dim lines As String() = File.ReadAllLines(Csv)
        Assert.Equal("""Index"",""Path"",""FileName"",""Size"",""Type"",""Modified""", lines(0))
        Dim rows As New Dictionary(Of String, String)
        ' Each data row's Index must equal its line number, so Index starts at 1 and never skips.
        For i As Integer = 1 To lines.Length - 1
            ' With the quotes removed, splitting on commas gives Index, Path, FileName, Size, Type
            ' and Modified.
            Dim f As String() = lines(i).Replace("""", "").Split(","c)
            Assert.Equal(i.ToString(), f(0))
            ' Folder rows have an empty FileName, so their key ends in "|". Add throws on a
            ' repeated row, which fails the test.
            rows.Add(f(1) & "|" & f(2), f(3) & "|" & f(4) & "|" & f(5))
        Next
        Dim time As Func(Of String, String) = Function(p) FormatTime(If(File.Exists(p), File.GetLastWriteTime(p), Directory.GetLastWriteTime(p)))
        ' The dictionary comparison ignores order, so only this line requires the root folder to
        ' be the first row.
        Assert.Equal(root & "|", lines(1).Replace("""", "").Split(","c)(1) & "|")
        ' Folder sizes add up their files: "a" is 9, "ab" is 10 and the root is 9 + 10 + 7 = 26.
        ' The Path column joins with "\" while the disk is read with "/".
        Assert.Equal(New Dictionary(Of String, String) From {
            {root & "|", "26|File folder|" & time(root)},
            {root & "\a|", "9|File folder|" & time(root & "/a")},
            {root & "\a|one.txt", "9|Text|" & time(root & "/a/one.txt")},
            {root & "\ab|", "10|File folder|" & time(root & "/ab")},
            {root & "\ab|two.ydt", "10|File|" & time(root & "/ab/two.ydt")},
            {root & "|top.yzq", "7|Video|" & time(root & "/top.yzq")}}, rows)
    End Sub

    <Fact>
    Public Sub ExportWritesTheTreeWithSizesAndTypes()
        ' The second option field turns files on, so the tree holds the three files that the rows
        ' list.
        Dim root As String = Export(
            Sub(folder, steps) FrmMainTests.WithMain("0,1,1,1000,0,0,0,0,0,0,0",
                Sub(form, d)
                    FrmMainTests.Click(form, form.butDisk)
                    FrmMainTests.Click(form, form.butExport)
                    Assert.Equal("Exported to " & Csv, d.Messages.Single())
                End Sub, steps))
        AssertRows(root)
    End Sub

    <Fact>
    Public Sub ExportWithNoTreeSaysThereIsNothingToExport()
        FrmMainTests.WithMain("0,1,1,1000,0,0,0,0,0,0,0",
            Sub(form, d)
                FrmMainTests.Click(form, form.butExport)
                ' Only one step is given, so WithForm fails if a save dialog opens before this
                ' message.
                Assert.Equal("There is nothing to export", d.Messages.Single())
            End Sub, Press("OK"))
    End Sub

    <Fact>
    Public Sub SaveToCsvWritesTheTreeWithSizesAndTypes()
        Dim root As String = Export(
            Sub(folder, steps) FrmYourMainTests.WithYourMain(
                Sub(form, d)
                    ' Files are checked before the disk button, so the tree and the CSV both
                    ' include the files.
                    form.CheckFiles.Checked = True
                    form.bDisk.PerformClick()
                    form.bExport.PerformClick()
                    Assert.Equal("Exported to " & Csv, d.Messages.Single())
                End Sub, steps))
        AssertRows(root)
    End Sub

    <Fact>
    Public Sub SaveToCsvWithNoFolderSaysThereIsNothingToExport()
        FrmYourMainTests.WithYourMain(
            Sub(form, d)
                form.bExport.PerformClick()
                Assert.Equal("There is nothing to export", d.Messages.Single())
            End Sub, Press("OK"))
    End Sub
End Class
