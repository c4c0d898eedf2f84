' Handles the main form's tool-menu commands. It remaps folder icon indices across the tree and
' marks list entries whose folders or files no longer exist on disk. It changes delimiter codes in
' the loaded data text and rebuilds the trees. It also copies item names or folder paths to the
' clipboard, drives actions from the window/tab context menus, opens a web search for selected
' names, and rebuilds the recent-files submenu. The copy commands share _copyDepth, which
' AdjustCopyFormat sets and GetCopyDelimiters decodes. ShowTabContextMenu2 sets _clickKind, and
' HandleTabMenuClick consumes it together with _pendingAction. ItemList.Tag holds the folder
' count, and folders always precede files in the list.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each image index is split into a base (a multiple of ImageStride) and an offset. Offset 10
    ''' becomes base+0 with selected image base+8, and offset 11 becomes base+4 with selected
    ''' base+9. Other offsets are left unchanged. For example, with index k*ImageStride+11 the node
    ''' shows k*ImageStride+4 and selects k*ImageStride+9.
    ''' </summary>
    Private Sub MapFolderIconsForward(ByVal node As System.Windows.Forms.TreeNode)
        With node
            Dim index As Integer = .ImageIndex
            Dim depth As Integer = index Mod NorveRaFormat.ImageStride
            index -= depth
            If depth = 10 Then
                .ImageIndex = index + 0
                .SelectedImageIndex = index + 8
            ElseIf depth = 11 Then
                .ImageIndex = index + 4
                .SelectedImageIndex = index + 9
            End If
        End With
        Dim child As System.Windows.Forms.TreeNode
        ' Recursion visits the whole subtree depth-first, so calling this on the root node remaps
        ' every node in the tree.
        For Each child In node.Nodes
            Call MapFolderIconsForward(child) '再帰
        Next
    End Sub
    ''' <summary>
    ''' This works the other way from MapFolderIconsForward. Offset 4 becomes base+11 with selected
    ''' base+13, and offset 0 becomes base+10 with selected base+12. Other offsets are untouched,
    ''' and every descendant is processed recursively.
    ''' </summary>
    Private Sub MapFolderIconsBackward(ByVal node As System.Windows.Forms.TreeNode)
        With node
            Dim index As Integer = .ImageIndex
            Dim depth As Integer = index Mod NorveRaFormat.ImageStride
            index -= depth
            If depth = 4 Then
                .ImageIndex = index + 11
                .SelectedImageIndex = index + 13
            ElseIf depth = 0 Then
                .ImageIndex = index + 10
                .SelectedImageIndex = index + 12
            End If
        End With
        Dim child As System.Windows.Forms.TreeNode
        For Each child In node.Nodes
            Call MapFolderIconsBackward(child) '再帰
        Next
    End Sub
    ''' <summary>
    ''' Selects every folder entry in the item list whose directory is not found under the selected
    ''' tree node's path. Focus goes to the first missing entry, or a message appears when none are
    ''' missing.
    ''' </summary>
    Private Sub CheckSubfoldersExist(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem28.Click
        Dim node As System.Windows.Forms.TreeNode = TreeSearchEngine.FolderTree.SelectedNode
        'ノードを特定できるかチェック
        If node Is Nothing Then
            Exit Sub
        End If
        ' ExpandSelectedNode runs before the list is read, so the count and folder entries checked
        ' here are those present after that call.
        Call ExpandSelectedNode("")
        With TreeSearchEngine.ItemList
            If .Items.Count = 0 Then
                Exit Sub
            End If
            ' Tag is cast as the number of folder entries, which occupy list positions 0 to
            ' folderCount-1. Zero means there are no folders to check.
            Dim folderCount As Integer = DirectCast(.Tag, Integer)
            If folderCount = 0 Then
                Exit Sub
            End If
            Dim path As String = BuildNodePath(node, True)
            ' A separator is appended only when missing, so simple concatenation with the item
            ' text gives a full path, e.g. "C:\a" becomes "C:\a\" and then "C:\a\sub".
            If path(path.Length - 1) <> NorveRaFormat.DirectorySeparator Then
                path &= NorveRaFormat.DirectorySeparator
            End If
            .SelectedItems.Clear()
            Dim index As Integer
            For index = 0 To folderCount - 1
                ' Selected is set to True only when the directory does not exist, so after the
                ' loop the selection is exactly the set of missing folders.
                .Items(index).Selected = (Not Utilities.DirectoryExists(path & .Items(index).Text))
            Next index
            ' The first missing entry gets focus and is scrolled into view. Otherwise the tree
            ' gets focus and the first list item is selected after the message.
            If .SelectedItems.Count > 0 Then
                .SelectedItems(0).Focused = True
                EnsureItemVisible(.Items(.SelectedItems(0).Index))
                .Select()
            Else
                MsgBox("現在のツリー側フォルダに登録されたすべてのサブフォルダは実在しています", MsgBoxStyle.OkOnly, "実在しないサブフォルダの確認")
                TreeSearchEngine.FolderTree.Select()
                If .Items.Count > 0 Then
                    .Items(0).Selected = True
                End If
            End If
        End With
    End Sub
    Private Sub ApplyForwardIconsToTree(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem29.Click
        If TreeSearchEngine.FolderTree.GetNodeCount(False) > 0 Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Call MapFolderIconsForward(TreeSearchEngine.FolderTree.Nodes(0)) 'コストがかかる関数
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Selects every file entry in the item list that is not found under the selected tree node's
    ''' path. Unlike the folder check, it uses the list as it stands, without expanding the node
    ''' first.
    ''' </summary>
    Private Sub CheckFilesExist(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem30.Click
        Dim node As System.Windows.Forms.TreeNode = TreeSearchEngine.FolderTree.SelectedNode
        'ノードを特定できるかチェック
        If node Is Nothing Then
            Exit Sub
        End If
        With TreeSearchEngine.ItemList
            Dim itemCount As Integer = .Items.Count
            If itemCount = 0 Then
                Exit Sub
            End If
            Dim folderCount As Integer = DirectCast(.Tag, Integer)
            ' Files follow the folders in the list, so equal counts mean there are no file
            ' entries.
            If itemCount = folderCount Then
                Exit Sub
            End If
            Dim path As String = BuildNodePath(node, True)
            If path(path.Length - 1) <> NorveRaFormat.DirectorySeparator Then
                path &= NorveRaFormat.DirectorySeparator
            End If
            .SelectedItems.Clear()
            Dim index As Integer
            ' Only positions folderCount to itemCount-1 are checked. For example, with 3 folders
            ' and 5 items, indices 3 and 4 are tested.
            For index = folderCount To itemCount - 1
                .Items(index).Selected = (Not Utilities.FileExists(path & .Items(index).Text))
            Next index
            If .SelectedItems.Count > 0 Then
                .SelectedItems(0).Focused = True
                EnsureItemVisible(.Items(.SelectedItems(0).Index))
                .Select()
            Else
                MsgBox("現在のツリー側フォルダに登録されたすべてのファイルは実在しています", MsgBoxStyle.OkOnly, "実在しないファイルの確認")
                TreeSearchEngine.FolderTree.Select()
                If .Items.Count > 0 Then
                    .Items(0).Selected = True
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Lets the user choose new delimiter and identification codes, then rewrites the loaded data
    ''' text. The text is copied into TreeExporter.OutputBuilder, and markers are replaced or
    ''' restored while walking FolderTree2. The result is saved as the new data and the trees are
    ''' rebuilt.
    ''' </summary>
    Private Sub ChangeDelimiterCode(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContentsItem.Click
        If FolderTree2.GetNodeCount(False) = 0 Then
            Exit Sub
        End If
        Utilities.MessageTitle = "区切りコードの変更"
        ' The current template is saved to backup slot 0 before the dialog. A later
        ' SaveTemplateToBackup(1, True) stores the changed state in slot 1.
        NorveRaFormat.SaveTemplateToBackup(0, False)
        Dim dialog As New SeparatorDialog
        dialog.TopMost = Me.TopMost
        ' Both values are cleared before the dialog so that the flags read afterwards reflect only
        ' this run.
        NorveRaFormat.MatchFlags = 0
        NorveRaFormat.TraversalStatus = 0
        If dialog.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
            dialog.Dispose()
            Exit Sub
        Else
            dialog.Dispose()
        End If
        Call NorveRaFormat.DetectTemplateFlags()
        ' When no delimiter or identification change was requested, only an alternate-code change
        ' (ExtraFlags) can remain. That change is recorded without rewriting the text.
        If NorveRaFormat.DelimiterFlags = 0 AndAlso NorveRaFormat.MatchFlags = 0 Then
            If NorveRaFormat.ExtraFlags = 0 Then
                Call Utilities.ShowInfo("コードの変換は要求されませんでした")
                Exit Sub
            End If
            Call RefreshSelection()
            Call CaptureSnapshot()
            Call NorveRaFormat.SaveTemplateToBackup(1, True)
            Utilities.PendingIndex = 1
        Else
            If NorveRaFormat.ValidateCodeSet(1) <> 0 Then
                Exit Sub
            End If
            Dim rootNode As System.Windows.Forms.TreeNode = FolderTree2.Nodes(0)
            ' The root's NodeTag.Index marks where tree data starts in DataText. The character
            ' just before it must be SeparatorChar, which also rules out a start of 0 or less.
            Dim start As Integer = CType(rootNode.Tag, NodeTag).Index
            If start <= 0 OrElse NorveRaFormat.DataText(start - 1) <> NorveRaFormat.SeparatorChar Then
                Call Utilities.ShowInfo("データが不正で変換作業にはいれません")
                Exit Sub
            End If
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Call RefreshSelection()
            Dim terminator As Integer = NorveRaFormat.DataText.IndexOf(NorveRaFormat.TerminatorChar, start)
            ' DataLength is the last valid index. When no terminator follows start, the terminator
            ' is set to DataLength+1, which equals DataText.Length, so the whole rest of the text
            ' is treated as data.
            NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
            If terminator = -1 Then
                terminator = NorveRaFormat.DataLength + 1
            End If
            'データ文字列をStringBuilderオブジェクトにコピー
            TreeExporter.OutputBuilder.Append(NorveRaFormat.DataText)
            ' The separator in front of the data is overwritten in the copy with HeaderBuffer(11)
            ' before the tree walk starts.
            TreeExporter.OutputBuilder(start - 1) = NorveRaFormat.HeaderBuffer(11)
            ' Any nonzero DelimiterFlags means markers are replaced up to the terminator.
            ' Otherwise markers are restored. Either walk may set TraversalStatus above 0.
            If NorveRaFormat.DelimiterFlags >= 1 Then
                Call NorveRaFormat.ReplaceMarkersInTree(rootNode, terminator)
            Else
                Call NorveRaFormat.RestoreMarkersInTree(rootNode)
            End If
            If NorveRaFormat.TraversalStatus > 0 Then
            Else
                ' The rewritten text becomes DataText only when the walk reported no problem. The
                ' builder is reset after its text is taken.
                TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString
                Call TreeExporter.ResetOutputBuilder()
                Call CaptureSnapshot()
                NorveRaFormat.DataText = TreeExporter.OutputText
                Call NorveRaFormat.SaveTemplateToBackup(1, True)
                TreeExporter.OutputText = ""
                Call RebuildTrees()
                ' A nonzero SpareFlagA clears the data and refreshes. TraversalStatus is then set
                ' to -1 so that the result message reports failure.
                If NorveRaFormat.SpareFlagA <> 0 Then
                    NorveRaFormat.DataText = ""
                    Call OnRefreshRequested(Nothing, Nothing)
                    NorveRaFormat.TraversalStatus = -1
                Else
                    Call ApplySelectionIndices(TreeExporter.SecondMarker, TreeExporter.TotalRows, TreeExporter.TotalColumns, TreeExporter.MarkerCount, TreeExporter.DepthCounter, TreeExporter.LeafTotal, TreeExporter.BranchTotal, TreeExporter.FolderTotal)
                    Utilities.PendingIndex = 1
                End If
            End If
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
        '結果の表示
        If NorveRaFormat.TraversalStatus > 0 Then
            Call Utilities.ShowInfo("変更前のデータが不正です。以下の条件では区切りコードを変更できません" & vbCrLf & "区切りコードがファイルパスまたは続柄・種類の識別コードに使われています")
            Call TreeExporter.ResetOutputBuilder()
        Else
            Dim message As String
            ' Labels are joined with a leading comma each, and the first comma is then dropped.
            ' For example, DelimiterFlags=3 with other flags 0 gives ",第1区切りコード,第2区切りコード", which
            ' becomes "第1区切りコード,第2区切りコード".
            If (NorveRaFormat.DelimiterFlags And 1) = 1 Then message &= ",第1区切りコード"
            If NorveRaFormat.DelimiterFlags >= 2 Then message &= ",第2区切りコード"
            If NorveRaFormat.ExtraFlags > 0 Then message &= ",代替コード"
            If (NorveRaFormat.MatchFlags And 1) = 1 Then message &= ",続柄識別コード"
            If NorveRaFormat.MatchFlags >= 2 Then message &= ",種類識別コード"
            If message.Length = 0 Then message = "" Else message = message.Substring(1)
            If NorveRaFormat.TraversalStatus = -1 Then
                Call Utilities.ShowInfo(message & "の変更に失敗しました")
            Else
                Call Utilities.ShowInfo(message & "の変更を完了しました")
            End If
        End If
    End Sub
    Private Sub HandleDefaultAction(ByVal sender As Object, ByVal e As System.EventArgs) Handles IndexItem.Click
        Call RenameWindowTitle()
    End Sub

    ''' <summary>
    ''' Copies the selected list names to the clipboard. The sender's text controls the result: "フル"
    ''' prefixes the current folder path, and "追加" appends to the existing clipboard text. When
    ''' another handler passes a caption string as sender, ToString returns that same text, so the
    ''' same checks apply.
    ''' </summary>
    Private Sub CopySelectedItems(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem31.Click, MenuItem32.Click, MenuItem36.Click, MenuItem37.Click
        Dim selectedIndices As System.Windows.Forms.ListView.SelectedIndexCollection = TreeSearchEngine.ItemList.SelectedIndices
        If selectedIndices.Count = 0 Then
            Exit Sub
        End If
        Dim folderPath As String = GetCurrentPath()
        If folderPath.Length = 0 Then
            Exit Sub
        End If
        ' Without "フル" the folder path is cleared so only bare names are copied. With it, a
        ' trailing separator is ensured before each name is appended.
        If sender.ToString.IndexOf("フル") = -1 Then
            folderPath = "" '区切り無し
        ElseIf folderPath(folderPath.Length - 1) <> NorveRaFormat.DirectorySeparator Then
            folderPath &= NorveRaFormat.DirectorySeparator
        End If
        Dim builder As New System.Text.StringBuilder
        Dim pre As String = "", post As String = ""
        ' pre wraps each name on both sides and post goes between entries. For example, with
        ' _copyDepth 5 (double quote, comma), names a and b give "a","b".
        Call GetCopyDelimiters(_copyDepth, pre, post)
        '「追加」の場合はクリップボードの既存テキストを先頭に置く
        If sender.ToString.IndexOf("追加") <> -1 Then
            Dim clipData As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject
            ' Mono gives Nothing for an empty clipboard.
            If clipData IsNot Nothing AndAlso clipData.GetDataPresent(System.Windows.Forms.DataFormats.Text) Then
                ' The existing text is followed by post, so the new entries continue the list in
                ' the same format.
                builder.Append(CType(clipData.GetData(System.Windows.Forms.DataFormats.Text), String) & post)
            End If
        End If
        With TreeSearchEngine.ItemList
            Dim started As Integer = 0
            For Each index As Integer In selectedIndices
                If started = 0 Then
                    builder.Append(pre & folderPath & .Items(index).Text & pre)
                    started = 1
                Else
                    builder.Append(post & pre & folderPath & .Items(index).Text & pre)
                End If
            Next
        End With
        ' Passing True keeps the text on the clipboard after the application exits.
        System.Windows.Forms.Clipboard.SetDataObject(CType(builder.ToString(), System.Object), True)
    End Sub
    ''' <summary>
    ''' Copies the current folder path, or only its last segment, to the clipboard using the same
    ''' wrapping and append rules as the item copy.
    ''' </summary>
    Private Sub CopyFolderPath(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem33.Click, MenuItem34.Click, MenuItem38.Click, MenuItem39.Click
        '選択項目のパスではなくフォルダ項目の表示内容のパスを使用
        Dim target As String = GetCurrentPath()
        If target.Length = 0 Then
            Exit Sub
        End If
        Dim dri As IO.DirectoryInfo
        ' A DirectoryInfo that cannot be constructed from the path, e.g. because of invalid
        ' characters, ends the command without copying anything.
        Try
            dri = New IO.DirectoryInfo(target)
        Catch ex As Exception
            dri = Nothing
        End Try
        If dri Is Nothing Then
            Exit Sub
        End If
        Dim pre As String = "", post As String = ""
        Call GetCopyDelimiters(_copyDepth, pre, post)
        ' Without "フル" only the last path segment is kept, e.g. "C:\data\sub" becomes "sub".
        If sender.ToString.IndexOf("フル") = -1 Then target = dri.Name
        target = pre & target & pre

        '「追加」の場合はクリップボードの既存テキストを先頭に置く
        If sender.ToString.IndexOf("追加") <> -1 Then
            Dim clipData As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject
            If clipData IsNot Nothing AndAlso clipData.GetDataPresent(System.Windows.Forms.DataFormats.Text) Then
                target = CType(clipData.GetData(System.Windows.Forms.DataFormats.Text), String) & post & target
            End If
        End If
        System.Windows.Forms.Clipboard.SetDataObject(CType(target, System.Object), True)
    End Sub
    ''' <summary>
    ''' Routes a copy to the list or the folder path depending on which control is active. The
    ''' caption is passed as sender so the "フル"/"追加" text checks still work.
    ''' </summary>
    Private Sub CopySelectionFromMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem35.Click, MenuItem40.Click
        Dim caption As String = sender.ToString()
        If (TreeSearchEngine.ItemList Is GetActiveControl()) Then
            Call CopySelectedItems(caption, Nothing)
        Else
            Call CopyFolderPath(caption, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Behaves like CopySelectionFromMenu, but has no Handles clause, so it only runs where it is
    ''' attached to an event.
    ''' </summary>
    Private Sub CopySelectionFromContext(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim caption As String = sender.ToString()
        If (TreeSearchEngine.ItemList Is GetActiveControl()) Then
            Call CopySelectedItems(caption, Nothing)
        Else
            Call CopyFolderPath(caption, Nothing)
        End If
    End Sub
    Private Sub AdjustCopyFormat(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem41.Click, MenuItem42.Click, MenuItem43.Click, MenuItem44.Click _
            , MenuItem45.Click, MenuItem46.Click, MenuItem47.Click, MenuItem48.Click _
            , MenuItem012.Click, MenuItem022.Click, MenuItem032.Click, MenuItem042.Click
        ' The menu Tag is converted into a format code between 0 and 11 for GetCopyDelimiters by
        ' subtracting Tag\5. For example, tag 7 gives 7-1=6 (double quote, space), and tag 13
        ' gives 13-2=11 (single quote, tab).
        _copyDepth = CInt(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag)
        _copyDepth = _copyDepth - (_copyDepth \ 5)
    End Sub
    ''' <summary>
    ''' Decodes a format code into a wrapper string and a separator. A code outside 0 to 11 is
    ''' treated as 0, which gives no wrapper and CRLF.
    ''' </summary>
    Private Sub GetCopyDelimiters(ByVal depth As Integer, ByRef prefix As String, ByRef separator As String)
        Dim outOfRange As Integer
        If depth > -1 AndAlso depth < 12 Then
            outOfRange = 0
        Else
            outOfRange = 1
        End If
        ' Any nonzero Integer counts as True here.
        If outOfRange Then
            depth = 0
        End If
        ' depth\4 picks the wrapper (0 none, 1 double quote, 2 single quote), and depth Mod 4
        ' picks the separator (CRLF, comma, space, tab). For example, 9 gives a single quote and a
        ' comma.
        Dim part As Integer = depth \ 4
        If part = 0 Then
            prefix = ""
        ElseIf part = 1 Then
            prefix = """"
        Else
            prefix = "'"
        End If
        part = depth Mod 4
        If part = 0 Then
            separator = (vbCrLf)
        ElseIf part = 1 Then
            separator = ","
        ElseIf part = 2 Then
            separator = " "
        Else
            separator = (vbTab)
        End If
    End Sub
    Public Sub RunToolMenuCommand(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The command is the character before the last one in the item's text, e.g. a text ending
        ' "1)" selects "1". Texts with no match do nothing.
        Dim ch As String = CType(sender, System.Windows.Forms.ToolStripMenuItem).Text
        ch = ch.Substring(ch.Length - 2, 1)
        If ch = "1" Then
            '常に手前に表示
            Call ToggleTopMost()
        ElseIf ch = "2" Then
            Call OnToggleDetailsPanel(Nothing, Nothing)
        ElseIf ch = "3" Then
            Call OnShowTopToolbar(Nothing, Nothing)
            Call SetDetailPane(1)
        ElseIf ch = "4" Then
            Call OnShowSideToolbar(Nothing, Nothing)
        End If
    End Sub
    Public Sub SelectTabFromMenu(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag holds the tab index to select, and the deferred tab-change handler then runs for the
        ' new tab.
        Dim id As Integer = DirectCast(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, Integer)
        MainTabs.SelectTab(id)
        Call OnDeferredTabChange(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The menu item's Tag holds a window handle. CollectWindowFor must return exactly three
    ''' entries, and the third one decides between bringing the window to the foreground directly
    ''' and showing _contextMenuD at the stored context point.
    ''' </summary>
    Public Sub ShowTabContextMenu2(ByVal sender As Object, ByVal e As System.EventArgs)
        TreeSearchEngine.TargetWindowHandle = DirectCast(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, Integer)
        Dim windowInfo As New System.Collections.ArrayList
        Call WindowApi.CollectWindowFor(windowInfo, TreeSearchEngine.TargetWindowHandle)
        If windowInfo.Count <> 3 Then
            Exit Sub
        End If
        Select Case DirectCast(windowInfo.Item(2), Integer)
            Case 3, 4
                WindowApi.SetForegroundWindow(TreeSearchEngine.TargetWindowHandle)
            Case Else
                ' The mouse cursor is moved to the point where the menu opens. _clickKind=1 tells
                ' HandleTabMenuClick that the command came from this path.
                System.Windows.Forms.Cursor.Position = MainTabs.PointToScreen(New System.Drawing.Point(_contextPointX, _contextPointY))
                _clickKind = 1
                _contextMenuD.Items(0).Select()
                _contextMenuD.Show(MainTabs, New System.Drawing.Point(_contextPointX, _contextPointY))
        End Select
    End Sub
    ''' <summary>
    ''' Runs the tab-menu command chosen by Tag id, and id 11 does nothing. _pendingAction is read
    ''' and then reset to 0, so it affects only this one click. Values 1 to 3 take the special
    ''' branches, and any other value sends id as a window command to the target window.
    ''' </summary>
    Public Sub HandleTabMenuClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim id As Integer = DirectCast(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag, Integer)
        If id = 11 Then
        Else
            Dim action As Integer = _pendingAction
            _pendingAction = 0
            If action = 1 Then
                ActiveItem.Image = _contextMenuD.Items(id).Image
                ActiveItem.Tag = id
            ElseIf action = 2 Then
                ' ActiveItemIndex is set only for the duration of JumpToPath and then restored to
                ' -1.
                ActiveItemIndex = id
                Call JumpToPath(-1, 0, "")
                ActiveItemIndex = -1
            ElseIf action = 3 Then
                If id = 0 Then
                    Exit Sub
                End If
                TreeSearchEngine.PendingActivation = -1
                TreeSearchEngine.WindowCommand = id
                Call TreeSearchEngine.ActivateTargetWindow()
            Else
                If _clickKind = 0 Then
                    If id = 0 Then
                        Exit Sub
                    End If
                Else
                    ' With _clickKind 1 the command first runs with PendingActivation -2. It then
                    ' runs swapped (1↔2, 3↔4) with -1, e.g. id 3 runs as 3 and then as 4. Other
                    ' ids stop after the first run.
                    TreeSearchEngine.PendingActivation = -2
                    TreeSearchEngine.WindowCommand = id
                    Try
                        Call TreeSearchEngine.ActivateTargetWindow()
                    Catch
                        Exit Sub
                    End Try
                    '操作を逆にする
                    If id = 1 Then
                        id = 2
                    ElseIf id = 2 Then
                        id = 1
                    ElseIf id = 3 Then
                        id = 4
                    ElseIf id = 4 Then
                        id = 3
                    Else
                        Exit Sub
                    End If
                    ' When the high bit &H8000 of the state for key code 16 is set, only the first
                    ' run happens.
                    If (WindowApi.GetKeyStateValue(16) And &H8000) <> 0 Then Exit Sub
                End If
                TreeSearchEngine.PendingActivation = -1
                TreeSearchEngine.WindowCommand = id
                ' Any exception from activation ends the handler silently, so the foreground step
                ' below is skipped.
                Try
                    Call TreeSearchEngine.ActivateTargetWindow()
                Catch
                    Exit Sub
                End Try
                If _clickKind = 1 Then
                    WindowApi.SetForegroundWindow(TreeSearchEngine.TargetWindowHandle)
                End If
            End If
        End If
    End Sub

    Public Sub ToggleTabFlag(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ch As String = CType(sender, System.Windows.Forms.ToolStripMenuItem).Text
        ch = ch.Substring(ch.Length - 2, 1)
        If ch = "1" Then
            Call ToggleHighlightColor()
        Else
            ' Each page has a flag word in _tabFlags. "2" toggles bit 1 and "3" (or any other
            ' character) toggles bit 2, and the result is written back for the active page.
            Dim flags As Integer = _tabFlags(TreeSearchEngine.ActivePageIndex)
            If ch = "2" Then
                flags = flags Xor 1
                ' When bit 1 is switched on, a value of -2 in the page's first _historyA slot
                ' (index page*2) is replaced with -1.
                If (flags And 1) = 1 AndAlso _historyA(TreeSearchEngine.ActivePageIndex * 2) = -2 Then
                    _historyA(TreeSearchEngine.ActivePageIndex * 2) = -1
                End If
            Else
                flags = flags Xor 2
            End If
            _tabFlags(TreeSearchEngine.ActivePageIndex) = flags
        End If
    End Sub
    Private Sub ToggleTopMost()
        Me.TopMost = Not Me.TopMost
        ' The toolbar panels use the darker system color while the form is topmost, so the mode is
        ' visible.
        Dim panelColor As System.Drawing.Color = If(Me.TopMost, SystemColors.ControlDark, SystemColors.Control)
        ToolStripContainer.TopToolStripPanel.BackColor = panelColor
        ToolStripContainer.LeftToolStripPanel.BackColor = panelColor
    End Sub
    Private Sub ToggleHighlightColor()
        ' The splitter alternates between red and blue. Any color other than red switches it to
        ' red.
        If TreeSearchEngine.ViewState.SideSplitter.BackColor = Color.Red Then
            TreeSearchEngine.ViewState.SideSplitter.BackColor = Color.Blue
        Else
            TreeSearchEngine.ViewState.SideSplitter.BackColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Builds search terms from the context menu's source and opens a search in the browser. The
    ''' Tag's first character picks the source: selected text in the active text box, the selected
    ''' tree node, or the selected list items. The menu item's text picks one of two search sites.
    ''' </summary>
    Public Sub SearchWeb(ByVal sender As Object, ByVal e As System.EventArgs)
        'ノード側はノードの名前、リスト側は選択項目の名前を検索語にする
        Dim searchText As String = DirectCast(_contextMenuF.Tag, String).Substring(0, 1)
        Dim idx As Integer
        If searchText = "選" Then
            Dim box As System.Windows.Forms.TextBox = GetActiveTextBox()
            If box Is Nothing Then
                Exit Sub
            End If
            searchText = box.SelectedText
        ElseIf searchText = "ノ" Then
            searchText = TreeSearchEngine.FolderTree.SelectedNode.Text
            idx = searchText.LastIndexOf("\"c)
            ' Text after the last backslash is used only when the backslash is not the final
            ' character. For example, "C:\data\file_a" becomes "file_a".
            If idx >= 0 AndAlso idx < searchText.Length - 1 Then
                searchText = searchText.Substring(idx + 1)
            End If
            searchText = QuoteUnderscoreWords(searchText)
        Else
            searchText = ""
            For Each item As System.Windows.Forms.ListViewItem In TreeSearchEngine.ItemList.SelectedItems
                Dim itemText As String = item.Text
                idx = itemText.LastIndexOf("\"c)
                If idx >= 0 AndAlso idx < itemText.Length - 1 Then
                    itemText = itemText.Substring(idx + 1)
                End If
                ' Each item's words are appended with a leading space, and Trim later removes the
                ' first one.
                searchText &= " " & QuoteUnderscoreWords(itemText)
            Next
        End If
        searchText = searchText.Trim
        '操作元のメニューアイテムより検索先を選択
        Dim url As String = CType(sender, System.Windows.Forms.ToolStripMenuItem).Text
        url = url.Substring(url.Length - 2, 1)
        If url = "1" OrElse url = "2" Then
            If url = "1" Then
                url = "http://www.google.co.jp/search?sourceid=navclient&aq=0h&oq=%25&hl=ja&ie=UTF-8&rlz=1T4GGLJ_ja___JP283&lr=lang_ja&q="
            Else
                url = "http://search.yahoo.co.jp/search?ei=UTF-8&x=wrt&p="
            End If
            Dim clipData As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject
            ' Empty terms and terms longer than 300 characters open nothing.
            If searchText.Length < 1 OrElse searchText.Length > 300 Then
                Exit Sub
            End If
            '不要な文字の除去
            searchText = searchText.Replace(vbCrLf, " ")
            searchText = searchText.Replace(vbTab, " ")
            ' Line breaks, tabs, ASCII commas and "、" become spaces, so the search site receives
            ' plain space-separated words before URL encoding.
            searchText = searchText.Replace(","c, " "c)
            searchText = searchText.Replace("、"c, " "c)
            url &= System.Web.HttpUtility.UrlEncode(searchText)
            Call TreeSearchEngine.PrepareWindowFocus(1)
            idx = WindowApi.StartProcess(url, "", "")
            Call StartPolling()
        End If
    End Sub
    ''' <summary>
    ''' Drops everything up to and including the first underscore, then quotes each non-blank
    ''' underscore-separated part, joined by spaces. For example, "file_a b_c" becomes "a b_c" and
    ''' then "\"a b\" \"c\"". A value with no underscore becomes one quoted word, e.g. "name" gives
    ''' "\"name\"", and an empty remainder gives "".
    ''' </summary>
    Private Function QuoteUnderscoreWords(ByVal value As String) As String
        Dim result As String = ""
        Dim idx0 As Integer = value.IndexOf("_"c)
        If idx0 <> -1 Then
            value = value.Substring(idx0 + 1)
        End If
        If value.Length = 0 Then
            Return result
        End If
        Dim parts() As String = value.Split("_"c)
        Dim part As String
        For Each part In parts
            If part.Trim.Length >= 1 Then
                result &= " """ & part.Trim & """"
            End If
        Next
        Return result.Trim
    End Function
    ''' <summary>
    ''' Runs as the File menu opens. It updates captions and availability from the data state, then
    ''' rebuilds the recent submenu from shortcut files in the user's Recent folder.
    ''' </summary>
    Private Sub RefreshRecentFilesMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileMenu.DropDownOpening
        If FolderTree2.GetNodeCount(False) = 0 Then
            Utilities.PendingIndex = -1
        End If
        PrintItem.Visible = (NorveRaFormat.DataText.Length > 0) OrElse (Utilities.Options.IsDirty = 1)
        PrintPreviewItem.Text = If(NorveRaFormat.DataText.Length = 0, "ツリーの新規作成(&T)...", "閉じてツリーの新規作成(&T)...")
        ' The caption changes to the close-and-open form whenever data is loaded, a change is
        ' pending, or the options are dirty.
        SaveItem.Text = If(Utilities.LoadState <> 0 OrElse Utilities.PendingIndex = 1 OrElse Utilities.Options.IsDirty <> 0, "閉じて開く(&P)...", "開く(&P)...")
        SaveAsItem.Enabled = True
        CloseItem.Enabled = True
        ExitItem.Enabled = (Utilities.PendingIndex <> -1)
        Dim path As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Recent)
        Dim fileCount As Integer = -1
        Dim items As System.Windows.Forms.ToolStripItemCollection = SecondaryMenuItem.DropDownItems
        items.Clear()
        Dim id As Integer = 0
        Dim files As System.IO.FileInfo() = Nothing
        ' Any error while reading the Recent folder is ignored. fileCount then stays -1 and the
        ' submenu is hidden.
        Try
            Dim dri As New System.IO.DirectoryInfo(path)
            If Not dri.Exists Then
                fileCount = -1
            Else
                files = dri.GetFiles
                fileCount = files.Length
            End If
        Catch
        End Try
        SecondaryMenuItem.Visible = (fileCount >= 1)
        Dim item As System.Windows.Forms.ToolStripItem
        Dim fileName As String
        Dim caption As String
        If fileCount >= 1 Then
            Dim number As Integer
            For Each file As System.IO.FileInfo In files
                fileName = file.Name
                ' First pass: shortcuts ending ".drb.lnk" get numbered entries. The shortcut named
                ' after the loaded file is skipped while LoadState is nonzero.
                If fileName.ToUpper.EndsWith(".DRB.LNK") AndAlso ((Utilities.LoadState = 0) OrElse ((Utilities.UntitledFileName & ".lnk").ToUpper <> fileName.ToUpper)) Then
                    id += 1
                    ' Accelerators run 1 to 9, and the tenth and later entries all use 0.
                    If id >= 10 Then
                        number = 0
                    Else
                        number = id
                    End If
                    ' Removing the last four characters drops ".lnk", e.g. "tree.drb.lnk" gives
                    ' "&1: tree.drb".
                    caption = "&" & number.ToString & ": " & fileName.Substring(0, fileName.Length - 4)
                    item = items.Add(caption, Nothing, AddressOf OpenRecentFile)
                End If
            Next
        End If
        id = 0
        Dim letterBase As Integer = AscW("A")
        If fileCount >= 1 Then
            For Each file As System.IO.FileInfo In files
                fileName = file.Name
                ' Second pass: shortcuts whose name has no dot before ".lnk" get lettered entries.
                ' The ".drb.lnk" entries from the first pass contain a dot and are never repeated
                ' here.
                If fileName.ToUpper.EndsWith(".LNK") AndAlso (fileName.Substring(0, fileName.Length - 4).IndexOf("."c) = -1) Then
                    ' A separator line is added before the first lettered entry only when numbered
                    ' entries were already added.
                    If id = 0 AndAlso items.Count > 0 Then
                        items.Add("-")
                    End If
                    caption = "&" & ChrW(letterBase + id) & ": " & fileName.Substring(0, fileName.Length - 4)
                    item = items.Add(caption, Nothing, AddressOf OpenRecentFile)
                    id += 1
                    ' Letters run A to Z, and every entry after the 26th also uses Z.
                    If id >= 26 Then
                        '26項目を超える場合
                        id = 25
                    End If
                End If
            Next
        End If
        ' Visibility is set again from the final item count, so a folder with shortcuts that match
        ' neither pass hides the submenu.
        SecondaryMenuItem.Visible = (items.Count > 0)
        items = Nothing
    End Sub
End Class
