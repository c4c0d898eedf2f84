' Edits descriptions in a flat text store, NorveRaFormat.DataText, and moves them through the
' clipboard. In that store each entry runs to the next SeparatorChar, and a TerminatorChar splits
' its name from its description. Copying resolves the selected object or a path line to a
' description span and puts it on the clipboard, with a "<!-- )|| path |-->" header added when
' none is there. Pasting reads that header back, finds the entry through FindNodeByPath and
' splices in the new text. Clearing descriptions rewrites DataText and then rebuilds the folder's
' node from it. Path lookup hands its node over through TreeExporter.PreviousRoot, which
' FindNodeByPath consumes.
Option Strict Off
Option Explicit On

Imports System.Text

Partial Public Class MainForm
	Inherits System.Windows.Forms.Form

    '■選択項目の移動
    Private Sub ReorderSelectedItems()

        Dim MoveTarget As Integer
        Dim MoveStart As Integer
        Dim FocusIndex As Integer
        ' MoveStart is read only by state 6, where it is the first list index to rewrite.
        Dim MoveState As Integer = GetMoveState(MoveTarget, MoveStart)
        Dim LastIndex As Integer
        Dim i As Integer
        Dim DeltaTotal As Integer
        Dim ItemLength As Integer
        Dim StartPos As Integer
        Dim EndPos As Integer
        Dim Item As ListViewItem
        Dim Kind As Integer
        Dim Offsets As Integer()
        Dim SelectedIdx As Integer()
        Dim Builder As StringBuilder
        Dim FolderNode As TreeNode
        Dim Lengths As Integer()
        Dim FolderOffset As Integer
        Dim PageIndex As Integer

        Select Case MoveState
            Case Is >= 7
            Case Is <= 1
                ' Kinds 4 and 6 are the ones the paste code gives to entries that have a
                ' description, so a folder whose kind is 0 has nothing to clear.
                If TreeSearchEngine.FolderTree.SelectedNode.ImageIndex Mod NorveRaFormat.ImageStride = 0 Then
                    Exit Sub
                End If
                ' A snapshot is taken before the box is cleared, so the edit can be undone.
                ' EditState 2 then marks the box as edited before focus returns to the tree.
                CaptureSnapshot()
                TreeSearchEngine.ContentBox.Select()
                TreeSearchEngine.ContentBox.Clear()
                EditState = 2
                TreeSearchEngine.FolderTree.Select()
            Case 2, 5
                ' Only the first selected item is tested. Kinds 0 and 2 are folders and files
                ' without a description, so the method leaves.
                Kind = TreeSearchEngine.ItemList.SelectedItems(0).ImageIndex Mod NorveRaFormat.ImageStride
                Select Case Kind
                    Case 0, 2
                        Exit Sub
                End Select
                CaptureSnapshot()
                TreeSearchEngine.DetailBox.Select()
                TreeSearchEngine.DetailBox.Clear()
                EditState = 2
                TreeSearchEngine.ItemList.Select()
            Case Else
                ' The selected indices are copied now because the list is rebuilt or refreshed
                ' below, and the selection is restored from this copy afterwards.
                ReDim SelectedIdx(TreeSearchEngine.ItemList.SelectedIndices.Count - 1)
                For i = 0 To SelectedIdx.Length - 1
                    SelectedIdx(i) = TreeSearchEngine.ItemList.SelectedIndices(i)
                Next
                Select Case MoveState
                    Case 3, 4
                        ' Each item's Tag holds its entry's offset in DataText. An entry's length
                        ' is the gap to the next offset, e.g. offsets 100 and 130 give length 30.
                        LastIndex = TreeSearchEngine.ItemList.Items.Count - 1
                        ReDim Offsets(LastIndex)
                        ReDim Lengths(LastIndex)
                        Offsets(0) = DirectCast(TreeSearchEngine.ItemList.Items(0).Tag, Integer)
                        For i = 1 To LastIndex
                            Offsets(i) = DirectCast(TreeSearchEngine.ItemList.Items(i).Tag, Integer)
                            Lengths(i - 1) = Offsets(i) - Offsets(i - 1)
                        Next
                        FolderOffset = DirectCast(TreeSearchEngine.FolderTree.Tag, Integer)
                        FolderNode = FindNodeByOffset(FolderOffset)
                        ' After the loop, i is LastIndex + 1. The returned offset is where the
                        ' folder's entries end, and -1 means they run to the end of DataText.
                        StartPos = NorveRaFormat.ComputeNodeOffset(FolderNode, FolderOffset, i, -1)
                        If StartPos = -1 Then StartPos = NorveRaFormat.DataText.Length
                        ' The last item has no next offset, so its length is measured up to
                        ' StartPos.
                        Lengths(LastIndex) = StartPos - Offsets(LastIndex)
                        Builder = New StringBuilder()
                        DeltaTotal = 0
                        For i = 0 To LastIndex
                            Item = TreeSearchEngine.ItemList.Items(i)
                            If Item.Selected Then
                                Kind = Item.ImageIndex Mod NorveRaFormat.ImageStride
                                Select Case Kind
                                    Case 4, 6
                                        ' A described item keeps only its first Text.Length + 2
                                        ' characters plus a new separator, which drops its
                                        ' description. The length change is those kept characters
                                        ' + 1 − old length. For example, a name of 5 characters
                                        ' with an old entry of 20 gives 7 + 1 − 20 = −12.
                                        ItemLength = Item.Text.Length + 2
                                        Builder.Append(NorveRaFormat.DataText.Substring(Offsets(i), ItemLength) & NorveRaFormat.SeparatorChar)
                                        ItemLength = ItemLength + 1 - Lengths(i)
                                        DeltaTotal += ItemLength
                                    Case Else
                                        ' Unselected or undescribed entries are copied unchanged,
                                        ' so Builder covers the same span as before.
                                        Builder.Append(NorveRaFormat.DataText.Substring(Offsets(i), Lengths(i)))
                                End Select
                            Else
                                Builder.Append(NorveRaFormat.DataText.Substring(Offsets(i), Lengths(i)))
                            End If
                        Next
                        ' A total of zero means no selected item had a description, so DataText is
                        ' left as it is.
                        If DeltaTotal = 0 Then
                            Exit Sub
                        End If
                        CaptureSelectionLabels()
                        CaptureSnapshot()
                        ' Everything from the first item's offset up to StartPos is replaced by
                        ' the rebuilt span.
                        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, Offsets(0)) & Builder.ToString() & NorveRaFormat.DataText.Substring(StartPos)
                        PageIndex = TreeSearchEngine.ActivePageIndex
                        ' The focus index is read before ReplaceTreeNode, because that call clears
                        ' the tabs and rebuilds the list.
                        FocusIndex = TreeSearchEngine.ItemList.FocusedItem.Index
                        ' FolderNode is passed ByRef, and ReplaceTreeNode sets it to Nothing.
                        ReplaceTreeNode(FolderNode, Builder.Length, 1)
                        MainTabs.SelectedIndex = PageIndex
                        TreeSearchEngine.ItemList.Select()
                    Case 6
                        ' State 6 walks from MoveStart to the end of the list, using CursorPos as
                        ' the read position in DataText.
                        StartPos = DirectCast(TreeSearchEngine.ItemList.Items(MoveStart).Tag, Integer)
                        NorveRaFormat.CursorPos = StartPos
                        Builder = New StringBuilder()
                        For i = MoveStart To TreeSearchEngine.ItemList.Items.Count - 1
                            Item = TreeSearchEngine.ItemList.Items(i)
                            Kind = Item.ImageIndex Mod NorveRaFormat.ImageStride
                            If Item.Selected Then
                                Builder.Append(NorveRaFormat.DataText.Substring(NorveRaFormat.CursorPos, Item.Text.Length + 2) & NorveRaFormat.SeparatorChar)
                                ' FocusIndex is used here only as a flag for "at least one
                                ' selected item of kind 6". It starts at 0, and if it stays 0
                                ' nothing is written.
                                If Kind = 6 Then FocusIndex = 1
                                ' CursorPos jumps past the old entry to just after its next
                                ' separator, skipping the dropped description.
                                NorveRaFormat.CursorPos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, NorveRaFormat.CursorPos + 3) + 1
                            Else
                                ' Unselected entries are read through ReadFieldToken from
                                ' CursorPos and written back with their separator.
                                Builder.Append(NorveRaFormat.ReadFieldToken() & NorveRaFormat.SeparatorChar)
                            End If
                        Next
                        If FocusIndex = 0 Then
                            Exit Sub
                        End If
                        EndPos = NorveRaFormat.CursorPos
                        ' This is the length change of the rewritten span, which is negative when
                        ' descriptions were removed. It is pushed into the folder's counts and the
                        ' item offsets.
                        ItemLength = Builder.Length - (EndPos - StartPos)
                        FolderNode = FindNodeByOffset(CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index)
                        CaptureSnapshot()
                        PropagateCountDelta(FolderNode, ItemLength)
                        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, StartPos) & Builder.ToString() & NorveRaFormat.DataText.Substring(EndPos)
                        ' DataLength is kept as the index of the last character of DataText.
                        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
                        Utilities.PendingIndex = 1
                        FocusIndex = TreeSearchEngine.ItemList.FocusedItem.Index
                        ' Offsets after StartPos are moved by the same delta, so the item Tags
                        ' point into the new text.
                        ShiftItemOffsets(StartPos, ItemLength)
                        RefreshEditorState()
                End Select
                TreeSearchEngine.ItemList.SelectedItems.Clear()
                For i = 0 To SelectedIdx.Length - 1
                    TreeSearchEngine.ItemList.Items(SelectedIdx(i)).Selected = True
                Next
                ' When no focus index was found, focus falls back to the first restored selection.
                If FocusIndex < 0 Then FocusIndex = SelectedIdx(0)
                TreeSearchEngine.ItemList.Items(FocusIndex).Focused = True
                EnsureItemVisible(TreeSearchEngine.ItemList.Items(FocusIndex))
        End Select

    End Sub

    '■ノードの作り直し
    Public Function ReplaceTreeNode(ByRef TargetNode As TreeNode, ByVal NewLength As Integer, ByVal Mode As Integer) As Integer

        NorveRaFormat.CursorPos = CType(TargetNode.Tag, NodeTag).Index
        Dim OffsetResult As Integer
        Dim ParentNode As TreeNode = TargetNode.Parent
        Dim NewNode As TreeNode
        Dim NodeIndex As Integer

        If ParentNode IsNot Nothing Then
            ' With Mode 1, NewLength (the length of the caller's body) is extended by the node's
            ' header, from CursorPos up to the separator after CursorPos + 3, inclusive. With any
            ' other Mode, NewLength − Mode is passed as the index argument instead.
            If Mode = 1 Then
                NewLength += (NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, NorveRaFormat.CursorPos + 3) - NorveRaFormat.CursorPos + 1)
            Else
                NodeIndex = NewLength - Mode
            End If
            OffsetResult = NorveRaFormat.ComputeNodeOffset(TargetNode, NorveRaFormat.CursorPos, NodeIndex, NewLength)
            ' NodeIndex is reset to the node's sibling position so the rebuilt node is inserted
            ' where the old one was.
            NodeIndex = TargetNode.Index
        End If

        NewNode = New TreeNode()
        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
        NorveRaFormat.StatusCode = 0
        ' The parse starts at CursorPos, which was set above to the node's offset, and reports
        ' failure through StatusCode.
        NorveRaFormat.SetNodeFromData(NewNode)

        If NorveRaFormat.StatusCode = 0 Then
            FolderTree2.SelectedNode = Nothing
            Utilities.PendingIndex = 1
            ' Selection events are suppressed while the tabs are cleared, so handlers do not react
            ' to the half-rebuilt tree.
            TreeSearchEngine.SuppressSelectionEvents = 1
            ClearTabs(3)
            TreeSearchEngine.SuppressSelectionEvents = 0
            If ParentNode Is Nothing Then
                FolderTree2.Nodes.Clear()
                FolderTree2.Nodes.Add(NewNode)
            Else
                TargetNode.Remove()
                ParentNode.Nodes.Insert(NodeIndex, NewNode)
            End If
            TreeSearchEngine.SuppressSelectionEvents = 0
            FolderTree2.Tag = -1
            ' The old node's children are dropped, and the caller's reference is cleared through
            ' ByRef, before the collection is forced.
            TargetNode.Nodes.Clear()
            TargetNode = Nothing
            GC.Collect()
            EditState = 0
            ViewMode = 0
            RestoreSelection()
            ' The new node is selected only when TreeExporter.LeafCount is nonzero.
            If TreeExporter.LeafCount <> 0 Then TreeSearchEngine.FolderTree.SelectedNode = NewNode
            Return 0
        End If

        ' On a parse failure the code reports the status, empties the stored text and raises a
        ' refresh, so the view is rebuilt from the emptied data.
        MsgBox("rmkNode エラー値:" & NorveRaFormat.StatusCode.ToString(), MsgBoxStyle.OkOnly)
        NorveRaFormat.DataText = ""
        OnRefreshRequested(Nothing, Nothing)
        Return -1

    End Function

    Private Sub HandleCopyClick(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem353.Click
        CopyDescriptionToClipboard()
    End Sub

    Private Sub HandlePasteClick(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem363.Click
        PasteDescriptionFromClipboard()
    End Sub

    '■説明を上書き
    Public Sub PasteDescriptionFromClipboard()

        RefreshSelection()

        Dim TNodeSaveUpper As TreeNode
        Dim FileName As String
        Dim StartIndex As Integer
        Dim FileCount As Integer
        Dim FolderIndex As Integer
        Dim ListErr As Integer
        Dim CB As IDataObject
        Dim ClipText As String
        Dim c_msg As String

        '■処理名
        Dim fName As String = "クリップボードから説明の上書き"

        '■初期化
        TNodeSaveUpper = Nothing

        '■パスを拾う
        FileName = ""
        StartIndex = 0
        FileCount = 0
        FolderIndex = -1
        CB = Clipboard.GetDataObject()

        If CB.GetDataPresent(DataFormats.Text) = True = True Then
            ' Separator and terminator characters in the pasted text are swapped for ReservedChar
            ' and ExtraChar, so the text cannot break the entry layout of DataText.
            Dim sb As New StringBuilder(CStr(CB.GetData(DataFormats.Text)))
            sb.Replace(NorveRaFormat.SeparatorChar, NorveRaFormat.ReservedChar)
            sb.Replace(NorveRaFormat.TerminatorChar, NorveRaFormat.ExtraChar)
            ClipText = sb.ToString
        Else
            '※クリップボードから取得した内容にテキストデータがない
            c_msg = "現在のクリップボードにテキストデータはありません。"
            GoTo skip
        End If

        c_msg = ""
        ' ParseClipboardPath rewrites ClipText through ByRef and puts the header's path into
        ' c_msg. From here on, c_msg is the path and later the prompt.
        If ParseClipboardPath(ClipText, c_msg) <> 0 Then
            c_msg = "オブジェクトのパスを検出できません。"
        Else
            ' On failure FindNodeByPath appends its message to c_msg and sets the node to Nothing,
            ' so skip shows that text.
            FindNodeByPath(c_msg, c_msg, "", TNodeSaveUpper, FileName, StartIndex, FileCount, FolderIndex)
            If TNodeSaveUpper Is Nothing Then
                GoTo skip
            End If

            If TreeSearchEngine.ActivePageIndex <> 0 Then
                TreeSearchEngine.PushHistory(TreeSearchEngine.CurrentHistoryEntry())
                MainTabs.SelectedIndex = 0
            End If

            Dim Delimita As Integer
            ' JumpToPath returning 0 aborts the paste. Returning 2 means a file, so the detail box
            ' is used. Any other value means a folder, so the content box is used.
            Delimita = JumpToPath(0, 1, c_msg)
            If Delimita = 0 Then
                Exit Sub
            End If

            ListErr = 0
            Dim TXT As TextBox
            If Delimita = 2 Then
                'ファイルの場合
                TXT = TreeSearchEngine.DetailBox
                If Not TXT.Visible Then
                    ' When the needed text box is hidden, ListErr chooses which pane to toggle
                    ' open. That choice depends on which side is active.
                    If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                        ListErr = 2
                    Else
                        ListErr = 1
                    End If
                End If
            Else
                'フォルダーの場合
                TXT = TreeSearchEngine.ContentBox
                If Not TXT.Visible Then
                    ' A folder whose content box is hidden, while the detail box is shown for a
                    ' node other than the root, is edited in the detail box after moving up to the
                    ' parent folder.
                    If Not (TreeSearchEngine.DetailBox.Visible AndAlso TreeSearchEngine.FolderTree.Nodes(0) IsNot TreeSearchEngine.FolderTree.SelectedNode) Then
                        If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                            ListErr = 1
                        Else
                            ListErr = 2
                        End If
                    Else
                        TXT = TreeSearchEngine.DetailBox
                        GoToParentFolder(Nothing, Nothing)
                    End If
                End If
            End If

            If ListErr = 1 Then Utilities.Workspace.OnToggleTreePane(Nothing, Nothing)
            If ListErr = 2 Then Utilities.Workspace.OnToggleListPane(Nothing, Nothing)
            TXT.Select()
            TXT.SelectionStart = 0
            TXT.SelectionLength = 0
            TXT.ScrollToCaret()

            '■クエリー
            c_msg &= vbCrLf & "このオブジェクトの説明を変更します。"
            UpdateToolbarState()
            If Utilities.ConfirmYesNoDefault(c_msg, "") = 0 Then
                Exit Sub
            End If

            '■Undo
            CaptureSnapshot()

            '■説明を保存
            TreeExporter.LastText = ClipText
            ' StartIndex is where the old description starts, and FileCount is its length. PCount
            ' is the end of that description.
            Dim PCount As Integer = StartIndex
            If FileCount > 0 Then
                PCount += FileCount
            End If
            ' SelectStart moves back one, onto the terminator, when a description exists, so the
            ' replaced span includes the terminator.
            Dim SelectStart As Integer = StartIndex
            If FileCount > 0 Then
                SelectStart -= 1
            End If
            Dim PLength As Integer = FileCount
            If PLength = 0 Then
                PLength -= 1
            End If
            '☆説明テキスト長さ
            Dim Length2 As Integer = TreeExporter.LastText.Length
            If Length2 = 0 Then
                Length2 -= 1
            End If
            ' Length1 is the change in DataText length, where −1 stands for "no terminator". For
            ' example, old 5 and new 8 gives 3. Old 0 and new 4 gives 4 − (−1) = 5, which adds the
            ' terminator. Old 5 and new 0 gives −1 − 5 = −6, which removes it. Old 0 and new 0
            ' gives 0.
            Dim Length1 As Integer = (Length2 - PLength)

            '■説明用セパレーターの位置と画像
            Dim ImageIndex As Integer
            Dim Length As Integer
            Dim EntryIndex As Integer
            If (FileName.Length = 0) Then
                ImageIndex = TNodeSaveUpper.ImageIndex
                ' A folder's image index is rounded down to a multiple of ImageStride, which
                ' removes its kind before a new one is set below.
                ImageIndex -= ImageIndex Mod NorveRaFormat.ImageStride
                Length = 0
                EntryIndex = CType(TNodeSaveUpper.Tag, NodeTag).Index
                If Length1 <> 0 Then
                    ' A nonzero change is applied to the counts from the folder up the tree,
                    ' bounded by its next node in preorder.
                    AdjustCountsUpward(TNodeSaveUpper, NorveRaFormat.GetNextPreorderNode(TNodeSaveUpper), Length1)
                End If
            Else
                ' For a file, the entry starts at SelectStart minus the name and its two prefix
                ' characters. With UseExtendedRanges, its low nibble is read from the character
                ' after that start.
                EntryIndex = SelectStart - FileName.Length - 2
                If NorveRaFormat.UseExtendedRanges Then
                    ImageIndex = AscW(NorveRaFormat.DataText(EntryIndex + 1)) And NorveRaFormat.LowNibbleMask
                Else
                    ImageIndex = 0
                End If
                ImageIndex = (ImageIndex * NorveRaFormat.ImageStride) + 2
                Length = 1
                If Length1 <> 0 Then
                    ' For a file, the counts are adjusted from its parent upward, bounded by the
                    ' next sibling or the next node up.
                    AdjustCountsUpward(TNodeSaveUpper.Parent, NorveRaFormat.NextSiblingOrUp(TNodeSaveUpper), Length1)
                End If
            End If

            If Length2 > 0 Then
                ' Adding 4 gives kind 4 for folders and 6 for files, which marks that a
                ' description is present.
                ImageIndex += 4
            End If

            '■1行目を取り出し
            Dim Message As String
            Dim strl As String
            Message = TreeExporter.LastText
            If Length2 > 0 Then
                ' The list label is the first line of the new text, capped at MaxLineWidth and
                ' trimmed. A blank first line gets the fixed placeholder label.
                Delimita = Message.IndexOf(vbCr)
                If Delimita = -1 Then
                    Delimita = Length2
                End If
                If Delimita > NorveRaFormat.MaxLineWidth Then
                    Delimita = NorveRaFormat.MaxLineWidth
                End If
                strl = Message.Substring(0, Delimita).Trim()
                If strl.Length = 0 Then
                    strl = "概略なし"
                End If
            Else
                strl = ""
            End If

            '■テキスト出力作業
            Delimita = TreeSearchEngine.ActivePageIndex
            ' ActivePageIndex is −1 while the list is updated and is restored from Delimita
            ' afterwards. ViewMode is kept in ListErr so the edited box can get focus back.
            TreeSearchEngine.ActivePageIndex = -1
            ListErr = ViewMode
            ViewMode = 0
            If ListErr >= 1 Then
                EditState = 0
                MainTabs.Select()
            End If

            UpdateListItems(EntryIndex, Length1, ImageIndex, strl, Length, "")
            TreeSearchEngine.ActivePageIndex = Delimita

            TreeExporter.LastText = ""

            If ListErr >= 1 Then
                If ListErr = 1 Then
                    TreeSearchEngine.ContentBox.Select()
                Else
                    TreeSearchEngine.DetailBox.Select()
                End If
            End If

            ' The text itself is spliced in last, from SelectStart for Length2 characters, using
            ' the old end PCount.
            ReplaceEntryText(Message, SelectStart, Length2, PCount)
            Exit Sub
        End If

skip:
        Utilities.ShowErrorTitled(c_msg, fName)

    End Sub

    '■説明をコピー
    Public Sub CopyDescriptionToClipboard()

        RefreshSelection()

        Dim StartIndex As Integer
        Dim FileCount As Integer
        Dim FileName As String
        Dim NodeError As Integer
        Dim ObjectNode As TreeNode
        Dim PathMatch As String
        Dim MSG As String
        Dim AbstractsPath As String

        '■準備
        Dim fName As String = "オブジェクトの説明をクリップボードにコピー"

        '■初期化
        AbstractsPath = ""
        PathMatch = ""
        MSG = ""
        ObjectNode = Nothing
        FileName = ""
        StartIndex = 0
        FileCount = 0

        '■パスを拾う
        NodeError = GetSelectedObjectPath(PathMatch, MSG, fName, AbstractsPath, ObjectNode, _
                                          FileName, StartIndex, FileCount)
        ' A result of −1 is an error. A result of 0 means only a path was taken from a text line,
        ' so the description must still be looked up. A result of 1 means the description came
        ' with the selection.
        If NodeError = -1 Then
            GoTo skip
        ElseIf NodeError = 0 Then
            If ExtractPathFromText(PathMatch, MSG, fName, AbstractsPath) <> 0 Then
                GoTo skip
            End If
        End If

        '■説明の先頭にパスがなければ付ける
        NodeError = ParseClipboardPath(AbstractsPath, MSG)
        ' The comparison ignores case. A failed parse, or a header naming another path, gets a new
        ' header line on top.
        If NodeError < 0 OrElse PathMatch.ToUpper() <> MSG.ToUpper() Then
            AbstractsPath = "<!-- )|| " & PathMatch & " |-->" & vbCrLf & AbstractsPath
        End If

        '■クリップボードへ出力
        Clipboard.SetDataObject(AbstractsPath, True)

        Exit Sub
skip:
        Utilities.ShowErrorTitled(MSG, fName)

    End Sub

    '■説明の先頭からパスを取り出す
    Private Function ParseClipboardPath(ByRef PathMatch As String, _
                                        ByRef AbstractsPath As String) As Integer

        Dim sb As New StringBuilder(PathMatch)
        sb.Replace(NorveRaFormat.SeparatorChar, NorveRaFormat.ReservedChar)
        sb.Replace(NorveRaFormat.TerminatorChar, NorveRaFormat.ExtraChar)
        PathMatch = sb.ToString()

        '■パスと説明の切り分け
        Dim DelimittedIndex1 As Integer = PathMatch.IndexOf(")||")
        Dim DelimittedIndex2 As Integer
        Dim PathFinish As Integer
        If DelimittedIndex1 = -1 Then
            Return -1
        End If
        DelimittedIndex1 += 3    '")||".Length
        ' The path ends at the end of the header's line, or at the end of the text if no line
        ' break follows.
        DelimittedIndex2 = PathMatch.IndexOf(vbCrLf, DelimittedIndex1)
        Dim PathStart As String
        If DelimittedIndex2 = -1 Then
            PathStart = PathMatch.Substring(DelimittedIndex1).Trim()
        Else
            PathStart = PathMatch.Substring(DelimittedIndex1, (DelimittedIndex2 - DelimittedIndex1)).Trim()
        End If

        ' The path is cut at a "|" only when one appears at index 3 or later. For example, "C:\a\b
        ' |-->" becomes "C:\a\b".
        PathFinish = PathStart.IndexOf("|")
        If PathFinish = -1 Then
        Else
            If PathFinish >= 3 Then
                PathStart = PathStart.Substring(0, PathFinish).Trim()
            End If
        End If

        '■パスのチェック
        If PathStart.Length <= 2 Then
            Return -2
        End If
        ' A path rooted without a drive passes. Otherwise a form such as "D:\x" is required.
        If Utilities.IsRootedWithoutDrive(PathStart) Then
            ' A system without drive letters roots a full path at its separator.
        ElseIf PathStart.Substring(1, 2) <> ":\" Then
            Return -3
        ElseIf Char.IsLetter(PathStart(0)) = False Then
            Return -4
        End If

        AbstractsPath = PathStart

        Return 0

    End Function

    '■選択中のオブジェクトのパスを拾う
    Private Function GetSelectedObjectPath(ByRef PathMatch As String, _
                                           ByRef MSG As String, _
                                           ByVal fName As String, _
                                           ByRef AbstractsPath As String, _
                                           ByRef ObjectNode As TreeNode, _
                                           ByRef FileName As String, _
                                           ByRef StartIndex As Integer, _
                                           ByRef FileCount As Integer) As Integer

        ObjectNode = Nothing
        FileName = ""
        StartIndex = 0
        FileCount = 0

        Dim TXT As TextBox = GetActiveTextBox()
        AbstractsPath = ""
        PathMatch = ""
        If TXT IsNot Nothing Then
            With TXT

                '説明内のパス取り出し:開始カーソルの位置
                Dim SelectStart As Integer = .SelectionStart
                Dim Delimita As Integer = 0

                '説明内のパス取り出し:パスの先頭位置
                If SelectStart >= 2 Then
                    ' The line start is the character after the last CRLF before the caret. It is
                    ' 0 when there is none or the caret is in the first two characters.
                    Delimita = .Text.LastIndexOf(vbCrLf, SelectStart - 1)
                    If Delimita = -1 Then
                        Delimita = 0
                    Else
                        Delimita += 2
                    End If
                End If

                '説明内のパス取り出し:パスの文字長さ、及び、パスの切り出し
                Dim SelectStartEnd As Integer = .Text.IndexOf(vbCrLf, SelectStart)
                If SelectStartEnd = -1 Then SelectStartEnd = .TextLength
                SelectStartEnd -= Delimita
                PathMatch = .Text.Substring(Delimita, SelectStartEnd)

                '説明内のパス切り出し:説明――パス
                Dim Slash As Integer = PathMatch.IndexOf("||")
                If Slash >= 0 Then
                    PathMatch = PathMatch.Substring(Slash + 2)
                End If
                PathMatch = PathMatch.Trim()

            End With

            '説明内のパス切り出し:先頭の「[?]」を切り捨て
            If PathMatch.Length >= 3 Then
                ' A leading three-character tag of the form "[x]" is removed.
                If PathMatch(0) = "["c AndAlso _
                   PathMatch(2) = "]"c Then
                    PathMatch = PathMatch.Substring(3).Trim()
                End If
            End If
            If PathMatch.Length = 0 Then
                GoTo skip
            End If

            Return 0
        End If

        If TreeSearchEngine.ActivePageIndex < 3 Then

            Dim CI As Integer
            Dim l As Integer
            Dim ItemIndex As Integer

            If GetActiveControl() Is TreeSearchEngine.ItemList Then
                'ファイル一覧の場合
                If TreeSearchEngine.ItemList.SelectedIndices.Count <> 1 Then
                    GoTo skip
                End If
                ItemIndex = TreeSearchEngine.ItemList.SelectedIndices(0)
                PathMatch = GetCurrentPath()
                ' A separator is added only when the folder path has 4 or more characters before
                ' the file name is appended.
                If PathMatch.Length >= 4 Then
                    PathMatch = PathMatch & NorveRaFormat.DirectorySeparator
                End If
                FileName = TreeSearchEngine.ItemList.SelectedItems(0).Text
                PathMatch = PathMatch & FileName
                CI = DirectCast(TreeSearchEngine.ItemList.SelectedItems(0).Tag, Integer)
                ObjectNode = TreeSearchEngine.FolderTree.SelectedNode
                ' Items below ItemList.Tag are child nodes of the selected folder, so the child
                ' node is used and FileName is cleared.
                If ItemIndex < DirectCast(TreeSearchEngine.ItemList.Tag, Integer) Then
                    '☆子ノード
                    ObjectNode = ObjectNode.Nodes(ItemIndex)
                    FileName = ""
                End If
            ElseIf GetActiveControl() Is TreeSearchEngine.FolderTree Then
                'フォルダの場合
                If TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then
                    GoTo skip
                End If
                PathMatch = GetCurrentPath()
                ObjectNode = TreeSearchEngine.FolderTree.SelectedNode
                CI = CType(ObjectNode.Tag, NodeTag).Index
            Else
                GoTo skip
            End If

            ' The entry runs from CI to the next separator. An entry with 2 or fewer characters
            ' before it is rejected.
            StartIndex = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, CI)
            If StartIndex <= CI + 2 Then
                GoTo skip
            End If
            AbstractsPath = NorveRaFormat.DataText.Substring(CI, StartIndex - CI)
            l = AbstractsPath.IndexOf(NorveRaFormat.TerminatorChar)
            If l <> -1 Then
                ' With a terminator, StartIndex moves to the first description character. Without
                ' one, the description is empty and StartIndex stays at the separator.
                StartIndex += (l + 1)
                AbstractsPath = AbstractsPath.Substring(l + 1)
            Else
                AbstractsPath = ""
            End If

            '■カウント
            FileCount = AbstractsPath.Length
            Return 1

        End If

skip:
        MSG = "単一オブジェクトのパスを指定してください"
        Return -1

    End Function

    '■説明欄のパスからオブジェクトの説明を取り出す
    Private Function ExtractPathFromText(ByRef PathMatch As String, _
                                         ByRef MSG As String, _
                                         ByVal fName As String, _
                                         ByRef AbstractsPath As String) As Integer

        '■不正パス検査
        If PathMatch.Length > 80 Then
            MSG = PathMatch.Substring(0, 80) + "..."
        Else
            MSG = PathMatch
        End If

        MSG += vbCrLf + vbCrLf

        Dim PathLength As Integer = ResolveLinePath(PathMatch, MSG, fName, 100)
        If PathLength <> 0 Then
            Return -1
        End If

        '■検査対象のパス内にオブジェクトは存在するか

        Dim NodePitch As TreeNode = Nothing
        Dim PathExtract As String = ""
        Dim StartIndex As Integer = 0
        Dim FileCount As Integer = 0
        Dim FolderIndex As Integer = -1

        FindNodeByPath(PathMatch, MSG, fName, NodePitch, PathExtract, StartIndex, FileCount, FolderIndex)
        If NodePitch Is Nothing Then
            Return -1
        End If

        ' StartIndex and FileCount come from FindNodeByPath, and a count of 0 gives an empty
        ' description.
        AbstractsPath = NorveRaFormat.DataText.Substring(StartIndex, FileCount)

        Return 0

    End Function

    '■パスから登録済みオブジェクトのノードと説明の位置を探す
    Private Sub FindNodeByPath(ByVal PathMatch As String, _
                               ByRef MSG As String, _
                               ByVal fName As String, _
                               ByRef ObjectNode As TreeNode, _
                               ByRef FileName As String, _
                               ByRef StartIndex As Integer, _
                               ByRef FileCount As Integer, _
                               ByRef FolderIndex As Integer)

        ObjectNode = Nothing
        FileName = ""
        StartIndex = 0
        FileCount = 0
        FolderIndex = -1

        Dim RootParts As String() = ParsePathParts(RootPath)
        Dim PathParts As String() = ParsePathParts(PathMatch)
        Dim EntryPos As Integer
        Dim EntryStart As Integer
        Dim EntryEnd As Integer
        Dim TermPos As Integer
        Dim NodeCount As Integer
        Dim NodeInfo As NodeTag

        If RootParts Is Nothing OrElse PathParts Is Nothing Then
            GoTo skip
        End If

        ' MatchPaths compares the parsed root with the path and leaves its result in MergeMode,
        ' _matchIndex and _matchDepth. The Do … Loop While False runs once and serves only as a
        ' block to leave.
        MatchPaths(RootParts, PathParts)
        Do
            Select Case MergeMode
                Case 1, 3
                    GoTo skip
                Case 2
                    If _matchIndex < PathParts.Length - 1 Then GoTo skip
                    If _matchDepth <> -1 Then GoTo skip
                    ' The file name is the matched part with the previous part's length removed.
                    ' One more character is also dropped unless _matchIndex is 1.
                    FileName = PathParts(_matchIndex).Substring(PathParts(_matchIndex - 1).Length + CInt(IIf(_matchIndex = 1, 0, 1)))
                Case 4
                Case 5
                    If _matchDepth <> 1 Then
                        Exit Do
                    End If
                Case Else
                    GoTo skip
            End Select
        Loop While False

        ' The matched node is handed over through TreeExporter.PreviousRoot and cleared after
        ' reading, so each match is used only once.
        ObjectNode = TreeExporter.PreviousRoot
        If ObjectNode Is Nothing Then
            Exit Sub
        End If
        TreeExporter.PreviousRoot = Nothing
        NodeInfo = CType(ObjectNode.Tag, NodeTag)

        If FileName.Length = 0 Then
            'フォルダーの場合
            EntryPos = NodeInfo.Index
            EntryEnd = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, EntryPos)
            If EntryEnd <= EntryPos + 2 Then GoTo skip
            ' With no terminator, the description is empty at the separator. With one, it starts
            ' after the terminator and runs to the separator.
            StartIndex = EntryEnd
            PathMatch = NorveRaFormat.DataText.Substring(EntryPos, EntryEnd - EntryPos)
            EntryEnd = PathMatch.IndexOf(NorveRaFormat.TerminatorChar)
            If EntryEnd <> -1 Then
                StartIndex = EntryPos + EntryEnd + 1
                FileCount = PathMatch.Length - EntryEnd - 1
            End If
        Else
            'ファイルの場合
            EntryPos = NodeInfo.HitCount
            ' NodeCount starts at the folder's direct child count and grows by one for each entry
            ' passed before the match. It ends in FolderIndex.
            NodeCount = ObjectNode.GetNodeCount(False)
            If EntryPos <= 0 Then GoTo skip
            Do
                EntryStart = EntryPos
                PathMatch = NorveRaFormat.ReadNodeEntryNoTerm(EntryPos)
                TermPos = PathMatch.IndexOf(NorveRaFormat.TerminatorChar)
                If TermPos <> -1 Then
                    PathMatch = PathMatch.Substring(0, TermPos)
                    If PathMatch = FileName Then
                        StartIndex = EntryStart
                        ' The name is followed by a terminator, and the description runs from the
                        ' character after that terminator up to the next separator.
                        EntryPos = EntryStart + 3 + TermPos
                        EntryEnd = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, EntryPos)
                        If EntryEnd = -1 Then GoTo skip
                        StartIndex = EntryPos
                        FileCount = EntryEnd - EntryPos
                        Exit Do
                    End If
                Else
                    If PathMatch = FileName Then
                        ' A matching entry with no terminator gets an empty description placed
                        ' just after its name.
                        StartIndex = EntryStart + 2 + PathMatch.Length
                        FileCount = 0
                        Exit Do
                    End If
                End If
                ' A close marker or dash marker at the start of an entry ends the folder's file
                ' entries, so the name was not found.
                If NorveRaFormat.DataText(EntryStart) = NorveRaFormat.CloseMarkerChar OrElse _
                   NorveRaFormat.DataText(EntryStart) = NorveRaFormat.DashMarkerChar Then
                    GoTo skip
                End If
                If EntryPos = 0 Then GoTo skip
                NodeCount += 1
            Loop
            FolderIndex = NodeCount
        End If
        Exit Sub

