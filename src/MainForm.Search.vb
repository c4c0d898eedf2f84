' Implements text search over the folder tree, the item list, the content and detail boxes and the
' text pages on tabs from index 3 on, along with the focus, key, click and resize handlers of the
' six edit boxes. RunSearch picks a target box from ViewMode and focus, then searches it from the
' caret. When the box holds no further match, control jumps by label to a loop over the text pages
' or to a walk over tree nodes through TreeSearchEngine. When the next hit lies in another row or
' node, SelectNode and SelectNodeItem open that place, park the caret at its start or end, and
' call RunSearch again, so the plain text search finds it. State is shared through
' TreeSearchEngine (pattern, case flag, DisplayMode, TraversalPhase, SearchFound) and through the
' form's EditState, which the text-changed handlers move from 1 to 2.
Option Strict On
Option Explicit On
Option Infer Off

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " 宣言 "
#End Region

#Region " メソッド "
#Region " 検索処理 "
    ''' <summary>
    ''' direct picks the mode: 1 searches forward from the caret, 2 backward, 3 from the beginning
    ''' of the current scope, and 4 selects every matching row of the item list. found_index is a
    ''' character position in the searched box, and -1 stands for no match.
    ''' </summary>
    Public Sub RunSearch(ByVal direct As Integer)
        Dim start_index As Integer
        Dim found_index As Integer
        Dim item_index As Integer
        Dim target_text_box As TextBox
        Dim work_count As Integer
        Dim first_index As Integer
        Dim last_index As Integer
        Dim highlight_flag As Boolean
        Dim temp_color_span As Color
        Dim reverse_flag As Integer
        Dim end_offset As Integer
        Dim target_popup_mode As Integer
        Dim work_index As Integer
        Dim remain_length As Integer
        Dim text_start As Integer
        Dim text_end As Integer
        Dim target_text As String
        Dim item_text As String
        Dim target_node As TreeNode
        Dim tab As TabControl

        ' An empty pattern ends the call at once. This also keeps the selection-length test
        ' further down from ever matching an empty selection.
        If TreeSearchEngine.SearchPattern.Length = 0 Then Exit Sub

        Utilities.MessageTitle = "検索"
        highlight_flag = False

        ' 検索色の設定
        temp_color_span = LeftSplitter.BackColor
        If TreeSearchEngine.ActivePageIndex = 1 Then
            temp_color_span = RightSplitter.BackColor
        ElseIf TreeSearchEngine.ActivePageIndex = 2 Then
            temp_color_span = MainSplitter.BackColor
        End If

        ' DisplayMode starts as a copy of TraversalPhase and is then overwritten by whichever
        ' branch below picks the target box.
        TreeSearchEngine.DisplayMode = TreeSearchEngine.TraversalPhase
        target_popup_mode = direct
        reverse_flag = 0
        ' reverse_flag is 1 only for direct 2, and it selects the backward branch of the caret
        ' search.
        If direct = 2 Then
            reverse_flag = 1
        End If

        ' 検索方向の設定
        If direct = 2 Then
            ' MatchKind is 2 for backward and 1 for every other direction. It is set before any of
            ' the TreeSearchEngine search calls below.
            TreeSearchEngine.MatchKind = 2
        Else
            TreeSearchEngine.MatchKind = 1
        End If

        If ViewMode = 0 Then
            ' The result picks the target: up to 1 means the content box, 2 or 5 the detail box, 8
            ' the current text page, and 7 nothing. A 7 with a selected tree node is turned into 1
            ' after the tree is focused.
            work_index = GetMoveState(start_index, found_index)
            If work_index = 7 AndAlso TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing Then
                TreeSearchEngine.FolderTree.Select()
                work_index = 1
            End If

            If work_index <= 1 Then
                target_text_box = TreeSearchEngine.ContentBox

                ' Phase 0 maps to DisplayMode 1 and phase 1 to DisplayMode 4. Other phases keep
                ' the copy made above.
                If TreeSearchEngine.TraversalPhase = 0 Then
                    TreeSearchEngine.DisplayMode = 1
                ElseIf TreeSearchEngine.TraversalPhase = 1 Then
                    TreeSearchEngine.DisplayMode = 4
                End If

            ElseIf work_index = 2 OrElse work_index = 5 Then
                target_text_box = TreeSearchEngine.DetailBox
                TreeSearchEngine.DisplayMode = 0
                If TreeSearchEngine.TraversalPhase = 3 Then TreeSearchEngine.DisplayMode = 3

            ElseIf work_index = 8 Then
                ' A text page holds its TextBox as the first control of the tab page, the same
                ' layout the page loops below rely on.
                target_text_box = DirectCast(MainTabs.TabPages(TreeSearchEngine.ActivePageIndex).Controls(0), TextBox)
                TreeSearchEngine.DisplayMode = 3

            ElseIf work_index = 7 Then
                Exit Sub

            ElseIf direct <= 2 OrElse TreeSearchEngine.TraversalPhase = 3 Then
                Utilities.ShowInfo("リストの項目を一つだけ選択して、検索開始位置を特定してください")
                Exit Sub
            End If

        ElseIf ViewMode = 1 Then
            ' ViewMode 1 searches the content box and ViewMode 2 the detail box. Both first call
            ' RefreshSelection, which acts only when EditState is 2.
            RefreshSelection()
            target_text_box = TreeSearchEngine.ContentBox
            If TreeSearchEngine.TraversalPhase = 0 Then
                TreeSearchEngine.DisplayMode = 1
            ElseIf TreeSearchEngine.TraversalPhase = 1 Then
                TreeSearchEngine.DisplayMode = 4
            End If

        Else
            RefreshSelection()
            target_text_box = TreeSearchEngine.DetailBox
            TreeSearchEngine.DisplayMode = 0
            If TreeSearchEngine.TraversalPhase = 3 Then TreeSearchEngine.DisplayMode = 3
        End If

        ' A case-insensitive search uppercases both the pattern here and each searched text below,
        ' so FindWordMatch compares like with like.
        If TreeSearchEngine.CaseSensitive = 0 Then
            TreeSearchEngine.UpperPattern = TreeSearchEngine.SearchPattern.ToUpper()
        Else
            TreeSearchEngine.UpperPattern = TreeSearchEngine.SearchPattern
        End If

        ' On a text page (index 3 or more), direct 3 goes straight to the page loop; elsewhere it
        ' starts a tree walk from the root. An empty tree ends the call, and in phase 3 the
        ' current box is searched from position 0 instead.
        If direct = 3 Then
            If TreeSearchEngine.ActivePageIndex >= 3 Then
                If TreeSearchEngine.TraversalPhase <> 3 Then GoTo LABEL_SEARCH_PAGE
            ElseIf TreeSearchEngine.FolderTree.GetNodeCount(False) < 1 Then
                Exit Sub
            ElseIf TreeSearchEngine.TraversalPhase <> 3 Then
                GoTo LABEL_SEARCH_TREE_NODE
            End If

        ElseIf direct = 4 Then
            If TreeSearchEngine.ActivePageIndex >= 3 OrElse TreeSearchEngine.TraversalPhase = 3 Then
                Exit Sub
            End If

            With TreeSearchEngine.ItemList
                last_index = .Items.Count
                ' An empty list reports no match without touching the focus.
                If last_index = 0 Then GoTo LABEL_LIST_NOT_FOUND

                work_count = DirectCast(.Tag, Integer)
                ' The list is split at the integer kept in ItemList.Tag: rows before it form the
                ' leading block and rows from it on the trailing block. Phase 1 scans only the
                ' trailing block, phase 2 only the leading block, and other phases all rows. With
                ' 10 rows and Tag 4, that gives rows 4..9, 0..3 or 0..9.
                If TreeSearchEngine.TraversalPhase <> 1 Then
                    first_index = 0
                Else
                    first_index = work_count
                End If

                If TreeSearchEngine.TraversalPhase = 2 Then
                    last_index = work_count - 1
                Else
                    last_index = last_index - 1
                End If

                ' An empty range, such as phase 2 with Tag 0 giving 0 to -1, also reports no
                ' match.
                If first_index > last_index Then GoTo LABEL_LIST_NOT_FOUND

                .Select()
                work_count = 0
                For item_index = first_index To last_index
                    ' Each row's Tag is an offset into DataText, and its record runs to the next
                    ' SeparatorChar. Only the part from the record's first TerminatorChar up to
                    ' that separator is searched. For Tag 100, a separator at 160 and a terminator
                    ' 20 characters in, characters 120 to 159 are compared.
                    text_start = DirectCast(.Items(item_index).Tag, Integer)
                    text_end = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, text_start)
                    work_index = NorveRaFormat.DataText.Substring(text_start, text_end - text_start).IndexOf(NorveRaFormat.TerminatorChar)

                    ' A record without a TerminatorChar is skipped.
                    If work_index <> -1 Then
                        text_start = text_start + work_index

                        If TreeSearchEngine.CaseSensitive = 0 Then
                            item_text = NorveRaFormat.DataText.Substring(text_start, text_end - text_start).ToUpper()
                            ' text_start is reused for the match position inside the record part,
                            ' where -1 means no match.
                            text_start = TreeSearchEngine.FindWordMatch(item_text, TreeSearchEngine.UpperPattern, 0, TreeSearchEngine.MatchWholeWord)
                        Else
                            item_text = NorveRaFormat.DataText.Substring(text_start, text_end - text_start)
                            text_start = TreeSearchEngine.FindWordMatch(item_text, TreeSearchEngine.UpperPattern, 0, TreeSearchEngine.MatchWholeWord)
                        End If

                        If text_start <> -1 Then
                            ' The first hit replaces any earlier selection and takes the focus
                            ' mark. Later hits are added, so the list ends with every matching row
                            ' selected.
                            If work_count = 0 Then
                                .SelectedItems.Clear()
                                .Items(item_index).Selected = True
                                .Items(item_index).Focused = True
                            Else
                                .Items(item_index).Selected = True
                            End If

                            work_count += 1
                        End If
                    End If
                Next

                If work_count >= 1 Then
                    ' SelectedItems(0) is the first hit in list order, and that row is scrolled
                    ' into view.
                    EnsureItemVisible(.SelectedItems(0))
                Else
                    .SelectedItems.Clear()
                    Utilities.ShowInfo("現在のリスト(説明) : 現在のリスト内で検出データはありません")
                End If

                Exit Sub

LABEL_LIST_NOT_FOUND:
                .SelectedItems.Clear()
                Utilities.ShowInfo("現在のリスト(説明) : 現在のリスト内で検出データはありません")
                Exit Sub
            End With

        End If

        ' In phase 1 the content box is not searched; the tree walk starts from the selected node.
        ' Otherwise a hidden content box is shown by the pane toggle that matches ActiveSide.
        If target_text_box Is TreeSearchEngine.ContentBox Then
            If TreeSearchEngine.TraversalPhase = 1 Then
                GoTo LABEL_SEARCH_TREE_NODE
            ElseIf target_text_box.Visible = False Then
                If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    OnToggleTreePane(Nothing, Nothing)

                Else
                    OnToggleListPane(Nothing, Nothing)

                End If

            End If

        ElseIf target_text_box Is TreeSearchEngine.DetailBox Then
            ' highlight_flag is True when the selected row lies in the leading block. This line
            ' needs at least one selected row.
            highlight_flag = TreeSearchEngine.ItemList.SelectedIndices(0) < DirectCast(TreeSearchEngine.ItemList.Tag, Integer)

            ' A leading-block row in phase 1, or a trailing-block row in phase 2, lies outside the
            ' phase, so the tree walk takes over instead of searching the detail box.
            If direct <> 4 Then
                If highlight_flag Then
                    If TreeSearchEngine.TraversalPhase = 1 Then
                        GoTo LABEL_SEARCH_TREE_NODE

                    End If

                ElseIf TreeSearchEngine.TraversalPhase = 2 Then
                    GoTo LABEL_SEARCH_TREE_NODE

                End If

            End If

            ' A hidden detail box is shown through the opposite pane toggle to the one used for
            ' the content box.
            If target_text_box.Visible = False Then
                If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    OnToggleListPane(Nothing, Nothing)

                Else
                    OnToggleTreePane(Nothing, Nothing)

                End If

            End If

        End If

        ' The box is focused before its selection changes, so the caret and highlight set below
        ' show in it.
        target_text_box.Select()

        If TreeSearchEngine.CaseSensitive = 0 Then
            target_text = target_text_box.Text.ToUpper()
        Else
            target_text = target_text_box.Text
            TreeSearchEngine.UpperPattern = TreeSearchEngine.SearchPattern
        End If

        found_index = -1
        If reverse_flag = 0 Then
            If direct = 3 Then
                start_index = 0
            Else
                ' A forward search starts at the caret. When the current selection is exactly as
                ' long as the pattern, as a previous match leaves it, the search starts one
                ' character later so that match is not found again: a match at 10 makes the next
                ' search start at 11.
                start_index = target_text_box.SelectionStart
                If target_text_box.SelectionLength = TreeSearchEngine.SearchPattern.Length Then
                    start_index += 1
                End If
            End If

            ' The search runs only when at least a pattern's length of characters remains from the
            ' start.
            remain_length = target_text.Length - start_index

            If remain_length >= TreeSearchEngine.SearchPattern.Length Then
                found_index = TreeSearchEngine.FindWordMatch(target_text, TreeSearchEngine.UpperPattern, start_index, TreeSearchEngine.MatchWholeWord)
            End If

        Else
            ' A backward search starts pattern length minus 2 past the caret. With a 3-character
            ' match selected at 10 this is 11, one short of that match's last character at 12. The
            ' start is clamped to the last index, and remain_length counts the characters up to
            ' and including it.
            start_index = target_text_box.SelectionStart + TreeSearchEngine.SearchPattern.Length - 2

            If target_text.Length <= start_index Then
                start_index = target_text.Length - 1
            End If

            remain_length = start_index + 1

            If remain_length >= TreeSearchEngine.SearchPattern.Length Then
                found_index = TreeSearchEngine.FindPreviousWordMatch(target_text, TreeSearchEngine.UpperPattern, start_index, TreeSearchEngine.MatchWholeWord)
            End If

        End If

' Jump target shared with the page loops, which set found_index and target_text_box before coming
' here.
LABEL_SEARCH_RESULT:
        ' 検出位置があった場合、テキストボックスを選択状態に変更する
        If found_index <> -1 Then
            target_text_box.SelectionStart = found_index
            target_text_box.SelectionLength = TreeSearchEngine.SearchPattern.Length

            target_text_box.ScrollToCaret()
            ' If the match is in the detail box for a leading-block row and SelectionMode is 1,
            ' the tree moves to the child of the selected node at that row's index, and the
            ' content box then takes the focus again. _changedFlag and _focusRequest are reset
            ' before the tree selection changes.
            If highlight_flag AndAlso TreeSearchEngine.SelectionMode = 1 Then
                _changedFlag = 0
                _focusRequest = -1
                TreeSearchEngine.FolderTree.Select()
                TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.SelectedNode.Nodes(TreeSearchEngine.ItemList.SelectedItems(0).Index)
                TreeSearchEngine.ContentBox.Select()
            End If

            Return

        End If

        ' Phase 3 keeps the search inside the current box: a miss reports a message worded by
        ' direction and ends the call.
        If TreeSearchEngine.TraversalPhase = 3 Then
            If direct = 1 Then
                target_text = "これより後に"
            ElseIf direct = 2 Then
                target_text = "これより前に"
            Else
                target_text = "現在のテキストボックス内で"
            End If

            Utilities.ShowInfo("現在のテキストボックス : " & target_text & "検出データはありません")
            Exit Sub

        End If

' The forward direction scans the later pages, and direct 3 scans every page from 3, each from
' position 0. A hit selects that tab and box and finishes at LABEL_SEARCH_RESULT, using the hit's
' position.
LABEL_SEARCH_PAGE:
        If TreeSearchEngine.ActivePageIndex >= 3 Then
            tab = MainTabs

            If direct = 1 OrElse direct = 3 Then
                If direct = 3 Then
                    work_index = 3

                Else
                    work_index = TreeSearchEngine.ActivePageIndex + 1

                End If

                ' If the loop ends without a hit, item_index is past the last page, but the
                ' found_index test below exits before the index is used.
                For item_index = work_index To tab.TabCount - 1
                    target_text_box = DirectCast(tab.TabPages(item_index).Controls(0), TextBox)

                    If TreeSearchEngine.CaseSensitive = 0 Then
                        target_text = target_text_box.Text.ToUpper()
                    Else
                        target_text = target_text_box.Text
                    End If

                    found_index = TreeSearchEngine.FindWordMatch(target_text, TreeSearchEngine.UpperPattern, 0, TreeSearchEngine.MatchWholeWord)
                    If found_index <> -1 Then Exit For

                Next

                If found_index = -1 Then
                    If direct = 1 Then
                        target_text = "これより後に"

                    Else
                        target_text = "全ページ内で"

                    End If

                    Utilities.ShowInfo("テキストページ : " & target_text & "検出データはありません")
                    Exit Sub
                End If

                tab.SelectedIndex = item_index
                target_text_box.Select()
                GoTo LABEL_SEARCH_RESULT

            ElseIf direct = 2 Then
                ' The backward direction scans the earlier pages, nearest first, down to page 3,
                ' and the first page with a hit wins.
                For item_index = TreeSearchEngine.ActivePageIndex - 1 To 3 Step -1
                    target_text_box = DirectCast(tab.TabPages(item_index).Controls(0), TextBox)
                    If TreeSearchEngine.CaseSensitive = 0 Then
                        target_text = target_text_box.Text.ToUpper()
                    Else
                        target_text = target_text_box.Text
                    End If

                    found_index = TreeSearchEngine.FindPreviousWordMatch(target_text, TreeSearchEngine.UpperPattern, -10, TreeSearchEngine.MatchWholeWord)
                    If found_index <> -1 Then Exit For

                Next

                If found_index = -1 Then
                    Utilities.ShowInfo("テキストページ : これより前に検出データはありません")
                    Exit Sub
                End If

                tab.SelectedIndex = item_index
                target_text_box.Select()
                GoTo LABEL_SEARCH_RESULT

            End If

            ' Any other direction on a text page ends here without a tree walk.
            Exit Sub

        End If

LABEL_SEARCH_TREE_NODE:
        ' On page 0, FallbackOffset is the end of DataText. On other pages it comes from
        ' ComputeNodeOffset for the root node's Index, and a -1 from that call is also replaced by
        ' the end of DataText.
        If TreeSearchEngine.ActivePageIndex = 0 Then
            TreeSearchEngine.FallbackOffset = NorveRaFormat.DataText.Length - 1
        Else
            work_index = DirectCast(TreeSearchEngine.FolderTree.Nodes(0).Tag, NodeTag).Index
            TreeSearchEngine.FallbackOffset = NorveRaFormat.ComputeNodeOffset(FindNodeByOffset(work_index), work_index, item_index, -1)
            If TreeSearchEngine.FallbackOffset = -1 Then TreeSearchEngine.FallbackOffset = NorveRaFormat.DataText.Length - 1
        End If
        ' NavigationState is 1 for a walk from the root, 0 when starting from the selected node or
        ' from the node of a leading-block row, and 2 when starting after a trailing-block row.
        TreeSearchEngine.NavigationState = 1

        If direct = 3 Then
            target_node = TreeSearchEngine.FolderTree.Nodes(0)

        ElseIf target_text_box Is TreeSearchEngine.ContentBox Then
            target_node = TreeSearchEngine.FolderTree.SelectedNode
            TreeSearchEngine.NavigationState = 0

        ElseIf highlight_flag Then
            ' A leading-block row is mapped to its tree node by FindNodeInView, using the row's
            ' DataText offset.
            target_node = FindNodeInView(TreeSearchEngine.FolderTree, DirectCast(TreeSearchEngine.ItemList.SelectedItems(0).Tag, Integer))
            TreeSearchEngine.NavigationState = 0

        Else
            target_node = TreeSearchEngine.FolderTree.SelectedNode
            TreeSearchEngine.NavigationState = 2

            ' Before the tree walk, the rest of the trailing block is searched in DataText by
            ' FindMatchOffset. Its result counts rows from the first row searched, and a negative
            ' result means the walk goes on.
            With TreeSearchEngine.ItemList
                item_index = .SelectedIndices(0)

                If TreeSearchEngine.TraversalPhase <> 2 Then
                    If direct = 1 Then

                        ' Forward: the search runs from the row after the selection to one past
                        ' the separator of the last row's record. With row 5 selected and a result
                        ' of 2, row 8 is opened.
                        end_offset = .Items.Count - 1
                        If item_index < end_offset Then
                            end_offset = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, DirectCast(.Items(end_offset).Tag, Integer)) + 1

                            work_index = TreeSearchEngine.FindMatchOffset(DirectCast(.Items(item_index + 1).Tag, Integer), end_offset)

                            If work_index >= 0 Then
                                ' SelectNodeItem opens that row and calls RunSearch again, so this
                                ' call ends.
                                SelectNodeItem(target_node, direct, work_index + item_index + 1)
                                Exit Sub

                            End If

                        End If

                    Else
                        ' Backward: the search runs from the first trailing row (the Tag index) to
                        ' one past the separator ending the row above the selection. With Tag 4,
                        ' row 7 selected and a result of 1, row 5 is opened.
                        work_count = DirectCast(.Tag, Integer)

                        If item_index > work_count Then
                            end_offset = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, DirectCast(.Items(item_index - 1).Tag, Integer)) + 1

                            work_index = TreeSearchEngine.FindMatchOffset(DirectCast(.Items(work_count).Tag, Integer), end_offset)
                            If work_index >= 0 Then
                                SelectNodeItem(target_node, direct, work_index + work_count)
                                Exit Sub

                            End If

                        End If

                    End If

                End If

            End With

        End If

        ' With no node, there is nothing to walk.
        If target_node Is Nothing Then Exit Sub

        ' SearchFound and MatchOffset are cleared before the walk. A SearchFound still 0 after the
        ' walk produces the message below.
        TreeSearchEngine.SearchFound = 0
        TreeSearchEngine.MatchOffset = 0
        If TreeSearchEngine.SelectionMode = 1 Then
            TreeSearchEngine.DisplayMode = 5

        Else
            TreeSearchEngine.DisplayMode = 4

        End If

        ' On an unfiltered tree, phase 2 walks with SearchFollowingNodes or SearchPreviousNodes,
        ' and other phases with SearchNextNode or SearchPreviousNode; direct 3 uses SearchNextNode
        ' from the root. A filtered tree uses the plural forms, going forward unless direct is 2.
        If TreeSearchEngine.IsFiltered = False Then
            If direct = 3 Then
                TreeSearchEngine.SearchNextNode(target_node)

            ElseIf direct = 1 Then
                If TreeSearchEngine.TraversalPhase = 2 Then
                    TreeSearchEngine.SearchFollowingNodes(target_node)

                Else
                    TreeSearchEngine.SearchNextNode(target_node)

                End If

            ElseIf direct = 2 Then
                If TreeSearchEngine.TraversalPhase = 2 Then
                    TreeSearchEngine.SearchPreviousNodes(target_node)

                Else
                    TreeSearchEngine.SearchPreviousNode(target_node)

                End If

            End If

        ElseIf direct = 2 Then
            TreeSearchEngine.SearchPreviousNodes(target_node)

        Else
            TreeSearchEngine.SearchFollowingNodes(target_node)

        End If

        ' The message names the scope by phase and the extent by direction.
        If TreeSearchEngine.SearchFound = 0 Then
            If TreeSearchEngine.TraversalPhase = 0 Then
                target_text = "フォルダとファイル"

            ElseIf TreeSearchEngine.TraversalPhase = 1 Then
                target_text = "ファイル"

            Else
                target_text = "フォルダ"

            End If

            target_text += "(説明) : "

            If direct = 1 Then
                target_text += "これより後に"

            ElseIf direct = 2 Then
                target_text += "これより前に"

            Else
                target_text += "現在のページ内で"

            End If

            Utilities.ShowInfo(target_text & "検出データはありません")
        End If

    End Sub
#End Region

#Region " ノード選択時の検索処理 "
    ''' <summary>
    ''' For a child node, DisplayMode 1 or 4 becomes 0, and mode 0 shows the node as its row in the
    ''' parent's list in the detail box. A root node gets mode 2 and, like any other mode, is shown
    ''' in the content box. RunSearch is then called again.
    ''' </summary>
    Public Sub SelectNode(ByVal target_node As TreeNode, ByVal direct As Integer)
        TreeSearchEngine.FolderTree.Select()

        Dim tgt_txt_box As TextBox
        Dim node_index As Integer

        If target_node.Parent IsNot Nothing Then
            If TreeSearchEngine.DisplayMode = 4 OrElse TreeSearchEngine.DisplayMode = 1 Then
                If TreeSearchEngine.DetailBox.Visible = False Then
                    If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                        OnToggleListPane(Nothing, Nothing)

                    Else
                        ' LastMatchIndex is 1 only while OnToggleTreePane runs, and it is set back
                        ' to 0 right after.
                        TreeSearchEngine.LastMatchIndex = 1
                        OnToggleTreePane(Nothing, Nothing)
                        TreeSearchEngine.LastMatchIndex = 0
                    End If

                End If

                TreeSearchEngine.DisplayMode = 0
            End If

        Else
            TreeSearchEngine.DisplayMode = 2
        End If

        If TreeSearchEngine.DisplayMode = 0 Then
            tgt_txt_box = TreeSearchEngine.DetailBox

            TreeSearchEngine.FolderTree.SelectedNode = target_node.Parent
            target_node.Parent.EnsureVisible()

            ' The list row index equals the node's Index among its parent's children, the same
            ' pairing RunSearch uses in the other direction.
            node_index = target_node.Index

            With TreeSearchEngine.ItemList
                .BeginUpdate()
                .Select()
                .SelectedItems.Clear()
                .Items(node_index).Selected = True
                .EndUpdate()
                EnsureItemVisible(.Items(node_index))
            End With

        Else
            If TreeSearchEngine.ContentBox.Visible = False Then
                If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    TreeSearchEngine.LastMatchIndex = 1
                    OnToggleTreePane(Nothing, Nothing)
                    TreeSearchEngine.LastMatchIndex = 0
                Else
                    OnToggleListPane(Nothing, Nothing)
                End If
            End If

            TreeSearchEngine.FolderTree.SelectedNode = target_node
            target_node.EnsureVisible()
            tgt_txt_box = TreeSearchEngine.ContentBox
        End If

        If TreeSearchEngine.PageIndexSnapshot >= 1 Then RefreshTreeSelection(Nothing, Nothing)

        With tgt_txt_box
            ' 選択状態を作りたくないためSelectionLengthには0を設定
            .SelectionLength = 0

            ' With a selection length of 0, a forward RunSearch starts exactly at 0, because the
            ' pattern-length test fails. A backward start at the text length is clamped to the
            ' last index, so the whole box is searched.
            If direct = 2 Then
                .SelectionStart = .Text.Length

            Else
                .SelectionStart = 0

            End If

            .Select()
        End With

        ' RunSearch runs again with the same direction, now searching from the caret set above.
        RunSearch(direct)

    End Sub
