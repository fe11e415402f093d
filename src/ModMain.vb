' Holds the shared state and helpers for a directory-listing tool. Options are saved as one
' comma-separated line in a data file in the working directory. An in-memory DataSet holds an
' export table of file entries and an extension-to-type lookup filled from HKEY_CLASSES_ROOT.
' Printing goes through page-setup and preview dialogs, and message boxes and the cursor go
' through small wrappers. CreateExportTables must run before either table is filled. DatFileRead
' repairs a malformed data file by writing the current options back. Option Compare Text makes
' string = and Select Case comparisons here case-insensitive.
Option Compare Text
Option Explicit On 
Option Strict On

Imports System.IO
Imports Microsoft.Win32

Module ModMain
    '------------------------------------------------------------------------------------------------------------------------------------------
    '   Internal Variables
    Public Const gBlankText As String = "?"
    Public Const gOptFileShow As Integer = 1
    Public Const gOptTimeStamp As Integer = 2
    Public Const gOptMaxLimit As Integer = 3
    Public Const gOptMaxLevels As Integer = 4
    Public MyIndex As Integer
    Public MyName As String = "YourDir"
    ''' <summary>
    ''' The path is built once, when the module is first used, so a later change of CurrentDirectory
    ''' does not move the data file.
    ''' </summary>
    Public gDataFile As String = System.Environment.CurrentDirectory & "\" & MyName & ".sys"
    ''' <summary>
    ''' There are eleven entries, so UBound is 10. DatFileRead accepts a file line only if it has
    ''' exactly this many fields. With these defaults, DatFileWrite writes
    ''' "0,0,1,1000,0,0,0,0,0,0,0".
    ''' </summary>
    Public gOptions() As Integer = {0, 0, 1, 1000, 0, 0, 0, 0, 0, 0, 0} '0=Appearance, 1=File Show, 2=Time Stamp,3=MaxLimit,4=MaxLevels
    Public gSubHeading As String = ""
    Public gbFileScan As Boolean = False
    Public gSep As Char = "<"c
    Public MyDS As New DataSet("Export")
    Public FileTypes As New DataTable("p")
    Public MyExp As New DataTable("Export")
    Public onceOnly As Boolean = False
    ''' <summary>
    ''' The onceOnly guard is needed because adding the same column names or the same table to MyDS
    ''' a second time would throw, so repeat calls do nothing.
    ''' </summary>
    Public Sub CreateExportTables()
        If Not onceOnly Then
            onceOnly = True
            Dim MyCol As DataColumn

            'The primary table
            MyCol = New DataColumn("Index", GetType(System.Int32))
            MyCol.AllowDBNull = False
            MyExp.Columns.Add(MyCol)
            MyCol = New DataColumn("Path", GetType(System.String))
            MyCol.AllowDBNull = False
            MyExp.Columns.Add(MyCol)
            MyCol = New DataColumn("FileName", GetType(System.String))
            MyCol.AllowDBNull = True
            MyExp.Columns.Add(MyCol)
            MyCol = New DataColumn("Size", GetType(System.Int64))
            MyCol.AllowDBNull = True
            MyExp.Columns.Add(MyCol)
            MyCol = New DataColumn("Type", GetType(System.String))
            MyCol.AllowDBNull = True
            MyExp.Columns.Add(MyCol)
            MyCol = New DataColumn("LastWriteTime", GetType(System.String))
            MyCol.AllowDBNull = True
            MyExp.Columns.Add(MyCol)
            MyCol = New DataColumn("Folder", GetType(System.Boolean))
            MyCol.AllowDBNull = True
            MyExp.Columns.Add(MyCol)
            MyDS.Tables.Add(MyExp)

            'The Extension Table
            MyCol = New DataColumn("Extension", GetType(System.String))
            MyCol.AllowDBNull = False
            FileTypes.Columns.Add(MyCol)
            ' Making Extension the primary key lets the table be searched by extension and rejects
            ' a second row with the same extension.
            Dim pk(0) As DataColumn
            pk(0) = MyCol
            FileTypes.PrimaryKey = pk
            MyCol = New DataColumn("FileType", GetType(System.String))
            MyCol.AllowDBNull = False
            FileTypes.Columns.Add(MyCol)
            MyDS.Tables.Add(FileTypes)

        End If
    End Sub
#Region " Printing Functionality "
    Public gPrintPageNumber As Integer 'The page number we are currently printing.
    Public gPrintFirstTime As Boolean 'Record if this is the first time through for the process/Pint Module dealing with us.

    Public gTVMain As System.Windows.Forms.TreeView 'Our Treeview component to print.
    Public gIcons As System.Windows.Forms.ImageList 'Our ImageList that will contain our icons.
    'The Icons in the list come from shell32.dll and are accessible from the Win32 API
    'They must be in the following order:
    Public Const gIconFolderOpen As Integer = 0 'Index 0 contains the 'drop down folder' icon (folder with a arrow on it)
    Public Const gIconFolderClosed As Integer = 1 'Index 1 contains the 'closed folder icon (folder closed)
    Public Const gIconFile As Integer = 2 'Index 2 contains the 'file icon (page with corner turned over)

    Public gPrintTreeview As New DefPrintTreeView
    ''' <summary>
    ''' The "g" format gives the short date and short time of the current culture, so the heading's
    ''' layout follows the user's regional settings.
    ''' </summary>
    Public Function PrintHeading() As String
        Return MyName & " " & Format(Now(), "g")
    End Function
    ''' <summary>
    ''' Shows page setup first; if it is cancelled, the method returns before any preview. Otherwise
    ''' it copies the chosen settings back to the document and shows a maximized preview, which
    ''' renders the pages.
    ''' </summary>
    Public Sub PrintToPrinter(xDoc As System.Drawing.Printing.PrintDocument)
        'Note that xDoc.Print will ask to define a printer to print to if not already done so.
        Try
            MsgReady()
            gPrintPageNumber = 0
            gPrintFirstTime = True
            Dim PsD As System.Windows.Forms.PageSetupDialog

            PsD = New System.Windows.Forms.PageSetupDialog

            With PsD
                .AllowPrinter = True
                .Document = xDoc
                .PrinterSettings = xDoc.PrinterSettings
                .PageSettings = xDoc.DefaultPageSettings
                ' Margins are in hundredths of an inch, so 100 gives a one-inch margin on all four
                ' sides.
                .PageSettings.Margins.Left = 100
                .PageSettings.Margins.Top = .PageSettings.Margins.Left
                .PageSettings.Margins.Bottom = .PageSettings.Margins.Left
                .PageSettings.Margins.Right = .PageSettings.Margins.Left
            End With

            If PsD.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
            xDoc.DefaultPageSettings = PsD.PageSettings
            xDoc.PrinterSettings = PsD.PrinterSettings
            ' The counters are reset again after the setup dialog so that rendering for the
            ' preview starts from page one with the first-time flag set.
            gPrintPageNumber = 0
            gPrintFirstTime = True
            Dim PVd As New System.Windows.Forms.PrintPreviewDialog

            With PVd
                .Document = xDoc
                .UseAntiAlias = True
                .AutoScale = True
                .ShowInTaskbar = False
                .WindowState = System.Windows.Forms.FormWindowState.Maximized
                ' Mono's preview leaves its own controller on the document, so a later Print would only preview.
                Dim printController As System.Drawing.Printing.PrintController = xDoc.PrintController
                .ShowDialog()
                xDoc.PrintController = printController
            End With
            ' The document is disposed after the preview closes; the caller still prints it later,
            ' which Dispose does not prevent. On cancel it is left undisposed.
            xDoc.Dispose()
            xDoc = Nothing
            PsD.Dispose()
            PsD = Nothing
            PVd.Dispose()
            PVd = Nothing

        Catch ex As Exception
            MsgError("An error occurred while trying to load the document for Printing. Make sure you currently have access to a printer. A printer must be connected and accessible for Print Preview to work error - " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same setup steps as PrintToPrinter but sends the document straight to the
    ''' printer with no preview. Exceptions from setup or printing become one error message.
    ''' </summary>
    Public Sub PrintDirect(xDoc As System.Drawing.Printing.PrintDocument)
        Try
            'Note that xDoc.Print will ask to define a printer to print to if not already done so.
            MsgReady()
            gPrintPageNumber = 0
            gPrintFirstTime = True
            Dim PsD As System.Windows.Forms.PageSetupDialog

            PsD = New System.Windows.Forms.PageSetupDialog

            With PsD
                .AllowPrinter = True
                .Document = xDoc
                .PrinterSettings = xDoc.PrinterSettings
                .PageSettings = xDoc.DefaultPageSettings
                .PageSettings.Margins.Left = 100
                .PageSettings.Margins.Top = .PageSettings.Margins.Left
                .PageSettings.Margins.Bottom = .PageSettings.Margins.Left
                .PageSettings.Margins.Right = .PageSettings.Margins.Left
            End With

            If PsD.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
            xDoc.DefaultPageSettings = PsD.PageSettings
            xDoc.PrinterSettings = PsD.PrinterSettings
            gPrintPageNumber = 0
            gPrintFirstTime = True
            xDoc.Print()
        Catch ex As Exception
            MsgError("An error occurred while trying to load the document for Printing. Make sure you currently have access to a printer. A printer must be connected and accessible for Print Preview to work error - " & ex.Message)
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' The output is zero-padded with a 24-hour clock, so comparing these strings as text also
    ''' orders them by time.
    ''' </summary>
    Public Function FormatTime(d As Date) As String
        Return Format(d, "yyyy/MM/dd HH:mm:ss")
    End Function
    ''' <summary>
    ''' Returns the trimmed path the user chose, or an empty string if the dialog is cancelled or
    ''' throws. Because AddExtension is set, a name typed without an extension gets one added.
    ''' </summary>
    Public Function FileImageFile() As String
        'Get an image file name:
        Try
            Dim ImageFName As String = ""
            Dim SaveFD As New Windows.Forms.SaveFileDialog()
            'Get the image file name to save the image to ...
            With SaveFD
                .Title = "Please specify image file name"
                .InitialDirectory = System.Environment.CurrentDirectory
                .Filter = "Bmp (*.Bmp)|*.Bmp|Gif (*.Gif)|*.Gif|Jpeg (*.Jpeg)|*.Jpeg|Tiff (*.Tiff)|*.Tiff|Wmf (*.Wmf)|*.Wmf"
                .DefaultExt = "Bmp"
                .AddExtension = True
                .ValidateNames = True
                .FilterIndex = 6
                .RestoreDirectory = True
            End With
            If SaveFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ImageFName = SaveFD.FileName
            End If
            SaveFD.Dispose()
            SaveFD = Nothing
            ImageFName = LTrim(RTrim(ImageFName))
            FileImageFile = LTrim(RTrim(ImageFName))
        Catch ex As Exception
            Return ""
        End Try

    End Function
    Public Sub SoftAgree()
        Dim s As String = MyName & " is provided by ZenveTro Pty Ltd ‘as is’ and any express or implied warranties, including,"
        s &= " but not limited to, the implied warranties of merchantability, fitness for a particular purpose,"
        s &= " or non-infringement, are disclaimed. In no event shall ZenveTro Pty Ltd be liable for any direct,"
        s &= " indirect, incidental, special, exemplary, or consequential damages (including, but not limited to,"
        s &= " procurement of substitute goods or services; loss of use, data, or profits; or business interruption)"
        s &= " however caused and on any theory of liability, whether in contract, strict liability, or"
        s &= " tort (including negligence or otherwise) arising in any way out of the use of " & MyName
        s &= " even if advised of the possibility of such damage."
        s &= vbCrLf & vbCrLf & "I agree"
        ' Any answer other than Yes ends the program at once; a Yes lets startup continue.
        If MessageBox.Show(s, "Software License Agreement", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
            ' End stops the process at once; a No answer never returns to the caller and
            ' raises no Closing event, so no data file is written.
            End
        End If
        Exit Sub
    End Sub
    Public Sub MsgWait()
        ' Cursor.Current lasts only until it is reset or the application processes messages again,
        ' so MsgReady is called before each dialog.
        Cursor.Current = Cursors.WaitCursor
    End Sub
    Public Sub MsgReady()
        ' Reset icon
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' A "?" is added to a prompt that lacks one, so "Delete file" is shown as "Delete file?". The
    ''' cursor is reset first so the dialog does not show the wait cursor.
    ''' </summary>
    Public Function MsgAsk(ByVal m As String) As Boolean
        Try
            If Not m.EndsWith("?") Then
                m &= "?"
            End If
            MsgReady()
            MsgAsk = MessageBox.Show(m, MyName, MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.No
        Catch ex As Exception
        End Try
    End Function
    Public Sub MsgNotify(ByVal m As String)
        Try
            MsgReady()
            MessageBox.Show(m, MyName, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub MsgError(ByVal m As String)
        Try
            MsgReady()
            MessageBox.Show(m, MyName, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The StreamWriter replaces the data file's contents, so the file always holds exactly one
    ''' line of options. The string z starts as Nothing, which VB concatenation treats as empty
    ''' text.
    ''' </summary>
    Public Sub DatFileWrite()
        'Write the Options values to the data file 
        Dim s As String, z As String
        Dim sw As New System.IO.StreamWriter(gDataFile)
        For i As Integer = 0 To UBound(gOptions)
            z &= gOptions(i) & ","
        Next
        s = z.TrimEnd(","c)
        Try
            sw.WriteLine(s)
        Catch
        Finally
            sw.Close()
        End Try
    End Sub
    ''' <summary>
    ''' The file's first line is split on commas. Each field goes through Val, so non-numeric text
    ''' becomes 0, and CInt rounds, so "12.7" gives 13.
    ''' </summary>
    Public Sub DatFileRead()
        'Read the Options values from the data file 
        Dim s As String, j() As String
        Dim sr As New System.IO.StreamReader(gDataFile)
        Try
            s = sr.ReadLine
        Catch
        Finally
            sr.Close()
        End Try
        j = Split(s, ",")
        ' A line with more or fewer than eleven fields is thrown away, and the in-memory options,
        ' defaults or earlier values, are written back in its place.
        If UBound(j) <> UBound(gOptions) Then
            'Not enough fields.
            DatFileWrite()
            Exit Sub
        End If
        Try
            For i As Integer = 0 To UBound(j)
                gOptions(i) = CInt(Val(j(i)))
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the extension lookup from every top-level key of HKEY_CLASSES_ROOT whose name
    ''' starts with a dot. A key is added only when it has a default value and none of NoOpen,
    ''' BackupHiddenFiles or CacheValue is set. Its type comes from PerceivedType, or from Content
    ''' Type when PerceivedType is empty.
    ''' </summary>
    Public Sub FileTypesReadRegistry()
        'root key is called HKEY_CLASSES_ROOT
        Try
            Dim rk = Registry.ClassesRoot
            ' Mid is 1-based and subkey names carry the root name plus a backslash. For
            ' "HKEY_CLASSES_ROOT\.txt" the root is 17 characters, so position 19 is "." and the
            ' extension read from position 20 is "txt".
            Dim rkStart As Integer = rk.Name.Length + 2
            FileTypes.Rows.Clear()
            ' AcceptChanges after clearing and again after filling leaves every row Unchanged, so
            ' the table does not report the reload as pending edits.
            FileTypes.AcceptChanges()
            Dim k As String
            Dim kSub As RegistryKey
            For Each item In rk.GetSubKeyNames
                ' A key that can't be opened or read is passed over, and each key is closed.
                Try
                    kSub = rk.OpenSubKey(item)
                    If Mid(kSub.Name, rkStart, 1) = "." Then
                        Dim Extension As String = Mid(kSub.Name, rkStart + 1)
                        Dim MaskFile As Boolean = True
                        Dim Category As String = ""
                        Dim Perceived As String = ""
                        Dim ContentType As String = ""
                        For Each k In kSub.GetValueNames
                            Select Case k.ToLower
                                Case ""
                                    Category = RegistryToken(kSub.GetValue(k).ToString)
                                Case "noopen"
                                    MaskFile = False
                                Case "backuphiddenfiles"
                                    MaskFile = False
                                Case "cachevalue"
                                    MaskFile = False
                                Case "perceivedtype"
                                    Perceived = RegistryToken(kSub.GetValue(k).ToString)
                                Case "content type"
                                    ContentType = RegistryToken(kSub.GetValue(k).ToString)
                            End Select
                        Next
                        Dim Ext As String = Extension.Trim.ToLower
                        If MaskFile And Category.Length > 0 And Ext.Length > 0 Then
                            Dim FType As String = ""
                            If Perceived.Length > 0 Then
                                FType = Perceived
                            Else
                                FType = ContentType
                            End If
                            Dim rw As DataRow = FileTypes.NewRow
                            rw("Extension") = Ext
                            ' The type name is capitalised: "text" becomes "Text" and "x" becomes
                            ' "X". An extension with neither PerceivedType nor Content Type is
                            ' labelled "File".
                            Select Case FType.Length
                                Case 0
                                    rw("FileType") = "File"
                                Case 1
                                    rw("FileType") = FType.ToUpper()
                                Case Else
                                    rw("FileType") = Mid(FType, 1, 1).ToUpper & Mid(FType, 2).ToLower
                            End Select
                            ' Extension is the primary key, so two keys that match after Trim and
                            ' ToLower would throw here; the second is then passed over.
                            FileTypes.Rows.Add(rw)
                        End If
                    End If
                Catch
                Finally
                    If Not IsNothing(kSub) Then kSub.Close()
                End Try
            Next
            FileTypes.AcceptChanges()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the text before the first "." and then before the first "/", trimmed and lower-cased.
    ''' So "Word.Document.8" gives "word", " text/plain " gives "text", and blank input gives "".
    ''' </summary>
    Private Function RegistryToken(ByVal s As String) As String
        s = s.Trim
        If s.Length = 0 Then
            Return ""
        End If
        Dim ns() As String = Split(s, ".")
        s = Split(ns(0).Trim, "/")(0)
        Return s.Trim.ToLower

    End Function
    ''' <summary>
    ''' This is a value type, so a copy taken from an array or list is independent; changing the
    ''' copy does not change the stored entry.
    ''' </summary>
    Public Structure DefListRec
        Public Text As String
        Public Indent As String
        Public BoldFont As Boolean
        Public Level As Integer
        Public ImageIndex As Integer
        Public X As Single
        Public Y As Single
        Public ParentX As Single
        Public ParentY As Single
    End Structure
End Module
