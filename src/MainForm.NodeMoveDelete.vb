' Keeps NorveRaFormat.DataText and three list view / tree view pairs in step when folder nodes or
' items are renamed, deleted, filtered or moved up and down. Each list item's Tag holds the
' character position of its entry in DataText, and each tree node's NodeTag holds Index plus
' HitCount where that is positive. Every text splice is therefore followed by shifting those
' positions (UpdateListItems, ShiftItemOffsets, ShiftNodeOffsets) or by setting a tree's Tag to -1
' or -2. Up/down moves run MoveItem → SwapListItem, which either swaps two adjacent field tokens
' through SwapAdjacentFields or hands folder items to SwapFolderItem, which swaps text segments,
' child nodes in every tree and their offsets. Text edits end by setting DataLength to the last
' valid index and Utilities.PendingIndex to 1.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " 文字列編集 "

    ' 機能 : 各リストビューの項目のうち、指定された項目番号のものを書き換え、
    '        それより後ろの項目の Tag 値を i_Concat だけずらす
    '
    ' 引数 : ByVal i_Tag          - 更新対象の項目のノードファイル上での項目番号
    '        ByVal i_Concat       - 後続の項目の Tag 値に加算する数
    '        ByVal sim_ImageIndex - 項目のイメージの番号
    '        ByRef s_Path         - 項目の 2 列目に表示する文字列
    '        ByVal i_OptionFlag   - 0 の場合はツリービュー内のノードも更新する
    '        ByVal s_Name         - 項目の名称。空文字列の場合は名称を書き換えない
    Private Sub UpdateListItems(ByVal i_Tag As Integer, ByVal i_Concat As Integer, _
                    ByVal sim_ImageIndex As Integer, ByRef s_Path As String, _
                    ByVal i_OptionFlag As Integer, ByVal s_Name As String)

        ' Decides the whole pass: when False, only the image and the second column change, and
        ' text boxes are resynced instead of the item and node being renamed.
        Dim b_PathEdit As Boolean = (s_Name.Length > 0)                                         '名称を書き換える場合 True

        ' EditState is held at 0 while lists, nodes and text boxes are rewritten, and the saved
        ' value is put back at the end.
        Dim i_SelectsBackup As Integer = Me.EditState                                           '処理前のバックアップ変数
        Me.EditState = 0

        Dim i_ListIndex, i_ListItemCount, i_ListViewIndex, i_SelectIndex, i_UseComboTextIndex As Integer
        Dim lv_CurrentItem As ListViewItem
        Dim lv_CurrentList As ListView
        Dim tb_ComboText, tb_BufferText, tb_UseComboText As TextBox
        Dim tn_RootNode As TreeNode
        Dim tv_TreeView As TreeView
        Dim c_FocusedControl As Control

        ' ViewMode is read once here and written back at the end, so a change made to it by calls
        ' inside the loop does not survive this method.
        i_UseComboTextIndex = Me.ViewMode
        ' The focused control is captured before any list or node is touched, so focus can be
        ' returned to it afterwards.
        c_FocusedControl = Me.GetActiveControl()

        '選択フォルダノードの種類から、左のテキストボックスを選ぶ
        Select Case i_UseComboTextIndex
            ' ViewMode 1 pairs with ContentBox and 2 with DetailBox; any other value leaves
            ' Nothing, which makes SyncTextBox fall back to ResetTextBox.
            Case 1 : tb_ComboText = TreeSearchEngine.ContentBox
            Case 2 : tb_ComboText = TreeSearchEngine.DetailBox
            Case Else : tb_ComboText = Nothing
        End Select

        ' Each pass handles one pair: 0 is FileListView/FolderTree2, 1 is
        ' DetailListView/FolderTree, 2 is ItemsList/ItemTree. The same number is compared with
        ' TreeSearchEngine.ActivePageIndex and indexes _dirMapIndices.
        For i_ListIndex = 0 To 2
            '各リストビューを設定する
            If i_ListIndex = 0 Then
                lv_CurrentList = Me.FileListView
                tv_TreeView = Me.FolderTree2
                ' ActiveSide decides which box is synced when a list item matches
                ' (tb_UseComboText) and which one is synced when the tree node itself matches
                ' (tb_BufferText).
                If Me.FirstPaneSettings.ActiveSide = 0 Then
                    tb_BufferText = Me.SearchTextBox
                    tb_UseComboText = Me.NameTextBox
                Else
                    tb_BufferText = Me.NameTextBox
                    tb_UseComboText = Me.SearchTextBox
                End If

            ElseIf i_ListIndex = 1 Then
                lv_CurrentList = Me.DetailListView
                tv_TreeView = Me.FolderTree
                If Me.ListSplit.ActiveSide = 0 Then
                    tb_BufferText = Me.SizeTextBox
                    tb_UseComboText = Me.PathTextBox
                Else
                    tb_BufferText = Me.PathTextBox
                    tb_UseComboText = Me.SizeTextBox
                End If

            Else
                lv_CurrentList = Me.ItemsList
                tv_TreeView = Me.ItemTree
                If Me.TextSplit.ActiveSide = 0 Then
                    tb_BufferText = Me.DateTextBox
                    tb_UseComboText = Me.CommentTextBox
                Else
                    tb_BufferText = Me.CommentTextBox
                    tb_UseComboText = Me.DateTextBox
                End If
            End If

            ' i_ListViewIndex counts item positions and is also used as the child index under the
            ' tree's SelectedNode, so list order has to match child node order.
            i_ListViewIndex = 0 : i_SelectIndex = 0                                                 '現在処理中のリスト項目位置を設定

            ' Trees whose Tag is -1 or -2 are skipped entirely, leaving their list Tags unshifted.
            If DirectCast(tv_TreeView.Tag, Integer) >= 0 Then                                       '描画済みのリストビューのみ処理する
                For Each lv_CurrentItem In lv_CurrentList.Items                                     '各項目について行う
                    i_ListItemCount = DirectCast(lv_CurrentItem.Tag, Integer)
                    ' Example: Tags 10, 25, 40 with i_Tag 25 and i_Concat 5 leave 10 alone,
                    ' rewrite the item at 25 in place, and change 40 to 45.
                    If i_ListItemCount >= i_Tag Then
                        If i_ListItemCount = i_Tag Then
                            Dim b_NameModifyChanced As Boolean
                            ' Resync only when this list belongs to a page other than the active
                            ' one and the matching item is its single selected item.
                            b_NameModifyChanced = (TreeSearchEngine.ActivePageIndex <> i_ListIndex) AndAlso _
                                                  (lv_CurrentList.SelectedIndices.Count = 1) AndAlso _
                                                  (lv_CurrentList.SelectedIndices(0) = i_ListViewIndex)

                            If b_NameModifyChanced Then
                                ' With no rename, the selected item's text box is refreshed from
                                ' the combo box while keeping its caret where possible.
                                If Not b_PathEdit Then Call Me.SyncTextBox(tb_UseComboText, tb_ComboText)
                            End If

                            ' Marks that the target was a visible child, so the node-level update
                            ' after the loop is not done for this pair.
                            i_SelectIndex = 1                                                       '対象の項目が見つかった
                            If b_PathEdit Then
                                ' In List view the three edits are bracketed by two identical
                                ' ToggleListViewLayout calls; in other views they are applied
                                ' directly.
                                If lv_CurrentList.View = View.List Then
                                    Call Me.ToggleListViewLayout(i_ListIndex, lv_CurrentList)
                                    lv_CurrentItem.SubItems(0).Text = s_Name
                                    lv_CurrentItem.ImageIndex = sim_ImageIndex
                                    lv_CurrentItem.SubItems(1).Text = s_Path
                                    Call Me.ToggleListViewLayout(i_ListIndex, lv_CurrentList)
                                Else
                                    lv_CurrentItem.SubItems(0).Text = s_Name
                                    lv_CurrentItem.ImageIndex = sim_ImageIndex
                                    lv_CurrentItem.SubItems(1).Text = s_Path
                                End If
                            Else
                                lv_CurrentItem.ImageIndex = sim_ImageIndex
                                lv_CurrentItem.SubItems(1).Text = s_Path
                            End If

                            ' Option 0 also updates the matching child node, which requires the
                            ' tree's SelectedNode to be set and to have a child at this position.
                            If i_OptionFlag = 0 Then                                                'ツリービュー内の項目も更新する
                                Call Me.ApplyNodeImage(tv_TreeView.SelectedNode.Nodes(i_ListViewIndex), sim_ImageIndex)
                                If b_PathEdit Then tv_TreeView.SelectedNode.Nodes(i_ListViewIndex).Text = s_Name
                            End If
                        Else
                            ' Entries after the edited one move by i_Concat, because the edited
                            ' entry's text changed length by that amount.
                            lv_CurrentItem.Tag = i_ListItemCount + i_Concat                         '後続の項目の位置をずらす
                        End If
                    End If
                    i_ListViewIndex += 1
                Next

                ' Recorded after shifting so _dirMapIndices holds the selected item's updated
                ' position.
                If lv_CurrentList.SelectedIndices.Count = 1 Then
                    Me._dirMapIndices(i_ListIndex) = DirectCast(lv_CurrentList.SelectedItems(0).Tag, Integer)
                End If
                ' Realigns the tree's Tag with its selected node's Index, which may have been
                ' shifted elsewhere.
                If tv_TreeView.SelectedNode IsNot Nothing Then tv_TreeView.Tag = DirectCast(tv_TreeView.SelectedNode.Tag, NodeTag).Index
            End If

            ' No list item matched: the edited entry is the node itself rather than one of the
            ' children shown in the list.
            If (i_OptionFlag = 0) AndAlso (i_SelectIndex = 0) Then
                ' On the active page TreeSearchEngine.FolderTree's selected node is edited
                ' directly, and its image only when ViewMode is 1.
                If i_ListIndex = TreeSearchEngine.ActivePageIndex Then
                    If i_UseComboTextIndex = 1 Then
                        Call Me.ApplyNodeImage(TreeSearchEngine.FolderTree.SelectedNode, sim_ImageIndex)
                    End If
                    If b_PathEdit Then TreeSearchEngine.FolderTree.SelectedNode.Text = s_Name
                Else
                    ' On other pages the node is looked up by its position; Nothing means the node
                    ' is not present there and nothing is changed.
                    tn_RootNode = Me.FindNodeInView(tv_TreeView, i_Tag)
                    If tn_RootNode IsNot Nothing Then
                        Call Me.ApplyNodeImage(tn_RootNode, sim_ImageIndex)
                        If b_PathEdit Then tn_RootNode.Text = s_Name

                        ' Only a node that is currently selected has its own text box resynced.
                        If tv_TreeView.SelectedNode Is tn_RootNode Then
                            If Not b_PathEdit Then Call Me.SyncTextBox(tb_BufferText, tb_ComboText)
                        End If
                    End If
                End If
            End If

            ' A tree left at -1 is moved to -2 at the end of its pass; the check at the top of the
            ' loop skips both values.
            If DirectCast(tv_TreeView.Tag, Integer) = -1 Then tv_TreeView.Tag = -2
        Next

        'フォーカスと状態を復元、処理終了
        c_FocusedControl.Select()
        ' Restored after all three passes so the rewrite does not leave ViewMode or EditState
        ' changed.
        Me.ViewMode = i_UseComboTextIndex
        Me.EditState = i_SelectsBackup

    End Sub

    ' 機能 : tb_Supply の文字列を tb_AdjustBase へ写し、
    '        文字の追加・削除に合わせて選択位置を調整する
    Private Sub SyncTextBox(ByVal tb_AdjustBase As TextBox, ByVal tb_Supply As TextBox)
        ' Positive when the source is longer than the target, negative when it is shorter.
        Dim i_Changed As Integer                '追加された文字または削除された文字の量を記憶する(削除の時はマイナス値)
        Dim i_SelectBefore As Integer           '変更前の選択開始位置を記憶する
        Dim i_SelectLast As Integer             '代入後の選択開始位置を記憶する
        Dim i_SelectLength As Integer           '選択されている文字数を記憶する


        ' Without a source box the target is reset rather than copied.
        If tb_Supply Is Nothing Then
            Call Me.ResetTextBox(tb_AdjustBase)
            Exit Sub

        ElseIf tb_AdjustBase.TextLength = 0 Then
            tb_AdjustBase.Text = tb_Supply.Text
            tb_AdjustBase.SelectionLength = 0
            Exit Sub
        End If

        i_SelectBefore = tb_AdjustBase.SelectionStart                                        'ずれる前の選択位置を記憶する
        i_SelectLength = tb_AdjustBase.SelectionLength                                       'ずれる前の選択文字数を記憶する
        i_SelectLast = i_SelectBefore

        ' Example: target "abcdef" with selection 4 length 2 ("ef"), source "abXcdef" with caret 3
        ' gives i_Changed 1.
        i_Changed = tb_Supply.Text.Length - tb_AdjustBase.Text.Length
        If i_Changed > 0 Then '文字列が追加された時
            ' Continuing the example: 3 - 1 = 2 ≤ 4, so the insertion lies before the selection
            ' and its start moves to 5.
            If (tb_Supply.SelectionStart - i_Changed <= i_SelectBefore) Then
                i_SelectLast += i_Changed
            End If
        ElseIf tb_Supply.SelectionStart < i_SelectBefore Then
            ' Example: target "abcdef" with selection at 4, source "abef" with caret 2: 2 + 2 = 4
            ' ≤ 4, so the start moves to 4 - 2 = 2, still on "e".
            If (tb_Supply.SelectionStart - i_Changed <= i_SelectBefore) Then
                i_SelectLast += i_Changed
            Else                                                                '削除された文字上の時
                ' The deleted span covered the old selection start (for example a start of 3 in
                ' the case above), so the caret goes to the deletion point with nothing selected.
                i_SelectLast = tb_Supply.SelectionStart
                i_SelectLength = 0
            End If
        End If

        '範囲外の文字列にならないかをチェックするとともに、選択文字列の同一をチェックする
        Try
            ' The selection is kept only if it still fits in the new text and the same characters
            ' are found at the new start: "ef" at 4 in the old text matches "ef" at 5 in the
            ' example, so length 2 is kept.
            If Not (i_SelectLength = 0) AndAlso (tb_Supply.Text.Length - i_SelectLast >= i_SelectLength) Then
                If tb_AdjustBase.Text.Substring(i_SelectBefore, i_SelectLength) = tb_Supply.Text.Substring(i_SelectLast, i_SelectLength) Then
                    i_Changed = 0                                               '不変
                Else
                    i_Changed = 1                                               '変化した
                End If
            Else
                i_Changed = 1
            End If

            If Not (i_Changed = 0) Then i_SelectLength = 0
        Catch
            i_SelectLength = 0
        End Try

        tb_AdjustBase.Text = tb_Supply.Text

        ' Negative values can come from a large deletion; both fall back to the start of the text.
        If (i_SelectLength < 0) OrElse (i_SelectLast < 0) Then                               '変更後に数値が不正になった場合、訂正する
            i_SelectLength = 0 : i_SelectLast = 0
        End If
        tb_AdjustBase.SelectionStart = i_SelectLast
        tb_AdjustBase.SelectionLength = i_SelectLength

    End Sub


    ''' <summary>
    ''' Sets the box to TreeExporter.LastText with the caret at the start and nothing selected;
    ''' SyncTextBox uses it when there is no source box.
    ''' </summary>
    Private Sub ResetTextBox(ByVal tb_AdjustBase As TextBox)
        tb_AdjustBase.Text = TreeExporter.LastText
        tb_AdjustBase.SelectionStart = 0
        tb_AdjustBase.SelectionLength = 0
    End Sub

    ' 機能 : ツリーノードのイメージ番号を、指定されたイメージ番号の種類に合わせて設定する
    '
    ' 引数 : ByVal tn_ImageModify - イメージ番号の変更対象となるノード
    '        ByVal i_CModifyStep  - 設定するイメージ番号

    Private Sub ApplyNodeImage(ByVal tn_ImageModify As TreeNode, ByVal i_CModifyStep As Integer)
        ' The step is split into a base that is a multiple of ImageStride and a type remainder;
        ' step 2*ImageStride + 4 gives base 2*ImageStride and type 4.
        Dim i_FolderType As Integer = i_CModifyStep Mod NorveRaFormat.ImageStride
        Dim i_CImageIndex As Integer = i_CModifyStep - i_FolderType
        Dim i_CurrentType As Integer

        With tn_ImageModify
            ' The node's current type decides between the two image groups for types 0 and 4:
            ' remainders of 10 and above pick the +10/+12 or +11/+13 pair.
            i_CurrentType = tn_ImageModify.ImageIndex Mod NorveRaFormat.ImageStride
            ' Continuing the example, type 4 on a node whose remainder is 11 sets ImageIndex to
            ' base + 11 and SelectedImageIndex to base + 13. Types other than 0, 4, 10 and 11
            ' leave the node unchanged.
            If i_FolderType = 0 Then
                If i_CurrentType < 10 Then
                    .ImageIndex = i_CImageIndex + 0
                    .SelectedImageIndex = i_CImageIndex + 8
                Else
                    .ImageIndex = i_CImageIndex + 10
                    .SelectedImageIndex = i_CImageIndex + 12
                End If
            ElseIf i_FolderType = 4 Then
                If i_CurrentType < 10 Then
                    .ImageIndex = i_CImageIndex + 4
                    .SelectedImageIndex = i_CImageIndex + 9
                Else
                    .ImageIndex = i_CImageIndex + 11
                    .SelectedImageIndex = i_CImageIndex + 13
                End If
            ElseIf i_FolderType = 10 Then
                .ImageIndex = i_CImageIndex + 10
                .SelectedImageIndex = i_CImageIndex + 12
            ElseIf i_FolderType = 11 Then
                .ImageIndex = i_CImageIndex + 11
                .SelectedImageIndex = i_CImageIndex + 13
            End If
        End With
    End Sub

