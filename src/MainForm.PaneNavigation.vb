' Handles the main form's pane navigation and tree rebuilding for three tree pages, plus pages
' from index 3 on, where the pane commands stop early. Each pane command first records a mode code
' for the active page through TryCommitTab and ApplyModeCode. It then focuses a tree or list,
' swaps sides if needed, sets the scroll syncs and sizes the detail panel as a percentage of the
' tab page, and ends in RestoreTabCaret, which copies the stored mode into _currentOffset and
' raises _focusRequest. RebuildTrees parses NorveRaFormat.DataText into the first page's tree
' after resetting all three pages, and either shows the root or reports where the parse stopped
' and empties the data. While bits of _expandFlags are set, a node selected on one page is copied
' into the next page's tree, and a list selection opens the record at the item's Tag offset unless
' that offset is already open.
Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Empties pages 2 and 3 by bit: bit 1 of mode clears the second page's tree, list and text
    ''' boxes, and bit 2 clears the third page's, so mode 3 clears both and also returns to the
    ''' first page. Clearing a page drops its bit in _expandFlags, which stops the AfterSelect
    ''' handlers from copying nodes into it. If the cleared page is the active one, focus moves to
    ''' the tab strip.
    ''' </summary>
    Private Sub ClearTabs(ByVal mode As Integer)
        RefreshSelection()

        If mode = 3 Then
            MainTabs.SelectedIndex = 0
            ' The first page's mode code stored by ApplyModeCode becomes the current offset, as
            ' RestoreTabCaret does for the active page.
            _currentOffset = _itemCounts(0)
            _focusRequest = 2
        End If

        If (mode And 1) = 1 Then
            ' Tag goes back to -1, the same value RebuildTrees and ShowNodeInTab give a freshly
            ' filled tree.
            FolderTree.Tag = -1
            FolderTree.Nodes.Clear()
            DetailListView.Items.Clear()
            SizeTextBox.Clear()
            SizeTextBox.Enabled = False
            PathTextBox.Clear()
            PathTextBox.Enabled = False
            SecondTabPage.Text = "2:ページ"
            ' And 2 keeps only bit 2, which ends the copying of first-page selections into this
            ' page in OnTreeAfterSelect.
            _expandFlags = _expandFlags And 2
            If TreeSearchEngine.ActivePageIndex = 1 Then MainTabs.Select()
        End If

        If (mode And 2) = 2 Then
            ItemTree.Tag = -1
            ItemTree.Nodes.Clear()
            ItemsList.Items.Clear()
            DateTextBox.Clear()
            DateTextBox.Enabled = False
            CommentTextBox.Clear()
            CommentTextBox.Enabled = False
            ThirdTabPage.Text = "3:ページ"
            ' And 1 keeps only bit 1, which ends the copying of second-page selections into this
            ' page in OnListTreeAfterSelect.
            _expandFlags = _expandFlags And 1
            If TreeSearchEngine.ActivePageIndex = 2 Then MainTabs.Select()
        End If

        GC.Collect()
    End Sub

    ''' <summary>
    ''' Moves to the layout with focus in the tree (view mode 1) or the list (view mode 2), both
    ''' scroll syncs in state 1 and the detail panel at half the usable width. OnNavigateBack
    ''' differs only in passing 0 to both syncs. ApplyDialogResult calls this once for each of the
    ''' first three pages.
    ''' </summary>
    Private Sub OnNavigateForward(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem50.Click

        ' Nothing happens on pages 3 and up, where TryCommitTab returns False.
        If TryCommitTab() = False Then
            Exit Sub
        End If

        If ViewMode = 1 Then
            TreeSearchEngine.FolderTree.Select()
        End If
        If ViewMode = 2 Then
            TreeSearchEngine.ItemList.Select()
        End If

        ' SwapPanes is called here only from side 1, while OnCollapseToTree and OnCollapseToList
        ' call it from side 0.
        If TreeSearchEngine.ViewState.ActiveSide = 1 Then
            SwapPanes()
        End If

        SyncScrollLeft(1)
        SyncScrollRight(1)
        SetPaneWidth(1)

        RestoreTabCaret()

    End Sub

    '前処理
    Private Function TryCommitTab() As Boolean

        ' Exit Function without a value returns the Boolean default False, which stops every
        ' caller. Otherwise the active page's mode code is stored from _activeControlName before
        ' the caller changes the layout.
        If TreeSearchEngine.ActivePageIndex >= 3 Then
            Exit Function
        End If

        ApplyModeCode(TreeSearchEngine.ActivePageIndex, _activeControlName)

        Return True

    End Function

    ''' <summary>
    ''' Brings selections and carets back into view, then loads the active page's mode code into
    ''' _currentOffset and sets _focusRequest to 2. ClearTabs and OnDeferredTabChange set the same
    ''' pair.
    ''' </summary>
    Private Sub RestoreTabCaret()
        ScrollSelectionsIntoView()
        _currentOffset = _itemCounts(TreeSearchEngine.ActivePageIndex)
        _focusRequest = 2
    End Sub

    ''' <summary>
    ''' Scrolls into view the first tree's selected node, the list's selected or focused item, and
    ''' the caret of both text boxes; the pane commands call this after each layout change.
    ''' </summary>
    Private Sub ScrollSelectionsIntoView()
        If TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing Then
            TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()
        End If

        EnsureListItemVisible()

        TreeSearchEngine.ContentBox.ScrollToCaret()
        TreeSearchEngine.DetailBox.ScrollToCaret()
    End Sub
    Private Sub EnsureListItemVisible()

        ' The first selected item wins. With no selection, the focused item is used, looked up
        ' again by its index in Items; with neither, nothing is scrolled.
        If TreeSearchEngine.ItemList.SelectedItems.Count > 0 Then
            EnsureItemVisible(TreeSearchEngine.ItemList.SelectedItems.Item(0))
        Else
            If TreeSearchEngine.ItemList.FocusedItem IsNot Nothing Then
                EnsureItemVisible(TreeSearchEngine.ItemList.Items(TreeSearchEngine.ItemList.FocusedItem.Index))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Mode 0 hides the detail panel, 1 gives it half the usable width, and any other value gives
    ''' it the full tab page width less the side splitter.
    ''' </summary>
    Private Sub SetPaneWidth(ByVal mode As Integer)
        If mode = 0 Then
            TreeSearchEngine.ViewState.DetailPanel.Width = 0
        ElseIf mode = 1 Then
            SetPanePercent(50)
        Else
            TreeSearchEngine.ViewState.DetailPanel.Width = MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - TreeSearchEngine.ViewState.SideSplitter.Width
        End If
    End Sub
    ''' <summary>
    ''' Sets the detail panel to a percentage of the active tab page width less the side splitter: 0
    ''' gives 0, and 99 or more gives the full usable width. Example: a page 806 wide with a
    ''' splitter of 6 and percent 75 gives CInt(800 / 100 * 75) = 600.
    ''' </summary>
    Private Sub SetPanePercent(ByVal percent As Integer)
        If percent = 0 Then
            TreeSearchEngine.ViewState.DetailPanel.Width = 0
        ElseIf percent < 99 Then
            ' The / operator divides as Double, so the percentage is taken before CInt rounds;
            ' with 801 usable pixels, 75 percent is 600.75, stored as 601.
            TreeSearchEngine.ViewState.DetailPanel.Width = CInt((MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - TreeSearchEngine.ViewState.SideSplitter.Width) / 100 * percent)
        Else
            TreeSearchEngine.ViewState.DetailPanel.Width = MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - TreeSearchEngine.ViewState.SideSplitter.Width
        End If
    End Sub

    ''' <summary>
    ''' Same as OnNavigateForward, except that both scroll syncs get 0 instead of 1.
    ''' </summary>
    Private Sub OnNavigateBack(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstMenuItem.Click
        If TryCommitTab() = False Then
            Exit Sub
        End If

        If ViewMode = 1 Then
            TreeSearchEngine.FolderTree.Select()
        End If
        If ViewMode = 2 Then
            TreeSearchEngine.ItemList.Select()
        End If

        If TreeSearchEngine.ViewState.ActiveSide = 1 Then
            SwapPanes()
        End If

        SyncScrollLeft(0)
        SyncScrollRight(0)
        SetPaneWidth(1)
        RestoreTabCaret()
    End Sub

    ''' <summary>
    ''' Focuses the tree, swaps panes when side 0 is active, sets the scroll syncs to 0 and 1 at
    ''' half width, then makes the second pane as tall as the detail panel less the bottom splitter
    ''' before the view state recalculates its layout.
    ''' </summary>
    Private Sub OnCollapseToTree(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondMenuItem.Click
        If TryCommitTab() = False Then

            Exit Sub
        End If

        TreeSearchEngine.FolderTree.Select()
        If TreeSearchEngine.ViewState.ActiveSide = 0 Then SwapPanes()

        SyncScrollLeft(0)
        SyncScrollRight(1)
        SetPaneWidth(1)

        TreeSearchEngine.ViewState.SecondPaneHeight = TreeSearchEngine.ViewState.DetailPanel.Height - TreeSearchEngine.ViewState.BottomSplitter.Height
        TreeSearchEngine.ViewState.RecalculateLayout()
        RestoreTabCaret()
    End Sub

    ''' <summary>
    ''' List counterpart of OnCollapseToTree: the scroll syncs get 1 and 0, and the first pane takes
    ''' the detail panel height less the top splitter.
    ''' </summary>
    Private Sub OnCollapseToList(ByVal sender As Object, ByVal e As System.EventArgs) Handles FourthMenuItem.Click
        ' These two steps run before the commit check, so the panel is hidden and the view
        ' scrolled even on pages 3 and up, where the handler then stops.
        TreeSearchEngine.ViewState.DetailPanel.Width = 0
        ScrollSelectionsIntoView()

        If TryCommitTab() = False Then

            Exit Sub
        End If

        TreeSearchEngine.ItemList.Select()
        If TreeSearchEngine.ViewState.ActiveSide = 0 Then SwapPanes()

        SyncScrollLeft(1)
        SyncScrollRight(0)
        SetPaneWidth(1)

        TreeSearchEngine.ViewState.FirstPaneHeight = TreeSearchEngine.ViewState.DetailPanel.Height - TreeSearchEngine.ViewState.TopSplitter.Height
        TreeSearchEngine.ViewState.RecalculateLayout()
        RestoreTabCaret()
    End Sub

    ''' <summary>
    ''' Focuses the tree, swaps panes from side 1, sets the scroll syncs to 1 and 0, and
    ''' SetPaneWidth(2) gives the detail panel the full usable width.
    ''' </summary>
    Private Sub OnShowTextPane(ByVal sender As Object, ByVal e As System.EventArgs) Handles ThirdMenuItem.Click
        If TryCommitTab() = False Then
            Exit Sub
        End If

        TreeSearchEngine.FolderTree.Select()
        If TreeSearchEngine.ViewState.ActiveSide = 1 Then SwapPanes()

        SyncScrollLeft(1)
        SyncScrollRight(0)
        SetPaneWidth(2)
        RestoreTabCaret()

    End Sub

    ''' <summary>
    ''' Focuses the list, swaps panes from side 1, sets the scroll syncs to 0 and 1, and hides the
    ''' detail panel with width 0.
    ''' </summary>
    Private Sub OnShowListPane(ByVal sender As Object, ByVal e As System.EventArgs) Handles FifthMenuItem.Click
        If TryCommitTab() = False Then
            Exit Sub
        End If

        TreeSearchEngine.ItemList.Select()
        If TreeSearchEngine.ViewState.ActiveSide = 1 Then SwapPanes()

        SyncScrollLeft(0)
        SyncScrollRight(1)
        SetPaneWidth(0)
        RestoreTabCaret()

    End Sub

    Private Sub OnToggleTreeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem293.Click
        ToggleTopPane()
    End Sub

    Private Sub OnToggleListClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem303.Click
        ToggleBottomPane()
    End Sub
    ''' <summary>
    ''' Alternates between two layouts. If the detail panel fills at least 75 percent of the usable
    ''' width but not all of it, and the path box is nonzero but at most 25 percent of the usable
    ''' height, the result is full width with a path box of height 0. Every other case gives 75
    ''' percent width and 25 percent height.
    ''' </summary>
    Private Sub ToggleTopPane()
        If TreeSearchEngine.ActivePageIndex >= 3 Then
            Exit Sub
        End If
        TreeSearchEngine.FolderTree.Select()

        ' A hidden path box is shown at height 0 first, so the height test below reads 0 and picks
        ' the 75/25 layout.
        If TreeSearchEngine.ViewState.PathBox.Visible = False Then
            TreeSearchEngine.ViewState.PathBox.Height = 0
            TreeSearchEngine.ViewState.TopSplitter.Visible = True
            TreeSearchEngine.ViewState.PathBox.Visible = True
        End If

        Dim widthPercent As Integer
        widthPercent = 100

        Dim available As Integer
        available = MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - LeftSplitter.Width

        Dim current As Integer
        current = TreeSearchEngine.ViewState.DetailPanel.Width

        Dim widthFlag As Integer
        ' Example: 800 usable with a panel of 600 gives CInt(600) <= 600 and 600 <> 800, so the
        ' flag is 0 and the width stays at 100 percent; a panel of 800 or 500 sets the flag.
        If available <> current AndAlso CInt(available * 0.75) <= current Then
            widthFlag = 0
        Else
            widthFlag = 1
        End If
        If widthFlag <> 0 Then
            widthPercent = 75
        End If

        Dim heightPercent As Integer
        heightPercent = 0

        available = MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Height - TopSplitter.Height
        current = TreeSearchEngine.ViewState.PathBox.Height

        Dim heightFlag As Integer
        ' Example: 400 usable with a path box of 100 gives 100 <= CInt(100) and a nonzero height,
        ' so the height stays at 0 percent; a height of 0 or 101 asks for 25 percent.
        If current <> 0 AndAlso CInt(available * 0.25) >= current Then
            heightFlag = 0
        Else
            heightFlag = 1
        End If

        If heightFlag <> 0 Then
            heightPercent = 25
        End If

        ' If either test asks for the reduced layout, both values take it, so only the pairs 100/0
        ' and 75/25 reach the panes.
        If widthPercent = 75 OrElse heightPercent = 25 Then
            widthPercent = 75
            heightPercent = 25
        End If

        SetPanePercent(widthPercent)

        ' The percentage becomes pixels of the tab page height less the top splitter: 25 percent
        ' of 400 is 100, written to both the path box and FirstPaneHeight before the layout is
        ' recalculated.
        heightPercent = CInt(available / 100 * heightPercent)
        TreeSearchEngine.ViewState.PathBox.Height = heightPercent
        TreeSearchEngine.ViewState.FirstPaneHeight = heightPercent
        TreeSearchEngine.ViewState.RecalculateLayout()

        ScrollSelectionsIntoView()
    End Sub

    ''' <summary>
    ''' Bottom counterpart of ToggleTopPane for the list and name box. It toggles between detail
    ''' width 0 with name box height 0, and 25 percent for both. The first is chosen only when the
    ''' panel width and the name box height are each nonzero and at most 25 percent of what is
    ''' usable.
    ''' </summary>
    Private Sub ToggleBottomPane()
        If TreeSearchEngine.ActivePageIndex >= 3 Then
            Exit Sub
        End If

        TreeSearchEngine.ItemList.Select()

        ' A hidden name box is shown at height 0, so the height test asks for 25 percent.
        If TreeSearchEngine.ViewState.NameBox.Visible = False Then
            TreeSearchEngine.ViewState.NameBox.Height = 0
            TreeSearchEngine.ViewState.BottomSplitter.Visible = True
            TreeSearchEngine.ViewState.NameBox.Visible = True
        End If

        Dim widthPercent As Integer
        widthPercent = 0

        Dim available As Integer
        available = MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Width - LeftSplitter.Width

        Dim current As Integer
        current = TreeSearchEngine.ViewState.DetailPanel.Width

        Dim widthFlag As Integer
        ' Example: 800 usable with a panel of 200 gives 200 <= 200 and a nonzero width, so no
        ' width is requested; a panel of 0 or 201 requests 25 percent, which is 200 pixels.
        If current <> 0 AndAlso CInt(available * 0.25) >= current Then
            widthFlag = 0
        Else
            widthFlag = 1
        End If
        If widthFlag <> 0 Then
            widthPercent = 25
        End If

        Dim heightPercent As Integer
        heightPercent = 0
        ' The usable height here subtracts InnerSplitter, while ToggleTopPane subtracts
        ' TopSplitter.
        available = MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Height - InnerSplitter.Height
        current = TreeSearchEngine.ViewState.NameBox.Height

        Dim heightFlag As Integer
        If current <> 0 AndAlso CInt(available * 0.25) >= current Then
            heightFlag = 0
        Else
            heightFlag = 1
        End If
        If heightFlag <> 0 Then
            heightPercent = 25
        End If

        ' Either request makes both values 25, so the only outcomes are 0/0 and 25/25.
        If widthPercent = 25 OrElse heightPercent = 25 Then
            widthPercent = 25
            heightPercent = 25
        End If

        SetPanePercent(widthPercent)

        heightPercent = CInt(available / 100 * heightPercent)
        TreeSearchEngine.ViewState.NameBox.Height = heightPercent
        TreeSearchEngine.ViewState.SecondPaneHeight = heightPercent     '下枠の位置
        TreeSearchEngine.ViewState.RecalculateLayout()

        ScrollSelectionsIntoView()
    End Sub

    ''' <summary>
    ''' Switches the view-mode bits and the detail pane flag together. When both are 0, it sets view
    ''' mode 7 (the bits 1, 2 and 4 that the single toggles below flip) with the detail pane on;
    ''' otherwise it clears both.
    ''' </summary>
    Private Sub OnToolbarToggle(ByVal sender As Object, ByVal e As System.EventArgs) Handles WindowArrangeMenuItem.Click

        MainMenu.Visible = True

        Dim anyShown As Integer
        anyShown = 0

        If _viewMode = 0 AndAlso _detailPaneFlag = 0 Then
            anyShown = 0
        Else
            anyShown = 1
        End If

        If anyShown <> 0 Then
            SetViewMode(0)
            SetDetailPane(0)
        Else
            SetViewMode(7)
            SetDetailPane(1)
        End If


    End Sub

    Private Sub OnShowTopToolbar(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem243.Click
        MainMenu.Visible = True
        LayoutToolbars(0)
    End Sub

    Private Sub OnShowSideToolbar(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem253.Click
        MainMenu.Visible = True
        LayoutToolbars(1)
    End Sub

    ''' <summary>
    ''' Shows the top panel and all three strips, then joins the strips to the left panel before
    ''' rejoining them to the top. Mode 1 leaves all three strips on top. Mode 0 then sends
    ''' MainToolStrip2 back to the left panel and moves MainToolStrip into row 2 of the top panel.
    ''' </summary>
    Private Sub LayoutToolbars(ByVal mode As Integer)
        Dim topPanel As ToolStripPanel

        topPanel = ToolStripContainer.TopToolStripPanel
        topPanel.Visible = True

        ' All three mode bits count as set after this, which is the state OnToolbarToggle tests.
        _viewMode = 7
        SecondToolStrip.Visible = True
        MainToolStrip.Visible = True
        MainToolStrip2.Visible = True

        ToolStripContainer.LeftToolStripPanel.Join(SecondToolStrip)
        ToolStripContainer.LeftToolStripPanel.Join(MainToolStrip)
        ToolStripContainer.LeftToolStripPanel.Join(MainToolStrip2)
        ' Standing upright, a strip is one button wide. Mono keeps the upright height of a strip
        ' rejoined to the top, so each one gets that width back as its height.
        Dim rowHeight As Integer = MainToolStrip.Width

        topPanel.Join(MainToolStrip2)
        ' The location set right after each Join fixes the strip's place in its row:
        ' MainToolStrip2 at x 200, MainToolStrip at x 0 of row 1, and SecondToolStrip at x 0.
        MainToolStrip2.Location = New Point(200, 0)

        topPanel.Join(MainToolStrip, 1)
        MainToolStrip.Location = New Point(0, 0)

        topPanel.Join(SecondToolStrip)
        SecondToolStrip.Location = New Point(0, 0)
        ' Mono hands the strips the sizes of these moves later, from the message queue; they are
        ' taken first, so that the heights set here are the last.
        Application.DoEvents()
        ' Each height lays the row out again, and a strip resized away from its place in the row is
        ' left where it was; so the heights go from the row's first strip on, each strip moved to its
        ' place by the one before.
        MainToolStrip2.Height = rowHeight
        MainToolStrip.Height = rowHeight
        SecondToolStrip.Height = rowHeight
        SecondToolStrip.Visible = True
        MainToolStrip.Visible = True
        MainToolStrip2.Visible = True

        If mode = 0 Then
            ToolStripContainer.LeftToolStripPanel.Join(MainToolStrip2)
            topPanel.Join(MainToolStrip, 2)
            topPanel = Nothing
        End If

    End Sub

    ''' <summary>
    ''' A click on the container flips the layout: a top panel taller than 25 pixels gets mode 1,
    ''' otherwise mode 0.
    ''' </summary>
    Private Sub OnToggleToolbar(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripContainer.Click
        If ToolStripContainer.TopToolStripPanel.Height > 25 Then
            LayoutToolbars(1)
        Else
            LayoutToolbars(0)
        End If
    End Sub

    ''' <summary>
    ''' Each of these three handlers flips one bit of _viewMode (1, 2 or 4) and passes the result to
    ''' SetViewMode, so repeated clicks alternate that bit alone.
    ''' </summary>
    Public Sub OnToggleModeOne(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecentFilesMenuItem.Click
        SetViewMode(_viewMode Xor 1)
    End Sub

    Public Sub OnToggleModeTwo(ByVal sender As Object, ByVal e As System.EventArgs) Handles WindowCascadeMenuItem.Click
        SetViewMode(_viewMode Xor 2)
    End Sub

    Public Sub OnToggleModeFour(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem133.Click
        SetViewMode(_viewMode Xor 4)
    End Sub

    ''' <summary>
    ''' Flips bit 1 of the detail pane flag in the same way.
    ''' </summary>
    Private Sub OnToggleLeftMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles WindowTileMenuItem.Click
        SetDetailPane(_detailPaneFlag Xor 1)
    End Sub

    'ランチャー
    Private Sub OnOpenArranger(ByVal sender As Object, ByVal e As System.EventArgs) Handles SixthMenuItem.Click
        ' Collects windows for the string WinSelectArranger through WindowApi. If at least three
        ' entries come back, entry 1 is used as the window handle and a nonzero entry 2 asks for a
        ' restore before the message is sent. A nonzero reply ends the handler. Otherwise, or with
        ' fewer entries, the form's own ArrangerWindow is created and attached on first use and
        ' restored on later ones.
        Dim windows As New ArrayList()
        WindowApi.CollectWindowsByTitleStrict(windows, "WinSelectArranger")

        Dim hWnd As Integer
        If windows.Count >= 3 Then
            hWnd = CInt(windows(1))
            WindowApi.BringToFront(hWnd)
            If CInt(windows(2)) <> 0 Then
                WindowApi.RestoreWindow(hWnd)
            End If
            ' hWnd is reused to hold the SendMessage reply.
            hWnd = WindowApi.SendMessage(hWnd, 36864, 1122, 0)
            If hWnd <> 0 Then
                Exit Sub
            End If
        End If

        If ArrangerWindow Is Nothing Then
            ArrangerWindow = New WindowManagerForm
            ArrangerWindow.AttachArranger(Me)
        Else
            ArrangerWindow.RestoreWindow()
        End If
    End Sub

    ''' <summary>
    ''' Runs on Shown. While _dropTargetIndex is 0, it sets it to 1 and renames the window title, so
    ''' later Shown events leave the title alone.
    ''' </summary>
    Private Sub OnLoadTrees(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If _dropTargetIndex = 0 Then
            _dropTargetIndex = 1
            RenameWindowTitle()
        End If

    End Sub

    ''' <summary>
    ''' With OpenedAsHtml = 1, the activation request is dropped. Otherwise a nonzero
    ''' PendingActivation triggers one attempt right away, and if the value is still nonzero
    ''' afterwards, RefreshTimer is started so OnPollTick retries.
    ''' </summary>
    Public Sub StartPolling()
        If WindowApi.OpenedAsHtml = 1 Then
            TreeSearchEngine.PendingActivation = 0
        Else
            If TreeSearchEngine.PendingActivation <> 0 Then

                TreeSearchEngine.ActivateTargetWindow()

                If TreeSearchEngine.PendingActivation = 0 Then
                    '終了
                    Exit Sub
                End If
                'タイマーON
                RefreshTimer.Enabled = True

            End If
        End If
    End Sub
    ''' <summary>
    ''' The timer is stopped first, so each tick makes one attempt. It is restarted only while
    ''' PendingActivation stays nonzero and at most 20 after ActivateTargetWindow; above 20 the
    ''' request is set to 0, which ends the retries.
    ''' </summary>
    Private Sub OnPollTick(ByVal sender As Object, ByVal e As System.EventArgs)
        RefreshTimer.Enabled = False
        If TreeSearchEngine.PendingActivation >= 1 Then
            TreeSearchEngine.ActivateTargetWindow()
            If TreeSearchEngine.PendingActivation = 0 Then
                '終了
                Exit Sub
            End If

            If TreeSearchEngine.PendingActivation <= 20 Then
                'タイマーON
                RefreshTimer.Enabled = True
            Else
                TreeSearchEngine.PendingActivation = 0
            End If
        End If

    End Sub

    Private Sub OnLocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        ' Only a position taken in the normal window state is stored, so the saved location is
        ' unaffected by maximising or minimising.
        If WindowState = FormWindowState.Normal Then
            Utilities.WindowLocation = Location
        End If
    End Sub


    ''' <summary>
    ''' サイズ変更処理
    ''' </summary>
    Public Sub OnWindowStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Utilities.ClosingStage works as a gate. At 1 the call returns at once. At 0 the call
        ' sets it to 1, suspends layout and returns. Only another value lets the size be saved,
        ' layout resumed and the stage reset to 0.
        If Utilities.ClosingStage = 1 Then
            'resize中
            Exit Sub
        End If
        If Utilities.ClosingStage = 0 Then
            Utilities.ClosingStage = 1
            '描画停止
            SuspendLayout()
            Exit Sub
        End If

        ' In the normal state the size is saved and DirtyCount set to 0, maximised sets DirtyCount
        ' to 1, and minimised changes neither.
        If WindowState = FormWindowState.Normal Then
            Utilities.WindowSize = Size
            Utilities.DirtyCount = 0
        ElseIf WindowState = FormWindowState.Maximized Then
            Utilities.DirtyCount = 1
        End If
        Utilities.ClosingStage = 0
        '描画再開
        ResumeLayout()

        If WindowState <> FormWindowState.Minimized Then
            ' LastSize keeps the previous client size and ClientSize takes the active tab page's
            ' size, so both are set when the three layouts are recalculated below.
            PaneLayout.LastSize = PaneLayout.ClientSize
            PaneLayout.ClientSize = MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Size
            ' The first pass only records the size and returns with DefaultOffset set to 1, so no
            ' split layout is recalculated until a later pass.
            If PaneLayout.DefaultOffset = 0 Then
                PaneLayout.DefaultOffset = 1
                PaneLayout.LastSize = PaneLayout.ClientSize
                Exit Sub
            End If

            Me.SuspendLayout()
            FirstPaneSettings.RecalculateLayout()
            TextSplit.RecalculateLayout()
            ListSplit.RecalculateLayout()
            PaneLayout.LastSize = PaneLayout.ClientSize
            Me.ResumeLayout()
        End If

        ' Pages below 3 bring the tree, list and text carets back into view; other pages only
        ' scroll the command box.
        If TreeSearchEngine.FolderTree IsNot Nothing Then
            If TreeSearchEngine.ActivePageIndex < 3 Then
                ScrollSelectionsIntoView()
            Else
                TreeSearchEngine.CommandBox.ScrollToCaret()
            End If
        End If
    End Sub

    Private Sub ShowEditDialog()
        ' Pending changes are offered for saving first, and a 0 from PromptToSaveChanges cancels.
        ' RootOpenForm then opens modally in mode 4 with the form's TopMost setting, and the
        ' integer in its Tag goes to ApplyDialogResult.
        RefreshSelection()

        Dim dialog As RootOpenForm
        Dim result As Integer

        If PromptToSaveChanges(1) = 0 Then
            Exit Sub
        End If

        dialog = New RootOpenForm
        With dialog
            .TopMost = TopMost
            .Mode = 4

            ' The fixed-path button stays enabled only with a nonzero LoadState and non-empty data
            ' text.
            If Utilities.LoadState = 0 OrElse NorveRaFormat.DataText.Length = 0 Then
                .FixedPathButton.Enabled = False
            End If

            .ShowDialog()
            ' Tag is read before Dispose; an unset Tag converts to 0, which ApplyDialogResult
            ' ignores.
            result = CInt(.Tag)
            .Dispose()
        End With

        ApplyDialogResult(result)

    End Sub

    ''' <summary>
    ''' A result of 0 does nothing. Results 1 and 2 rebuild from empty data and lay out all three
    ''' pages again before ResetDocument(result). Any other value resets the title, note, pending
    ''' index and dirty flag without rebuilding.
    ''' </summary>
    Private Sub ApplyDialogResult(ByVal result As Integer)
        If result = 0 Then
            Exit Sub
        End If

        Dim valid As Integer
        Select Case result
            Case 1, 2
                valid = 1
            Case Else
                valid = 0
        End Select

        If valid <> 0 Then
            Dim pageIndex As Integer

            NorveRaFormat.DataText = ""
            ResetView()
            RebuildTrees()
            InitializeLayout()

            FolderTree2.SuspendLayout()
            ' Each tab is selected before OnNavigateForward, so the pages are laid out one by one;
            ' counting down from 2 leaves the first page selected. FolderTree2's layout stays
            ' suspended for the whole loop.
            For pageIndex = 2 To 0 Step -1
                MainTabs.SelectedIndex = pageIndex
                OnNavigateForward(Nothing, Nothing)
            Next
            FolderTree2.ResumeLayout()

            ResetDocument(result)
        Else
            Utilities.UntitledFileName = "NorveRa(無題)"
            TreeExporter.NoteText = ""
            Utilities.PendingIndex = 1
            SetDirtyState(False)
        End If
    End Sub


    ''' <summary>
    ''' 新規
    ''' </summary>
    Private Sub NewDocument()
        ' RebuildTrees clears TreeExporter.NoteText when the data is empty, so the note is saved
        ' before the rebuild and put back after it.
        CaptureSnapshot()

        Dim savedNote As String
        savedNote = TreeExporter.NoteText
        NorveRaFormat.DataText = ""
        RebuildTrees()

        MainTabs.SelectedIndex = 0

        TreeExporter.NoteText = savedNote
        Utilities.PendingIndex = -1
        SetDirtyState(False)
    End Sub

    ''' <summary>
    ''' ファイルOPEN
    ''' </summary>
    Private Sub ReloadDocument()
        ' Selection labels are captured before the rebuild and restored after it, because
        ' RebuildTrees clears every tree and list.
        CaptureSelectionLabels()
        RebuildTrees()  'ツリーの作成
        RestoreSelection()
    End Sub

    'ツリーの作成
    Private Sub RebuildTrees()
        ' Resets all three pages, then parses NorveRaFormat.DataText into a new root of
        ' FolderTree2. Empty data returns early after clearing the note and root path. A parse
        ' that stops early either truncates the data (status 0) or reports the failing spot and
        ' sets status 1, and a nonzero status empties the data and the tree.
        Cursor = Cursors.WaitCursor
        EditState = -1

        TreeSearchEngine.FolderTree.Select()

        ResetPaneFlags()
        SearchTextBox.Clear()
        NameTextBox.Clear()
        SizeTextBox.Clear()
        PathTextBox.Clear()
        DateTextBox.Clear()
        CommentTextBox.Clear()

        FirstTabPage.Text = "1:ページ"
        SecondTabPage.Text = "2:ページ"
        ThirdTabPage.Text = "3:ページ"

        FolderTree2.Tag = -1
        FolderTree.Tag = -1  '視野差を越えたノードの移動が行われた時の対応
        ItemTree.Tag = -1  '視野差を越えたノードの移動が行われた時の対応

        FileListView.Items.Clear()
        DetailListView.Items.Clear()
        ItemsList.Items.Clear()

        With FolderTree2
            Utilities.ClearTree(FolderTree)
            Utilities.ClearTree(ItemTree)

            NorveRaFormat.CursorPos = 0
            ' DataLength is the index of the last character, so empty data gives -1, and CursorPos
            ' <= DataLength below means the parse stopped before the end.
            NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
            NorveRaFormat.StatusCode = 0
            NorveRaFormat.SpareFlagA = 0
            Utilities.ChangeCounter = 0
            Utilities.CurrentFilePath = ""
            ' Extended ranges are on only when the range characters are @ and `; any other pair
            ' turns them off.
            NorveRaFormat.UseExtendedRanges = (NorveRaFormat.RangeStartChar = "@"c AndAlso NorveRaFormat.RangeEndChar = "`"c)

            ' This early return comes before BeginUpdate, so no EndUpdate is needed on this path.
            If NorveRaFormat.DataText.Length = 0 Then
                TreeExporter.NoteText = ""
                Utilities.ClearTree(FolderTree2)
                GC.Collect()
                RootPath = ""
                Cursor = Cursors.Default
                Utilities.SelectedIndex = -1     'ファイルを読み込まずリターン

                Exit Sub
            End If

            .BeginUpdate()
            Utilities.ClearTree(FolderTree2)
            GC.Collect()

            Dim rootNode As TreeNode

            ' The root starts with the text ?. CreateDirectoryNode fills it and its children from
            ' the data, and its final text becomes the first tab's title.
            rootNode = .Nodes.Add("?")
            NorveRaFormat.CreateDirectoryNode(rootNode)

            ' A positive ChangeCounter left by the parse replaces CursorPos as the stop position.
            If Utilities.ChangeCounter > 0 Then
                NorveRaFormat.CursorPos = Utilities.ChangeCounter
            End If

            If NorveRaFormat.CursorPos <= NorveRaFormat.DataLength Then
                If NorveRaFormat.StatusCode = 0 Then
                    ' With status 0, the data is cut at the stop position and the user is told it
                    ' could not be read to the end; the tree built so far is kept.
                    NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, NorveRaFormat.CursorPos)
                    NorveRaFormat.DataLength = NorveRaFormat.DataText.Length
                    MsgBox("データを最後まで読み込めませんでした。", MsgBoxStyle.Critical, "ツリーの作成")
                Else
                    If Utilities.ViewMode <> 0 Then
                        Dim afterLength As Integer
                        Dim startPos As Integer
                        Dim beforeLength As Integer

                        ' Up to 1000 characters on each side of CursorPos go into the report.
                        ' Example: with 5000 characters (DataLength 4999) and CursorPos 300, the
                        ' after length is min(1000, 4700) = 1000, and the start of -700 becomes 0
                        ' with 300 characters before.
                        afterLength = 1000
                        If afterLength > NorveRaFormat.DataLength - NorveRaFormat.CursorPos + 1 Then
                            afterLength = NorveRaFormat.DataLength - NorveRaFormat.CursorPos + 1
                        End If

                        startPos = NorveRaFormat.CursorPos - 1000
                        beforeLength = 1000
                        If startPos < 0 Then
                            startPos = 0
                            beforeLength = NorveRaFormat.CursorPos
                        End If

                        Dim parts() As String
                        ' Fields are joined with ChrW(&HFFF0) between labels and values, and a
                        ' line of asterisks marks the stop position between the two excerpts.
                        parts = New String() {"エラー値:", NorveRaFormat.StatusCode.ToString(), ChrW(&HFFF0) & "エラーの説明:", Utilities.CurrentFilePath, ChrW(&HFFF0) & "第1区切り:", CStr(NorveRaFormat.SeparatorChar), ChrW(&HFFF0) & "第2区切り:", CStr(NorveRaFormat.TerminatorChar), CStr(ChrW(&HFFF0)), NorveRaFormat.DataText.Substring(startPos, beforeLength), ChrW(&HFFF0) & "**************************" & ChrW(&HFFF0), NorveRaFormat.DataText.Substring(NorveRaFormat.CursorPos, afterLength)}
                        Utilities.ShowPlainMessage(String.Concat(parts))
                    End If
                    ' Any nonzero status becomes 1 here, so the failure branch below runs.
                    NorveRaFormat.StatusCode = 1
                End If
            End If

            ' SpareFlagA keeps the final status: 0 shows the tree, and any other value clears it
            ' below.
            NorveRaFormat.SpareFlagA = NorveRaFormat.StatusCode

            If NorveRaFormat.SpareFlagA = 0 Then
                ' Titles over 16 characters are cut to 15 plus ..., so a 20-character root text
                ' gives 18 characters after 1:.
                If rootNode.Text.Length > 16 Then
                    FirstTabPage.Text = "1:" & rootNode.Text.Substring(0, 15) & "..."
                Else
                    FirstTabPage.Text = "1:" & rootNode.Text
                End If

                If IsBuildingNode = 0 Then
                    .Nodes(0).Expand()
                End If

                .SelectedNode = .Nodes(0)

                .EndUpdate()

                MainTabs.SelectedTab = FirstTabPage
                EditState = 0
                ViewMode = 0

                TreeSearchEngine.FolderTree.Select()

                If TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing Then
                    TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()
                End If

                RefreshWindowTitle(-1)
                ExpandSelectedNode(RootPath)
            End If

            Cursor = Cursors.Default
            ' This EndUpdate closes the BeginUpdate on the failure path, where the call inside the
            ' success branch is skipped.
            .EndUpdate()

            If NorveRaFormat.SpareFlagA <> 0 Then
                If Utilities.ViewMode = Utilities.ViewMode Then
                    Utilities.ShowErrorTitled("データが不正です", "ツリーの作成")
                End If
                ' On failure, the tree, the data text, the list and both text boxes are cleared,
                ' and the boxes are disabled.
                .Nodes.Clear()
                NorveRaFormat.DataText = ""
                TreeSearchEngine.ItemList.Items.Clear()
                TreeSearchEngine.ContentBox.Clear()
                TreeSearchEngine.ContentBox.Enabled = False
                TreeSearchEngine.DetailBox.Clear()
                TreeSearchEngine.DetailBox.Enabled = False
            End If

        End With

    End Sub
    'ページー>ツリー選択ノードの設定
    Private Sub OnTreeAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree2.AfterSelect
        ' Bit 1 of _expandFlags makes each selection in this tree copy its node into the second
        ' page; ClearTabs drops the bit when that page is emptied.
        If (_expandFlags And 1) = 1 Then
            'JOIN中
            ShowNodeInTab2(FolderTree2.SelectedNode, 1)
        End If

        ApplyPendingSelection(0)

    End Sub
    'ページー>ツリー選択ノードの設定
    Private Sub OnListTreeAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterSelect
        ' Bit 2 makes selections in the second page's tree feed the third page in the same way.
        If (_expandFlags And 2) = 2 Then
            ShowNodeInTab3(FolderTree.SelectedNode, 1)
        End If
        ApplyPendingSelection(1)
    End Sub
    'ページー>ツリー選択ノードの設定
    Private Sub OnThirdTreeAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ItemTree.AfterSelect
        ' The third page feeds no other page, so only the shared selection work runs.
        ApplyPendingSelection(2)
    End Sub

    '選択ツリー変更時の処理
    Private Sub ApplyPendingSelection(ByVal pageIndex As Integer)
        ' RefreshEditorState runs only for the tree of the active page, with _internalUpdate held
        ' at 1 for its duration.
        If TreeSearchEngine.ActivePageIndex = pageIndex Then
            _internalUpdate = 1
            RefreshEditorState()
            _internalUpdate = 0
        End If

        ' A jump that OnTreeMouseUp deferred is carried out here, after the selection has changed:
        ' 1 passes 0 and 2 passes -1 as JumpToPath's second argument, and the request is then
        ' cleared.
        If _busyLimit <> 0 Then
            If _busyLimit = 1 Then
                JumpToPath(-1, 0, "")
            Else
                JumpToPath(-1, -1, "")
            End If
            _busyLimit = 0
        End If
    End Sub

    Private Sub OnTreeMouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles FolderTree.Click, ItemTree.Click, FolderTree2.Click
        ' Shared Click handler of the three trees. A _clickState of 0 restarts the click timer and
        ' becomes 1, and -2 is reset to 0. previousState keeps the value from before these changes
        ' for the test further down.
        Dim previousState As Integer
        previousState = _clickState

        If _clickState = 0 Then
            _clickState = 1
            _clickTimer.Reset()
            _clickTimer.Start()
        End If

        If _clickState = -2 Then
            _clickState = 0
        End If

        ' A _focusRequest of -1 is consumed here, and the click does nothing more.
        If _focusRequest = -1 Then
            _focusRequest = 0
        Else
            If (_tabFlags(TreeSearchEngine.ActivePageIndex) And 1) = 1 Then
                _focusRequest = 1
            End If

            ' A set &H8000 bit for key code 16 or 17 ends the handler before the jump logic.
            If (WindowApi.GetKeyStateValue(16) And &H8000) <> 0 OrElse (WindowApi.GetKeyStateValue(17) And &H8000) <> 0 Then
                Exit Sub
            End If

            ' With key code 18 set and a click not following state -2, clicking the node already
            ' selected at the mouse-down point jumps now. Clicking another node only records the
            ' jump in _busyLimit, for ApplyPendingSelection to perform once the selection changes.
            ' _dragMode picks 0 or -1 as the jump's second argument.
            If (WindowApi.GetKeyStateValue(18) And &H8000) <> 0 AndAlso previousState <> -2 Then

                If TreeSearchEngine.FolderTree.SelectedNode Is TreeSearchEngine.FolderTree.GetNodeAt(_mouseDownLocation.X, _mouseDownLocation.Y) Then
                    If _dragMode = 0 Then
                        JumpToPath(-1, 0, "")
                    Else
                        JumpToPath(-1, -1, "")
                    End If
                Else
                    If _dragMode = 0 Then
                        _busyLimit = 1
                    Else
                        _busyLimit = 2
                    End If
                End If
                _pendingDropAction = -1

            End If
        End If

    End Sub

    Private Sub OnDeferredTabChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainTabs.Click

        ' Completes a tab change marked by _confirmState = 1. When _deferredTab is one of the
        ' first three, its mode code is stored from _pathName. The focus request is then 2, with
        ' the active page's mode as offset, or 3 on later pages.
        If _confirmState = 1 Then
            _confirmState = 0

            If _deferredTab <= 2 Then
                ApplyModeCode(_deferredTab, _pathName)
            End If
            If TreeSearchEngine.ActivePageIndex < 3 Then
                _focusRequest = 2
                _currentOffset = _itemCounts(TreeSearchEngine.ActivePageIndex)
            Else
                _focusRequest = 3
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns a code string into a mode from 0 to 4 for a page and stores it in _itemCounts, which
    ''' RestoreTabCaret, ClearTabs and OnDeferredTabChange copy into _currentOffset.
    ''' </summary>
    Private Sub ApplyModeCode(ByVal pageIndex As Integer, ByVal code As String)
        Dim mode As Integer
        Dim side As Integer

        mode = 4

        ' Page 0 reads FirstPaneSettings, page 1 ListSplit and any other page TextSplit; the
        ' ActiveSide found there decides how an o code is read.
        If pageIndex = 0 Then
            side = FirstPaneSettings.ActiveSide
        ElseIf pageIndex = 1 Then
            side = ListSplit.ActiveSide
        Else
            side = TextSplit.ActiveSide
        End If

        ' The third character picks the mode: o gives 1 or 2, s gives 4, e gives 3, b gives 0, and
        ' anything else keeps 4. For o, an eighth character of 1 means mode 1 on side 0 and 2 on
        ' side 1, and the reverse applies otherwise. The code needs at least 3 characters, and 8
        ' when the third is o, or Chars throws.
        If code.Chars(2) = "o"c Then
            If side = 0 Then
                If code.Chars(7) = "1"c Then
                    mode = 1
                Else
                    mode = 2
                End If
            Else
                If code.Chars(7) = "1"c Then
                    mode = 2
                Else
                    mode = 1
                End If
            End If

        ElseIf code.Chars(2) = "s"c Then
            mode = 4
        ElseIf code.Chars(2) = "e"c Then
            mode = 3
        ElseIf code.Chars(2) = "b"c Then
            mode = 0
        End If

        _itemCounts(pageIndex) = mode

    End Sub

    ''' <summary>
    ''' Shared by the three lists; it opens the record at the selected item's Tag offset when the
    ''' detail pane is showing, or turns the pane on and runs again.
    ''' </summary>
    Public Sub OnListSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListView.SelectedIndexChanged, DetailListView.SelectedIndexChanged, ItemsList.SelectedIndexChanged
        Dim showing As Boolean
        Dim previousFocus As Integer
        Dim selectedTag As Integer
        Dim storedTag As Integer

        ' Unless _hoverLevel is -1, an event with nothing selected only sets _hoverLevel to 1 and
        ' is otherwise ignored; any other event resets it to 0.
        If _hoverLevel <> -1 AndAlso TreeSearchEngine.ItemList.SelectedItems.Count = 0 Then
            _hoverLevel = 1
            Exit Sub
        End If

        _hoverLevel = 0

        ' previousFocus keeps the request from before -1 is consumed: -1 gives focus back to the
        ' tree at the end, and 0 lets an opened record set _changedFlag.
        previousFocus = _focusRequest
        If _focusRequest = -1 Then
            _focusRequest = 0
        End If

        _changedFlag = 0

        If TreeSearchEngine.ActivePageIndex >= 3 Then
            Exit Sub
        End If

        If ViewMode <= -8 Then
            '一覧表示中
            Exit Sub
        End If

        '選択項目の保存
        If TreeSearchEngine.ItemList.SelectedItems.Count = 1 Then
            ' Only a single selection is remembered as the page's current index.
            _currentIndexes(TreeSearchEngine.ActivePageIndex) = TreeSearchEngine.ItemList.SelectedIndices.Item(0)
        End If

        ' Side 0 reads SecondPaneState and side 1 reads FirstPaneState to decide whether the pane
        ' counts as showing.
        If TreeSearchEngine.ViewState.ActiveSide = 0 Then
            showing = (TreeSearchEngine.ViewState.SecondPaneState = 1)
        Else
            showing = (TreeSearchEngine.ViewState.FirstPaneState = 1)
        End If

        If showing Then
            If TreeSearchEngine.ItemList.SelectedItems.Count = 1 Then
                selectedTag = CInt(TreeSearchEngine.ItemList.SelectedItems.Item(0).Tag)
                storedTag = _dirMapIndices(TreeSearchEngine.ActivePageIndex)
                ' Selecting the item whose offset is already open only re-enables the detail box,
                ' so the record is not reopened.
                If storedTag = selectedTag Then
                    TreeSearchEngine.DetailBox.Enabled = True
                    Exit Sub
                End If

                _dirMapIndices(TreeSearchEngine.ActivePageIndex) = selectedTag

                If Utilities.ViewMode = 3 Then
                    MsgBox("<1>SelectedIndexChanged  " & TreeSearchEngine.ItemList.SelectedItems.Count)
                End If

                OpenEntryAtOffset(selectedTag)

                If previousFocus = 0 Then
                    _changedFlag = 1
                End If
            Else
                ' With nothing selected and the box enabled, the box is just disabled. A multiple
                ' selection, or no selection with the box already disabled, also resets the page's
                ' stored tag and offset to 0.
                If TreeSearchEngine.ItemList.SelectedItems.Count = 0 AndAlso TreeSearchEngine.DetailBox.Enabled Then
                    TreeSearchEngine.DetailBox.Enabled = False
                    Exit Sub
                Else
                    _dirMapIndices(TreeSearchEngine.ActivePageIndex) = 0
                    TreeSearchEngine.DetailBox.Enabled = False

                    _currentOffsets(TreeSearchEngine.ActivePageIndex) = 0

                    If Utilities.ViewMode = 3 Then
                        MsgBox("<2>SelectedIndexChanged  " & TreeSearchEngine.ItemList.SelectedItems.Count)
                    End If
                End If
            End If
        Else
            ' When the pane is not showing and one item is selected with the box visible, the pane
            ' state is set to 1 and the stored tag and offset reset, then the handler runs again.
            ' The second run finds the pane showing, so the recursion goes one level deep, and it
            ' opens the item unless its Tag is 0.
            TreeSearchEngine.DetailBox.Enabled = False
            If TreeSearchEngine.ItemList.SelectedItems.Count = 1 AndAlso TreeSearchEngine.DetailBox.Visible Then
                If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                    TreeSearchEngine.ViewState.SecondPaneState = 1
                Else
                    TreeSearchEngine.ViewState.FirstPaneState = 1
                End If

                _dirMapIndices(TreeSearchEngine.ActivePageIndex) = 0
                _currentOffsets(TreeSearchEngine.ActivePageIndex) = 0
                OnListSelectionChanged(Nothing, Nothing)
            End If
        End If

        If previousFocus = -1 Then
            TreeSearchEngine.FolderTree.Select()
        End If

    End Sub

    'ページー>ツリー選択ノードを、内容ビューで選択した時の処理
    Private Sub ShowNodeInTab2(ByVal node As TreeNode, ByVal selectMode As Integer)
        ShowNodeInTab(node, selectMode, 2)
    End Sub
    Private Sub ShowNodeInTab3(ByVal node As TreeNode, ByVal selectMode As Integer)
        ShowNodeInTab(node, selectMode, 3)
    End Sub
    ''' <summary>
    ''' Copies a node into the second or third page. A clone, passed with the original to
    ''' Utilities.MoveNode, becomes the only root of FolderTree for tabNumber 2, or of ItemTree for
    ''' any other value, and is expanded and selected.
    ''' </summary>
    Private Sub ShowNodeInTab(ByVal node As TreeNode, ByVal selectMode As Integer, ByVal tabNumber As Integer)
        Dim separatorIndex As Integer
        Dim title As String
        Dim page As TabPage
        Dim tree As TreeView
        Dim copy As TreeNode

        copy = CType(node.Clone(), TreeNode)  'ノードの複製

        If tabNumber = 2 Then
            tree = FolderTree
            page = SecondTabPage
        Else
            tree = ItemTree
            page = ThirdTabPage
        End If

        Utilities.MoveNode(node, copy)

        With tree
            .BeginUpdate()
            .Nodes.Clear()

            .Nodes.Add(copy)

            title = .Nodes.Item(0).Text
            ' A separator strictly inside the root text shortens the title to 連結 followed by the
            ' last separator and the text after it. Titles over 16 characters are then cut to 15
            ' plus ..., before the tab number and colon are added.
            separatorIndex = title.LastIndexOf(NorveRaFormat.DirectorySeparator)

            If separatorIndex > 0 AndAlso separatorIndex < title.Length - 1 Then
                title = "連結" & title.Substring(separatorIndex)
            End If
            If title.Length > 16 Then
                title = title.Substring(0, 15) & "..."
            End If
            page.Text = tabNumber.ToString() & ":" & title

            .Nodes.Item(0).Expand()
            .Tag = -1

            selectMode = 0
            If selectMode = 1 AndAlso .Nodes(0).GetNodeCount(False) > 0 Then
                .SelectedNode = .Nodes(0).Nodes(0)
            Else
                .SelectedNode = .Nodes.Item(0)
            End If

            .Nodes(0).EnsureVisible()

            .EndUpdate()
        End With
    End Sub

    '一覧>項目の選択。
    Public Sub ShowRecordDetails(ByVal tag As NodeTag)

        Dim showing As Boolean
        Dim startPos As Integer
        Dim record As String
        Dim endPos As Integer

        ' Pages 3 and up show the page index in a message box and stop.
        If TreeSearchEngine.ActivePageIndex >= 3 Then
            MsgBox("m_K=" & TreeSearchEngine.ActivePageIndex)
            Exit Sub
        End If

        ' A LayoutMode of 1 skips the offset reset once and is set back to 0; otherwise the page's
        ' current offset starts at 0.
        If LayoutMode = 1 Then
            LayoutMode = 0
        Else
            _currentOffsets(TreeSearchEngine.ActivePageIndex) = 0
        End If

        If tag Is Nothing Then
            If Utilities.ViewMode = 3 Then
                MsgBox("(d)")
            End If
            TreeSearchEngine.ContentBox.Enabled = False
            TreeSearchEngine.DetailBox.Enabled = False
            _currentOffsets(TreeSearchEngine.ActivePageIndex) = 0
            Exit Sub
        End If

        ' Here side 0 reads FirstPaneState and side 1 reads SecondPaneState, the opposite of
        ' OnListSelectionChanged.
        If TreeSearchEngine.ViewState.ActiveSide = 0 Then
            showing = TreeSearchEngine.ViewState.FirstPaneState = 1
        Else
            showing = TreeSearchEngine.ViewState.SecondPaneState = 1
        End If

        startPos = tag.Index
        ' The record runs from tag.Index to the next SeparatorChar. Example: index 100 with the
        ' separator at 110 gives the 10 characters from 100 to 109. A separator at 102 or less, or
        ' none (-1), ends the method without touching the boxes.
        endPos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, startPos)

        If endPos <= startPos + 2 Then
            Exit Sub
        End If

        record = NorveRaFormat.DataText.Substring(startPos, endPos - startPos)
        ' Inside the record, the text after the first TerminatorChar is the body that goes into
        ' ContentBox.
        endPos = record.IndexOf(NorveRaFormat.TerminatorChar)

        If showing = False Then
            If endPos = -1 Then
                RefreshCount = 0
            Else
                ' For a hidden pane, RefreshCount takes the body length and the box is cleared.
                ' Example: a record of length 10 with the terminator at 3 gives 6; with no
                ' terminator it gives 0.
                RefreshCount = record.Length - endPos - 1
            End If
            TreeSearchEngine.ContentBox.Clear()
            If Utilities.ViewMode = 3 Then
                MsgBox("D0")
            End If
        Else
            TreeSearchEngine.ContentBox.Enabled = True

            If endPos = -1 Then
                TreeSearchEngine.ContentBox.Clear()
            ElseIf TreeSearchEngine.LastMatchIndex = 0 AndAlso TreeSearchEngine.ContentBox.Text = record.Substring(endPos + 1) Then
                If Utilities.ViewMode = 3 Then
                    MsgBox("D")
                End If
                Exit Sub
            Else
                ' A new body is loaded and SelectCurrentEntry is called on the box with 0.
                TreeSearchEngine.ContentBox.Text = record.Substring(endPos + 1)
                SelectCurrentEntry(TreeSearchEngine.ContentBox, 0)
            End If
            If Utilities.ViewMode = 3 Then
                MsgBox("d")
            End If
        End If

    End Sub

End Class
