' Handles navigation in the main form: picking a parent node, switching tabs from menu items,
' driving the history stack, and jumping to a path with JumpToPath. JumpToPath gets its target
' from the objMvCd argument, from the selected tree node or list item, or from the caret line of
' the active text box. It then either opens a link or a URL, starts or inspects an object through
' WindowApi.StartProcess, reopens a view from a history entry, or splits the path against RootPath
' and selects the matching node. A tab change is prepared through _confirmState and _deferredTab
' before OnDeferredTabChange runs, and _focusRequest is cleared afterwards. History is pushed
' before and after a completed jump so that the move can be stepped back.
Partial Public Class MainForm
  Inherits Form

  ''' <summary>
  ''' ツリービュー用の右クリックメニュー、編集メニューの「親へ移動」及び特殊キーShift+Alt+U
  ''' によるルートフォルダに移動（Shift+Altの両方が押されていない場合はaltHome=False）します。
  ''' </summary>
  Private Function SelectParentNode(ByVal altHome As Boolean) As TreeNode

    ' Returns Nothing when the active page index is 3 or higher, when the folder tree lacks focus,
    ' or when no node is selected.
    If TreeSearchEngine.ActivePageIndex >= 3 Then Return Nothing

    If GetActiveControl() IsNot TreeSearchEngine.FolderTree Then Return Nothing
    Dim selectedTn As TreeNode = TreeSearchEngine.FolderTree.SelectedNode
    If selectedTn Is Nothing Then Return Nothing
    ' With altHome, a node with no direct children (GetNodeCount(False) counts one level only)
    ' gives Nothing.
    If altHome AndAlso selectedTn.GetNodeCount(False) = 0 Then Return Nothing

    If TreeSearchEngine.ActivePageIndex >= 1 Then
      ' On pages 1 and 2 the selected node's NodeTag.Index is looked up with FindNodeByOffset, and
      ' the node found replaces the selection on tab 0.
      selectedTn = FindNodeByOffset(CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index)
      '上矢印キー等で操作された場合にこれより前の処理で ActivePageIndex は１以上だが
      'タブコントロールは必ず０以上のままとなっているので選択を強制変更する必要がある
      MainTabs.SelectedIndex = 0
      TreeSearchEngine.FolderTree.Select()
      TreeSearchEngine.FolderTree.SelectedNode = selectedTn

    End If
    Return selectedTn
  End Function