#End Region

#Region " リストの全項目処理 "
    ' 各リストビュー内の項目のうち i_Tag 以降のものの Tag 値を i_Concat だけずらす

    Private Sub ShiftItemOffsets(ByVal i_Tag As Integer, ByVal i_Concat As Integer)
        ' The Tag of TreeSearchEngine.FolderTree identifies the node being edited; any tree
        ' showing that same node is reset below.
        Dim i_OperationTag As Integer = DirectCast(TreeSearchEngine.FolderTree.Tag, Integer)  '更新対象のツリーノードを指す番号

        Dim lv_ListItem As ListViewItem                             'ListView の項目

        ' The active page's stored offset and map index are cleared before any shifting.
        Me._currentOffsets(TreeSearchEngine.ActivePageIndex) = 0
        Me._dirMapIndices(TreeSearchEngine.ActivePageIndex) = 0

        ' A tree showing the edited node gets -1, which also excludes its list from the shifting
        ' below.
        If DirectCast(Me.FolderTree2.Tag, Integer) = i_OperationTag Then Me.FolderTree2.Tag = -1          '再描画指定を解除
        If DirectCast(Me.FolderTree.Tag, Integer) = i_OperationTag Then Me.FolderTree.Tag = -1            '再描画指定を解除
        If DirectCast(Me.ItemTree.Tag, Integer) = i_OperationTag Then Me.ItemTree.Tag = -1                '再描画指定を解除

        ' With no length change nothing after the edit moves, so only the resets above are needed.
        If i_Concat = 0 Then Exit Sub

        ' Trees at -2 are still processed here; only -1 is skipped.
        If Not DirectCast(Me.FolderTree2.Tag, Integer) = -1 Then                                 '描画済みの場合、処理を行う
            For Each lv_ListItem In Me.FileListView.Items
                ' The comparison is inclusive, so the entry at i_Tag moves too, unlike
                ' UpdateListItems where that entry is rewritten and not shifted.
                If DirectCast(lv_ListItem.Tag, Integer) >= i_Tag Then lv_ListItem.Tag = DirectCast(lv_ListItem.Tag, Integer) + i_Concat
            Next
            ' The recorded map index follows the single selected item's shifted position.
            If Me.FileListView.SelectedItems.Count = 1 Then Me._dirMapIndices(0) = DirectCast(Me.FileListView.SelectedItems(0).Tag, Integer)

        End If

        If Not DirectCast(Me.FolderTree.Tag, Integer) = -1 Then                                  '描画済みの場合、処理を行う
            For Each lv_ListItem In Me.DetailListView.Items
                If DirectCast(lv_ListItem.Tag, Integer) >= i_Tag Then lv_ListItem.Tag = DirectCast(lv_ListItem.Tag, Integer) + i_Concat
            Next
            If Me.DetailListView.SelectedItems.Count = 1 Then Me._dirMapIndices(1) = DirectCast(Me.DetailListView.SelectedItems(0).Tag, Integer)
        End If

        If Not DirectCast(Me.ItemTree.Tag, Integer) = -1 Then                                    '描画済みの場合、処理を行う
            For Each lv_ListItem In Me.ItemsList.Items
                If DirectCast(lv_ListItem.Tag, Integer) >= i_Tag Then lv_ListItem.Tag = DirectCast(lv_ListItem.Tag, Integer) + i_Concat
            Next
            If Me.ItemsList.SelectedItems.Count = 1 Then Me._dirMapIndices(2) = DirectCast(Me.ItemsList.SelectedItems(0).Tag, Integer)
        End If
    End Sub


