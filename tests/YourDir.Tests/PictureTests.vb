Imports System.IO

''' <summary>Print preview, Print and Create image file in both windows.</summary>
Public Class PictureTests

    ''' <summary>The page numbers the program counts as it makes each page, and whether the last one came.</summary>
    Private Class PageLog
        ''' <summary>
        ''' Gets one entry per PrintPage event, in the order the pages are made.
        ''' </summary>
        Public ReadOnly Numbers As New List(Of Integer)
        ''' <summary>
        ''' Set once a page reports no more pages. CloseWhen waits on it before closing the preview.
        ''' </summary>
        Public Done As Boolean

        ''' <summary>Listens after the program's own PrintPage handler.</summary>
        Public Sub Watch(form As Form, pageNumber As Func(Of Integer))
            ' The print document is a private field, reached through Member.
            AddHandler CType(Member(form, "mTreeviewPrintDoc"), Printing.PrintDocument).PrintPage,
                Sub(sender, e)
                    ' The counter is read through the Func because frmMain keeps it in
                    ' gPrintPageNumber and frmYourMain keeps it in its field iPrintPageNumber.
                    Numbers.Add(pageNumber())
                    Done = Not e.HasMorePages
                End Sub
        End Sub
    End Class

    Private Shared Function LongTree() As String
        ' 120 files make a tree long enough that both windows print it on three pages.
        Return MakeFolder("long", Enumerable.Range(1, 120).Select(Function(i) "file" & i & ".txt").ToArray())
    End Function

    <Fact>
    Public Sub MainPrintPreviewShowsTheTreePageByPage()
        Dim root As String = LongTree()
        Dim log As New PageLog
        ' The second option field shows files, so all 120 files are in the tree.
        FrmMainTests.WithMain("0,1,0,1000,0,0,0,0,0,0,0",
            Sub(form, d)
                FrmMainTests.Click(form, form.butDisk)
                ' The log is attached after the tree is built, so it records only the preview's
                ' pages.
                log.Watch(form, Function() gPrintPageNumber)
                ' The steps answer a form with an OK button, then close the next form once the
                ' last page is made.
                FrmMainTests.Click(form, form.ButPrint)
            End Sub, PickFolder(root), Press("OK"), CloseWhen(Function() log.Done))
        ' The pages must be counted 1, 2, 3 in order, with no page made twice.
        Assert.Equal({1, 2, 3}, log.Numbers)
        ' PrintHeading must start with the name and the first five characters of the current time
        ' in the general date and time format.
        Assert.StartsWith("YourDir " & Format(Now, "g").Substring(0, 5), PrintHeading())
    End Sub

    <Fact>
    Public Sub YourMainPrintPreviewShowsTheTreePageByPage()
        Dim root As String = LongTree()
        Dim log As New PageLog
        FrmYourMainTests.WithYourMain(
            Sub(form, d)
                ' frmYourMain starts with files off, so the box is checked to put the 120 files in
                ' the tree.
                form.CheckFiles.Checked = True
                form.bDisk.PerformClick()
                log.Watch(form, Function() CInt(Member(form, "iPrintPageNumber")))
                form.bPreview.PerformClick()
            End Sub, PickFolder(root), Press("OK"), CloseWhen(Function() log.Done))
        Assert.Equal({1, 2, 3}, log.Numbers)
    End Sub

    ''' <summary>Where the queue that stubs/printer.sh makes writes each printed job.</summary>
    Private Const PrintedFile As String = "/tmp/YourDir-printed.ps"

    ''' <summary>Waits (30 s at most) for the printer to write a job after the time.</summary>
    Private Shared Function PrintedSince(time As Date) As Boolean
        ' Checks every 200 ms and gives up after 30 s.
        Dim waited As Stopwatch = Stopwatch.StartNew()
        ' Both checks are needed, because the file may be missing or may be left from an earlier
        ' job with an older write time.
        Do Until File.Exists(PrintedFile) AndAlso File.GetLastWriteTime(PrintedFile) > time
            If waited.ElapsedMilliseconds > 30000 Then Return False
            Threading.Thread.Sleep(200)
        Loop
        Return True
    End Function

    <Fact>
    Public Sub MainPrintAfterAPreviewReachesThePrinter()
        Dim log As New PageLog
        Dim printing As Date
        FrmMainTests.WithMain("0,1,0,1000,0,0,0,0,0,0,0",
            Sub(form, d)
                FrmMainTests.Click(form, form.butDisk)
                log.Watch(form, Function() gPrintPageNumber)
                FrmMainTests.Click(form, form.ButPrint)
                ' The time is taken before the print, so a job written after it can only come from
                ' this press.
                printing = Now
                FrmMainTests.Click(form, form.butDirectPrint)
            End Sub, PickFolder(MakeFolder("printed", "a.txt")), Press("OK"), CloseWhen(Function() log.Done), Press("OK"))
        Assert.True(PrintedSince(printing))
    End Sub

    <Fact>
    Public Sub YourMainPrintAfterAPreviewReachesThePrinter()
        Dim log As New PageLog
        Dim printing As Date
        FrmYourMainTests.WithYourMain(
            Sub(form, d)
                form.bDisk.PerformClick()
                log.Watch(form, Function() CInt(Member(form, "iPrintPageNumber")))
                form.bPreview.PerformClick()
                printing = Now
                form.bPrint.PerformClick()
            End Sub, PickFolder(MakeFolder("printed", "a.txt")), Press("OK"), CloseWhen(Function() log.Done), Press("OK"))
        Assert.True(PrintedSince(printing))
    End Sub

    ''' <summary>
    ''' Builds a tree in either window and saves its picture under the name; returns the message the
    ''' program shows, after checking that a saved file is a picture of the tree's size.
    ''' </summary>
    Private Shared Function SavePicture(yourMain As Boolean, name As String) As String
        ' The same small tree serves both windows: the root, two folders and, where files are
        ' shown, one file.
        Dim root As String = MakeFolder("pic", "a/one.txt", "b/")
        Dim file As String = Path.Combine(Workspace, name)
        Dim message As String = Nothing
        Dim check As Action(Of Form, Dialogs) =
            Sub(form, d)
                ' Each case must show exactly one message, whether the picture was created or
                ' refused.
                message = d.Messages.Single()
                ' A refused extension writes no file, so for it only the message is checked.
                If IO.File.Exists(file) Then
                    Using picture As Image = Image.FromFile(file)
                        ' The saved picture must be the size of a fresh drawing of the form's
                        ' first TreeView.
                        Assert.Equal(gPrintTreeview.DrawTree(Find(Of TreeView)(form)).Size, picture.Size)
                    End Using
                End If
            End Sub
        ' The same three steps serve both windows: the folder dialog, the save dialog, and OK on
        ' the message. WithYourMain adds frmYourMain's licence Yes in front.
        Dim steps As Action(Of Form)() = {PickFolder(root), SaveAs(file), Press("OK")}
        If yourMain Then
            FrmYourMainTests.WithYourMain(
                Sub(form, d)
                    form.bDisk.PerformClick()
                    form.bPic.PerformClick()
                    check(form, d)
                End Sub, steps)
        Else
            FrmMainTests.WithMain("0,1,0,1000,0,0,0,0,0,0,0",
                Sub(form, d)
                    FrmMainTests.Click(form, form.butDisk)
                    FrmMainTests.Click(form, form.ButPic)
                    check(form, d)
                End Sub, steps)
        End If
        Return message
    End Function

    <Fact>
    Public Sub CreateImageFileSavesTheTreePicture()
        ' frmMain accepts the ".Bmp" extension in mixed case.
        Assert.Equal(Path.Combine(Workspace, "tree.Bmp") & " created", SavePicture(False, "tree.Bmp"))
    End Sub

    <Fact>
    Public Sub CreateImageFileWithAnotherExtensionIsAnInvalidImageFormat()
        ' A ".png" name is refused with a message that names the file.
        Assert.Equal(Path.Combine(Workspace, "tree.png") & " invalid image format", SavePicture(False, "tree.png"))
    End Sub

    <Fact>
    Public Sub CreateAPictureSavesTheTreePicture()
        Assert.Equal(Path.Combine(Workspace, "yourtree.bmp") & " created", SavePicture(True, "yourtree.bmp"))
    End Sub

    <Fact>
    Public Sub CreateAPictureWithAnotherExtensionIsAnInvalidImageFormat()
        ' frmYourMain's refusal starts with "error:", unlike frmMain's.
        Assert.Equal("error:" & Path.Combine(Workspace, "yourtree.jpg") & " invalid image format", SavePicture(True, "yourtree.jpg"))
    End Sub
End Class
