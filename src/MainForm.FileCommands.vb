' Implements the File menu and toolbar commands of the main window: new window, open, save, new
' tree from folders, recent files and exit, plus command-line handling at startup. Startup runs
' ResetDocument(0). It calls ParseCommandLine, which either finds the file already open in another
' window and activates it, or records a file path or a shared-memory payload for ResetDocument to
' load. Opening goes through PromptToSaveChanges, OpenDocumentDialog and LoadDocument, or launches
' another copy of the executable with the path as its one argument. A new tree is built on a
' worker thread and later taken in by FinishPendingImport, which uses the page and format flags
' that ShowNewTreeDialog stored in _clipboardIndex.
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Runtime.InteropServices
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gives each listed menu item the image of the toolbar button at the same position in its
    ''' paired array, so menu and toolbar show the same icon.
    ''' </summary>
    Private Sub LinkToolbarMenuImages()
        Dim BtnList() As ToolStripButton = {ToolButton1, ToolButton2, ToolButton3, _
            ToolButton4, ToolButton5, ToolButton6, ToolButton9} 'ボタンコントロール名
        Dim MnuList() As ToolStripMenuItem = {MenuItem182, MenuItem212, MenuItem222, _
            MenuItem382, MenuItem35, MenuItem40, MenuItem14}  'メニューコントロール名
        ' The two arrays in each pair have matching lengths, because CopyButtonImages walks the
        ' button array and indexes the menu array with the same position.
        CopyButtonImages(BtnList, MnuList)
        '
        BtnList = New ToolStripButton() {ToolButton10, ToolButton11, ToolButton12, _
            ToolButton13, ToolButton14, ToolButton12, ToolButton13, ToolButton14, ToolButton15, _
            ToolButton16, ToolButton17, ToolButton18} 'ボタンコントロール名
        MnuList = New ToolStripMenuItem() {MenuItem432, MenuItem442, MenuItem072, _
            MenuItem082, MenuItem092, ZoomInMenuItem, ZoomOutMenuItem, ZoomResetMenuItem, MenuItem112, _
            MenuItem122, MenuItem132, MenuItem24} 'メニューコントロール名
        CopyButtonImages(BtnList, MnuList)
        '
        BtnList = New ToolStripButton() {ToolButton19, ToolButton20, ToolButton21, ToolButton22, _
            ToolButton23, ToolButton24, ToolButton25, _
            ToolButton26} 'ボタンコントロール名
        MnuList = New ToolStripMenuItem() {NewItem, OpenItem, SaveAsItem, MenuItem412, _
            MenuItem422, SearchItem, SettingsItem, _
            OptionsItem} 'メニューコントロール名
        CopyButtonImages(BtnList, MnuList)
        '
        BtnList = New ToolStripButton() {ToolButton28, ToolButton29, _
            ToolButton30, ToolButton31, ToolButton32, RefreshButton} 'ボタンコントロール名
        MnuList = New ToolStripMenuItem() {MenuItem052, MenuItem272, _
            MenuItem50, SecondMenuItem, FourthMenuItem, SixthMenuItem} 'メニューコントロール名
        CopyButtonImages(BtnList, MnuList)
        '
        BtnList = New ToolStripButton() {ToolbarButton1, ToolbarButton2, ToolbarButton3, ToolbarButton4, _
            ToolbarButton5, ToolbarButton6, ToolbarButton9, ToolbarButton11} 'ボタンコントロール名
        MnuList = New ToolStripMenuItem() {DuodenaryMenuItem, SenaryMenuItem, NonaryMenuItem, DenaryMenuItem, _
            SeptenaryMenuItem, UndenaryMenuItem, OctonaryMenuItem, TertiaryMenuItem} 'メニューコントロール名
        CopyButtonImages(BtnList, MnuList)
        '
    End Sub
    ''' <summary>
    ''' MnuList must hold at least as many items as BtnList, because the loop length comes from
    ''' BtnList.
    ''' </summary>
    Private Sub CopyButtonImages(ByVal BtnList() As ToolStripButton, ByVal MnuList() As ToolStripMenuItem)
        Dim i As Integer
        For i = 0 To BtnList.Length - 1
            MnuList(i).Image = BtnList(i).Image
        Next
    End Sub
    ''' <summary>
    ''' Opens the edit dialog only when the tree has data or the pages carry unsaved changes; with
    ''' neither, the click does nothing.
    ''' </summary>
    Private Sub RefreshEmptyState(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles PrintItem.Click
        If NorveRaFormat.DataText.Length > 0 OrElse Utilities.Options.IsDirty = 1 Then
            ShowEditDialog()
        End If
    End Sub
    ''' <summary>
    ''' Starts a second, empty copy of the program; the window-focus state prepared for it is
    ''' cleared again if the process cannot be started.
    ''' </summary>
    Private Sub LaunchNewInstance(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles NewItem.Click
        Try
            ' Argument 2 is used here, while OpenInNewWindow passes 1 for a launch that carries a
            ' file.
            TreeSearchEngine.PrepareWindowFocus(2)
            ' The own executable is restarted with no arguments. Its path is passed as it is: it
            ' names the file and is not parsed, so spaces in it survive.
            Call Process.Start(Application.ExecutablePath)
            StartPolling()
        Catch
            ' Undoes the pending activation set by PrepareWindowFocus, because no new window will
            ' appear.
            TreeSearchEngine.PendingActivation = 0
            MsgBox("新しいプロセスを起動できません", MsgBoxStyle.Exclamation, "新規作成")
        End Try
    End Sub
    ''' <summary>
    ''' Mode 2 of OpenDocumentDialog opens the chosen file in another window and leaves this
    ''' window's document untouched.
    ''' </summary>
    Private Sub SaveDocumentAs(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles OpenItem.Click
        RefreshSelection()
        OpenDocumentDialog(2, "") 'ファイルを開く,ファイル名なし
    End Sub
    ''' <summary>
    ''' Mode 0 first asks whether to save the current changes, then builds the new tree for a new
    ''' file.
    ''' </summary>
    Private Sub CreateNewTree(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles PrintPreviewItem.Click
        RefreshSelection()
        ShowNewTreeDialog(0)
    End Sub
    ''' <summary>
    ''' Mode 1 rebuilds the tree inside the current file and skips the save prompt that mode 0
    ''' shows.
    ''' </summary>
    Private Sub OverwriteTree(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles ExitItem.Click, AboutItem.Click
        ShowNewTreeDialog(1)
    End Sub
    ''' <summary>
    ''' Mode 0 asks about unsaved changes, then loads the chosen file into this window unless
    ''' another window already has it open.
    ''' </summary>
    Private Sub OpenDocument(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles SaveItem.Click
        RefreshSelection()
        OpenDocumentDialog(0, "")
    End Sub
    ''' <summary>
    ''' Turns a recent-files menu entry back into its shortcut in the user's Recent folder. It opens
    ''' a folder target with OpenObject and opens a .drb file target either here or in a new window.
    ''' </summary>
    Public Sub OpenRecentFile(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clickedItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim fname As String
        ' The menu text carries a four-character prefix before the shortcut name, so "1:  Report"
        ' (with its spaces) gives the shortcut "Report.lnk".
        fname = Environment.GetFolderPath(Environment.SpecialFolder.Recent) + "\" + clickedItem.Text.Substring(4) + ".lnk"
        ' ResolveShortcutTarget replaces fname with the shortcut's target and returns 0 when
        ' nothing exists there, 2 for a folder and 1 for a file.
        Select Case ResolveShortcutTarget(fname)
            Case 0
                Utilities.ShowInformation(fname + vbCrLf + "存在していません", "最近使用したファイル")
            Case 2 'ショートカット
                OpenObject(fname)
            Case Else
                ' Only targets ending in .drb, in any letter case, are opened; other files are
                ' ignored without a message.
                If fname.ToUpper.EndsWith(".DRB") = False Then Exit Sub
                ' When a file is loaded, a load is pending or the pages are changed, the target
                ' goes through the open-with-prompt path (mode 0); otherwise it is handed to a new
                ' process.
                If Utilities.LoadState <> 0 OrElse Utilities.PendingIndex = 1 OrElse _
                        Utilities.Options.IsDirty <> 0 Then
                    OpenDocumentDialog(0, fname)
                Else
                    OpenInNewWindow(fname)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Mode 0 of Save writes over the current file without asking for a name.
    ''' </summary>
    Private Sub ResetWorkspace(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles SaveAsItem.Click
        RefreshSelection()
        Save(0)     '上書き保存
    End Sub
    ''' <summary>
    ''' Runs the save-as command with mode 4. While a text box is being edited (EditState 2), focus
    ''' goes to the folder tree for the save and is returned to that text box afterwards.
    ''' </summary>
    Private Sub FocusTextOrTree(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles CloseItem.Click
        If EditState = 2 Then
            Dim editBox As TextBox = CType(GetActiveControl(), TextBox)
            TreeSearchEngine.FolderTree.Select()
            SaveAs(4)
            editBox.Select() 'テキストコントロールにフォーカスを戻す
        Else
            SaveAs(4) '名前を付けて保存
        End If
    End Sub
    ''' <summary>
    ''' Closing the form starts the normal close sequence, so unsaved-change handling runs in the
    ''' closing handlers, not here.
    ''' </summary>
    Private Sub ExitApplication(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles UndoItem.Click
        RefreshSelection()
        Me.Close()
    End Sub
    '
    Private Sub ShowContextMenuForFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles ViewDetailsMenuItem.Click
        ' The menu goes to whatever has focus: a text box gets its editing menu, the tree and list
        ' get their own menus, and page index 3 or higher or any other control gets none.
        Dim c As Control = GetActiveControl()
        If TypeOf c Is TextBox Then
            Utilities.Options.ShowContextMenuAt(CType(c, TextBox))
        ElseIf TreeSearchEngine.ActivePageIndex >= 3 Then
            Exit Sub
        Else
            If c Is TreeSearchEngine.FolderTree Then
                UpdateTreeMenuState(TreeSearchEngine.FolderTree)
                If TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing Then
                    TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()
                    ' The menu appears at the bottom-right corner of the selected node, clamped to
                    ' the tree's client size; a node whose right edge is 420 in a 300-wide tree
                    ' puts the menu at x = 300.
                    Dim x As Integer = TreeSearchEngine.FolderTree.SelectedNode.Bounds.Right
                    Dim y As Integer = TreeSearchEngine.FolderTree.SelectedNode.Bounds.Bottom
                    If x > TreeSearchEngine.FolderTree.Width Then x = TreeSearchEngine.FolderTree.Width
                    If x < 0 Then x = 0
                    If y > TreeSearchEngine.FolderTree.Height Then y = TreeSearchEngine.FolderTree.Height
                    If y < 0 Then y = 0
                    TreeContextMenu.Show(TreeSearchEngine.FolderTree, New Point(x, y))
                Else
                    TreeContextMenu.Show(TreeSearchEngine.FolderTree, New Point(0, 0))
                End If
            ElseIf c Is TreeSearchEngine.ItemList Then
                UpdateListMenuState(TreeSearchEngine.ItemList)
                ' The item menu appears 50 pixels right of and 10 pixels below the focused item's
                ' position, or at the list's top-left corner when no item has focus.
                If TreeSearchEngine.ItemList.FocusedItem IsNot Nothing Then
                    EnsureItemVisible(TreeSearchEngine.ItemList.FocusedItem)
                    ItemContextMenu.Show(TreeSearchEngine.ItemList, New Point(TreeSearchEngine.ItemList.FocusedItem.Position.X + 50, _
                        TreeSearchEngine.ItemList.FocusedItem.Position.Y + 10))
                Else
                    ItemContextMenu.Show(TreeSearchEngine.ItemList, New Point(0, 0))
                End If
            Else
                Exit Sub
            End If
        End If
    End Sub
    Private Sub ShowTabContextMenu(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles ViewListMenuItem.Click
        ' The stored point is reset so the tab menu acts on position (0, 0), matching where it is
        ' shown.
        _contextPointX = 0
        _contextPointY = 0
        _contextMenuA.Show(MainTabs, New Point(0, 0))
    End Sub
    ''' <summary>
    ''' Both the expand-all and collapse-all items run the same arranger command with no sender or
    ''' arguments.
    ''' </summary>
    Private Sub RunDefaultAction(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles ExpandAllMenuItem.Click, CollapseAllMenuItem.Click
        OnOpenArranger(Nothing, Nothing)
    End Sub
    '
    Private Sub ResetDocument(ByVal mode As Integer)
        Dim payload As String = Nothing
        ' Mode 0 is startup: a command-line file that another window already has open
        ' (ParseCommandLine returns 1), or a failed window search (_dragStartY = -1), closes this
        ' window at once with _closeAction set to -1.
        If mode = 0 Then
            If ParseCommandLine() = 1 OrElse _dragStartY = -1 Then
                _closeAction = -1
                Me.Close()
                Exit Sub
            End If
            ' The file dialogs are set up only once at startup, with .drb as the first filter and
            ' the default extension for saving.
            ImportFileDialog.Filter = "NorveRaデータファイル (*.drb)|*.drb|テキストファイル (*.txt/*.doc)|*.txt;*.doc|すべてのファイル (*.*)|*.*"
            ImportFileDialog.FilterIndex = 1
            ImportFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            OutputSaveDialog.Filter = "NorveRaデータファイル (*.drb)|*.drb|テキストファイル (*.txt/*.doc)|*.txt;*.doc|すべてのファイル (*.*)|*.*"
            OutputSaveDialog.FilterIndex = 1
            OutputSaveDialog.DefaultExt = "drb"
        End If
        Utilities.UntitledFileName = "NorveRa(無題)"
        ' At startup the untitled path sits in the Documents folder; in later resets it keeps the
        ' folder of the previous path, so "D:\Work\A.drb" gives "D:\Work\NorveRa(無題)".
        If mode = 0 Then
            Utilities.DefaultNewPath = Utilities.DocumentsFolder
        Else
            Utilities.DefaultNewPath = New FileInfo(Utilities.DefaultNewPath).DirectoryName
        End If
        ' The separator is added only when the folder lacks one: "C:\" becomes "C:\NorveRa(無題)".
        If Utilities.DefaultNewPath(Utilities.DefaultNewPath.Length - 1) = NorveRaFormat.DirectorySeparator Then
            Utilities.DefaultNewPath &= Utilities.UntitledFileName
        Else
            Utilities.DefaultNewPath = Utilities.DefaultNewPath & CStr(NorveRaFormat.DirectorySeparator) & Utilities.UntitledFileName
        End If
        With Utilities.Options
            ' Colors are reapplied to the pages only on resets after startup.
            If mode <> 0 Then .ApplyColorsToPages(7, 2)
            ' Mode 2 keeps the current pages and marks them changed; other modes replace them with
            ' two untitled pages. Either way the window is no longer bound to the file.
            If mode = 2 Then
                .IsDirty = 1
                SetDirtyState(False)
            Else
                .ClearAllPages()
                .InsertPage(-1, "0無題", "", "")
                .InsertPage(-1, "0無題", "", "")
                Utilities.PendingIndex = -1
                .IsDirty = 0
                MainTabs.SelectedIndex = 0
                SetDirtyState(False)
            End If
        End With
        ' The tree selection, root path, template and pending texts are cleared in every mode, and
        ' _closeAction = 1 marks the window as holding a reset document.
        Utilities.SelectedIndex = -1
        RootPath = ""
        NorveRaFormat.LoadTemplate(0, False)
        NorveRaFormat.PendingTextA = ""
        NorveRaFormat.PendingTextB = ""
        NorveRaFormat.TreeTextA = ""
        NorveRaFormat.TreeTextB = ""
        _closeAction = 1
        If mode = 0 Then
            ' -1 means ParseCommandLine found no usable argument, so the window stays empty.
            If _commandLineDataSize = -1 Then Exit Sub
            ' 0 means a file path was given; mode 1 of OpenDocumentDialog loads it without
            ' prompting.
            If _commandLineDataSize = 0 Then
                OpenDocumentDialog(1, _selectedPath)
            Else
                ' A positive size means another window passed the document through shared memory;
                ' a read failure returns an empty payload, which fails the length check below.
                ReadSharedPayload(payload)
                If payload.Length <> _commandLineDataSize Then Exit Sub
                ' Layout of the payload: a 256-character header starting at offset 12, then the
                ' tree data from offset 268 (12 + 256) to the end.
                NorveRaFormat.HeaderBuffer = New StringBuilder(payload.Substring(12, 256))
                NorveRaFormat.DataText = payload.Substring(268)
                NorveRaFormat.LoadTemplate(1, False)
                RebuildTrees()
                ' A non-zero SpareFlagA after the rebuild goes to ApplyDialogResult(1) and skips
                ' the clean-state marking below.
                If NorveRaFormat.SpareFlagA <> 0 Then
                    ApplyDialogResult(1)
                    Exit Sub
                End If
                Utilities.PendingIndex = 1
                TreeExporter.NoteText = ""
                Utilities.Options.IsDirty = 0
                SetDirtyState(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the passed document out of a named file mapping and then answers the sending window,
    ''' whose handle came from the command line, with a message. It returns the payload length, or 0
    ''' with an empty payload when the mapping cannot be opened or mapped or the sender replies 0.
    ''' </summary>
    Private Function ReadSharedPayload(ByRef payload As String) As Integer
        Dim result As Integer
        Dim hMap As Integer
        Dim view As IntPtr
        Dim answer As Integer
        Dim mapName As WindowApi.TextBuffer
        mapName.Text = "mappD001"
        result = 0
        ' Result 1 means the mapping could not be opened and 2 means it could not be mapped;
        ' either way the sender is still messaged below.
        hMap = WindowApi.OpenFileMapping(6, 0, mapName)
        If hMap = 0 Then
            result = 1
        Else
            view = WindowApi.MapViewOfFile(hMap, 6, 0, 0, 0)
            If view.ToInt32 = 0 Then
                WindowApi.CloseHandle(hMap)
                result = 2
            Else
                ' The string is read from 4 bytes past the start of the view, and the view and
                ' handle are released right after the copy.
                payload = Marshal.PtrToStringBSTR(New IntPtr(view.ToInt32 + 4))
                WindowApi.UnmapViewOfFile(view)
                WindowApi.CloseHandle(hMap)
            End If
        End If
        ' The message goes out on every path, including failures, so the sending window always
        ' gets its reply.
        answer = WindowApi.SendMessage(_sourceLevel, 36864, 200, 0)
        If answer = 0 OrElse result <> 0 Then
            payload = ""
            Return 0
        Else
            Return payload.Length
        End If
    End Function
    ''' <summary>
    ''' Reads the single command-line argument into _selectedPath, _commandLineDataSize and
    ''' _sourceLevel for ResetDocument. Negative results are rejected inputs, 0 means proceed, and 1
    ''' means another window already has the file open and was brought to the front.
    ''' </summary>
    Public Function ParseCommandLine() As Integer
        Dim exists As Boolean
        Dim missing As Boolean
        Dim info As FileInfo = Nothing
        Dim result As Integer
        Dim arg As String
        Dim args() As String = Environment.GetCommandLineArgs()
        Dim dataSize As Integer
        _selectedPath = ""
        _commandLineDataSize = -1
        ' The array includes the executable itself, so exactly one argument is accepted; none or
        ' several give -1 and leave _commandLineDataSize at -1.
        If args.GetLength(0) <> 2 Then
            result = -1
        Else
            arg = args(1)
            If arg.Length = 0 Then
                result = -2
            ElseIf arg.Substring(0, 1) = "-" Then
                If arg.Length <> 17 Then
                    result = -6
                Else
                    Try
                        ' For "-0000012C00001A2B" the size is 0x12C = 300 and _sourceLevel is
                        ' 0x1A2B = 6699; _selectedPath briefly holds the size digits.
                        _selectedPath = arg.Substring(1, 8)
                        dataSize = Integer.Parse(_selectedPath, NumberStyles.HexNumber)
                        _sourceLevel = Integer.Parse(arg.Substring(9, 8), NumberStyles.HexNumber)
                    Catch
                        Return -7
                    End Try
                    ' The size must exceed the 268 characters of prefix and header, so a payload
                    ' always carries some tree data.
                    If dataSize <= 268 Then
                        result = -8
                    Else
                        _commandLineDataSize = dataSize
                        result = 0
                    End If
                End If
            Else
                ' Anything else is taken as a file path; an invalid path leaves info as Nothing
                ' (-3), and a path to nothing that exists gives -4.
                Try
                    info = New FileInfo(arg)
                    missing = Not info.Exists
                    If Not missing Then exists = True
                Catch ex As Exception
                    Utilities.ShowException(ex)
                End Try
                If info Is Nothing Then
                    result = -3
                ElseIf missing Then
                    result = -4
                ElseIf Not exists Then
                    result = -5
                Else
                    _selectedPath = info.FullName
                    ' A .lnk argument is replaced by its target through the ByRef call; a shortcut
                    ' whose target does not exist gives -6.
                    If _selectedPath.ToUpper.EndsWith(".LNK") Then
                        If ResolveShortcutTarget(_selectedPath) = 0 Then
                            Return -6
                        End If
                    End If
                    ' 0 marks a file to load; TryActivateOpenedFile then returns 1 if another
                    ' window already shows that file.
                    _commandLineDataSize = 0
                    result = TryActivateOpenedFile(_selectedPath)
                End If
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Replaces path with the shortcut's target path and returns 1 for an existing file, 2 for an
    ''' existing folder, and 0 for a missing target or an unreadable shortcut.
    ''' </summary>
    Public Function ResolveShortcutTarget(ByRef path As String) As Integer
        Dim shell As New IWshRuntimeLibrary.WshShell
        Try
            Dim shortcut As IWshRuntimeLibrary.WshShortcut
            shortcut = CType(shell.CreateShortcut(path), IWshRuntimeLibrary.WshShortcut)
            path = shortcut.TargetPath
            ' The file check comes first, so a target that is a file never reaches the folder
            ' test.
            If Not Utilities.FileExists(path) Then
                If Not Utilities.DirectoryExists(path) Then
                    Return 0
                End If
                Return 2
            End If
        Catch
            Return 0
        End Try
        Return 1
    End Function
    ''' <summary>
    ''' Like ResolveShortcutTarget, but it also returns the shortcut's working folder and returns 0
    ''' for folder targets, because only an existing file gives 1.
    ''' </summary>
    Public Function ResolveShortcutWithWorkingDir(ByRef path As String, ByRef workDir As String) As Integer
        Dim shell As New IWshRuntimeLibrary.WshShell
        Try
            Dim shortcut As IWshRuntimeLibrary.WshShortcut
            shortcut = CType(shell.CreateShortcut(path), IWshRuntimeLibrary.WshShortcut)
            path = shortcut.TargetPath
            workDir = shortcut.WorkingDirectory
            If Not Utilities.FileExists(path) Then
                Return 0
            End If
        Catch
            Return 0
        End Try
        Return 1
    End Function
    ''' <summary>
    ''' Replaces %NAME% environment references in the path with their values; unknown names stay as
    ''' written.
    ''' </summary>
    Public Function ExpandPath(ByVal path As String) As String
        Return Environment.ExpandEnvironmentVariables(path)
    End Function
    ''' <summary>
    ''' Returns 1 after bringing to the front, and restoring if minimized, a window that already has
    ''' the file open, or 0 when none does.
    ''' </summary>
    Private Function TryActivateOpenedFile(ByVal path As String) As Integer
        Dim hWnd As Integer
        Dim minimized As Integer
        ' The second argument comes back as the minimized flag of the matching window.
        hWnd = SearchOpenedFileList(path, minimized)
        If hWnd = 0 Then
            Return 0
        Else
            WindowApi.BringToFront(hWnd)
            If minimized <> 0 Then WindowApi.RestoreWindow(hWnd)
            Return 1
        End If
    End Function
    ''' <summary>
    ''' Looks up the file among the other windows listed in a shared record and returns the matching
    ''' window's handle, with its flag through the ByRef argument, or 0. Failures set _dragStartY to
    ''' -1, which startup treats as a reason to close.
    ''' </summary>
    Private Function SearchOpenedFileList(ByVal path As String, ByRef flag As Integer) As Integer
        Dim list As ArrayList
        Dim result As Integer
        Dim myHandle As Integer = Me.Handle.ToInt32
        Try
            list = WindowApi.CollectSharedWindows(myHandle, path, "mappF001")
        Catch
            _dragStartY = -1
            Return 0
        End Try
        ' Lists of 7 or fewer entries are treated as holding no other window.
        If list.Count <= 7 Then
            Application.DoEvents()
            result = 0
        Else
            path = path.ToUpper
            Dim i As Integer
            Dim entry As String
            ' The list is read in groups of four, with the path at i, the flag at i - 1 and the
            ' handle at i - 2; with 12 entries the loop checks i = 3 and i = 7.
            For i = 3 To list.Count - 4 - 1 Step 4
                entry = DirectCast(list(i), String).ToUpper
                ' An empty path entry ends the search with no match and sets the same flag as a
                ' failed list read.
                If entry.Length = 0 Then
                    _dragStartY = -1
                    Return 0
                End If
                ' Paths are compared upper-cased, so "c:\a.drb" matches "C:\A.DRB".
                If entry = path Then
                    flag = DirectCast(list(i - 1), Integer)
                    Return DirectCast(list(i - 2), Integer)
                End If
            Next
            result = 0
        End If
        Return result
    End Function
    ''' <summary>
    ''' Picks the prompt title from the kind code (1 exit, 2 new, 3 open, 50 tree from folders, 0 or
    ''' less first save, anything else save-before-new). Kinds 0 and below offer only Yes and No, so
    ''' they can never return Cancel.
    ''' </summary>
    Private Function ConfirmSaveAction(ByVal message As String, ByVal kind As Integer) As DialogResult
        Dim title As String
        If kind = 1 Then
            title = "終了"
        ElseIf kind = 2 Then
            title = "新規"
        ElseIf kind = 3 Then
            title = "開く"
        ElseIf kind = 50 Then
            title = "ファイルとフォルダからなる新規ツリー"
        ElseIf kind <= 0 Then
            title = "最初の保存"
        Else
            title = "新規ファイルにする前に元のファイルに保存"
        End If
        If kind <= 0 Then
            Return ShowPromptBox(title, message, MessageBoxButtons.YesNo)
        Else
            Return ShowPromptBox(title, message, MessageBoxButtons.YesNoCancel)
        End If
    End Function
    ''' <summary>
    ''' Every prompt title is prefixed with "NorveRa " and shows a warning icon with the first
    ''' button as default.
    ''' </summary>
    Public Function ShowPromptBox(ByVal title As String, ByVal message As String, ByVal buttons As MessageBoxButtons) As DialogResult
        Dim answer As DialogResult = MessageBox.Show(message, "NorveRa " + title, buttons, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Return answer
    End Function
    ''' <summary>
    ''' Asks whether to save before an action that replaces the document and returns 1 to go on or 0
    ''' to stop. Kind -1 asks even when nothing has changed.
    ''' </summary>
    Private Function PromptToSaveChanges(ByVal kind As Integer) As Integer
        Dim message As String = Nothing
        If Utilities.Options.IsDirty = 1 OrElse Utilities.PendingIndex = 1 OrElse kind = -1 Then
            ' Pages can change while no tree exists, and the text cannot be saved without a tree,
            ' so the user is offered a placeholder node first.
            If NorveRaFormat.DataText.Length = 0 Then
                ' With three tabs, or when a folder tree is about to be built (kind 50), the
                ' action goes ahead without asking; kind -1 always asks.
                If (MainTabs.TabCount = 3 OrElse kind = 50) AndAlso kind <> -1 Then Return 1
                If kind <> -1 Then message = "テキストページが変更されていますが、ツリーノードが作成されていません" & vbCrLf
                message &= "ツリーノードが作成されていないとテキストページの内容を保存することはできません。" & vbCrLf & vbCrLf & "ダミーの単一ノード(マイドキュメント)を作成してテキストページの内容を保存しますか？"
                Select Case ConfirmSaveAction(message, kind)
                    Case DialogResult.Yes
                        ' Yes creates the single placeholder node before saving; kind -1 is saved
                        ' as kind 2.
                        IsFolderSelected = -1
                        LoadDirectory(Nothing, Nothing)
                        If kind = -1 Then kind = 2
                        Save(kind)
                        ' A PendingIndex still equal to 1 after the save is read as a save that
                        ' did not finish, so the action is stopped.
                        If Utilities.PendingIndex = 1 Then Return 0
                        Return 1
                    Case DialogResult.Cancel
                        Return 0
                    Case Else
                        Return 1
                End Select
            End If
            If Utilities.LoadState = 0 Then
                message = String.Format(Utilities.UnsavedPrompt, Utilities.PendingPath)
            Else
                message = String.Format(Utilities.ModifiedPrompt, Utilities.UntitledFileName)
            End If
            ' Kinds 100 and above add a note that the new file is fully separate from the current
            ' one, and advise No when the current file's media cannot be written.
            If kind >= 100 Then message &= vbCrLf & "----------------------------------" & vbCrLf & "(注) 新規ファイルは現在のファイルと完全に切り離されます。" & vbCrLf & "現在のファイルが書込みができないメディアにあるときは[いいえ]を選択してください。"
            Select Case ConfirmSaveAction(message, kind)
                Case DialogResult.Yes
                    Save(kind)
                    If Utilities.PendingIndex = 1 Then Return 0
                    Return 1
                Case DialogResult.Cancel
                    Return 0
                Case Else
                    Return 1
            End Select
        End If
        ' With nothing to save the action always goes ahead.
        If Utilities.PendingIndex = -1 Then Return 1
        Return 1
    End Function
    ''' <summary>
    ''' Collects the folder-tree settings in a dialog and starts TreeExporter on a worker thread.
    ''' Mode 1 rebuilds the current file's tree without a save prompt; modes 0 and 2 build a new
    ''' file after the prompt. FinishPendingImport takes in the result.
    ''' </summary>
    Private Sub ShowNewTreeDialog(ByVal mode As Integer)
        If mode <> 1 AndAlso PromptToSaveChanges(2) = 0 Then Exit Sub
        Dim dlg As New NewTreeForm
        Dim count As Integer
        Dim startPath As String
        With dlg
            .TopMost = Me.TopMost
            count = FolderTree2.GetNodeCount(False)
            ' Modes 0 and 1 start from the current root path, or Documents when the tree is empty;
            ' mode 2 starts from _selectedPath.
            If mode <= 1 Then
                If count > 0 Then
                    startPath = RootPath
                Else
                    startPath = Utilities.DocumentsFolder
                End If
            Else
                startPath = _selectedPath
            End If
            If mode = 1 Then
                .Text &= " (現在のファイルのツリーに上書きして作成)"
            Else
                .Text &= " (新規ファイルのツリーとして作成)"
            End If
            ' The dialog reads its mode from the sign of CreateButton.Tag: a negative node count
            ' means overwrite, so with 5 nodes it gets -5.
            If mode = 1 Then
                count = 0 - count
                _displayMode = 1
            Else
                _displayMode = 0
            End If
            .CreateButton.Tag = count
            .PathTextBox.Text = startPath
            ' The reset boxes start checked only for a new file when the tree already has nodes,
            ' because a negative or zero count leaves them clear.
            .ResetPagesCheck.Checked = count >= 1
            .ResetFormatCheck.Checked = count >= 1
            .ShowDialog()
            ' The dialog returns its outcome in its Tag, and 0 means it was cancelled.
            count = CInt(.Tag)
            If count = 0 Then
                .Dispose()
                Exit Sub
            End If
            TreeExporter.DisplayMode = ._selectedIndex + 1
            TreeExporter.RootPath = .PathTextBox.Text
            TreeExporter.OmitFiles = 0
            TreeExporter.OmitDirectories = 0
            TreeExporter.SkipChildren = 0
            ' Bit 1 asks to reset the pages and bit 2 to reset the format; both checked gives 3,
            ' which FinishPendingImport passes on to RebuildTabs.
            If .ResetPagesCheck.Checked Then
                _clipboardIndex = 1
            Else
                _clipboardIndex = 0
            End If
            If .ResetFormatCheck.Checked Then _clipboardIndex += 2
            .Dispose()
        End With
        Me.Select()
        If _displayMode = 1 Then
            ' Overwriting with the same root as the current first node (letter case ignored) needs
            ' no drive confirmation; any other root is confirmed by its first character, and 0
            ' cancels.
            If TreeExporter.RootPath.ToUpper = BuildNodePath(FolderTree2.Nodes(0), False).ToUpper Then
                _selectedNodeIndex = -1
            Else
                _selectedNodeIndex = ConfirmDriveSelection(TreeExporter.RootPath(0))
                If _selectedNodeIndex = 0 Then Exit Sub
            End If
        End If
        ' The status text is prepared before the thread exists, reusing startPath, and is shown
        ' once the thread is created.
        startPath = BuildStatusMessage(4, TreeExporter.DisplayMode)
        Utilities.MessageTitle = "ツリーの新規作成"
        EnterBusyState()
        TreeExporter.MaxDepth = 0
        ' Command is set to 0 before Start, so the worker sees it from its first step, and
        ' FinishPendingImport later checks that value.
        Utilities.WorkerThread = New System.Threading.Thread(AddressOf TreeExporter.ExecuteCommand)
        StatusLabel.Text = startPath
        ' The template is reset only when building a new file, not when overwriting.
        If _displayMode = 0 Then NorveRaFormat.LoadTemplate(0, True)
        TreeExporter.Command = 0
        Utilities.WorkerThread.Start()
    End Sub
    ''' <summary>
    ''' Takes the text built by the tree worker into the document and returns 0 on success or -1. On
    ''' success the document becomes untitled in the previous folder, with its pages rebuilt from
    ''' the flags in _clipboardIndex.
    ''' </summary>
    Private Function FinishPendingImport() As Integer
        Dim savedName As String
        ' Any command other than 0 is refused: the template backup is written, the output is
        ' dropped and -1 is returned.
        If TreeExporter.Command = 0 Then
            NorveRaFormat.SaveTemplateToBackup(1, False)
            CaptureSnapshot()
            ' The worker's output becomes the tree data and is cleared from the worker, so it is
            ' not used twice.
            NorveRaFormat.DataText = TreeExporter.OutputText
            TreeExporter.OutputText = ""
            savedName = Utilities.UntitledFileName
            NorveRaFormat.LoadTemplate(0, False)
            Utilities.UntitledFileName = "NorveRa(無題)"
            RebuildTrees()
            ' A zero SpareFlagA after the rebuild is taken as success; otherwise the old untitled
            ' name is restored and the tree data is cleared.
            If NorveRaFormat.SpareFlagA = 0 Then
                Utilities.DefaultNewPath = New FileInfo(Utilities.DefaultNewPath).DirectoryName
                If Utilities.DefaultNewPath(Utilities.DefaultNewPath.Length - 1) = NorveRaFormat.DirectorySeparator Then
                    Utilities.DefaultNewPath &= Utilities.UntitledFileName
                Else
                    Utilities.DefaultNewPath = Utilities.DefaultNewPath & CStr(NorveRaFormat.DirectorySeparator) & Utilities.UntitledFileName
                End If
                ' A fresh header is "1" followed by 255 spaces, the same 256 characters that a
                ' shared-memory payload carries.
                NorveRaFormat.HeaderBuffer = New StringBuilder("1" & New String(" "c, 255))
                NorveRaFormat.LoadTemplate(0, False)
                RebuildTabs(_clipboardIndex)
                Utilities.PendingIndex = 1
                TreeExporter.NoteText = ""
                Utilities.Options.IsDirty = 0
                SetDirtyState(False)
                Return 0
            Else
                Utilities.UntitledFileName = savedName
                NorveRaFormat.DataText = ""
                OnRefreshRequested(Nothing, Nothing)
                Return -1
            End If
        Else
            NorveRaFormat.SaveTemplateToBackup(1, True)
            TreeExporter.OutputText = ""
            MsgBox("doNew1: 0コマンドが使われていません", MsgBoxStyle.OkOnly)
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Bit 1 of flags replaces the pages with two untitled ones. Bit 2 reapplies colors and layout
    ''' and visits tabs 2, 1 and 0 in that order, ending on tab 0. Search settings are reset
    ''' afterwards.
    ''' </summary>
    Private Sub RebuildTabs(ByVal flags As Integer)
        Dim i As Integer
        With Utilities.Options
            MainTabs.SuspendLayout()
            If (flags And 1) = 1 Then
                .ClearAllPages()
                .InsertPage(-1, "0無題", "", "")
                .InsertPage(-1, "0無題", "", "")
                .IsDirty = 0
            End If
            ' Without bit 2 only the first tab is selected, with no per-tab refresh.
            If (flags And 2) = 2 Then
                .ApplyColorsToPages(7, 2)
                InitializeLayout()
                For i = 2 To 0 Step -1
                    MainTabs.SelectedIndex = i
                    OnNavigateForward(Nothing, Nothing)
                Next
            Else
                MainTabs.SelectedIndex = 0
            End If
            MainTabs.ResumeLayout()
        End With
        ' Clears the search pattern and its state so a search does not carry over into the rebuilt
        ' document.
        TreeSearchEngine.SearchPattern = ""
        TreeSearchEngine.SearchTarget = 5
        TreeSearchEngine.SearchFlags = 0
        TreeSearchEngine.InitialPageIndex = 0
        TreeSearchEngine.TraversalPhase = 0
        ResetView()
    End Sub
    ''' <summary>
    ''' Opens a file chosen in the dialog, or given as fileName, by mode. Mode 0 prompts to save and
    ''' loads here, 1 loads here without a prompt (startup), and 2 hands the file to another window.
    ''' </summary>
    Private Sub OpenDocumentDialog(ByVal mode As Integer, ByVal fileName As String)
        Dim result As Integer
        Dim path As String
        Dim previousName As String
        Dim currentDir As String
        ' Modes 0 and 1 record themselves in _closeAction, which is checked after loading.
        If mode <= 1 Then _closeAction = mode
        If mode = 0 AndAlso PromptToSaveChanges(3) = 0 Then Exit Sub
        currentDir = Environment.CurrentDirectory
        With ImportFileDialog
            previousName = .FileName
            ' The dialog opens in the folder of the untitled default path.
            If fileName.Length = 0 Then
                ' Cutting the untitled name leaves the folder with its trailing separator:
                ' "C:\Docs\NorveRa(無題)" gives "C:\Docs\".
                .InitialDirectory = Utilities.DefaultNewPath.Substring(0, Utilities.DefaultNewPath.Length - Utilities.UntitledFileName.Length)
                .FileName = ""
                If .ShowDialog() <> DialogResult.OK Then Exit Sub
                path = .FileName
            Else
                path = fileName
                .FileName = path
            End If
            ' In mode 2 a file that another window already shows is brought to the front instead
            ' of starting another process.
            If mode = 2 Then
                ' The current file is recognized by comparing the default path with the chosen
                ' path, ignoring letter case, while LoadState is 1.
                If Utilities.LoadState = 1 AndAlso Utilities.DefaultNewPath.ToUpper = path.ToUpper Then
                    MsgBox("現在開かれているファイルです", MsgBoxStyle.Information, "開く")
                Else
                    If TryActivateOpenedFile(path) = 1 Then Exit Sub
                    OpenInNewWindow(path)
                    Environment.CurrentDirectory = currentDir
                End If
            Else
                ' In mode 0 a file already open elsewhere closes this window with _closeAction -1
                ' after that window is activated.
                If mode = 0 AndAlso TryActivateOpenedFile(path) = 1 Then
                    _closeAction = -1
                    Me.Close()
                Else
                    Me.Cursor = Cursors.WaitCursor
                    result = LoadDocument(path)
                    Me.Cursor = Cursors.Default
                    ' On a zero result the dialog file name and current folder keep the values the
                    ' dialog left.
                    If result = 0 Then Exit Sub
                    ' Otherwise the dialog's previous file name and the process's current folder
                    ' are restored; a negative result is shown as an error code.
                    .FileName = previousName
                    Environment.CurrentDirectory = currentDir
                    If result < 0 Then Utilities.ShowError("ファイルの内容が不正です " & result.ToString)
                    ' A _closeAction of 2 is finished with ApplyDialogResult(1).
                    If _closeAction = 2 Then ApplyDialogResult(1)
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Starts another copy of the program with the file as its one command-line argument, which
    ''' ParseCommandLine reads in the new process.
    ''' </summary>
    Public Sub OpenInNewWindow(ByVal fileName As String)
        Try
            TreeSearchEngine.PrepareWindowFocus(1)
            ' The quotes keep a path such as "C:\My Docs\a.drb" as a single argument, so the new
            ' process still sees exactly two entries.
            Call Process.Start(Application.ExecutablePath, """" & fileName & """")
            StartPolling()
        Catch
            ' The pending activation is cleared when the process cannot be started, as in
            ' LaunchNewInstance.
            TreeSearchEngine.PendingActivation = 0
            MsgBox("新しいプロセスを起動できません", MsgBoxStyle.Exclamation, "新しいウィンドウでファイルを開く")
        End Try
    End Sub
End Class
