Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

' Forms share one display and one set of module variables, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers that drive the program as a user would: its forms on a UI thread, its dialogs
''' answered through their own buttons, and the built program as a child process.
''' </summary>
Public Module Ui
    Private Const AllMembers As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>The working folder of the whole test run; the data file is written in it.</summary>
    Public ReadOnly Workspace As String = MakeWorkspace()

    Private Function MakeWorkspace() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "YourDirTests" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        Return dir
    End Function

    ''' <summary>A new folder under the workspace with the given files (a trailing / makes a folder).</summary>
    Public Function MakeFolder(name As String, ParamArray entries() As String) As String
        Dim root As String = Path.Combine(Workspace, name)
        If Directory.Exists(root) Then Directory.Delete(root, True)
        Directory.CreateDirectory(root)
        For Each entry As String In entries
            Dim full As String = Path.Combine(root, entry)
            If entry.EndsWith("/") Then
                Directory.CreateDirectory(full)
            Else
                Directory.CreateDirectory(Path.GetDirectoryName(full))
                File.WriteAllText(full, New String("x"c, entry.Length))
            End If
        Next
        Return root
    End Function

    ''' <summary>
    ''' A field of the object, private ones of its base classes included, or a property (the form's
    ''' WithEvents fields are properties).
    ''' </summary>
    Public Function Member(target As Object, name As String) As Object
        Dim t As Type = target.GetType()
        Do Until t Is Nothing OrElse t.GetField(name, AllMembers) IsNot Nothing
            t = t.BaseType
        Loop
        If t Is Nothing Then Return target.GetType().GetProperty(name, AllMembers).GetValue(target)
        Return t.GetField(name, AllMembers).GetValue(target)
    End Function

    Public Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, AllMembers).Invoke(target, args)
    End Function

    Public Function InvokeShared(type As Type, name As String, ParamArray args() As Object) As Object
        Return type.GetMethod(name, AllMembers).Invoke(Nothing, args)
    End Function

    ''' <summary>Runs the body on a new STA thread, as the program's Main runs, and rethrows its failure.</summary>
    Public Sub OnUiThread(body As Action)
        Dim failure As Exception = Nothing
        Dim worker As New System.Threading.Thread(
            Sub()
                Try
                    body()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        worker.SetApartmentState(System.Threading.ApartmentState.STA)
        worker.Start()
        If Not worker.Join(120000) Then Throw New TimeoutException("the UI thread did not finish")
        If failure IsNot Nothing Then System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Shows a form as Application.Run does, which raises its Load event. Each window is a program
    ''' of its own, whose start finds the export tables without columns, so they are emptied first.
    ''' </summary>
    Public Function Shown(Of T As Form)(form As T) As T
        MyDS.Tables.Clear()
        MyExp.Rows.Clear()
        MyExp.Columns.Clear()
        FileTypes.Rows.Clear()
        FileTypes.PrimaryKey = Nothing
        FileTypes.Columns.Clear()
        onceOnly = False
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Shows a window as its program starts it and runs the body, answering the dialogs with the steps.</summary>
    Public Sub WithForm(Of T As Form)(makeForm As Func(Of T), body As Action(Of T, Dialogs), steps() As Action(Of Form))
        OnUiThread(
            Sub()
                Using d As New Dialogs(steps)
                    Dim form As T = Shown(makeForm())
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

    ''' <summary>Leaves a form without its Closing event, which ends the process with End.</summary>
    Public Sub Leave(form As Form)
        form.Hide()
        form.Dispose()
    End Sub

    Public Function Find(Of T As Control)(parent As Control, Optional text As String = Nothing) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (text Is Nothing OrElse c.Text = text) Then Return CType(c, T)
            Dim inner As T = Find(Of T)(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>A dialog step: presses the button with this caption.</summary>
    Public Function Press(caption As String) As Action(Of Form)
        Return Sub(f) Find(Of Button)(f, caption).PerformClick()
    End Function

    ''' <summary>
    ''' A dialog step for the folder dialog: opens its tree from My Computer down to the folder,
    ''' selects it, then OK.
    ''' </summary>
    Public Function PickFolder(folder As String, Optional beforeOk As Action = Nothing) As Action(Of Form)
        Return Sub(f)
                   Dim tree As TreeView = Find(Of TreeView)(f)
                   Dim nodes As TreeNodeCollection = tree.Nodes
                   Do
                       Dim nextNode As TreeNode = Nothing
                       For Each n As TreeNode In nodes
                           Dim real As String = CStr(Member(n, "realPath"))
                           If real = folder Then
                               tree.SelectedNode = n
                               If beforeOk IsNot Nothing Then beforeOk()
                               Find(Of Button)(f, "OK").PerformClick()
                               Return
                           End If
                           If folder.StartsWith(real.TrimEnd("/"c) & "/") OrElse (nextNode Is Nothing AndAlso real.StartsWith("MyComputer")) Then nextNode = n
                       Next
                       If nextNode Is Nothing Then nextNode = nodes(0)
                       nextNode.Expand()
                       nodes = nextNode.Nodes
                   Loop
               End Sub
    End Function

    ''' <summary>A dialog step for a save dialog: types the file name, then Save.</summary>
    Public Function SaveAs(fileName As String) As Action(Of Form)
        Return Sub(f)
                   Dim dialog As Object = Member(f, "owner")
                   CType(Member(dialog, "fileNameComboBox"), ComboBox).Text = fileName
                   CType(Member(dialog, "openSaveButton"), Button).PerformClick()
               End Sub
    End Function

    ''' <summary>A dialog step: lets the form work until the condition holds (30 s at most), then closes it.</summary>
    Public Function CloseWhen(condition As Func(Of Boolean)) As Action(Of Form)
        Return Sub(f)
                   Dim waited As Stopwatch = Stopwatch.StartNew()
                   Do Until condition() OrElse waited.ElapsedMilliseconds > 30000
                       Application.DoEvents()
                   Loop
                   f.Close()
               End Sub
    End Function

    ''' <summary>
    ''' Answers the forms that open while it lives, one step each in order, and keeps the text of
    ''' every message box. A form beyond the steps is recorded and closed.
    ''' </summary>
    Public Class Dialogs
        Implements IDisposable
        Private WithEvents mTimer As New Timer With {.Interval = 100}
        Private ReadOnly mSteps As New Queue(Of Action(Of Form))
        Private ReadOnly mSeen As New List(Of Form)
        Public ReadOnly Messages As New List(Of String)
        Public ReadOnly Unexpected As New List(Of String)

        Public Sub New(ParamArray steps() As Action(Of Form))
            For Each s As Action(Of Form) In steps
                mSteps.Enqueue(s)
            Next
            For Each f As Form In Application.OpenForms
                mSeen.Add(f)
            Next
            mTimer.Start()
        End Sub

        Public ReadOnly Property Left As Integer
            Get
                Return mSteps.Count
            End Get
        End Property

        Private Sub Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
            mTimer.Stop()
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                ' The program's own windows are not dialogs.
                If f.GetType().Assembly Is GetType(frmMain).Assembly Then Continue For
                ' Nor is the status window that shows while pages are made.
                If f.GetType().DeclaringType Is GetType(PrintControllerWithStatusDialog) Then Continue For
                If f.Visible AndAlso Not mSeen.Contains(f) Then
                    mSeen.Add(f)
                    Dim text As String = f.Text
                    If f.GetType().Name = "MessageBoxForm" Then
                        text = CStr(Member(f, "msgbox_text"))
                        Messages.Add(text)
                    End If
                    If mSteps.Count = 0 Then
                        Unexpected.Add(text)
                        f.Close()
                    Else
                        mSteps.Dequeue()(f)
                    End If
                End If
            Next
            mTimer.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mTimer.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Starts a built program (frmMain's unless another is named) in a folder as the README does,
    ''' with Mono on the test's display, and waits for a new window with this title.
    ''' </summary>
    Public Function StartProgram(folder As String, title As String, ByRef window As String, Optional otherProgram As String = Nothing) As Process
        ' CodeBase, not Location: the test runner runs a shadow copy that lacks the program's config.
        Dim exe As String = New Uri(GetType(frmMain).Assembly.CodeBase).LocalPath
        If otherProgram IsNot Nothing Then exe = Path.Combine(Path.GetDirectoryName(exe), otherProgram)
        Dim info As New ProcessStartInfo("mono", """" & exe & """")
        info.WorkingDirectory = folder
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim before As String() = Windows(title)
        Dim program As Process = Process.Start(info)
        window = NewWindow(title, before)
        Return program
    End Function

    ''' <summary>Waits for a window with this title that is not one of those before.</summary>
    Public Function NewWindow(title As String, before As String()) As String
        Dim window As String = Nothing
        For tries As Integer = 1 To 150
            window = Windows(title).Except(before).FirstOrDefault()
            If window IsNot Nothing Then Exit For
            System.Threading.Thread.Sleep(200)
        Next
        ' The window is found when it is made; give the program time to draw it and take input.
        System.Threading.Thread.Sleep(2000)
        Return window
    End Function

    ''' <summary>The windows with this title, this test run's own forms included.</summary>
    Public Function Windows(title As String) As String()
        Return Xdotool("search --name """ & title & """").Split({ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>Waits for the program to end and the display to drop its window, whose id may come again.</summary>
    Public Function Ended(program As Process, window As String) As Boolean
        If Not program.WaitForExit(30000) Then Return False
        For tries As Integer = 1 To 50
            If Not Xdotool("search --name .").Split(ChrW(10)).Contains(window) Then Return True
            System.Threading.Thread.Sleep(200)
        Next
        Return False
    End Function

    Public Function Xdotool(args As String) As String
        Dim info As New ProcessStartInfo("xdotool", args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using p As Process = Process.Start(info)
            If Not p.WaitForExit(30000) Then p.Kill()
            Return p.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    ' What a window manager sends when the user clicks a window's close box.
    <StructLayout(LayoutKind.Sequential)>
    Private Structure XClientMessageEvent
        Public Type As Integer
        Public Serial As IntPtr
        Public SendEvent As Integer
        Public Display As IntPtr
        Public Window As IntPtr
        Public MessageType As IntPtr
        Public Format As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=19)> Public Data() As IntPtr
    End Structure

    <DllImport("libX11.so.6")> Private Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XInternAtom(display As IntPtr, name As String, onlyIfExists As Integer) As IntPtr
    End Function
    <DllImport("libX11.so.6")> Private Function XSendEvent(display As IntPtr, window As IntPtr, propagate As Integer, mask As IntPtr, ByRef e As XClientMessageEvent) As Integer
    End Function
    <DllImport("libX11.so.6")> Private Function XCloseDisplay(display As IntPtr) As Integer
    End Function

    ''' <summary>Asks a window to close, as its close box does.</summary>
    Public Sub CloseWindow(window As String)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim e As New XClientMessageEvent
        e.Type = 33 ' ClientMessage
        e.Window = New IntPtr(Long.Parse(window))
        e.Format = 32
        e.MessageType = XInternAtom(display, "WM_PROTOCOLS", 0)
        e.Data = New IntPtr(18) {}
        e.Data(0) = XInternAtom(display, "WM_DELETE_WINDOW", 0)
        XSendEvent(display, e.Window, 0, IntPtr.Zero, e)
        XCloseDisplay(display)
    End Sub
End Module