#End Region

#Region " 検販結果選択の検索処理 "
    ''' <summary>
    ''' Opens row node_index of target_node's list in the detail box, puts the caret at the start
    ''' (or at the end for backward) and reruns RunSearch, as SelectNode does in its list case.
    ''' </summary>
    Public Sub SelectNodeItem(ByVal target_node As TreeNode, ByVal direct As Integer, ByVal node_index As Integer)
        TreeSearchEngine.FolderTree.Select()
        TreeSearchEngine.FolderTree.SelectedNode = target_node
        target_node.EnsureVisible()

        If TreeSearchEngine.PageIndexSnapshot >= 1 Then RefreshTreeSelection(Nothing, Nothing)

        With TreeSearchEngine.DetailBox

            If .Visible = False Then
                If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    OnToggleListPane(Nothing, Nothing)

                Else
                    TreeSearchEngine.LastMatchIndex = 1
                    OnToggleTreePane(Nothing, Nothing)
                    TreeSearchEngine.LastMatchIndex = 0

                End If

            End If

            With TreeSearchEngine.ItemList
                ' BeginUpdate and EndUpdate bracket the selection change, so the list repaints
                ' once.
                .BeginUpdate()
                .Select()
                .SelectedItems.Clear()
                .Items(node_index).Selected = True
                .EndUpdate()
                EnsureItemVisible(.Items(node_index))
            End With

            ' 選択状態を作りたくないためSelectionLengthには0を設定
            .SelectionLength = 0

            If direct = 2 Then
                .SelectionStart = .Text.Length

            Else
                .SelectionStart = 0

            End If

            .Select()
        End With

        RunSearch(direct)

    End Sub
