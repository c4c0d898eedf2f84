' Manages the root path of a folder-tree document held as text in NorveRaFormat.DataText: it
' checks names for new nodes, turns node data back into folder paths, and rewrites the data when
' the root moves to a selected folder, a parent folder or a typed path. Each rewrite follows the
' same order: ConfirmDriveSelection asks about a drive change, CaptureSelectionLabels and
' CaptureSnapshot record the current state, DataText is replaced, and ApplyViewMode rebuilds the
' trees and either keeps the result or clears the data. The expand and collapse handlers share
' _mapFileCount as a guard, so nodes opened or closed by code do not re-run the handlers.
' SetNodeImages picks icons by offsets inside one ImageIndex group.
Option Strict Off
Option Explicit On
Imports System.IO
Partial Public Class MainForm
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Checks a proposed name strTargetPath for a child of tnNode. It builds two upper-case lists
	''' of names, each wrapped in slashes: one of what is on disk in the folder from BuildNodePath
	''' (files when nNextPage is nonzero, subfolders when it is zero), and one of the child node
	''' texts plus the node's own path segments. Checks run in a fixed order, so the first failure
	''' wins: -1 for an unusable name, then -2 for a clash with a node, then -3 for a clash with a
	''' disk entry, and 0 otherwise.
	''' </summary>
	Private Function CheckNodePath(ByVal tnNode As TreeNode, ByVal strTargetPath As String, ByVal nNextPage As Integer) As Integer
		'概要:処理対象ノードのデータをチェックする
		'返り値:エラーコード
		'   0:問題なし
		'  -1:パス名が不正
		'  -2:同名のノードが存在
		'  -3:同名のファイル・フォルダが存在
        Dim fiInfo As FileInfo
        Dim diInfo As DirectoryInfo
		Dim fiFileInfo() As FileInfo
		Dim diDirInfo() As DirectoryInfo
		Dim fiTarget As FileInfo
		Dim tnFolder As TreeNode
		Dim strFolderPath As String
		Dim strData As String

        Dim nCount As Integer
        Dim strWork As String
		Dim nIndex As Integer
        Dim strFolder As String


        strData = "" '次ページ内のパス
        ' Starts at -1 so that a missing folder, or an exception thrown by DirectoryInfo or
        ' GetFiles, leaves strData with no names.
        nCount = -1
        strFolderPath = BuildNodePath(tnNode, True) '次ページ内の処理予定ファイルのパス
		If nNextPage <> 0 Then
			Try
				diInfo = New DirectoryInfo(strFolderPath)
				If Not diInfo.Exists Then
					nCount = -1
				Else
					fiFileInfo = diInfo.GetFiles
					nCount = fiFileInfo.Length
				End If
			Catch
			End Try
			' Names are joined as "/a/b" and then wrapped to "//a/b/". Every name then sits
			' between slashes, and a folder with no entries gives "//".
			If nCount >= 1 Then
				For Each fiInfo In fiFileInfo
					strData = strData & "/" & fiInfo.Name
				Next fiInfo
			End If
			strData = "/" & (strData & "/")
		Else
			Try
				diInfo = New DirectoryInfo(strFolderPath)
				If Not diInfo.Exists Then
					nCount = -1
				Else
					' In the subfolder case the For Each below reuses diInfo as its loop variable.
					' This is harmless because the folder object is no longer needed once the
					' array has been read.
					diDirInfo = diInfo.GetDirectories
					nCount = diDirInfo.Length
				End If
			Catch
			End Try
			If nCount >= 1 Then
				For Each diInfo In diDirInfo
					strData = strData & "/" & diInfo.Name
				Next diInfo
			End If
			strData = "/" & (strData & "/")
		End If

		strFolder = ""

		' Collects the texts of tnNode's direct children as "/c1/c2".
		For Each tnFolder In tnNode.Nodes
			strFolder = strFolder & "/" & tnFolder.Text
		Next tnFolder

		' Adds the "/seg" segments from tnNode's own data, so a name that repeats one of those
		' segments is also reported as a node clash.
		strFolder = strFolder & BuildNodePath(tnNode, 0)

        If strFolder.Length > 0 Then
            strFolder = "/" & (strFolder & "/")
        Else
            ' With no children and no segments the list becomes "//". A target wrapped as "/NAME/"
            ' can never match that.
            strFolder = "//"
        End If


		'Upper Case
		strData = strData.ToUpper()
		' Both lists are upper-cased, and the target is upper-cased at the comparison, so names
		' differing only in letter case count as the same.
		strFolder = strFolder.ToUpper()

        '処理対象ファイルのパスが正しくないケース
		nIndex = 0
        Try
            ' The FileInfo constructor throws for an empty name, for Nothing and for invalid
            ' characters. Any of these returns -1 before the character checks below index into the
            ' string.
            fiTarget = New FileInfo(strTargetPath)
        Catch
            nIndex = -1
        End Try

        If nIndex = -1 Then
            Return nIndex
        End If

        nIndex = -1
        ' A name is also rejected if it ends in a dot, has a colon as its second character (a
        ' drive form), contains either slash, or starts with a dot.
        If strTargetPath.Chars(strTargetPath.Length - 1) = "."c Then
            Return nIndex
        ElseIf strTargetPath.Length >= 2 AndAlso strTargetPath.Chars(1) = ":"c Then
            Return nIndex
        ElseIf (strTargetPath.IndexOf("\") >= 0 OrElse strTargetPath.IndexOf("/") >= 0 OrElse strTargetPath.Chars(0) = "."c) Then
            Return nIndex
        End If

		nIndex = -2
        ' Wrapping the name as "/NAME/" limits the match to whole segments. For example "AB" is
        ' not found in "//ABC/".
        strWork = ("/" & (strTargetPath.ToUpper & "/"))
        If strFolder.IndexOf(strWork) >= 0 Then
            Return nIndex
        End If

		nIndex = -3
        If strData.IndexOf(strWork) >= 0 Then
            Return nIndex
        End If

        nIndex = 0
        Return nIndex

    End Function


	''' <summary>
	''' Reads the node's data starting at the HitCount stored in its NodeTag and returns the text as
	''' "/" plus the entry, cut at TerminatorChar. It returns "" when the node is Nothing, when
	''' nKind is 1 and there is no parent, or when HitCount is 0 or less.
	''' </summary>
	Private Function BuildNodePath(ByVal tnNode As TreeNode, ByVal nKind As Integer) As String
		'概要:指定ノードのデータからフォルダパスを取得する
        '引数:tnNode:ターゲットノード
        '    nKind:対象範囲指定
        '          0-指定ノードのデータから取得
        '          1-指定ノードの親ノードのデータから取得
        Dim nIndex As Integer
        Dim strFolder As String
        Dim strWork As String
        Dim nPosition As Integer
        Dim nConnect As Integer
        Dim nDataPosi As Integer

        If tnNode Is Nothing Then
            BuildNodePath = ""
            Exit Function
        End If
		If nKind = 1 Then
			tnNode = tnNode.Parent
			If tnNode Is Nothing Then
				BuildNodePath = ""
				Exit Function
			End If
		End If

        strFolder = ""
        ' HitCount is read as an offset into DataText, so Tag must hold a NodeTag. Any other Tag
        ' makes the CType call throw.
        nIndex = CType(tnNode.Tag, NodeTag).HitCount
        If nIndex > 0 Then
            Do
                nPosition = nIndex
                ' Stops before reading when the offset is the last character of DataText or beyond
                ' it.
                If (NorveRaFormat.DataText.Length <= nIndex + 1) Then
                    Exit Do
                End If
                strWork = NorveRaFormat.ReadNodeEntryNoTerm(nIndex)
                nConnect = strWork.IndexOf(NorveRaFormat.TerminatorChar)
                If nConnect <> -1 Then
                    strWork = strWork.Substring(0, nConnect)
                End If
                strFolder = strFolder & "/" & strWork
                nDataPosi = 0
                ' The character at the current offset ends the walk when it is CloseMarkerChar or
                ' DashMarkerChar.
                If NorveRaFormat.DataText.Chars(nPosition) = NorveRaFormat.CloseMarkerChar Then
                    nDataPosi = 1
                ElseIf NorveRaFormat.DataText.Chars(nPosition) = NorveRaFormat.DashMarkerChar Then
                    nDataPosi = 1
                End If
                If nDataPosi <> 0 Then
                    Exit Do
                End If
                If nIndex = 0 Then ' end of node data.
                    Exit Do
                End If
            Loop
        End If

        Return strFolder
    End Function


    ''' <summary>
    ''' Lets the user pick how the root path is set on open: option 1, 2 or 3, with the current
    ''' choice stored as a digit character in HeaderBuffer(0). Option 1 only takes a snapshot and
    ''' stores "1". Options 2 and 3 compute a status with ComposeStatus. When that status is not 3
    ''' and LoadState is nonzero, a RootOpenForm asks whether to start an untitled document (1) or
    ''' reload from TreeExporter.OutputText (2).
    ''' </summary>
    Private Sub ShowDocumentPathDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ZoomInItem.Click
        '概要:オープン時のルートパス設定
        '
        Dim frmOpenPath As OpenPathForm
        Dim cMode As Char
        Dim nIndex As Integer
        Dim nStatus As Integer
        Dim nResult As Integer
        Dim nSelect As Integer
        Dim strMessage As String
        Dim frmRootOpen As RootOpenForm

        ' Nothing is done when FolderTree2 has no top-level nodes.
        If FolderTree2.GetNodeCount(False) = 0 Then
            Exit Sub
        End If

        frmOpenPath = New OpenPathForm
        With frmOpenPath
            .TopMost = Me.TopMost
            nIndex = Integer.Parse(CStr(NorveRaFormat.HeaderBuffer(0)))
            ' A stored digit outside 1..3 shows as option 1 in the dialog.
            If nIndex <= 0 OrElse nIndex >= 4 Then
                nIndex = 1
            End If
            .SelectedOption = nIndex
            .PathTextBox.Text = RootPath
            ' On Cancel the form is disposed and nothing changes. Otherwise the option is read
            ' before Dispose.
            If frmOpenPath.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                frmOpenPath.Dispose()
                Exit Sub
            End If
            nResult = .GetSelectedOption()
            frmOpenPath.Dispose()
        End With

        If nResult = 1 Then
            CaptureSnapshot()
            Utilities.PendingIndex = 1
            NorveRaFormat.HeaderBuffer(0) = "1"c
        Else
            If nResult = 2 Then
                cMode = "2"c
            Else
                cMode = "3"c
            End If
            nStatus = Utilities.ComposeStatus(nResult, "", 0)
            strMessage = "オープン時のルートパスを現在の" & _
                "ドキュメントファイルのパスに合わせて変更しました。"

            If nStatus <> 3 AndAlso Utilities.LoadState <> 0 Then

                frmRootOpen = New RootOpenForm
                With frmRootOpen
                    .TopMost = Me.TopMost
                    .Mode = nResult
                    .ShowDialog()
                    nSelect = CInt(.Tag)
                    .Dispose()
                End With

                If nSelect = 1 Then
                    TreeSearchEngine.FolderTree.Select()
                    ' Choice 1 asks to save changes first. If PromptToSaveChanges returns 0, the
                    ' method returns and skips the OutputText reset at the end.
                    If PromptToSaveChanges(110) = 0 Then
                        Return
                    End If
                End If
                If nResult = 2 Then
                    If nSelect = 1 Then
                        ' Starts an untitled document: clears NoteText, stores the new mode
                        ' character and marks the document unmodified.
                        Utilities.UntitledFileName = "NorveRa(無題)"
                        TreeExporter.NoteText = ""
                        Utilities.PendingIndex = 1
                        NorveRaFormat.HeaderBuffer(0) = cMode
                        SetDirtyState(False)
                    ElseIf nSelect = 2 Then
                        CaptureSnapshot()
                        Utilities.PendingIndex = 1
                        NorveRaFormat.HeaderBuffer(0) = cMode
                        ' Loads the exported text as the document data and rebuilds both trees
                        ' from it.
                        NorveRaFormat.DataText = TreeExporter.OutputText
                        RebuildTrees()
                        ' The new data stays only when the rebuild left SpareFlagA at 0 and the
                        ' user answers yes (ConfirmYesNo returns 1). AndAlso skips the question
                        ' when SpareFlagA is set. Every other outcome empties DataText and
                        ' refreshes.
                        If Not (NorveRaFormat.SpareFlagA = 0 AndAlso Utilities.ConfirmYesNo(strMessage, "") = 1) Then
                            NorveRaFormat.DataText = ""
                            OnRefreshRequested(Nothing, Nothing)
                        End If
                    End If
                Else
                    If nSelect = 1 Then
                        Utilities.UntitledFileName = "NorveRa(無題)"
                        TreeExporter.NoteText = ""
                        Utilities.PendingIndex = 1
                        NorveRaFormat.HeaderBuffer(0) = cMode
                        SetDirtyState(False)
                    ElseIf nSelect = 2 Then
                        CaptureSnapshot()
                        Utilities.PendingIndex = 1
                        NorveRaFormat.HeaderBuffer(0) = cMode
                        NorveRaFormat.DataText = TreeExporter.OutputText
                        RebuildTrees()
                        If Not (NorveRaFormat.SpareFlagA = 0 AndAlso Utilities.ConfirmYesNo(strMessage, "") = 1) Then
                            NorveRaFormat.DataText = ""
                            OnRefreshRequested(Nothing, Nothing)
                        End If
                    End If
                End If

            Else
                ' When no dialog is needed, only the new mode character is stored.
                Utilities.PendingIndex = 1
                NorveRaFormat.HeaderBuffer(0) = cMode
            End If
            ' Clears the exported text on each path through this branch except the early Return
            ' after a cancelled save.
            TreeExporter.OutputText = ""
        End If

    End Sub

    ''' <summary>
    ''' Makes the folder node TreeExporter.SourceRoot the new root and keeps only its part of the
    ''' data. It does nothing while ExportDepth is nonzero or when SourceRoot is already a top-level
    ''' node.
    ''' </summary>
    Private Sub SetSelectedAsRoot(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ToolbarItem.Click
        '概要:選択フォルダをルートノードに変更
        '
        Dim nStart As Integer
        Dim strSelection As String = ResolveSelectionText()
        Dim nDataIndex As Integer
        Dim nOffset As Integer
        Dim nLength As Integer
        Dim nDrive As Integer

        If TreeExporter.ExportDepth <> 0 Then
            Exit Sub
        End If
        If TreeExporter.SourceRoot.Parent Is Nothing Then
            Exit Sub
        End If
        If TreeExporter.SourceRoot.Text.IndexOf(NorveRaFormat.DirectorySeparator) <> -1 Then
            ' When the node text contains a separator, nStart skips everything up to and including
            ' the last one, so only the final name is copied into the new data.
            nStart = TreeExporter.SourceRoot.Text.LastIndexOf(NorveRaFormat.DirectorySeparator) + 1
        End If
        MainTabs.SelectedIndex = 0
        TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.SourceRoot
        If Utilities.ConfirmOkCancel("フォルダ = '" & TreeExporter.SourceRoot.Text & "'をルートノードに変更します。" & vbCrLf & "ルートノードの外部にあるフォルダは削除されます。", "ルートノードの変更") = 0 Then
            Exit Sub
        End If
        ' ComputeNodeOffset is given the node's data offset and returns its span length through
        ' nLength. An offset of -1 is turned into the data length.
        nDataIndex = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
        nOffset = NorveRaFormat.ComputeNodeOffset(TreeExporter.SourceRoot, nDataIndex, nLength, -1)
        If nOffset = -1 Then
            nOffset = NorveRaFormat.DataText.Length
        End If
        ' The first character of the selection text is passed as the drive letter. A result of 0
        ' means the user stopped, and no data has changed at that point.
        nDrive = ConfirmDriveSelection(strSelection.Chars(0))
        If nDrive = 0 Then
            Exit Sub
        End If
        CaptureSelectionLabels()
        CaptureSnapshot()
        ' The new data is the selection text, SeparatorChar, DashMarkerChar, the character after
        ' the node's offset, and the node's remaining span. For example, with nDataIndex 10,
        ' nLength 20 and nStart 0, it copies character 11 and then the 18 characters from 12. With
        ' nStart 4 it copies 14 characters from 16. Data outside that span is dropped, as the
        ' prompt warns.
        NorveRaFormat.DataText = strSelection & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & NorveRaFormat.DataText.Substring(nDataIndex + 1, 1) & NorveRaFormat.DataText.Substring(nDataIndex + 2 + nStart, nLength - 2 - nStart)
        ' A negative result means ApplyViewMode has already cleared the data and refreshed, so the
        ' selection is not restored.
        If ApplyViewMode(nDrive, 0) < 0 Then
            Exit Sub
        End If
        RestoreSelection()
    End Sub

    ''' <summary>
    ''' Changes the root path through RootPathDialog. ResultIndex -1 renames the root to the chosen
    ''' path, 0 keeps the tree but changes the drive, and any other value moves the root that many
    ''' levels through ApplyRootChange. It needs both data and a RootPath to run.
    ''' </summary>
    Private Sub ChangeRootPath(ByVal sender As Object, ByVal e As EventArgs) Handles ZoomOutItem.Click
        '概要:ルートパスの変更
        '
        Dim nItemIndex As Integer
        Dim nLastDrive As Integer
        Dim frmRootPath As RootPathDialog
        Dim nDrive As Integer
        Dim strNewFolder As String
        Dim strFolderName As String
        Dim nDataIndex As Integer

        If NorveRaFormat.DataText.Length = 0 OrElse RootPath.Length = 0 Then
            Exit Sub
        End If

        frmRootPath = New RootPathDialog()
        With frmRootPath
            .TopMost = Me.TopMost
            .LoadPath(RootPath)
            .CurrentValueBox.Text = RootPath
            .CurrentLabel.Text = "ルート" & BuildNodeLabel(RootPath, Utilities.DirectoryExists(RootPath))
            If (frmRootPath.ShowDialog() = System.Windows.Forms.DialogResult.Cancel) Then
                .Dispose()
                Exit Sub
            End If
            nItemIndex = .ResultIndex
            nLastDrive = .LastDriveIndex
            strNewFolder = .SelectedPath
            .Dispose()
        End With
        ' Processes pending window messages after the dialog closes and before the tree is
        ' rebuilt.
        System.Windows.Forms.Application.DoEvents()

        If nItemIndex = -1 Then
            ' root
            If RootPath = strNewFolder Then
                Exit Sub
            End If
            ' A three-character path such as a drive root is used whole as the root name.
            ' Otherwise the text after the last separator is used. A separator at index 1 or
            ' earlier, or at the end, cancels the change.
            If strNewFolder.Length = 3 Then
                strFolderName = strNewFolder
            Else
                ' not root.
                nItemIndex = strNewFolder.LastIndexOf(NorveRaFormat.DirectorySeparator)
                If (nItemIndex <= 1 OrElse nItemIndex = strNewFolder.Length - 1) Then
                    Exit Sub
                End If
                strFolderName = strNewFolder.Substring(nItemIndex + 1)
            End If
            nDrive = ConfirmDriveSelection(strNewFolder.Chars(0))
            If nDrive = 0 Then
                Exit Sub
            End If
            MainTabs.SelectedIndex = 0
            TreeSearchEngine.FolderTree.Select()
            CaptureSelectionLabels()
            CaptureSnapshot()
            ' Swaps the old root path for the new one, keeps the three data characters that follow
            ' it, and replaces the root node text with the new name. For example, with RootPath
            ' "C:\A\B" (length 6) and root text "B", it keeps characters 6 to 8 and then
            ' everything from index 10.
            NorveRaFormat.DataText = strNewFolder & NorveRaFormat.DataText.Substring(RootPath.Length, 3) & strFolderName & NorveRaFormat.DataText.Substring(RootPath.Length + 3 + TreeSearchEngine.FolderTree.Nodes(0).Text.Length)
            If ApplyViewMode(nDrive, 0) < 0 Then
                Exit Sub
            End If
            FolderTree2.SelectedNode = FolderTree2.Nodes(0)
            RestoreSelection()

        ElseIf nItemIndex = 0 Then
            ' A LastDriveIndex of 0 means no drive was chosen, so nothing changes.
            If nLastDrive = 0 Then
                Exit Sub
            End If
            nDrive = ConfirmDriveSelection(strNewFolder.Chars(0))
            If nDrive = 0 Then
                Exit Sub
            End If
            TreeSearchEngine.FolderTree.Select()
            CaptureSnapshot()

            ' make target file data.
            If strNewFolder.Length = 3 Then
                ' For a three-character path the data is rebuilt from fixed offsets 5 and 7 of the
                ' current data, with the new drive letter inserted between them. Longer paths only
                ' replace the leading RootPath text.
                NorveRaFormat.DataText = strNewFolder & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & NorveRaFormat.DataText.Chars(5) & strNewFolder.Chars(0) & NorveRaFormat.DataText.Substring(7)
            Else
                NorveRaFormat.DataText = strNewFolder & NorveRaFormat.DataText.Substring(RootPath.Length)
            End If

            ' Saves the selected node's data offset before the rebuild and selects the node at
            ' that offset afterwards. If no node is found there, the first root node is selected.
            nDataIndex = CType(FolderTree2.SelectedNode.Tag, NodeTag).Index
            If ApplyViewMode(nDrive, 0) < 0 Then
                Exit Sub
            End If
            FolderTree2.SelectedNode = FindNodeByOffset(nDataIndex)
            If FolderTree2.SelectedNode Is Nothing Then
                FolderTree2.SelectedNode = FolderTree2.Nodes(0)
            End If

        Else
            ApplyRootChange(strNewFolder, nItemIndex)

        End If
    End Sub


    ''' <summary>
    ''' Moves the root by nLevel folders along strFolder and rebuilds the trees. A negative nLevel
    ''' sets nToRoot and uses its absolute value, so GoToParentFolder's -1 builds two segments and
    ''' then selects the new top node.
    ''' </summary>
    Private Sub ApplyRootChange(ByVal strFolder As String, ByVal nLevel As Integer)
        '概要:指定階層分ルートフォルダを移動する
        '
        Dim nToRoot As Integer
        Dim nDataIndex As Integer
        Dim nMarker As Integer
        Dim nDrive As Integer = ConfirmDriveSelection(strFolder.Chars(0))
        Dim strPath As String

        If nDrive = 0 Then
            Exit Sub
        End If
        MainTabs.SelectedIndex = 0
        TreeSearchEngine.FolderTree.Select()
        If nLevel < 0 Then
            nToRoot = 1
            nLevel = nLevel * -1
        End If
        ' Builds the new leading data from the last nLevel+1 segments of strFolder. The character
        ' two places after the old root path is passed through as the replacement for the wildcard
        ' in front of the kept tail.
        strPath = RebuildPath(strFolder, nLevel, NorveRaFormat.DashMarkerChar, nMarker, True, NorveRaFormat.DataText.Chars(RootPath.Length + 2))
        CaptureSelectionLabels()
        CaptureSnapshot()
        ' Everything after the old header is kept unchanged: the old RootPath, three data
        ' characters and the old root node text.
        NorveRaFormat.DataText = strPath & NorveRaFormat.DataText.Substring(RootPath.Length + 3 + FolderTree2.Nodes(0).Text.Length)
        ' Shifts the old root's offset by the new data length minus the length of
        ' TreeExporter.NoteText. This offset is used to reselect the node after the rebuild.
        nDataIndex = CType(FolderTree2.Nodes(0).Tag, NodeTag).Index + (NorveRaFormat.DataText.Length - TreeExporter.NoteText.Length)
        If ApplyViewMode(nDrive, 0) < 0 Then
            Exit Sub
        End If
        If nToRoot = 1 Then
            FolderTree2.SelectedNode = FolderTree2.Nodes(0)
        Else
            FolderTree2.SelectedNode = FindNodeByOffset(nDataIndex)
            If FolderTree2.SelectedNode Is Nothing Then
                FolderTree2.SelectedNode = FolderTree2.Nodes(0)
            End If
        End If
        RestoreSelection()
    End Sub

    ''' <summary>
    ''' Always calls ComputeRangeMarker before building the segment with TreeExporter.WildcardChar.
    ''' </summary>
    Private Function RebuildPath(ByVal strPath As String, ByVal nLevel As Integer, ByVal cMarker As Char, ByRef nPosition As Integer, ByVal bForward As Boolean, ByVal cReplace As Char) As String
        NorveRaFormat.ComputeRangeMarker()
        Return ReplacePathSegment(strPath, nLevel, cMarker, nPosition, bForward, cReplace, TreeExporter.WildcardChar)
    End Function

    Private Function RebuildPathByMode(ByVal strPath As String, ByVal nLevel As Integer, ByVal cMarker As Char, ByRef nPosition As Integer, ByVal bForward As Boolean, ByVal cReplace As Char) As String
        ' When IsBuildingNode is 1 the work goes through RebuildPath. Otherwise RangeEndChar is
        ' used as the wildcard, and ComputeRangeMarker is not called.
        If IsBuildingNode = 1 Then
            Return RebuildPath(strPath, nLevel, cMarker, nPosition, bForward, cReplace)
        Else
            Return ReplacePathSegment(strPath, nLevel, cMarker, nPosition, bForward, cReplace, NorveRaFormat.RangeEndChar)
        End If
    End Function

    ''' <summary>
    ''' Peels segments off the end of strPath, one per loop pass from 0 to nLevel, and joins them
    ''' into a data string. The text of cMarker picks one of several layouts. nPosition comes back
    ''' holding the length the final step uses to locate the replacement character.
    ''' </summary>
    Private Function ReplacePathSegment(ByVal strPath As String, ByVal nLevel As Integer, ByVal cMarker As Char, ByRef nPosition As Integer, ByVal bForward As Boolean, ByVal cReplace As Char, ByVal cWildcard As Char) As String
        '概要:パスの末尾から指定階層分のデータ文字列を組み立てる
        Dim nLoop As Integer
        Dim nSeparator As Integer
        Dim strName As String
        Dim strResult As String = ""

        For nLoop = 0 To nLevel
            nSeparator = strPath.LastIndexOf(NorveRaFormat.DirectorySeparator)
            If nSeparator = -1 Then
                ' When no separator is left, one is appended and the whole remaining text is used
                ' as the name.
                strPath = strPath & NorveRaFormat.DirectorySeparator
                strName = strPath
            Else
                strName = strPath.Substring(nSeparator + 1)
            End If
            If bForward Then
                ' Going forward, each inner pass puts "separator + name" in front of the result.
                ' For "X·A·B" with nLevel 1, the first pass gives "·B" and leaves "X·A" for the
                ' next pass.
                If nLoop < nLevel Then
                    strResult = NorveRaFormat.DirectorySeparator & strName & strResult
                Else
                    ' On the last pass, nPosition becomes the tail length minus its leading
                    ' separator. In the example above, "·B" gives 1.
                    nPosition = strResult.Length - 1
                    If cMarker = NorveRaFormat.CloseMarkerChar Then
                        strResult = cMarker & cWildcard & strResult.Substring(1)
                        Exit For
                    End If
                    If cMarker = NorveRaFormat.OpenStartChar Then
                        If strResult.Length > 0 Then
                            strResult = NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & cWildcard & strResult.Substring(1)
                        End If
                        strResult = NorveRaFormat.DashMarkerChar & cWildcard & strName & strResult
                        Exit For
                    End If
                    ' The default layout is the remaining path, then a DashMarker entry for the
                    ' current name, then a cMarker entry for the tail without its first separator.
                    ' In the example this gives "X·A", Sep, Dash, W, "A", Sep, cMarker, W, "B".
                    strResult = strPath & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & cWildcard & strName & NorveRaFormat.SeparatorChar & cMarker & cWildcard & strResult.Substring(1)
                    Exit For
                End If
            Else
                If nLoop = 0 Then
                    ' Going backward, nPosition is the length of the deepest name, taken on the
                    ' first pass.
                    nPosition = strName.Length
                End If
                If nLoop < nLevel Then
                    strResult = NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & cWildcard & strName & strResult
                Else
                    If cMarker = NorveRaFormat.DashMarkerChar Then
                        strResult = strPath & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & cWildcard & strName & strResult
                        Exit For
                    End If
                    If cMarker = NorveRaFormat.CloseMarkerChar Then
                        strResult = cMarker & strResult.Substring(2)
                        Exit For
                    End If
                    If cMarker = NorveRaFormat.OpenStartChar Then
                        strResult = NorveRaFormat.DashMarkerChar & cWildcard & strName & strResult
                        Exit For
                    End If
                    strResult = strPath & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & cWildcard & strName & NorveRaFormat.SeparatorChar & cMarker & strResult.Substring(2)
                    Exit For
                End If
            End If
            ' Drops the segment just read so the next pass reads the one before it.
            strPath = strPath.Substring(0, nSeparator)
        Next

        nSeparator = strResult.Length - nPosition
        ' Overwrites the character nPosition+1 places from the end with cReplace. In the forward
        ' example that is the wildcard just before "B".
        Return strResult.Substring(0, nSeparator - 1) & cReplace & strResult.Substring(nSeparator)
    End Function

    ''' <summary>
    ''' Only acts when LoadState is 1. nKind is 1 when the drive letter differs from DefaultNewPath
    ''' (ignoring case). Header "2" raises a differing drive to 2. Header "3" gives 3 for a
    ''' differing drive and 4 otherwise. Any other header, or nKind below 2, returns -1. Callers
    ''' pass -1 to ApplyViewMode, where it matches no mode and only a rebuild happens.
    ''' </summary>
    Private Function ConfirmDriveSelection(ByVal cDrive As Char) As Integer
        '概要:ドライブ変更時の確認
        '返り値:-1:確認不要 0:中止 それ以外:選択結果
        Dim nKind As Integer
        Dim nResult As Integer
        Dim frmRootOpen As RootOpenForm

        If Utilities.LoadState = 1 Then
            If Char.ToUpper(cDrive) <> Char.ToUpper(Utilities.DefaultNewPath.Chars(0)) Then
                nKind = 1
            End If
            If NorveRaFormat.HeaderBuffer(0) = "2"c Then
                If nKind = 1 Then
                    nKind = 2
                End If
            ElseIf NorveRaFormat.HeaderBuffer(0) = "3"c Then
                If nKind = 1 Then
                    nKind = 3
                Else
                    nKind = 4
                End If
            End If
            If nKind >= 2 Then
                frmRootOpen = New RootOpenForm
                With frmRootOpen
                    .TopMost = Me.TopMost
                    .Mode = 0
                    If nKind = 2 OrElse nKind = 3 Then
                        ' When the drive differs (kinds 2 and 3), the drive-change choice is
                        ' disabled in the dialog.
                        .ChangeDriveButton.Enabled = False
                    End If
                    frmRootOpen.ShowDialog()
                    nResult = CInt(.Tag)
                    .Dispose()
                End With
                If nResult = 1 Then
                    TreeSearchEngine.FolderTree.Select()
                    ' Choice 1 must first pass the save prompt. If PromptToSaveChanges returns 0,
                    ' the result becomes 0, which callers treat as cancel.
                    If PromptToSaveChanges(100) = 0 Then
                        nResult = 0
                    End If
                End If
                Return nResult
            End If
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Rebuilds the trees from the edited DataText. Mode 1 switches to an untitled name before the
    ''' rebuild, and modes 2 and 3 store "2" and "1" in the header. A SpareFlagA of 0 keeps the
    ''' result, refreshes the tabs and returns 0. Anything else empties the data, restores the saved
    ''' name for mode 1, refreshes and returns -1.
    ''' </summary>
    Private Function ApplyViewMode(ByVal nMode As Integer, ByVal nTab As Integer) As Integer
        '概要:変更したデータでツリーを再構築する
        Dim strSaved As String = Nothing

        If nMode = 1 Then
            ' Keeps the old name so it can be restored if the rebuild fails.
            strSaved = Utilities.UntitledFileName
            Utilities.UntitledFileName = "NorveRa(無題)"
        ElseIf nMode = 2 Then
            NorveRaFormat.HeaderBuffer(0) = "2"c
        ElseIf nMode = 3 Then
            NorveRaFormat.HeaderBuffer(0) = "1"c
        End If
        RebuildTrees()
        If NorveRaFormat.SpareFlagA = 0 Then
            Utilities.PendingIndex = 1
            If nMode = 1 Then
                TreeExporter.NoteText = ""
                SetDirtyState(False)
            End If
            RebuildTabs(nTab)
            Return 0
        Else
            NorveRaFormat.DataText = ""
            If nMode = 1 Then
                Utilities.UntitledFileName = strSaved
            End If
            OnRefreshRequested(Nothing, Nothing)
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Moves to the parent of the selected folder. Inside the tree it selects the parent and
    ''' highlights the list item at the child's Index. At a page-1 or page-2 top node it uses the
    ''' matching node in the main data. At the root of page 0 it makes the real parent folder the
    ''' new root.
    ''' </summary>
    Public Sub GoToParentFolder(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem052.Click
        '概要:親フォルダへ移動
        Dim nFocus As Integer
        Dim tnNode As TreeNode
        Dim strParent As String

        ' Page index 3 or higher is not handled.
        If TreeSearchEngine.ActivePageIndex >= 3 Then
            Exit Sub
        End If
        tnNode = TreeSearchEngine.FolderTree.SelectedNode
        nFocus = ViewMode
        If tnNode IsNot Nothing AndAlso tnNode.Parent IsNot Nothing Then
            If nFocus > 0 Then
                TreeSearchEngine.FolderTree.Select()
            End If
            TreeSearchEngine.FolderTree.SelectedNode = tnNode.Parent
            TreeSearchEngine.ItemList.SelectedItems.Clear()
            ' The child's Index is used as the position in ItemList after the parent has been
            ' selected.
            With TreeSearchEngine.ItemList.Items(tnNode.Index)
                .Selected = True
                .Focused = True
                EnsureItemVisible(TreeSearchEngine.ItemList.Items(tnNode.Index))
            End With
        Else
            If tnNode Is Nothing Then
                Exit Sub
            End If
            If TreeSearchEngine.ActivePageIndex >= 1 Then
                ' The node's data offset finds the matching node through FindNodeByOffset, and
                ' that node's parent is shown in tab 2 or 3.
                tnNode = FindNodeByOffset(CType(tnNode.Tag, NodeTag).Index)
                If tnNode Is Nothing Then
                    Exit Sub
                End If
                If tnNode.Parent IsNot Nothing Then
                    If TreeSearchEngine.ActivePageIndex = 1 Then
                        ShowNodeInTab2(tnNode.Parent, 0)
                    Else
                        ShowNodeInTab3(tnNode.Parent, 0)
                    End If
                    TreeSearchEngine.ItemList.SelectedItems.Clear()
                    With TreeSearchEngine.ItemList.Items(tnNode.Index)
                        .Selected = True
                        .Focused = True
                        EnsureItemVisible(TreeSearchEngine.ItemList.Items(tnNode.Index))
                    End With
                Else
                    ' At a drive root (colon as the second character) there is no parent, so the
                    ' method returns without a message.
                    If tnNode.Text.Chars(1) = ":"c Then
                        Exit Sub
                    End If
                    MsgBox("1ページ以外は外部の親フォルダに移れません", MsgBoxStyle.Information, "親フォルダへ")
                    Exit Sub
                End If
            Else
                strParent = RootPath
                If strParent.Length <= 3 Then
                    Exit Sub
                End If
                ' Removes the root node text and one separator from RootPath. If
                ' DirectorySeparator is "\", then "C:\A\B" with root "B" gives "C:\A". A
                ' two-character result such as "C:" gets a separator added back. This text is used
                ' only in the prompt.
                strParent = strParent.Substring(0, strParent.Length - tnNode.Text.Length - 1)
                If strParent.Length = 2 Then
                    strParent = strParent & NorveRaFormat.DirectorySeparator
                End If
                If Utilities.ConfirmOkCancel("ルートノードの親フォルダ = '" & strParent & "' をルートノードにします。", "ルートフォルダの変更") = 0 Then
                    Exit Sub
                End If
                If nFocus > 0 Then
                    TreeSearchEngine.FolderTree.Select()
                End If
                ' The actual change goes through ApplyRootChange with -1. That moves up one level
                ' and selects the new top node.
                ApplyRootChange(RootPath, -1)
                TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.Nodes(0)
            End If
        End If

        ' Focus always ends on the item list.
        nFocus = 2
        If nFocus = 1 Then
            TreeSearchEngine.FolderTree.Select()
        ElseIf nFocus = 2 Then
            TreeSearchEngine.ItemList.Select()
        End If
    End Sub

    ''' <summary>
    ''' Shared by three trees. After a node collapses, its direct children are collapsed too, so
    ''' they show closed when the node is opened again. _mapFileCount is set to 1 while this runs,
    ''' so the AfterCollapse events raised by these calls return at once. It is reset to 0 at the
    ''' end.
    ''' </summary>
    Private Sub CollapseChildNodes(ByVal eventSender As Object, ByVal eventArg As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterCollapse, ItemTree.AfterCollapse, FolderTree2.AfterCollapse
        'リスト項目折りたたみ後の処理
        Dim tnNodeChild As TreeNode
        If _mapFileCount = 1 Then Exit Sub
        _mapFileCount = 1
        TreeSearchEngine.FolderTree.BeginUpdate()
        For Each tnNodeChild In eventArg.Node.Nodes
            tnNodeChild.Collapse()
        Next
        TreeSearchEngine.FolderTree.EndUpdate()
        _mapFileCount = 0
    End Sub


    Private Sub ExpandSingleChildChain(ByVal eventSender As Object, _
                              ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) _
                          Handles FolderTree.AfterExpand, ItemTree.AfterExpand, FolderTree2.AfterExpand
        '子ノードが1つだけの間、続けて展開する

        Dim nodeExpand As TreeNode
        If _mapFileCount = 1 Then Exit Sub

        nodeExpand = eventArgs.Node
        ' Acts only when the expanded node has exactly one direct child.
        If nodeExpand.GetNodeCount(False) <> 1 Then
            Exit Sub
        End If
        ' The flag makes the AfterExpand events raised by the nested Expand calls return at once.
        ' Without it, each one would start its own chain.
        _mapFileCount = 1 ' open node by script.

        TreeSearchEngine.FolderTree.BeginUpdate()

        ' Keeps opening the only child until a node with zero or several children is reached. The
        ' originally expanded node is then scrolled into view.
        While nodeExpand.GetNodeCount(False) = 1

            nodeExpand.Nodes(0).Expand()
            nodeExpand = nodeExpand.Nodes(0)
        End While

        eventArgs.Node.EnsureVisible()
        TreeSearchEngine.FolderTree.EndUpdate()
        _mapFileCount = 0
    End Sub

    ''' <summary>
    ''' Fills and expands the selected node. When strFolder is empty, the path comes from
    ''' BuildNodePath.
    ''' </summary>
    Private Sub ExpandSelectedNode(ByVal strFolder As String)
        '選択ノードの子ノードを読み込んで展開する
        Dim tnFolderNode As TreeNode

        tnFolderNode = TreeSearchEngine.FolderTree.SelectedNode
        If (tnFolderNode Is Nothing) Then
            Exit Sub
        End If

        If strFolder.Length = 0 Then
            strFolder = BuildNodePath(tnFolderNode, True)
        End If

        LoadChildNodes(strFolder, tnFolderNode)

        tnFolderNode.Expand()

    End Sub

    ''' <summary>
    ''' Sets the icons for tnStoreNode and its children from what exists on disk. If the folder
    ''' exists, the node gets the existing-folder images and each child is checked at folder +
    ''' separator + child text. If the folder is missing, only the node is marked.
    ''' </summary>
    Private Sub LoadChildNodes(ByVal strFolder As String, _
                                       ByVal tnStoreNode As TreeNode)

        Dim tnChildNode As TreeNode
        Me.Cursor = Cursors.WaitCursor

        If Utilities.DirectoryExists(strFolder) Then

            SetNodeImages(tnStoreNode, True)
            If (tnStoreNode.GetNodeCount(False) > 0) Then
                ' Removes one trailing separator first, so joining with a child name does not give
                ' a doubled separator.
                If (strFolder.Chars(strFolder.Length - 1) = NorveRaFormat.DirectorySeparator) Then
                    strFolder = strFolder.Substring(0, strFolder.Length - 1)
                End If

                For Each tnChildNode In tnStoreNode.Nodes
                    If Utilities.DirectoryExists(strFolder & NorveRaFormat.DirectorySeparator & tnChildNode.Text) Then
                        MapFolderIconsForward(tnChildNode)
                    Else
                        MapFolderIconsBackward(tnChildNode)
                    End If
                Next tnChildNode
            End If
        Else
            MapFolderIconsBackward(tnStoreNode)
        End If
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Picks icons within one image group. The group start is ImageIndex minus (ImageIndex Mod
    ''' ImageStride), and offsets within the group choose the look. Offsets 4 and 11 form one
    ''' family: an existing folder gets 4 (selected 9) and a missing one gets 11 (selected 13).
    ''' Every other offset uses 0 (selected 8) or 10 (selected 12). So setting existence back and
    ''' forth keeps each node in its own family.
    ''' </summary>
    Private Sub SetNodeImages(ByVal tnSeparate As TreeNode, ByVal bExists As Boolean)
        'フォルダの有無に合わせてアイコンを変更する
        Dim nDir As Integer
        Dim nBase As Integer
        With tnSeparate
            nDir = .ImageIndex
            nBase = nDir Mod NorveRaFormat.ImageStride
            nDir = nDir - nBase
            If Not bExists Then
                If nBase = 4 OrElse nBase = 11 Then
                    .ImageIndex = nDir + 11
                    .SelectedImageIndex = nDir + 13
                Else
                    .ImageIndex = nDir + 10
                    .SelectedImageIndex = nDir + 12
                End If
            Else
                If nBase = 4 OrElse nBase = 11 Then
                    .ImageIndex = nDir + 4
                    .SelectedImageIndex = nDir + 9
                Else
                    .ImageIndex = nDir + 0
                    .SelectedImageIndex = nDir + 8
                End If
            End If
        End With
    End Sub


End Class
