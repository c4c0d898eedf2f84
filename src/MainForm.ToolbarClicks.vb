' Routes toolbar clicks to the form's handlers by matching each clicked item's Name string, for
' three toolbars plus a right-click path on two of them. The three ItemClicked handlers skip
' separators and dispatch left clicks, mostly calling handlers with Nothing arguments and
' branching on ViewMode, the active control or TreeSearchEngine.ActivePageIndex.
' OnToolbarMouseDown stores the mouse position in _contextPointX/_contextPointY on every click,
' and each place that opens _contextMenuD shows it at that stored point. Before opening the menu,
' callers write a distinct code (1, 2 or 3) to _pendingAction to record which button and which
' mouse action opened it.
Partial Public Class MainForm
	Inherits Form

	''' <summary>
	''' Left-click dispatch for SecondToolStrip; SplitToolButton and separators are ignored, and a
	''' name that matches no branch does nothing.
	''' </summary>
	Private Sub OnMainToolbarItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles SecondToolStrip.ItemClicked

		Dim itemName As String
		If e.ClickedItem Is SplitToolButton Then Exit Sub
		If TypeOf e.ClickedItem Is ToolStripSeparator Then Exit Sub
		itemName = e.ClickedItem.Name
		If itemName = "Tbb_New" Then
            LaunchNewInstance(Nothing, Nothing)
		ElseIf itemName = "Tbb_Open" Then
            SaveDocumentAs(Nothing, Nothing)
		ElseIf itemName = "Tbb_Save" Then
            ResetWorkspace(Nothing, Nothing)
		ElseIf itemName = "Tbb_Dir" Then
            FocusActiveViewHandler(Nothing, Nothing)
		ElseIf itemName = "Tbb_Fil" Then
            FocusListItemHandler(Nothing, Nothing)
		ElseIf itemName = "Tbb_XTL1" Then
            NavigateToParent(Nothing, Nothing)
		ElseIf itemName = "Tbb_TR" Then
            ShowRegisterDialog(Nothing, Nothing)
		ElseIf itemName = "Tbb_Folders" Then
            SynchronizeDirectories(Nothing, Nothing)
		ElseIf itemName = "Tbb_Files" Then
            SynchronizeFiles(Nothing, Nothing)
		ElseIf itemName = "Tbb_UD" Then
            OnRefreshRequested(Nothing, Nothing)
		ElseIf itemName = "Tbb_Pr" Then
            GoToParentFolder(Nothing, Nothing)
		ElseIf itemName = "Tbb_Dtl" Then
            ScrollToFocusedItem(Nothing, Nothing)
		ElseIf itemName = "Tbb_4Sp" Then
            ' On pages 3 and above these three splitter buttons only switch MainTabs back to its
            ' first tab; otherwise HitTestSplitter with index 0, 1 or 2 chooses which of the two
            ' handlers runs.
            If TreeSearchEngine.ActivePageIndex >= 3 Then MainTabs.SelectedIndex = 0 : Exit Sub
            If TreeSearchEngine.ViewState.HitTestSplitter(0) Then OnNavigateForward(Nothing, Nothing) : Exit Sub
            OnNavigateBack(Nothing, Nothing)
		ElseIf itemName = "Tbb_2DSp" Then
            If TreeSearchEngine.ActivePageIndex >= 3 Then MainTabs.SelectedIndex = 0 : Exit Sub
            If TreeSearchEngine.ViewState.HitTestSplitter(1) Then OnCollapseToTree(Nothing, Nothing) : Exit Sub
            OnShowTextPane(Nothing, Nothing)
		ElseIf itemName = "Tbb_2FSp" Then
            If TreeSearchEngine.ActivePageIndex >= 3 Then MainTabs.SelectedIndex = 0 : Exit Sub
            If TreeSearchEngine.ViewState.HitTestSplitter(2) Then OnCollapseToList(Nothing, Nothing) : Exit Sub
            OnShowListPane(Nothing, Nothing)
		ElseIf itemName = "Tbb_WMn" Then
            OnOpenArranger(Nothing, Nothing)
		End If

	End Sub
	''' <summary>
	''' Left-click dispatch for MainToolStrip; unlike SecondToolStrip, only separators are filtered
	''' out here.
	''' </summary>
	Private Sub OnNavigationToolbarItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MainToolStrip.ItemClicked
		Dim itemName As String
		If TypeOf e.ClickedItem Is ToolStripSeparator Then Exit Sub
		itemName = e.ClickedItem.Name
		If itemName = "Tbb_Src" Then
            ShowOptionsClicked(Nothing, Nothing)
		ElseIf itemName = "Tbb_SrcNext" Then
            ' RunSearch takes 1 for the next-match button and 2 for the previous-match button.
            TreeSearchEngine.RunSearch(1)
		ElseIf itemName = "Tbb_SrcPrev" Then
            TreeSearchEngine.RunSearch(2)
		ElseIf itemName = "Tbb_AR" Then
            RefreshTreeSelection(Nothing, Nothing)
		ElseIf itemName = "Tbb_FP" Then
            ' The four path-copy buttons share this branch: the button's Text is passed as the
            ' sender argument, and the target is the selected items when ItemList is the active
            ' control, or the folder path otherwise.
            If TreeSearchEngine.ItemList Is GetActiveControl() Then
                CopySelectedItems(e.ClickedItem.Text, Nothing)
            Else
                CopyFolderPath(e.ClickedItem.Text, Nothing)
            End If
		ElseIf itemName = "Tbb_FP2" Then
            If TreeSearchEngine.ItemList Is GetActiveControl() Then
                CopySelectedItems(e.ClickedItem.Text, Nothing)
            Else
                CopyFolderPath(e.ClickedItem.Text, Nothing)
            End If
		ElseIf itemName = "Tbb_P" Then
            If TreeSearchEngine.ItemList Is GetActiveControl() Then
                CopySelectedItems(e.ClickedItem.Text, Nothing)
            Else
                CopyFolderPath(e.ClickedItem.Text, Nothing)
            End If
		ElseIf itemName = "Tbb_P2" Then
            If TreeSearchEngine.ItemList Is GetActiveControl() Then
                CopySelectedItems(e.ClickedItem.Text, Nothing)
            Else
                CopyFolderPath(e.ClickedItem.Text, Nothing)
            End If
		ElseIf itemName = "Tbb_WPy" Then
            OnSendClick(Nothing, Nothing)
		ElseIf itemName = "Tbb_2Py" Then
            ExpandNodeOnPageTwo(Nothing, Nothing)
		ElseIf itemName = "Tbb_3Py" Then
            ExpandNodeOnPageThree(Nothing, Nothing)
		ElseIf itemName = "Tbb_1Jp" Then
            ' ViewMode 0 passes an empty third argument, while any other mode passes the fixed
            ' string; the first argument is 0, 1 or 2 per button, and Tbb_Exe uses -1.
            If ViewMode = 0 Then JumpToPath(0, 0, "") Else JumpToPath(0, 0, "解")
		ElseIf itemName = "Tbb_2Jp" Then
            If ViewMode = 0 Then JumpToPath(1, 0, "") Else JumpToPath(1, 0, "解")
		ElseIf itemName = "Tbb_3Jp" Then
            If ViewMode = 0 Then JumpToPath(2, 0, "") Else JumpToPath(2, 0, "解")
		ElseIf itemName = "Tbb_JB" Then
            TreeSearchEngine.GoBackInHistory()
		ElseIf itemName = "Tbb_JG" Then
            TreeSearchEngine.GoForwardInHistory()
		ElseIf itemName = "Tbb_JP" Then
            ' A negative IsKeyDown(16) result clears the history; any other result records the
            ' current position instead.
            If WindowApi.IsKeyDown(16) < 0 Then TreeSearchEngine.ClearHistory() Else TreeSearchEngine.RecordHistory()
		ElseIf itemName = "Tbb_Exe" Then
            JumpToPath(-1, 0, "")
		ElseIf itemName = "Tbb_W" Then
            ' Code 1 marks a left click on Tbb_W; right clicks set 2 for Tbb_Exe and 3 for Tbb_W.
            _pendingAction = 1
            _contextMenuD.Show(MainToolStrip, _contextPointX, _contextPointY)
		End If
	End Sub
	''' <summary>
	''' Edit dispatch for MainToolStrip2, where several buttons change target depending on ViewMode
	''' or the active page.
	''' </summary>
	Private Sub OnEditToolbarItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MainToolStrip2.ItemClicked
		Dim previousMode As Integer, previousLength As Integer
		Dim itemName As String

		If TypeOf e.ClickedItem Is ToolStripSeparator Then Exit Sub
		itemName = e.ClickedItem.Name
		If itemName = "Tbb_Expand" Then
            OnSwitchPaneClick(Nothing, Nothing)
		ElseIf itemName = "Tbb_Append" Then
            addfbtn_Click(Nothing, Nothing)
		ElseIf itemName = "Tbb_AppendFolder" Then
            AddNewEntry(1, 0)
		ElseIf itemName = "Tbb_AppendFile" Then
            AddNewEntry(0, 0)
		ElseIf itemName = "Tbb_Insert" Then
            adbtn_Click(Nothing, Nothing)
		ElseIf itemName = "Tbb_AppendNode" Then
            adsbtn_Click(Nothing, Nothing)
		ElseIf itemName = "Tbb_MoveUp" Then
            ' MoveMask bit 1 sends Move Up to the page move and bit 2 does the same for Move Down;
            ' any nonzero And result counts as True.
            If Utilities.Options.MoveMask And 1 Then Utilities.Options.MovePagePrevious(Nothing, Nothing) : Exit Sub
            MoveUpButton_Click(Nothing, Nothing)
		ElseIf itemName = "Tbb_MoveDown" Then
            If Utilities.Options.MoveMask And 2 Then Utilities.Options.MovePageNext(Nothing, Nothing) : Exit Sub
            MoveDownButton_Click(Nothing, Nothing)
		ElseIf itemName = "Tbb_Rename" Then
            ' In ViewMode 1 or 2 the tree or list is selected before renaming and focus is handed
            ' back to the content or detail box afterward.
            If ViewMode = 1 Then TreeSearchEngine.FolderTree.Select() : adeditbtn_Click(Nothing, Nothing) : TreeSearchEngine.ContentBox.Select() : Exit Sub
            If ViewMode = 2 Then TreeSearchEngine.ItemList.Select() : adeditbtn_Click(Nothing, Nothing) : TreeSearchEngine.DetailBox.Select() : Exit Sub
            If TreeSearchEngine.ActivePageIndex >= 3 Then Utilities.Options.RenamePage(Nothing, Nothing) : Exit Sub
            adeditbtn_Click(Nothing, Nothing)
		ElseIf itemName = "Tbb_Delete" Then
            If TreeSearchEngine.ActivePageIndex >= 3 Then Utilities.Options.DeletePage(Nothing, Nothing) : Exit Sub
            ' The mode and DataText length are captured first so the code can tell afterward
            ' whether the delete changed the data.
            previousMode = ViewMode
            previousLength = NorveRaFormat.DataText.Length
            ' The tree branch runs when FolderTree is active or ViewMode is 1; if neither branch
            ' matches, nothing is deleted.
            If GetActiveControl() Is TreeSearchEngine.FolderTree OrElse ViewMode = 1 Then
                TreeSearchEngine.FolderTree.Select()
                DeleteFolderNode()
                ' Focus returns to ContentBox only when the length is unchanged, e.g. 500 before
                ' and 500 after; if the data shrank, focus stays on the tree.
                If previousMode = 1 AndAlso NorveRaFormat.DataText.Length = previousLength Then TreeSearchEngine.ContentBox.Select()
            ElseIf GetActiveControl() Is TreeSearchEngine.ItemList OrElse ViewMode = 2 Then
                TreeSearchEngine.ItemList.Select()
                MoveSelectedItems(0)
                If previousMode = 2 AndAlso NorveRaFormat.DataText.Length = previousLength Then TreeSearchEngine.DetailBox.Select()
            End If
		End If
	End Sub
	''' <summary>
	''' Attached to MouseClick on two toolbars; the position is stored before any filtering, so left
	''' clicks still update the point used later by Tbb_W.
	''' </summary>
	Private Sub OnToolbarMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MainToolStrip.MouseClick, SecondToolStrip.MouseClick
		Dim itemName As String, clickedItem As ToolStripItem, dataLength As Integer, textLength As Integer
		_contextPointX = e.X : _contextPointY = e.Y
		If e.Button <> MouseButtons.Right Then Exit Sub
		clickedItem = CType(sender, ToolStrip).GetItemAt(e.X, e.Y)
		If clickedItem Is Nothing Then Exit Sub
		If clickedItem Is SplitToolButton Then Exit Sub
		If TypeOf clickedItem Is ToolStripSeparator Then Exit Sub
		' Only right clicks on real, enabled items get past these checks.
		If Not clickedItem.Enabled Then Exit Sub
		itemName = clickedItem.Name
		Select Case itemName
			Case "Tbb_Dir"
				' Right-clicking Tbb_Dir or Tbb_Fil resizes the active control's font instead of
				' running the left-click action.
				SetDisplayFont(0)
			Case "Tbb_Fil"
				SetDisplayFont(1)
			Case "Tbb_WPy"
				' ToolButton9 is disabled first and nothing in this method enables it again,
				' including on the early exits below.
				ToolButton9.Enabled = False
				dataLength = BuildClipboardText(0, 2)
				' A zero length from BuildClipboardText means there is nothing to send.
				If dataLength = 0 Then Exit Sub
				dataLength = ApplyPathTemplate(TreeExporter.OutputText)
				' Payload is "Dir31", ten HeaderBuffer characters from index 1, 245 spaces, then
				' the text, which adds 260 characters; a 40-character body gives 300, so the
				' prefix is "0000012C".
				TreeExporter.OutputText = "Dir31" & NorveRaFormat.HeaderBuffer.ToString.Substring(1, 10) & New String(" "c, 245) & TreeExporter.OutputText
				textLength = TreeExporter.OutputText.Length
				TreeExporter.OutputText = textLength.ToString("X8") & TreeExporter.OutputText
				dataLength = TreeExporter.OutputText.Length
				' When WriteSharedMemory returns 0 the buffer is cleared and no window opens;
				' otherwise the argument is "-", the total length and the form handle, each as 8
				' hex digits, for example 308 giving "00000134".
				If WriteSharedMemory(TreeExporter.OutputText) = 0 Then TreeExporter.OutputText = "" : Exit Sub
				TreeExporter.OutputText = ""
				OpenInNewWindow("-" & dataLength.ToString("X8") & Handle.ToInt32.ToString("X8"))
			Case "Tbb_Exe"
				_pendingAction = 2
				_contextMenuD.Show(MainToolStrip, _contextPointX, _contextPointY)
			Case "Tbb_2DSp"
				' Right clicks on the two splitter buttons toggle the top or bottom pane directly.
				ToggleTopPane()
			Case "Tbb_2FSp"
				ToggleBottomPane()
			Case "Tbb_1Jp"
                ' The indices 0 to 2 match the first JumpToPath argument used by the left-click
                ' jump buttons.
                NavigateFromSelection(0)
			Case "Tbb_2Jp"
                NavigateFromSelection(1)
			Case "Tbb_3Jp"
                NavigateFromSelection(2)
			Case "Tbb_W"
				_pendingAction = 3
				_contextMenuD.Show(MainToolStrip, _contextPointX, _contextPointY)
		End Select
	End Sub
    ''' <summary>
    ''' fontKind 1 selects 11 points and any other value 9 points, applied to whatever
    ''' GetActiveControl returns.
    ''' </summary>
    Private Sub SetDisplayFont(ByVal fontKind As Integer)
        Dim targetControl As Control
        Dim currentFont As Font, originalSize As Single, newSize As Single
        targetControl = GetActiveControl()
        currentFont = targetControl.Font
        newSize = currentFont.Size
        originalSize = newSize
        If fontKind = 1 Then
            newSize = 11.0#
        Else
            newSize = 9.0#
        End If
        ' When the size already matches, e.g. 9 points with fontKind 0, no Font is created and
        ' PendingIndex is left untouched.
        If newSize = originalSize Then Exit Sub
        ' The new Font keeps the old name, style, unit and GDI character set, so only the size
        ' changes.
        targetControl.Font = New Font(currentFont.Name, newSize, currentFont.Style, currentFont.Unit, currentFont.GdiCharSet)
        targetControl.Select()
        ' PendingIndex is set to 1 only after an actual size change.
        Utilities.PendingIndex = 1
    End Sub

End Class
