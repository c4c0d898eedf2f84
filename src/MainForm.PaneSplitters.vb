' Keeps menu items in step with focus, selection and pane layout each time a dropdown opens, and
' handles the splitters that divide the tree, list and text panes. Most menu handlers call
' GetMoveState, which sorts the focused tree or list selection into one code from 0 to 8. The
' ItemList.Tag count splits list items into a leading block (indices below it) and the rest. An
' ActivePageIndex of 3 or more means multi-pane display, and most items are then disabled. The
' pane handlers share ViewState.ActiveSide (swapped layout), ViewMode and the per-page ratios in
' _pathFlags, which the two Apply*Ratio methods read and write.
Option Strict Off
Option Explicit On

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    '整数変数LayoutModeは、テキストボックスを更新中かを表す
    ' 0 = 更新中以外
    ' 1 = 更新中

    'イベントハンドラ-----------------------------------------------------------------------

    Private Sub UpdateToolbarState(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectionMenu.DropDownOpening
        'ファイル・ディレクトリ操作メニューのアイテムの使用可否を更新

        Dim nodeSelected As Boolean
        ' Focus flags stay False on multi-pane pages, so every focus-based rule below fails there.
        Dim listFocused As Boolean = False
        Dim treeFocused As Boolean = False
        Dim iconChangeable As Boolean
        Dim flags As Integer
        Dim moveState As Integer = 0
        Dim initialState As Integer
        Dim itemCount As Integer = 0
        Dim itemListView As System.Windows.Forms.ListView
        Dim flag As Boolean
        Dim checkFlag As Boolean

        ' The same single-pane test recurs throughout the file, because on multi-pane pages the
        ' tree and list are not being used.
        flag = (TreeSearchEngine.ActivePageIndex < 3)
        If flag Then

            'フォーカスのあるオブジェクトがツリービュー・リストビューであるか確認
            treeFocused = GetActiveControl() Is TreeSearchEngine.FolderTree
            listFocused = GetActiveControl() Is TreeSearchEngine.ItemList

        End If

        ' ViewMenu is disabled only when Utilities.PendingIndex is exactly -1, and ContentsItem
        ' copies that state.
        ViewMenu.Enabled = Not (Utilities.PendingIndex = -1)

        ContentsItem.Enabled = ViewMenu.Enabled

        ' GetMoveState takes both arguments ByRef, so itemCount and moveState first receive the
        ' selected count and the Tag count. The returned code is assigned to moveState after the
        ' call, so moveState ends up holding the code.
        moveState = GetMoveState(itemCount, moveState)

        initialState = moveState

        ' A code of 4 or below covers the tree codes 0 and 1 and the list codes 2 to 4, where the
        ' selection includes a leading item. A code of 6 or below adds selections made only of
        ' later items. Codes 7 (nothing usable) and 8 (multi-pane) disable all three items.
        MenuItem13.Enabled = (moveState <= 4)

        MenuItem15.Enabled = (moveState <= 6)

        ' Depends only on whether the clipboard holds the format named here, not on the selection.
        MenuItem16.Enabled = NorveRaFormat.HasClipboardFormat("clipD001")

        MenuItem14.Enabled = (moveState <= 6)

        itemListView = TreeSearchEngine.ItemList

        flag = (TreeSearchEngine.ActivePageIndex < 3)
        If flag Then

            ' itemCount now holds the total item count. GetMoveState had set it to the selected
            ' count, so the meaning changes at this line.
            itemCount = itemListView.Items.Count

            '要素が一つもないならば
            If itemCount = 0 Then

                ' An empty list counts as having no leading items, so the comparisons below do not
                ' depend on a Tag that may be stale.
                moveState = 0

            Else

                ' From here on moveState is the leading-item count taken from the list's Tag, no
                ' longer the code from GetMoveState.
                moveState = CInt(itemListView.Tag)

            End If

        End If

        iconChangeable = (listFocused AndAlso itemCount > moveState)

        ' These three items need a focused list with at least one item. MenuItem21 needs at least
        ' one selected item. MenuItem23 needs at least one unselected item, so with 5 items all
        ' selected, 5 - 5 = 0 and it is disabled.
        flag = (listFocused AndAlso itemCount >= 1)

        If flag = True Then

            MenuItem22.Enabled = True

            MenuItem21.Enabled = (itemListView.SelectedIndices.Count >= 1)

            MenuItem23.Enabled = (itemCount - itemListView.SelectedIndices.Count >= 1)

        Else

            MenuItem22.Enabled = False

            MenuItem21.Enabled = False

            MenuItem23.Enabled = False

        End If

        MenuSeparator03.Enabled = MenuItem22.Enabled

        ' A node must be selected in the tree and the page must be single-pane; focus does not
        ' matter yet.
        nodeSelected = (TreeSearchEngine.ActivePageIndex < 3 AndAlso IsNothing(TreeSearchEngine.FolderTree.SelectedNode) = False)

        QuinaryMenuItem.Enabled = nodeSelected

        ' The separator's Enabled state also decides whether the formatting block below runs, so
        ' the items in that block keep their last state when it is False.
        ToolsSeparator.Enabled = (nodeSelected AndAlso itemCount > 0)

        flag = ToolsSeparator.Enabled

        If flag = True Then

            ' flags bit 1 means there is at least one leading item, and bit 2 means there is at
            ' least one item after them. Example: Tag 2 and 5 items give 1 + 2 = 3, so every item
            ' is enabled. Tag 0 and 5 items give 2, so Font, Bold and their copies are disabled
            ' and Image, Table, Link and Comment stay enabled.
            checkFlag = (moveState > 0)

            If checkFlag = True Then

                flags = 1

            Else

                flags = 0

            End If

            checkFlag = (itemCount > moveState)

            If checkFlag = True Then

                flags = flags + 2

            End If

            ' Mask 1 tests only the leading-block bit. Mask 3 at ImageItem is true if either bit
            ' is set.
            FontItem.Enabled = ((flags And 1) > 0)

            BoldItem.Enabled = ((flags And 1) > 0)

            ImageItem.Enabled = ((flags And 3) > 0)

            ColorItem.Enabled = FontItem.Enabled

            ItalicItem.Enabled = BoldItem.Enabled

            TableItem.Enabled = ImageItem.Enabled

            LineItem.Enabled = FontItem.Enabled

            UnderlineItem.Enabled = BoldItem.Enabled

            LinkItem.Enabled = ImageItem.Enabled

            CommentItem.Enabled = ImageItem.Enabled

        End If

        'オブジェクトの参照解放
        itemListView = Nothing

        ' Narrowed to a focused tree, so WindowMenu and MenuItem18 need both focus and a selected
        ' node.
        nodeSelected = (treeFocused AndAlso nodeSelected)

        WindowMenu.Enabled = nodeSelected

        MenuItem18.Enabled = nodeSelected

        'アイコンの変更が可能ならば、表示設定する
        iconChangeable = False
        ' The icon-change item is offered only under UseExtendedRanges. Its caption names either
        ' the selected node or the selected list items, and a selected focused node takes
        ' priority.
        checkFlag = NorveRaFormat.UseExtendedRanges
        If checkFlag = True Then

            flag = nodeSelected
            If flag = True Then

                LanguageItem.Text = "選択ノードのアイコンの変更(&3)"
                iconChangeable = True

            Else

                checkFlag = (listFocused AndAlso TreeSearchEngine.ItemList.SelectedItems.Count >= 1)
                If checkFlag = True Then

                    LanguageItem.Text = "選択項目のアイコンの変更(&3)"
                    iconChangeable = True

                End If

            End If

        End If
        ' Stays disabled when extended ranges are off or when neither the tree nor the list offers
        ' a selection.
        LanguageItem.Enabled = iconChangeable

        ' Needs non-empty DataText and a LoadState of 0.
        IndexItem.Enabled = (NorveRaFormat.DataText.Length > 0 AndAlso Utilities.LoadState = 0)

        ' Uses the saved code: 2 or below means a tree node (0 or 1) or a single leading list item
        ' (2).
        MenuItem12.Enabled = (initialState <= 2)

        MenuItem11.Enabled = MenuItem12.Enabled

    End Sub

    ''' <summary>
    ''' True only when extended ranges are on and the DataText character just after the node's
    ''' stored Index has every bit of LowNibbleMask set. The node's Tag must be a NodeTag, because
    ''' DirectCast throws otherwise.
    ''' </summary>
    Private Function IsNodeFlagged(ByVal node As System.Windows.Forms.TreeNode) As Boolean

        If NorveRaFormat.UseExtendedRanges Then

            ' Index + 1 reads the character that follows the node's own position in DataText, and
            ' an index past the end of the text throws.
            Return (AscW(NorveRaFormat.DataText(DirectCast(node.Tag, NodeTag).Index + 1)) _
             And NorveRaFormat.LowNibbleMask) = NorveRaFormat.LowNibbleMask

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Classifies the current selection. 8 means multi-pane, 7 means no usable focus or selection,
    ''' 0 or 1 means a root or non-root tree node. For a focused list, 2 or 5 means a single
    ''' selected item inside or outside the leading block, and 3, 6 or 4 means a multi-selection
    ''' that is all inside, all outside or mixed. The ByRef outputs receive the list's selected
    ''' count and Tag count.
    ''' </summary>
    Public Function GetMoveState(ByRef selectedCount As Integer, ByRef headerCount As Integer) As Integer

        Dim itemListView As System.Windows.Forms.ListView

        ' Outputs are cleared first, so every early exit (tree, multi-pane, nothing focused)
        ' reports zero for both.
        selectedCount = 0
        headerCount = 0

        '複数パネル表示中ならば
        If TreeSearchEngine.ActivePageIndex >= 3 Then

            GetMoveState = 8

            Exit Function

        End If

        'ツリービュー
        If TreeSearchEngine.FolderTree Is GetActiveControl() Then

            '選択なしならば
            If TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then

                ' Returns 7 for a focused tree with no selection, the same code as when nothing
                ' usable is focused, so callers treat the two cases alike.
                GetMoveState = 7
                Exit Function

            End If

            '選択されているノードがルートノードならば
            If TreeSearchEngine.FolderTree.SelectedNode.Tag Is FolderTree2.Nodes.Item(0).Tag Then

                ' The root test compares Tag references with the first root node of FolderTree2,
                ' not node identity, so a node sharing that Tag object also counts as the root.
                GetMoveState = 0

            Else

                GetMoveState = 1

            End If

            Exit Function

        ElseIf Not (TreeSearchEngine.ItemList Is GetActiveControl()) Then

            'リストビュー以外ならば
            GetMoveState = 7

            ' Any focused control other than the tree or the list, text boxes included, gives 7.
            Exit Function

        Else

            'リストビュー
            itemListView = TreeSearchEngine.ItemList
            selectedCount = itemListView.SelectedIndices.Count

            '選択項目がないならば
            If selectedCount = 0 Then

                GetMoveState = 7

                Exit Function

            End If

            ' The Tag must hold a boxed Integer, because DirectCast throws on any other type here.
            headerCount = DirectCast(itemListView.Tag, Integer)

            '要素が一つだけ選択されていれば
            If selectedCount = 1 Then

                ' One selection: an index below the Tag count gives 2, otherwise 5. With Tag 3,
                ' index 1 gives 2 and index 3 gives 5.
                If itemListView.SelectedIndices.Item(0) < headerCount Then

                    GetMoveState = 2

                Else

                    GetMoveState = 5

                End If

            Else

                ' Only the first and last entries of SelectedIndices are compared with the Tag
                ' count. Example: Tag 3 with indices {1, 4}: the first, 1, is below 3 and the
                ' last, 4, is not, so the result is 4.
                If itemListView.SelectedIndices.Item(0) >= headerCount Then

                    GetMoveState = 6

                ElseIf itemListView.SelectedIndices.Item(selectedCount - 1) < headerCount Then

                    GetMoveState = 3

                Else

                    GetMoveState = 4

                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Offers the make-root item only for a non-root tree node (1) or a single leading list item
    ''' (2), with matching captions. The ByRef outputs are ignored.
    ''' </summary>
    Private Sub UpdateSetRootMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewMenu.DropDownOpening

        Dim moveState As Integer
        Dim i As Integer, j As Integer

        moveState = GetMoveState(i, j)

        If moveState = 1 Then

            'ルートノードにするメニューの表示内容をテキスト設定する
            ToolbarItem.Text = "選択ノードをルートノードにする"

        ElseIf moveState = 2 Then

            'ルートノードにするメニューの表示内容をテキスト設定する
            ToolbarItem.Text = "選択項目をルートノードにする"

        End If

        ' For any other code the item is hidden and keeps its last caption, which is harmless
        ' while it is invisible.
        ToolbarItem.Visible = (moveState = 1 OrElse moveState = 2)

    End Sub

    ''' <summary>
    ''' Sets the five node items under WindowMenu from the TreeExporter state. If the WindowMenu
    ''' item itself is disabled, all five are turned off without reading any tree state.
    ''' </summary>
    Private Sub UpdateNodeMenus(ByVal sender As Object, ByVal e As System.EventArgs) Handles WindowMenu.DropDownOpening

        Dim canMoveUp As Boolean = False
        Dim canMoveDown As Boolean = False
        Dim canSwap As Boolean = False
        Dim notFlagged As Boolean
        Dim flag As Boolean

        flag = Not DirectCast(sender, System.Windows.Forms.ToolStripMenuItem).Enabled

        If flag = True Then

            RecentItem.Enabled = False
            HistoryItem.Enabled = False
            ThemeItem.Enabled = False
            TabItem.Enabled = False
            PageItem.Enabled = False

        Else

            ' LastRootPath is refreshed each time the menu opens, before the TreeExporter checks
            ' below read SourceRoot.
            LastRootPath = ResolveSelectionText()

            ' Empty branches leave canMoveUp, canMoveDown and canSwap False when ExportDepth is
            ' nonzero or when SourceRoot has no parent.
            If Not (TreeExporter.ExportDepth = 0) Then

            ElseIf TreeExporter.SourceRoot.Parent Is Nothing Then

            Else

                ' IndexOf greater than 0 means the separator occurs after the first character; a
                ' separator only at position 0 does not enable ThemeItem.
                If TreeExporter.SourceRoot.Text.IndexOf(NorveRaFormat.DirectorySeparator) > 0 Then

                    canSwap = True

                End If

                ' canMoveUp needs a grandparent, a parent whose only direct child is SourceRoot,
                ' and a parent HitCount of 0 or less. Both Tags must be NodeTag objects.
                canMoveUp = (IsNothing(TreeExporter.SourceRoot.Parent.Parent) = False _
                 AndAlso TreeExporter.SourceRoot.Parent.GetNodeCount(False) = 1 _
                 AndAlso DirectCast(TreeExporter.SourceRoot.Parent.Tag, NodeTag).HitCount <= 0)

                ' canMoveDown also holds when SourceRoot has exactly one direct child and its own
                ' HitCount is exactly 0.
                canMoveDown = (canMoveUp _
                 OrElse (TreeExporter.SourceRoot.GetNodeCount(False) = 1 _
                 AndAlso DirectCast(TreeExporter.SourceRoot.Tag, NodeTag).HitCount = 0))

            End If

            RecentItem.Enabled = canMoveUp

            HistoryItem.Enabled = canMoveDown

            ThemeItem.Enabled = canSwap

            notFlagged = Not IsNodeFlagged(TreeExporter.SourceRoot)

            ' GetNodeCount(True) counts all descendants, so TabItem needs at least two nodes
            ' anywhere below SourceRoot. PageItem needs only one direct child.
            TabItem.Enabled = (TreeExporter.ExportDepth = 0 AndAlso TreeExporter.SourceRoot.GetNodeCount(True) >= 2)

            PageItem.Enabled = (TreeExporter.ExportDepth = 0 AndAlso TreeExporter.SourceRoot.GetNodeCount(False) >= 1)

        End If

    End Sub

    ''' <summary>
    ''' Sets the state of the first edit dropdown's items. canPaste and textAvailable are reused
    ''' several times with different meanings, so each group below reads them as they were just set.
    ''' </summary>
    Private Sub UpdateEditMenus(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles DropDownMenuItem01.DropDownOpening

        Dim canPaste As Boolean = False
        Dim listFocused As Boolean = False
        Dim treeFocused As Boolean = False
        Dim selCount As Integer = 0
        Dim showRange As Boolean
        Dim textAvailable As Boolean
        Dim itemCount As Integer
        Dim activeBox As System.Windows.Forms.TextBox
        Dim flag As Boolean

        '複数パネル表示でない場合のみ
        flag = (TreeSearchEngine.ActivePageIndex < 3)
        If flag Then

            'フォーカスのあるオブジェクトがツリービュー・リストビューであるか確認
            treeFocused = GetActiveControl() Is TreeSearchEngine.FolderTree
            listFocused = GetActiveControl() Is TreeSearchEngine.ItemList
            ' Here canPaste only means a tree node is selected on a single-pane page. It drives
            ' MenuItem232, 242, 252 and 28, and later gates the search check.
            canPaste = Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode)

        End If

        MenuItem232.Enabled = canPaste

        MenuItem242.Enabled = canPaste

        MenuItem252.Enabled = canPaste

        ' Read once, since every text-related item below depends on whether focus is in a text
        ' box.
        activeBox = GetActiveTextBox()

        ' The three range items appear for a selected focused node, exactly one selected list item
        ' in a focused list, or a focused text box on a single-pane page.
        showRange = ((treeFocused AndAlso Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode)) _
         OrElse (listFocused AndAlso TreeSearchEngine.ItemList.SelectedItems.Count = 1) _
         OrElse (TreeSearchEngine.ActivePageIndex < 3 AndAlso activeBox IsNot Nothing))

        MenuItem072.Visible = showRange
        MenuItem082.Visible = showRange
        MenuItem092.Visible = showRange

        textAvailable = (activeBox IsNot Nothing AndAlso activeBox.Text.Length > 0)

        ZoomInMenuItem.Visible = textAvailable
        ZoomOutMenuItem.Visible = textAvailable
        ZoomResetMenuItem.Visible = textAvailable
        MenuItem102.Visible = textAvailable

        ' The separator hides only when both item groups around it are hidden.
        Separator03.Visible = (showRange OrElse textAvailable)

        ' Needs one selected list item outside the leading block, and either list focus or
        ' ViewMode 2. The SelectedIndices(0) read is reached only after the count check passes,
        ' since AndAlso short-circuits.
        MenuItem26.Enabled = (TreeSearchEngine.ActivePageIndex < 3 _
         AndAlso TreeSearchEngine.ItemList.SelectedItems.Count = 1 _
         AndAlso TreeSearchEngine.ItemList.SelectedIndices.Item(0) >= DirectCast(TreeSearchEngine.ItemList.Tag, Integer) _
         AndAlso (listFocused OrElse ViewMode = 2))

        MenuItem28.Enabled = canPaste

        MenuItem29.Enabled = MenuItem28.Enabled

        itemCount = TreeSearchEngine.ItemList.Items.Count

        ' Needs at least one item beyond the leading block; the first test just repeats what the
        ' second implies.
        MenuItem30.Enabled = (TreeSearchEngine.ActivePageIndex < 3 _
         AndAlso itemCount > 0 _
         AndAlso itemCount > DirectCast(TreeSearchEngine.ItemList.Tag, Integer))

        ' textAvailable now means a multi-pane page, the only case in which the SearchTarget 5
        ' check below applies.
        textAvailable = (TreeSearchEngine.ActivePageIndex >= 3)

        flag = canPaste
        If flag Then

            ' canPaste is narrowed to having input for the current SearchMethod: 0 checks
            ' TextSearchInput, 1 checks IconCodeChars and 2 checks LikePatternInput. Any other
            ' method gives False.
            canPaste = ((TreeSearchEngine.SearchMethod = 0 AndAlso TreeSearchEngine.TextSearchInput.Length > 0) _
             OrElse (TreeSearchEngine.SearchMethod = 1 AndAlso TreeSearchEngine.IconCodeChars.Length > 0) _
             OrElse (TreeSearchEngine.SearchMethod = 2 AndAlso TreeSearchEngine.LikePatternInput.Length > 0))

        End If

        flag = textAvailable
        If flag Then

            textAvailable = (TreeSearchEngine.SearchTarget = 5 AndAlso TreeSearchEngine.SearchPattern.Length > 0)

        End If

        ' Starts disabled and is enabled only when search input exists, SearchTarget is positive
        ' and the list is non-empty. Targets 2 and 4 also need items beyond the leading block.
        MenuItem192.Enabled = False

        flag = canPaste
        If flag Then

            If TreeSearchEngine.SearchTarget > 0 AndAlso TreeSearchEngine.ItemList.Items.Count > 0 Then

                If (TreeSearchEngine.SearchTarget <> 2 AndAlso TreeSearchEngine.SearchTarget <> 4) _
                 OrElse (itemCount > 0 AndAlso itemCount > DirectCast(TreeSearchEngine.ItemList.Tag, Integer)) Then

                    MenuItem192.Enabled = True

                End If

            End If

        End If

        ' MenuItem202 accepts either the single-pane search input or the multi-pane pattern.
        MenuItem202.Enabled = (canPaste OrElse textAvailable)

        ' The 02 and 03 dropdowns open when a node is selected or at least one list item is
        ' selected on a single-pane page.
        DropDownMenuItem02.Enabled = (MenuItem28.Enabled _
         OrElse (TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.ItemList.SelectedItems.Count >= 1))

        DropDownMenuItem03.Enabled = DropDownMenuItem02.Enabled

        ' textAvailable is reset to mean only that a text box has focus; MenuItem102 adds
        ' non-empty text and more than three tabs.
        textAvailable = Not (activeBox Is Nothing)

        MenuItem102.Enabled = (textAvailable AndAlso activeBox.Text.Length > 0 _
         AndAlso MainTabs.TabPages.Count > 3)

        MenuItem162.Enabled = textAvailable

        MenuItem172.Enabled = (textAvailable AndAlso TreeSearchEngine.JumpCommandText.Length > 0)

        ' canPaste now means any real selection, code 6 or below; selCount and itemCount are
        ' overwritten by the ByRef call and not used afterward.
        canPaste = (GetMoveState(selCount, itemCount) <= 6)

        MenuItem152.Enabled = (canPaste OrElse textAvailable)

        ' MenuItem062 stays available when NavigationHistory is non-empty even with no selection
        ' or text box.
        MenuItem062.Enabled = (MenuItem152.Enabled OrElse TreeSearchEngine.NavigationHistory.Length > 0)

        canPaste = (TreeSearchEngine.NavigationHistory.Length > 0)

        MenuItem142.Enabled = canPaste

    End Sub

    ''' <summary>
    ''' When the first edit dropdown closes, these five items are turned back on whatever state they
    ''' were left in.
    ''' </summary>
    Private Sub EnableCommandItems(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles DropDownMenuItem01.DropDownClosed

        MenuItem24.Enabled = True
        MenuItem052.Enabled = True
        MenuItem182.Enabled = True
        MenuItem212.Enabled = True
        MenuItem222.Enabled = True

    End Sub

    ''' <summary>
    ''' One handler serves two dropdowns. The sender's ToString text picks the branch: text
    ''' containing 追加 selects the MenuItem36 to 40 group, anything else the MenuItem31 to 35 group.
    ''' </summary>
    Private Sub UpdateAddMenus(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles DropDownMenuItem02.DropDownOpening, DropDownMenuItem03.DropDownOpening

        If sender.ToString.IndexOf("追加") = -1 Then

            ' Both groups use the same rules. List-based items need a selection on a single-pane
            ' page, tree-based items copy MenuItem28, and the last item follows whichever of the
            ' two matches the focused control.
            MenuItem31.Enabled = (TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.ItemList.SelectedItems.Count >= 1)

            MenuItem32.Enabled = MenuItem31.Enabled

            MenuItem33.Enabled = MenuItem28.Enabled

            MenuItem34.Enabled = MenuItem28.Enabled

            MenuItem35.Enabled = ((TreeSearchEngine.ItemList Is GetActiveControl() AndAlso MenuItem31.Enabled = True) _
             OrElse (TreeSearchEngine.FolderTree Is GetActiveControl() AndAlso MenuItem33.Enabled = True))

        Else

            MenuItem36.Enabled = (TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.ItemList.SelectedItems.Count >= 1)

            MenuItem37.Enabled = MenuItem36.Enabled

            MenuItem38.Enabled = MenuItem28.Enabled

            MenuItem39.Enabled = MenuItem28.Enabled

            MenuItem40.Enabled = ((TreeSearchEngine.ItemList Is GetActiveControl() AndAlso MenuItem36.Enabled = True) _
             OrElse (TreeSearchEngine.FolderTree Is GetActiveControl() AndAlso MenuItem38.Enabled = True))

        End If

    End Sub

    Private Sub UpdateZoomChecks(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles DropDownMenuItem04.DropDownOpening

        Dim item As System.Windows.Forms.ToolStripItem
        Dim isMenuItem As Boolean

        ' Only ToolStripMenuItem children are touched, so separators in the dropdown are skipped.
        For Each item In DirectCast(sender, System.Windows.Forms.ToolStripMenuItem).DropDownItems

            isMenuItem = TypeOf item Is System.Windows.Forms.ToolStripMenuItem
            If isMenuItem Then
                ' Checks the item whose Tag equals _copyDepth plus a quarter of it, using integer
                ' division. With _copyDepth 8 that is 8 + 2 = 10; with 5 it is 5 + 1 = 6.
                DirectCast(item, System.Windows.Forms.ToolStripMenuItem).Checked = (CInt(item.Tag) = _copyDepth + _copyDepth \ 4)
            End If

        Next

    End Sub

    Private Sub UpdateViewMenus(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles MenuItem262.DropDownOpening

        Dim singlePane As Boolean

        ' All four pane items are disabled on multi-pane pages, and their Checked marks are then
        ' left unchanged.
        singlePane = (TreeSearchEngine.ActivePageIndex < 3)
        MenuItem272.Enabled = singlePane
        MenuItem282.Enabled = singlePane
        MenuItem292.Enabled = singlePane
        MenuItem302.Enabled = singlePane

        Dim selCount As Integer, headerCount As Integer

        '単一パネル表示中ならば
        If singlePane = True Then

            MenuItem272.Checked = (TreeSearchEngine.ItemList.View = System.Windows.Forms.View.Details)

            ' Only bit 1 of each pane state sets the tick, matching the Xor 1 toggles in
            ' OnToggleTreePane and OnToggleListPane.
            MenuItem282.Checked = ((TreeSearchEngine.ViewState.FirstPaneState And 1) = 1)

            MenuItem292.Checked = ((TreeSearchEngine.ViewState.SecondPaneState And 1) = 1)

            MenuItem302.Checked = (TreeSearchEngine.ViewState.ActiveSide = 1)

        End If

        ' Enabled for any real selection (code 6 or below).
        MenuItem322.Enabled = (GetMoveState(selCount, headerCount) <= 6)

        Dim oItem = MenuItem312
        With oItem

            ' MenuItem312 needs a single-pane page, EditState 2 and ViewMode 1 or 2. Its caption
            ' names a node for ViewMode 1 and an item for ViewMode 2.
            .Enabled = (singlePane _
             AndAlso EditState = 2 AndAlso (ViewMode = 1 OrElse ViewMode = 2))

            If Not .Enabled Then

            Else

                If ViewMode = 1 Then
                    .Text = "ノードの説明を更新"
                Else
                    .Text = "項目の説明を更新"
                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Swaps only when TryCommitTab returns True, then restores the caret after the layout change.
    ''' </summary>
    Private Sub RefreshPanes(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles MenuItem302.Click

        If TryCommitTab() = False Then

        Else

            SwapPanes()

            RestoreTabCaret()

        End If

    End Sub

    ''' <summary>
    ''' Exchanges the contents and appearance of ContentBox and DetailBox and flips
    ''' ViewState.ActiveSide; it does nothing on multi-pane pages. Calling it twice returns the
    ''' layout to where it started.
    ''' </summary>
    Private Sub SwapPanes()

        Dim contentSelStart As Integer, contentSelLength As Integer, detailSelStart As Integer, detailSelLength As Integer
        Dim contentEnabled As Boolean, detailEnabled As Boolean, o As Boolean
        Dim p As System.Drawing.Color
        Dim q As System.Drawing.Font
        Dim detailText As String, contentText As String
        Dim u As System.Drawing.Color
        Dim w As System.Windows.Forms.TextBox, x As System.Windows.Forms.TextBox
        Dim y As System.Windows.Forms.TextBox, z As System.Windows.Forms.TextBox
        Dim aa As System.Windows.Forms.TextBox
        Dim contentBackColor As System.Drawing.Color

        If TreeSearchEngine.ActivePageIndex >= 3 Then

        Else

            ' Focus moves to the tree or the list according to ViewMode before the layout changes.
            If ViewMode = 1 Then

                TreeSearchEngine.FolderTree.Select()

            ElseIf ViewMode = 2 Then

                TreeSearchEngine.ItemList.Select()

            End If

            ' ViewState.ActiveSide must be toggled before HandleTabChanged so the handler sees the new layout.
            If TreeSearchEngine.ViewState.ActiveSide = 0 Then

                TreeSearchEngine.ViewState.ActiveSide = 1

            Else

                TreeSearchEngine.ViewState.ActiveSide = 0

            End If

            ' LayoutMode 1 marks the text boxes as being updated while HandleTabChanged runs, and
            ' is reset to 0 right after.
            LayoutMode = 1

            HandleTabChanged(Nothing, Nothing)

            LayoutMode = 0

            TreeSearchEngine.ContentBox.SuspendLayout()
            TreeSearchEngine.DetailBox.SuspendLayout()

            ' With no node selected, ShowRecordDetails(Nothing) refreshes the boxes instead of
            ' swapping their text.
            If TreeSearchEngine.FolderTree.SelectedNode Is Nothing = True Then

                ShowRecordDetails(Nothing)

            Else

                ' Both boxes are read into locals before either is written, so neither box's text,
                ' Enabled state or selection is lost in the exchange.
                y = TreeSearchEngine.ContentBox
                contentText = y.Text
                contentEnabled = y.Enabled
                contentSelStart = y.SelectionStart
                contentSelLength = y.SelectionLength
                y = Nothing

                w = TreeSearchEngine.DetailBox
                detailText = w.Text
                detailEnabled = w.Enabled
                detailSelStart = w.SelectionStart
                detailSelLength = w.SelectionLength
                w = Nothing

                x = TreeSearchEngine.ContentBox
                x.Text = detailText
                x.Enabled = detailEnabled
                x.SelectionStart = detailSelStart
                x.SelectionLength = detailSelLength
                x = Nothing

                y = TreeSearchEngine.DetailBox
                y.Text = contentText
                y.Enabled = contentEnabled
                y.SelectionStart = contentSelStart
                y.SelectionLength = contentSelLength
                y = Nothing

            End If

            '背景色交換
            contentBackColor = TreeSearchEngine.ContentBox.BackColor
            ' Back colours are swapped whether or not a node is selected.
            TreeSearchEngine.ContentBox.BackColor = TreeSearchEngine.DetailBox.BackColor
            TreeSearchEngine.DetailBox.BackColor = contentBackColor

            z = TreeSearchEngine.ContentBox
            p = Nothing
            q = Nothing
            o = z.WordWrap

            If Not (MainTabs.Font Is z.Font) Then

                q = z.Font

                p = z.ForeColor

            End If

            z.WordWrap = TreeSearchEngine.DetailBox.WordWrap

            If Not (MainTabs.Font Is TreeSearchEngine.DetailBox.Font) Then

                z.Font = TreeSearchEngine.DetailBox.Font

                z.ForeColor = TreeSearchEngine.DetailBox.ForeColor

            Else

                z.Font = Nothing

                z.ForeColor = u

            End If

            z = Nothing

            aa = TreeSearchEngine.DetailBox

            aa.Font = q

            aa.ForeColor = p

            aa.WordWrap = o

            aa = Nothing

            TreeSearchEngine.ContentBox.ResumeLayout()
            TreeSearchEngine.DetailBox.ResumeLayout()

            'タブ順序を更新
            If TreeSearchEngine.ViewState.ActiveSide = 0 Then

                ' Tab order follows the side. Side 0 gives tree 0, content 1, list 2, detail 3.
                ' Side 1 swaps only the tree and list indices and leaves the text boxes where they
                ' were.
                TreeSearchEngine.FolderTree.TabIndex = 0
                TreeSearchEngine.ContentBox.TabIndex = 1
                TreeSearchEngine.ItemList.TabIndex = 2
                TreeSearchEngine.DetailBox.TabIndex = 3

            Else

                TreeSearchEngine.FolderTree.TabIndex = 2
                TreeSearchEngine.ItemList.TabIndex = 0

            End If

        End If

    End Sub

    Private Sub InsertTabCharacter(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles MenuItem332.Click

        Dim box As System.Windows.Forms.TextBox

        ' Does nothing unless a text box has focus; otherwise the tab character replaces that
        ' box's selection.
        box = GetActiveTextBox()

        '選択中のテキストボックスがなければ無処理終了
        If box Is Nothing Then

        Else

            box.SelectedText = vbTab

        End If

    End Sub

    Private Function GetActiveTextBox() As System.Windows.Forms.TextBox

        Dim found As Boolean

        ' Both conditions are tested before the cast, so the function returns Nothing rather than
        ' throwing when focus is elsewhere.
        found = (Not GetActiveControl() Is Nothing AndAlso TypeOf GetActiveControl() Is System.Windows.Forms.TextBox)

        If found = True Then

            Return DirectCast(GetActiveControl(), System.Windows.Forms.TextBox)

        Else

            Return Nothing

        End If

    End Function

    Public Sub OnToggleTreePane(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem282.Click

        ' Xor 1 flips only the lowest bit of the first pane state, which is the bit
        ' UpdateViewMenus reads for its tick.
        SyncScrollLeft(TreeSearchEngine.ViewState.FirstPaneState Xor 1)

        If TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing Then

            TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()

        End If

    End Sub

    Public Sub OnToggleListPane(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem292.Click

        ' Same bit toggle for the second pane, followed by a scroll to keep the list's item
        ' visible.
        SyncScrollRight(TreeSearchEngine.ViewState.SecondPaneState Xor 1)

        EnsureListItemVisible()

    End Sub

    Private Sub OnRefreshRequested2(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem312.Click

        RefreshSelection()

    End Sub

    ''' <summary>
    ''' Moving any of the three main splitters scrolls the current selections back into view.
    ''' </summary>
    Private Sub OnMainSplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles _
     MainSplitter.SplitterMoved, LeftSplitter.SplitterMoved, RightSplitter.SplitterMoved

        ScrollSelectionsIntoView()

    End Sub

    ''' <summary>
    ''' Only a right click on the main splitters toggles the highlight colour; other buttons are
    ''' ignored.
    ''' </summary>
    Private Sub OnTreeMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
     MainSplitter.MouseClick, LeftSplitter.MouseClick, RightSplitter.MouseClick

        '右ボタンならば
        If Not (e.Button = System.Windows.Forms.MouseButtons.Right) Then

        Else

            ToggleHighlightColor()

        End If

    End Sub

    Private Sub OnToggleDetailsPanel(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
     MainSplitter.DoubleClick, LeftSplitter.DoubleClick, RightSplitter.DoubleClick

        ' A double click toggles MainMenu. Hiding it calls SetViewMode(0) and SetDetailPane(0);
        ' showing it calls SetViewMode(7) and SetDetailPane(1).
        If MainMenu.Visible = True Then

            MainMenu.Visible = False

            SetViewMode(0)

            SetDetailPane(0)

        Else

            MainMenu.Visible = True

            SetViewMode(7)

            SetDetailPane(1)

        End If

    End Sub

    ''' <summary>
    ''' A double click on a pane splitter collapses one text pane, but only when the panes were
    ''' already in their default layout. Otherwise the double click just restores that layout.
    ''' </summary>
    Private Sub OnPaneLayoutChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
     TopSplitter.DoubleClick, MiddleSplitter.DoubleClick, BottomSplitter.DoubleClick, _
     InnerSplitter.DoubleClick, OuterSplitter.DoubleClick, EdgeSplitter.DoubleClick

        Dim paneChar As Char
        Dim canSplit As Boolean = True

        ' The seventh character of the sender's Name picks the target: "1"c means ContentBox,
        ' anything else DetailBox. A Name shorter than seven characters throws here.
        paneChar = DirectCast(sender, System.Windows.Forms.Control).Name.Chars(6)

        Dim upperTop As Integer, lowerTop As Integer, sideLeft As Integer

        If TreeSearchEngine.ViewState.ActiveSide = 1 Then

            canSplit = False

        End If

        ' No split happens in the swapped layout, when ViewState.HitTestSplitter(0) finds the panes
        ' off their default layout, or when the target text box is disabled.
        If canSplit = True AndAlso TreeSearchEngine.ViewState.HitTestSplitter(0) <> 0 Then

            canSplit = False

        End If

        If canSplit = True Then

            If paneChar = "1"c Then

                canSplit = TreeSearchEngine.ContentBox.Enabled

            Else

                canSplit = TreeSearchEngine.DetailBox.Enabled

            End If

        End If

        ' Splitter positions are saved before the reset calls below so the code can later tell
        ' whether the reset moved anything.
        upperTop = TreeSearchEngine.ViewState.TopSplitter.Top

        lowerTop = TreeSearchEngine.ViewState.BottomSplitter.Top

        sideLeft = TreeSearchEngine.ViewState.SideSplitter.Left

        If ViewMode = 1 Then

            TreeSearchEngine.FolderTree.Select()

        End If

        If ViewMode = 2 Then

            TreeSearchEngine.ItemList.Select()

        End If

        ' Returns to the unswapped layout first, so the collapse below always acts on the side-0
        ' arrangement.
        If TreeSearchEngine.ViewState.ActiveSide = 1 Then

            SwapPanes()

        End If

        SyncScrollLeft(1)

        SyncScrollRight(1)

        SetPaneWidth(1)

        ' The collapse goes ahead only if the reset left all three splitters where they were,
        ' meaning the panes were already at their defaults.
        canSplit = (canSplit _
         AndAlso TreeSearchEngine.ViewState.TopSplitter.Top = upperTop _
         AndAlso TreeSearchEngine.ViewState.BottomSplitter.Top = lowerTop _
         AndAlso TreeSearchEngine.ViewState.SideSplitter.Left = sideLeft)

        If Not canSplit Then

            ScrollSelectionsIntoView()

        Else

            ' For target "1", SetPaneWidth(2) and a FirstPaneHeight of 0 close the first text
            ' pane; otherwise SetPaneWidth(0) and a SecondPaneHeight of 0 close the second.
            ' RecalculateLayout then applies the new height.
            If paneChar = "1"c Then

                SetPaneWidth(2)
                TreeSearchEngine.ViewState.FirstPaneHeight = 0
                TreeSearchEngine.ViewState.RecalculateLayout()

            Else

                SetPaneWidth(0)
                TreeSearchEngine.ViewState.SecondPaneHeight = 0
                TreeSearchEngine.ViewState.RecalculateLayout()

            End If

            ScrollSelectionsIntoView()

        End If

    End Sub

    ''' <summary>
    ''' If the path box height changed, the new height is stored and the layout recalculated. A
    ''' click that leaves the height unchanged instead moves focus into the path box.
    ''' </summary>
    Private Sub OnTreeSplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles _
     TopSplitter.SplitterMoved, MiddleSplitter.SplitterMoved, BottomSplitter.SplitterMoved

        Dim bEnterFlag As Boolean

        'プレビューテキストボックスの高さが変わっていれば
        If TreeSearchEngine.ViewState.FirstPaneHeight <> TreeSearchEngine.ViewState.PathBox.Height Then

            'プレビュー表示テキストボックスの高さを記録
            TreeSearchEngine.ViewState.FirstPaneHeight = TreeSearchEngine.ViewState.PathBox.Height

            TreeSearchEngine.ViewState.RecalculateLayout()

            If TreeSearchEngine.FolderTree.SelectedNode Is Nothing = False Then

                TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()

            End If

            TreeSearchEngine.ViewState.PathBox.ScrollToCaret()

        Else

            ' bEnterFlag stays True unless the path box takes focus, in which case the tree or
            ' list is not focused afterward.
            bEnterFlag = True

            ' A Green TopSplitter blocks the focus move into the path box.
            If TreeSearchEngine.ViewState.TopSplitter.BackColor <> System.Drawing.Color.Green Then

                If TreeSearchEngine.ViewState.PathBox.Enabled = True Then

                    'プレビュー表示テキストボックスにフォーカスを移動
                    TreeSearchEngine.ViewState.PathBox.Select()

                    bEnterFlag = False

                End If

            End If

            ' ActiveSide picks which control shares this splitter: the tree on side 0, the list on
            ' side 1.
            If TreeSearchEngine.ViewState.ActiveSide = 0 Then

                '選択ノードがNothingでない場合
                If TreeSearchEngine.FolderTree.SelectedNode Is Nothing = False Then

                    TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()

                End If

                If bEnterFlag = True Then

                    TreeSearchEngine.FolderTree.Select()

                End If

            Else

                EnsureListItemVisible()

                If bEnterFlag = True Then

                    TreeSearchEngine.ItemList.Select()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Mirrors OnTreeSplitterMoved for the name box, with BottomSplitter as the guard and the tree
    ''' and list roles reversed by ActiveSide.
    ''' </summary>
    Private Sub OnListSplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles _
     InnerSplitter.SplitterMoved, OuterSplitter.SplitterMoved, EdgeSplitter.SplitterMoved

        Dim bEnterFlag As Boolean

        If TreeSearchEngine.ViewState.SecondPaneHeight <> TreeSearchEngine.ViewState.NameBox.Height Then

            'プレビュー表示テキストボックスの高さを記録
            TreeSearchEngine.ViewState.SecondPaneHeight = TreeSearchEngine.ViewState.NameBox.Height

            TreeSearchEngine.ViewState.RecalculateLayout()

            EnsureListItemVisible()

            TreeSearchEngine.ViewState.NameBox.ScrollToCaret()

        Else

            ' bEnterFlag becomes False only when the name box takes focus.
            bEnterFlag = True

            If TreeSearchEngine.ViewState.BottomSplitter.BackColor <> System.Drawing.Color.Green Then

                If TreeSearchEngine.ViewState.NameBox.Enabled = True Then

                    'プレビュー表示テキストボックスにフォーカスを移動
                    TreeSearchEngine.ViewState.NameBox.Select()

                    bEnterFlag = False

                End If

            End If

            If TreeSearchEngine.ViewState.ActiveSide = 0 Then

                EnsureListItemVisible()

                If bEnterFlag = True Then

                    TreeSearchEngine.ItemList.Select()

                End If

            Else

                '選択ノードがNothingでない場合
                If TreeSearchEngine.FolderTree.SelectedNode Is Nothing = False Then

                    TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()

                End If

                If bEnterFlag = True Then

                    TreeSearchEngine.FolderTree.Select()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Only right clicks reach ApplyHorizontalRatio.
    ''' </summary>
    Private Sub OnListMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
     TopSplitter.MouseClick, MiddleSplitter.MouseClick, BottomSplitter.MouseClick

        '右ボタンならば
        If Not (e.Button = System.Windows.Forms.MouseButtons.Right) Then

        Else

            ApplyHorizontalRatio()

        End If

    End Sub

    ''' <summary>
    ''' Works as a toggle for the first text pane. If it fills the page, the saved ratio is
    ''' restored. Otherwise the current size is saved into _pathFlags and the pane is expanded to
    ''' fill the page.
    ''' </summary>
    Private Sub ApplyHorizontalRatio()

        Dim i As Integer, j As Integer
        Dim isMaximized As Boolean, flag As Boolean

        ' _pathFlags keeps two values per page, scaled by 10000: height at page*2 and width at
        ' page*2+1. Example: 2500 with a page height of 410 and a splitter height of 10 gives 2500
        ' / 10000 * 400 = 100.
        i = CInt(_pathFlags(TreeSearchEngine.ActivePageIndex * 2) / 10000 * (MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Height - TopSplitter.Height))
        j = CInt(_pathFlags(TreeSearchEngine.ActivePageIndex * 2 + 1) / 10000 * (MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - LeftSplitter.Width))

        ' Counts as maximized when TopSplitter is at the top and DetailPanel takes the full page
        ' width minus SideSplitter.
        isMaximized = (TreeSearchEngine.ViewState.TopSplitter.Top = 0 _
         AndAlso TreeSearchEngine.ViewState.DetailPanel.Width = MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - TreeSearchEngine.ViewState.SideSplitter.Width)

        If isMaximized = True Then

            ' The restored height is clamped between 0 and the panel height minus the splitter.
            flag = (i > TreeSearchEngine.ViewState.DetailPanel.Height - TreeSearchEngine.ViewState.TopSplitter.Height)

            If flag = True Then

                i = TreeSearchEngine.ViewState.DetailPanel.Height - TreeSearchEngine.ViewState.TopSplitter.Height

            End If

            flag = (i < 0)

            If flag = True Then

                i = 0

            End If

            TreeSearchEngine.ViewState.DetailPanel.Width = j

            TreeSearchEngine.ViewState.FirstPaneHeight = i

            TreeSearchEngine.ViewState.RecalculateLayout()

            ScrollSelectionsIntoView()

            ' After restoring, focus goes to the tree on side 0 and to the list on side 1.
            flag = (TreeSearchEngine.ViewState.ActiveSide = 0)

            If flag = True Then

                TreeSearchEngine.FolderTree.Select()

            Else

                TreeSearchEngine.ItemList.Select()

            End If

        Else

            ' Focus is first moved to the matching item when ViewMode is 0 or points at the other
            ' side's control. FocusCurrentItem and FocusListItem can change ViewMode, which is why
            ' it is checked again below.
            flag = (ViewMode = 0 _
             OrElse (TreeSearchEngine.ViewState.ActiveSide = 1 AndAlso ViewMode = 1) _
             OrElse (TreeSearchEngine.ViewState.ActiveSide = 0 AndAlso ViewMode = 2))

            If flag = True Then

                If TreeSearchEngine.ViewState.ActiveSide = 0 Then

                    FocusCurrentItem(1)

                Else

                    FocusListItem(1)

                End If

            End If

            ' If ViewMode is still 0, no text pane is active, so nothing is saved or expanded.
            If ViewMode = 0 Then

                Exit Sub

            End If

            _pathFlags(TreeSearchEngine.ActivePageIndex * 2) = CInt(TreeSearchEngine.ViewState.FirstPaneHeight * 10000 / (MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Height - TopSplitter.Height))

            _pathFlags(TreeSearchEngine.ActivePageIndex * 2 + 1) = CInt(TreeSearchEngine.ViewState.DetailPanel.Width * 10000 / (MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - LeftSplitter.Width))

            ' BeginUpdate and EndUpdate bracket the resize so the list is not redrawn while
            ' SetPaneWidth and RecalculateLayout run.
            TreeSearchEngine.ItemList.BeginUpdate()

            SetPaneWidth(2)

            TreeSearchEngine.ViewState.FirstPaneHeight = TreeSearchEngine.ViewState.DetailPanel.Height - TreeSearchEngine.ViewState.TopSplitter.Height

            TreeSearchEngine.ViewState.RecalculateLayout()

            TreeSearchEngine.ItemList.EndUpdate()

            ' Assumes the focused control is a text box at this point, because the cast throws
            ' otherwise.
            DirectCast(GetActiveControl(), System.Windows.Forms.TextBox).ScrollToCaret()

        End If

    End Sub

    Private Sub OnTextMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
     InnerSplitter.MouseClick, OuterSplitter.MouseClick, EdgeSplitter.MouseClick

        '右ボタンならば
        If Not (e.Button = System.Windows.Forms.MouseButtons.Right) Then

        Else

            ApplyVerticalRatio()

        End If

    End Sub

    ''' <summary>
    ''' The same toggle as ApplyHorizontalRatio for the second text pane, using BottomSplitter,
    ''' SecondPaneHeight, SetPaneWidth(0) and the opposite tree and list roles.
    ''' </summary>
    Private Sub ApplyVerticalRatio()

        Dim i As Integer, j As Integer
        Dim isMaximized As Boolean, flag As Boolean

        ' Reads the same two _pathFlags slots as the horizontal version, so both toggles share one
        ' saved ratio pair per page.
        i = CInt(_pathFlags(TreeSearchEngine.ActivePageIndex * 2) / 10000 * (MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Height - TopSplitter.Height))
        j = CInt(_pathFlags(TreeSearchEngine.ActivePageIndex * 2 + 1) / 10000 * (MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - LeftSplitter.Width))

        ' Counts as maximized when BottomSplitter is at the top and DetailPanel has zero width.
        isMaximized = (TreeSearchEngine.ViewState.BottomSplitter.Top = 0 AndAlso TreeSearchEngine.ViewState.DetailPanel.Width = 0)

        If isMaximized = True Then

            flag = (i > TreeSearchEngine.ViewState.DetailPanel.Height - TreeSearchEngine.ViewState.BottomSplitter.Height)

            If flag = True Then

                i = TreeSearchEngine.ViewState.DetailPanel.Height - TreeSearchEngine.ViewState.BottomSplitter.Height

            End If

            flag = (i < 0)

            If flag = True Then

                i = 0

            End If

            TreeSearchEngine.ViewState.DetailPanel.Width = j

            TreeSearchEngine.ViewState.SecondPaneHeight = i

            TreeSearchEngine.ViewState.RecalculateLayout()

            ScrollSelectionsIntoView()

            ' After restoring, focus goes to the list on side 0 and to the tree on side 1.
            flag = (TreeSearchEngine.ViewState.ActiveSide = 0)

            If flag = True Then

                TreeSearchEngine.ItemList.Select()

            Else

                TreeSearchEngine.FolderTree.Select()

            End If

        Else

            ' The side and ViewMode pairs are mirrored from ApplyHorizontalRatio: ViewMode 1
            ' matches side 0 here.
            flag = (ViewMode = 0 _
             OrElse (TreeSearchEngine.ViewState.ActiveSide = 1 AndAlso ViewMode = 2) _
             OrElse (TreeSearchEngine.ViewState.ActiveSide = 0 AndAlso ViewMode = 1))

            If flag = True Then

                If TreeSearchEngine.ViewState.ActiveSide = 0 Then

                    FocusListItem(1)

                Else

                    FocusCurrentItem(1)

                End If

            End If

            If ViewMode = 0 Then

                Exit Sub

            End If

            ' Stores SecondPaneHeight in the height slot using the same 10000 scaling.
            _pathFlags(TreeSearchEngine.ActivePageIndex * 2) = CInt(TreeSearchEngine.ViewState.SecondPaneHeight * 10000 / (MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Height - TopSplitter.Height))

            _pathFlags(TreeSearchEngine.ActivePageIndex * 2 + 1) = CInt(TreeSearchEngine.ViewState.DetailPanel.Width * 10000 / (MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - LeftSplitter.Width))

            TreeSearchEngine.ItemList.BeginUpdate()

            SetPaneWidth(0)

            TreeSearchEngine.ViewState.SecondPaneHeight = TreeSearchEngine.ViewState.DetailPanel.Height - TreeSearchEngine.ViewState.BottomSplitter.Height

            TreeSearchEngine.ViewState.RecalculateLayout()

            TreeSearchEngine.ItemList.EndUpdate()

            ' Also assumes focus is in a text box after the expansion.
            DirectCast(GetActiveControl(), System.Windows.Forms.TextBox).ScrollToCaret()

        End If

    End Sub

    Private Sub OnSwitchPaneClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
     DuodenaryMenuItem.Click

        Dim pane As Integer

        ' Does nothing on multi-pane pages or when the tree has no root nodes.
        If TreeSearchEngine.ActivePageIndex >= 3 OrElse TreeSearchEngine.FolderTree.GetNodeCount(False) = 0 Then

        Else

            ' With ViewMode 0, focus first moves from the focused tree or list to its item. If
            ' ViewMode is still 0 afterward, or neither control had focus, nothing else happens.
            If ViewMode = 0 Then

                If GetActiveControl() Is TreeSearchEngine.FolderTree Then

                    FocusCurrentItem(1)

                    If ViewMode = 0 Then

                        Exit Sub

                    End If

                ElseIf GetActiveControl() Is TreeSearchEngine.ItemList Then

                    FocusListItem(1)

                    If ViewMode = 0 Then

                        Exit Sub

                    End If

                Else

                    Exit Sub

                End If

            End If

            pane = ViewMode

            If TreeSearchEngine.ViewState.ActiveSide = 1 Then

                ' A swapped layout mirrors the pane: ViewMode 1 on side 1 gives 3 - 1 = 2, which
                ' calls ApplyVerticalRatio.
                pane = 3 - pane

            End If

            If pane = 1 Then

                ApplyHorizontalRatio()

            Else

                ApplyVerticalRatio()

            End If

        End If

    End Sub

End Class