#End Region

#Region " ノード操作処理  "

#Region " ノード削除処理 "
    ''' <summary>
    ''' Removes the selected folder node and its text from DataText, repairs its siblings' lead
    ''' markers, selects a neighbour and redraws. Only the TreeSearchEngine folder tree, when
    ''' focused on pages 0 to 2, triggers it.
    ''' </summary>
    Private Sub DeleteFolderNode() Handles MenuItem18.Click
        Dim sb_NodeBuilder As Text.StringBuilder    '編集を行うテキスト

        Dim i_NodePos As Integer                    '削除後に選択するノードの位置関係
        Dim i_StringLength As Integer               '前のノードの文字列上の位置
        Dim i_StringPos As Integer                  'ノードの文字列上の開始位置
        Dim i_NodeLength As Integer                 'ノードの文字列上の終了位置

        Dim tn_Existent As TreeNode
        Dim tn_Connect As TreeNode                  '削除するノード

        Dim ch_CurrentTextChar As Char              '現在のノードの先頭文字

        Dim i_NodeIndex As Integer                  'タブ位置のバックアップ
        Dim i_SearchType As Integer

        If TreeSearchEngine.ActivePageIndex >= 3 Then Exit Sub
        If TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then Exit Sub                               'ノードが選択されていない時

        ' The menu command only acts when the folder tree has focus, so it never deletes while a
        ' list is focused.
        If Not (Me.GetActiveControl() Is TreeSearchEngine.FolderTree) Then
            Exit Sub
        End If

        tn_Existent = Nothing
        tn_Connect = Me.GetActiveNode()

        ' A node with no parent is a page root and is refused with a message.
        If TreeSearchEngine.FolderTree.SelectedNode.Parent Is Nothing Then
            MsgBox("ページののルートにあたるフォルダは削除できません", _
                MsgBoxStyle.Exclamation, "フォルダノードの削除")
            Exit Sub

        Else
            i_NodePos = -1

            ' The node's start in DataText; the text removed starts here.
            i_StringPos = DirectCast(tn_Connect.Tag, NodeTag).Index
            ' The return value is the end position of the node's text, and the value left in
            ' i_SearchType is later used as the number of characters removed.
            i_NodeLength = NorveRaFormat.ComputeNodeOffset(tn_Connect, i_StringPos, i_SearchType, -1)

            sb_NodeBuilder = New Text.StringBuilder(NorveRaFormat.DataText)

            '隣のノードの区切り文字を調整する
            Do
                ' The lead characters follow the scheme MoveSelectedItems writes: first sibling
                ' OpenMarkerChar, last CloseMarkerChar, a lone one DashMarkerChar, others
                ' OpenStartChar. Removing a first or last entry must promote its neighbour.
                ch_CurrentTextChar = sb_NodeBuilder(i_StringPos)

                Select Case ch_CurrentTextChar
                    ' Deleting the first entry: the entry that follows becomes first
                    ' (OpenStartChar to OpenMarkerChar) or becomes alone (CloseMarkerChar to
                    ' DashMarkerChar).
                    Case NorveRaFormat.OpenMarkerChar
                        If sb_NodeBuilder(i_NodeLength) = NorveRaFormat.OpenStartChar Then
                            sb_NodeBuilder(i_NodeLength) = NorveRaFormat.OpenMarkerChar
                        ElseIf sb_NodeBuilder(i_NodeLength) = NorveRaFormat.CloseMarkerChar Then
                            sb_NodeBuilder(i_NodeLength) = NorveRaFormat.DashMarkerChar
                        End If

                    ' Deleting the last entry: the previous sibling becomes last (OpenStartChar to
                    ' CloseMarkerChar) or becomes alone (OpenMarkerChar to DashMarkerChar).
                    Case NorveRaFormat.CloseMarkerChar
                        tn_Existent = tn_Connect.PrevNode
                        i_StringLength = DirectCast(tn_Existent.Tag, NodeTag).Index
                        If sb_NodeBuilder(i_StringLength) = NorveRaFormat.OpenStartChar Then
                            sb_NodeBuilder(i_StringLength) = NorveRaFormat.CloseMarkerChar
                        ElseIf sb_NodeBuilder(i_StringLength) = NorveRaFormat.OpenMarkerChar Then
                            sb_NodeBuilder(i_StringLength) = NorveRaFormat.DashMarkerChar
                        End If

                End Select

                ' Choosing the node to select afterwards prefers the next sibling, then the
                ' previous one, then the parent.
                tn_Existent = tn_Connect.NextNode                                               '次に項目が存在するか検索する

                i_NodePos = 0

                If tn_Existent Is Nothing Then
                    tn_Existent = tn_Connect.PrevNode                       '末尾ならば PrevNode,
                    i_NodePos = 1
                    If tn_Existent Is Nothing Then
                        tn_Existent = tn_Connect.Parent                     '唯一の子ならば Parent
                        i_NodePos = 2
                    End If
                End If

            Loop While (False)


            If i_NodePos = -1 Then Exit Sub

            '削除後に選択するノードを決める
            tn_Existent = TreeSearchEngine.FolderTree.SelectedNode
            If i_NodePos = 0 Then tn_Existent = tn_Existent.NextNode
            If i_NodePos = 1 Then tn_Existent = tn_Existent.PrevNode
            If i_NodePos = 2 Then tn_Existent = tn_Existent.Parent

            ' A snapshot is captured before selection moves off the deleted node, and labels are
            ' captured after it moves.
            Call Me.CaptureSnapshot()
            TreeSearchEngine.FolderTree.SelectedNode = tn_Existent
            Call Me.CaptureSelectionLabels()

            '指定されたノードのテキスト情報を削除する
            sb_NodeBuilder.Remove(i_StringPos, i_SearchType)
            Call NorveRaFormat.ComputeNodeOffset(tn_Connect, i_StringPos, i_SearchType, 0)

            NorveRaFormat.DataText = sb_NodeBuilder.ToString()

            ' DataLength is kept as the index of the last character, one less than the length.
            NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
            Utilities.PendingIndex = 1                                    '変更を行った状態にする

            i_NodeIndex = TreeSearchEngine.ActivePageIndex
            Me.FolderTree2.SelectedNode = Nothing
            Utilities.PendingIndex = 1
            ' Selection events are suppressed around clearing the tabs and removing the node, so
            ' handlers don't run against a half-updated tree and text.
            TreeSearchEngine.SuppressSelectionEvents = 1
            Call Me.ClearTabs(3)
            TreeSearchEngine.SuppressSelectionEvents = 0


            TreeSearchEngine.SuppressSelectionEvents = 1
            tn_Connect.Remove()                                                         'ノードの削除を行う
            TreeSearchEngine.SuppressSelectionEvents = 0

            ' -1 marks FolderTree2's list as not drawn, so the shifting helpers skip it.
            Me.FolderTree2.Tag = -1
            tn_Connect.Nodes.Clear()                                                    '子要素を削除する
            tn_Connect = Nothing
            GC.Collect()

            ' Both modes are reset before RestoreSelection redraws the lists.
            Me.EditState = 0 : Me.ViewMode = 0

            Call Me.RestoreSelection()                                                  'リストビュー内を描画する
            ' The tab index saved before the deletion is restored.
            Me.MainTabs.SelectedIndex = i_NodeIndex

            TreeSearchEngine.FolderTree.Select()
        End If

    End Sub

#End Region

#Region " 項目をドラッグ "
    ' 機能 : ListView 内の選択項目をまとめて移動させる

    Private Sub MoveSelectedItems(ByVal i_SearchType As Integer)
        Dim i_SelectedStatus As Boolean                 'まとめる対象となる項目の選択状態
        Dim i_StartTagIndex As Integer                  '項目の開始位置
        Dim i_EndTagIndex As Integer                    '項目の終了位置
        Dim i_ItemCount As Integer                      '全項目数
        Dim i_Counter As Integer                        '順序位置を数えるためのカウンタ

        Dim i_FirstIndex As Integer
        Dim i_NodeIndex As Integer
        Dim i_FirstStart As Integer                     '最後に追加した項目の開始位置
        Dim i_SecondLast As Integer                     '処理後に選択する項目位置

        Dim i_FolderTagIndex As Integer                 'フォルダノードの開始位置
        Dim i_ChildStart As Integer
        Dim i_InsertPos As Integer
        Dim i_StringLast As Integer
        Dim i_StringLength As Integer

        Dim sb_ResultStringBuilder As Text.StringBuilder        '処理後の文字列を構築する StringBuilder

        Dim s_SecondString As String

        Dim tn_FolderNode As TreeNode
        Dim lv_Item As ListViewItem

        Dim i_FolderSearchLine As Integer
        Dim i_FolderNodeIndex As Integer

        ' The whole operation is tied to ToolButton24's enabled state.
        If Not Me.ToolButton24.Enabled Then Exit Sub                                                    'False の場合処理を行わない


        Call Me.RefreshSelection()
        TreeSearchEngine.FolderTree.Select()
        tn_FolderNode = Me.GetActiveNode()
        ' ItemList.Tag is the number of folder items, which come first in the list; items from
        ' that index on are field tokens.
        i_FolderNodeIndex = DirectCast(TreeSearchEngine.ItemList.Tag, Integer)

        i_ItemCount = TreeSearchEngine.ItemList.Items.Count
        i_FolderTagIndex = DirectCast(tn_FolderNode.Tag, NodeTag).Index
        ' The rebuilt span starts just after the first SeparatorChar at or after the folder's
        ' start.
        i_InsertPos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, i_FolderTagIndex) + 1


        ' HitCount is where the field tokens start; the same value is used as the read cursor
        ' below.
        i_ChildStart = DirectCast(tn_FolderNode.Tag, NodeTag).HitCount
        ' End of the folder's own span; -1 means it runs to the end of DataText.
        i_StringLast = NorveRaFormat.ComputeNodeOffset(tn_FolderNode, i_FolderTagIndex, i_FolderSearchLine, -1)
        If i_StringLast = -1 Then i_StringLast = NorveRaFormat.DataText.Length
        ' The last folder item's text ends where the fields start, or at the span end when
        ' HitCount is 0.
        i_StringLength = i_ChildStart
        If i_StringLength = 0 Then i_StringLength = i_StringLast
        sb_ResultStringBuilder = New Text.StringBuilder()


        i_FirstIndex = 0
        i_Counter = 0
        ' i_FirstStart tracks where the last appended entry starts; it stays -1 if nothing is
        ' appended.
        i_FirstStart = -1
        i_NodeIndex = 0
        ' i_SecondLast becomes the count of kept entries before the first skipped one, which gives
        ' the index to select after the rebuild.
        i_SecondLast = -1
        If i_SearchType = 1 Then

        Else
            ' Only entries whose Selected flag equals this status are written back: type 0 keeps
            ' unselected entries, any other type except 1 keeps selected ones. Type 1 collects
            ' nothing.
            i_SelectedStatus = Not (i_SearchType = 0)

            'フォルダ項目を調べ、対象の項目を順に追加する
            For i_Counter = i_Counter To i_FolderNodeIndex - 1
                lv_Item = TreeSearchEngine.ItemList.Items(i_Counter)
                If lv_Item.Selected = i_SelectedStatus Then
                    i_StartTagIndex = DirectCast(TreeSearchEngine.ItemList.Items(i_Counter).Tag, Integer)
                    ' A folder entry ends where the next item starts, and the last folder entry
                    ' ends at i_StringLength.
                    If i_Counter + 1 = i_FolderNodeIndex Then
                        i_EndTagIndex = i_StringLength
                    Else
                        i_EndTagIndex = DirectCast(TreeSearchEngine.ItemList.Items(i_Counter + 1).Tag, Integer)
                    End If

                    i_FirstStart = sb_ResultStringBuilder.Length

                    i_NodeIndex += 1

                    ' The entry's old lead character is replaced by OpenStartChar; the first and
                    ' last leads are fixed after both loops.
                    sb_ResultStringBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText.Substring(i_StartTagIndex + 1, i_EndTagIndex - i_StartTagIndex - 1))
                Else
                    If i_SecondLast = -1 Then i_SecondLast = i_NodeIndex
                End If

            Next

            '残りの項目を調べ、対象の項目を順に追加する
            NorveRaFormat.CursorPos = i_ChildStart
            ' The counter continues from the folder loop, so this loop covers only the field
            ' items, read one token at a time from HitCount.
            For i_Counter = i_Counter To i_ItemCount - 1

                lv_Item = TreeSearchEngine.ItemList.Items(i_Counter)
                s_SecondString = NorveRaFormat.ReadFieldToken()

                If lv_Item.Selected = i_SelectedStatus Then

                    i_FirstStart = sb_ResultStringBuilder.Length
                    i_NodeIndex += 1
                    ' Each kept token gets OpenStartChar in place of its first character and a
                    ' trailing SeparatorChar.
                    sb_ResultStringBuilder.Append(NorveRaFormat.OpenStartChar & s_SecondString.Substring(1) & NorveRaFormat.SeparatorChar)
                Else
                    If i_SecondLast = -1 Then i_SecondLast = i_NodeIndex
                End If
            Next

            ' Example: three kept entries at 0, 5 and 9 give OpenMarkerChar at 0 and
            ' CloseMarkerChar at 9, and a single entry gets DashMarkerChar. With none kept,
            ' i_FirstStart is -1 and no marker is written.
            If i_FirstIndex = i_FirstStart Then
                sb_ResultStringBuilder(i_FirstIndex) = NorveRaFormat.DashMarkerChar
            ElseIf i_FirstIndex < i_FirstStart Then
                sb_ResultStringBuilder(i_FirstIndex) = NorveRaFormat.OpenMarkerChar
                sb_ResultStringBuilder(i_FirstStart) = NorveRaFormat.CloseMarkerChar
            End If
        End If

        ' Labels are captured before the snapshot, the reverse of DeleteFolderNode.
        Call Me.CaptureSelectionLabels()
        Call Me.CaptureSnapshot()

        ' Example: with i_InsertPos 20 and i_StringLast 80, characters 20 to 79 are replaced by
        ' the rebuilt entries, and the text before and after is kept.
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, i_InsertPos) & sb_ResultStringBuilder.ToString() & NorveRaFormat.DataText.Substring(i_StringLast)
        ' i_FirstIndex is reused to hold the active page so the tab can be restored after
        ' ReplaceTreeNode.
        i_FirstIndex = TreeSearchEngine.ActivePageIndex

        ' A nonzero result from ReplaceTreeNode ends the operation after RestoreSelection, with no
        ' item selection.
        If Me.ReplaceTreeNode(tn_FolderNode, (sb_ResultStringBuilder.Length), 1) <> 0 Then
            Call Me.RestoreSelection()
            Exit Sub
        End If

        Me.MainTabs.SelectedIndex = i_FirstIndex
        ' Nothing is selected when the list is empty or no entry was skipped.
        If TreeSearchEngine.ItemList.Items.Count = 0 OrElse i_SecondLast = -1 Then Exit Sub          'アイテムがない場合はフォーカスを移さない

        TreeSearchEngine.ItemList.Select()                                                          '選択したリストビューへとフォーカス指定
        ' If the skipped position is past the end, for example 4 in a four-item list, the last
        ' item (index 3) is selected instead.
        If TreeSearchEngine.ItemList.Items.Count = i_SecondLast Then i_SecondLast -= 1
        TreeSearchEngine.ItemList.SelectedItems.Clear()                                             '前の選択項目を選択解除
        TreeSearchEngine.ItemList.Items(i_SecondLast).Selected = True
        TreeSearchEngine.ItemList.FocusedItem = TreeSearchEngine.ItemList.Items(i_SecondLast)
        EnsureItemVisible(TreeSearchEngine.ItemList.Items(i_SecondLast))

    End Sub

#End Region


#End Region

#Region " フォルダ・ファイル・パス 上下移動 "
    '項目を上下に移動する処理
    Private Sub MoveItem(ByVal i_SearchType As Integer)
        Dim b_RememberList As Boolean

        If TreeSearchEngine.ActivePageIndex >= 3 Then Exit Sub                                      '起動条件を満たしていない場合何もしない
        If TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then Exit Sub

        ' With ViewMode 1 or the folder tree focused, the folder node itself moves among its
        ' siblings; otherwise the selected list item moves within the list.
        If Me.ViewMode = 1 OrElse ((Me.GetActiveControl() Is TreeSearchEngine.FolderTree)) Then
            b_RememberList = False
        Else
            b_RememberList = True
        End If

        If b_RememberList Then
            Call Me.SwapListItem(i_SearchType)

        Else
            Dim b_PagesFolderNode As Boolean
            b_PagesFolderNode = (Me.ViewMode = 1)

            ' Moving a folder node: no previous (or next) sibling means there is nowhere to go.
            ' Otherwise NavigateToParent is called, the node is swapped as a list item, and
            ' NavigateToParent is called again, all with tree drawing suspended.
            If (i_SearchType = 0) Then
                If TreeSearchEngine.FolderTree.SelectedNode.PrevNode Is Nothing Then Exit Sub        '最上のフォルダならば処理しない
                TreeSearchEngine.FolderTree.BeginUpdate()                                           'フォルダ描画を停止する
                Call Me.NavigateToParent(Nothing, Nothing)
                Call Me.SwapListItem(0)
                Call Me.NavigateToParent(Nothing, Nothing)
                TreeSearchEngine.FolderTree.EndUpdate()                                             'フォルダの再描画を更新

            Else
                If TreeSearchEngine.FolderTree.SelectedNode.NextNode Is Nothing Then Exit Sub        '最下のフォルダならば処理しない
                TreeSearchEngine.FolderTree.BeginUpdate()                                           'フォルダ描画を停止する
                Call Me.NavigateToParent(Nothing, Nothing)
                Call Me.SwapListItem(1)
                Call Me.NavigateToParent(Nothing, Nothing)
                TreeSearchEngine.FolderTree.EndUpdate()                                             'フォルダの再描画を更新
            End If

            ' Focus passes through the item list and then the folder tree, and ends on ContentBox
            ' when ViewMode was 1 before the move.
            TreeSearchEngine.ItemList.Select()
            TreeSearchEngine.FolderTree.Select()
            If b_PagesFolderNode Then TreeSearchEngine.ContentBox.Select()

            TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()
            If TreeSearchEngine.ItemList.SelectedItems.Count > 0 Then EnsureItemVisible(TreeSearchEngine.ItemList.SelectedItems(0))
        End If
    End Sub

    Private Sub SwapListItem(ByVal i_SearchType As Integer)
        Dim lv_ListView As ListView

        Dim i_SelectedCount As Integer
        Dim i_ItemCount As Integer
        Dim i_FolderNodeCount As Integer
        Dim i_ListItemIndex As Integer
        Dim i_SearchIndex As Integer
        Dim i_SwapIndex As Integer

        Dim i_ImageIndex As Integer
        Dim s_Text As String

        If TreeSearchEngine.ActivePageIndex >= 3 Then Exit Sub

        '選択項目が 1 つでない場合書き換え処理を行わない
        lv_ListView = TreeSearchEngine.ItemList
        i_SelectedCount = lv_ListView.SelectedItems.Count
        ' Only a single selected item can be moved.
        If Not (i_SelectedCount = 1) Then Exit Sub

        'フォルダ項目しかない場合はフォルダの入れ替え処理を行う
        i_ItemCount = lv_ListView.Items.Count
        ' The list Tag counts folder items; when every item is a folder, or the selected item is
        ' one, SwapFolderItem does the work.
        i_FolderNodeCount = CInt(lv_ListView.Tag)
        If i_ItemCount = i_FolderNodeCount Then
            Call Me.SwapFolderItem(i_SearchType)
            Exit Sub
        End If

        'フォルダ項目が選択されている場合はフォルダの入れ替え処理を行う
        i_ListItemIndex = lv_ListView.SelectedItems(0).Index
        If i_ListItemIndex < i_FolderNodeCount Then
            Call Me.SwapFolderItem(i_SearchType)
            Exit Sub
        End If

        ' A field item can't move above the first field item or below the last item. i_SearchIndex
        ' is the upper item of the pair and i_SwapIndex is the destination.
        If i_SearchType = 0 Then
            If i_ListItemIndex = i_FolderNodeCount Then Return
            i_SearchIndex = i_ListItemIndex - 1
            i_SwapIndex = i_ListItemIndex - 1
        Else
            If i_ListItemIndex = i_ItemCount - 1 Then Return
            i_SearchIndex = i_ListItemIndex
            i_SwapIndex = i_ListItemIndex + 1
        End If

        ' DataText is swapped first, and the list cells are swapped afterwards to match.
        Call Me.SwapAdjacentFields(i_SearchIndex)

        ' ViewMode 2 is lowered to -8 while the selection changes; the check for -8 or less below
        ' adds 10 back and records the new index in PendingItemIndex.
        If Me.ViewMode = 2 Then Me.ViewMode -= 10

        ' Text, second column and image are exchanged between the two items, while their Tags keep
        ' their positions. SwapAdjacentFields already set the lower item's Tag for the new text
        ' lengths.
        s_Text = lv_ListView.Items(i_ListItemIndex).Text
        i_ImageIndex = lv_ListView.Items(i_ListItemIndex).ImageIndex
        lv_ListView.Items(i_ListItemIndex).Text = lv_ListView.Items(i_SwapIndex).Text
        lv_ListView.Items(i_SwapIndex).Text = s_Text

        s_Text = lv_ListView.Items(i_ListItemIndex).SubItems(1).Text
        lv_ListView.Items(i_ListItemIndex).SubItems(1).Text = lv_ListView.Items(i_SwapIndex).SubItems(1).Text
        lv_ListView.Items(i_SwapIndex).SubItems(1).Text = s_Text
        lv_ListView.Items(i_ListItemIndex).ImageIndex = lv_ListView.Items(i_SwapIndex).ImageIndex
        lv_ListView.Items(i_SwapIndex).ImageIndex = i_ImageIndex

        ' The active page's offset is held at -2 while the selection moves and is then set to 0.
        i_FolderNodeCount = Me._currentOffsets(TreeSearchEngine.ActivePageIndex)
        Me._currentOffsets(TreeSearchEngine.ActivePageIndex) = -2
        lv_ListView.Items(i_ListItemIndex).Selected = False
        lv_ListView.Items(i_SwapIndex).Selected = True
        lv_ListView.Items(i_SwapIndex).Focused = True
        EnsureItemVisible(lv_ListView.Items(i_SwapIndex))
        Me._currentOffsets(TreeSearchEngine.ActivePageIndex) = 0

        If Me.ViewMode <= -8 Then Me.ViewMode += 10 : Me.PendingItemIndex = i_SwapIndex

        lv_ListView = Nothing

        ' Other pages showing the same folder get -2; the active page's list was updated directly.
        i_FolderNodeCount = DirectCast(TreeSearchEngine.FolderTree.Tag, Integer)
        If TreeSearchEngine.ActivePageIndex <> 0 AndAlso DirectCast(Me.FolderTree2.Tag, Integer) = i_FolderNodeCount Then Me.FolderTree2.Tag = -2
        If TreeSearchEngine.ActivePageIndex <> 1 AndAlso DirectCast(Me.FolderTree.Tag, Integer) = i_FolderNodeCount Then Me.FolderTree.Tag = -2
        If TreeSearchEngine.ActivePageIndex <> 2 AndAlso DirectCast(Me.ItemTree.Tag, Integer) = i_FolderNodeCount Then Me.ItemTree.Tag = -2

    End Sub

    Private Sub SwapFolderItem(ByVal i_SearchType As Integer)
        Dim tn_FolderNode As TreeNode                   '処理を行うフォルダノード
        Dim tn_Forward As TreeNode                      '後続の項目を探すためのノード
        Dim i_FolderNodeCount As Integer                'リストビュー項目の数
        Dim i_SelectedIndex As Integer                  '選択されている項目の位置
        Dim i_ItemLocation As Integer                   '項目が選択されるべき位置
        Dim i_Folder1NextTag As Integer                 '入れ替える 2 項目のうち上の項目の位置
        Dim i_Dir1StartTag As Integer                   '下の項目の開始位置
        Dim i_Dir2StartTag As Integer                   '上の項目の開始位置
        Dim i_Forward As Integer                        '上の項目の文字数
        Dim i_FolderNodeNext As Integer                 'フォルダ項目の数
        Dim i_FolderNodePos As Integer
        Dim i_CurrentTag As Integer                     '下の項目の終了位置
        Dim i_ImageIndex As Integer
        Dim s_Folder1String As String
        Dim s_Folder2String As String
        Dim lv_ListView As ListView

        ' Only one of the two swapped entries changes its start position, so a single Tag update
        ' plus node offset shifts is enough.
        tn_FolderNode = Me.GetActiveNode()
        i_FolderNodePos = DirectCast(tn_FolderNode.Tag, NodeTag).Index     'ループで行う Tag の変更を行う前に値を記憶しておく必要がある

        lv_ListView = TreeSearchEngine.ItemList

        i_FolderNodeCount = lv_ListView.Items.Count
        ' i_FolderNodeNext is the folder count, which bounds downward moves; the item count
        ' decides how the lower segment's end is found.
        i_FolderNodeNext = CInt(lv_ListView.Tag)

        i_SelectedIndex = lv_ListView.SelectedItems(0).Index

        ' i_Folder1NextTag is the upper index of the swapped pair and i_ItemLocation is where the
        ' selection ends up.
        If i_SearchType = 0 Then
            If i_SelectedIndex = 0 Then Exit Sub                    '一番上の項目は上に移動しない
            i_Folder1NextTag = i_SelectedIndex - 1
            i_ItemLocation = i_SelectedIndex - 1
        Else                                                        '一番下の項目は下に移動しない
            If i_SelectedIndex = i_FolderNodeNext - 1 Then Exit Sub
            i_Folder1NextTag = i_SelectedIndex
            i_ItemLocation = i_SelectedIndex + 1
        End If

        ' If an item follows the pair in the list, the lower segment ends at that item's start.
        If i_FolderNodeCount > i_Folder1NextTag + 2 Then                        '入れ替える項目の後に項目がある場合はその開始位置を使う
            i_CurrentTag = DirectCast(TreeSearchEngine.ItemList.Items(i_Folder1NextTag + 2).Tag, Integer)
        Else
            ' Otherwise the walk goes up the tree to the nearest next sibling's start, or to an
            ' ancestor's field start (HitCount > 0). Passing the root gives -1, meaning the end of
            ' DataText.
            tn_Forward = tn_FolderNode
            Do
                If Not (tn_Forward.NextNode Is Nothing) Then
                    tn_Forward = tn_Forward.NextNode
                    i_CurrentTag = DirectCast(tn_Forward.Tag, NodeTag).Index
                    Exit Do
                Else
                    tn_Forward = tn_Forward.Parent
                    If tn_Forward Is Nothing Then
                        i_CurrentTag = -1
                        Exit Do
                    Else
                        If DirectCast(tn_Forward.Tag, NodeTag).HitCount > 0 Then
                            i_CurrentTag = DirectCast(tn_Forward.Tag, NodeTag).HitCount
                            Exit Do
                        End If
                    End If
                End If
            Loop
        End If

        i_Dir2StartTag = DirectCast(TreeSearchEngine.ItemList.Items(i_Folder1NextTag).Tag, Integer)
        i_Dir1StartTag = DirectCast(TreeSearchEngine.ItemList.Items(i_Folder1NextTag + 1).Tag, Integer)

        If i_CurrentTag = -1 Then i_CurrentTag = NorveRaFormat.DataText.Length                  '下に項目がない場合は文字列の最後とする

        ' i_Forward is the upper segment's length, for example 4 for an upper segment at 100 and a
        ' lower one at 104 ending at 107.
        i_Forward = i_Dir1StartTag - i_Dir2StartTag
        s_Folder1String = NorveRaFormat.DataText.Substring(i_Dir2StartTag, i_Forward)
        ' Example: upper "Aabc" and lower "Bxy" become "Axy" followed by "Babc", so each lead
        ' character stays in its slot while the bodies trade places.
        s_Folder2String = NorveRaFormat.DataText.Substring(i_Dir1StartTag, i_CurrentTag - i_Dir1StartTag)
        '先頭の区切り文字は位置に合わせたまま、2 つの項目の文字列を入れ替える
        s_Folder1String = s_Folder1String.Substring(0, 1) & s_Folder2String.Substring(1) & _
                         s_Folder2String.Substring(0, 1) & s_Folder1String.Substring(1)

        ' The second slot now starts after the lower segment's text: 100 + 3 = 103 in the example.
        lv_ListView.Items(i_Folder1NextTag + 1).Tag = i_Dir2StartTag + s_Folder2String.Length
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, i_Dir2StartTag) & s_Folder1String & NorveRaFormat.DataText.Substring(i_CurrentTag)
        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
        Utilities.PendingIndex = 1

        ' On page 0 GetActiveNode's node is swapped with the search engine tree's drawing
        ' suspended.
        If TreeSearchEngine.ActivePageIndex = 0 Then TreeSearchEngine.FolderTree.BeginUpdate()
        Call Me.SwapChildNodes(tn_FolderNode, i_Folder1NextTag, i_SearchType)                    'ノードの書き換えを行う
        If TreeSearchEngine.ActivePageIndex = 0 Then TreeSearchEngine.FolderTree.EndUpdate()

        ' After the swap the former lower node sits at the upper index and moves back by the upper
        ' length (104 to 100). The former upper node moves forward by the lower length (100 to
        ' 103), and so do all its descendants.
        Call Me.ShiftNodeOffsets(tn_FolderNode.Nodes(i_Folder1NextTag), -i_Forward)
        Call Me.ShiftNodeOffsets(tn_FolderNode.Nodes(i_Folder1NextTag + 1), s_Folder2String.Length)
        ' On other pages the selected node of TreeSearchEngine.FolderTree gets the same child
        ' swap.
        If Not (TreeSearchEngine.ActivePageIndex = 0) Then
            TreeSearchEngine.FolderTree.BeginUpdate()
            Call Me.SwapChildNodes(TreeSearchEngine.FolderTree.SelectedNode, i_Folder1NextTag, i_SearchType)
            TreeSearchEngine.FolderTree.EndUpdate()
        End If

        '他のツリービューのノードも入れ替える
        If TreeSearchEngine.ActivePageIndex <> 0 AndAlso (DirectCast(Me.FolderTree2.Tag, Integer) = i_FolderNodePos) Then Me.FolderTree2.Tag = -1
        If Not (TreeSearchEngine.ActivePageIndex = 1) Then
            Call Me.SwapChildNodes(Me.FindNodeInView(Me.FolderTree, i_FolderNodePos), i_Folder1NextTag, i_SearchType)
            If DirectCast(Me.FolderTree.Tag, Integer) = i_FolderNodePos Then Me.FolderTree.Tag = -1
        End If
        If Not (TreeSearchEngine.ActivePageIndex = 2) Then
            Call Me.SwapChildNodes(Me.FindNodeInView(Me.ItemTree, i_FolderNodePos), i_Folder1NextTag, i_SearchType)
            If DirectCast(Me.ItemTree.Tag, Integer) = i_FolderNodePos Then Me.ItemTree.Tag = -1
        End If

        ' Same -8 shift of ViewMode 2 as in SwapListItem; it is restored below with
        ' PendingItemIndex set.
        If Me.ViewMode = 2 Then
            Me.ViewMode -= 10
        End If

        ' The list cells are swapped in the same way as in SwapListItem.
        s_Folder1String = lv_ListView.Items(i_SelectedIndex).Text
        i_ImageIndex = lv_ListView.Items(i_SelectedIndex).ImageIndex
        lv_ListView.Items(i_SelectedIndex).Text = lv_ListView.Items(i_ItemLocation).Text
        lv_ListView.Items(i_ItemLocation).Text = s_Folder1String
        s_Folder1String = lv_ListView.Items(i_SelectedIndex).SubItems(1).Text
        lv_ListView.Items(i_SelectedIndex).SubItems(1).Text = lv_ListView.Items(i_ItemLocation).SubItems(1).Text
        lv_ListView.Items(i_ItemLocation).SubItems(1).Text = s_Folder1String
        lv_ListView.Items(i_SelectedIndex).ImageIndex = lv_ListView.Items(i_ItemLocation).ImageIndex
        lv_ListView.Items(i_ItemLocation).ImageIndex = i_ImageIndex

        ' The active page's offset is held at -2 while the selection moves, then set to 0.
        i_FolderNodeNext = Me._currentOffsets(TreeSearchEngine.ActivePageIndex)
        Me._currentOffsets(TreeSearchEngine.ActivePageIndex) = -2
        lv_ListView.Items(i_SelectedIndex).Selected = False
        lv_ListView.Items(i_ItemLocation).Selected = True
        lv_ListView.Items(i_ItemLocation).Focused = True
        EnsureItemVisible(lv_ListView.Items(i_ItemLocation))
        Me._currentOffsets(TreeSearchEngine.ActivePageIndex) = 0

        If Me.ViewMode <= -8 Then Me.ViewMode += 10 : Me.PendingItemIndex = i_ItemLocation

        lv_ListView = Nothing

        ' Every tree not on the active page ends at -1 here, whatever value was set above.
        If TreeSearchEngine.ActivePageIndex <> 0 Then Me.FolderTree2.Tag = -1
        If Not (TreeSearchEngine.ActivePageIndex = 1) Then Me.FolderTree.Tag = -1
        If Not (TreeSearchEngine.ActivePageIndex = 2) Then Me.ItemTree.Tag = -1

    End Sub

    ''' <summary>
    ''' Swaps two adjacent children at indexes i_DirechtionNode and i_DirechtionNode + 1. A third
    ''' argument of 0 moves the upper child down and any other value moves the lower one up, with
    ''' the same result. A Nothing parent is ignored.
    ''' </summary>
    Private Sub SwapChildNodes(ByVal tn_Next As TreeNode, ByVal i_DirechtionNode As Integer, ByVal i_AheadNode As Integer)
        Dim tn_Seek As TreeNode

        If Not (tn_Next Is Nothing) Then
            If i_AheadNode = 0 Then
                tn_Seek = tn_Next.Nodes(i_DirechtionNode)
                tn_Seek.Remove()
                tn_Next.Nodes.Insert(i_DirechtionNode + 1, tn_Seek)
            Else
                tn_Seek = tn_Next.Nodes(i_DirechtionNode + 1)
                tn_Seek.Remove()
                tn_Next.Nodes.Insert(i_DirechtionNode, tn_Seek)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds i_Tag to a node's Index and to its HitCount, then recurses through all its descendants.
    ''' A HitCount of 0 means no field section and stays 0.
    ''' </summary>
    Private Sub ShiftNodeOffsets(ByVal tn_Update As TreeNode, ByVal i_Tag As Integer)
        Dim at_NodeTag As NodeTag = DirectCast(tn_Update.Tag, NodeTag)

        at_NodeTag.Index += i_Tag
        If at_NodeTag.HitCount > 0 Then at_NodeTag.HitCount += i_Tag
        at_NodeTag = Nothing

        ' Children are visited through FirstNode/NextNode, so each one is shifted by the same
        ' amount as its parent.
        tn_Update = tn_Update.FirstNode
        If tn_Update Is Nothing Then
        Else
            Do
                Call Me.ShiftNodeOffsets(tn_Update, i_Tag)
                tn_Update = tn_Update.NextNode
            Loop Until tn_Update Is Nothing
        End If
    End Sub

    ''' -----------------------------------------------------------------------
    '''  NorveRaFormat.DataText 上で隣り合う 2 つの区間を入れ替える
    ''' -----------------------------------------------------------------------
    ''' <param name="is_Tag">上の項目の ListView 内の順序位置</param>
    ''' <param name="i_First">上の区間の開始位置</param>
    ''' <param name="i_Second">下の区間の開始位置</param>
    ''' <param name="i_LimitedCount">下の区間の終了位置 (-1 の場合は文字列の最後)</param>

    Private Sub SwapDataSegments(ByVal is_Tag As Integer, ByVal i_First As Integer, _
                      ByVal i_Second As Integer, ByVal i_LimitedCount As Integer)
        ' An end of -1 means the lower segment runs to the end of DataText.
        If i_LimitedCount = -1 Then i_LimitedCount = NorveRaFormat.DataText.Length

        Dim s_PreviousItem As String = NorveRaFormat.DataText.Substring(i_First, i_Second - i_First)
        Dim s_SuccessorItem As String = NorveRaFormat.DataText.Substring(i_Second, i_LimitedCount - i_Second)
        ' Each segment keeps the lead character of its slot while the bodies are exchanged, the
        ' same swap SwapFolderItem performs.
        s_PreviousItem = s_PreviousItem.Substring(0, 1) & s_SuccessorItem.Substring(1) & _
                         s_SuccessorItem.Substring(0, 1) & s_PreviousItem.Substring(1)

        ' Only the lower item's Tag changes; the upper one still starts at i_First.
        TreeSearchEngine.ItemList.Items(is_Tag + 1).Tag = i_First + s_SuccessorItem.Length
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, i_First) & s_PreviousItem & NorveRaFormat.DataText.Substring(i_LimitedCount)

        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
        Utilities.PendingIndex = 1
    End Sub

    ''' <summary>
    ''' Swaps the two field tokens starting at the given item's Tag, keeping each slot's lead
    ''' character and the SeparatorChar between them.
    ''' </summary>
    Private Sub SwapAdjacentFields(ByVal is_PreviousItemIndex As Integer)
        Dim i_StartTagIndex As Integer              '開始項目の開始位置

        Dim s_PreviousItem As String                '前の項目の文字列
        Dim s_SuccessorItem As String               '後の項目の文字列
        Dim si_PreviousItemLast As Integer          '後の項目の終了位置


        i_StartTagIndex = DirectCast(TreeSearchEngine.ItemList.Items(is_PreviousItemIndex).Tag, Integer)
        NorveRaFormat.CursorPos = i_StartTagIndex
        ' The two consecutive reads take the upper token and then the lower token from the item's
        ' start.
        s_PreviousItem = NorveRaFormat.ReadFieldToken()
        s_SuccessorItem = NorveRaFormat.ReadFieldToken()

        ' The splice resumes one character before the cursor's position after the second read, so
        ' that character is kept after the swapped text.
        si_PreviousItemLast = NorveRaFormat.CursorPos - 1

        ' Example: "Aab" and "Bxyz" at 50 become "Axyz", SeparatorChar, "Bab", occupying 50–53, 54
        ' and 55–57.
        s_PreviousItem = s_PreviousItem.Substring(0, 1) & s_SuccessorItem.Substring(1) & _
                         NorveRaFormat.SeparatorChar & _
                         s_SuccessorItem.Substring(0, 1) & s_PreviousItem.Substring(1)

        ' The lower item starts after the new upper body plus one separator: 50 + 4 + 1 = 55 in
        ' the example.
        TreeSearchEngine.ItemList.Items(is_PreviousItemIndex + 1).Tag = i_StartTagIndex + s_SuccessorItem.Length + 1
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, i_StartTagIndex) & s_PreviousItem & NorveRaFormat.DataText.Substring(si_PreviousItemLast)
        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
        Utilities.PendingIndex = 1
    End Sub



    ''' <summary>
    ''' Menu command that moves the selected node or item up one place.
    ''' </summary>
    Private Sub MoveUpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem19.Click
        Call Me.MoveItem(0)
    End Sub

    ''' <summary>
    ''' Menu command that moves the selected node or item down one place.
    ''' </summary>
    Private Sub MoveDownButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem20.Click
        Call Me.MoveItem(1)
    End Sub
#End Region

End Class
