' Runs main-form menu commands that open a modal dialog and act on its result: picking a folder,
' rewriting the icon and description codes of a subtree, opening a parent folder or Notepad, and
' search and extract settings. The subtree editors follow one sequence: resolve the selected node
' into TreeExporter.SourceRoot, call BuildClipboardText, show the dialog, edit a copy of
' TreeExporter.OutputText inside TreeExporter.OutputBuilder, then splice the result into
' NorveRaFormat.DataText and rebuild the node with ReplaceTreeNode. Settings go into each dialog
' from TreeSearchEngine fields and are read back into those fields after it closes. Each dialog
' reports its outcome as an integer in its Tag, and 0 means nothing is done.
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " メニュー制御２ "

    ''' <summary>
    ''' Shows the folder picker. Its Tag selects the action: 3 cancels, 2 opens the chosen folder
    ''' directly, and any other value loads or syncs the tree so that the chosen folder becomes the
    ''' selected item.
    ''' </summary>
    Private Sub HandleOpenClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem17.Click
        Dim nForm As New FolderPickerForm
        Dim retValue As Integer
        Dim retName As String

        nForm.TopMost = Me.TopMost
        ' With no data loaded, no default drive is offered. Otherwise the picker starts on the
        ' first letter of RootPath, upper-cased, so "c:\x" gives "C".
        If NorveRaFormat.DataText.Length = 0 Then
            nForm.DefaultDrive = ""
        Else
            nForm.DefaultDrive = RootPath.Substring(0, 1).ToUpper
        End If

        nForm.ShowDialog()
        ' DirectCast needs the dialog to leave a boxed Integer in Tag, or this line throws
        ' InvalidCastException.
        retValue = DirectCast(nForm.Tag, Integer)
        retName = nForm.SelectedFolder
        nForm.Dispose()
        nForm = Nothing

        ' Lets pending window messages run after the dialog closes and before the tree work
        ' starts.
        System.Windows.Forms.Application.DoEvents()
        ' An empty folder name also counts as a cancel.
        If retValue = 3 OrElse retName.Length = 0 Then Exit Sub

        If retValue = 2 Then
            ' フォルダを開く
            OpenObject(retName)

        Else
            ' The name is split at its last separator. For "C:\data\docs" with a backslash
            ' separator the index is 7, giving parent "C:\data" and folder name "docs".
            Dim separatorIndex As Integer = retName.LastIndexOf(NorveRaFormat.DirectorySeparator)

            ' A name with no separator (-1), or one that starts with it (0), has no usable parent,
            ' so the command stops.
            If separatorIndex <= 0 Then Exit Sub

            ' This selection state describes a single folder and no files, and LoadDirectory or
            ' SyncTree below reads it.
            _selectedPath = retName
            ParentFolderPath = retName.Substring(0, separatorIndex)
            IsFolderSelected = 1
            IsFileSelected = 0
            _fileNames = Nothing
            _folderNames = New String() {retName.Substring(separatorIndex + 1)}
            ' Empty DataText means no tree is loaded yet, so a full load is needed rather than a
            ' sync of the existing tree.
            If NorveRaFormat.DataText.Length = 0 Then
                ' 初期ディレクトリーが設定されていない場合
                LoadDirectory(Nothing, Nothing)
            Else
                SyncTree(Nothing, Nothing)
            End If
        End If
    End Sub

#End Region

#Region " メニュー制御３ "

    ' アイコンと説明書式の適用
    Private Sub HandleReplaceIconClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        Dim pSlt As Integer
        Dim selectedCount As Integer
        Dim dummy As Integer
        Dim nForm As IconChangeDialog
        Dim targetNode As TreeNode
        Dim changeFolders, changeFiles As Boolean

        ' Per the state table below, 1 and 2 are single selections in the tree and in the list,
        ' and 3 or more (several items) is rejected.
        pSlt = GetMoveState(selectedCount, pSlt)

        '  0=項目が選択されていない
        '  1=一つの項目が選択されている（ツリービュー）
        '  2=一つの項目が選択されている（リストビュー）
        '  3=複数の項目が選択されている
        If pSlt >= 3 Then Exit Sub

        ' Child node i is taken for list item i, so the list is expected to mirror the selected
        ' node's children in order. The child is then selected in the tree so that later steps see
        ' it as the current node.
        If pSlt = 2 Then
            ' リストビュー中で選択されているなら
            targetNode = TreeSearchEngine.FolderTree.SelectedNode.Nodes(TreeSearchEngine.ItemList.SelectedIndices(0))
            TreeSearchEngine.FolderTree.SelectedNode = targetNode
            TreeSearchEngine.FolderTree.Select()
        Else
            ' ツリービュー中で選択されているなら
            targetNode = TreeSearchEngine.FolderTree.SelectedNode
        End If

        ' SourceRoot is looked up by the node's offset into DataText, which is kept in
        ' NodeTag.Index.
        TreeExporter.SourceRoot = FindNodeByOffset(CType(targetNode.Tag, NodeTag).Index)
        ' A result of 0 ends the command before the dialog is shown.
        If BuildClipboardText(0, 2) = 0 Then Exit Sub

        nForm = New IconChangeDialog
        nForm.TopMost = Me.TopMost
        nForm.ShowDialog()
        pSlt = DirectCast(nForm.Tag, Integer)
        nForm.Dispose()
        nForm = Nothing

        ' Tag 0 is a cancel. The source and target codes are read from TreeSearchEngine after the
        ' dialog closes.
        If pSlt = 0 Then Exit Sub

        ' A folder target of 16 (無変更) or 14 (E, 対象外) leaves the folders alone, as the dialog's
        ' OK rule has it.
        changeFolders = TreeSearchEngine.ItemBlockSize <> 16 AndAlso TreeSearchEngine.ItemBlockSize <> 14
        ' A file target of 16 leaves files alone. Unlike folders, files have no 14 case.
        changeFiles = TreeSearchEngine.PageSize <> 16

        ' A source code equal to its target would rewrite nothing, so that side is skipped.
        If TreeSearchEngine.ColumnOffset = TreeSearchEngine.ItemBlockSize Then changeFolders = False
        If TreeSearchEngine.ScrollPosition = TreeSearchEngine.PageSize Then changeFiles = False

        If changeFolders = False AndAlso changeFiles = False Then Exit Sub

        System.Windows.Forms.Application.DoEvents()
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' A source of 16 matches every record of its kind. Otherwise only one letter matches:
        ' folder codes are lowercase (ChrW(96 + n), so 3 gives "c") and file codes are uppercase
        ' (ChrW(64 + n), so 3 gives "C").
        Dim allFolders As Boolean = TreeSearchEngine.ColumnOffset = 16
        Dim folderBeforeChar As Char = ChrW(96 + TreeSearchEngine.ColumnOffset)
        Dim allFiles As Boolean = TreeSearchEngine.ScrollPosition = 16
        Dim fileBeforeChar As Char = ChrW(64 + TreeSearchEngine.ScrollPosition)

        ' The root record starts at the first separator and its name runs up to the last
        ' terminator before the second separator, or up to that separator when no terminator is
        ' there.
        Dim firstSeparatorPos As Integer = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar)
        Dim secondSeparatorPos As Integer = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, firstSeparatorPos + 1)

        Dim scanPos As Integer = TreeExporter.OutputText.Substring(0, secondSeparatorPos).LastIndexOf(NorveRaFormat.TerminatorChar)

        If scanPos = -1 Then scanPos = secondSeparatorPos

        ' Rebuilds the root record from the separator and the two code characters after it, the
        ' selected node's current text, and everything from the old name's end onward.
        TreeExporter.OutputText = TreeExporter.OutputText.Substring(firstSeparatorPos, 3) & TreeSearchEngine.FolderTree.SelectedNode.Text & TreeExporter.OutputText.Substring(scanPos)
        ' Starts the scan just before the second separator, so the root record's own code is never
        ' rewritten.
        scanPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, 1) - 1

        ' The builder starts as an exact copy and is changed one character at a time, so its
        ' offsets always match OutputText. This lets OutputText be read while the builder is
        ' written.
        TreeExporter.ResetOutputBuilder()
        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText)

        NorveRaFormat.ComputeRangeMarker()

        Dim folderAfterChar As Char = ChrW(96 + TreeSearchEngine.ItemBlockSize)
        Dim fileAfterChar As Char = ChrW(64 + TreeSearchEngine.PageSize)

        ' The loop ends only when the separator found is the last character. The text must
        ' therefore end with a separator, or IndexOf returns -1 and the search starts again from
        ' 0.
        Do
            scanPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, scanPos + 1)
            If scanPos >= TreeExporter.OutputText.Length - 1 Then Exit Do

            ' Each record is laid out as separator, one character, then the code. Codes that
            ' IsBranchCode accepts get the folder settings, and all others get the file settings.
            If NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(scanPos + 2)) Then
                ' A folder whose code is the wildcard character is never changed here, even when
                ' all folders are targeted.
                If changeFolders AndAlso TreeExporter.OutputText.Chars(scanPos + 2) <> TreeExporter.WildcardChar Then
                    If allFolders Then
                        TreeExporter.OutputBuilder.Chars(scanPos + 2) = folderAfterChar
                    Else
                        If TreeExporter.OutputText.Chars(scanPos + 2) = folderBeforeChar Then TreeExporter.OutputBuilder.Chars(scanPos + 2) = folderAfterChar
                    End If
                End If
            Else
                If changeFiles Then
                    If allFiles Then
                        TreeExporter.OutputBuilder.Chars(scanPos + 2) = fileAfterChar
                    Else
                        If TreeExporter.OutputText.Chars(scanPos + 2) = fileBeforeChar Then TreeExporter.OutputBuilder.Chars(scanPos + 2) = fileAfterChar
                    End If
                End If
            End If
        Loop

        ' No character differed, so DataText is left untouched and the pending text is discarded.
        If TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString Then
            Me.Cursor = System.Windows.Forms.Cursors.Default
            MsgBox("データは変更されませんでした", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, _
                    "アイコンと説明のリセット")
            TreeExporter.OutputText = ""
            TreeExporter.ResetOutputBuilder()
        Else
            ' Position 1 corresponds to DataText.Chars(nodeStart). Copying the original character
            ' back keeps that spliced position as it was in DataText.
            TreeExporter.OutputBuilder.Chars(1) = NorveRaFormat.DataText.Chars(CType(TreeExporter.SourceRoot.Tag, NodeTag).Index)

            TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString
            TreeExporter.ResetOutputBuilder()

            Dim nodeStart As Integer = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
            ' ComputeNodeOffset gives the end of the subtree in DataText, and -1 means the subtree
            ' runs to the end of the data.
            Dim nodeEnd As Integer = NorveRaFormat.ComputeNodeOffset(TreeExporter.SourceRoot, nodeStart, dummy, -1)

            If nodeEnd = -1 Then nodeEnd = NorveRaFormat.DataText.Length

            ' Both captures run before the splice, so they see the unmodified data and selection.
            CaptureSelectionLabels()
            CaptureSnapshot()

            ' OutputText.Substring(1) drops the leading separator. Its index 1 lines up with
            ' nodeStart, so the old range from nodeStart to nodeEnd is replaced exactly.
            NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, nodeStart) & TreeExporter.OutputText.Substring(1) & NorveRaFormat.DataText.Substring(nodeEnd)

            ' Counts the characters after the first separator at or beyond index 4, which is
            ' everything after the root record. A 60-character text with that separator at 14
            ' gives 45.
            Dim newLength As Integer = TreeExporter.OutputText.Length - TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, 4) - 1
            TreeExporter.OutputText = ""

            ' The page index is read before ReplaceTreeNode and put back on MainTabs afterwards,
            ' so the user stays on the same tab.
            Dim activePage As Integer = TreeSearchEngine.ActivePageIndex

            ReplaceTreeNode(TreeExporter.SourceRoot, newLength, 1)
            MainTabs.SelectedIndex = activePage

            ' TreeViewの選択状態設定
            TreeSearchEngine.FolderTree.Select()

            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Uses the same select, build, dialog and splice sequence as the icon replacement. The values
    ''' read after ResetDialog closes choose up to two passes: a code rewrite (AddedCount 0 or 2)
    ''' and a removal of text between terminators and separators (AddedCount other than 0).
    ''' </summary>
    Private Sub HandleApplyIconClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        Dim changed As Boolean
        Dim lSltn, startPos, dummy As Integer
        Dim nForm As ResetDialog
        Dim allLevels, keepWild, setIcon, setDesc As Boolean
        Dim descChr, icoChr As Char
        Dim separatorPos, endPos, rmode As Integer
        Dim targetNode As TreeNode

        lSltn = GetMoveState(startPos, lSltn)

        If lSltn >= 3 Then Exit Sub

        If lSltn = 2 Then
            ' リストビュー中で選択されていた場合
            targetNode = TreeSearchEngine.FolderTree.SelectedNode.Nodes(TreeSearchEngine.ItemList.SelectedIndices(0))
            TreeSearchEngine.FolderTree.SelectedNode = targetNode
            TreeSearchEngine.FolderTree.Select()
        Else
            ' ツリービュー中で選択されていた場合
            targetNode = TreeSearchEngine.FolderTree.SelectedNode
        End If

        TreeExporter.SourceRoot = FindNodeByOffset(CType(targetNode.Tag, NodeTag).Index)
        If BuildClipboardText(0, 2) = 0 Then
            Exit Sub
        End If

        nForm = New ResetDialog
        nForm.TopMost = Me.TopMost
        nForm.ShowDialog()
        lSltn = DirectCast(nForm.Tag, Integer)
        nForm.Dispose()
        nForm = Nothing

        If lSltn = 0 Then Exit Sub

        System.Windows.Forms.Application.DoEvents()
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Bit 1 of FoundTotal makes both passes include the root record. Bit 2 allows wildcard
        ' folder codes to be overwritten.
        allLevels = (TreeSearchEngine.FoundTotal And 1) = 1
        rmode = TreeSearchEngine.AddedCount

        startPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar)
        separatorPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, startPos + 1)
        lSltn = TreeExporter.OutputText.Substring(0, separatorPos).LastIndexOf(NorveRaFormat.TerminatorChar)
        If lSltn = -1 Then lSltn = separatorPos
        ' Rebuilds the root record as in the icon replacement, but uses SourceRoot's text instead
        ' of the tree's selected node.
        TreeExporter.OutputText = TreeExporter.OutputText.Substring(startPos, 3) & TreeExporter.SourceRoot.Text & TreeExporter.OutputText.Substring(lSltn)

        If rmode = 0 OrElse rmode = 2 Then
            keepWild = (TreeSearchEngine.FoundTotal And 2) = 2
            ' A value of 16 means no change for that kind. Icons use lowercase codes (ChrW(96 +
            ' n)) on branch records, and descriptions use uppercase codes (ChrW(64 + n)) on all
            ' other records.
            setIcon = TreeSearchEngine.ErrorCount <> 16
            setDesc = TreeSearchEngine.SkipCount <> 16

            TreeExporter.ResetOutputBuilder()
            TreeExporter.OutputBuilder.Append(TreeExporter.OutputText)

            ' Without UseExtendedRanges the builder stays an unchanged copy, so this pass reports
            ' no change.
            If NorveRaFormat.UseExtendedRanges AndAlso (setIcon OrElse setDesc) Then
                NorveRaFormat.ComputeRangeMarker()
                icoChr = ChrW(96 + TreeSearchEngine.ErrorCount)
                descChr = ChrW(64 + TreeSearchEngine.SkipCount)

                lSltn = -1
                ' Starting at -1 makes the first search find the root separator at 0. Starting
                ' just before the second separator skips the root, as in the icon replacement.
                If Not allLevels Then lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, 1) - 1

                Do
                    lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, lSltn + 1)
                    If lSltn >= TreeExporter.OutputText.Length - 1 Then Exit Do

                    If NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(lSltn + 2)) Then
                        If setIcon AndAlso (keepWild OrElse TreeExporter.OutputText.Chars(lSltn + 2) <> TreeExporter.WildcardChar) Then
                            TreeExporter.OutputBuilder.Chars(lSltn + 2) = icoChr
                        End If
                    Else
                        If setDesc Then TreeExporter.OutputBuilder.Chars(lSltn + 2) = descChr
                    End If
                Loop
            End If

            ' The change flag is set here for the code pass and only ever OR-ed afterwards, so the
            ' second pass cannot clear it.
            changed = TreeExporter.OutputText <> TreeExporter.OutputBuilder.ToString
        End If

        If rmode <> 0 Then
            ' In mode 2 the second pass works on the text as the first pass left it. In mode 1 it
            ' works on the freshly built text.
            If rmode = 2 Then TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString
            TreeExporter.ResetOutputBuilder()

            lSltn = 0
            startPos = 0
            If Not allLevels Then lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, 1)
            ' When the root is excluded, the terminator search starts at the second separator, so
            ' the root record is copied whole.
            lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, lSltn)

            ' Each kept section runs from startPos up to a terminator. The text from that
            ' terminator up to the next separator is dropped. A later separator must follow every
            ' terminator, or the next IndexOf gets a start of -1.
            If TreeSearchEngine.ViewKind = 3 Then
                Do
                    If lSltn = -1 Then
                        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(startPos))
                        Exit Do
                    End If
                    TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(startPos, lSltn - startPos))
                    startPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, lSltn)
                    lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, startPos)
                Loop
            ElseIf TreeSearchEngine.ViewKind = 1 Then
                ' Only branch records lose their trailing text. For other records the search moves
                ' on to the next terminator, and startPos stays where it is so that they are
                ' copied whole later.
                Do
                    If lSltn = -1 Then
                        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(startPos))
                        Exit Do
                    End If
                    ' The record that owns this terminator starts at the last separator before it,
                    ' and its code sits two characters after that separator.
                    separatorPos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.SeparatorChar, lSltn)
                    If NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(separatorPos + 2)) Then
                        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(startPos, lSltn - startPos))
                        startPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, lSltn)
                        lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, startPos)
                    Else
                        lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, lSltn + 1)
                    End If
                Loop
            Else
                ' This is the mirror of the branch-only loop: non-branch records are trimmed and
                ' branch records are copied whole.
                Do
                    If lSltn = -1 Then
                        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(startPos))
                        Exit Do
                    End If
                    separatorPos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.SeparatorChar, lSltn)
                    If NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(separatorPos + 2)) Then
                        lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, lSltn + 1)
                    Else
                        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(startPos, lSltn - startPos))
                        startPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, lSltn)
                        lSltn = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, startPos)
                    End If
                Loop
            End If

            changed = changed OrElse TreeExporter.OutputText <> TreeExporter.OutputBuilder.ToString
        End If

        If Not changed Then
            Me.Cursor = System.Windows.Forms.Cursors.Default
            MsgBox("データは変更されませんでした", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, _
                    "アイコンと説明のリセット")
            TreeExporter.OutputText = ""
            TreeExporter.ResetOutputBuilder()
        Else
            ' As in the icon replacement, position 1 gets back the DataText character at the
            ' node's offset before the splice.
            TreeExporter.OutputBuilder.Chars(1) = NorveRaFormat.DataText.Chars(CType(TreeExporter.SourceRoot.Tag, NodeTag).Index)
            TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString
            TreeExporter.ResetOutputBuilder()

            lSltn = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
            endPos = NorveRaFormat.ComputeNodeOffset(TreeExporter.SourceRoot, lSltn, dummy, -1)
            If endPos = -1 Then endPos = NorveRaFormat.DataText.Length

            CaptureSelectionLabels()
            CaptureSnapshot()

            NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, lSltn) & TreeExporter.OutputText.Substring(1) & NorveRaFormat.DataText.Substring(endPos)

            ' startPos and lSltn are reused here for the new length and for the saved tab index.
            startPos = TreeExporter.OutputText.Length - TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, 4) - 1
            TreeExporter.OutputText = ""

            lSltn = TreeSearchEngine.ActivePageIndex
            ReplaceTreeNode(TreeExporter.SourceRoot, startPos, 1)
            MainTabs.SelectedIndex = lSltn

            ' TreeViewの選択状態設定
            TreeSearchEngine.FolderTree.Select()

            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Each view-mode item only passes its index, 0, 1 or 2, to MoveSelectedItems.
    ''' </summary>
    Private Sub HandleFirstViewModeClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem21.Click
        MoveSelectedItems(0)
    End Sub

    Private Sub HandleSecondViewModeClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem22.Click
        MoveSelectedItems(1)
    End Sub

    Private Sub HandleThirdViewModeClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem23.Click
        MoveSelectedItems(2)
    End Sub

    ''' <summary>
    ''' Back, home and forward differ only in the negative first argument passed to JumpToPath.
    ''' </summary>
    Public Sub HandleNavigateBackClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem24.Click
        JumpToPath(-1, 0, "")
    End Sub

    Public Sub HandleNavigateHomeClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem25.Click
        JumpToPath(-3, 0, "")
    End Sub

    ''' <summary>
    ''' Mode 0 opens the target folder itself, and mode 1 opens its parent. Focus on the tree gives
    ''' mode 1. A single list item whose text ExpandDrivePath changes gives mode 1 on that item. Any
    ''' other list case opens the selected node's own folder.
    ''' </summary>
    Private Sub OpenParentFolderClicked()
        Dim mode As Integer
        Dim dirInfo As DirectoryInfo
        Dim target, itemText, expanded As String

        If TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then Exit Sub

        ' The second argument is True when any page other than the first is active.
        target = BuildNodePath(TreeSearchEngine.FolderTree.SelectedNode, TreeSearchEngine.ActivePageIndex >= 1)
        target = ExpandDrivePath(target)
        mode = 0

        If GetActiveControl() Is TreeSearchEngine.ItemList Then
            If TreeSearchEngine.ItemList.SelectedItems.Count = 1 Then
                itemText = TreeSearchEngine.ItemList.SelectedItems(0).Text
                expanded = ExpandDrivePath(itemText)
                If expanded <> itemText Then
                    target = expanded
                    mode = 1
                End If
            End If
        Else
            mode = 1
        End If

        Try
            dirInfo = New DirectoryInfo(target)
            ' DirectoryInfo.Parent is Nothing for a root such as "C:\", and that case is reported
            ' as having no parent.
            If mode = 1 Then dirInfo = dirInfo.Parent

            ' A parent that is missing is reported as the folder that does not exist: switching to
            ' mode 0 selects that message. A root keeps mode 1 and its own message.
            If dirInfo Is Nothing OrElse Not dirInfo.Exists Then
                If mode = 1 Then
                    If dirInfo IsNot Nothing Then
                        target = dirInfo.FullName
                        mode = 0
                    Else
                        target = "'" & target & "'の親フォルダは存在しません"
                    End If
                End If
                If mode = 0 Then target = "オブジェクトの親フォルダ" & vbCrLf & "'" & target & "'は実在しません"
                MsgBox(target, MsgBoxStyle.Information, "オブジェクトの親フォルダを開く")
                Exit Sub
            End If

            OpenObject(dirInfo.FullName)
        Catch ex As Exception
            Utilities.ShowException(ex)
        End Try
    End Sub

    Private Sub OpenInNotepadClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem26.Click
        Dim ret As Integer
        Dim msg, exeName, workDir As String
        ' The selection text is resolved before the ExportDepth check, so it is computed even when
        ' the command then does nothing.
        Dim target As String = ResolveSelectionText()

        If TreeExporter.ExportDepth <> 1 Then Exit Sub

        exeName = "NOTEPAD.EXE"
        workDir = Nothing
        ' GetParentDirectory also returns the working directory. A result of 0 or less is reported
        ' as missing, only 2 launches Notepad, and other positive results end the command
        ' silently.
        ret = Utilities.GetParentDirectory(target, workDir)

        If ret <= 0 Then
            Utilities.ShowErrorTitled(target & vbCrLf & "上記のオブジェクトは実在していません。", "ファイルをメモ帳で開く")
        Else
            If ret <> 2 Then Exit Sub

            TreeSearchEngine.PrepareWindowFocus(1)
            ' The path is quoted so that a path containing spaces reaches Notepad as one argument.
            ret = WindowApi.StartProcess(exeName, """" & target & """", workDir)
            StartPolling()

            ' A return of 32 or less is treated as a failed launch: PendingActivation is reset to
            ' 0 and an error is shown.
            If ret <= 32 Then
                TreeSearchEngine.PendingActivation = 0
                msg = exeName & "の実行ファイルを使って" & vbCrLf & target & vbCrLf & "を実行することができませんでした。"
                Utilities.ShowErrorTitled(msg, "")
            End If
        End If
    End Sub

    Public Sub HandleNavigateForwardClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem27.Click
        JumpToPath(-2, 0, "")
    End Sub

    ''' <summary>
    ''' The search dialog opens only when a results page is active (index 3 or more) or a tree node
    ''' is selected.
    ''' </summary>
    Public Sub ShowOptionsClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem182.Click
        Dim onMain As Boolean
        Dim nForm As SearchForm
        Dim ret, dotPos As Integer

        If Not (TreeSearchEngine.ActivePageIndex >= 3 OrElse Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode)) Then Exit Sub

        nForm = New SearchForm
        onMain = TreeSearchEngine.ActivePageIndex >= 3
        nForm.TopMost = Me.TopMost

        ' Values of SearchTarget outside 0 to 5 are shown as the description search.
        Select Case TreeSearchEngine.SearchTarget
            Case 0
                nForm.TreeFolderRadio.Checked = True
            Case 1
                nForm.FolderRadio.Checked = True
            Case 2
                nForm.FileRadio.Checked = True
            Case 3
                nForm.FolderAndFileRadio.Checked = True
            Case 4
                nForm.ExtensionRadio.Checked = True
            Case 5
                nForm.DescriptionRadio.Checked = True
            Case Else
                nForm.DescriptionRadio.Checked = True
        End Select

        nForm.WholeWordCheck.Checked = TreeSearchEngine.MatchWholeWord
        nForm.GoToTreeDescCheck.Checked = TreeSearchEngine.SelectionMode = 1
        nForm.FileOrderCheck.Checked = TreeSearchEngine.IsFiltered
        ' SearchFlags is a bit set: 1 for case sensitive, 2 for exact match and 4 for extension
        ' included.
        nForm.CaseSensitiveCheck.Checked = (TreeSearchEngine.SearchFlags And 1) = 1
        nForm.ExactMatchCheck.Checked = (TreeSearchEngine.SearchFlags And 2) = 2
        nForm.IncludeExtensionCheck.Checked = (TreeSearchEngine.SearchFlags And 4) = 4
        nForm.ReorganizeNodesCheck.Checked = TreeSearchEngine.InitialPageIndex = 1
        nForm.TargetComboBox.SelectedIndex = TreeSearchEngine.TraversalPhase

        ' On a results page only the description search is offered, and SearchMethod is forced to
        ' 0 before the dialog opens.
        If onMain Then
            nForm.DescriptionRadio.Checked = True
            nForm.SearchTargetGroup.Enabled = False
            TreeSearchEngine.SearchMethod = 0
        End If

        nForm.ShowDialog()
        ret = CInt(nForm.Tag)

        ' The dialog's settings are saved even when it was cancelled. Only the search itself
        ' depends on the Tag.
        TreeSearchEngine.MatchWholeWord = nForm.WholeWordCheck.Checked
        TreeSearchEngine.IsFiltered = nForm.FileOrderCheck.Checked

        If nForm.GoToTreeDescCheck.Checked Then
            TreeSearchEngine.SelectionMode = 1
        Else
            TreeSearchEngine.SelectionMode = 0
        End If

        ' SearchFlags is rebuilt from 0, so bits not shown in the dialog are cleared. Case
        ' sensitive plus extension gives 1 + 4 = 5.
        If nForm.CaseSensitiveCheck.Checked Then
            TreeSearchEngine.SearchFlags = 1
        Else
            TreeSearchEngine.SearchFlags = 0
        End If
        If nForm.ExactMatchCheck.Checked Then TreeSearchEngine.SearchFlags = TreeSearchEngine.SearchFlags + 2
        If nForm.IncludeExtensionCheck.Checked Then TreeSearchEngine.SearchFlags = TreeSearchEngine.SearchFlags + 4

        If nForm.ReorganizeNodesCheck.Checked Then
            TreeSearchEngine.InitialPageIndex = 1
        Else
            TreeSearchEngine.InitialPageIndex = 0
        End If

        If TreeSearchEngine.SearchMethod = 1 Then TreeSearchEngine.ParseFilterIconCodes(TreeSearchEngine.IconCodeChars)

        If nForm.TreeFolderRadio.Checked Then
            TreeSearchEngine.SearchTarget = 0
        ElseIf nForm.FolderRadio.Checked Then
            TreeSearchEngine.SearchTarget = 1
        ElseIf nForm.FileRadio.Checked Then
            TreeSearchEngine.SearchTarget = 2
        ElseIf nForm.FolderAndFileRadio.Checked Then
            TreeSearchEngine.SearchTarget = 3
        ElseIf nForm.ExtensionRadio.Checked Then
            TreeSearchEngine.SearchTarget = 4
        ElseIf nForm.DescriptionRadio.Checked Then
            TreeSearchEngine.SearchTarget = 5
        Else
            TreeSearchEngine.SearchTarget = 5
        End If

        TreeSearchEngine.TraversalPhase = nForm.TargetComboBox.SelectedIndex
        nForm.Close()
        nForm.Dispose()
        nForm = Nothing

        ' Extension and description searches (4 and 5) always use text matching, so method 0 takes
        ' effect even if the dialog set another method.
        If TreeSearchEngine.SearchTarget >= 4 Then TreeSearchEngine.SearchMethod = 0

        ' Method 1 leaves SearchPattern as it was. Its codes go through ParseFilterIconCodes
        ' instead.
        If TreeSearchEngine.SearchMethod = 0 Then
            TreeSearchEngine.SearchPattern = TreeSearchEngine.TextSearchInput
        ElseIf TreeSearchEngine.SearchMethod = 2 Then
            TreeSearchEngine.SearchPattern = TreeSearchEngine.LikePatternInput
        End If

        Me.Select()

        If ret = 0 Then Exit Sub

        ' An empty input for the active method cancels the search, after the settings have already
        ' been saved.
        If (TreeSearchEngine.SearchMethod = 0 AndAlso TreeSearchEngine.TextSearchInput.Length = 0) OrElse _
           (TreeSearchEngine.SearchMethod = 1 AndAlso TreeSearchEngine.IconCodeChars.Length = 0) OrElse _
           (TreeSearchEngine.SearchMethod = 2 AndAlso TreeSearchEngine.LikePatternInput.Length = 0) Then
            Exit Sub
        End If

        System.Windows.Forms.Application.DoEvents()

        ' An extension search keeps only the text after the last dot, so "a.txt" becomes "txt" and
        ' "txt" stays as it is. A pattern ending in a dot, such as "a.", clears the pattern and
        ' stops.
        If TreeSearchEngine.SearchTarget = 4 Then
            dotPos = TreeSearchEngine.SearchPattern.LastIndexOf(".")
            If dotPos = TreeSearchEngine.SearchPattern.Length - 1 Then
                TreeSearchEngine.SearchPattern = ""
                Exit Sub
            End If
            If dotPos >= 0 Then TreeSearchEngine.SearchPattern = TreeSearchEngine.SearchPattern.Substring(dotPos + 1)
        End If

        ' The dialog's Tag is passed on as the search mode.
        TreeSearchEngine.RunSearch(ret)
    End Sub

    Private Sub HandleDisplayMode4Clicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem192.Click
        TreeSearchEngine.RunSearch(4)
    End Sub

    Private Sub HandleDisplayMode3Clicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem202.Click
        TreeSearchEngine.RunSearch(3)
    End Sub

    ''' <summary>
    ''' Modes 1 and 2 run only when CanRunCommand allows them. Modes 3 and 4 run unconditionally.
    ''' </summary>
    Private Sub HandleDisplayMode1Clicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem212.Click
        If CanRunCommand(0) Then TreeSearchEngine.RunSearch(1)
    End Sub

    Private Sub HandleDisplayMode2Clicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem222.Click
        If CanRunCommand(1) Then TreeSearchEngine.RunSearch(2)
    End Sub

    ''' <summary>
    ''' hasNode is True only when a node is selected and the input for the current SearchMethod is
    ''' not empty. onMain is True only on a results page with description search and a non-empty
    ''' pattern.
    ''' </summary>
    Private Function CanRunCommand(ByVal kind As Integer) As Boolean
        Dim hasNode As Boolean = Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode)
        Dim onMain As Boolean = TreeSearchEngine.ActivePageIndex >= 3

        If hasNode Then
            hasNode = (TreeSearchEngine.SearchMethod = 0 AndAlso TreeSearchEngine.TextSearchInput.Length > 0) OrElse _
                      (TreeSearchEngine.SearchMethod = 1 AndAlso TreeSearchEngine.IconCodeChars.Length > 0) OrElse _
                      (TreeSearchEngine.SearchMethod = 2 AndAlso TreeSearchEngine.LikePatternInput.Length > 0)
        End If

        If onMain Then
            onMain = TreeSearchEngine.SearchTarget = 5 AndAlso TreeSearchEngine.SearchPattern.Length > 0
        End If

        ' Kind 0 also needs a next node in preorder, and kind 1 needs a parent node. A description
        ' search or onMain allows either kind anyway. For example, a root node with a file search
        ' allows neither kind unless onMain is True. Other kinds are always refused.
        If kind = 0 Then
            Return (hasNode AndAlso Not IsNothing(NorveRaFormat.GetNextPreorderNode(TreeSearchEngine.FolderTree.SelectedNode))) OrElse _
                   (hasNode AndAlso TreeSearchEngine.SearchTarget = 5) OrElse onMain
        ElseIf kind = 1 Then
            Return (hasNode AndAlso Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode.Parent)) OrElse _
                   (hasNode AndAlso TreeSearchEngine.SearchTarget = 5) OrElse onMain
        Else
            Return False
        End If
    End Function

    Private Sub HandleFindClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem232.Click
        Dim ret As Integer
        Dim nForm As ExtractForm
        Dim dummy As Integer

        ' ToolButton24 being enabled acts as the guard for every extract command.
        If Not ToolButton24.Enabled Then Exit Sub

        RefreshSelection()
        TreeSearchEngine.FolderTree.Select()
        If BuildClipboardText(0, 2) = 0 Then Exit Sub

        nForm = New ExtractForm
        nForm.TopMost = Me.TopMost
        nForm.KindIndex = TreeSearchEngine.ExtractPhase
        nForm.TargetIndex = TreeSearchEngine.IconFilterMode
        nForm.OptionFlags = TreeSearchEngine.ExtractOptions
        nForm.TargetTextBox.Text = TreeSearchEngine.CurrentFilterSpec
        ' RootPassMode is cleared first, so the overwrite option counts only when it is ticked in
        ' this dialog. That box is enabled only for GetMoveState results of 1 or less.
        TreeSearchEngine.RootPassMode = 0
        nForm.OverwriteCheckBox.Checked = False
        nForm.OverwriteCheckBox.Enabled = GetMoveState(ret, dummy) <= 1
        nForm.ShowDialog()
        ret = CInt(nForm.Tag)

        TreeSearchEngine.ExtractPhase = nForm.KindIndex
        TreeSearchEngine.IconFilterMode = nForm.TargetIndex
        ' ExtractOptions is rebuilt as a bit set: 1 for case sensitive, 2 for all files in folder
        ' mode and 4 for all files in file mode.
        TreeSearchEngine.ExtractOptions = CInt(IIf(nForm.CaseSensitiveCheckBox.Checked, 1, 0)) + CInt(IIf(nForm.AllFilesInFolderModeCheckBox.Checked, 2, 0)) + CInt(IIf(nForm.AllFilesInFileModeCheckBox.Checked, 4, 0))
        TreeSearchEngine.CurrentFilterSpec = nForm.TargetTextBox.Text
        TreeSearchEngine.ExtractStage = CInt(IIf(nForm.AndModeCheckBox.Checked, 1, 0))
        TreeSearchEngine.NoDotExtension = CInt(IIf(nForm.IncludeExtensionCheckBox.Checked, 1, 0))
        TreeSearchEngine.NegateFilter = CInt(IIf(nForm.ExactNameCheckBox.Checked, 1, 0))
        TreeSearchEngine.KeepMatchesOnly = CInt(IIf(nForm.SkipEmptyFolderCheckBox.Checked, 1, 0))
        TreeSearchEngine.RootPassMode = CInt(IIf(nForm.OverwriteCheckBox.Checked, 1, 0))
        nForm.Dispose()
        nForm = Nothing

        ' A cancel discards the text prepared by BuildClipboardText. Tag 1 runs a normal match,
        ' and any other non-zero Tag runs an inverted match.
        If ret = 0 Then
            TreeExporter.OutputText = ""
        Else
            If ret = 1 Then
                TreeSearchEngine.InvertMatch = 0
            Else
                TreeSearchEngine.InvertMatch = 1
            End If
            TreeSearchEngine.ExtractMatchingLines()
        End If
    End Sub

    Private Sub HandleSortSettingsClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem242.Click
        Dim ret, savedKeep As Integer
        Dim nForm As SpecialExtractDialog
        Dim dummy As Integer

        If Not ToolButton24.Enabled Then Exit Sub

        RefreshSelection()
        TreeSearchEngine.FolderTree.Select()
        If BuildClipboardText(0, 2) = 0 Then Exit Sub

        nForm = New SpecialExtractDialog
        nForm.TopMost = Me.TopMost
        nForm.SelectedMode = TreeSearchEngine.ExtractMode
        nForm.ExtractOptions = TreeSearchEngine.ExtractCount
        TreeSearchEngine.RootPassMode = 0
        nForm.OverwriteTreeCheck.Checked = False
        nForm.OverwriteTreeCheck.Enabled = GetMoveState(ret, dummy) <= 1
        nForm.ShowDialog()
        ret = CInt(nForm.Tag)

        TreeSearchEngine.ExtractMode = nForm.SelectedMode
        ' ExtractCount uses only bits 2 and 4. It is kept apart from ExtractOptions, so this
        ' dialog does not change the Find dialog's saved options.
        TreeSearchEngine.ExtractCount = CInt(IIf(nForm.ExtractAllInFolderCheck.Checked, 2, 0)) + CInt(IIf(nForm.ExtractAllFilesCheck.Checked, 4, 0))
        TreeSearchEngine.ReplaceEnabled = CInt(IIf(nForm.SkipEmptyFoldersCheck.Checked, 1, 0))
        TreeSearchEngine.RootPassMode = CInt(IIf(nForm.OverwriteTreeCheck.Checked, 1, 0))
        nForm.Dispose()
        nForm = Nothing

        If ret = 0 Then
            TreeExporter.OutputText = ""
        Else
            If ret = 1 Then
                TreeSearchEngine.InvertMatch = 0
            Else
                TreeSearchEngine.InvertMatch = 1
            End If
            ' ApplyExtractMode reads ExtractOptions and KeepMatchesOnly. Those fields are swapped
            ' for this dialog's values during the call and then restored, and ret holds the saved
            ' ExtractOptions.
            ret = TreeSearchEngine.ExtractOptions
            savedKeep = TreeSearchEngine.KeepMatchesOnly
            TreeSearchEngine.ExtractOptions = TreeSearchEngine.ExtractCount
            TreeSearchEngine.KeepMatchesOnly = TreeSearchEngine.ReplaceEnabled
            TreeSearchEngine.ApplyExtractMode()
            TreeSearchEngine.ExtractOptions = ret
            TreeSearchEngine.KeepMatchesOnly = savedKeep
        End If
    End Sub

    Private Sub HandleFilterSettingsClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MenuItem252.Click
        Dim ret, savedKeep As Integer
        Dim nForm As ExtractLikeForm
        Dim dummy As Integer

        If Not ToolButton24.Enabled Then Exit Sub

        RefreshSelection()
        TreeSearchEngine.FolderTree.Select()
        If BuildClipboardText(0, 2) = 0 Then Exit Sub

        nForm = New ExtractLikeForm
        nForm.TopMost = Me.TopMost
        nForm._selectedMode = TreeSearchEngine.LikeKind
        nForm._fileOptions = TreeSearchEngine.ChooseCount
        nForm._folderOptions = TreeSearchEngine.CompareFlags
        nForm.TargetTextBox.Text = TreeSearchEngine.LikeInput
        TreeSearchEngine.RootPassMode = 0
        nForm.OverwriteCheck.Checked = False
        nForm.OverwriteCheck.Enabled = GetMoveState(ret, dummy) <= 1
        nForm.ShowDialog()
        ret = CInt(nForm.Tag)

        TreeSearchEngine.LikeKind = nForm._selectedMode
        TreeSearchEngine.LikeInput = nForm.TargetTextBox.Text
        TreeSearchEngine.ChooseCount = CInt(IIf(nForm.FolderCheck.Checked, 2, 0)) + CInt(IIf(nForm.FileCheck.Checked, 4, 0))
        ' CompareFlags is a bit set: 1 for the capitalisation option and 2 for the extension
        ' option. It is not swapped into the shared fields below.
        TreeSearchEngine.CompareFlags = CInt(IIf(nForm.CapCheck.Checked, 1, 0)) + CInt(IIf(nForm.ExtCheck.Checked, 2, 0))
        TreeSearchEngine.OutputMode = CInt(IIf(nForm.EmptyCheck.Checked, 1, 0))
        TreeSearchEngine.RootPassMode = CInt(IIf(nForm.OverwriteCheck.Checked, 1, 0))
        nForm.Dispose()
        nForm = Nothing

        If ret = 0 Then
            TreeExporter.OutputText = ""
        Else
            If ret = 1 Then
                TreeSearchEngine.InvertMatch = 0
            Else
                TreeSearchEngine.InvertMatch = 1
            End If
            ' The same swap as in the sort settings: ChooseCount and OutputMode stand in for
            ' ExtractOptions and KeepMatchesOnly only while ExtractByLikePattern runs.
            ret = TreeSearchEngine.ExtractOptions
            savedKeep = TreeSearchEngine.KeepMatchesOnly
            TreeSearchEngine.ExtractOptions = TreeSearchEngine.ChooseCount
            TreeSearchEngine.KeepMatchesOnly = TreeSearchEngine.OutputMode
            TreeSearchEngine.ExtractByLikePattern()
            TreeSearchEngine.ExtractOptions = ret
            TreeSearchEngine.KeepMatchesOnly = savedKeep
        End If
    End Sub

End Class
