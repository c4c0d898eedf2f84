' Tracks the user's position across three tree-and-list tabs, handles inline text-box edits, and
' snapshots the tree data so a paste action can swap it back. TreeBeforeSelect, BeginEdit,
' CommitPendingEdit and OnEditorLeave share EditState and ViewMode: BeginEdit sets EditState to 1
' and ViewMode to 1 or 2, and the other three read both and reset them. ShowRegisterDialog copies
' dialog choices into TreeExporter, and BuildStatusMessage stores the completion and progress
' texts, before a worker thread runs command 10. CaptureSnapshot and CaptureSelection save
' DataText and node or list indexes into TreeExporter fields. OnRefreshRequested exchanges that
' saved copy with the live data, and ApplySelectionIndices reselects by index. CommitPathEdit
' writes edited text back into DataText, and CaptureSelectionLabels and RestoreSelection keep the
' selection by path across the rebuild.
Imports System.Text

Partial Public Class MainForm
    Inherits Form

#Region "変数の定義"

#End Region

#Region "LV_M処理付与の各処理関数"

    ''' <summary>
    ''' Runs before any of the three trees changes selection. Pages at index 3 and above are
    ''' ignored. If the cursor index or cursor kind of the active page differs from what was
    ''' confirmed, an entry for the current path is recorded. Any edit state is then settled, and
    ''' EditState is left at -1.
    ''' </summary>
    Private Sub TreeBeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles FolderTree.BeforeSelect, ItemTree.BeforeSelect, FolderTree2.BeforeSelect
        If (TreeSearchEngine.ActivePageIndex >= 3) Then
            Exit Sub
        End If

        ' Stays -1 when bit 0 of the page's tab flag is clear, or when character 2 of
        ' _activeControlName is neither 'o' nor 's'.
        Dim cursorKind As Integer = -1
        Dim currentPath As String

        ' Only bit 0 of the flag is tested. For example, a flag value of 3 gives 3 And 1 = 1, so
        ' the kind is computed.
        If ((_tabFlags(TreeSearchEngine.ActivePageIndex) And 1) = 1) Then
            Select Case _activeControlName(2)
                Case "o"c
                    ' The two sides swap the meaning of a '1' at character 7. On side 0 a '1'
                    ' gives kind 1, and on any other side it gives kind 2. Any other character
                    ' gives the opposite kind.
                    If (TreeSearchEngine.ViewState.ActiveSide = 0) Then
                        If (_activeControlName(7) = "1"c) Then
                            cursorKind = 1
                        Else
                            cursorKind = 2
                        End If
                    Else
                        If (_activeControlName(7) = "1"c) Then
                            cursorKind = 2
                        Else
                            cursorKind = 1
                        End If
                    End If
                Case "s"c
                    cursorKind = 4
            End Select
        End If

        'コントロールカーソルの変更有無の判定処理
        If (_confirmedIndexes(TreeSearchEngine.ActivePageIndex) <> _currentIndexes(TreeSearchEngine.ActivePageIndex)) OrElse (_bookmarkIndices(TreeSearchEngine.ActivePageIndex) <> cursorKind) Then
            ' A history entry is added only when a current path exists. With an empty path nothing
            ' is recorded, even if the index or kind changed.
            currentPath = GetCurrentPath()
            If (currentPath.Length <> 0) Then
                ' An unset index of -1 is raised to 0 before the call, so AddEntry never receives
                ' -1.
                If (_currentIndexes(TreeSearchEngine.ActivePageIndex) = -1) Then
                    _currentIndexes(TreeSearchEngine.ActivePageIndex) = 0
                End If
                AddEntry(currentPath, TreeSearchEngine.ActivePageIndex, _currentIndexes(TreeSearchEngine.ActivePageIndex), cursorKind)
            End If
        End If

        ' Returns before the reset at the end of the method, so an EditState of -2 outlives this
        ' event.
        If (EditState = -2) Then
            Exit Sub
        ElseIf (EditState = 2) Then
            ' ViewMode 1 means the edit was in the content box, so the pane is refreshed. Any
            ' other mode reactivates the list with -1 as the item argument.
            If (ViewMode = 1) Then
                RefreshCurrentPane()
                If (Utilities.ViewMode = 4) Then
                    StatusLabel.Text = "TreeView " + CStr(_logSequence) + "  set_FoldaDetail()"
                    _logSequence += 1
                End If
            Else
                ActivateListItem(-1)
                If (Utilities.ViewMode = 4) Then
                    StatusLabel.Text = "TreeView " + CStr(_logSequence) + "  set_FileDetail()"
                    _logSequence += 1
                End If
            End If
        End If
        ' Setting EditState to -1 tells a later OnEditorLeave that the selection change already
        ' settled the edit. That method then skips undoing the icon bump from BeginEdit.
        ViewMode = 0
        EditState = -1
    End Sub

    ''' <summary>
    ''' CommitPendingEdit runs first, so text typed in either box is stored while EditState and
    ''' ViewMode still describe the edit. A p_index of 0 means the content box and any other value
    ''' means the detail box. EditState and ViewMode always end at 0.
    ''' </summary>
    Private Sub OnEditorLeave(ByVal p_index As Integer)
        CommitPendingEdit()

        If (p_index = 0) Then
            If (EditState = 2) Then
                If (ViewMode = 1) Then
                    RefreshCurrentPane()
                    If (Utilities.ViewMode = 4) Then
                        StatusLabel.Text = "TBox_Leave " + CStr(_logSequence) + "  set_FoldaDetail()"
                        _logSequence += 1
                    End If
                Else
                    ' EditState 2 with a ViewMode other than 1 is treated as an inconsistent state
                    ' and is reported with a message box.
                    MsgBox("Error4026 TBox_1_1_Leave")
                End If
            End If
        Else
            If (EditState = 2) Then
                If (ViewMode = 2) Then
                    If (Utilities.ViewMode = 4) Then
                        StatusLabel.Text = "TBox_Leave " + CStr(_logSequence) + "  set_FileDetail()"
                        _logSequence += 1
                    End If
                    ' Each status write uses its own sequence number, so a diagnostic run shows
                    ' two consecutive numbers around the reactivation.
                    ActivateListItem(PendingItemIndex)
                    If (Utilities.ViewMode = 4) Then
                        StatusLabel.Text = "TBox_Leave " + CStr(_logSequence) + "  set_FileDetail()"
                        _logSequence += 1
                    End If
                Else
                    MsgBox("Error4039 TBox_1_2_Leave")
                End If
                ' Returns early because the pending item was reactivated, so its icon must not be
                ' decremented below.
                ViewMode = 0
                EditState = 0
                Exit Sub
            End If

            ' Reverses the ImageIndex += 1 that BeginEdit applied. The bounds check skips a
            ' PendingItemIndex of -1, or one past the current item count.
            If Not (EditState = -1) Then
                If (PendingItemIndex >= 0 AndAlso PendingItemIndex < TreeSearchEngine.ItemList.Items.Count) Then
                    TreeSearchEngine.ItemList.Items(PendingItemIndex).ImageIndex -= 1
                End If
            End If
        End If

        ViewMode = 0
        EditState = 0
    End Sub

    ''' <summary>
    ''' Stores the current text-box selection as an entry only while an edit is open (EditState 1 or
    ''' 2). It uses ContentBox for ViewMode 1 and DetailBox otherwise. The stored entry is keyed by
    ''' the current path, or by the path plus the selected file name.
    ''' </summary>
    Private Sub CommitPendingEdit()
        If (EditState <> 2 AndAlso EditState <> 1) Then
            Exit Sub
        End If

        Dim selectionStart As Integer
        Dim selectionLength As Integer
        Dim entryPath As String
        Dim tb As TextBox

        If (ViewMode = 1) Then
            tb = TreeSearchEngine.ContentBox
        Else
            tb = TreeSearchEngine.DetailBox
        End If
        selectionStart = tb.SelectionStart
        selectionLength = tb.SelectionLength

        entryPath = GetCurrentPath()
        If (entryPath.Length <> 0) Then

            ' In list mode the key becomes the folder path, one separator, and then the first
            ' selected item's text. For example, "root" with item "a.txt" becomes "root",
            ' separator, "a.txt". If nothing is selected the key is emptied, and no entry is
            ' inserted.
            If (ViewMode = 2) Then
                If (entryPath(entryPath.Length - 1) <> NorveRaFormat.DirectorySeparator) Then
                    entryPath += CStr(NorveRaFormat.DirectorySeparator)
                End If
                If (TreeSearchEngine.ItemList.SelectedItems.Count > 0) Then
                    entryPath += TreeSearchEngine.ItemList.SelectedItems(0).Text
                Else
                    entryPath = ""
                End If
            End If

            If (entryPath.Length <> 0) Then
                ' Passes -2 and -1 as the last two arguments, unlike the cursor entries added by
                ' AddEntry in TreeBeforeSelect.
                InsertEntry(entryPath, selectionStart, selectionLength, TreeSearchEngine.ActivePageIndex, -2, -1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens an edit: EditState becomes 1, and ViewMode becomes 1 for a p_int of 0 or 2 otherwise.
    ''' The box text is saved in _originalText.
    ''' </summary>
    Private Sub BeginEdit(ByVal p_int As Integer, ByVal tb As System.Windows.Forms.TextBox)
        Dim i_item As ListViewItem

        EditState = 1
        tb.SelectionStart = tb.SelectionStart
        tb.SelectionLength = tb.SelectionLength
        If (p_int = 0) Then
            ViewMode = 1
            _originalText = tb.Text
        Else
            ViewMode = 2
            _originalText = tb.Text
            ' Only a single selected item becomes the pending item. It is focused and its
            ' ImageIndex is raised by one, which OnEditorLeave later lowers again. With zero or
            ' several items selected, PendingItemIndex is -1 and no icon changes.
            If (TreeSearchEngine.ItemList.SelectedItems.Count = 1) Then
                PendingItemIndex = TreeSearchEngine.ItemList.SelectedItems(0).Index
                TreeSearchEngine.ItemList.Items(PendingItemIndex).Focused = True
                i_item = TreeSearchEngine.ItemList.Items(PendingItemIndex)
                i_item.ImageIndex += 1
            Else
                PendingItemIndex = -1
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Resolves the selected folder, shows RenewalDialog, and starts the chosen rebuild. A nonzero
    ''' ExportDepth stops it before the dialog. The job runs on a worker thread only when the dialog
    ''' is not cancelled and its CheckedOption is nonzero.
    ''' </summary>
    Private Sub ShowRegisterDialog(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchItem.Click
        RefreshSelection()
        TreeSearchEngine.FolderTree.Select()
        LastRootPath = ResolveSelectionText()

        If (TreeExporter.ExportDepth <> 0) Then
            Exit Sub
        End If

        Dim s_path As String = ExpandDrivePath(LastRootPath)
        ' Both flags are forced to 1 here, so the two protect checkboxes always open checked,
        ' whatever was chosen last time.
        TreeExporter.ShowUnmatched = 1
        TreeExporter.ShowMatched = 1

        Dim dialog As New RenewalDialog()
        With dialog
            .TopMost = TopMost
            ' IsRenewMode follows whether the expanded path exists on disk, and the same flag
            ' selects the label suffix in BuildNodeLabel.
            .IsRenewMode = Utilities.DirectoryExists(s_path)
            .FolderLabel.Text = BuildNodeLabel(s_path, .IsRenewMode)
            .InfoTextBox.Text = s_path
            .ProtectOneLevelCheck.Checked = (TreeExporter.ShowUnmatched = 1)
            .ProtectAllLevelsCheck.Checked = (TreeExporter.ShowMatched = 1)
            .ShowDialog()
            If (.DialogResult = DialogResult.Cancel) Then
                .Dispose()
            Else
                ' Only a Yes result sets OmitDirectories to 1 later. Any other result that is not
                ' Cancel leaves it at 0.
                Dim i_yes As Integer = 0
                If (.DialogResult = DialogResult.Yes) Then
                    i_yes = 1
                End If

                ' SelectedTabKind and CheckedOption are read while the dialog is still alive. They
                ' then drive BuildStatusMessage after Dispose.
                Dim i_newIndex As Integer = .SelectedTabKind
                Dim checkedOption As Integer = .CheckedOption
                If (checkedOption = 0) Then
                    .Dispose()
                Else
                    If (.RenewSortNodesCheck.Checked = True) Then
                        TreeExporter.PreferLeft = 1
                    Else
                        TreeExporter.PreferLeft = 0
                    End If

                    TreeExporter.ExpandLeft = .ExtractDescribedFoldersOnlyCheck.Checked
                    TreeExporter.ExpandRight = .ExtractDescribedFilesOnlyCheck.Checked
                    TreeExporter.MarkNewNodes = .ExtractNoSubfolderCheck.Checked
                    TreeExporter.UseCollapsedPaths = .FileRenewLimitDescribedCheck.Checked
                    TreeExporter.SkipEmptyFolders = .FileDeleteSkipDescribedCheck.Checked
                    TreeExporter.SkipHiddenItems = .KeepNotedFilesCheck.Checked
                    TreeExporter.FilterActive = .FileDeleteAllFoldersCheck.Checked
                    If (.OutputNewWindowCheck.Checked = True) Then
                        TreeExporter.IndentLevel = 1
                    Else
                        TreeExporter.IndentLevel = 0
                    End If
                    If (.ProtectOneLevelCheck.Checked = True) Then
                        TreeExporter.ShowUnmatched = 1
                    Else
                        TreeExporter.ShowUnmatched = 0
                    End If
                    If (.ProtectAllLevelsCheck.Checked = True) Then
                        TreeExporter.ShowMatched = 1
                    Else
                        TreeExporter.ShowMatched = 0
                    End If

                    ' Every checkbox value has already been copied into TreeExporter, so nothing
                    ' is read from the dialog after this point.
                    .Dispose()

                    Me.Select()

                    TreeExporter.RootPath = s_path
                    TreeExporter.OmitFiles = 0
                    TreeExporter.OmitDirectories = i_yes
                    TreeExporter.SkipChildren = 0
                    Dim s_bottom_message_str As String
                    ' This call also stores ViewMode, DisplayMode, TextPrefix and TextSuffix on
                    ' TreeExporter. It must therefore run before the worker starts.
                    s_bottom_message_str = BuildStatusMessage(i_newIndex, checkedOption)
                    Utilities.MessageTitle = "ツリーの再構築"
                    EnterBusyState()
                    TreeExporter.MaxDepth = 0
                    Utilities.WorkerThread = New System.Threading.Thread(AddressOf TreeExporter.ExecuteCommand)
                    StatusLabel.Text = s_bottom_message_str
                    ' Command is assigned before Start, so ExecuteCommand already sees 10 when the
                    ' thread begins.
                    TreeExporter.Command = 10
                    Utilities.WorkerThread.Start()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the dialog caption: the quoted folder name, followed by a suffix saying whether the
    ''' folder exists. For example, an existing folder gives the prefix, the quoted name, and
    ''' "(実在しています)".
    ''' </summary>
    Public Function BuildNodeLabel(ByVal p_path As String, ByVal p_exists As Boolean) As String
        Dim temp_str As String = "ノード(フォルダ)=" + Utilities.QuoteDirectoryName(p_path)
        If (p_exists) Then
            temp_str += "(実在しています)"
        Else
            temp_str += "(実在していません)"
        End If
        Return temp_str
    End Function

    ''' <summary>
    ''' Maps an execute kind (1 to 8) and a label option to Japanese texts. TextPrefix receives the
    ''' past-tense "done" text and TextSuffix the progressive "running" text. The return value is
    ''' the running text plus the Esc hint. For example, kind 2 with label 1 gives subject "ファイル",
    ''' the prefix "ファイルを更新しました" and the return "ファイルを更新しています Escキーで中断できます".
    ''' </summary>
    Private Function BuildStatusMessage(ByVal i_ExecuteKind As Integer, ByVal i_LabelName As Integer) As String
        TreeExporter.ViewMode = i_ExecuteKind
        TreeExporter.DisplayMode = i_LabelName
        Dim runningMessage As String = Nothing
        Dim subject As String = Nothing
        ' An unmatched label leaves subject as Nothing, which VB string concatenation treats as
        ' empty, so only the fixed wording remains. An unmatched kind leaves runningMessage
        ' Nothing, so the return is just the Esc hint.
        Select Case i_ExecuteKind
            Case 1
                Select Case i_LabelName
                    Case 1
                        subject = "ファイル"
                    Case 2
                        subject = "フォルダ"
                    Case 3
                        subject = "フォルダ"
                    Case 4
                        subject = "ファイルとフォルダ"
                    Case 5
                        subject = "ファイルとフォルダ"
                End Select
                ' Kind 1 builds the prefix from the "未登録の" part before the running tail is
                ' appended. The two texts therefore share the same start.
                runningMessage = "未登録の" + subject
                TreeExporter.TextPrefix = runningMessage + "を追加しました"
                runningMessage += "をツリーに追加登録しています"
            Case 2
                Select Case i_LabelName
                    Case 1
                        subject = "ファイル"
                    Case 2
                        subject = "フォルダ"
                    Case 3
                        subject = "フォルダ"
                    Case 4
                        subject = "ファイルとフォルダ"
                    Case 5
                        subject = "ファイルとフォルダ"
                    Case 6
                        subject = "ファイルとフォルダ"
                    Case 7
                        subject = "ファイルとフォルダ"
                End Select
                TreeExporter.TextPrefix = subject + "を更新しました"
                runningMessage = subject + "を更新しています"
            Case 3
                Select Case i_LabelName
                    Case 1
                        subject = "実在しないファイル"
                    Case 2
                        subject = "実在しないフォルダ"
                    Case 3
                        subject = "実在しないフォルダとファイル"
                    Case 4
                        subject = "ファイル"
                    Case 5
                        subject = "2階層以上のフォルダ"
                    Case 6
                        subject = "ファイルとフォルダ"
                End Select
                TreeExporter.TextPrefix = subject + "を削除しました"
                runningMessage = subject + "をツリーから削除しています"
            Case 4
                Select Case i_LabelName
                    Case 1
                        subject = "単一ノードだけの"
                    Case 2
                        subject = "フォルダだけで構成される"
                    Case 3
                        subject = "フォルダとファイルで構成される"
                    Case 4
                        subject = "ファイルだけの1階層"
                    Case 5
                        subject = "フォルダだけの1階層"
                    Case 6
                        subject = "フォルダとファイルの1階層"
                End Select
                TreeExporter.TextPrefix = subject + "ツリーを新規に作成しました"
                runningMessage = subject + "ツリーを新規に作成しています"
            Case 5
                Select Case i_LabelName
                    Case 1
                        subject = "フォルダと説明付きのファイルを持つ"
                    Case 2
                        subject = ""
                    Case 3
                        subject = "ファイルを持つ"
                End Select
                ' Kind 5 always prefixes "説明付きの". Label 2 adds nothing further, giving
                ' "説明付きのフォルダを抽出しています".
                subject = "説明付きの" + subject
                TreeExporter.TextPrefix = subject + "フォルダを抽出しました"
                runningMessage = subject + "フォルダを抽出しています"
            Case 6
                Select Case i_LabelName
                    Case 1
                        subject = "説明付き"
                    Case 2
                        subject = "説明なし"
                    Case 3
                        subject = "実在しない"
                    Case 4
                        subject = "実在する未登録の"
                End Select
                TreeExporter.TextPrefix = subject + "ファイルを抽出しました"
                runningMessage = subject + "ファイルを抽出しています"
            Case 7
                Select Case i_LabelName
                    Case 1
                        subject = "未登録ファイルを追加"
                        ' Reads UseCollapsedPaths, which ShowRegisterDialog sets from its checkbox
                        ' before calling here. A folder qualifier is added to the message only
                        ' when it is True.
                        If (TreeExporter.UseCollapsedPaths = True) Then
                            subject = "説明付きフォルダに" + subject
                        End If
                    Case 2
                        subject = "実在しないファイルを削除"
                        If (TreeExporter.UseCollapsedPaths = True) Then
                            subject = "説明付きフォルダから" + subject
                        End If
                    ' Labels 3 and 4 produce the same message.
                    Case 3, 4
                        subject = "ファイルを更新"
                        If (TreeExporter.UseCollapsedPaths = True) Then
                            subject = "説明付きフォルダに置かれた" + subject
                        End If
                End Select
                TreeExporter.TextPrefix = subject + "しました"
                runningMessage = subject + "しています"
            Case 8
                Select Case i_LabelName
                    Case 1
                        subject = "実在しない"
                    Case 2
                        subject = "説明のない"
                    Case 3
                        subject = "説明付きの"
                    Case 4
                        subject = "すべての登録済み"
                End Select
                TreeExporter.TextPrefix = subject + "ファイルを削除しました"
                runningMessage = subject + "ファイルを削除しています"
        End Select
        TreeExporter.TextSuffix = runningMessage
        Return runningMessage + " Escキーで中断できます"
    End Function

    ''' <summary>
    ''' Saves the live data as the swap copy used by OnRefreshRequested. Nothing is saved when
    ''' ErrorCount is -1 or 1, or while a node is being built. When the second tree is empty or
    ''' DataText is empty, NoteText is cleared, which marks "no saved copy".
    ''' </summary>
    Public Sub CaptureSnapshot()
        If (TreeExporter.ErrorCount = -1) Then
            Exit Sub
        ElseIf (TreeExporter.ErrorCount = 1) Then
            Exit Sub
        End If
        If IsBuildingNode <> 0 Then
            Exit Sub
        End If

        If (FolderTree2.GetNodeCount(False) = 0 OrElse NorveRaFormat.DataText.Length = 0) Then
            TreeExporter.NoteText = ""
        Else
            ' Besides the text, the pending index, load state, first header character and active
            ' page are stored. These are exactly the values OnRefreshRequested writes back into
            ' the live fields.
            TreeExporter.NoteCount = 0
            TreeExporter.NoteText = NorveRaFormat.DataText
            TreeExporter.RowCount = Utilities.PendingIndex
            TreeExporter.ColumnCount = Utilities.LoadState
            TreeExporter.HeaderChar = NorveRaFormat.HeaderBuffer(0)
            TreeExporter.WidthLimit = TreeSearchEngine.ActivePageIndex
            NorveRaFormat.SaveTemplateToSecondary(0, False)

            ' Selection indexes are captured only together with a saved text, so a cleared
            ' NoteText never carries a stale selection.
            CaptureSelection()
        End If
    End Sub

    ''' <summary>
    ''' Records the selection as node tag indexes and list positions. OnRefreshRequested copies
    ''' these fields: IndentWidth to SecondMarker, PaddingWidth to TotalRows, GapSize to
    ''' TotalColumns, SpacerCount to MarkerCount and FirstMarker to DepthCounter. It also copies
    ''' NestingLevel, SiblingCount and ChildCount to LeafTotal, BranchTotal and FolderTotal.
    ''' RestoreCurrentSelection then passes them to ApplySelectionIndices in that order.
    ''' </summary>
    Private Sub CaptureSelection()
        Dim cpy_node As TreeNode
        cpy_node = FolderTree2.SelectedNode
        TreeExporter.IndentWidth = DirectCast(cpy_node.Tag, NodeTag).Index

        ' For each secondary tree, both the root's tag index and the selected node's tag index are
        ' stored. Both are 0 when nothing is selected.
        cpy_node = FolderTree.SelectedNode
        If (cpy_node IsNot Nothing) Then
            TreeExporter.PaddingWidth = DirectCast(FolderTree.Nodes(0).Tag, NodeTag).Index
            TreeExporter.GapSize = DirectCast(cpy_node.Tag, NodeTag).Index
        Else
            TreeExporter.PaddingWidth = 0
            TreeExporter.GapSize = 0
        End If

        cpy_node = ItemTree.SelectedNode
        If (cpy_node IsNot Nothing) Then
            TreeExporter.SpacerCount = DirectCast(ItemTree.Nodes(0).Tag, NodeTag).Index
            TreeExporter.FirstMarker = DirectCast(cpy_node.Tag, NodeTag).Index
        Else
            TreeExporter.SpacerCount = 0
            TreeExporter.FirstMarker = 0
        End If

        ' -1 marks a list with no selection. SelectListIndex ignores it on restore.
        TreeExporter.NestingLevel = -1
        TreeExporter.SiblingCount = -1
        TreeExporter.ChildCount = -1

        If (FileListView.SelectedIndices.Count > 0) Then
            TreeExporter.NestingLevel = FileListView.SelectedIndices(0)
        End If
        If (DetailListView.SelectedIndices.Count > 0) Then
            TreeExporter.SiblingCount = DetailListView.SelectedIndices(0)
        End If
        If (ItemsList.SelectedIndices.Count > 0) Then
            TreeExporter.ChildCount = ItemsList.SelectedIndices(0)
        End If
    End Sub

    ''' <summary>
    ''' Records the selection as node paths and item captions instead of indexes, so
    ''' RestoreSelection can find it again after the trees are rebuilt. Unlike CaptureSnapshot, an
    ''' ErrorCount of -1 does not stop it.
    ''' </summary>
    Public Sub CaptureSelectionLabels()
        If (TreeExporter.ErrorCount = 1) Then
            Exit Sub
        End If
        If IsBuildingNode <> 0 Then
            Exit Sub
        End If

        TreeExporter.HeaderText = BuildNodePath(FolderTree2.SelectedNode, False)

        TreeExporter.FooterText = ""
        TreeExporter.SeparatorText = ""
        TreeExporter.QuoteText = ""
        TreeExporter.EscapeText = ""

        If (FolderTree.GetNodeCount(False) > 0) Then
            TreeExporter.FooterText = BuildNodePath(FolderTree.Nodes(0), True)
            TreeExporter.SeparatorText = BuildNodePath(FolderTree.SelectedNode, True)
            ' An empty selected path falls back to the root path, so the restore step always has a
            ' path for this tree.
            If (TreeExporter.SeparatorText.Length = 0) Then
                TreeExporter.SeparatorText = TreeExporter.FooterText
            End If
        End If

        If (ItemTree.GetNodeCount(False) > 0) Then
            TreeExporter.QuoteText = BuildNodePath(ItemTree.Nodes(0), True)
            TreeExporter.EscapeText = BuildNodePath(ItemTree.SelectedNode, True)
            If (TreeExporter.EscapeText.Length = 0) Then
                TreeExporter.EscapeText = TreeExporter.QuoteText
            End If
        End If

        ' -1 indexes and empty captions mark lists with nothing selected. SelectListItemByName
        ' raises a negative index to 0.
        TreeExporter.FileTotal = -1
        TreeExporter.HiddenTotal = -1
        TreeExporter.LinkTotal = -1

        TreeExporter.LabelA = ""
        TreeExporter.LabelB = ""
        TreeExporter.ExtensionText = ""

        If (FileListView.SelectedIndices.Count > 0) Then
            TreeExporter.FileTotal = FileListView.SelectedIndices(0)
            TreeExporter.LabelA = FileListView.SelectedItems(0).Text
        End If

        If (DetailListView.SelectedIndices.Count > 0) Then
            TreeExporter.HiddenTotal = DetailListView.SelectedIndices(0)
            TreeExporter.LabelB = DetailListView.SelectedItems(0).Text
        End If

        If (ItemsList.SelectedIndices.Count > 0) Then
            TreeExporter.LinkTotal = ItemsList.SelectedIndices(0)
            TreeExporter.ExtensionText = ItemsList.SelectedItems(0).Text
        End If

    End Sub

#Region "バッグアップしたデータをGUIセットする"
    ''' <summary>
    ''' Reapplies the paths and captions saved by CaptureSelectionLabels: tab 0 from HeaderText, tab
    ''' 1 from FooterText and SeparatorText, tab 2 from QuoteText and EscapeText. _expandFlags is
    ''' zeroed and layout suspended during the restore, and both are returned afterwards.
    ''' </summary>
    Private Sub RestoreSelection()
        Dim i_MasterState As Integer
        Dim node_D2 As TreeNode

        If (TreeExporter.ErrorCount = 1) Then
            Exit Sub
        ElseIf (IsBuildingNode > 0) Then
            Exit Sub
        End If

        _dirMapIndices(0) = 0
        _dirMapIndices(1) = 0
        _dirMapIndices(2) = 0

        '初期化
        If (TreeExporter.HeaderText Is Nothing) Then
            ' A HeaderText of Nothing means nothing was captured. All five paths are set to empty,
            ' so every path branch below is skipped.
            TreeExporter.HeaderText = ""
            TreeExporter.FooterText = ""
            TreeExporter.SeparatorText = ""
            TreeExporter.QuoteText = ""
            TreeExporter.EscapeText = ""
        End If

        If (FolderTree2.GetNodeCount(False) = 0) Then
            Exit Sub
        End If

        Dim savedExpandFlags As Integer = _expandFlags
        _expandFlags = 0

        MainTabs.SuspendLayout()
        'treeview
        If (TreeExporter.HeaderText <> "") Then
            FolderTree2.BeginUpdate()
            MainTabs.SelectedIndex = 0
            TreeSearchEngine.FolderTree.Select()
            ' ResolveDepth clears PreviousRoot, then lets RefreshTree set it. A depth of 3, or of
            ' 1 or less, falls back to the first root of FolderTree2.
            i_MasterState = ResolveDepth(TreeExporter.HeaderText)
            If (i_MasterState = 3 OrElse i_MasterState <= 1) Then
                TreeExporter.PreviousRoot = FolderTree2.Nodes(0)
            End If

            ' Clearing first makes the next assignment a real change, even when PreviousRoot was
            ' already the selected node.
            TreeSearchEngine.FolderTree.SelectedNode = Nothing
            TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.PreviousRoot
            RefreshTreeSelection(Nothing, Nothing)
            If (TreeExporter.PreviousRoot Is FolderTree2.Nodes(0)) Then
                TreeExporter.PreviousRoot.Expand()
            End If
            TreeSearchEngine.FolderTree.EndUpdate()
        End If

        ' Runs even when HeaderText is empty. It then uses FileTotal and LabelA against whatever
        ' FileListView currently shows.
        SelectListItemByName(FileListView, TreeExporter.FileTotal, TreeExporter.LabelA)

        If (TreeExporter.FooterText <> "") Then
            ' The root path decides the base node (3 means the FolderTree2 root). The selected
            ' path is resolved next and replaces PreviousRoot, whose tag index then locates the
            ' node inside FolderTree.
            i_MasterState = ResolveDepth(TreeExporter.FooterText)
            node_D2 = TreeExporter.PreviousRoot
            If (i_MasterState = 3) Then
                node_D2 = FolderTree2.Nodes(0)
            End If

            If (TreeExporter.SeparatorText <> "" AndAlso node_D2 IsNot Nothing) Then
                i_MasterState = ResolveDepth(TreeExporter.SeparatorText)
                ' If the second resolve found nothing, the base node itself becomes the node to
                ' select.
                If (TreeExporter.PreviousRoot Is Nothing) Then
                    TreeExporter.PreviousRoot = node_D2
                End If
                ShowNodeInTab2(node_D2, 0)
                node_D2 = FindNodeInView(FolderTree, DirectCast(TreeExporter.PreviousRoot.Tag, NodeTag).Index)
                If (node_D2 IsNot Nothing) Then
                    FolderTree.SelectedNode = node_D2
                    node_D2.EnsureVisible()
                End If
                'listview
                If (i_MasterState >= 4) Then
                    MainTabs.SelectedIndex = 1
                    SelectListItemByName(DetailListView, TreeExporter.HiddenTotal, TreeExporter.LabelB)
                End If
            End If
        End If

        If (TreeExporter.QuoteText <> "") Then
            ' Same sequence as for tab 1, applied to ItemTree, ShowNodeInTab3 and ItemsList on tab
            ' 2.
            i_MasterState = ResolveDepth(TreeExporter.QuoteText)
            node_D2 = TreeExporter.PreviousRoot
            If (i_MasterState = 3) Then
                node_D2 = FolderTree2.Nodes(0)
            End If

            If (TreeExporter.EscapeText <> "" AndAlso node_D2 IsNot Nothing) Then
                i_MasterState = ResolveDepth(TreeExporter.EscapeText)
                If (TreeExporter.PreviousRoot Is Nothing) Then
                    TreeExporter.PreviousRoot = node_D2
                End If
                ShowNodeInTab3(node_D2, 0)
                node_D2 = FindNodeInView(ItemTree, DirectCast(TreeExporter.PreviousRoot.Tag, NodeTag).Index)
                If (node_D2 IsNot Nothing) Then
                    ItemTree.SelectedNode = node_D2
                    node_D2.EnsureVisible()
                End If
                'listview
                If (i_MasterState >= 4) Then
                    MainTabs.SelectedIndex = 2
                    SelectListItemByName(ItemsList, TreeExporter.LinkTotal, TreeExporter.ExtensionText)
                End If
            End If
        End If

        _expandFlags = savedExpandFlags
        MainTabs.SelectedIndex = 0
        MainTabs.ResumeLayout()
    End Sub
#End Region

    ''' <summary>
    ''' Returns 0 without touching the tree when the last separator is missing or at index 0 or 1.
    ''' For example, an index of -1 gives 0 and sets MergeMode to 0. Otherwise RefreshTree runs on
    ''' the path and the MergeMode it leaves is returned. Callers rely on PreviousRoot being cleared
    ''' first.
    ''' </summary>
    Private Function ResolveDepth(ByVal p_path As String) As Integer
        TreeExporter.PreviousRoot = Nothing
        Dim i_pos As Integer = p_path.LastIndexOf(NorveRaFormat.DirectorySeparator)
        If Not (i_pos > 1) Then
            MergeMode = 0
            Return 0
        Else
            RefreshTree(p_path)
            Return MergeMode
        End If
    End Function

    ''' <summary>
    ''' Selects an item by its expected index, checking the caption without regard to case. It tries
    ''' the index itself, then the item after it, then the item before it, and only then scans the
    ''' whole list. If no caption matches, the clamped index is still selected.
    ''' </summary>
    Private Sub SelectListItemByName(ByVal targetList As ListView, ByVal itemIndex As Integer, ByVal p_caption As String)
        Dim i_next As Integer
        Dim i_prev As Integer
        Dim i As Integer

        ' The index is clamped into 0 to count-1, and i_next or i_prev becomes -1 at an edge. For
        ' example, with 5 items and index 7, the index becomes 4, i_next -1 and i_prev 3.
        If (itemIndex < 0) Then
            itemIndex = 0
        End If
        i_prev = 0
        i_next = targetList.Items.Count - 1
        If (i_next = -1) Then
            Exit Sub
        End If

        If (i_next <= itemIndex) Then
            itemIndex = i_next
            i_next = -1
        Else
            i_next = itemIndex + 1
        End If
        If (i_prev >= itemIndex) Then
            itemIndex = i_prev
            i_prev = -1
        Else
            i_prev = itemIndex - 1
        End If

        p_caption = p_caption.ToUpper()
        ' With a single item both neighbours are -1. They are equal, so no caption check happens
        ' and item 0 is selected.
        If (i_prev <> i_next) Then
            If (targetList.Items(itemIndex).Text.ToUpper() <> p_caption) Then
                If (i_next <> -1 AndAlso targetList.Items(i_next).Text.ToUpper() = p_caption) Then
                    itemIndex = i_next
                ElseIf (i_prev <> -1 AndAlso targetList.Items(i_prev).Text.ToUpper() = p_caption) Then
                    itemIndex = i_prev
                Else
                    i_next = targetList.Items.Count - 1
                    ' The full scan needs at least three items, because with two items the
                    ' neighbour checks already cover both.
                    If (i_next > 1) Then
                        For i = 0 To i_next
                            If (targetList.Items(i).Text.ToUpper() = p_caption) Then
                                itemIndex = i
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        targetList.SelectedItems.Clear()
        targetList.Items(itemIndex).Selected = True
        targetList.FocusedItem = targetList.Items(itemIndex)
        EnsureItemVisible(targetList.Items(itemIndex))
    End Sub

    ''' <summary>
    ''' Restores the selection from the stored header fields: HexFieldValues 15 to 19 for the node
    ''' offsets and 12 to 14 for the three lists.
    ''' </summary>
    Private Sub RestoreDefaultSelection()
        ApplySelectionIndices(NorveRaFormat.HexFieldValues(15), NorveRaFormat.HexFieldValues(16), NorveRaFormat.HexFieldValues(17), NorveRaFormat.HexFieldValues(18), NorveRaFormat.HexFieldValues(19), NorveRaFormat.HexFieldValues(12), NorveRaFormat.HexFieldValues(13), NorveRaFormat.HexFieldValues(14))
    End Sub

    ''' <summary>
    ''' Reselects by numbers instead of paths: each offset finds a node through FindNodeByOffset,
    ''' and each node index is looked up in the tab's tree. If the root offset finds nothing, the
    ''' method only restores _expandFlags and the layout, then leaves. Tabs 1 and 2 are skipped
    ''' individually when their offset finds nothing.
    ''' </summary>
    Private Sub ApplySelectionIndices(ByVal i_root_offset As Integer, ByVal i_tab2_offset As Integer, ByVal i_tab2_node As Integer, ByVal i_tab3_offset As Integer, ByVal i_tab3_node As Integer, ByVal i_list1_index As Integer, ByVal i_list2_index As Integer, ByVal i_list3_index As Integer)
        MainTabs.SuspendLayout()
        Dim i_temp As Integer = _expandFlags
        _expandFlags = 0

        Dim node_alpha As TreeNode
        node_alpha = FindNodeByOffset(i_root_offset)

        If (node_alpha Is Nothing) Then
            _expandFlags = i_temp
            MainTabs.ResumeLayout()
            Exit Sub
        Else
            MainTabs.SelectedIndex = 0
            TreeSearchEngine.FolderTree.Select()
            TreeSearchEngine.FolderTree.SelectedNode = node_alpha
            node_alpha.EnsureVisible()
            SelectListIndex(FileListView, i_list1_index)

            node_alpha = FindNodeByOffset(i_tab2_offset)
            If (node_alpha IsNot Nothing) Then
                ShowNodeInTab2(node_alpha, 0)
                node_alpha = FindNodeInView(FolderTree, i_tab2_node)
                If (node_alpha IsNot Nothing) Then
                    FolderTree.SelectedNode = node_alpha
                    node_alpha.EnsureVisible()
                End If
                MainTabs.SelectedIndex = 1
                SelectListIndex(DetailListView, i_list2_index)
            End If

            node_alpha = FindNodeByOffset(i_tab3_offset)
            If (node_alpha IsNot Nothing) Then
                ShowNodeInTab3(node_alpha, 0)
                node_alpha = FindNodeInView(ItemTree, i_tab3_node)
                If (node_alpha IsNot Nothing) Then
                    ItemTree.SelectedNode = node_alpha
                    node_alpha.EnsureVisible()
                End If
                'listview
                MainTabs.SelectedIndex = 2
                SelectListIndex(ItemsList, i_list3_index)
            End If

            _expandFlags = i_temp

            MainTabs.SelectedIndex = 0
            MainTabs.ResumeLayout()

        End If
    End Sub

    ''' <summary>
    ''' Only indexes from 1 up to count-1 are applied. An index of 0 or -1 leaves the list's
    ''' selection as it is.
    ''' </summary>
    Private Sub SelectListIndex(ByVal targetList As ListView, ByVal itemIndex As Integer)
        If ((itemIndex >= 1) AndAlso (itemIndex < targetList.Items.Count)) Then
            targetList.SelectedItems.Clear()
            targetList.Items(itemIndex).Selected = True
            targetList.FocusedItem = targetList.Items(itemIndex)
            EnsureItemVisible(targetList.Items(itemIndex))
        End If
    End Sub

    ''' <summary>
    ''' Uses the values OnRefreshRequested copied from the last CaptureSelection.
    ''' </summary>
    Private Sub RestoreCurrentSelection()
        ApplySelectionIndices(TreeExporter.SecondMarker, TreeExporter.TotalRows, TreeExporter.TotalColumns, TreeExporter.MarkerCount, TreeExporter.DepthCounter, TreeExporter.LeafTotal, TreeExporter.BranchTotal, TreeExporter.FolderTotal)
    End Sub

    ''' <summary>
    ''' Exchanges the saved copy with the live data. The saved text becomes DataText, and the
    ''' current data becomes the new saved copy, so repeated calls alternate between the two.
    ''' NoteCount flips between 0 and 1 on each exchange.
    ''' </summary>
    Private Sub OnRefreshRequested(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasteItem.Click
        Dim i_pending As Integer
        Dim c_header As Char
        Dim s_text As String
        Dim i_state As Integer
        Dim i_count As Integer

        ' With no saved copy, the trees are rebuilt only when the live data is also empty.
        If (TreeExporter.NoteText.Length = 0) Then
            If (NorveRaFormat.DataText.Length = 0) Then
                RebuildTrees()
            End If
        Else
            If (TreeSearchEngine.ActivePageIndex < 3) Then
                TreeSearchEngine.FolderTree.Select()
            End If
            ' The saved values are taken into locals because CaptureSnapshot below overwrites the
            ' same TreeExporter fields.
            s_text = TreeExporter.NoteText
            i_pending = TreeExporter.RowCount
            i_state = TreeExporter.ColumnCount
            c_header = TreeExporter.HeaderChar
            ' The selection fields are copied before CaptureSnapshot rewrites WidthLimit and the
            ' CaptureSelection fields. RestoreCurrentSelection then reapplies the older selection.
            TreeExporter.HeightLimit = TreeExporter.WidthLimit
            TreeExporter.SecondMarker = TreeExporter.IndentWidth
            TreeExporter.TotalRows = TreeExporter.PaddingWidth
            TreeExporter.TotalColumns = TreeExporter.GapSize
            TreeExporter.MarkerCount = TreeExporter.SpacerCount
            TreeExporter.DepthCounter = TreeExporter.FirstMarker
            TreeExporter.LeafTotal = TreeExporter.NestingLevel
            TreeExporter.BranchTotal = TreeExporter.SiblingCount
            TreeExporter.FolderTotal = TreeExporter.ChildCount
            NorveRaFormat.CopyBackupToSecondary(1, False)
            i_count = TreeExporter.NoteCount
            CaptureSnapshot()
            ' Toggles from the value read before CaptureSnapshot reset it to 0. A saved 0 becomes
            ' 1, and any other value becomes 0.
            If (i_count = 0) Then
                TreeExporter.NoteCount = 1
            Else
                TreeExporter.NoteCount = 0
            End If
            NorveRaFormat.DataText = s_text
            Utilities.PendingIndex = i_pending
            Utilities.LoadState = i_state
            NorveRaFormat.HeaderBuffer(0) = c_header
            NorveRaFormat.SaveTemplateToBackup(1, True)

            ' After the exchange, NoteText holds the data that was just live. A rebuild is needed
            ' only when the restored text differs from it. If CaptureSnapshot cleared NoteText,
            ' any nonempty restored text differs, and the trees are rebuilt.
            If (TreeExporter.TreeOrder = 0 AndAlso NorveRaFormat.DataText <> TreeExporter.NoteText) Then
                RebuildTrees()
                If (FolderTree2.GetNodeCount(False) = 0) Then
                    Exit Sub
                End If
            End If

            If (TreeExporter.TreeOrder = 0) Then
                RestoreCurrentSelection()
            Else
                TreeExporter.TreeOrder = 0
            End If

            If (FolderTree2.SelectedNode Is Nothing) Then
                FolderTree2.SelectedNode = FolderTree2.Nodes(0)
            End If
            ' HeightLimit holds the saved page. A page of 3 or more is reset to tab 0, because
            ' MainTabs only restores tabs 0 to 2.
            If (TreeExporter.HeightLimit >= 3) Then
                TreeExporter.HeightLimit = 0
            End If
            MainTabs.SelectedIndex = TreeExporter.HeightLimit
            UpdateToolbarState()
            TreeSearchEngine.FolderTree.Select()
        End If
    End Sub

    ''' <summary>
    ''' Writes TreeExporter.OutputText back into DataText. It returns 1 when the text is unchanged,
    ''' 0 after a successful rebuild or node replacement, and -1 on failure. A SourceRoot without a
    ''' parent takes the whole-text path. Otherwise only that node's span of DataText is replaced. A
    ''' HeaderText of "0" skips capturing and restoring the selection by path.
    ''' </summary>
    Private Function CommitPathEdit() As Integer
        Dim sb As StringBuilder
        Dim i_pending As Integer
        Dim i_offset As Integer
        Dim i_end As Integer
        Dim i_length As Integer = 0
        Dim parentNode As TreeNode
        Dim newNode As TreeNode
        Dim oldNode As TreeNode
        Dim i_index As Integer

        If (TreeExporter.SourceRoot.Parent Is Nothing) Then
            ' Output that does not start with SeparatorChar begins with RootPath. That prefix is
            ' swapped for LastRootPath when the two differ.
            If (TreeExporter.OutputText(0) <> NorveRaFormat.SeparatorChar AndAlso TreeExporter.RootPath <> LastRootPath) Then
                TreeExporter.OutputText = LastRootPath + TreeExporter.OutputText.Substring(TreeExporter.RootPath.Length)
            End If
            ' Output starting with SeparatorChar is relative, so the SourceRoot path is put in
            ' front of it.
            If (TreeExporter.OutputText(0) = NorveRaFormat.SeparatorChar) Then
                TreeExporter.OutputText = BuildNodePath(TreeExporter.SourceRoot, False) + TreeExporter.OutputText
            End If
            If (NorveRaFormat.DataText = TreeExporter.OutputText) Then
                TreeExporter.OutputText = ""
                Return 1
            Else
                If (TreeExporter.HeaderText <> "0") Then
                    CaptureSelectionLabels()
                End If
                CaptureSnapshot()
                NorveRaFormat.DataText = TreeExporter.OutputText
                TreeExporter.OutputText = ""
                TreeExporter.SourceRoot = Nothing
                RebuildTrees()
                ' A nonzero SpareFlagA after the rebuild clears DataText. OnRefreshRequested then
                ' brings back the copy CaptureSnapshot just saved, and -1 is returned.
                If (NorveRaFormat.SpareFlagA <> 0) Then
                    NorveRaFormat.DataText = ""
                    OnRefreshRequested(Nothing, Nothing)
                    Return -1
                Else
                    ' SourceRoot is set to the new first root, because RebuildTrees replaced the
                    ' old nodes.
                    Utilities.PendingIndex = 1
                    If (TreeExporter.HeaderText <> "0") Then
                        TreeExporter.HeaderText = ""
                        RestoreSelection()
                    End If
                    TreeExporter.HeaderText = ""
                    TreeExporter.SourceRoot = TreeSearchEngine.FolderTree.Nodes(0)
                    Return 0
                End If
            End If
        Else
            oldNode = TreeExporter.SourceRoot
            If (TreeExporter.SourceRoot Is Nothing) Then
                Return -1
            Else
                ' The node's tag index is its start offset in DataText. The output is cut after
                ' its first SeparatorChar, so only the node's own text remains.
                i_offset = DirectCast(TreeExporter.SourceRoot.Tag, NodeTag).Index
                TreeExporter.OutputText = TreeExporter.OutputText.Substring(TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar) + 1)
                If (TreeExporter.HeaderText <> "0") Then
                    CaptureSelectionLabels()
                End If
                ' A result of -2 fails the edit. Otherwise i_end is where the node's text ends,
                ' and text from there on is kept.
                i_end = NorveRaFormat.ComputeNodeOffset(TreeExporter.SourceRoot, i_offset, i_length, TreeExporter.OutputText.Length)
                If (i_end = -2) Then
                    Return -1
                Else
                    ' Splices the new text in. For example, DataText "ABCDEFGH" with offset 2, end
                    ' 5 and output "xy" becomes "AB" + "xy" + "FGH" = "ABxyFGH". An end of 0 or
                    ' less drops everything after the output.
                    sb = New StringBuilder(NorveRaFormat.DataText.Substring(0, i_offset))
                    sb.Append(TreeExporter.OutputText)
                    If (i_end > 0) Then
                        sb.Append(NorveRaFormat.DataText.Substring(i_end))
                    End If
                    TreeExporter.OutputText = ""
                    If (NorveRaFormat.DataText = sb.ToString()) Then
                        Return 1
                    Else
                        CaptureSnapshot()
                        NorveRaFormat.DataText = sb.ToString()
                        parentNode = TreeExporter.SourceRoot.Parent
                        i_index = TreeExporter.SourceRoot.Index
                        newNode = New TreeNode()
                        ' The parser starts at the node's offset, with DataLength set to the last
                        ' index of the new text and StatusCode cleared. A nonzero StatusCode
                        ' afterwards means parsing failed.
                        NorveRaFormat.CursorPos = i_offset
                        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
                        NorveRaFormat.StatusCode = 0
                        i_pending = Utilities.PendingIndex
                        NorveRaFormat.SetNodeFromData(newNode)
                        If (NorveRaFormat.StatusCode <> 0) Then
                            MsgBox("エラー値:" + NorveRaFormat.StatusCode.ToString())
                            TreeExporter.SourceRoot = Nothing
                            NorveRaFormat.DataText = ""
                            ' On a parse error the snapshot taken above is exchanged back through
                            ' OnRefreshRequested, so DataText returns to its previous text.
                            OnRefreshRequested(Nothing, Nothing)
                            Return -1
                        Else
                            Utilities.PendingIndex = 1
                            ' Selection events are suppressed only while the tabs are cleared and
                            ' the old node is removed. The new node is inserted at the old node's
                            ' index under the same parent, so sibling order is kept.
                            TreeSearchEngine.SuppressSelectionEvents = 1
                            ClearTabs(3)
                            TreeSearchEngine.FolderTree.SelectedNode = Nothing
                            TreeExporter.SourceRoot.Remove()
                            TreeSearchEngine.SuppressSelectionEvents = 0
                            TreeSearchEngine.FolderTree.Tag = -1
                            parentNode.Nodes.Insert(i_index, newNode)
                            TreeExporter.SourceRoot.Nodes.Clear()
                            TreeExporter.SourceRoot = Nothing
                            GC.Collect()
                            EditState = 0
                            ViewMode = 0
                            TreeSearchEngine.FolderTree.SelectedNode = newNode
                            TreeExporter.SourceRoot = newNode
                            ' The new node is expanded only when no node build is in progress, and
                            ' then the selection is restored by path.
                            If (IsBuildingNode = 0) Then
                                newNode.Expand()
                            End If
                            If (TreeExporter.HeaderText <> "0") Then
                                TreeExporter.HeaderText = ""
                                RestoreSelection()
                            End If
                            TreeExporter.HeaderText = ""
                            Return 0
                        End If
                    End If
                End If
            End If
        End If
    End Function

End Class
