' Runs the keyboard-and-menu navigation of the main window: it refreshes enable, check and caption
' states of the options menu just before it drops down, cycles tabs, moves focus among the tree,
' list, preview and command boxes, and steps the tree or list selection with wrap-around. Nearly
' every handler first tests TreeSearchEngine.ActivePageIndex: pages below 3 work on the
' FolderTree, ItemList, ContentBox and DetailBox set, while higher pages only swap focus between
' CommandBox and MainTabs. ItemList.Tag holds the size of a leading group of items, and parent
' navigation, GetSelectionState and ApplySelectionCommand all split the list at that count.
' BuildContextMenus must run before MenuItem403 through MenuItem453 can raise clicks, since it
' creates those items and tags each with the command number ApplySelectionCommand reads back.
Partial Public Class MainForm
	Inherits System.Windows.Forms.Form


#Region "メニュー関連"

#Region "メインメニュー"

	'========================================================================================
	'　項目名		：メインメニュー - オプション(&O)
	'　項目説明	：表示メニューの表示処理
	'　備考		：
	'========================================================================================
	Private Sub UpdateMenuState(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem362.DropDownOpening

		Dim moveState As Integer

		Dim isListPage As Boolean
		' Page indexes 0 to 2 use the tree and list controls; any index of 3 or more switches the
		' handlers in this file to CommandBox.
		isListPage = (TreeSearchEngine.ActivePageIndex < 3)
		Dim hasNodes As Boolean
		' GetNodeCount(False) counts only root nodes, so hasNodes is true as soon as FolderTree2
		' has a single root.
		hasNodes = (FolderTree2.GetNodeCount(False) > 0)

		MenuItem372.Enabled = hasNodes
		MenuItem452.Visible = hasNodes
		MenuItem462.Visible = hasNodes
		MenuItem472.Visible = hasNodes
		MenuItem482.Visible = hasNodes
		' The check marks are refreshed only while the items are visible; bits 1 and 2 of
		' _expandFlags are independent, so a value of 3 checks both items.
		If hasNodes Then
			MenuItem452.Checked = ((_expandFlags And 1) = 1)
			MenuItem462.Checked = ((_expandFlags And 2) = 2)
		End If

		MenuItem382.Enabled = Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode)

		Dim moveFrom, moveTo As Integer

		moveState = GetMoveState(moveFrom, moveTo)

		Dim canCopy As Boolean
		' The two copy items simply mirror ToolButton10, so whatever enables or disables that
		' button governs them as well.
		canCopy = ToolButton10.Enabled
		MenuItem432.Enabled = canCopy
		MenuItem442.Enabled = canCopy

		' These are enabled per tree rather than by hasNodes, so they can be visible yet disabled
		' when FolderTree2 has roots but FolderTree or ItemTree has none.
		MenuItem472.Enabled = (FolderTree.GetNodeCount(False) >= 1)
		MenuItem482.Enabled = (ItemTree.GetNodeCount(False) >= 1)

		MenuItem49.Enabled = isListPage

		' _viewMode is a bit set read as 1, 2 and 4, so a value of 5 checks RecentFilesMenuItem
		' and MenuItem133 but leaves WindowCascadeMenuItem unchecked.
		RecentFilesMenuItem.Checked = ((_viewMode And 1) = 1)
		WindowCascadeMenuItem.Checked = ((_viewMode And 2) = 2)
		MenuItem133.Checked = ((_viewMode And 4) = 4)
		WindowTileMenuItem.Checked = ((_detailPaneFlag And 1) = 1)
		' The show-all caption appears only when both flag sets are zero; any single set bit in
		' either switches the caption to hide-all.
		If _viewMode = 0 AndAlso _detailPaneFlag = 0 Then
			WindowArrangeMenuItem.Text = "すべてのバーの表示(&V)"
		Else
			WindowArrangeMenuItem.Text = "すべてのバーの非表示(&V)"
		End If

		If TreeSearchEngine.ActivePageIndex < 3 Then
			WindowListMenuItem.Enabled = True
			' The caption uses a one-based page number, so ActivePageIndex 0 reads as page 1.
			WindowListMenuItem.Text = (TreeSearchEngine.ActivePageIndex + 1).ToString & "ページ内のクリック動作(&C)"
			' _historyA is read at twice the page index; only when that slot is not -2 does the
			' caption offer to disable, with SortByNameMenuItem shown and checked from bit 1 of
			' the page's _tabFlags entry.
			If _historyA(TreeSearchEngine.ActivePageIndex * 2) <> -2 Then
				LanguageMenuItem.Text = "クリック時の再現機能を無効にする(&0)"
				SortByNameMenuItem.Visible = True
				SortByNameMenuItem.Checked = ((_tabFlags(TreeSearchEngine.ActivePageIndex) And 1) = 1)
			Else
				LanguageMenuItem.Text = "クリック時の再現機能を有効にする(&0)"
				SortByNameMenuItem.Visible = False
			End If
			' Bit 2 of the page's _tabFlags entry is shown whatever the _historyA slot holds,
			' unlike bit 1 above.
			SortBySizeMenuItem.Checked = ((_tabFlags(TreeSearchEngine.ActivePageIndex) And 2) = 2)
		Else
			' On pages 3 and above only the parent item is disabled; its child items keep whatever
			' text and checks they last had.
			WindowListMenuItem.Enabled = False
		End If

		SortByDateMenuItem.Checked = ((_globalFlags And 1) = 1)

	End Sub

	'========================================================================================
	'　項目名		：メインメニュー - ウィンドウ(&W)  - タブ切り替え
	'　項目説明	：タブを切り替える
	'　備考		：
	'========================================================================================
	Private Sub SelectNextTab(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem392.Click

		' Steps forward and wraps from the last tab to the first, so with three tabs index 2 goes
		' to 0.
		With MainTabs
			If .SelectedIndex < (.TabPages.Count - 1) Then
				.SelectedIndex += 1
			Else
				.SelectedIndex = 0
			End If
		End With

		' The tab-change routine is called by hand after SelectedIndex changes, with Nothing for
		' both arguments.
		OnDeferredTabChange(Nothing, Nothing)

	End Sub

	'========================================================================================
	'　項目名		：メインメニュー - ウィンドウ(&W)  - タブ逆切り替え
	'　項目説明	：タブを逆に切り替える
	'　備考		：
	'========================================================================================
	Private Sub SelectPreviousTab(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem402.Click

		' Steps backward and wraps from index 0 to the last tab, Count - 1.
		With MainTabs
			If .SelectedIndex >= 1 Then
				.SelectedIndex -= 1
			Else
				.SelectedIndex = (.TabPages.Count - 1)
			End If
		End With

		OnDeferredTabChange(Nothing, Nothing)

	End Sub

	'========================================================================================
	'　項目名		：メインメニュー - ウィンドウ(&W)  - ツリービューを選択
	'　項目説明	：ツリービューを選択する
	'　備考		：
	'========================================================================================
	Private Sub FocusActiveViewHandler(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem412.Click

		FocusCurrentItem(0)

	End Sub

	''' <summary>
	''' mode only changes what counts as already being on the tree: 0 tests for FolderTree itself,
	''' while any other value treats every control except ContentBox as the tree, so focus jumps
	''' into the preview from anywhere else. Repeated presses in mode 0 alternate between the tree
	''' and the visible preview.
	''' </summary>
	Private Sub FocusCurrentItem(ByVal mode As Integer)

		If TreeSearchEngine.ActivePageIndex < 3 Then
			' With no selected node there is nothing to scroll to, so focus falls back to the tab
			' strip and the EnsureVisible calls below are never reached with Nothing.
			If IsNothing(TreeSearchEngine.FolderTree.SelectedNode) Then '選択項目がない場合
				MainTabs.Select()
				Exit Sub
			End If
			Dim isActive As Boolean
			If mode = 0 Then
				isActive = (GetActiveControl() Is TreeSearchEngine.FolderTree)
			Else
				isActive = Not (GetActiveControl() Is TreeSearchEngine.ContentBox)
			End If
			If isActive Then
				' When the preview is visible the press moves into it; otherwise the tree keeps
				' focus and only scrolls its selected node into view.
				If TreeSearchEngine.ContentBox.Visible Then 'プレビューが表示されている場合
					TreeSearchEngine.ContentBox.SelectionStart = TreeSearchEngine.ContentBox.SelectionStart
					TreeSearchEngine.ContentBox.SelectionLength = TreeSearchEngine.ContentBox.SelectionLength
					TreeSearchEngine.ContentBox.Select()
					TreeSearchEngine.ContentBox.ScrollToCaret()
				Else '非表示の場合は
					TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible() 'スクロールバー操作
				End If
			Else
				TreeSearchEngine.FolderTree.Select() 'ツリービューを選択
				TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible() 'スクロールバー操作
			End If
		Else
			' On pages 3 and above the command swaps focus back and forth between CommandBox and
			' the tab strip.
			If GetActiveControl() Is TreeSearchEngine.CommandBox Then
				MainTabs.Select()
			Else
				TreeSearchEngine.CommandBox.Select()
				TreeSearchEngine.CommandBox.ScrollToCaret()
			End If
		End If

	End Sub

	'========================================================================================
	'　項目名		：メインメニュー - ウィンドウ(&W)  - リストビューを選択
	'　項目説明	：リストビューを選択する
	'　備考		：
	'========================================================================================
	Private Sub FocusListItemHandler(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem422.Click

		FocusListItem(0)

	End Sub

	''' <summary>
	''' Mirrors FocusCurrentItem for the list side: mode 0 treats only ItemList as current, any
	''' other mode treats everything but DetailBox as current. With items selected, a second press
	''' enters DetailBox only when it is both visible and enabled; with none selected the list still
	''' takes focus as long as the tree has a selected node.
	''' </summary>
	Private Sub FocusListItem(ByVal mode As Integer)

		Dim isActive As Boolean
		If TreeSearchEngine.ActivePageIndex < 3 Then
			If TreeSearchEngine.ItemList.SelectedItems.Count >= 1 Then
				If mode = 0 Then
					isActive = (GetActiveControl() Is TreeSearchEngine.ItemList)
				Else
					isActive = Not (GetActiveControl() Is TreeSearchEngine.DetailBox)
				End If
				If isActive Then
					If TreeSearchEngine.DetailBox.Visible AndAlso TreeSearchEngine.DetailBox.Enabled Then 'テキストボックスが表示されていて編集可能である場合
						TreeSearchEngine.DetailBox.Select()
						TreeSearchEngine.DetailBox.ScrollToCaret()
					Else
						EnsureListItemVisible() '選択項目を見る
					End If
				Else
					TreeSearchEngine.ItemList.Select() 'リストビューを選択
					EnsureListItemVisible() '選択項目を見る
				End If
			Else
				' With no list selection and no tree node either, focus goes to the tab strip
				' instead.
				If IsNothing(TreeSearchEngine.FolderTree.SelectedNode) Then '選択項目がない場合
					MainTabs.Select()
					Exit Sub
				End If
				TreeSearchEngine.ItemList.Select()
				EnsureListItemVisible() '選択項目を見る
			End If
		Else
			If GetActiveControl() Is TreeSearchEngine.CommandBox Then
				MainTabs.Select()
			Else
				TreeSearchEngine.CommandBox.Select()
				TreeSearchEngine.CommandBox.ScrollToCaret()
			End If
		End If

	End Sub

	'========================================================================================
	'　項目名		：メインメニュー - オプション(&O)  - 開く場所を親フォルダに移動
	'　項目説明	：開く場所を親フォルダに移動する
	'　備考		：
	'========================================================================================
	Private Sub NavigateToParent(ByVal sender As Object, ByVal e As EventArgs) Handles TertiaryMenuItem.Click

		Dim mode As Integer

		' Only list pages take part; ViewMode, read once here, picks the target control, 1 for the
		' tree and 2 for the list.
		If TreeSearchEngine.ActivePageIndex < 3 Then
			mode = ViewMode
		Else
			Exit Sub
		End If

		If mode = 1 Then
			' In tree mode a root node or an empty selection has no parent to go to, so the method
			' leaves before touching focus.
			If TreeSearchEngine.FolderTree.SelectedNode Is Nothing OrElse TreeSearchEngine.FolderTree.SelectedNode.Parent Is Nothing Then Exit Sub
			TreeSearchEngine.FolderTree.Select()
		ElseIf mode = 2 Then
			' In list mode the first selected index must fall inside the leading Tag-count group;
			' with Tag = 3, index 2 proceeds and index 3 exits.
			If TreeSearchEngine.ItemList.SelectedIndices.Count = 0 OrElse TreeSearchEngine.ItemList.SelectedIndices(0) >= CInt(TreeSearchEngine.ItemList.Tag) Then Exit Sub
			TreeSearchEngine.ItemList.Select()
		End If

		' For any other ViewMode value focus is left as it was, so the branches below act on
		' whichever of the two controls already has it.
		If GetActiveControl() Is TreeSearchEngine.FolderTree Then

			If (Not TreeSearchEngine.FolderTree.SelectedNode Is Nothing) AndAlso (Not TreeSearchEngine.FolderTree.SelectedNode.Parent Is Nothing) Then

				GoToParentFolder(Nothing, Nothing)

				' After GoToParentFolder, tree mode moves focus on to the list through
				' FocusListItem(0).
				If mode = 1 Then
					FocusListItem(0)
				End If

			End If

		ElseIf GetActiveControl() Is TreeSearchEngine.ItemList Then

			' This test needs exactly one selected item, stricter than the guard above, which only
			' checks the first selected index, so a multi-selection in list mode gets focus but no
			' action.
			If TreeSearchEngine.ItemList.SelectedIndices.Count = 1 AndAlso TreeSearchEngine.ItemList.SelectedIndices(0) < CInt(TreeSearchEngine.ItemList.Tag) Then

				ActivateSelectedItem(0)

				' In list mode, after ActivateSelectedItem(0), focus is handed to the tree side
				' through FocusCurrentItem(0).
				If mode = 2 Then
					FocusCurrentItem(0)
				End If

			End If

		End If

	End Sub

	'========================================================================================
	'　項目名		：メインメニュー - オプション(&O)  - 次のオブジェクトを選択
	'　項目説明	：次のオブジェクトを選択する
	'　備考		：
	'========================================================================================
	Private Sub SelectPreviousNode(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem263.Click

		Dim skip As Integer

		' skip is 0 only on a list page with ContentBox visible and a selected tree node;
		' CInt(True) is -1 in VB, so Math.Abs turns a missing node into 1.
		If TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.ContentBox.Visible Then
			skip = Math.Abs(CInt(TreeSearchEngine.FolderTree.SelectedNode Is Nothing))
		Else
			skip = 1
		End If

		If skip = 1 Then Exit Sub

		If Not GetActiveControl() Is TreeSearchEngine.FolderTree Then
			TreeSearchEngine.FolderTree.Select()
		End If

		Dim node As System.Windows.Forms.TreeNode
		' Advances one node in preorder from the current selection; a Nothing result is taken as
		' the end of the tree and wraps to the first root.
		node = NorveRaFormat.GetNextPreorderNode(TreeSearchEngine.FolderTree.SelectedNode)
		If node Is Nothing Then
			node = TreeSearchEngine.FolderTree.Nodes(0)
		End If
		TreeSearchEngine.FolderTree.SelectedNode = node
		TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()

		' With FolderTree just selected, the mode-0 focus path treats the tree as active and,
		' since the guard ensured ContentBox is visible, moves focus into it.
		FocusActiveViewHandler(Nothing, Nothing) 'ツリービューにスクロール

	End Sub

	'========================================================================================
	'　項目名		：メインメニュー - オプション(&O)  - 次のオブジェクトを選択
	'　項目説明	：次のオブジェクトを選択する
	'　備考		：
	'========================================================================================
	Private Sub SelectNextItem(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem273.Click

		Dim skip As Integer

		' Same guard shape on the list side: it proceeds only on a list page with DetailBox
		' visible and at least one item in ItemList.
		If TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.DetailBox.Visible Then
			skip = Math.Abs(CInt(TreeSearchEngine.ItemList.Items.Count = 0))
		Else
			skip = 1
		End If

		If skip = 1 Then Exit Sub

		If Not GetActiveControl() Is TreeSearchEngine.ItemList Then
			TreeSearchEngine.ItemList.Select()
		End If

		Dim index As Integer

		' Zero or several selected items restart at item 0; otherwise the selection moves down one
		' and wraps after the last, so with 5 items index 4 goes to 0.
		If TreeSearchEngine.ItemList.SelectedIndices.Count <> 1 Then
			index = 0
		Else
			index = TreeSearchEngine.ItemList.SelectedIndices(0) + 1
			If index = TreeSearchEngine.ItemList.Items.Count Then
				index = 0
			End If
		End If
		' Clearing first leaves exactly one item selected, which keeps the single-selection branch
		' in play on the next press.
		TreeSearchEngine.ItemList.SelectedIndices.Clear()
		TreeSearchEngine.ItemList.Items(index).Selected = True

		EnsureListItemVisible()

		FocusListItemHandler(Nothing, Nothing)

	End Sub

#End Region

#End Region

#Region "リスト操作"

	'========================================================================================
	'　関数名		：SelectNextNode
	'　処理		：1つ上のオブジェクトを選択する
	'　入力		：sender		：
	'				  e		：
	'　出力		：なし
	'　備考		：
	'========================================================================================
	Private Sub SelectNextNode(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem313.Click

		Dim skip As Integer

		' Same guard as the forward tree step, but this one walks backward with GetPreviousNode.
		If TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.ContentBox.Visible Then
			skip = Math.Abs(CInt(TreeSearchEngine.FolderTree.SelectedNode Is Nothing))
		Else
			skip = 1
		End If

		If skip = 1 Then Exit Sub

		If Not GetActiveControl() Is TreeSearchEngine.FolderTree Then
			TreeSearchEngine.FolderTree.Select()
		End If

		Dim node As System.Windows.Forms.TreeNode
		node = NorveRaFormat.GetPreviousNode(TreeSearchEngine.FolderTree.SelectedNode)
		If node Is Nothing Then
			node = TreeSearchEngine.FolderTree.Nodes(0)
			' Follows LastNode down to a leaf starting from the first root, so with root A whose
			' last child B has last child C the wrap lands on C.
			Do Until node.LastNode Is Nothing
				node = node.LastNode
			Loop
		End If
		TreeSearchEngine.FolderTree.SelectedNode = node
		TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()

		FocusActiveViewHandler(Nothing, Nothing) 'ツリービューにスクロール

	End Sub

	'========================================================================================
	'　項目名		：SelectPreviousItem
	'　項目説明	：1つ上のオブジェクトを選択する
	'　備考		：
	'========================================================================================
	Private Sub SelectPreviousItem(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem323.Click

		Dim skip As Integer

		If TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.DetailBox.Visible Then
			skip = Math.Abs(CInt(TreeSearchEngine.ItemList.Items.Count = 0))
		Else
			skip = 1
		End If

		If skip = 1 Then Exit Sub

		If Not GetActiveControl() Is TreeSearchEngine.ItemList Then
			TreeSearchEngine.ItemList.Select()
		End If

		Dim index As Integer

		' No single selection gives -1, and stepping back from item 0 also gives -1; both wrap to
		' the last item, so with 5 items index 0 goes to 4.
		If TreeSearchEngine.ItemList.SelectedIndices.Count <> 1 Then
			index = -1
		Else
			index = TreeSearchEngine.ItemList.SelectedIndices(0) - 1
		End If
		If index <= -1 Then
			index = TreeSearchEngine.ItemList.Items.Count - 1
		End If
		TreeSearchEngine.ItemList.SelectedIndices.Clear()
		TreeSearchEngine.ItemList.Items(index).Selected = True

		EnsureListItemVisible()

		FocusListItemHandler(Nothing, Nothing)

	End Sub

	''' <summary>
	''' Returns Nothing unless the path starts with a drive letter, a colon and the separator, or
	''' with the separator itself (a Unix root), so an empty string also gives Nothing. Otherwise it
	''' returns each ancestor path from the root down.
	''' For example, with \ as the separator, "C:\a\b" gives {"C:\", "C:\a", "C:\a\b"}, and "C:\"
	''' alone gives {"C:\"}.
	''' </summary>
	Private Function ParsePathParts(ByVal path As String) As String()
		' AndAlso binds tighter than OrElse, so this reads as either a drive prefix on a path
		' longer than two characters or a non-empty path starting with the separator.
		If (Not (path.Length > 2 AndAlso path.Substring(1, 2) = ":" & NorveRaFormat.DirectorySeparator OrElse path.Length > 0 AndAlso path(0) = NorveRaFormat.DirectorySeparator)) Then
			Return Nothing
		End If

		' Appending a trailing separator makes the last segment end in one, so the loop emits it
		' too: "C:\a\b" becomes "C:\a\b\".
		If path(path.Length - 1) <> NorveRaFormat.DirectorySeparator Then
			path = path & NorveRaFormat.DirectorySeparator
		End If
		Dim started As Integer
		Dim position As Integer
		Dim index As Integer
		Dim length As Integer
		length = path.Length
		Dim parts As System.Collections.ArrayList
		parts = New System.Collections.ArrayList()
		With parts
			Do
				' The search resumes one past the previous hit; in "C:\a\b\" the hits are 2, 4 and
				' 6, giving "C:\", "C:\a" and "C:\a\b", and position 7 then equals the length and
				' ends the loop.
				position = path.IndexOf(NorveRaFormat.DirectorySeparator, position)
				If (started = 1) Then
					.Add(path.Substring(0, position))
				Else
					started = 1
					' The root keeps its trailing separator ("C:\" or "/"). Every later part is cut
					' just before its separator.
					.Add(path.Substring(0, position + 1))
				End If
				position = (position + 1)
			Loop Until position >= length
			Dim result() As String
			' The ArrayList is copied into a String array of the same size, keeping root-first
			' order.
			ReDim result(.Count - 1)
			Dim part As String
			For Each part In parts
				result(index) = part
				index = (index + 1)
			Next
			Return result
		End With
	End Function

	''' <summary>
	''' Rebuilds both context menus from scratch, copying text and images from main-menu items at
	''' build time; Clear runs first, so a second call replaces the entries instead of duplicating
	''' them. Both menus share the same handlers, except that only the tree menu gets the
	''' QuaternaryMenuItem entry and only the list menu gets the six selection commands.
	''' </summary>
	Private Sub BuildContextMenus()
		Dim treeItems As ToolStripItemCollection
		Dim listItems As ToolStripItemCollection
		treeItems = TreeContextMenu.Items
		treeItems.Clear()
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem("オブジェクトを開く/実行(&R)", MenuItem24.Image, New EventHandler(AddressOf Me.HandleNavigateBackClicked)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem25.Text, Nothing, New EventHandler(AddressOf Me.HandleNavigateHomeClicked)))
		' Item 1 reuses MenuItem25's text only long enough to be added; its caption is overwritten
		' right after.
		TreeContextMenu.Items(1).Text = "オブジェクトの親フォルダを開く(&P)"
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem27.Text, Nothing, New EventHandler(AddressOf Me.HandleNavigateForwardClicked)))
		treeItems.Add(New ToolStripSeparator)
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem072.Text, MenuItem072.Image, New EventHandler(AddressOf Me.OnTabMenuClick)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem082.Text, MenuItem082.Image, New EventHandler(AddressOf Me.OnTabMenuClick)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem092.Text, MenuItem092.Image, New EventHandler(AddressOf Me.OnTabMenuClick)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem152.Text, Nothing, New EventHandler(AddressOf Me.BuildJumpCommand)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem472.Text, Nothing, New EventHandler(AddressOf Me.ApplyPageOneFilter)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem482.Text, Nothing, New EventHandler(AddressOf Me.ApplyPageTwoFilter)))
		treeItems.Add(New ToolStripSeparator)
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem14.Text, MenuItem14.Image, New EventHandler(AddressOf Me.OnSendClick)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem13.Text, Nothing, New EventHandler(AddressOf Me.OnTreeToggleClick)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem15.Text, Nothing, New EventHandler(AddressOf Me.OnTreeToggleClick)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem16.Text, Nothing, New EventHandler(AddressOf Me.OnPasteMenuClick)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(QuaternaryMenuItem.Text, Nothing, New EventHandler(AddressOf Me.OnCopyDirectoryClick)))
		treeItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem17.Text, Nothing, New EventHandler(AddressOf Me.HandleOpenClicked)))
		treeItems.Add(New ToolStripSeparator)
		' BuildSubMenus appends its two submenu parents after the trailing separator.
		BuildSubMenus(Me.TreeContextMenu)
		treeItems = Nothing
		listItems = Me.ItemContextMenu.Items
		listItems.Clear()
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem("オブジェクトを開く/実行(&R)", MenuItem24.Image, New EventHandler(AddressOf Me.HandleNavigateBackClicked)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem25.Text, Nothing, New EventHandler(AddressOf Me.HandleNavigateHomeClicked)))
		Me.ItemContextMenu.Items(1).Text = "オブジェクトの親フォルダを開く(&P)"
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem27.Text, Nothing, New EventHandler(AddressOf Me.HandleNavigateForwardClicked)))
		listItems.Add(New ToolStripSeparator)
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem072.Text, MenuItem072.Image, New EventHandler(AddressOf Me.OnTabMenuClick)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem082.Text, MenuItem082.Image, New EventHandler(AddressOf Me.OnTabMenuClick)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem092.Text, MenuItem092.Image, New EventHandler(AddressOf Me.OnTabMenuClick)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem152.Text, Nothing, New EventHandler(AddressOf Me.BuildJumpCommand)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem472.Text, Nothing, New EventHandler(AddressOf Me.ApplyPageOneFilter)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem482.Text, Nothing, New EventHandler(AddressOf Me.ApplyPageTwoFilter)))
		listItems.Add(New ToolStripSeparator)
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem14.Text, MenuItem14.Image, New EventHandler(AddressOf Me.OnSendClick)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem13.Text, Nothing, New EventHandler(AddressOf Me.OnTreeToggleClick)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem15.Text, Nothing, New EventHandler(AddressOf Me.OnTreeToggleClick)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem16.Text, Nothing, New EventHandler(AddressOf Me.OnPasteMenuClick)))
		listItems.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem17.Text, Nothing, New EventHandler(AddressOf Me.HandleOpenClicked)))
		listItems.Add(New ToolStripSeparator)
		BuildSubMenus(Me.ItemContextMenu)
		listItems.Add(New ToolStripSeparator)

		'===新規メニューを追加する===================================================================================
		MenuItem403 = New ToolStripMenuItem("すべてを選択(&H)")
		' Assigning these fields hooks each new item to ApplySelectionCommand through its Handles
		' clause; the Tag is the command number that handler reads, 0 through 5 in the order the
		' items are added.
		MenuItem403.Tag = 0 '選択動作番号
		listItems.Add(MenuItem403)
		MenuItem413 = New ToolStripMenuItem("フォルダを選択(&U)")
		MenuItem413.Tag = 1
		listItems.Add(MenuItem413)
		MenuItem423 = New ToolStripMenuItem("ファイルを選択(&K)")
		MenuItem423.Tag = 2
		listItems.Add(MenuItem423)
		MenuItem433 = New ToolStripMenuItem("選択の切り替え:すべて(&L)")
		MenuItem433.Tag = 3
		listItems.Add(MenuItem433)
		MenuItem443 = New ToolStripMenuItem("選択の切り替え:フォルダ(&N)")
		MenuItem443.Tag = 4
		listItems.Add(MenuItem443)
		MenuItem453 = New ToolStripMenuItem("選択の切り替え:ファイル(&M)")
		MenuItem453.Tag = 5
		listItems.Add(MenuItem453)
		listItems = Nothing
	End Sub

	''' <summary>
	''' Adds two parent entries to the given menu, each with a fresh ContextMenuStrip as its
	''' drop-down. Several pairs share one handler (the two adfilebtn_Click items, the two path
	''' copies and the two name copies), so any difference between paired entries can only come from
	''' the sender passed in.
	''' </summary>
	Private Sub BuildSubMenus(ByVal menu As System.Windows.Forms.ContextMenuStrip)
		Dim parentItem As System.Windows.Forms.ToolStripItem
		parentItem = menu.Items.Add("挿入/追加/名前変更(&9)")
		Dim subMenu As ContextMenuStrip
		subMenu = New ContextMenuStrip()
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(SenaryMenuItem.Text, SenaryMenuItem.Image, New EventHandler(AddressOf Me.addfbtn_Click)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(NonaryMenuItem.Text, NonaryMenuItem.Image, New EventHandler(AddressOf Me.adfilebtn_Click)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(DenaryMenuItem.Text, DenaryMenuItem.Image, New EventHandler(AddressOf Me.adfilebtn_Click)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(SeptenaryMenuItem.Text, SeptenaryMenuItem.Image, New EventHandler(AddressOf Me.adbtn_Click)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(UndenaryMenuItem.Text, UndenaryMenuItem.Image, New EventHandler(AddressOf Me.adsbtn_Click)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(OctonaryMenuItem.Text, OctonaryMenuItem.Image, New EventHandler(AddressOf Me.adeditbtn_Click)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem("オブジェクトのフルパスのコピー(&1)", ToolButton5.Image, New EventHandler(AddressOf Me.CopySelectionFromMenu)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem("オブジェクトのフルパスの追加コピー(&2)", ToolButton6.Image, New EventHandler(AddressOf Me.CopySelectionFromMenu)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem("オブジェクトの名前のコピー(&3)", ToolButton7.Image, New EventHandler(AddressOf Me.CopySelectionFromContext)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem("オブジェクトの名前の追加コピー(&4)", ToolButton8.Image, New EventHandler(AddressOf Me.CopySelectionFromContext)))
		' Items.Add(String) on a ContextMenuStrip creates a ToolStripMenuItem, so this cast
		' succeeds and exposes DropDown.
		CType(parentItem, System.Windows.Forms.ToolStripMenuItem).DropDown = subMenu
		parentItem = menu.Items.Add("再構築/検索/抽出(&0)")
		subMenu = New ContextMenuStrip
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(SearchItem.Text, SearchItem.Image, New EventHandler(AddressOf Me.ShowRegisterDialog)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(SettingsItem.Text, SettingsItem.Image, New EventHandler(AddressOf Me.SynchronizeDirectories)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(OptionsItem.Text, OptionsItem.Image, New EventHandler(AddressOf Me.SynchronizeFiles)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem182.Text, MenuItem182.Image, New EventHandler(AddressOf Me.ShowOptionsClicked)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem232.Text, Nothing, New EventHandler(AddressOf Me.HandleFindClicked)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem242.Text, Nothing, New EventHandler(AddressOf Me.HandleSortSettingsClicked)))
		subMenu.Items.Add(New System.Windows.Forms.ToolStripMenuItem(MenuItem252.Text, Nothing, New EventHandler(AddressOf Me.HandleFilterSettingsClicked)))
		CType(parentItem, System.Windows.Forms.ToolStripMenuItem).DropDown = subMenu
	End Sub

	''' <summary>
	''' Packs the list state into bits: 0 means nothing to act on (page 3 or higher, no tree
	''' selection, or an empty list), 1 means items exist, 2 that the leading Tag-count group is
	''' non-empty, 4 that items exist beyond it. With 5 items and Tag = 2 the result is 7; with Tag
	''' = 0 it is 5.
	''' </summary>
	Private Function GetSelectionState() As Integer
		Dim folderCount As Integer
		Dim itemCount As Integer

		Dim result As Integer
		result = 0

		Dim flag As Boolean
		flag = (TreeSearchEngine.ActivePageIndex >= 3)

		If flag Then Return result

		flag = (TreeSearchEngine.FolderTree.SelectedNode Is Nothing)
		If flag Then Return result

		itemCount = TreeSearchEngine.ItemList.Items.Count
		flag = (itemCount = 0)
		If flag Then Return result

		result = result Or 1

		' ItemList.Tag is read as the size of the leading group that bits 2 and 4 are measured
		' against.
		folderCount = CInt(TreeSearchEngine.ItemList.Tag)

		flag = (folderCount >= 1)
		If flag Then result = result Or 2

		flag = (itemCount > folderCount)
		If flag Then result = result Or 4

		Return result

	End Function

	''' <summary>
	''' Applies the command number held in the clicked item's Tag to ItemList, treating the first
	''' Tag-count items as the folder group and the rest as the file group, as the captions name
	''' them.
	''' </summary>
	Private Sub ApplySelectionCommand(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem403.Click, MenuItem413.Click, MenuItem423.Click, MenuItem433.Click, MenuItem443.Click, MenuItem453.Click

		Dim command As Integer
		command = CInt(CType(sender, ToolStripMenuItem).Tag)

		Dim state As Integer
		state = GetSelectionState()

		Dim list As System.Windows.Forms.ListView

		If state = 0 Then
			Return
		End If

		' Commands aimed only at the leading group, 1 and 4, are dropped when bit 2 is clear, and
		' those aimed only at the trailing group, 2 and 5, when bit 4 is clear; 0 and 3 proceed
		' whenever state is non-zero.
		If ((state And 2) = 0) Then
			Select Case command
				Case 1, 4
					Exit Sub '処理をキャンセル
			End Select
		End If

		If ((state And 4) = 0) Then
			Select Case command
				Case 2, 5
					Exit Sub '処理をキャンセル
			End Select
		End If

		Dim itemCount, folderCount As Integer
		itemCount = TreeSearchEngine.ItemList.Items.Count
		folderCount = CInt(TreeSearchEngine.ItemList.Tag)

		Dim index As Integer

		list = TreeSearchEngine.ItemList

		' Each branch also leaves index at the first item of the group it targets: 0 for commands
		' 0, 1, 3 and 4, and folderCount for 2 and 5.
		If command <= 1 Then

			If command = 0 Then
				For index = 0 To (itemCount - 1)
					list.Items(index).Selected = True
				Next
			Else
				For index = 0 To (folderCount - 1)
					list.Items(index).Selected = True
				Next
				For index = folderCount To (itemCount - 1)
					list.Items(index).Selected = False
				Next
			End If
			index = 0

		ElseIf command = 2 Then

			For index = 0 To (folderCount - 1)
				list.Items(index).Selected = False
			Next
			For index = folderCount To (itemCount - 1)
				list.Items(index).Selected = True
			Next
			index = folderCount

		ElseIf command = 3 Then

			' Command 3 inverts every item, walking the two groups in separate loops over the same
			' overall range.
			For index = 0 To (folderCount - 1)
				list.Items(index).Selected = Not list.Items(index).Selected
			Next
			For index = folderCount To (itemCount - 1)
				list.Items(index).Selected = Not list.Items(index).Selected
			Next
			index = 0

		ElseIf command = 4 Then

			' Command 4 inverts only the leading group and clears the rest, so no trailing-group
			' selection survives it; command 5 below is its mirror.
			For index = 0 To (folderCount - 1)
				list.Items(index).Selected = Not list.Items(index).Selected
			Next
			For index = folderCount To (itemCount - 1)
				list.Items(index).Selected = False
			Next
			index = 0

		ElseIf command = 5 Then

			For index = 0 To (folderCount - 1)
				list.Items(index).Selected = False
			Next
			For index = folderCount To (itemCount - 1)
				list.Items(index).Selected = Not list.Items(index).Selected
			Next
			index = folderCount

		End If

		' With Tag = 2, the file commands focus item 2, the first item after the leading group,
		' and EnsureItemVisible scrolls that item into view.
		list.Items(index).Focused = True
		EnsureItemVisible(list.Items(index))

	End Sub

#End Region

End Class
