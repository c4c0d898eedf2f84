' Handles the main form's startup, shutdown and background-job lifecycle, plus a small history
' lookup, option flags and toolbar icons. OnFormLoad builds the context menus and registers
' FinishOperation and ShowProcessedCount as Utilities callbacks. EnterBusyState and ExitBusyState
' lock and unlock the UI around a job on Utilities.WorkerThread. The job can be cancelled through
' Esc, TenthMenuItem or closing the form, or it completes through FinishOperation, which branches
' on TreeExporter.Command. FindEntry and AppendDebugDump read the same three 20-slot ring buffers
' held in _historyA, _historyNames and _cellValues.
Partial Public Class MainForm
    Inherits Form

    '項目を検索する
    '   path:検索するパス名
    '   index:添え字の格納場所
    '   subset:サブセット
    Private Function FindEntry(ByRef path As String, ByRef index As Integer, ByVal subset As Integer) As Integer
        ' Each subset owns 20 name slots in _historyNames starting at subset*20, and 4 integers
        ' per slot in _cellValues starting at subset*80. _historyA holds a pair per subset: the
        ' newest slot index, then the number of used slots.
        Dim subPtr As Integer = subset * 20 * 4
        Dim pairIndex As Integer = subset * 2
        Dim addr As Integer = subset * 20
        Dim pos As Integer
        Dim newestSlot As Integer = _historyA(pairIndex)
        Dim usedCount As Integer = _historyA(pairIndex + 1)
        ' A newest index of -1 or less means the subset is empty. Only this early exit writes -1
        ' to index; a search that finds nothing returns -1 and leaves index untouched.
        If newestSlot <= -1 Then
            index = -1
            Return -1
        End If
        ' Walks from the newest entry backwards and wraps below slot 0. For example, newestSlot 2
        ' with usedCount 5 visits slots 2, 1, 0, 19 and 18, so the most recent match wins.
        For ic As Integer = 0 To usedCount - 1
            pos = newestSlot - ic
            If pos < 0 Then
                pos = pos + 20
            End If
            ' Empty names mark unused slots and are skipped without being compared.
            If _historyNames(pos + addr).Length() >= 1 Then
                If _historyNames(pos + addr) = path Then
                    ' On a match, the slot's fourth cell goes to index and its third cell is the
                    ' return value.
                    index = _cellValues(pos * 4 + subPtr + 3)
                    Return _cellValues(pos * 4 + subPtr + 2)
                End If
            End If
        Next
        Return -1
    End Function

    'その他設定　NODE:通常
    Private Sub SetPrimaryFlag(ByVal fsw As Integer)
        SetFlagBits(fsw, 1)
    End Sub

    'その他設定下位処理　NODE
    Private Sub SetFlagBits(ByVal fsw As Integer, ByVal mask As Integer)
        ' With -1, the toggle decision reads only element 0, then the result is applied to all
        ' three elements. For example, mask 2 with _tabFlags(0) = 3 turns fsw into 0 and clears
        ' bit 2 in every element. Values other than -1, 0 and 1 change nothing.
        If fsw = -1 Then
            If (_tabFlags(0) And mask) = 0 Then
                fsw = 1
            Else
                fsw = 0
            End If
        End If
        If fsw = 1 Then
            _tabFlags(0) = _tabFlags(0) Or mask
            _tabFlags(1) = _tabFlags(1) Or mask
            _tabFlags(2) = _tabFlags(2) Or mask
        ElseIf fsw = 0 Then
            _tabFlags(0) = _tabFlags(0) And (Not mask)
            _tabFlags(1) = _tabFlags(1) And (Not mask)
            _tabFlags(2) = _tabFlags(2) And (Not mask)
        End If
    End Sub

    'その他設定　NODE:オフライン
    Private Sub SetSecondaryFlag(ByVal fsw As Integer)
        SetFlagBits(fsw, 2)
    End Sub

    'ビュー設定　NODE
    Private Sub SetSelectedMode(ByVal fsw As Integer)
        Dim valid As Integer
        ' With -1, a zero _globalFlags becomes 1 and any nonzero value becomes 0.
        If fsw = -1 Then
            If _globalFlags = 0 Then
                fsw = 1
            Else
                fsw = 0
            End If
        End If
        ' Only 0 and 1 are stored; any other fsw leaves _globalFlags unchanged.
        Select Case fsw
            Case 1, 0
                valid = 1
            Case Else
                valid = 0
        End Select
        If valid <> 0 Then
            _globalFlags = fsw
        End If
    End Sub

    'テーブルの内容を出力する
    Private Sub AppendDebugDump()
        Dim subPtr, pairIndex, addr, newestSlot, usedCount, slotBase As Integer
        Dim buf As String = ""

        For subset As Integer = 0 To 2
            subPtr = subset * 20 * 4
            pairIndex = subset * 2
            addr = subset * 20
            newestSlot = _historyA(pairIndex)
            usedCount = _historyA(pairIndex + 1)
            ' An empty subset is reported with zero used slots, so only its header line is
            ' written.
            If newestSlot = -1 Then
                usedCount = 0
            End If
            buf = buf & "===== " & subset.ToString() & " =====" & vbCrLf
            If usedCount >= 1 Then
                ' Slots are listed newest first, from newestSlot down to 0, matching the order
                ' FindEntry searches in.
                For slot As Integer = newestSlot To 0 Step -1
                    slotBase = subPtr + slot * 4
                    buf = buf & slot.ToString() & "  " & _historyNames(addr + slot)
                    For i As Integer = 0 To 3
                        buf = buf & " " & _cellValues(slotBase + i).ToString()
                    Next
                    buf = buf & vbCrLf
                Next
                ' Only a full ring (all 20 slots used) has older entries above newestSlot. With
                ' newestSlot 2, the full order is 2, 1, 0, 19 … 3.
                If usedCount = 20 Then
                    For slot As Integer = 19 To newestSlot + 1 Step -1
                        slotBase = subPtr + slot * 4
                        buf = buf & slot.ToString() & "  " & _historyNames(addr + slot)
                        For i As Integer = 0 To 3
                            buf = buf & " " & _cellValues(slotBase + i).ToString()
                        Next
                        buf = buf & vbCrLf
                    Next
                End If
            End If
        Next
        ' The dump is appended to the first control on the fourth tab page rather than replacing
        ' its text.
        With MainTabs.TabPages(3).Controls(0)
            .Text = .Text & vbCrLf & buf
        End With
    End Sub

    '実行中の画面操作を制御する
    Private Sub EnterBusyState()
        ' Turns off every menu, toolbar and the tabs while a job runs. It shows TenthMenuItem,
        ' whose Click is handled by CancelOperation, so cancelling stays reachable. ExitBusyState
        ' reverses each of these settings.
        Me.Cursor = Cursors.WaitCursor
        Me.AllowDrop = False
        FileMenu.Enabled = False
        SelectionMenu.Enabled = False
        DropDownMenuItem01.Enabled = False
        MenuItem262.Enabled = False
        MenuItem342.Enabled = False
        MenuItem352.Enabled = False
        MenuItem362.Enabled = False
        SeventhMenuItem.Enabled = False
        TenthMenuItem.Visible = True
        MainTabs.Enabled = False
        SecondToolStrip.Enabled = False
        MainToolStrip.Enabled = False
        MainToolStrip2.Enabled = False
    End Sub

    '実行中の画面操作を制御する
    Private Sub ExitBusyState()
        FileMenu.Enabled = True
        SelectionMenu.Enabled = True
        DropDownMenuItem01.Enabled = True
        MenuItem262.Enabled = True
        MenuItem342.Enabled = True
        MenuItem352.Enabled = True
        MenuItem362.Enabled = True
        SeventhMenuItem.Enabled = True
        TenthMenuItem.Visible = False
        MainTabs.Enabled = True
        SecondToolStrip.Enabled = True
        MainToolStrip.Enabled = True
        MainToolStrip2.Enabled = True
        Me.AllowDrop = True
        Me.Cursor = Cursors.Default
    End Sub

    '実行中の中断処理
    Private Sub OnEscapeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim key As Integer
        ' Esc cancels only while a worker thread object exists; any other key, or no worker, does
        ' nothing.
        If Utilities.WorkerThread Is Nothing Then
            key = 0
        Else
            If e.KeyCode = Keys.Escape Then
                key = 1
            Else
                key = 0
            End If
        End If
        If key Then
            CancelOperation(Nothing, Nothing)
        End If
    End Sub

    'ESCキーで
    Private Sub CancelOperation(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TenthMenuItem.Click
        ' Acts only when the worker is in the Running state. The thread is suspended while the
        ' confirmation dialog is open so that the progress count shown does not change.
        If Utilities.WorkerThread Is Nothing Then
            Return
        End If
        '実行中
        If Utilities.WorkerThread.ThreadState = Threading.ThreadState.Running Then
            Try
                Utilities.WorkerThread.Suspend()
            Catch
                ' If the worker cannot be suspended, the cancel request is dropped.
                Return
            End Try
            If MessageBox.Show(TreeExporter.TextSuffix & vbCrLf & "処理件数=" & TreeExporter.ProgressCount.ToString("#,##0") & vbCrLf &
                "処理をキャンセルしますか？",
                "処理の中断",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Exclamation,
                MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                Try
                    ' MaxDepth is set to 1 before the abort. FinishOperation checks it right after
                    ' its Join and returns, so the cleanup done below is not repeated there.
                    ' Errors from resuming, aborting or joining the thread are swallowed.
                    TreeExporter.MaxDepth = 1
                    Utilities.WorkerThread.Resume()
                    Utilities.WorkerThread.Abort()
                    Utilities.WorkerThread.Join()
                Catch
                End Try
                ExitBusyState()
                TreeExporter.ResetOutputBuilder()
                TreeExporter.OmitFiles = 0
                TreeExporter.OmitDirectories = 0
                ClearDetailText()
                ' A cancelled Command 20 also releases the session trees. A cancelled Command 0
                ' saves the template backup instead.
                If TreeExporter.Command = 20 Then
                    ResetSession()
                End If
                '中断
                If TreeExporter.Command = 0 Then
                    NorveRaFormat.SaveTemplateToBackup(1, True)
                End If
            Else
                Try
                    ' Answering No lets the suspended worker continue.
                    Utilities.WorkerThread.Resume()
                Catch
                End Try
            End If
        End If

    End Sub

    'マルチスレッド処理により再開
    '   sw=-1 異常終了

    Public Sub FinishOperation(ByVal sw As Integer)

        Dim i, sb1, viewResult As Integer
        Dim savedHeader As String
        Dim savedState As FormWindowState
        Dim blockLength As Integer
        ' Waits for the worker to finish before touching any shared TreeExporter state.
        Utilities.WorkerThread.Join()
        ' MaxDepth 1 means the job was cancelled, and the cancelling code has already restored the
        ' UI.
        If TreeExporter.MaxDepth = 1 Then
            Return
        End If
        ExitBusyState()
        TreeExporter.ResetOutputBuilder()
        TreeExporter.OmitFiles = 0
        TreeExporter.OmitDirectories = 0
        ' sw = -1 reports failure. Any other sw is shown as the processed count in the message
        ' prefix.
        If sw = -1 Then
            'エラーのとき
            MsgBox(TreeExporter.StatusMessage, MsgBoxStyle.Critical, Utilities.MessageTitle)
            ClearDetailText()
            If TreeExporter.Command = 20 Then
                ResetSession()
            ElseIf TreeExporter.Command = 0 AndAlso _displayMode = 0 Then
                '中断
                NorveRaFormat.SaveTemplateToBackup(1, True)
            End If
            Return
        End If
        ' A negative ProgressCount leaves both the status label and the count line out of the
        ' message.
        If TreeExporter.ProgressCount >= 0 Then
            ShowProcessedCount(TreeExporter.ProgressCount)
            TreeExporter.TextPrefix = "処理件数=" & sw.ToString("#,##0") & vbCrLf & TreeExporter.TextPrefix
        End If
        TreeExporter.TextPrefix += "。"
        If TreeExporter.Command = 0 Then
            ' In display mode 1, the job output becomes NorveRaFormat.DataText and is applied
            ' through ApplyViewMode. A negative result ends the method without restoring the
            ' selection or showing a message.
            If _displayMode = 1 Then
                CaptureSelectionLabels()
                CaptureSnapshot()
                NorveRaFormat.DataText = TreeExporter.OutputText
                TreeExporter.OutputText = ""
                viewResult = ApplyViewMode(_selectedNodeIndex, _clipboardIndex)
                If viewResult < 0 Then
                    ClearDetailText()
                    Return
                End If
                RestoreSelection()
                ' The completion message is shown only while this form is active and not
                ' minimized.
                If Me.WindowState <> FormWindowState.Minimized AndAlso Form.ActiveForm Is Me Then
                    MsgBox(TreeExporter.TextPrefix, MsgBoxStyle.Information, Utilities.MessageTitle)
                End If
                ClearDetailText()
                Return
            End If
            sb1 = FinishPendingImport()
        ElseIf TreeExporter.Command = 10 Then
            If TreeExporter.IndentLevel = 1 Then
                ToolButton9.Enabled = False
                ' Swaps the root prefix of the output for LastRootPath, keeping the text after the
                ' old root.
                If TreeExporter.RootPath <> LastRootPath Then
                    TreeExporter.OutputText = LastRootPath & TreeExporter.OutputText.Substring(TreeExporter.RootPath.Length)
                    TreeExporter.RootPath = LastRootPath
                End If
                sb1 = TreeSearchEngine.FolderTree.SelectedNode.Text.LastIndexOf(NorveRaFormat.DirectorySeparator)
                ' The cut is used only when the last separator is neither the first nor the last
                ' character of the selected node text. For example, in a 10-character text with
                ' the separator at position 4, sb1 becomes 5; with the separator at 0 or 9, sb1
                ' becomes 0.
                If sb1 >= 1 AndAlso sb1 <= TreeSearchEngine.FolderTree.SelectedNode.Text.Length - 2 Then
                    sb1 = sb1 + 1
                Else
                    sb1 = 0
                End If
                ' Keeps the root and the next 3 characters, then drops sb1 characters before the
                ' rest of the path.
                TreeExporter.OutputText = TreeExporter.RootPath & TreeExporter.OutputText.Substring(TreeExporter.RootPath.Length, 3) & TreeExporter.OutputText.Substring(TreeExporter.RootPath.Length + 3 + sb1)
                ' Builds a fixed header in front of the path: "Dir31", 10 characters of
                ' HeaderBuffer starting at index 1, and 245 spaces.
                TreeExporter.OutputText = "Dir31" & NorveRaFormat.HeaderBuffer.ToString().Substring(1, 10) & New String(" "c, 245) & TreeExporter.OutputText
                blockLength = TreeExporter.OutputText.Length()
                ' The block is prefixed with its own length as 8 hex digits, counted before the
                ' prefix is added. A 300-character block gets "0000012C".
                TreeExporter.OutputText = blockLength.ToString("X8") & TreeExporter.OutputText
                WriteSharedMemory(TreeExporter.OutputText)
                sb1 = TreeExporter.OutputText.Length()
                TreeExporter.OutputText = ""
                ' The argument passes the full written length, which includes the 8-digit prefix
                ' (308, written "00000134", in the example), followed by this window's handle,
                ' each as 8 hex digits.
                OpenInNewWindow("-" & sb1.ToString("X8") & Me.Handle.ToInt32().ToString("X8"))
                ClearDetailText()
                Return
            End If
            '名称変更
            i = TreeSearchEngine.ActivePageIndex
            CaptureSelectionLabels()
            CaptureSnapshot()
            ' ErrorCount is held at 1 and HeaderText is saved and restored only for the duration
            ' of CommitPathEdit.
            TreeExporter.ErrorCount = 1
            savedHeader = TreeExporter.HeaderText
            sb1 = CommitPathEdit()
            TreeExporter.HeaderText = savedHeader
            TreeExporter.ErrorCount = 0
            ' A result of 0 restores the selection and returns to the tab that was active before.
            ' A result of 1 adds the "not changed" note to the message.
            If sb1 = 0 Then
                RestoreSelection()
                MainTabs.SelectedIndex = i
                TreeSearchEngine.FolderTree.Select()
            ElseIf sb1 = 1 Then
                '変更されない
                TreeExporter.TextPrefix += vbCrLf & "データは変更されませんでした。"
            End If
        ElseIf TreeExporter.Command = 20 Then
            sb1 = FinishMerge()
            ' A merge always ends with sb1 = 9, whatever FinishMerge returns.
            sb1 = 9
        ElseIf TreeExporter.Command = 30 Then
            sb1 = ApplyImportAction()
            ' A result of -9 returns without clearing the detail text. Any other negative result,
            ' or a negative _nextLevelOffset, clears it first.
            If sb1 = -9 Then
                Return
            ElseIf sb1 < 0 OrElse _nextLevelOffset < 0 Then
                ClearDetailText()
                Return
            End If
            sb1 = 9
        End If
        ' For any Command not handled above, sb1 keeps its default of 0, so this message and the
        ' result codes below only follow the branches that set sb1.
        If sb1 = -1 Then
            TreeExporter.TextPrefix = "申し訳ありません。" & vbCrLf & "当プログラムのバグでデータを変更できませんでした。"
        End If
        ' While automatic continuation is active, no message is shown. LeafCount is set to 2 when
        ' nothing was changed (sb1 = 1) and to 1 otherwise, and the tree is restored and expanded.
        If TreeExporter.LeafCount <> 0 Then
            '自動継続中なら終了
            ClearDetailText()
            If sb1 = 1 Then
                TreeExporter.LeafCount = 2
            Else
                TreeExporter.LeafCount = 1
            End If
            TreeSearchEngine.FolderTree.Select()
            RestoreAndExpandTree()
            Return
        End If
        'エラー表示
        If Me.WindowState <> FormWindowState.Minimized AndAlso Form.ActiveForm Is Me Then
            ' Code 9 gets no text box; minimizing and restoring the window is used in place of a
            ' message.
            If sb1 = 9 Then
                savedState = Me.WindowState
                Me.WindowState = FormWindowState.Minimized
                Me.WindowState = savedState
            Else
                Utilities.ShowInfo(TreeExporter.TextPrefix)
            End If
        End If
        ClearDetailText()
    End Sub

    '　終了時の後始末

    Private Sub ResetSession()
        ' Releases the source, target and result trees and the node data so that GC.Collect at the
        ' end can reclaim them.
        TreeExporter.SourceRoot = Nothing
        TreeExporter.TargetRoot = Nothing
        TreeExporter.ResultRoot = Nothing
        TreeExporter.NodeData = Nothing
        'status初期化
        TreeExporter.OutputText = ""
        TreeExporter.TargetText = ""
        NorveRaFormat.ResultText = ""
        TreeExporter.ResetOutputBuilder()
        TreeSearchEngine.SuppressSelectionEvents = 0
        IsBuildingNode = 0
        ' The view is refreshed and TreeOrder reset only when NoteText is non-empty.
        If TreeExporter.NoteText.Length > 0 Then
            NorveRaFormat.DataText = ""
            OnRefreshRequested(Nothing, Nothing)
            TreeExporter.TreeOrder = 0
        End If
        GC.Collect()
    End Sub

    'ダイヤログ表示の中断処理

    Public Sub ShowProcessedCount(ByVal sw As Integer)
        ' -1 asks whether to stop and records the answer as "Y" or "N" in StatusMessage. Any other
        ' value is shown as a formatted count, for example 12345 becomes 12,345.
        If sw = -1 Then
            If Utilities.ConfirmYesNo(TreeExporter.StatusMessage & vbCrLf & "処理を打ち切ります。", "デバッグ") = 1 Then
                TreeExporter.StatusMessage = "Y"
            Else
                TreeExporter.StatusMessage = "N"
            End If
        Else
            StatusDetailLabel.Text = "処理件数=" & sw.ToString("#,##0")
        End If
    End Sub

    'ウィンドウを閉じる時の処理

    Private Overloads Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim xc As String
        Dim hkey1 As Microsoft.Win32.RegistryKey = Nothing
        Dim jobRunning As Integer
        ' The cancel prompt appears only when a worker exists and is in the Running state.
        If Utilities.WorkerThread Is Nothing OrElse Utilities.WorkerThread.ThreadState <> Threading.ThreadState.Running Then
            jobRunning = 0
        Else
            jobRunning = 1
        End If
        If jobRunning Then
            Try
                Utilities.WorkerThread.Suspend()
            Catch
                ' If the worker cannot be suspended, closing is cancelled rather than risking a
                ' running job.
                e.Cancel = True
                Return
            End Try
            If MessageBox.Show("読み込み処理をキャンセルして終了しますか？",
                "新規読み込み",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Exclamation,
                MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                Try
                    Utilities.WorkerThread.Resume()
                Catch
                End Try
                ' Answering No resumes the job and keeps the form open.
                e.Cancel = True
                Return
            End If
            Try
                ' Same sequence as CancelOperation: MaxDepth 1 makes FinishOperation return early,
                ' then the UI is unlocked and partial output is discarded.
                TreeExporter.MaxDepth = 1
                Utilities.WorkerThread.Resume()
                Utilities.WorkerThread.Abort()
                Utilities.WorkerThread.Join()
            Catch
            End Try
            ExitBusyState()
            TreeExporter.ResetOutputBuilder()
            TreeExporter.OmitFiles = 0
            TreeExporter.OmitDirectories = 0
            ClearDetailText()
            If TreeExporter.Command = 20 Then
                ResetSession()
            End If
            '中断
            If TreeExporter.Command = 0 Then
                NorveRaFormat.SaveTemplateToBackup(1, True)
            End If
        End If
        RefreshSelection()
        ' _closeAction -1, set by a failed OnFormLoad, skips the save prompt. Otherwise a
        ' PromptToSaveChanges result of 0 keeps the form open.
        If _closeAction <> -1 AndAlso PromptToSaveChanges(1) = 0 Then
            e.Cancel = True
            Return
        End If
        If Not (ArrangerWindow Is Nothing) Then
            ArrangerWindow.Close()
        End If
        xc = CStr("SOFTWARE\MyProject\?".Chars("SOFTWARE\MyProject\?".Length - 1))
        ' The window bounds are written only when the last character of the key path is not "?".
        If xc = "?" Then
            Return
        End If

        ' Bounds are captured only in the Normal state, so closing while minimized or maximized
        ' keeps the previously stored location and size.
        If Me.WindowState = FormWindowState.Normal Then
            Utilities.WindowLocation = Me.Location
            Utilities.WindowSize = Me.Size
        End If
        hkey1 = Nothing
        Try
            hkey1 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\MyProject\?")
        Finally
        End Try
        If hkey1 Is Nothing Then
            MsgBox("1")
            Return
        End If
        ' The four values are written under the key created just above.
        hkey1.SetValue("LEFT", Utilities.WindowLocation.X)
        hkey1.SetValue("TOP", Utilities.WindowLocation.Y)
        hkey1.SetValue("WIDTH", Utilities.WindowSize.Width)
        hkey1.SetValue("HEIGHT", Utilities.WindowSize.Height)
    End Sub

    '起動時の処理
    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer


        FirstTabPage.Text = "1:ページ"
        SecondTabPage.Text = "2:ページ"
        ThirdTabPage.Text = "3:ページ"
        LinkToolbarMenuImages()
        BuildContextMenus()
        Utilities.Options = New PageEditor(MainTabs, Me, MenuItem342, MenuItem352)
        _contextMenuA = New System.Windows.Forms.ContextMenuStrip
        _arrangeMenu = New System.Windows.Forms.ContextMenuStrip
        _contextMenuC = New System.Windows.Forms.ContextMenuStrip
        _contextMenuD = New System.Windows.Forms.ContextMenuStrip
        _contextMenuE = New System.Windows.Forms.ContextMenuStrip
        _contextMenuF = New System.Windows.Forms.ContextMenuStrip
        _contextMenuG = New System.Windows.Forms.ContextMenuStrip
        'メニュー非表示チェックマーク
        _contextMenuA.ShowCheckMargin = True
        _contextMenuE.ShowCheckMargin = True
        _contextMenuE.ShowImageMargin = False
        _contextMenuA.ShowImageMargin = False
        _arrangeMenu.ShowImageMargin = False
        _contextMenuC.ShowImageMargin = True
        _contextMenuD.ShowImageMargin = True
        _arrangeMenu.ShowCheckMargin = True
        _contextMenuF.ShowImageMargin = False
        _arrangeMenu.ShowCheckMargin = True
        'Tbb_W
        _contextMenuD.Items.Clear()
        ' Twelve window-arrangement entries; each one's Tag and icon kind equal its position, 0
        ' through 11.
        Dim arrangeCaptions() As String = "前面へ(&0)|左(&1)|右(&2)|上(&3)|下(&4)|左上(&5)|右上(&6)|左下(&7)|右下(&8)|最大化(&9)|最小化(&S)|キャンセル(&C)".Split("|"c)
        i = 0
        For Each caption As String In arrangeCaptions
            Dim buf As String = caption
            Dim arrangeItem As System.Windows.Forms.ToolStripItem = _contextMenuD.Items.Add(buf, Nothing, AddressOf HandleTabMenuClick)
            arrangeItem.Image = CreateIcon(i)
            arrangeItem.Tag = i
            i = i + 1
        Next
        '実行開始の画面配置
        ActiveItem = MainToolStrip.Items.Add(_contextMenuD.Items(0).Image)
        ActiveItem.Name = "Tbb_W"
        ActiveItem.ToolTipText = "実行開始の画面配置|自画面配置"
        ActiveItem.Tag = 0
        With _contextMenuE.Items
            .Add("常にリストビュー側のフォルダにジャンプ(&1)", Nothing, AddressOf ToggleTabFlag)
            .Add("ノードのクリック時に直前の選択を再現(&2)", Nothing, AddressOf ToggleTabFlag)
            .Add("項目のクリック時に説明ボックスを選択(&3)", Nothing, AddressOf ToggleTabFlag)
        End With
        With _contextMenuF.Items
            .Add("Googleで検索(&1)", Nothing, AddressOf SearchWeb)
            .Add("Yahoo!で検索(&2)", Nothing, AddressOf SearchWeb)
        End With
        With _contextMenuG.Items
            .Add("メイン ツールバー (&1)", Nothing, AddressOf OnToggleModeOne)
            .Add("検索 ツールバー (&2)", Nothing, AddressOf OnToggleModeTwo)
            .Add("アウトライナー ツールバー (&3)", Nothing, AddressOf OnToggleModeFour)
            .Add("ステータスバー (&4)", Nothing, AddressOf OnToggleLeftMode)
        End With
        With _contextMenuA.Items
            .Clear()
            ' Thirteen entries; positions 3 and 5 are separators.
            .AddRange(New ToolStripItem() {
            New ToolStripMenuItem("タブページ(&T)"),
            New ToolStripMenuItem("ウィンドウ&(&W)"),
            New ToolStripMenuItem("自画面配置(&A)"),
            New ToolStripSeparator(),
            New ToolStripMenuItem("選択文字列の検索(&S)"),
            New ToolStripSeparator(),
            New ToolStripMenuItem("現在のページの設定(&P)"),
            New ToolStripMenuItem("バーの表示/非表示(&B)"),
            New ToolStripMenuItem("常に自画面の最前面表示(&1)"),
            New ToolStripMenuItem("メニューとすべてのバーを非表示(&2)"),
            New ToolStripMenuItem("メニューとすべてのバーの配置をリセット(&3)"),
            New ToolStripMenuItem("すべてのツールバーを上部一列に配置(&4)"),
            New ToolStripMenuItem("キャンセル(&C)")})
            i = 0
            For Each menuEntry As ToolStripItem In _contextMenuA.Items
                ' Position 7 opens the bar submenu. Positions 8 through 12 run RunToolMenuCommand,
                ' which receives the position through Tag.
                If i >= 7 Then
                    If i = 7 Then
                        DirectCast(_contextMenuA.Items(i), System.Windows.Forms.ToolStripMenuItem).DropDown = _contextMenuG
                    Else
                        AddHandler menuEntry.Click, AddressOf RunToolMenuCommand
                    End If
                End If
                menuEntry.Tag = i
                i = i + 1
            Next
            AddHandler _contextMenuA.Opening, AddressOf OnContextMenuOpening
            ' Positions 0, 1, 2, 4 and 6 open their own submenus instead of handling clicks.
            DirectCast(_contextMenuA.Items(0), System.Windows.Forms.ToolStripMenuItem).DropDown = _arrangeMenu
            DirectCast(_contextMenuA.Items(1), System.Windows.Forms.ToolStripMenuItem).DropDown = _contextMenuC
            DirectCast(_contextMenuA.Items(2), System.Windows.Forms.ToolStripMenuItem).DropDown = _contextMenuD
            DirectCast(_contextMenuA.Items(4), System.Windows.Forms.ToolStripMenuItem).DropDown = _contextMenuF
            DirectCast(_contextMenuA.Items(6), System.Windows.Forms.ToolStripMenuItem).DropDown = _contextMenuE
        End With
        ConfigureControlVisibility()
        ' The tooltip stays up for 10,000 ms and appears after 1 ms.
        _overflowToolTip.AutoPopDelay = 10000
        '直後に表示する
        _overflowToolTip.InitialDelay = 1
        RefreshTimer = New Timer
        RefreshTimer.Interval = 100
        AddHandler RefreshTimer.Tick, AddressOf OnPollTick
        ' Registers the completion and progress callbacks that Utilities invokes.
        Utilities.UpdatedHandler = AddressOf FinishOperation
        Utilities.ChangedHandler = AddressOf ShowProcessedCount
        Me.Cursor = Cursors.WaitCursor
        'ツリーにパス区切りを設定
        FolderTree2.PathSeparator = CStr(NorveRaFormat.DirectorySeparator)
        FolderTree.PathSeparator = CStr(NorveRaFormat.DirectorySeparator)
        ItemTree.PathSeparator = CStr(NorveRaFormat.DirectorySeparator)
        Utilities.Options.SetPageControls(New Control() {MainTabs, FolderTree2, FileListView, SearchTextBox, NameTextBox, FolderTree, DetailListView, SizeTextBox, PathTextBox, ItemTree, ItemsList, DateTextBox, CommentTextBox})
        Me.SuspendLayout()
        '初期スクリーン比設定
        ApplyWindowBounds(Utilities.WindowLocation, Utilities.WindowSize, 0)
        ViewMode = 0
        InitializeLayout()
        SwitchPane(1)
        ListSplit.ApplyFirstPane(1)
        ListSplit.ApplySecondPane(1)
        SwitchPane(2)
        TextSplit.ApplyFirstPane(1)
        TextSplit.ApplySecondPane(1)
        SwitchPane(0)
        FirstPaneSettings.ApplyFirstPane(1)
        FirstPaneSettings.ApplySecondPane(1)
        Try
            ' A failure while loading the initial document is recorded as _dragStartY = -1.
            ResetDocument(0)
        Catch
            _dragStartY = -1
        End Try

        Me.ResumeLayout()
        'マウスカーソルを初期化
        Me.Cursor = Cursors.Default
        ' On that failure, _closeAction -1 makes OnFormClosing skip the save prompt, and the form
        ' closes at once.
        If _dragStartY = -1 Then
            'エラー
            _closeAction = -1
            Me.Close()
        Else
            RefreshWindowTitle(-1)
        End If
    End Sub

    '拡張型16x16 Gadgetアイコンの作成
    '   kind:種別コード

    Public Function CreateIcon(ByVal kind As Integer) As System.Drawing.Bitmap
        ' Draws a 16x16 picture of the window placement that each arrangement entry stands for.
        Dim bm As New System.Drawing.Bitmap(16, 16)
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)
        Dim ws, hs, xs, ys As Integer
        ' Kind 11, the cancel entry, gets the new bitmap with nothing drawn on it.
        If kind = 11 Then
            g.Dispose()
            Return bm
        End If
        ' Kinds 1 to 4 (left, right, top, bottom) get a sky-blue background; all others get
        ' yellow.
        If kind >= 1 AndAlso kind <= 4 Then
            g.Clear(System.Drawing.Color.LightSkyBlue)
        Else
            g.Clear(System.Drawing.Color.Yellow)
        End If
        ' The defaults give an 8x8 top-left quarter, which kind 5 uses unchanged.
        xs = 0
        ys = 0
        ws = 8
        hs = 8
        If kind = 1 OrElse kind = 3 OrElse kind = 5 Then
            If kind = 3 Then
                '上
                ws = 16
            ElseIf kind = 1 Then
                '左
                hs = 16
            End If
        ElseIf kind = 2 OrElse kind = 4 OrElse kind = 8 Then
            ' Kinds 2, 4 and 8 start from the bottom-right quarter. Kind 4 widens it into the
            ' bottom half, and kind 2 heightens it into the right half.
            xs = 8
            ys = 8
            If kind = 4 Then
                '下
                xs = 0
                ws = 16
            ElseIf kind = 2 Then
                '右
                ys = 0
                hs = 16
            End If
        ElseIf kind = 0 Then
            ' Kind 0 is a centred 10x10 square covering pixels 3 to 12.
            xs = 3
            ys = 3
            ws = 10
            hs = 10
        ElseIf kind = 6 OrElse kind = 7 Then
            ' Kind 6 is the top-right quarter and kind 7 the bottom-left quarter.
            If kind = 6 Then
                '右上
                xs = 8
            Else
                ys = 8
            End If
        ElseIf kind = 9 Then
            ws = 16
            hs = 16
        ElseIf kind = 10 Then
            ' Kind 10 is a 3-pixel strip along the bottom edge, rows 13 to 15.
            ys = 13
            ws = 16
            hs = 3
        Else

            ' Any other kind reuses ToolButton1's image, shifted one pixel left.
            g.DrawImage(ToolButton1.Image, -1, 0)
            g.Dispose()
            Return bm
        End If
        g.FillRectangle(Brushes.OrangeRed, xs, ys, ws, hs)
        g.Dispose()
        Return bm
    End Function

End Class