#Region "上部のタブの処理"
  Public Sub OnTabMenuClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem072.Click, MenuItem082.Click, MenuItem092.Click, ZoomInMenuItem.Click, ZoomOutMenuItem.Click, ZoomResetMenuItem.Click
    Dim tabi As Integer
    Dim menuItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
    ' AscW of the first character minus 49 turns "1" into 0, "2" into 1 and "3" into 2, and the
    ' sixth character of the text (index 5) is passed as objMvCd.
    tabi = AscW(menuItem.Text(0)) - 49
    JumpToPath(tabi, 0, menuItem.Text.Substring(5, 1))
  End Sub

  Private Sub OnTabNumberClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewFolderMenuItem.Click, RenameMenuItem.Click, MoveMenuItem.Click, CopyToMenuItem.Click, PropertiesMenuItem.Click, RefreshTreeMenuItem.Click, CheckUpdatesMenuItem.Click, ShowHiddenMenuItem.Click, ShowStatusBarMenuItem.Click, PrimaryMenuItem.Click
    Dim tabi As Integer
    Dim itemText As String = CType(sender, ToolStripMenuItem).Text
    ' The whole menu text must parse as an integer, so "1" gives 0, and "0" gives -1, which is
    ' remapped to 9.
    tabi = Integer.Parse(itemText) - 1
    If tabi = -1 Then tabi = 9

    ' Nothing happens when the requested page is already active; an index past the last page
    ' selects the last page instead.
    If tabi >= 3 OrElse tabi <> TreeSearchEngine.ActivePageIndex Then
      With MainTabs
        If tabi = TreeSearchEngine.ActivePageIndex Then Return
        If tabi < MainTabs.TabPages.Count Then .SelectedIndex = tabi Else .SelectedIndex = .TabPages.Count - 1
        OnDeferredTabChange(Nothing, Nothing)
      End With
    End If
  End Sub

  '親アイテムに移動
  Public Sub OnNavigateClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem102.Click
    ' With FTab 6, a call without an active text box returns at once. A text-box line acts only if
    ' it is a ">" or "[" target or starts with "https", "mailt" or "ms-he"; any other line stops
    ' at the data check.
    JumpToPath(6, 0, "")
  End Sub
  Private Sub OnCopyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem112.Click
    TreeSearchEngine.GoBackInHistory()
  End Sub
  Private Sub OnPasteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem122.Click
    TreeSearchEngine.GoForwardInHistory()
  End Sub
  Private Sub OnSetClipboardClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem132.Click
    TreeSearchEngine.PushHistory(TreeSearchEngine.CurrentHistoryEntry())
  End Sub
  Private Sub OnDeleteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem142.Click
    TreeSearchEngine.ClearHistory()
  End Sub

  ''' <summary>テキストエディタを閉じる場合の後処理</summary>
  Private Sub ResetView()

    TreeSearchEngine.ClearHistory()

    SetSlotState(7, -1, 0)

    _globalFlags = 1

  End Sub

#End Region

  ''' <summary>
  ''' アドレスバーでEnterキーが押された場合、次の上下移動で右ナビゲーションの選択が変化した場合
  ''' 右ナビゲーションでEnterキーが押された場合、右ナビゲーションでダブルクリックされた場合
  ''' objMvCdへのジャンプを行います。
  ''' </summary>
  Public Function JumpToPath(ByVal FTab As Integer, ByVal LinesType As Integer, ByVal objMvCd As String) As Integer

    Dim firstChar As Char
    Dim lineStart As Integer
    Dim message As String
    Dim rootParts() As String
    Dim isObjectOp As Boolean
    Dim hit As Boolean
    Dim useHistory As Boolean
    Dim targetParts() As String
    Dim drives() As String
    Dim objKind As Integer
    Dim errCode As Integer
    Dim work As Integer
    Dim textLen As Integer
    Dim foundNode As TreeNode
    Dim targetPath As String
    Dim savedPath As String
    Dim historyEntry As String
    Dim title As String
    Dim linkText As String
    Dim activeBox As TextBox
    Dim activeNode As TreeNode

    ' Only for LinesType 0 or lower is DragState sampled from WindowApi.IsKeyDown(16); a negative
    ' DragState later forces a plain tree jump. LinesType -1 sets DropState to 1 and then runs as
    ' 0.
    If LinesType <= 0 Then
      DragState = WindowApi.IsKeyDown(16)
      DropState = 0
      If LinesType = -1 Then
        DropState = 1
        LinesType = 0
      End If
    End If

    ' Accepted FTab values are -3 to 2 and 6. The negative ones are object operations: -1 opens or
    ' runs, -2 shows properties, -3 opens the parent folder.
    If FTab <= -4 OrElse (FTab >= 3 AndAlso FTab <> 6) Then Return 0

    '以下で、オブジェクト名を取得します。
    RefreshSelection()
    activeBox = GetActiveTextBox()
    isObjectOp = FTab <= -1
    title = "ジャンプ"
    hit = False
    objKind = 0
    savedPath = ""

    ' LinesType 1 and 3 take objMvCd verbatim and skip the operation titles; LinesType 2 does the
    ' same once the titles are set. An empty target returns 0.
    If LinesType = 1 OrElse LinesType = 3 Then
      targetPath = objMvCd
      textLen = targetPath.Length
      If textLen = 0 Then Return 0
    Else
      If isObjectOp Then
        If FTab = -1 Then
          title = "オブジェクトを開くまたは実行する"
        ElseIf FTab = -2 Then
          title = "オブジェクトのプロパティ"
        Else
          title = "オブジェクトの親フォルダを開く"
        End If
      End If

      If LinesType = 2 Then
        targetPath = objMvCd
        textLen = targetPath.Length
        If textLen = 0 Then Return 0
      Else
        ' With no active text box, the target comes from the tree or list selection, and this
        ' branch always ends by returning or by a GoTo.
        If activeBox Is Nothing Then
          If FTab = -3 Then
            OpenParentFolderClicked()
            Return 0
          End If
          If FTab = 6 Then Return 0
          If FolderTree2.GetNodeCount(False) = 0 Then Return 0
          If objMvCd = "解" OrElse TreeSearchEngine.ActivePageIndex >= 3 Then Return 0

          If GetActiveControl() Is TreeSearchEngine.FolderTree Then
            targetPath = GetCurrentPath()
            If targetPath.Length = 0 Then Return 0
            If FTab <= -1 Then targetPath = ExpandDrivePath(targetPath)
            If FTab = -1 Then
              ' objKind -20 marks an existing file under the tree selection. A hit here means
              ' neither a file nor a folder exists, and ObjectMissing then gets the node's index
              ' so a starred link can still resolve it.
              If Utilities.FileExists(targetPath) Then objKind = -20
              hit = Not (objKind = -20 OrElse Utilities.DirectoryExists(targetPath))
              If hit Then
                work = CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index
                GoTo ObjectMissing
              End If
              savedPath = targetPath
              If objKind = 0 Then objKind = 1
              work = CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index
              ' ScanStarredLinks may set hit and rewrite targetPath and title. On a hit the
              ' rewritten target is parsed; otherwise the path is restored from savedPath.
              ScanStarredLinks(hit, targetPath, title, work)
              If hit Then GoTo ParseTarget
              targetPath = savedPath
            End If
            If Not isObjectOp Then
              work = CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index
              savedPath = targetPath
              ' For plain jumps, savedPath keeps the unlinked path so that a later fallback can
              ' jump to it in the tree.
              ScanPathLinks(hit, targetPath, title, work)
            End If
          Else
            If GetActiveControl() Is TreeSearchEngine.ItemList AndAlso TreeSearchEngine.ItemList.SelectedItems.Count = 1 Then
              targetPath = GetCurrentPath()
              If targetPath.Length = 0 Then Return 0
              ' Adds a separator only when the folder path doesn't already end with one, then
              ' appends the item text.
              If targetPath(targetPath.Length - 1) <> NorveRaFormat.DirectorySeparator Then targetPath &= NorveRaFormat.DirectorySeparator
              targetPath &= TreeSearchEngine.ItemList.SelectedItems(0).Text
              If FTab <= -1 Then targetPath = ExpandDrivePath(targetPath)
              If Utilities.FileExists(targetPath) Then
                ' ItemList.Tag holds an integer boundary index. Selected files at or past it get
                ' objKind 2, and those before it get -21.
                If TreeSearchEngine.ItemList.SelectedItems(0).Index >= DirectCast(TreeSearchEngine.ItemList.Tag, Integer) Then objKind = 2 Else objKind = -21
              End If
              If FTab = -1 Then
                hit = Not (objKind <> 0 OrElse Utilities.DirectoryExists(targetPath))
                If hit Then
                  ' objKind 100 marks a missing item past the boundary, which lets ObjectMissing
                  ' offer CreateMissingFile.
                  If TreeSearchEngine.ItemList.SelectedItems(0).Index >= DirectCast(TreeSearchEngine.ItemList.Tag, Integer) Then objKind = 100
                  work = DirectCast(TreeSearchEngine.ItemList.SelectedItems(0).Tag, Integer)
                  GoTo ObjectMissing
                End If
                If objKind = 0 Then objKind = 1
                savedPath = targetPath
                work = DirectCast(TreeSearchEngine.ItemList.SelectedItems(0).Tag, Integer)
                ScanStarredLinks(hit, targetPath, title, work)
                If hit Then GoTo ParseTarget
                targetPath = savedPath
              End If
              If Not isObjectOp Then
                work = DirectCast(TreeSearchEngine.ItemList.SelectedItems(0).Tag, Integer)
                savedPath = targetPath
                ScanPathLinks(hit, targetPath, title, work)
              End If
            Else
              Return 0
            End If
          End If

          ' Existing files with objKind 2 go to RunSelectedFile. Negative kinds go to
          ' OpenFileObject, with ImageIndex integer-divided by ImageStride, so index 7 with a
          ' stride of 3 gives 2. Only objKind 1, the case where no file was found, reaches
          ' OpenObject.
          If FTab = -1 Then
            If objKind = 2 Then
              If TreeSearchEngine.RunSelectedFile(targetPath) <= -1 Then Return 0
            End If
            If objKind < 0 Then
              If objKind = -20 Then work = TreeSearchEngine.FolderTree.SelectedNode.ImageIndex \ NorveRaFormat.ImageStride Else work = TreeSearchEngine.ItemList.SelectedItems(0).ImageIndex \ NorveRaFormat.ImageStride
              If TreeSearchEngine.OpenFileObject(targetPath, work) <= -1 Then Return 0
            End If
            If objKind <> 1 Then Return 0
            OpenObject(targetPath)
            Return 0
          End If
          If isObjectOp Then
            OpenPropertiesWindow(targetPath)
            Return 0
          End If
          ' Without a link hit, or with DragState negative, the saved path is jumped to in the
          ' tree, unless FTab is already the active page.
          If Not hit OrElse DragState < 0 Then
            If FTab = TreeSearchEngine.ActivePageIndex Then Return 0
            targetPath = savedPath
            GoTo JumpInTree
          End If
          GoTo ParseTarget
        End If

        ' Reached only when a text box is active. For pages below 3 and FTab 0 to 2, the view is
        ' reopened on tab FTab from a history entry instead of reading the caret line, unless
        ' objMvCd is "解" and DragState isn't negative.
        useHistory = TreeSearchEngine.ActivePageIndex < 3 AndAlso FTab >= 0 AndAlso FTab <= 2 AndAlso objMvCd <> "解"
        If Not useHistory Then
          useHistory = TreeSearchEngine.ActivePageIndex < 3 AndAlso FTab >= 0 AndAlso FTab <= 2 AndAlso DragState < 0
        End If
        If useHistory Then
          If TreeSearchEngine.ActivePageIndex >= 3 OrElse TreeSearchEngine.ActivePageIndex = FTab Then Return 0
          message = TreeSearchEngine.CurrentHistoryEntry()
          ' Entries are "|"-separated with a leading tab digit, which is later replaced by FTab,
          ' so "0|C:\x|a|15" becomes "2|C:\x|a|15" for FTab 2.
          If message(0) = "|" Then Return 0
          savedPath = message
          textLen = ViewMode
          ' textLen is reused as a mode flag. It holds ViewMode (1 or 2), or -1 for a root node in
          ' ViewMode 1, or -2 for a list item at or past the boundary.
          If ViewMode = 1 Then
            activeNode = GetActiveNode()
            targetPath = BuildNodePath(activeNode, False)
            If targetPath.Length = 0 Then Return 0
            If activeNode.Parent IsNot Nothing Then
              ' Cuts the separator and the node's own text from the node path to get the parent
              ' folder, and a two-character result gets a separator appended.
              targetPath = targetPath.Substring(0, targetPath.Length - TreeSearchEngine.FolderTree.SelectedNode.Text.Length - 1)
              If targetPath.Length = 2 Then targetPath &= NorveRaFormat.DirectorySeparator
              savedPath = "0|" & targetPath & "|" & TreeSearchEngine.FolderTree.SelectedNode.Text & "|" & TreeSearchEngine.ContentBox.SelectionStart.ToString()
            Else
              textLen = -1
            End If
          Else
            If DirectCast(TreeSearchEngine.ItemList.Tag, Integer) > TreeSearchEngine.ItemList.SelectedIndices(0) Then
              targetPath = BuildNodePath(TreeSearchEngine.FolderTree.SelectedNode, True)
              If targetPath.Length = 0 Then Return 0
              If targetPath(targetPath.Length - 1) <> NorveRaFormat.DirectorySeparator Then targetPath &= NorveRaFormat.DirectorySeparator
              message = "0|" & targetPath & TreeSearchEngine.ItemList.SelectedItems(0).Text & "||" & TreeSearchEngine.DetailBox.SelectionStart.ToString()
            Else
              textLen = -2
            End If
          End If
          message = FTab.ToString() & message.Substring(1)
          savedPath = FTab.ToString() & savedPath.Substring(1)
          TreeSearchEngine.PushHistory(TreeSearchEngine.CurrentHistoryEntry())
          _confirmState = 1
          _deferredTab = TreeSearchEngine.ActivePageIndex
          MainTabs.SelectedIndex = FTab
          ' work becomes a bit set: 1 when ContentBox is visible and 2 when DetailBox is visible.
          work = 0
          If TreeSearchEngine.ContentBox.Visible Then work = 1
          If TreeSearchEngine.DetailBox.Visible Then work += 2
          If textLen = -1 Then
            ' A hidden pane is shown by flipping its visibility flag. Which side it is on depends
            ' on ViewState.ActiveSide.
            If (work And 1) = 0 Then
              ' A hidden pane is shown by passing its state XOR 1. ActiveSide 0 places ContentBox
              ' on the left and DetailBox on the right, and any other value swaps them.
              If TreeSearchEngine.ViewState.ActiveSide = 0 Then SyncScrollLeft(TreeSearchEngine.ViewState.FirstPaneState Xor 1) Else SyncScrollRight(TreeSearchEngine.ViewState.SecondPaneState Xor 1)
            End If
            TreeSearchEngine.NavigateToHistory(message, 1)
          ElseIf textLen = -2 Then
            If (work And 2) = 0 Then
              If TreeSearchEngine.ViewState.ActiveSide = 0 Then SyncScrollRight(TreeSearchEngine.ViewState.SecondPaneState Xor 1) Else SyncScrollLeft(TreeSearchEngine.ViewState.FirstPaneState Xor 1)
            End If
            TreeSearchEngine.NavigateToHistory(message, 1)
          ElseIf work = 1 Then
            TreeSearchEngine.NavigateToHistory(message, 1)
          ElseIf work = 2 Then
            TreeSearchEngine.NavigateToHistory(savedPath, 1)
          Else
            If work = 0 Then
              If (textLen = 1 AndAlso TreeSearchEngine.ViewState.ActiveSide = 0) OrElse (textLen = 2 AndAlso TreeSearchEngine.ViewState.ActiveSide <> 0) Then
                SyncScrollLeft(TreeSearchEngine.ViewState.FirstPaneState Xor 1)
              Else
                SyncScrollRight(TreeSearchEngine.ViewState.SecondPaneState Xor 1)
              End If
            End If
            If textLen = 1 Then TreeSearchEngine.NavigateToHistory(message, 1) Else TreeSearchEngine.NavigateToHistory(savedPath, 1)
          End If
          ' Runs only after _confirmState and _deferredTab are set, so that the deferred tab
          ' change sees the page that was left.
          OnDeferredTabChange(Nothing, Nothing)
          _focusRequest = 0
          Return 0
        End If

        With activeBox
          work = .SelectionStart
          lineStart = 0
          ' Lines are split at Environment.NewLine: CRLF on Windows, LF under Mono (a CR left
          ' before an LF is trimmed below). With the caret at 0, the line starts at 0.
          If work >= 1 Then
            ' The backward search starts at the character before the caret, and the line starts
            ' just after the line end. For "ab" CRLF "cd" with the caret at 5, the CRLF is found at
            ' 2, so the line starts at 4 and the text read is "cd".
            lineStart = .Text.LastIndexOf(Environment.NewLine, work - 1)
            If lineStart = -1 Then lineStart = 0 Else lineStart += Environment.NewLine.Length
          End If
          ' The line ends at the next newline at or after the caret, or at the end of the text.
          textLen = .Text.IndexOf(Environment.NewLine, work)
          If textLen = -1 Then textLen = .TextLength
          textLen -= lineStart
          targetPath = .Text.Substring(lineStart, textLen)
          work = targetPath.IndexOf("||")
          ' Text up to and including a "||" marker is discarded, so "note || C:\a" becomes "C:\a"
          ' after trimming, and %VAR% references are then expanded.
          If work >= 0 Then targetPath = targetPath.Substring(work + 2)
          targetPath = targetPath.Trim()
          targetPath = Environment.ExpandEnvironmentVariables(targetPath)
        End With
        GoTo ParseTarget

