' Keeps a list view, a tree view and two text boxes in step with one flat string,
' NorveRaFormat.DataText, where each entry is a marker character, a flag character and a name,
' optionally followed by TerminatorChar and free text, and closed by SeparatorChar. SwitchPane
' points the shared TreeSearchEngine fields at the controls of the chosen tab. FillListView lists
' the selected node's child nodes and leaf entries, and OpenEntryAtOffset loads an entry's text
' into the detail box. Edits pass through NormalizeTextDelimiters, ParseEntryBounds,
' AdjustCountsUpward and ReplaceEntryText, which splice the text into DataText and shift the
' offsets held in tree tags. Pages other than 0 are mapped onto FolderTree2 by offset, because
' FindNodeByOffset searches only that tree.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    '

    '

    Private Sub SelectCurrentEntry(ByVal box As TextBox, ByVal mode As Integer)
        ' Highlights in box the entry that FindEntry finds for the current path, with the selected
        ' list item's name appended when mode is 1, and scrolls so that one line above it stays
        ' visible. entryLength is handed to FindEntry and afterwards used as the selection length.
        Dim entryStart As Integer
        Dim entryLength As Integer
        Dim path As String
        Dim lineStart As Integer
        Dim boxText As String
        '
        'TextBox の内容を得る
        path = GetCurrentPath()
        If path.Length <> 0 Then
            boxText = box.Text
            If mode = 1 Then
                ' The separator is added only when the path does not already end in one, so it is
                ' never doubled.
                If path.Chars(path.Length - 1) <> NorveRaFormat.DirectorySeparator Then
                    path &= NorveRaFormat.DirectorySeparator
                End If
                ' Uses the first selected list item, so mode 1 needs the list to have a selection.
                path &= TreeSearchEngine.ItemList.SelectedItems(0).Text
                '
            End If
            '
            entryStart = FindEntry(path, entryLength, TreeSearchEngine.ActivePageIndex)

            '表示開始位置と文末
            lineStart = entryStart
            ' A negative start or length, or a match that would run past the end of the box text,
            ' collapses the selection to the very start with nothing selected.
            If entryStart < 0 OrElse entryLength < 0 OrElse boxText.Length < entryStart + entryLength Then
                entryStart = 0
                entryLength = 0
            End If

            ' Finds the start of the line above the entry's line. The first LastIndexOf finds the
            ' line break that ends the previous line, the second finds the break before that, and
            ' +2 steps over both characters of vbNewLine. Example: in "aa" CRLF "bb" CRLF "cc"
            ' with the entry at 8, the first search gives 6 and the second gives 2, so lineStart
            ' is 4, the start of "bb". Results of 1 or less mean there is no earlier line, so 0 is
            ' used.
            If entryStart <= 1 Then
                lineStart = 0
            Else
                lineStart = boxText.LastIndexOf(vbNewLine, entryStart - 1)
                If lineStart <= 1 Then
                    lineStart = 0
                Else
                    lineStart = boxText.LastIndexOf(vbNewLine, lineStart - 1)
                    If lineStart < 0 Then
                        lineStart = 0
                    Else
                        lineStart += 2
                    End If
                End If
            End If

            '
            With box
                ' Scrolling to the end first and then back to lineStart moves the view upward,
                ' which tends to leave the context line near the top. The last scroll brings the
                ' entry itself into view before its length is selected.
                .Select(.TextLength, 0)
                .ScrollToCaret()
                .Select(lineStart, 0)
                .ScrollToCaret()
                .Select(entryStart, 0)
                .ScrollToCaret()
                .SelectionLength = entryLength
            End With
        Else
            ' With no current path nothing is selected and the caret goes to the start.
            box.SelectionLength = 0
            box.SelectionStart = 0
            '
        End If
    End Sub

    ''' <summary>
    '''  Note表示とノート表示の切り替え
    ''' </summary>
    Private Sub OpenEntryAtOffset(ByVal offset As Integer)

        ' Loads the entry that starts at offset into the active pane. The pane counts as editing
        ' when SecondPaneState is 1 (if ActiveSide is 0) or FirstPaneState is 1 (otherwise).
        ' Outside edit mode only RefreshLimit is computed. In edit mode the text after the
        ' terminator goes into DetailBox, and the offset is kept in _currentOffsets so that
        ' reopening the same entry only re-enables the box.
        Dim editMode As Boolean
        Dim entryText As String
        Dim endIndex As Integer
        Dim checkText As String
        Dim checkIndex As Integer
        Dim noteText As String
        Dim noteIndex As Integer
        Dim box As TextBox
        '
        editMode = TreeSearchEngine.ViewState.ActiveSide = 0

        If editMode Then
            editMode = TreeSearchEngine.ViewState.SecondPaneState = 1
        Else
            editMode = TreeSearchEngine.ViewState.FirstPaneState = 1
        End If
        If Not editMode Then
            '選択ノート表示モード（サブノードを表示）
            If _currentOffsets(TreeSearchEngine.ActivePageIndex) <> 0 AndAlso _currentOffsets(TreeSearchEngine.ActivePageIndex) <> offset Then
                _currentOffsets(TreeSearchEngine.ActivePageIndex) = 0
            End If
            ' A separator within two characters of the start, or none at all (-1), means the entry
            ' holds nothing past its marker and flag characters, so the method stops.
            endIndex = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, offset)
            If endIndex <= offset + 2 Then
                Exit Sub
            End If
            entryText = NorveRaFormat.DataText.Substring(offset, endIndex - offset)
            ' RefreshLimit becomes the length of the text after the terminator, or 0 when the
            ' entry has no text. Example: a 20-character segment with the terminator at index 8
            ' gives 11.
            endIndex = entryText.IndexOf(NorveRaFormat.TerminatorChar)
            If endIndex <> -1 Then
                RefreshLimit = entryText.Length - endIndex - 1
            Else
                RefreshLimit = 0
            End If
            If Utilities.ViewMode = 3 Then MsgBox("F-" & _currentOffsets(TreeSearchEngine.ActivePageIndex))
        Else
            '選択ノート編集モード
            box = TreeSearchEngine.DetailBox
            ' The ViewMode 3 branch follows the same steps as the other branch but shows message
            ' boxes and does not call SelectCurrentEntry.
            If Utilities.ViewMode = 3 Then
                If _currentOffsets(TreeSearchEngine.ActivePageIndex) = -2 Then
                    box.Enabled = True
                    MsgBox("(F)")
                    Exit Sub
                End If
                If offset = _currentOffsets(TreeSearchEngine.ActivePageIndex) Then
                    box.Enabled = True
                    MsgBox("F")
                    Exit Sub
                End If
                checkIndex = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, offset)
                If checkIndex <= offset + 2 Then
                    Exit Sub
                End If
                box.Enabled = True
                checkText = NorveRaFormat.DataText.Substring(offset, checkIndex - offset)
                checkIndex = checkText.IndexOf(NorveRaFormat.TerminatorChar)
                _currentOffsets(TreeSearchEngine.ActivePageIndex) = offset
                If checkIndex = -1 Then
                    box.Clear()
                Else
                    box.Text = checkText.Substring(checkIndex + 1)
                    box.SelectionLength = 0
                    MsgBox("f_01")
                End If

            Else

                ' A value of -2 in _currentOffsets, or an offset equal to the one already loaded,
                ' means the box already holds this entry's text, so it is only re-enabled.
                If _currentOffsets(TreeSearchEngine.ActivePageIndex) = -2 Then
                    box.Enabled = True
                    Exit Sub
                End If
                If offset = _currentOffsets(TreeSearchEngine.ActivePageIndex) Then
                    box.Enabled = True
                    Exit Sub
                End If
                noteIndex = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, offset)
                If noteIndex <= offset + 2 Then
                    Exit Sub
                End If
                box.Enabled = True
                noteText = NorveRaFormat.DataText.Substring(offset, noteIndex - offset)
                noteIndex = noteText.IndexOf(NorveRaFormat.TerminatorChar)
                ' The offset is recorded before the text is written, so a later call for the same
                ' entry takes the early exit above.
                _currentOffsets(TreeSearchEngine.ActivePageIndex) = offset
                If noteIndex = -1 Then
                    box.Clear()
                Else
                    box.Text = noteText.Substring(noteIndex + 1)
                    ' After the text is loaded, the entry for the selected list item is searched
                    ' for and highlighted within it.
                    Call SelectCurrentEntry(TreeSearchEngine.DetailBox, 1)
                End If

            End If

            box = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the list for the selected node unless selection events are suppressed. If there is
    ''' no data (DataLength below 0), the tree is empty or no node is selected, both text boxes are
    ''' disabled instead, because there is no entry to show or edit.
    ''' </summary>
    Private Sub RefreshEditorState()
        If TreeSearchEngine.SuppressSelectionEvents = 1 Then
            Exit Sub
        End If
        If NorveRaFormat.DataLength < 0 OrElse TreeSearchEngine.FolderTree.GetNodeCount(False) = 0 OrElse TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then
            TreeSearchEngine.ContentBox.Enabled = False
            TreeSearchEngine.DetailBox.Enabled = False
            Exit Sub
        End If
        Call FillListView(-1)

    End Sub

    ''' <summary>
    ''' リストビューの選択は、前回の位置のままにする
    ''' </summary>
    Private Sub FillListView(ByVal selectIndex As Integer)
        ' Fills the list with the selected tree node's child nodes followed by its leaf entries,
        ' then selects one item. FolderTree.Tag holds the Index of the node last listed, so the
        ' list is rebuilt only when the selection has moved to another node. A Tag of -1 or below
        ' forces a rebuild and resets _dirMapIndices, and -2 also skips ShowRecordDetails. A
        ' selectIndex of -1 picks the item FindEntry matched for the current path, falling back to
        ' the first item.
        Dim foundIndex As Integer
        Dim markFlag As Integer
        Dim childNode As System.Windows.Forms.TreeNode
        Dim entryText As String
        foundIndex = -1
        _currentOffset = -1   '読出し

        ' The current path is looked up only on an internal update that has a valid history slot
        ' for this page. _currentOffset starts at -1, and whatever FindEntry leaves in it becomes
        ' this page's bookmark.
        If _internalUpdate = 1 AndAlso _historyA(TreeSearchEngine.ActivePageIndex * 2) >= 0 Then
            entryText = GetCurrentPath()
            If entryText.Length <> 0 Then
                foundIndex = FindEntry(entryText, _currentOffset, TreeSearchEngine.ActivePageIndex)
            End If
        End If
        _bookmarkIndices(TreeSearchEngine.ActivePageIndex) = _currentOffset
        Dim nodeTag As NodeTag
        Dim childOffset, terminatorIndex As Integer
        Dim entryOffset, itemOffset As Integer
        Dim list As ListView
        Dim childItem, entryItem As ListViewItem
        '
        If IsNothing(TreeSearchEngine.FolderTree.SelectedNode.Tag) Then
            TreeSearchEngine.FolderTree.Tag = -1
            Exit Sub
        End If
        nodeTag = CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag)
        '
        If DirectCast(TreeSearchEngine.FolderTree.Tag, Integer) <> nodeTag.Index Then
            If DirectCast(TreeSearchEngine.FolderTree.Tag, Integer) <= -1 Then
                _dirMapIndices(TreeSearchEngine.ActivePageIndex) = 0
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' Clearing the remembered offset makes OpenEntryAtOffset reload the detail box for the
            ' new listing.
            _currentOffsets(TreeSearchEngine.ActivePageIndex) = 0
            If DirectCast(TreeSearchEngine.FolderTree.Tag, Integer) <> -2 Then
                Call ShowRecordDetails(nodeTag)
            End If
            TreeSearchEngine.FolderTree.Tag = nodeTag.Index
            list = TreeSearchEngine.ItemList
            list.BeginUpdate()


            list.Items.Clear()

            ' Child items come first and in tree order, so a child's list index equals its index
            ' in SelectedNode.Nodes. ActivateSelectedItem, ResolveSelectionText and CommitListEdit
            ' rely on this.
            For Each childNode In TreeSearchEngine.FolderTree.SelectedNode.Nodes

                childItem = list.Items.Add(childNode.Text)
                '
                childOffset = (CType(childNode.Tag, NodeTag)).Index

                childItem.Tag = childOffset
                ' With extended ranges, the low nibble of the flag character after the marker
                ' picks a block of ImageStride icons; otherwise block 0 is used.
                If NorveRaFormat.UseExtendedRanges Then
                    markFlag = AscW(NorveRaFormat.DataText.Chars(childOffset + 1)) And NorveRaFormat.LowNibbleMask
                Else
                    markFlag = 0
                End If
                ' Skips the marker, the flag character and the name to reach the character after
                ' the name. That character is the separator when the node has no text; otherwise
                ' the summary starts one character further on.
                childOffset = childOffset + 2 + childNode.Text.Length
                '
                If NorveRaFormat.DataText.Chars(childOffset) = NorveRaFormat.SeparatorChar Then
                    ' Within a block, icon 0 marks a child node without text, 4 a child node with
                    ' text, 2 a leaf entry without text and 6 a leaf entry with text. Other
                    ' methods test these codes with ImageIndex Mod ImageStride.
                    childItem.ImageIndex = 0 + markFlag * NorveRaFormat.ImageStride
                    childItem.SubItems.Add("")
                Else
                    childItem.ImageIndex = 4 + markFlag * NorveRaFormat.ImageStride
                    entryText = ReadSummary(childOffset + 1)
                    If entryText.Length > 0 Then
                        childItem.SubItems.Add(entryText)
                    Else
                        childItem.SubItems.Add("概略なし")
                    End If
                End If
                childItem = Nothing
            Next
            ' The list's Tag keeps the child count, so items below that index are child nodes and
            ' the rest are leaf entries. ActivateListItem passes this count to CommitListEdit.
            list.Tag = TreeSearchEngine.FolderTree.SelectedNode.GetNodeCount(False)

            ' HitCount is used as the offset of the node's first leaf entry; a value of 0 or less
            ' means the node has none.
            entryOffset = nodeTag.HitCount
            If entryOffset > 0 Then
                Do
                    itemOffset = entryOffset
                    ' Message boxes report the offset and the node when the entry offset is at or
                    ' past the last character of DataText.
                    If NorveRaFormat.DataText.Length <= entryOffset + 1 Then
                        MsgBox(CStr(NorveRaFormat.DataText.Length) & "  " & CStr(entryOffset))
                        MsgBox(TreeSearchEngine.FolderTree.SelectedNode.Text)
                    End If
                    If NorveRaFormat.UseExtendedRanges Then
                        markFlag = AscW(NorveRaFormat.DataText.Chars(entryOffset + 1)) And NorveRaFormat.LowNibbleMask
                    Else
                        markFlag = 0
                    End If
                    entryText = NorveRaFormat.ReadNodeEntryNoTerm(entryOffset)
                    ' The item caption is the entry's name, cut before the terminator when the
                    ' entry has text.
                    terminatorIndex = entryText.IndexOf(NorveRaFormat.TerminatorChar)
                    If terminatorIndex <> -1 Then
                        entryText = entryText.Substring(0, terminatorIndex)
                    End If
                    entryItem = list.Items.Add(entryText)
                    entryItem.Tag = itemOffset
                    If terminatorIndex = -1 Then
                        entryItem.ImageIndex = 2 + markFlag * NorveRaFormat.ImageStride
                        entryItem.SubItems.Add("")
                    Else
                        entryItem.ImageIndex = 6 + markFlag * NorveRaFormat.ImageStride
                        ' itemOffset + 3 + terminatorIndex is taken as the first character after
                        ' the terminator, so the summary starts at the entry's text.
                        entryText = ReadSummary(itemOffset + 3 + terminatorIndex)
                        If entryText.Length > 0 Then
                            entryItem.SubItems.Add(entryText)
                        Else
                            entryItem.SubItems.Add("概略なし")
                        End If
                    End If
                    entryItem = Nothing
                    ' The loop ends when the character at the entry offset is CloseMarkerChar or
                    ' DashMarkerChar, or when the offset is 0.
                    If NorveRaFormat.DataText.Chars(itemOffset) = NorveRaFormat.CloseMarkerChar OrElse NorveRaFormat.DataText.Chars(itemOffset) = NorveRaFormat.DashMarkerChar Then
                        Exit Do
                    End If
                    If entryOffset = 0 Then
                        Exit Do
                    End If
                Loop
            End If

            ' A fresh listing (-1) forgets this page's current and confirmed item indexes before a
            ' new item is chosen.
            If selectIndex = -1 Then
                _currentIndexes(TreeSearchEngine.ActivePageIndex) = -1
                _confirmedIndexes(TreeSearchEngine.ActivePageIndex) = -1
            End If
            If list.Items.Count > 0 Then
                If selectIndex = -1 Then
                    selectIndex = foundIndex
                End If
                ' A lookup miss (-1) or an index past the end falls back to the first item, which
                ' is then recorded as confirmed, selected and focused. Example: selectIndex 7 on a
                ' five-item list becomes 0.
                If selectIndex < 0 OrElse list.Items.Count <= selectIndex Then
                    selectIndex = 0
                End If
                _confirmedIndexes(TreeSearchEngine.ActivePageIndex) = selectIndex
                list.Items(selectIndex).Selected = True
                list.Items(selectIndex).Focused = True

                If selectIndex > 0 Then
                    list.EndUpdate()
                    FitListColumn(list)
                    EnsureItemVisible(list.Items(selectIndex))
                End If
            Else
                ' An empty list leaves nothing to edit, so the detail box is cleared and disabled
                ' and the page's offsets are reset.
                _dirMapIndices(TreeSearchEngine.ActivePageIndex) = 0
                TreeSearchEngine.DetailBox.Clear()
                TreeSearchEngine.DetailBox.Enabled = False
                _currentOffsets(TreeSearchEngine.ActivePageIndex) = 0
                If Utilities.ViewMode = 3 Then
                    MsgBox("ListviewFill")
                End If
            End If

            list.EndUpdate()
            FitListColumn(list)
            list = Nothing
            ' The wait cursor is set only when the list is rebuilt, and it is restored at the end
            ' of that rebuild.
            Me.Cursor = System.Windows.Forms.Cursors.Default
            '
        End If

    End Sub

    ''' <summary>
    ''' リストビュー表示用 文字列を一般文字列に変換
    ''' </summary>
    Public Function ReadSummary(ByVal offset As Integer) As String
        ' Returns the first line of text starting at offset, limited to MaxLineWidth characters,
        ' cut at the earlier of the first SeparatorChar and the first line break, and trimmed.
        ' DataLength is the last valid index, so DataLength + 1 - offset is the number of
        ' characters left. A CR is searched for first, and LF only when there is no CR. Example:
        ' for "Plan A" CRLF "next" with no separator, within MaxLineWidth, the separator position
        ' becomes the length 12 and the line end is 6, giving "Plan A".
        Dim separatorIndex, lineEnd As Integer
        Dim segment As String
        If NorveRaFormat.DataLength + 1 - offset >= NorveRaFormat.MaxLineWidth Then
            segment = NorveRaFormat.DataText.Substring(offset, NorveRaFormat.MaxLineWidth)  '
        Else
            segment = NorveRaFormat.DataText.Substring(offset)  '
        End If
        separatorIndex = segment.IndexOf(NorveRaFormat.SeparatorChar)
        '
        If separatorIndex = -1 Then
            separatorIndex = segment.Length
        End If
        lineEnd = segment.IndexOf(vbCr)
        If lineEnd = -1 Then
            lineEnd = segment.IndexOf(vbLf)
            If lineEnd = -1 Then
                lineEnd = segment.Length
            End If
        End If
        If separatorIndex <= lineEnd Then
            Return segment.Substring(0, separatorIndex).Trim()
        Else
            Return segment.Substring(0, lineEnd).Trim()
        End If

    End Function

    ' note 表示　vs  ノート表示の 切り替えと メインウインドウ内の select タブの決定　
    Private Sub HandleTabChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainTabs.SelectedIndexChanged

        ' The previous page index is saved in _deferredTab before SwitchPane overwrites
        ' ActivePageIndex. When _globalFlags is 1, the tab change also sets _confirmState and
        ' copies _activeControlName into _pathName.
        _deferredTab = TreeSearchEngine.ActivePageIndex
        Call SwitchPane(MainTabs.SelectedIndex)
        If _globalFlags = 1 Then
            _confirmState = 1
            _pathName = _activeControlName
        End If

    End Sub

    ''' <summary>
    ''' リストビュー表示状況に応じて　メインウインドウを変更する
    ''' </summary>
    Private Sub SwitchPane(ByVal pageIndex As Integer)
        ' Points the shared TreeSearchEngine fields at the controls of the given tab, so the other
        ' methods here work on whichever page is shown. Pages 0 to 2 each have their own tree,
        ' list, view settings and two text boxes, and the content and detail roles of the boxes
        ' swap when ActiveSide is not 0. Pages 3 and up only get FolderTree2 and the tab's first
        ' control as CommandBox, and they trigger no refresh.
        TreeSearchEngine.ActivePageIndex = pageIndex
        If pageIndex >= 3 Then
            TreeSearchEngine.FolderTree = FolderTree2
            TreeSearchEngine.CommandBox = CType(MainTabs.TabPages(pageIndex).Controls(0), TextBox)

        Else
            If pageIndex = 0 Then
                TreeSearchEngine.FolderTree = FolderTree2
                TreeSearchEngine.ItemList = FileListView
                TreeSearchEngine.ViewState = FirstPaneSettings
                If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    TreeSearchEngine.ContentBox = SearchTextBox
                    TreeSearchEngine.DetailBox = NameTextBox
                Else
                    TreeSearchEngine.ContentBox = NameTextBox
                    TreeSearchEngine.DetailBox = SearchTextBox
                End If
            ElseIf pageIndex = 1 Then
                TreeSearchEngine.FolderTree = FolderTree
                TreeSearchEngine.ItemList = DetailListView
                TreeSearchEngine.ViewState = ListSplit
                If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    TreeSearchEngine.ContentBox = SizeTextBox
                    TreeSearchEngine.DetailBox = PathTextBox
                Else
                    TreeSearchEngine.ContentBox = PathTextBox
                    TreeSearchEngine.DetailBox = SizeTextBox
                End If
            Else
                TreeSearchEngine.FolderTree = ItemTree
                TreeSearchEngine.ItemList = ItemsList
                TreeSearchEngine.ViewState = TextSplit
                If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    TreeSearchEngine.ContentBox = DateTextBox
                    TreeSearchEngine.DetailBox = CommentTextBox
                Else
                    TreeSearchEngine.ContentBox = CommentTextBox
                    TreeSearchEngine.DetailBox = DateTextBox
                End If
            End If
            ' LayoutMode 1 suppresses the refresh once and is then reset. Otherwise the list is
            ' rebuilt, the page's remembered offset is cleared so the detail box reloads, and each
            ' box scrolls to its caret when it holds text.
            If LayoutMode = 1 Then
                LayoutMode = 0
            Else
                Call RefreshEditorState()
                _currentOffsets(pageIndex) = 0
                If TreeSearchEngine.ContentBox.Text.Length > 0 Then
                    TreeSearchEngine.ContentBox.ScrollToCaret()
                End If
                If TreeSearchEngine.DetailBox.Text.Length > 0 Then
                    TreeSearchEngine.DetailBox.ScrollToCaret()
                End If


            End If
        End If
    End Sub

    ''' <summary>
    '''  リストビュー表示項目を選択した際に　選択項目に切り替え
    ''' </summary>
    Private Sub HandleListClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListView.DoubleClick, DetailListView.DoubleClick, ItemsList.DoubleClick

        ' A double click acts as mode 0, so a child node item opens its node in the tree and a
        ' leaf entry goes to JumpToPath. _listClickState then records that the action came from
        ' the list.
        ActivateSelectedItem(0)
        _listClickState = 1
    End Sub

    ''' <summary>
    ''' ListView の選択項目をTreeviewと同期する
    ''' </summary>
    Private Sub ActivateSelectedItem(ByVal mode As Integer)
        ' Acts only when exactly one item is selected. A child node item (icon 0 or 4 in its
        ' block) opens the matching child node in the tree, unless mode is 1 and the page's
        ' splitter is not red; in that case JumpToPath is called, as it is for leaf entries. Page
        ' 0 checks LeftSplitter, page 1 RightSplitter and page 2 MainSplitter.
        Dim selectedItem As ListViewItem
        Dim markColor As Color
        If TreeSearchEngine.ItemList.SelectedItems.Count <> 1 Then
            Exit Sub
        End If
        selectedItem = TreeSearchEngine.ItemList.SelectedItems(0)
        If selectedItem.ImageIndex Mod NorveRaFormat.ImageStride = 0 OrElse selectedItem.ImageIndex Mod NorveRaFormat.ImageStride = 4 Then
            If mode = 1 Then
                markColor = LeftSplitter.BackColor
                If TreeSearchEngine.ActivePageIndex = 1 Then
                    markColor = RightSplitter.BackColor
                ElseIf TreeSearchEngine.ActivePageIndex = 2 Then
                    markColor = MainSplitter.BackColor
                End If
                If markColor = Color.Red Then
                    mode = 0
                End If
            End If
            If mode = 1 Then
                Call JumpToPath(-1, 0, "")
                Exit Sub
            Else
                ' These flags are set before SelectedNode changes, so any handler run by the
                ' selection change sees them.
                _changedFlag = 0
                _focusRequest = -1
                TreeSearchEngine.FolderTree.Select()
                ' The child is picked by the item's index, which matches because FillListView adds
                ' child nodes first and in order.
                TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.SelectedNode.Nodes(selectedItem.Index)
            End If
        Else
            Call JumpToPath(-1, 0, "")
        End If


    End Sub

    ''' <summary>
    ''' Maps a DataText offset to the FolderTree2 node whose tag Index matches it. Offsets of 0 or
    ''' less return Nothing without a search.
    ''' </summary>
    Public Function FindNodeByOffset(ByVal offset As Integer) As System.Windows.Forms.TreeNode
        If offset > 0 Then
            Return FindNodeInView(FolderTree2, offset)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Walks the top-level nodes from last to first and takes the first one whose tag Index is at
    ''' or below offset. An exact match is returned; a smaller Index means the offset lies inside
    ''' that node, so the search goes into its children. This relies on tag Index values growing in
    ''' tree order. Example: with top-level Index values 10, 50 and 90 and offset 60, the node at 90
    ''' is skipped and the search descends into the node at 50. A descent that finds nothing returns
    ''' Nothing instead of trying earlier nodes.
    ''' </summary>
    Public Function FindNodeInView(ByVal view As TreeView, ByVal offset As Integer) As System.Windows.Forms.TreeNode

        Dim lastIndex, nodeIndex, difference As Integer
        With view

            lastIndex = .GetNodeCount(False) - 1
            For nodeIndex = lastIndex To 0 Step -1
                difference = offset - (CType(.Nodes(nodeIndex).Tag, NodeTag)).Index
                If difference > 0 Then
                    Return FindNodeInBranch(.Nodes(nodeIndex), offset)
                ElseIf difference = 0 Then
                    Return .Nodes(nodeIndex)
                End If
            Next
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the same scan as FindNodeInView over one branch's children, recursing until the offset
    ''' matches a node exactly or no child starts at or before it.
    ''' </summary>
    Private Function FindNodeInBranch(ByVal branch As TreeNode, ByVal offset As Integer) As System.Windows.Forms.TreeNode

        Dim lastIndex, nodeIndex, difference As Integer
        With branch

            lastIndex = .GetNodeCount(False) - 1
            For nodeIndex = lastIndex To 0 Step -1
                difference = offset - (CType(.Nodes(nodeIndex).Tag, NodeTag)).Index
                If difference > 0 Then
                    Return FindNodeInBranch(.Nodes(nodeIndex), offset)
                ElseIf difference = 0 Then
                    Return .Nodes(nodeIndex)
                End If
            Next
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' 選択されているノードのアドレス位置を得る
    ''' </summary>
    Public Function GetActiveNode() As System.Windows.Forms.TreeNode

        ' Page 0 already shows FolderTree2, so its selected node is returned as is. Pages 1 and 2
        ' look up the FolderTree2 node with the same tag Index, and command pages have no node.
        If TreeSearchEngine.ActivePageIndex >= 3 Then
            Return Nothing
        ElseIf TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then
            Return Nothing
        ElseIf TreeSearchEngine.ActivePageIndex = 0 Then
            Return TreeSearchEngine.FolderTree.SelectedNode
        Else
            Return FindNodeInView(FolderTree2, CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index)
        End If
    End Function


    ''' <summary>
    ''' Builds the path of the selected node, or of the selected list item under it, according to
    ''' the move kind from GetMoveState, and prepares TreeExporter. ReloadFlag is set on every call.
    ''' SourceRoot Nothing and ExportDepth -2 are set first, so each early return leaves the
    ''' exporter with no source. Kinds 3, 4 and 6 or more return an empty string. Kind 5 keeps the
    ''' node as root with depth 1, while kind 2 moves the root down to the child node at the
    ''' selected item's index, with depth 0.
    ''' </summary>
    Private Function ResolveSelectionText() As String
        Dim moveFrom, moveTo As Integer
        Dim moveKind As Integer
        Dim node As System.Windows.Forms.TreeNode
        Dim path As String
        '
        ReloadFlag = 1

        moveKind = GetMoveState(moveFrom, moveTo)
        '
        TreeExporter.SourceRoot = Nothing
        TreeExporter.ExportDepth = -2
        If moveKind >= 6 OrElse moveKind = 3 OrElse moveKind = 4 Then
            Return ""
        End If
        '
        If TreeSearchEngine.ActivePageIndex = 0 Then
            node = TreeSearchEngine.FolderTree.SelectedNode
        Else
            node = FindNodeByOffset(CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index)
        End If
        If node Is Nothing Then
            Return ""
        End If
        TreeExporter.SourceRoot = node

        path = BuildNodePath(node, False)
        If path.Length = 0 Then
            Return ""
        End If
        TreeExporter.ExportDepth = 0
        If moveKind = 2 OrElse moveKind = 5 Then

            ' The separator is added only when missing, before the item name is appended.
            If path.Chars(path.Length - 1) <> NorveRaFormat.DirectorySeparator Then
                path &= NorveRaFormat.DirectorySeparator
            End If

            path &= TreeSearchEngine.ItemList.SelectedItems(0).Text
            If moveKind = 5 Then
                TreeExporter.ExportDepth = 1
            Else
                '
                TreeExporter.SourceRoot = TreeExporter.SourceRoot.Nodes(TreeSearchEngine.ItemList.SelectedItems(0).Index)
            End If
        End If
        Return path

    End Function

    ''' <summary>
    ''' Turns a node into a path: the node's FullPath without the root node's text and the character
    ''' after it, placed under RootPath. With resolveOffset, the node is first mapped onto
    ''' FolderTree2 by its tag Index. Example: with root text "Top" (three characters), a FullPath
    ''' of "Top", a path separator and "A" keeps only "A", while the root node itself leaves an
    ''' empty part, so RootPath alone is returned.
    ''' </summary>
    Private Function BuildNodePath(ByVal node As System.Windows.Forms.TreeNode, ByVal resolveOffset As Boolean) As String

        Dim rootLength As Integer
        Dim path As String
        Dim prefix As String
        If resolveOffset Then
            node = FindNodeByOffset((CType(node.Tag, NodeTag).Index))
        End If
        If node Is Nothing Then
            Return ""
        End If
        path = node.FullPath
        rootLength = FolderTree2.Nodes(0).Text.Length

        prefix = RootPath
        '
        If path.Length > rootLength Then
            path = path.Substring(rootLength + 1)
        Else
            path = path.Substring(rootLength)
        End If
        '
        If path = "" OrElse prefix.Chars(prefix.Length - 1) = NorveRaFormat.DirectorySeparator Then
        Else
            prefix &= NorveRaFormat.DirectorySeparator
        End If
        Return prefix & path
    End Function

    ''' <summary>
    ''' 選択されているtextbox が表示している内容のfullpath得る
    ''' </summary>
    Public Function GetCurrentPath() As String
        ' Resolves the node the same way as GetActiveNode and returns its path from BuildNodePath.
        ' It returns an empty string on command pages, when nothing is selected, or when no
        ' FolderTree2 node matches.
        Dim node As System.Windows.Forms.TreeNode
        If TreeSearchEngine.ActivePageIndex >= 3 OrElse TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then
            Return ""
        End If
        '
        If TreeSearchEngine.ActivePageIndex = 0 Then
            node = TreeSearchEngine.FolderTree.SelectedNode
        Else
            node = FindNodeByOffset(CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index)
        End If
        If node Is Nothing Then
            Return ""
        End If
        Return BuildNodePath(node, False)
    End Function

    ''' <summary>
    ''' note表示の処理
    ''' </summary>
    Private Sub RefreshCurrentPane()
        '

        Call NormalizeTextDelimiters(TreeSearchEngine.ContentBox)

        ' Writes the content box back into DataText for the selected node, after its reserved
        ' characters have been replaced.
        Call RenderNodeDetails(TreeSearchEngine.FolderTree.SelectedNode)

    End Sub

    ''' <summary>
    ''' コメント行（section or item ) の書込み
    ''' </summary>
    Private Sub RenderNodeDetails(ByVal node As System.Windows.Forms.TreeNode)
        ' Saves the ContentBox text as the text of node's entry. Pages 1 and 2 first map node onto
        ' FolderTree2, so the tags are changed in that tree. ParseEntryBounds gives the length
        ' change, AdjustCountsUpward shifts the offsets in the tags, and UpdateListItems gets the
        ' new icon and summary. ReplaceEntryText splices the text in last, because
        ' ParseEntryBounds measured the old layout.
        Dim startOffset, delta, textLength As Integer
        Dim nodeTag As NodeTag
        Dim entryOffset, endOffset, lineEnd, imageNo As Integer
        Dim summary As String
        Dim box As TextBox
        '
        If node Is Nothing OrElse TreeSearchEngine.ContentBox.Enabled = False Then
            Exit Sub
        End If
        If TreeSearchEngine.ActivePageIndex >= 1 Then
            node = FindNodeByOffset((CType(node.Tag, NodeTag).Index))
        End If
        nodeTag = CType(node.Tag, NodeTag)
        entryOffset = nodeTag.Index
        '
        startOffset = entryOffset
        If ParseEntryBounds(TreeSearchEngine.ContentBox.Text.Length, entryOffset, delta, textLength, endOffset) <> 0 Then
            Exit Sub
        End If
        '
        If delta <> 0 Then
            AdjustCountsUpward(node, NorveRaFormat.GetNextPreorderNode(node), delta)
        End If
        box = TreeSearchEngine.ContentBox
        imageNo = node.ImageIndex
        ' Rounds the icon down to the start of its ImageStride block, which keeps the mark, then
        ' adds 4 when the box holds text. The result is the node-with-text icon, or 0 (the
        ' node-without-text icon) for an empty box.
        imageNo -= imageNo Mod NorveRaFormat.ImageStride
        '
        If box.Text.Length > 0 Then
            imageNo += 4
        End If
        ' The summary is the box's first line, capped at MaxLineWidth and trimmed. A blank first
        ' line gives "概略なし" and an empty box gives an empty summary. ParseEntryBounds turns an
        ' empty box into a textLength of -1, so only real text reaches this branch.
        If textLength > 0 Then
            lineEnd = box.Text.IndexOf(vbCr)
            If lineEnd = -1 Then
                lineEnd = box.Text.IndexOf(vbLf)
                If lineEnd = -1 Then
                    lineEnd = textLength
                End If
            End If
            If lineEnd > NorveRaFormat.MaxLineWidth Then
                lineEnd = NorveRaFormat.MaxLineWidth
            End If
            summary = box.Text.Substring(0, lineEnd).Trim()
            If summary.Length = 0 Then
                summary = "概略なし"
            End If
        Else
            summary = ""
        End If

        ' UpdateListItems gets the entry's start. ReplaceEntryText gets entryOffset, which
        ' ParseEntryBounds moved to the terminator or separator.
        Call UpdateListItems(startOffset, delta, imageNo, summary, 0, "")
        Call ReplaceEntryText(box.Text, entryOffset, textLength, endOffset)
        box = Nothing
    End Sub

    ''' <summary>
    ''' Saves the DetailBox text for a list item. An itemIndex of -1 means the single selected item,
    ''' and nothing happens unless exactly one item is selected. The item's Tag holds its entry
    ''' offset, and the list's Tag holds the child count set by FillListView.
    ''' </summary>
    Private Sub ActivateListItem(ByVal itemIndex As Integer)
        Dim node As System.Windows.Forms.TreeNode
        Dim entryOffset As Integer
        node = TreeSearchEngine.FolderTree.SelectedNode
        If node Is Nothing Then
            Exit Sub
        End If
        '
        With TreeSearchEngine.ItemList
            '
            If itemIndex = -1 Then
                If .SelectedItems.Count = 1 Then
                    itemIndex = .SelectedItems(0).Index
                Else
                    Exit Sub
                End If
            End If

            entryOffset = DirectCast(.Items(itemIndex).Tag, Integer)

            Call NormalizeTextDelimiters(TreeSearchEngine.DetailBox)
            Call CommitListEdit(node, entryOffset, itemIndex, CInt(.Tag))

        End With

    End Sub

    ''' <summary>
    ''' Replaces SeparatorChar with ReservedChar and TerminatorChar with ExtraChar in the box, so
    ''' typed text cannot end or split an entry once it is spliced into DataText. Text is reassigned
    ''' only when something changed, and the selection is saved and restored around it because
    ''' assigning Text resets the selection.
    ''' </summary>
    Private Sub NormalizeTextDelimiters(ByVal box As TextBox)
        Dim builder As System.Text.StringBuilder
        Dim selectionLength As Integer
        Dim selectionStart As Integer
        If box.Text.Length > 0 Then

            builder = New System.Text.StringBuilder(box.Text)

            builder.Replace(NorveRaFormat.SeparatorChar, NorveRaFormat.ReservedChar)
            builder.Replace(NorveRaFormat.TerminatorChar, NorveRaFormat.ExtraChar)


            If box.Text <> builder.ToString() Then
                selectionStart = box.SelectionStart
                selectionLength = box.SelectionLength
                box.Text = builder.ToString()
                box.SelectionStart = selectionStart
                box.SelectionLength = selectionLength
                box.ScrollToCaret()
            End If
        End If
    End Sub

    ' 概要の書き込み and document 保存サブ
    Private Sub CommitListEdit(ByVal node As System.Windows.Forms.TreeNode, ByVal entryOffset As Integer, ByVal itemIndex As Integer, ByVal childCount As Integer)
        ' Saves the DetailBox text for the list item at itemIndex under node. For a child node
        ' item, the shift starts at that child. For a leaf entry, it starts at node.Parent and at
        ' NorveRaFormat.NextSiblingOrUp(node), so node's own tag is not shifted. The new icon is 4
        ' or 0 for child nodes and 6 or 2 for leaf entries, depending on whether the box has text.
        ' UpdateListItems gets flag 1 for leaf entries, and _layoutRow keeps the resulting icon
        ' index.
        Dim delta, textLength, endOffset As Integer
        Dim startOffset, lineEnd, imageBase, imageExtra As Integer
        Dim summary As String
        Dim box As TextBox
        '
        If node Is Nothing Then
            Exit Sub
        End If

        startOffset = entryOffset
        '
        If ParseEntryBounds(TreeSearchEngine.DetailBox.Text.Length, entryOffset, delta, textLength, endOffset) <> 0 Then
            Exit Sub
        End If

        If TreeSearchEngine.ActivePageIndex >= 1 Then
            node = FindNodeByOffset(CType(node.Tag, NodeTag).Index)
        End If
        If delta <> 0 Then
            If itemIndex < childCount Then
                AdjustCountsUpward(node.Nodes(itemIndex), NorveRaFormat.GetNextPreorderNode(node.Nodes(itemIndex)), delta)
            Else
                AdjustCountsUpward(node.Parent, NorveRaFormat.NextSiblingOrUp(node), delta)
            End If
            '
        End If
        box = TreeSearchEngine.DetailBox
        imageBase = TreeSearchEngine.ItemList.Items(itemIndex).ImageIndex
        ' Keeps only the block start, so the mark survives the icon change. Example: if
        ' ImageStride were 8, icon 10 would give base 8, and a leaf entry with text would get 14.
        imageBase -= imageBase Mod NorveRaFormat.ImageStride
        ' ''
        If itemIndex < childCount Then
            If box.Text.Length > 0 Then
                imageExtra = 4
            Else
                imageExtra = 0
            End If
        Else
            If box.Text.Length > 0 Then
                imageExtra = 6
            Else
                imageExtra = 2
            End If
        End If

        If textLength > 0 Then
            lineEnd = box.Text.IndexOf(vbCr)
            If lineEnd = -1 Then
                lineEnd = box.Text.IndexOf(vbLf)
                If lineEnd = -1 Then
                    lineEnd = textLength
                End If
            End If
            If lineEnd > NorveRaFormat.MaxLineWidth Then
                lineEnd = NorveRaFormat.MaxLineWidth
            End If
            summary = box.Text.Substring(0, lineEnd).Trim()
            If summary.Length = 0 Then
                summary = "概略なし"
            End If
        Else
            summary = ""
        End If

        _layoutRow = imageBase + imageExtra  '
        '
        If imageExtra = 6 OrElse imageExtra = 2 Then
            Call UpdateListItems(startOffset, delta, _layoutRow, summary, 1, "")
        Else
            Call UpdateListItems(startOffset, delta, _layoutRow, summary, 0, "")
        End If
        '
        Call ReplaceEntryText(box.Text, entryOffset, textLength, endOffset)
        box = Nothing
    End Sub

    ''' <summary>
    ''' text 位置調整
    ''' </summary>
    Private Function ParseEntryBounds(ByVal newLength As Integer, ByRef entryOffset As Integer, ByRef delta As Integer, ByRef textLength As Integer, ByRef endOffset As Integer) As Integer


        ' Measures the entry at entryOffset against a new text of newLength characters. On return,
        ' entryOffset points at the terminator, or at the separator when the entry has no text,
        ' endOffset points at the separator, and delta is the change in DataText length. The
        ' function returns -1 when no separator follows, and callers then stop.
        Dim oldLength As Integer
        Dim segment As String
        Dim terminatorIndex As Integer


        endOffset = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, entryOffset)
        If endOffset < 0 Then
            Return -1
        End If
        '
        segment = NorveRaFormat.DataText.Substring(entryOffset, endOffset - entryOffset)
        textLength = newLength
        terminatorIndex = segment.IndexOf(NorveRaFormat.TerminatorChar)
        If terminatorIndex = -1 Then
            entryOffset = endOffset
            oldLength = -1
        Else
            entryOffset = entryOffset + terminatorIndex
            ' oldLength counts the text after the terminator, with -1 standing for no terminator
            ' at all. A new length of 0 is also turned into -1, so delta includes adding or
            ' dropping the terminator. Example: 11 old characters and 15 new give delta 4; no old
            ' text and 5 new give 6; 11 old characters and an empty box give -12.
            oldLength = segment.Length - terminatorIndex - 1
        End If

        '
        If textLength = 0 Then
            textLength = -1
        End If
        delta = textLength - oldLength
        '
        Return 0
        '
    End Function

    ' サブノードを除いた節のテキストを更新
    Private Sub ReplaceEntryText(ByVal newText As String, ByVal startOffset As Integer, ByVal textLength As Integer, ByVal endOffset As Integer)

        ' Rebuilds DataText as everything before startOffset, then the terminator and the new text
        ' when textLength is positive, then everything from endOffset onward, which starts with
        ' the separator. With textLength -1, the old terminator and text are both dropped.
        Dim builder As New System.Text.StringBuilder(NorveRaFormat.DataText.Substring(0, startOffset))
        If textLength > 0 Then
            builder.Append(NorveRaFormat.TerminatorChar & newText)
        End If

        builder.Append(NorveRaFormat.DataText.Substring(endOffset))


        NorveRaFormat.DataText = builder.ToString()
        ' DataLength stays the last valid index. PendingIndex is set to 1 after every splice, and
        ' an EditState of 2 becomes 1, with _originalText holding the saved text.
        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
        Utilities.PendingIndex = 1
        If EditState = 2 Then
            EditState = 1
            _originalText = newText
        End If

    End Sub

    ''' <summary>
    ''' Fullpath で兄弟まで　コメント行数の増減を及ぼす
    ''' </summary>
    Private Sub AdjustCountsUpward(ByVal node As System.Windows.Forms.TreeNode, ByVal nextNode As System.Windows.Forms.TreeNode, ByVal delta As Integer)

        ' Spreads a length change of delta through the tags, and returns at once when delta is 0.
        ' The first loop adds delta to HitCount on the tag of node and of each ancestor where it
        ' is positive. The second loop walks nextNode and every node after it in preorder, adding
        ' delta to Index and to any positive HitCount.
        Dim nodeTag As NodeTag
        Dim adjusted As NodeTag
        Dim nextTag As NodeTag
        If delta = 0 Then
            Exit Sub
        End If
        '
        Do Until node Is Nothing
            nodeTag = CType(node.Tag, NodeTag)
            '
            If nodeTag.HitCount > 0 Then
                adjusted = nodeTag
                adjusted.HitCount += delta
            End If
            nodeTag = Nothing
            node = node.Parent
        Loop

        Do Until nextNode Is Nothing
            nextTag = CType(nextNode.Tag, NodeTag)
            adjusted = nextTag
            adjusted.Index += delta
            If nextTag.HitCount > 0 Then
                adjusted = nextTag
                adjusted.HitCount += delta
            End If
            nextTag = Nothing
            nextNode = NorveRaFormat.GetNextPreorderNode(nextNode)
        Loop
    End Sub

    ''' <summary>
    ''' 画面初期化
    ''' </summary>
    Private Sub ResetPaneFlags()
        ' Clears the remembered offsets and directory map indexes of the three list pages, 0 to 2,
        ' so each one reloads on its next use.
        Dim paneIndex As Integer
        For paneIndex = 0 To 2
            _currentOffsets(paneIndex) = 0
            _dirMapIndices(paneIndex) = 0
        Next
    End Sub


End Class