#End Region

    Private Sub OnTextBoxMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles NameTextBox.MouseDown, PathTextBox.MouseDown, SearchTextBox.MouseDown, SizeTextBox.MouseDown, CommentTextBox.MouseDown, DateTextBox.MouseDown

        ' MouseDown focuses the box and then saves its caret. The double-click handler below
        ' selects a word at this saved position.
        DirectCast(sender, TextBox).Select()
        TreeSearchEngine.SaveCaretPosition(DirectCast(sender, TextBox))
    End Sub

    Private Sub OnTextBoxValidated(ByVal sender As Object, ByVal e As EventArgs) _
        Handles NameTextBox.DoubleClick, PathTextBox.DoubleClick, SearchTextBox.DoubleClick, SizeTextBox.DoubleClick, CommentTextBox.DoubleClick, DateTextBox.DoubleClick
        ' Double-click selects the word at the position saved by the preceding MouseDown.
        TreeSearchEngine.SelectWordAt(DirectCast(sender, TextBox), TreeSearchEngine.PreviousCaretPosition)
    End Sub

    Public Sub OnHotkeyTick(ByVal sender As Object, ByVal e As EventArgs) _
        Handles NameTextBox.Click, PathTextBox.Click, SearchTextBox.Click, SizeTextBox.Click, CommentTextBox.Click, DateTextBox.Click

        ' Codes 16, 18 and 17 are the Windows virtual-key codes for Shift, Alt and Ctrl, and the
        ' 0x8000 bit marks a key held down. A click with Alt held and Shift up calls JumpToPath,
        ' passing -1 as second argument when Ctrl is also held.
        If (WindowApi.GetKeyStateValue(16) And &H8000) <> 0 Then Exit Sub
        If (WindowApi.GetKeyStateValue(18) And &H8000) = 0 Then Exit Sub
        If (WindowApi.GetKeyStateValue(17) And &H8000) = 0 Then
            JumpToPath(-1, 0, "")
        Else
            JumpToPath(-1, -1, "")
        End If

    End Sub

    Private Sub OnSearchTextEdited(ByVal sender As Object, ByVal e As EventArgs) _
        Handles SearchTextBox.TextChanged, SizeTextBox.TextChanged, DateTextBox.TextChanged
        ' Typing moves EditState from 1 to 2, and other states are left alone. State 2 enables
        ' RefreshSelection and the Shift+Escape restore.
        If EditState = 1 Then EditState = 2
    End Sub