skip:
        MSG = MSG & vbCrLf & "登録済みオブジェクトのパスを指定してください"
        FileName = ""
        ObjectNode = Nothing

    End Sub

    '■パスのオブジェクトへ移動
    Public Function NavigateToPath(ByVal PathMatch As String, ByVal PageIndex As Integer) As Integer

        RefreshSelection()

        Dim StartIndex As Integer
        Dim FileCount As Integer
        Dim FileName As String
        Dim FolderIndex As Integer
        Dim JumpResult As Integer
        Dim ObjectNode As TreeNode = Nothing

        FileName = ""
        StartIndex = 0
        FileCount = 0
        FolderIndex = -1
        Dim MSG As String = PathMatch
        ' MSG is both the path and the message. FindNodeByPath changes MSG only on failure, so the
        ' jump gets the unchanged path.
        FindNodeByPath(MSG, MSG, "", ObjectNode, FileName, StartIndex, FileCount, FolderIndex)
        If ObjectNode Is Nothing Then
            Return -1
        Else
            JumpResult = JumpToPath(PageIndex, 1, MSG)
            Return 1
        End If

    End Function

    '■ツリーのルートに合わせてパスを置き換えて移動
    Private Sub SyncTreeWithPath(ByVal PathMatch As String)

        Dim RootPathText As String
        Dim DrivePath As String

        If TreeSearchEngine.ActivePageIndex < 3 Then
            If TreeSearchEngine.FolderTree.GetNodeCount(False) = 0 Then
                Exit Sub
            End If
            RootPathText = BuildNodePath(TreeSearchEngine.FolderTree.Nodes(0), True)
            DrivePath = ExpandDrivePath(RootPathText)
            If DrivePath.Length > PathMatch.Length Then
                Exit Sub
            End If
            If DrivePath.ToUpper() <> PathMatch.ToUpper().Substring(0, DrivePath.Length) Then
                Exit Sub
            End If
            PathMatch = RootPathText & PathMatch.Substring(DrivePath.Length)
            NavigateToPath(PathMatch, TreeSearchEngine.ActivePageIndex)
        End If

    End Sub

    '■選択中のオブジェクトのパスで移動
    Private Sub NavigateFromSelection(ByVal Target As Integer)

        RefreshSelection()

        Dim StartIndex As Integer
        Dim FileCount As Integer
        Dim NodeError As Integer
        Dim FileName As String
        Dim ObjectNode As TreeNode
        Dim PathMatch As String
        Dim MSG As String
        Dim AbstractsPath As String = ""
        PathMatch = ""
        MSG = ""
        Dim fName As String = ""
        ObjectNode = Nothing
        FileName = ""
        StartIndex = 0
        FileCount = 0
        NodeError = GetSelectedObjectPath(PathMatch, MSG, fName, AbstractsPath, ObjectNode, _
                                          FileName, StartIndex, FileCount)

        Dim RootPathText As String
        Dim DrivePath As String
        Dim Tree As TreeView

        If NodeError <> -1 Then
            If Target = 0 Then
                ' With Target 0, a path taken from a text line (result 0) does nothing.
                If NodeError <> 1 Then
                    Exit Sub
                End If
                PathMatch = ExpandDrivePath(PathMatch)
                If NavigateToPath(PathMatch, 0) >= 1 Then
                    Exit Sub
                End If
            Else
                PathMatch = ExpandDrivePath(PathMatch)
                Tree = FolderTree
                If Target = 2 Then Tree = ItemTree
                If Tree.GetNodeCount(False) = 0 Then
                    Exit Sub
                End If
                RootPathText = BuildNodePath(Tree.Nodes(0), True)
                DrivePath = ExpandDrivePath(RootPathText)
                If DrivePath.Length > PathMatch.Length Then
                    Exit Sub
                End If
                ' A path outside the chosen tree's root, compared without regard to case, is left
                ' alone.
                If DrivePath.ToUpper() <> PathMatch.ToUpper().Substring(0, DrivePath.Length) Then
                    Exit Sub
                End If
                PathMatch = RootPathText & PathMatch.Substring(DrivePath.Length)
                NavigateToPath(PathMatch, Target)
            End If
        End If

    End Sub

End Class
