' Handles dragging paths out of the form's tree and list views, accepting drops of those paths or
' of Explorer file lists onto the form, and showing the right-click menus for the trees, lists and
' tab strip. Outgoing drags encode paths as a pipe-delimited string under the custom format
' "clipDgDp001", also place it on the clipboard, and run DoDragDrop with _dragActive at 1 so the
' form's own DragOver and DragDrop handlers ignore that drag. DragOver validates the paths and
' parks them in _clipboardLines, with the key state in _clipboardCount, and DragDrop consumes and
' clears them, so a drop depends on a prior accepted DragOver. The drop sorts the names into
' existing folders and files and shows ListContextMenu with items picked by that mix and by drive.
' Tree and item context menus appear on mouse-up only when the cursor has not moved since the
' recorded position, after items are enabled and hidden by selection, clipboard format and tree
' contents.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    '====== < Private 変数定義 > ==============================================================================

    'オブジェクトのドラッグイベント

    'フォルダのドラッグドロップ
    Private _dropFilePath As String   '汎用
    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------

    'その他

    '====== </ Private 変数定義 > =============================================================================

    Private Sub TreeItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) _
                                                  Handles FolderTree.ItemDrag, ItemTree.ItemDrag, FolderTree2.ItemDrag

        'フォルダのドラッグアンドドロップ処理開始

        Dim e2 As System.Windows.Forms.DragDropEffects

        'ドラッグしたフォルダをDataObjectに設定
        Dim dragData As System.Windows.Forms.DataObject

        ' The node is looked up at _mouseDownLocation, the press point, not the point where the
        ' drag began, so the dragged folder is the one that was clicked; selecting it first makes
        ' GetCurrentPath below return that node's path.
        Dim wTree As System.Windows.Forms.TreeView = sender
        Dim wNode As TreeNode = wTree.GetNodeAt(_mouseDownLocation.X, _mouseDownLocation.Y)
        If Not wNode Is Nothing Then
            wTree.Select()
            wTree.SelectedNode = wNode
            ' Focus request -1 is set before UpdateToolbarState so the toolbar reflects the newly
            ' selected tree node.
            _focusRequest = -1
            UpdateToolbarState()
        End If

        Dim path As String = GetCurrentPath()
        ' An empty path means nothing to drag; the drag is abandoned without touching _dragActive.
        If path.Length = 0 Then Exit Sub
        ' Payload format is a leading bar, each path followed by a bar, plus one extra bar, e.g.
        ' C:\Data becomes "|C:\Data||"; ValidateDragOver depends on exactly this shape.
        Dim dragText As String = "|" & path & "||"

        Try
            dragData = New System.Windows.Forms.DataObject("clipDgDp001", dragText)

            ' Passing True keeps the data on the clipboard after the application exits, so the
            ' path can also be pasted elsewhere.
            System.Windows.Forms.Clipboard.SetDataObject(dragData, True)
        Catch wex As Exception
            MsgBox(wex.Message)
            ' A clipboard failure ends the drag before DoDragDrop, leaving the flag cleared.
            _dragActive = 0
            Exit Sub
        End Try

        Try
            ' DoDragDrop blocks until the drag ends, and while the flag is 1 the form's own
            ' DragOver rejects the data and its DragDrop just clears the flag, so a drag cannot be
            ' dropped back onto this form.
            _dragActive = 1
            e2 = DirectCast(sender, System.Windows.Forms.TreeView).DoDragDrop(dragData, DragDropEffects.Copy)
            _dragActive = 0

        Catch ex As Exception
            ' The flag is cleared on failure too; otherwise every later external drop would be
            ' ignored.
            _dragActive = 0
        End Try


    End Sub

    ''' <summary>
    ''' Builds the same bar-delimited payload as TreeItemDrag, but from the selected list item names
    ''' joined to the current folder path.
    ''' </summary>
    Private Sub ListItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) _
                                    Handles FileListView.ItemDrag, DetailListView.ItemDrag, ItemsList.ItemDrag

        '======== < variables > ==================================================
        Dim pEff As System.Windows.Forms.DragDropEffects '操作属性
        Dim pList As System.Windows.Forms.ListView = sender '送信元オブジェクト
        Dim iR As System.Windows.Forms.ListView.SelectedIndexCollection
        Dim ptr As Integer, iItems As Integer, pCnt As Integer
        Dim tmStg As String, tmStr As String
        Dim pdata As System.Windows.Forms.DataObject
        Dim pstrb As System.Text.StringBuilder
        Dim ect As System.Exception
        ' Clearing _changedFlag here lets ListMouseUp see that a drag intervened and skip its
        ' focus change.
        _changedFlag = 0
        '======== </ variables > ==================================================

        iR = pList.SelectedIndices
        iItems = iR.Count
        If iItems = 0 Then Exit Sub
        '-------------------------------------------------------------------------------------
        tmStg = GetCurrentPath()
        If tmStg.Length() = 0 Then Exit Sub 'パス取得失敗の場合、抜ける
        pstrb = New System.Text.StringBuilder("|")
        'パスの最終がセパレータでない場合、セパレータを入れる
        If tmStg(tmStg.Length - 1) <> NorveRaFormat.DirectorySeparator Then
            tmStg &= NorveRaFormat.DirectorySeparator
        End If
        ' With several items selected, only names containing no separator are taken, e.g. "a.txt"
        ' and "b.txt" under C:\Data give "|C:\Data\a.txt|C:\Data\b.txt|".
        If iItems >= 2 Then
            For Each ptr In iR
                tmStr = pList.Items.Item(ptr).Text
                ' iItems is reused here as the separator index; the selection count is no longer
                ' needed.
                iItems = tmStr.IndexOf(NorveRaFormat.DirectorySeparator)
                If iItems = -1 Then
                    pstrb.Append(tmStg & tmStr & "|")
                    pCnt += 1
                End If
            Next
        End If
        ' When one item is selected, or none of several qualified, only the first selected item is
        ' used, so the payload always holds at least one path.
        If pCnt = 0 Then pstrb.Append(tmStg & pList.Items.Item(iR.Item(0)).Text & "|")
        ' The extra bar produces the "||" terminator that ValidateDragOver requires.
        pstrb.Append("|"c)
        tmStr = pstrb.ToString
        '-------------------------------------------------------------------------------------
        'ドラッグしたオブジェクトをDataObjectに設定&コピー
        Try
            pdata = New System.Windows.Forms.DataObject("clipDgDp001", tmStr)
            Clipboard.SetDataObject(pdata, True)
        Catch ect
            MsgBox(ect.Message)
            Exit Sub
        End Try

        Try
            _dragActive = 1
            pEff = DirectCast(sender, System.Windows.Forms.ListView).DoDragDrop(pdata, DragDropEffects.Copy)
            _dragActive = 0
        Catch
            _dragActive = 0
        End Try

    End Sub

    Private Sub ListMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                    Handles FileListView.MouseDown, DetailListView.MouseDown, ItemsList.MouseDown

        ' Records whether the press was a right-click; ListMouseUp resets _insertMode when it
        ' declines to show the menu.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then _insertMode = 1 Else _insertMode = 0
        Dim list As System.Windows.Forms.ListView = sender
        ' Stored in screen coordinates; both mouse-up handlers compare Cursor.Position against it
        ' and show their menu only if the mouse has not moved.
        _lastCursorPosition = System.Windows.Forms.Cursor.Position
        list = Nothing
    End Sub

    Private Sub ShowListContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                    Handles MainTabs.MouseUp
        If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub

        ' Only clicks inside the tab header strip count, that is above the page content (0 to
        ' DisplayRectangle.Y) and within its width.
        If Not (e.Y >= 0 AndAlso e.Y <= MainTabs.DisplayRectangle.Y) OrElse _
           Not (e.X >= 0 AndAlso e.X <= MainTabs.DisplayRectangle.Width) Then Exit Sub

        _contextPointX = e.X : _contextPointY = e.Y

        _clickKind = 0
        ' For the first three pages, the page's mode is applied and _currentOffset is taken from
        ' that page's entry in _itemCounts before the menu shows.
        If TreeSearchEngine.ActivePageIndex < 3 Then
            ApplyModeCode(TreeSearchEngine.ActivePageIndex, _activeControlName) : _currentOffset = _itemCounts(TreeSearchEngine.ActivePageIndex) : _focusRequest = 2
        End If
        _contextMenuA.Show(MainTabs, New System.Drawing.Point(e.X, e.Y))

    End Sub

    ''' <summary>ディレクトリツリービューContextMenuStrip出現処理</summary>
    Private Sub TreeMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                                      Handles FolderTree.MouseUp, ItemTree.MouseUp, FolderTree2.MouseUp

        ' After a menu has been shown the state is -1, so the next mouse-up turns it into 1 and
        ' exits below instead of reopening the menu; the menu appears only when the state is
        ' neither -1 nor 1 on entry.
        If _pendingDropAction = -1 Then _pendingDropAction = 1
        Dim pTree As System.Windows.Forms.TreeView = sender
        If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub
        _clickState = 0

        If _pendingDropAction = 1 Then _dragMode = 0 : Exit Sub
        Dim newPos As System.Drawing.Point = System.Windows.Forms.Cursor.Position
        ' Any cursor movement since the recorded press means a drag or selection gesture, so no
        ' menu is shown.
        If _lastCursorPosition.X <> newPos.X OrElse newPos.Y <> _lastCursorPosition.Y Then Exit Sub

        _focusRequest = -1
        UpdateToolbarState()
        UpdateTreeMenuState(pTree)

        ' Marks that the menu was shown, which suppresses the next mouse-up as described above.
        _pendingDropAction = -1
        TreeContextMenu.Show(pTree, New System.Drawing.Point(e.X, e.Y)) : Exit Sub
    End Sub

    ''' <summary>
    ''' Enables menu items by the tree's selection and state, then makes only enabled items visible
    ''' and selects the first one.
    ''' </summary>
    Private Sub UpdateTreeMenuState(ByVal pTr As System.Windows.Forms.TreeView)
        Dim bit As Boolean = (pTr.SelectedNode IsNot Nothing)
        For Each mi As System.Windows.Forms.ToolStripItem In TreeContextMenu.Items
            mi.Enabled = bit
        Next
        ' Item 14 depends on the clipboard holding the "clipD001" format; item 15 additionally
        ' needs this tree to be the active control with a selected node.
        Dim pmen As System.Windows.Forms.ToolStripItem = TreeContextMenu.Items(14)
        pmen.Enabled = NorveRaFormat.HasClipboardFormat("clipD001")
        TreeContextMenu.Items(15).Enabled = (pmen.Enabled AndAlso GetActiveControl() Is pTr AndAlso bit)
        pmen = Nothing
        TreeContextMenu.Items(16).Enabled = True

        ' The submenu at 18 is refreshed only when item 18 is enabled, which with no node selected
        ' never happens.
        If TreeContextMenu.Items(18).Enabled Then UpdateDropDownState(TreeContextMenu.Items(18), TreeContextMenu.Items(19))

        ' Items 8 and 9 depend on FolderTree and ItemTree having root nodes; item 10 stays enabled
        ' if either does or a node is selected.
        TreeContextMenu.Items(8).Enabled = (FolderTree.GetNodeCount(False) >= 1)
        TreeContextMenu.Items(9).Enabled = (ItemTree.GetNodeCount(False) >= 1)
        TreeContextMenu.Items(10).Enabled = (bit OrElse TreeContextMenu.Items(8).Enabled OrElse TreeContextMenu.Items(9).Enabled)


        Dim xi As Integer = 0
        For Each mi As System.Windows.Forms.ToolStripItem In TreeContextMenu.Items
            ' Visibility follows Enabled, so disabled entries disappear rather than greying out.
            mi.Visible = mi.Enabled
            If mi.Enabled AndAlso xi = 0 Then xi = 1 : mi.Select()
        Next
        ' In a 64-bit process (8-byte IntPtr) item 2 is hidden regardless of its enabled state.
        If System.IntPtr.Size = 8 Then TreeContextMenu.Items(2).Visible = False

    End Sub

    Private Sub ListMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                   Handles FileListView.MouseUp, DetailListView.MouseUp, ItemsList.MouseUp
        ' Same show-once gate as TreeMouseUp, using _listClickState.
        If _listClickState = -1 Then _listClickState = 1
        Dim list As System.Windows.Forms.ListView = sender
        If e.Button <> System.Windows.Forms.MouseButtons.Right Then
            ' A left-button release after no drag (_changedFlag 1) on a page whose tab flags have
            ' bit 2 set requests focus change 1 with offset 2.
            If _changedFlag = 1 AndAlso (_tabFlags(TreeSearchEngine.ActivePageIndex) And 2) = 2 Then _currentOffset = 2 : _focusRequest = 1
            _changedFlag = 0 : Exit Sub
        End If
        ' The If applies to both statements after Then: when the gate is 1, _insertMode is cleared
        ' and the handler exits.
        _listClickCount = 0 : _changedFlag = 0 : If _listClickState = 1 Then _insertMode = 0 : Exit Sub
        Dim newPos As System.Drawing.Point = System.Windows.Forms.Cursor.Position
        If _lastCursorPosition.X <> newPos.X OrElse newPos.Y <> _lastCursorPosition.Y Then Exit Sub
        UpdateToolbarState()
        UpdateListMenuState(list)
        _listClickState = -1
        ItemContextMenu.Show(list, New System.Drawing.Point(e.X, e.Y)) : Exit Sub
    End Sub

    ''' <summary>
    ''' Enables item menu entries by the list selection count, clipboard format, tree contents and
    ''' GetSelectionState bits, then shows only the enabled ones.
    ''' </summary>
    Private Sub UpdateListMenuState(ByVal pLi As System.Windows.Forms.ListView)
        ' Everything starts enabled only for exactly one selected item; multi-selection re-enables
        ' a fixed subset below.
        Dim bit As Boolean = (pLi.SelectedIndices.Count = 1)
        For Each mi As System.Windows.Forms.ToolStripItem In ItemContextMenu.Items
            mi.Enabled = bit
        Next
        Dim pmen As System.Windows.Forms.ToolStripItem = ItemContextMenu.Items(14)
        pmen.Enabled = True : pmen.Enabled = NorveRaFormat.HasClipboardFormat("clipD001") : pmen = Nothing
        ItemContextMenu.Items(15).Enabled = True

        If pLi.SelectedIndices.Count >= 2 Then
            For idx As Integer = 11 To 13 : ItemContextMenu.Items(idx).Enabled = True : Next
            ItemContextMenu.Items(1).Enabled = True
            ItemContextMenu.Items(3).Enabled = True
            ItemContextMenu.Items(7).Enabled = True
            ItemContextMenu.Items(16).Enabled = True
            ItemContextMenu.Items(18).Enabled = True
        End If
        ItemContextMenu.Items(8).Enabled = (FolderTree.GetNodeCount(False) >= 1)
        ItemContextMenu.Items(9).Enabled = (ItemTree.GetNodeCount(False) >= 1)
        ItemContextMenu.Items(10).Enabled = (bit OrElse ItemContextMenu.Items(8).Enabled OrElse ItemContextMenu.Items(9).Enabled)

        ' With zero or several items selected and a non-empty folder tree in TreeSearchEngine,
        ' items 16 to 18 become available.
        If bit = False Then
            If TreeSearchEngine.FolderTree.GetNodeCount(False) >= 1 Then
                For idx As Integer = 16 To 18 : ItemContextMenu.Items(idx).Enabled = True : Next
            End If
        End If
        If ItemContextMenu.Items(17).Enabled Then UpdateDropDownState(ItemContextMenu.Items(17), ItemContextMenu.Items(18))
        ' The state value is also written to StatusLabel; bits 2 and 4 gate items 19 to 25, e.g. a
        ' state of 2 leaves 19, 21 and 24 enabled and disables 20, 22, 23 and 25.
        Dim selState As Integer = GetSelectionState()
        StatusLabel.Text = selState.ToString
        If selState > 0 Then
            For idx As Integer = 19 To 25 : ItemContextMenu.Items(idx).Enabled = True : Next
            ' Items 20 and 23 need both bit 2 and bit 4.
            If (selState And 2) = 0 OrElse (selState And 4) = 0 Then
                ItemContextMenu.Items(20).Enabled = False
                ItemContextMenu.Items(23).Enabled = False
            End If
            If (selState And 2) = 0 Then ItemContextMenu.Items(21).Enabled = False : ItemContextMenu.Items(24).Enabled = False
            If (selState And 4) = 0 Then ItemContextMenu.Items(22).Enabled = False : ItemContextMenu.Items(25).Enabled = False
        End If

        Dim xi As Integer = 0
        For Each mi As System.Windows.Forms.ToolStripItem In ItemContextMenu.Items
            mi.Visible = mi.Enabled
            If mi.Enabled AndAlso xi = 0 Then xi = 1 : mi.Select()
        Next
        If System.IntPtr.Size = 8 Then ItemContextMenu.Items(2).Visible = False
    End Sub

    ''' <summary>
    ''' Mirrors six menu items' enabled states into the first six entries of the submenu; entries 6
    ''' to 9 depend on the folder tree being active or the item list having a selection.
    ''' </summary>
    Private Sub UpdateDropDownState(ByVal menuItem As System.Windows.Forms.ToolStripItem, ByVal nextItem As System.Windows.Forms.ToolStripItem)
        Dim pem As System.Windows.Forms.ToolStripMenuItem = menuItem
        pem.DropDownItems(0).Enabled = SenaryMenuItem.Enabled
        pem.DropDownItems(1).Enabled = NonaryMenuItem.Enabled
        pem.DropDownItems(2).Enabled = DenaryMenuItem.Enabled
        pem.DropDownItems(3).Enabled = SeptenaryMenuItem.Enabled
        pem.DropDownItems(4).Enabled = UndenaryMenuItem.Enabled
        pem.DropDownItems(5).Enabled = OctonaryMenuItem.Enabled
        Dim pbit As Boolean = (TreeSearchEngine.FolderTree Is GetActiveControl() OrElse TreeSearchEngine.ItemList.SelectedIndices.Count >= 1)

        pem.DropDownItems(6).Enabled = pbit
        pem.DropDownItems(7).Enabled = pbit
        pem.DropDownItems(8).Enabled = pbit
        pem.DropDownItems(9).Enabled = pbit
    End Sub

    ''' <summary>
    ''' Accepts a drag only when it is external, the window check passes, and all paths share one
    ''' parent folder.
    ''' </summary>
    Private Sub ValidateDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragOver

        ' Defaults to None so every early exit below rejects the drag.
        e.Effect = DragDropEffects.None

        Dim isInternal As Integer = 0, paths() As String = Nothing
        ' The form's own drag in progress is always rejected.
        If _dragActive = 1 Then Exit Sub

        '=========================================

        Dim windowList As New System.Collections.ArrayList() : WindowApi.CollectWindowFor(windowList, Me.Handle.ToInt32)
        ' The result must hold exactly three entries, and the third, a kind code, must not be 3 or
        ' 4.
        If windowList.Count <> 3 Then Exit Sub
        Dim windowKind As Integer = DirectCast(windowList.Item(2), Integer)
        Select Case windowKind
            Case 3, 4 : Exit Sub
        End Select
        Dim tmStg As String
        If e.Data.GetDataPresent("clipDgDp001") Then
            tmStg = GetDragPayload(e.Data)
            ' Six characters is the shortest form checked; the payload must start with one bar,
            ' not an empty entry, and end with "||" preceded by a non-bar.
            If tmStg.Length >= 6 Then
                If tmStg(0) = "|"c AndAlso _
                   tmStg(1) <> "|"c AndAlso _
                   tmStg(tmStg.Length - 3) <> "|"c AndAlso _
                   tmStg.Substring(tmStg.Length - 2) = "||" Then
                    ' Strips the leading bar and trailing "||", e.g. "|C:\a\b||" (9 characters)
                    ' gives Substring(1, 6) = "C:\a\b", then splits into paths.
                    tmStg = tmStg.Substring(1, tmStg.Length - 3) : isInternal = 1 : paths = tmStg.Split("|"c)
                End If
            End If

        End If
        If isInternal = 1 OrElse e.Data.GetDataPresent(DataFormats.FileDrop) Then

            '=========================================
            If isInternal = 0 Then paths = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
            ' The first path's last separator position drives the checks: 2 means the parent is a
            ' drive root such as "C:\x".
            Dim sepIndex As Integer = paths(0).LastIndexOf(NorveRaFormat.DirectorySeparator)
            If sepIndex <= 1 Then Exit Sub
            ' A bare drive root "C:\" is allowed alone but not with other paths; otherwise a path
            ' ending in a separator is rejected.
            If sepIndex = 2 Then
                If paths(0).Length = 3 AndAlso paths.Length >= 2 Then Exit Sub
            Else
                If paths(0).Length = sepIndex + 1 Then Exit Sub
            End If

            Dim baseDir As String = Nothing
            ' Every path must extend past sepIndex, contain no separator after it, and share the
            ' same parent text ignoring case, so all items come from one folder.
            If paths.Length >= 2 Then
                baseDir = paths(0).Substring(0, sepIndex).ToUpper()
                For Each p As String In paths
                    If Not (p.Length > sepIndex + 1 AndAlso p.IndexOf(NorveRaFormat.DirectorySeparator, sepIndex + 1) = -1) Then Exit Sub
                    If p.Substring(0, sepIndex).ToUpper() <> baseDir Then Exit Sub
                Next
            End If
            ' DragDrop reads the accepted paths from this field.
            _clipboardLines = paths '処理するオブジェクト群をSET

            ' OKEffectを設定する
            If (e.AllowedEffect And DragDropEffects.Copy) <> 0 Then
                ' Copy is preferred; otherwise the source's allowed effects are accepted as is.
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = e.AllowedEffect
            End If
        End If
        ' Key state is saved even when rejecting, since DragDrop reads it from this field: bit 2
        ' is the right mouse button.
        _clipboardCount = e.KeyState

    End Sub

    Private Function GetDragPayload(ByVal vRec As System.Windows.Forms.IDataObject) As String

        Dim payload As String = ""
        Try
            payload = vRec.GetData("clipDgDp001")
        Catch ex As Exception
            ' A failed GetData yields an empty string, which fails the length check in
            ' ValidateDragOver.
            Return ""
        End Try
        Return payload

    End Function

    Private Sub HandleDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop

        ' A drop of the form's own drag is ignored after clearing the flag.
        If _dragActive = 1 Then _dragActive = 0 : Exit Sub
        Activate()
        '主処理 ===============================================================================
        Dim names As String() = _clipboardLines
        _clipboardLines = Nothing
        Dim isSubst As Integer = 0, pos As Integer, dirPath As String, expanded As String
        Dim replaced As Integer = 0
        ' Substitution runs when enabled and the right button was held during the drag, as
        ' recorded in _clipboardCount.
        If SubstitutionEnabled = 1 AndAlso (_clipboardCount And 2) = 2 Then isSubst = 1
        If isSubst = 1 Then
            If names.Length = 1 Then
                '１つの移動
                names(0) = ExpandDrivePath(names(0))
            Else
                pos = names(0).LastIndexOf(NorveRaFormat.DirectorySeparator)
                dirPath = names(0).Substring(0, pos)
                ' For a drive-root parent "C:" becomes "C:\" before expansion.
                If pos = 2 Then dirPath &= "\"
                expanded = ExpandDrivePath(dirPath)
                If expanded.ToUpper <> dirPath.ToUpper Then
                    replaced = 1
                    ' A three-character result such as "X:\" is cut to "X:" because
                    ' names(0).Substring(pos) already begins with a separator.
                    If expanded.Length = 3 Then expanded = expanded.Substring(0, 2)
                    ' pos is advanced past the separator so each name is cut to its leaf, e.g.
                    ' "C:\Data\a.txt" with pos 7 becomes "a.txt".
                    _selectedPath = expanded & names(0).Substring(pos) : ParentFolderPath = expanded : pos += 1
                    For xi As Integer = 0 To names.Length - 1
                        names(xi) = names(xi).Substring(pos)
                    Next xi
                End If

            End If
        End If
        If names.Length = 1 Then
            ' With a single path, Alt held at drop (key state bit 32) and substitution enabled,
            ' the path is expanded and the tree synced instead of showing a menu.
            If SubstitutionEnabled = 1 AndAlso (e.KeyState And 32) = 32 Then
                names(0) = ExpandDrivePath(names(0))
                SyncTreeWithPath(names(0))
                Exit Sub
            Else
                ' A result of 1 or more ends the drop without showing the menu.
                If NavigateToPath(names(0), 0) >= 1 Then Exit Sub
            End If
        End If
        ' Without substitution, the parent and leaf names come from names(0) directly.
        If replaced = 0 Then
            _selectedPath = names(0)
            pos = _selectedPath.LastIndexOf(NorveRaFormat.DirectorySeparator)
            ParentFolderPath = _selectedPath.Substring(0, pos) : pos += 1
            For xi As Integer = 0 To names.Length - 1
                names(xi) = names(xi).Substring(pos)
            Next xi
        End If
        ' Only the first count entries are used after removing duplicates, and both arrays are
        ' sized for the worst case.
        Dim count As Integer = RemoveDuplicateNames(names)
        IsFolderSelected = 0 : IsFileSelected = 0 : _folderNames = New String(count - 1) {}
        _fileNames = New String(count - 1) {}
        For xi As Integer = 0 To count - 1
            Try
                ' Paths that no longer exist throw in GetAttributes and are skipped silently, so
                ' the counters cover only existing items.
                If (System.IO.File.GetAttributes(ParentFolderPath & NorveRaFormat.DirectorySeparator & names(xi)) And IO.FileAttributes.Directory) <> 0 Then
                    _folderNames(IsFolderSelected) = names(xi)
                    IsFolderSelected += 1
                Else
                    _fileNames(IsFileSelected) = names(xi)
                    IsFileSelected += 1
                End If
            Catch
            End Try
        Next xi
        If IsFolderSelected + IsFileSelected = 0 Then
            Utilities.ShowWarning("ドロップされたオブジェクトはすべて実在していません。 " & vbCrLf & "実在しないオブジェクトは登録されません。", "ドラッグドロップ")
            Exit Sub
        End If
        '=== ディレクトリの場合
        Dim driveMatch As Integer = 0
        ' driveMatch stays 0 when FolderTree2 is empty, is 1 when the parent's drive letter
        ' matches RootPath's, and 2 otherwise.
        If FolderTree2.GetNodeCount(False) > 0 Then
            If RootPath.Substring(0, 1).ToUpper() = ParentFolderPath.Substring(0, 1).ToUpper() Then driveMatch = 1 Else driveMatch = 2
        End If

        ' All items are hidden first, then only those fitting the dropped mix are shown.
        For Each pmen As System.Windows.Forms.ToolStripMenuItem In ListContextMenu.Items
            pmen.Visible = False
        Next
        HelpAboutMenuItem.Visible = True : ToolsOptionsMenuItem.Visible = True
        ' The drop coordinates are in screen space and must be converted for showing the menu on
        ' the form.
        Dim dropPoint As System.Drawing.Point = PointToClient(New System.Drawing.Point(e.X, e.Y))
        IsBuildingNode = 0
        If IsFolderSelected = 0 Then
            EditCopyMenuItem.Visible = True
            If driveMatch = 1 Then FileSaveMenuItem.Visible = True
            '=== ファイル操作
            If IsFileSelected = 1 AndAlso _fileNames(0).Length >= 5 Then
                ' Only a single file whose name has at least five characters is checked for the
                ' .DRB extension.
                Dim isBaseFile As Integer = 0
                Dim target As String = _selectedPath
                If target.ToUpper().EndsWith(".DRB") Then
                    isBaseFile = 1
                ElseIf target.ToUpper.EndsWith(".LNK") Then
                    ' A shortcut counts only when the call returns 1 and target then ends with
                    ' .DRB.
                    isBaseFile = ResolveShortcutTarget(target)
                    If isBaseFile = 1 AndAlso Not (target.Length > 4 AndAlso target.ToUpper().EndsWith(".DRB")) Then
                        isBaseFile = 0
                    End If
                End If
                '================
                If isBaseFile = 1 Then
                    ' The path is kept in _dropFilePath for the paste item's action.
                    _dropFilePath = target
                    EditPasteMenuItem.Visible = True : ViewRefreshMenuItem.Visible = (driveMatch <> 0)
                End If
            End If
        ElseIf IsFileSelected = 0 Then
            ' Folders only: delete is shown just for a single folder.
            EditUndoMenuItem.Visible = True : If driveMatch = 1 Then FileOpenMenuItem.Visible = True
            If IsFolderSelected = 1 Then EditDeleteMenuItem.Visible = True
        Else
            ' Mixed files and folders show copy, undo and close, plus save, open and new on the
            ' same drive.
            EditCopyMenuItem.Visible = True : EditUndoMenuItem.Visible = True : FileCloseMenuItem.Visible = True
            If driveMatch = 1 Then
                FileSaveMenuItem.Visible = True : FileOpenMenuItem.Visible = True : FileNewMenuItem.Visible = True
            End If
        End If

        ListContextMenu.Show(Me, dropPoint)
        ' The detail text is cleared right after the menu is shown.
        ClearDetailText()
        '=====================================================================

    End Sub

End Class