#Region " フォーカス取得 "
    Private Sub OnTextBoxSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles SearchTextBox.Enter, SizeTextBox.Enter, DateTextBox.Enter
        Dim target_txt_box As TextBox = DirectCast(sender, TextBox)
        ' This group of boxes passes ActiveSide to BeginEdit as is, while the Name, Path and
        ' Comment boxes pass its inverse. The top splitter turns green while editing and gold when
        ' the box is left.
        BeginEdit(TreeSearchEngine.ViewState.ActiveSide, target_txt_box)
        TreeSearchEngine.ViewState.TopSplitter.BackColor = Color.Green

        If Utilities.ViewMode = 2 Then
            MsgBox(target_txt_box.SelectionLength)
        End If
    End Sub
#End Region

#Region " フォーカス喪失 "
    Private Sub OnTextBoxGotFocus(ByVal sender As Object, ByVal e As EventArgs) _
        Handles SearchTextBox.Leave, SizeTextBox.Leave, DateTextBox.Leave
        OnEditorLeave(TreeSearchEngine.ViewState.ActiveSide)
        TreeSearchEngine.ViewState.TopSplitter.BackColor = Color.Gold
    End Sub
#End Region

    Public Sub RefreshSelection()
        ' Acts only after an edit. RunSearch calls it in ViewMode 1 and 2 before it picks a box.
        If EditState <> 2 Then Exit Sub

        If ViewMode = 1 Then
            RefreshCurrentPane()

            FocusActiveViewHandler(Nothing, Nothing)
            FocusActiveViewHandler(Nothing, Nothing)

        Else
            ActivateListItem(-1)
            ' A negative PendingItemIndex leaves the row images unchanged.
            If PendingItemIndex >= 0 Then TreeSearchEngine.ItemList.Items(PendingItemIndex).ImageIndex = _layoutRow + 1

            FocusListItemHandler(Nothing, Nothing)
            FocusListItemHandler(Nothing, Nothing)

        End If

    End Sub

    Private Sub OnSearchBoxEdited(ByVal sender As Object, ByVal e As EventArgs) _
        Handles NameTextBox.TextChanged, PathTextBox.TextChanged, CommentTextBox.TextChanged
        If EditState = 1 Then EditState = 2
    End Sub

    Private Sub OnSearchBoxEnter(ByVal sender As Object, ByVal e As EventArgs) _
        Handles NameTextBox.Enter, PathTextBox.Enter, CommentTextBox.Enter

        Dim txt_box_mode As Integer
        Dim target_txt_box As TextBox = DirectCast(sender, TextBox)
        ' The bottom boxes use the opposite mode to the top ones: ActiveSide 0 gives mode 1.
        If TreeSearchEngine.ViewState.ActiveSide = 0 Then
            txt_box_mode = 1
        Else
            txt_box_mode = 0
        End If

        BeginEdit(txt_box_mode, target_txt_box)
        TreeSearchEngine.ViewState.BottomSplitter.BackColor = Color.Green
    End Sub

    Private Sub OnSearchBoxLeave(ByVal sender As Object, ByVal e As EventArgs) _
        Handles NameTextBox.Leave, PathTextBox.Leave, CommentTextBox.Leave

        Dim txt_box_mode As Integer
        If TreeSearchEngine.ViewState.ActiveSide = 0 Then
            txt_box_mode = 1
        Else
            txt_box_mode = 0
        End If

        OnEditorLeave(txt_box_mode)
        TreeSearchEngine.ViewState.BottomSplitter.BackColor = Color.Yellow
    End Sub