ObjectMissing:
        ' Keeps the unresolved path for the error text, because ScanStarredLinks may change
        ' targetPath.
        message = targetPath
        ScanStarredLinks(hit, targetPath, title, work)
        If Not hit Then
          If objKind = 100 AndAlso CreateMissingFile() = 1 Then Return 0
          Utilities.ShowErrorTitled(message & vbCrLf & "上記のオブジェクトは実在していません。", title)
          Return 0
        End If

ParseTarget:
        textLen = targetPath.Length
        If textLen = 0 Then
          errCode = 1
          GoTo ShowPathError
        End If
        firstChar = targetPath(0)
        ' ">" targets (for FTab -1 and above) go to JumpToTarget with the caret line's start, and
        ' "[" targets go to OpenObjectOrRun.
        If FTab >= -1 AndAlso firstChar = ">"c Then
          TreeSearchEngine.JumpToTarget(targetPath, activeBox, lineStart, FTab)
          Return 0
        End If
        If firstChar = "["c Then
          TreeSearchEngine.OpenObjectOrRun(targetPath, savedPath, activeBox, FTab)
          Return 0
        End If
        linkText = targetPath
        ' A target wrapped in matching " or ' characters and longer than two is unquoted for the
        ' link check only, so "'abc'" is tested as "abc". Shorter or unmatched ones skip to
        ' CheckData unchanged.
        If """'".IndexOf(firstChar) >= 0 Then
          If textLen <= 2 Then GoTo CheckData
          If linkText(textLen - 1) <> firstChar Then GoTo CheckData
          linkText = linkText.Substring(1, textLen - 2).Trim()
        End If
        If linkText.Length >= 5 Then
          message = linkText.Substring(0, 5).ToLower()
          ' Compares the first five lowercased characters. "http:" launches only for FTab -1,
          ' while "https", "mailt" and "ms-he" launch for any FTab.
          If (FTab = -1 And message = "http:") OrElse message = "ms-he" OrElse message = "mailt" OrElse message = "https" Then
            TreeSearchEngine.PrepareWindowFocus(1)
            work = WindowApi.StartProcess(linkText, "", "")
            StartPolling()
            ' A StartProcess result of 32 or lower counts as failure, and PendingActivation is
            ' cleared before the error is shown.
            If work <= 32 Then
              TreeSearchEngine.PendingActivation = 0
              Utilities.ShowErrorTitled(linkText & vbCrLf & "を開くまたは実行することができませんでした。", title)
            End If
            Return 0
          End If
        End If
      End If
    End If

CheckData:
    ' FTab 6 always stops here, and FTab 0 and above also stops when NorveRaFormat.DataText is
    ' empty.
    If (NorveRaFormat.DataText.Length = 0 AndAlso FTab >= 0) OrElse FTab = 6 Then Return 0
    ' Error texts begin with the target, cut to 80 characters plus "..." when longer.
    If targetPath.Length > 80 Then message = targetPath.Substring(0, 80) & "..." Else message = targetPath
    message &= vbCrLf & vbCrLf
    If TreeSearchEngine.ActivePageIndex < 3 AndAlso LinesType = 0 AndAlso FTab = -1 AndAlso targetPath.Length >= 3 AndAlso targetPath(0) = "#"c Then Return OpenPathEntry(targetPath, message)
    ' For LinesType 0, a "#0", "#1" or "#2" prefix is stripped before the path is resolved.
    If LinesType = 0 AndAlso firstChar = "#"c AndAlso targetPath.Length >= 3 AndAlso "012".IndexOf(targetPath(1)) >= 0 Then targetPath = targetPath.Substring(2)
    ' A nonzero result from ResolveLinePath shows the message it built.
    errCode = ResolveLinePath(targetPath, message, title, FTab)
    If errCode <> 0 Then
      Utilities.ShowErrorTitled(message, title)
      Return 0
    End If

    ' The path root must equal a logical drive root, ignoring case, before any object operation
    ' runs.
    If FTab < 0 Then
      drives = Environment.GetLogicalDrives()
      ' The path's root must match a logical drive root such as "C:\" or "/", ignoring case.
      message = IO.Path.GetPathRoot(targetPath).ToUpper()
      errCode = 0
      For Each savedPath In drives
        If message = savedPath.ToUpper() Then
          errCode = 1
          Exit For
        End If
      Next
      If errCode = 0 Then
        Utilities.ShowErrorTitled("指定した行の '" & message(0) & "' は実在するドライブ名ではありません", title)
        Return 0
      End If
      title = "オブジェクトを開くまたは実行する"
      If FTab = -1 OrElse FTab = -3 Then
        If LinesType = 0 Then TreeSearchEngine.LastOpenIcon = 0
        ' A result of 0 or lower means the object is missing. A result of 1 starts targetPath
        ' itself, and any other result uses the path returned in savedPath.
        lineStart = Utilities.GetParentDirectory(targetPath, savedPath)
        If lineStart <= 0 Then
          Utilities.ShowErrorTitled(targetPath & vbCrLf & "上記のオブジェクトは実在していません。", title)
          Return 0
        End If
        If lineStart = 1 Then
          If FTab = -3 Then
            If targetPath.Length = 3 Then
              Utilities.ShowErrorTitled(targetPath & vbCrLf & "上記のオブジェクトの親フォルダは実在しません。", title)
              Return 0
            End If
            ' For -3, "C:\" has no parent. "C:\a\b\" is cut at the backslash found at index 4,
            ' giving "C:\a", and "C:\a" finds index 2, which is raised to 3, giving "C:\".
            work = targetPath.LastIndexOf("\"c, targetPath.Length - 2)
            If work <= 2 Then work = 3
            targetPath = targetPath.Substring(0, work)
          End If
          TreeSearchEngine.PrepareWindowFocus(1)
          work = WindowApi.StartProcess(targetPath, "", "")
          StartPolling()
        ElseIf FTab = -1 Then
          ' When Utilities.LoadState is 1 and the path equals Utilities.DefaultNewPath ignoring
          ' case, an error is shown instead of a start.
          If Utilities.LoadState = 1 AndAlso Utilities.DefaultNewPath.ToUpper() = targetPath.ToUpper() Then
            Utilities.ShowErrorTitled(targetPath & vbCrLf & "自分自身は開けません。", title)
            Return 0
          End If
          ' A negative result from RunMappedCommand aborts. Otherwise savedPath is passed as the
          ' third argument to StartProcess.
          If TreeSearchEngine.RunMappedCommand(targetPath, TreeSearchEngine.LastOpenIcon, savedPath) <= -1 Then Return 0
          TreeSearchEngine.PrepareWindowFocus(2)
          work = WindowApi.StartProcess(targetPath, "", savedPath)
          StartPolling()
        Else
          TreeSearchEngine.PrepareWindowFocus(1)
          work = WindowApi.StartProcess(savedPath, "", "")
          StartPolling()
        End If
        If work <= 32 Then
          TreeSearchEngine.PendingActivation = 0
          Utilities.ShowErrorTitled(targetPath & vbCrLf & "を開くまたは実行することができませんでした。", title)
        End If
      ElseIf FTab = -2 Then
        OpenPropertiesWindow(targetPath)
      End If
      Return 0
    End If

    ' Tree jumps need the first three characters to match RootPath ignoring case, so "c:\x" passes
    ' for the root "C:\data".
    If targetPath.Substring(0, 3).ToUpper() <> RootPath.Substring(0, 3).ToUpper() Then
      Utilities.ShowErrorTitled(message & "指定したテキストは適正なジャンプ先のフォルダまたはファイルの絶対パスとして認識できませんでした。" & vbCrLf & "パスは '" & RootPath.Substring(0, 3) & "' または、'?:\' で始まる必要があります。", title)
      Return 0
    End If
    GoTo JumpInTree

ShowPathError:
    If errCode = 1 Then
      Utilities.ShowErrorTitled(title & vbCrLf & "オブジェクトのパスを指定してください", title)
    Else
      Utilities.ShowErrorTitled(errCode.ToString(), title)
    End If
    Return 0

JumpInTree:
    rootParts = ParsePathParts(RootPath)
    targetParts = ParsePathParts(targetPath)
    If rootParts Is Nothing OrElse targetParts Is Nothing Then Return 0
    ' MatchPaths compares the two part lists and sets MergeMode, _matchIndex and _matchDepth,
    ' which the Select Case below reads.
    MatchPaths(rootParts, targetParts)

    Select Case MergeMode
      Case 1, 3
        historyEntry = TreeSearchEngine.CurrentHistoryEntry()
        ' MergeMode 1 and 3 hand the path to RegisterExistingPath, and a result of 0 from it ends
        ' the jump with 0.
        If RegisterExistingPath(targetPath, targetPath & "はルートフォルダの外部にありジャンプできません。", LinesType) = 0 Then Return 0
        work = 0
        GoTo Finish
      Case 2
        If _matchIndex < targetParts.Length - 1 Then
          errCode = 1
          Exit Select
        End If
        If _matchDepth <> -1 Then
          errCode = 2
          Exit Select
        End If
        errCode = 10
        ' Takes the last name from cumulative parts. With "C:\", "C:\a" and "C:\a\b.txt" at index
        ' 2, one separator is skipped after "C:\a", giving "b.txt". At index 1 nothing is skipped,
        ' giving "a".
        message = targetParts(_matchIndex).Substring(targetParts(_matchIndex - 1).Length + CInt(IIf(_matchIndex = 1, 0, 1)))
      Case 4
        errCode = 9
      Case 5
        If _matchDepth <> 1 Then
          errCode = 5
          Exit Select
        End If
        errCode = 9
      Case Else
        Return 0
    End Select

    historyEntry = TreeSearchEngine.CurrentHistoryEntry()
    isObjectOp = TreeSearchEngine.ActivePageIndex <> FTab
    If isObjectOp Then
      _confirmState = 1
      _deferredTab = TreeSearchEngine.ActivePageIndex
    End If
    ' PreviousRoot is looked up by its NodeTag.Index in FolderTree for tab 1 and in ItemTree
    ' otherwise. When it isn't found, that tab is filled again and its first node becomes
    ' PreviousRoot.
    If FTab = 1 Then
      foundNode = FindNodeInView(FolderTree, CType(TreeExporter.PreviousRoot.Tag, NodeTag).Index)
      If foundNode Is Nothing Then
        ShowNodeInTab2(TreeExporter.PreviousRoot, 0)
        TreeExporter.PreviousRoot = FolderTree.Nodes(0)
      Else
        TreeExporter.PreviousRoot = foundNode
      End If
    ElseIf FTab <> 0 Then
      foundNode = FindNodeInView(ItemTree, CType(TreeExporter.PreviousRoot.Tag, NodeTag).Index)
      If foundNode Is Nothing Then
        ShowNodeInTab3(TreeExporter.PreviousRoot, 0)
        TreeExporter.PreviousRoot = ItemTree.Nodes(0)
      Else
        TreeExporter.PreviousRoot = foundNode
        FTab = 2
      End If
    End If

    MainTabs.SelectedIndex = FTab
    TreeSearchEngine.FolderTree.Select()
    ' BeginUpdate and EndUpdate wrap the selection so the tree repaints once, and the root node is
    ' expanded when it is the one selected.
    TreeSearchEngine.FolderTree.BeginUpdate()
    TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.PreviousRoot
    TreeExporter.PreviousRoot.EnsureVisible()
    If TreeExporter.PreviousRoot Is TreeSearchEngine.FolderTree.Nodes(0) Then TreeExporter.PreviousRoot.Expand()
    TreeSearchEngine.FolderTree.EndUpdate()

    ' errCode 9 becomes 10 with an empty name, so the folder node itself is the result.
    If errCode = 9 Then
      message = ""
      errCode = 10
    End If
    If errCode = 10 Then
      If message.Length = 0 Then
        ' The list is moved to the parent folder and focused only under these conditions:
        ' DisplayMode isn't 1, CompareNodeWithRoot gives 0, and either the detail pane alone is
        ' visible or the splitter is blue.
        If (DisplayMode <> 1 AndAlso CompareNodeWithRoot(TreeSearchEngine.FolderTree.SelectedNode) = 0) AndAlso _
           ((Not TreeSearchEngine.ContentBox.Visible AndAlso TreeSearchEngine.DetailBox.Visible) OrElse TreeSearchEngine.ViewState.SideSplitter.BackColor = Color.Blue) Then
          GoToParentFolder(Nothing, Nothing)
          TreeSearchEngine.ItemList.Select()
          work = 2
        Else
          work = 1
        End If
        GoTo Finish
      End If
      ' Selects the file by name. Exactly one selected item returns 2; otherwise the first item is
      ' selected and the path is reported as having no exact match, returning 0.
      _fileNames = New String() {message}
      ApplySelection(0, 1)
      If TreeSearchEngine.ItemList.SelectedIndices.Count = 1 Then
        work = 2
        GoTo Finish
      End If
      If TreeSearchEngine.ItemList.Items.Count >= 1 Then TreeSearchEngine.ItemList.Items(0).Selected = True
      errCode = 2
    End If
    If errCode <> 9 Then
      RegisterExistingPath(targetPath, "ジャンプ先のオブジェクト=" & targetPath & vbCrLf & "に完全に一致したオブジェクトはありません。", LinesType)
      work = 0
    Else
      work = 3
    End If

Finish:
    ' The entry captured before the jump is pushed unless LinesType is 3, and for LinesType 0 the
    ' entry after the jump is pushed too.
    If LinesType <> 3 Then TreeSearchEngine.PushHistory(historyEntry)
    If LinesType = 0 Then TreeSearchEngine.PushHistory(TreeSearchEngine.CurrentHistoryEntry())
    ' isObjectOp was reused above to mean that the page changed, so the deferred tab change runs
    ' only in that case.
    If isObjectOp Then
      OnDeferredTabChange(Nothing, Nothing)
      _focusRequest = 0
    End If
    Return work
  End Function

End Class