#Region " キーダウン時の処理 "
    Private Sub OnSearchBoxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles SearchTextBox.KeyDown, SizeTextBox.KeyDown, DateTextBox.KeyDown
        If e.Alt = True Then
            ' Alt+Shift with Down shrinks and with Up grows the pane height for this group, the
            ' last argument being 1 for this group and 0 for the other. Alt alone with Down or Up
            ' moves the selection, with the target chosen by ActiveSide.
            If e.KeyCode = Keys.Down Then
                If e.Shift = True Then
                    ResizeListHeight(sender, 0, 1)

                Else
                    If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                        SelectPreviousNode(Nothing, Nothing)
                    Else
                        SelectNextItem(Nothing, Nothing)
                    End If

                End If

            ElseIf e.KeyCode = Keys.Up Then
                If e.Shift = True Then
                    ResizeListHeight(sender, 1, 1)

                Else
                    If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                        SelectNextNode(Nothing, Nothing)

                    Else
                        SelectPreviousItem(Nothing, Nothing)

                    End If

                End If

            ElseIf e.KeyCode = Keys.Left Then
                ' Alt+Shift+Left narrows the detail panel and Alt+Shift+Right widens it. Without
                ' Shift, HitTestSplitter decides between collapsing and showing a pane.
                If e.Shift = True Then
                    ResizeListWidth(1)

                ElseIf TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    If TreeSearchEngine.ViewState.HitTestSplitter(1) <> 0 Then
                        OnCollapseToTree(Nothing, Nothing)

                    Else
                        OnShowTextPane(Nothing, Nothing)

                    End If

                Else
                    If TreeSearchEngine.ViewState.HitTestSplitter(2) <> 0 Then
                        OnCollapseToList(Nothing, Nothing)

                    Else
                        OnShowListPane(Nothing, Nothing)

                    End If

                End If

            ElseIf e.KeyCode = Keys.Right Then
                If e.Shift = True Then
                    ResizeListWidth(0)

                ElseIf TreeSearchEngine.ViewState.HitTestSplitter(0) <> 0 Then
                    OnNavigateForward(Nothing, Nothing)

                Else
                    ' When splitter 0 does not hit, the top pane is toggled and the content box
                    ' gets the focus.
                    ToggleTopPane()
                    TreeSearchEngine.ContentBox.Select()

                End If

            End If
        End If

        ' Shift+Escape after an edit puts _originalText back into the box paired with this group
        ' and ActiveSide, then marks the state unedited again.
        If e.KeyCode = Keys.Escape AndAlso EditState = 2 AndAlso e.Shift = True Then
            If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                TreeSearchEngine.ContentBox.Text = _originalText
            Else
                TreeSearchEngine.DetailBox.Text = _originalText
            End If

            EditState = 1
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the handler above for the Name, Path and Comment boxes. The Down/Up selection
    ''' targets and the box restored on Escape are swapped by ActiveSide, and Alt+Right toggles the
    ''' bottom pane.
    ''' </summary>
    Private Sub OnSearchBoxKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles NameTextBox.KeyDown, PathTextBox.KeyDown, CommentTextBox.KeyDown
        If e.Alt = True Then
            If e.KeyCode = Keys.Down Then
                If e.Shift = True Then
                    ResizeListHeight(sender, 0, 0)

                Else
                    If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                        SelectNextItem(Nothing, Nothing)
                    Else
                        SelectPreviousNode(Nothing, Nothing)
                    End If

                End If

            ElseIf e.KeyCode = Keys.Up Then
                If e.Shift = True Then
                    ResizeListHeight(sender, 1, 0)

                Else
                    If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                        SelectPreviousItem(Nothing, Nothing)

                    Else
                        SelectNextNode(Nothing, Nothing)

                    End If

                End If

            ElseIf e.KeyCode = Keys.Left Then
                If e.Shift = True Then
                    ResizeListWidth(1)

                ElseIf TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    If TreeSearchEngine.ViewState.HitTestSplitter(2) <> 0 Then
                        OnCollapseToList(Nothing, Nothing)

                    Else
                        OnShowListPane(Nothing, Nothing)

                    End If

                Else
                    If TreeSearchEngine.ViewState.HitTestSplitter(1) <> 0 Then
                        OnCollapseToTree(Nothing, Nothing)

                    Else
                        OnShowTextPane(Nothing, Nothing)

                    End If

                End If

            ElseIf e.KeyCode = Keys.Right Then
                If e.Shift = True Then
                    ResizeListWidth(0)

                ElseIf TreeSearchEngine.ViewState.HitTestSplitter(0) <> 0 Then
                    OnNavigateForward(Nothing, Nothing)

                Else
                    ToggleBottomPane()
                    TreeSearchEngine.DetailBox.Select()

                End If

            End If
        End If

        If e.KeyCode = Keys.Escape AndAlso EditState = 2 AndAlso e.Shift = True Then
            If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                TreeSearchEngine.DetailBox.Text = _originalText
            Else
                TreeSearchEngine.ContentBox.Text = _originalText
            End If

            EditState = 1
        End If
    End Sub

    ''' <summary>
    ''' Enter in a description box or text page ends the line in CRLF, as Windows does, where Mono
    ''' would put LF alone; the code finds the lines of these boxes at CRLF.
    ''' </summary>
    Friend Sub OnBoxEnterPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) _
        Handles SearchTextBox.KeyPress, SizeTextBox.KeyPress, DateTextBox.KeyPress, NameTextBox.KeyPress, PathTextBox.KeyPress, CommentTextBox.KeyPress
        Dim box As TextBox = DirectCast(sender, TextBox)
        ' The test is false on Windows, where NewLine is CRLF, and for read-only boxes. Otherwise
        ' the typed CR is suppressed and CRLF is pasted over the current selection.
        If e.KeyChar = ControlChars.Cr AndAlso Environment.NewLine = vbLf AndAlso Not box.ReadOnly Then e.Handled = True : box.Paste(vbCrLf)
    End Sub
#End Region

#Region " テキストエリアの高さ設定処理 "
    ''' <summary>
    ''' Steps a pane height through fixed fractions 0, 0.1, 0.25, 0.5, 0.75, 0.9 and 1 of the tab
    ''' page height less the top splitter. size_new 1 grows and any other value shrinks; size_old 1
    ''' sets the path box and any other value the name box. The current height is read from the
    ''' sender box.
    ''' </summary>
    Private Sub ResizeListHeight(ByVal target_node As Object, ByVal size_new As Integer, ByVal size_old As Integer)
        ' テキストボックスのサイズ設定
        Dim txt_box_height_rate As Double
        Dim txt_box_height As Integer
        Dim txt_box_height_max As Integer
        Dim size_rate As Double
        Dim txt_box_new As TextBox

        ' No resizing happens in ViewMode 0.
        If ViewMode = 0 Then
            Return

        End If

        ' テキストボックスの拡大が設定可能な条件を満たしているかを判定
        txt_box_height_max = MainTabs.TabPages(TreeSearchEngine.ActivePageIndex).Height - TopSplitter.Height
        txt_box_new = DirectCast(target_node, TextBox)
        txt_box_height = txt_box_new.Height

        ' A maximum of 5 pixels or less, or a negative height, leaves the layout unchanged.
        If txt_box_height_max <= 5 OrElse txt_box_height < 0 Then
            Return

        End If

        ' テキストボックスの現在のサイズから直近のサイズを推定
        txt_box_height_rate = txt_box_height

        ' 現在のサイズは変更前で直近のサイズを設定する
        If size_new = 1 Then
            ' Growing takes the step above the highest step already reached. With a maximum of 400
            ' and a height of 220, 220 is at least 200 (0.5), so the new height is 300 (0.75). A
            ' height exactly on a step, such as 200, also moves up, to 300.
            If txt_box_height >= CInt(txt_box_height_max * 0.9) Then
                size_rate = 1.0

            ElseIf txt_box_height >= CInt(txt_box_height_max * 0.75) Then
                size_rate = 0.9

            ElseIf txt_box_height >= CInt(txt_box_height_max * 0.5) Then
                size_rate = 0.75

            ElseIf txt_box_height >= CInt(txt_box_height_max * 0.25) Then
                size_rate = 0.5

            ElseIf txt_box_height >= CInt(txt_box_height_max * 0.1) Then
                size_rate = 0.25

            Else
                size_rate = 0.1

            End If

        Else
            ' Shrinking takes the step below the lowest step not yet passed. With 400 and 220, 220
            ' is above 200 but at most 300, so 0.5 gives 200. At or below 40, the height becomes
            ' 0.
            If txt_box_height <= CInt(txt_box_height_max * 0.1) Then
                size_rate = 0.0

            ElseIf txt_box_height <= CInt(txt_box_height_max * 0.25) Then
                size_rate = 0.1

            ElseIf txt_box_height <= CInt(txt_box_height_max * 0.5) Then
                size_rate = 0.25

            ElseIf txt_box_height <= CInt(txt_box_height_max * 0.75) Then
                size_rate = 0.5

            ElseIf txt_box_height <= CInt(txt_box_height_max * 0.9) Then
                size_rate = 0.75

            Else
                size_rate = 0.9

            End If
        End If

        ' CInt rounds the product to the nearest integer, with ties to even.
        txt_box_height = CInt(txt_box_height_max * size_rate)

        If size_old = 1 Then
            TreeSearchEngine.ViewState.PathBox.Height = txt_box_height
            ' The stored height is kept in step with the pane so RecalculateLayout uses the new value.
            TreeSearchEngine.ViewState.FirstPaneHeight = txt_box_height

        Else
            TreeSearchEngine.ViewState.NameBox.Height = txt_box_height
            TreeSearchEngine.ViewState.SecondPaneHeight = txt_box_height
        End If

        ' テキストボックスのサイズを反映する
        TreeSearchEngine.ViewState.RecalculateLayout()
        ' ScrollSelectionsIntoView runs only after the new heights have been stored and the layout
        ' recalculated.
        ScrollSelectionsIntoView()

    End Sub
#End Region

#Region " テキストエリアの幅設定処理 "
    ''' <summary>
    ''' Applies the same stepping to the width of the detail panel, measured against the tab page
    ''' width less the left splitter. Here size_new 0 grows and any other value shrinks, the reverse
    ''' of the height method's flag.
    ''' </summary>
    Private Sub ResizeListWidth(ByVal size_new As Integer)
        ' テキストボックスのサイズ設定
        Dim txt_box_width_rate As Double
        Dim txt_box_width As Integer
        Dim txt_box_width_max As Integer
        Dim size_rate As Double

        If ViewMode = 0 Then
            Return

        End If

        ' テキストボックスの拡大・縮小が設定可能な条件を満たしているかを判定
        txt_box_width_max = MainTabs.TabPages(TreeSearchEngine.ActivePageIndex).Width - LeftSplitter.Width
        txt_box_width = TreeSearchEngine.ViewState.DetailPanel.Width

        If txt_box_width_max <= 5 OrElse txt_box_width < 0 Then
            Return

        End If

        ' テキストボックスの現在のサイズから直近のサイズを推定
        txt_box_width_rate = txt_box_width

        ' 現在のサイズは変更前で直近のサイズを設定する
        If size_new = 0 Then
            If txt_box_width >= CInt(txt_box_width_max * 0.9) Then
                size_rate = 1.0

            ElseIf txt_box_width >= CInt(txt_box_width_max * 0.75) Then
                size_rate = 0.9

            ElseIf txt_box_width >= CInt(txt_box_width_max * 0.5) Then
                size_rate = 0.75

            ElseIf txt_box_width >= CInt(txt_box_width_max * 0.25) Then
                size_rate = 0.5

            ElseIf txt_box_width >= CInt(txt_box_width_max * 0.1) Then
                size_rate = 0.25

            Else
                size_rate = 0.1

            End If

        Else
            If txt_box_width <= CInt(txt_box_width_max * 0.1) Then
                size_rate = 0.0

            ElseIf txt_box_width <= CInt(txt_box_width_max * 0.25) Then
                size_rate = 0.1

            ElseIf txt_box_width <= CInt(txt_box_width_max * 0.5) Then
                size_rate = 0.25

            ElseIf txt_box_width <= CInt(txt_box_width_max * 0.75) Then
                size_rate = 0.5

            ElseIf txt_box_width <= CInt(txt_box_width_max * 0.9) Then
                size_rate = 0.75

            Else
                size_rate = 0.9

            End If
        End If

        ' テキストボックスのサイズを反映する
        TreeSearchEngine.ViewState.DetailPanel.Width = CInt(txt_box_width_max * size_rate)
        ' The width is written straight to the panel with no stored copy, unlike the heights, and
        ' then the selections are scrolled into view.
        ScrollSelectionsIntoView()

    End Sub
#End Region
#End Region

End Class
