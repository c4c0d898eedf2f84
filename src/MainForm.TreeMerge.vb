' Merges a second folder tree's data (from an added file, a clipboard paste or a cut buffer) into
' the current tree, or re-sorts the tree, and toggles the list view layout. RunMerge loads the
' incoming text and compares its root with RootPath. It asks the user how to merge, parses the
' text into a TreeNode through NorveRaFormat.CreateDirectoryNode, and swaps NorveRaFormat.DataText
' between the current and incoming text, with savedData holding the other one. It then either
' rebuilds the selected node directly or starts TreeExporter.ExecuteCommand on a worker thread.
' FinishMerge commits the merged paths, relinks subfolders and clears the shared TreeExporter
' state.
Option Strict Off
Option Explicit On
Imports System.Threading
Partial Public Class MainForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Control moves through labels: ReadyToGo starts parsing, End_Renamed and RejectMerge fall
	''' through to AbortIt, and EndOfMerging restores data. mergeType starts as 1 if the current
	''' root exists, plus 2 if the added root exists. It is -1 for different drives and -2 for
	''' identical data. Later it is remapped to 1–5 or 10, and that value picks how the tree is
	''' rebuilt.
	''' </summary>
	Private Sub RunMerge(ByVal mode As Integer)
		
		'--------------------------------------------------------------------------------
		'機　能：追加処理対象のデータとツリーをマージする
		'
		'引　数：mode
		'           0:追加ファイルのデータをマージする、1:貼り付けるデータをマージする、
		'           2:ツリーを整列する、3:切り取りデータをマージする
		'
		'戻り値：なし
		'
		'備　考：
		'--------------------------------------------------------------------------------
		
		Dim mergeType As Integer
		Dim folderState As Integer '0:フォルダを指定しない。 < 0:フォルダは存在しない。 > 0:フォルダは存在する
		Dim result As Integer
		Dim operationText As String 'マージ時の操作
		Dim selectedText As String
		Dim selectedPath As String
		Dim mergeData As String 'マージするデータ
		Dim innerData As String
		Dim savedFlag As Char
		Dim reverseOption As Integer = 0
		Dim position As Integer
		Dim currentMessage As String 'ダイアログに表示するメッセージ
		Dim addedMessage As String
		Dim node As TreeNode
		Dim nodeIndex As Integer
		Dim status As Integer
		Dim mergeRoot As String
		Dim savedData As String
		Dim currentRoot, addedRoot As String
		Dim tailLength, headStart, headLength As Integer
		Dim retryTailLength, retryHeadStart, retryHeadLength As Integer
		
		' The sort mode skips all loading and falls to the block that builds a one-record text
		' from the current selection.
		If mode = 2 Then
			
			'ツリーを整列する
			
		Else
			
			' Cleared so the reselect below happens only if the calls in between set a source
			' node.
			TreeExporter.SourceRoot = Nothing
			
			If TreeSearchEngine.ActivePageIndex > 0 And TreeSearchEngine.ActivePageIndex < 3 Then
				
				TreeSearchEngine.FolderTree.Select()
				
				ResolveSelectionText()
				
			End If
			
			' The merge works on the folder tree page, so tab 0 is shown first.
			If TreeSearchEngine.ActivePageIndex <> 0 Then
				MainTabs.SelectedIndex = 0
			End If
			
			TreeSearchEngine.FolderTree.Select()
			If Not TreeExporter.SourceRoot Is Nothing Then TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.SourceRoot
			
			If mode = 0 Then
				
				'追加ファイルの読み込み
				status = ImportDocument(_selectedPath, result, mergeData)
				' Any nonzero status aborts, but only a negative one is reported as bad data.
				If status <> 0 Then
					If status < 0 Then
						Utilities.ShowError("追加ファイルのデータが不正です。")
					End If
					GoTo AbortIt
				End If
			Else
				If mode = 1 Then
					' A negative return from the clipboard reader means the pasted data is
					' rejected.
					If NorveRaFormat.ReadClipboardData(mergeData, "clipD001") < 0 Then
						Utilities.ShowError("貼り付けるデータが不正です。")
						GoTo AbortIt
					End If
				Else
					If mode = 3 Then
						mergeData = TreeExporter.OutputText
						TreeExporter.OutputText = ""
						' Rebuilds the 256-char header as chars 0–10, then chars 1–10 again, then
						' chars 21–255. Position 11 therefore now holds the old char 1.
						' HeaderBuffer must have at least 256 chars, or Substring throws.
						NorveRaFormat.HeaderBuffer = New System.Text.StringBuilder(NorveRaFormat.HeaderBuffer.ToString.Substring(0, 11) & NorveRaFormat.HeaderBuffer.ToString.Substring(1, 10) & NorveRaFormat.HeaderBuffer.ToString.Substring(21, 235))
					Else
						GoTo AbortIt
					End If
				End If
			End If
			
			'マージするのがフォルダのデータかどうかをチェックし、名前を取得する
			position = mergeData.IndexOf(NorveRaFormat.HeaderBuffer(11))
			' The incoming root path is the text before the first HeaderBuffer(11) char. If that
			' char is absent, the data has no root and is rejected.
			If position = -1 Then
				Utilities.ShowError("貼り付けるデータが不正です。")
				GoTo AbortIt
			End If
			
			mergeRoot = mergeData.Substring(0, position)
			
			currentMessage = "<> 現在のファイルのルートパスは "
			' CheckDirectory returns -1 for an unexpected state, 0 when the directory exists, and
			' anything else when it does not.
			status = Utilities.CheckDirectory(RootPath)
			If status = -1 Then
				GoTo NotExpected
			ElseIf status = 0 Then
				currentMessage = currentMessage & "実在しています"
				mergeType = 1
			Else
				currentMessage = currentMessage & "実在していません"
			End If
			currentRoot = RootPath
			
			If mode = 0 Then
				addedMessage = "<> 追加ファイル '" & Utilities.GetDirectoryName(_selectedPath) & "' のルートパスは "
			Else
				addedMessage = "<> 貼り付けて追加するデータのルートパスは "
			End If
			status = Utilities.CheckDirectory(mergeRoot)
			If status = -1 Then
				GoTo NotExpected
			ElseIf status = 0 Then
				addedMessage = addedMessage & "実在しています"
				mergeType = mergeType + 2
			Else
				addedMessage = addedMessage & "実在していません"
			End If
			addedRoot = mergeRoot
			
			' Only the first three chars (the drive part) are compared, case-insensitively. For
			' example, "c:\a" and "C:\b" pass. Both paths must be at least 3 chars long.
			If RootPath.Substring(0, 3).ToUpper <> mergeRoot.Substring(0, 3).ToUpper Then
				mergeType = -1
				operationText = "2つのルートパスは同一のドライブを共有していないので、マージできません。"
			Else
				' Lengths are compared first so that the full string compare runs only when the
				' lengths match.
				If NorveRaFormat.DataText.Length = mergeData.Length Then
					If NorveRaFormat.DataText = mergeData Then
						mergeType = -2
						operationText = "2つのファイルのデータは完全に同一なので、マージする必要はありません。"
					End If
				End If
			End If
			
			folderState = 0
			' Neither root existing (0) is handled like the current root existing alone. Negative
			' values skip the subfolder check and keep their explanatory operationText.
			If mergeType = 0 Then mergeType = 1
			If mergeType >= 1 Then
				
				RefreshTree(mergeRoot)
				
				selectedText = ResolveSelectionText()
				selectedPath = selectedText
				innerData = ""
				' Starts as -2, which means the selection encloses or equals the merge root. It
				' becomes -1 when the selection is unrelated and 1 when the selected folder lies
				' inside the incoming data.
				folderState = -2
				If selectedText.Length > 0 Then
					' Example with mergeRoot "C:\Data\Pics": a selection of "C:\Data" becomes
					' "C:\Data\", matches the prefix and gives -2. A selection of
					' "C:\Data\Pics\2020" takes the longer branch.
					If selectedText.Length < mergeRoot.Length Then
						If selectedText.Chars(selectedText.Length - 1) <> NorveRaFormat.DirectorySeparator Then
							selectedText = selectedText & NorveRaFormat.DirectorySeparator
						End If
						If selectedText.ToUpper = mergeRoot.Substring(0, selectedText.Length).ToUpper Then
							folderState = -2
						Else
							folderState = -1
						End If
					ElseIf selectedText.Length > mergeRoot.Length Then
						' ResultText is emptied before the parse so that only this parse's output
						' is read back into innerData.
						NorveRaFormat.ResultText = ""
						NorveRaFormat.SaveTemplateToBackup(2, True)
						result = NorveRaFormat.ParseEntryWithMarker(mergeData, selectedText, 1)
						NorveRaFormat.SaveTemplateToBackup(2, True)
						' A parse result above 1 means the selected path was found in the incoming
						' data, so only that subtree is merged.
						If result > 1 Then
							innerData = NorveRaFormat.ResultText
							NorveRaFormat.ResultText = ""
							folderState = 1
						Else
							folderState = -1
						End If
					Else
						If selectedText.ToUpper = mergeRoot.Substring(0, selectedText.Length).ToUpper Then
							folderState = -2
						Else
							folderState = -1
						End If
					End If
				End If
				
				' selectedText is reused as the dialog label; the real path stays in selectedPath.
				selectedText = "ツリー内選択フォルダ '" & Utilities.GetDirectoryName(selectedPath) & "' "
				If folderState = -1 Then
					selectedText = selectedText & "の内部に追加データのフォルダは存在しません"
				Else
					selectedText = selectedText & "の内部に処理を限定する"
				End If
				
			End If
			
			' This loop runs exactly once and serves only as a block.
			Do
				
				If mergeType >= 1 Then
					' The MergeMode setting picks the default. Modes 1 and 2 add without
					' overwriting, and modes 4 and 5 allow overwriting. Mode 3 chooses by whether
					' the incoming data holds an entry for RootPath, and records that choice in
					' position as 0 or 1.
					Select Case MergeMode
						Case 1, 2
							operationText = "0"
							mergeType = 1
							folderState = 0
						Case 3
							If NorveRaFormat.ParseEntryWithMarker(mergeData, RootPath, 1) <= 1 Then
								operationText = "0"
								position = 0
								mergeType = 1
								folderState = 0
							Else
								operationText = "1"
								position = 1
								mergeType = 2
							End If
						Case 4, 5
							operationText = "1"
							mergeType = 2
						Case Else
							GoTo NotExpected
					End Select
					If operationText = "0" Then
						operationText = "追加ファイルのデータを追加しても現在のデータを上書きすることなく追加します。"
					Else
						operationText = "現在のデータを追加ファイルのデータで上書きすることもできます。"
					End If
					operationText = operationText & vbCrLf & "どのように追加しますか？"
				End If
				
				' A dialog result of 0 cancels the whole merge.
				result = ShowEditDialog(currentMessage, addedMessage, operationText, currentRoot, addedRoot, mergeType, folderState, reverseOption, selectedText)
				
				If result = 0 Then
					GoTo AbortIt
				End If
				
				' With MergeMode 3, mergeType 1 becomes 3 unless RootPath was found. Other types
				' become 4 when the dialog result is at most 3. Otherwise, the RootPath entry the
				' mode-3 parse left in ResultText replaces the merge data.
				If MergeMode = 3 Then
					If mergeType = 1 Then
						If position = 1 Then
							mergeType = 1
						Else
							mergeType = 3
						End If
					ElseIf result <= 3 Then
						mergeType = 4
					ElseIf NorveRaFormat.ResultText.Length > 0 And folderState <> 1 Then
						mergeData = NorveRaFormat.ResultText
						mergeRoot = RootPath
					End If
				End If
				
				' Narrows the merge to the selected subfolder extracted earlier.
				If folderState = 1 Then
					mergeData = innerData
					mergeRoot = selectedPath
				End If
				
				NorveRaFormat.ResultText = ""
				innerData = ""
				
			Loop While False
			NorveRaFormat.DetectTemplateFlags()
			
			If NorveRaFormat.DelimiterFlags + NorveRaFormat.ExtraFlags + NorveRaFormat.MatchFlags = 0 Then
			Else
			End If
			
			GoTo ReadyToGo
		End If
		
		' Sorting needs a folder tree page, loaded data and at least one node.
		If TreeSearchEngine.ActivePageIndex >= 3 OrElse NorveRaFormat.DataText.Length = 0 OrElse TreeSearchEngine.FolderTree.GetNodeCount(False) = 0 Then
			Exit Sub
		End If
		TreeSearchEngine.FolderTree.Select()
		mergeData = ResolveSelectionText()
		If TreeExporter.ExportDepth <> 0 Then Exit Sub
		selectedText = Utilities.GetDirectoryName(mergeData)
		If selectedText.Length = 0 Then
			Exit Sub
		End If
		' Builds a single record: the selected path, a separator, the dash marker, a range char,
		' the folder name and a closing separator. With extended ranges, the range char's code is
		' raised by LowNibbleMask - 1.
		mergeData = mergeData & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & DirectCast(IIf(NorveRaFormat.UseExtendedRanges, ChrW(AscW(NorveRaFormat.RangeEndChar) + NorveRaFormat.LowNibbleMask - 1), NorveRaFormat.RangeEndChar), Char) & selectedText & NorveRaFormat.SeparatorChar
		NorveRaFormat.SaveTemplateToBackup(0, False)
		NorveRaFormat.DelimiterFlags = 0
		NorveRaFormat.MatchFlags = 0
		
		' The root is the text up to the first separator, which is the selected path itself.
		' mergeType 2 sends it through the parse-to-TargetRoot branch.
		mergeRoot = mergeData.Substring(0, mergeData.IndexOf(NorveRaFormat.SeparatorChar))
		mergeType = 2
		
ReadyToGo:
		' The current data is kept in savedData so RejectMerge and EndOfMerging can put it back
		' after the incoming text is parsed.
		savedData = NorveRaFormat.DataText
		
		NorveRaFormat.DataText = mergeData
		mergeData = ""
		
		NorveRaFormat.SaveTemplateToBackup(2, True)
		' Resets the parser state. DataLength is the last valid index, not the length.
		NorveRaFormat.CursorPos = 0
		NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
		NorveRaFormat.StatusCode = 0
		NorveRaFormat.SpareFlagA = 0
		
		Utilities.ChangeCounter = 0
		Utilities.CurrentFilePath = ""
		node = New TreeNode("?")
		NorveRaFormat.CreateDirectoryNode(node)
		
		' A positive ChangeCounter after parsing moves the cursor to that position.
		If Utilities.ChangeCounter > 0 Then
			NorveRaFormat.CursorPos = Utilities.ChangeCounter
		End If
		
		' The parser stopping before DataLength means it could not consume all of the text.
		' Example: with CursorPos 300 and DataLength 5000, the message shows chars 0–299 and the
		' 1000 chars from 300 on.
		If NorveRaFormat.CursorPos <= NorveRaFormat.DataLength Then
			
			If Not Utilities.ViewMode = 0 Then
				
				tailLength = 1000
				If tailLength > NorveRaFormat.DataLength - NorveRaFormat.CursorPos + 1 Then tailLength = NorveRaFormat.DataLength - NorveRaFormat.CursorPos + 1
				headStart = NorveRaFormat.CursorPos - 1000
				headLength = 1000
				If headStart < 0 Then
					headStart = 0
					headLength = NorveRaFormat.CursorPos
				End If
				Utilities.ShowPlainMessage("エラー値:" & NorveRaFormat.StatusCode.ToString & ChrW(&HFFF0) & "エラーの説明:" & Utilities.CurrentFilePath & ChrW(&HFFF0) & "第1区切り:" & NorveRaFormat.SeparatorChar & ChrW(&HFFF0) & "第2区切り:" & NorveRaFormat.TerminatorChar & ChrW(&HFFF0) & NorveRaFormat.DataText.Substring(headStart, headLength) & ChrW(&HFFF0) & "**************************" & ChrW(&HFFF0) & NorveRaFormat.DataText.Substring(NorveRaFormat.CursorPos, tailLength))
			End If
			
			' RejectMerge restores savedData and then falls into the error message and AbortIt.
			GoTo RejectMerge
		End If
		
		' Without delimiter or match flags, the parsed text is used as is. Otherwise, markers are
		' rewritten first.
		If NorveRaFormat.DelimiterFlags = 0 And NorveRaFormat.MatchFlags = 0 Then
			
			TreeExporter.TargetText = NorveRaFormat.DataText
		Else
			
			nodeIndex = CType(node.Tag, NodeTag).Index
			' The root record must start after index 3 and be preceded by the separator, because
			' that separator is overwritten below.
			If nodeIndex <= 3 OrElse NorveRaFormat.DataText.Chars(nodeIndex - 1) <> NorveRaFormat.SeparatorChar Then
				GoTo RejectMerge
			End If
			
			Do
				
				' result marks the end of the root record: the next terminator, or the end of the
				' text.
				result = NorveRaFormat.DataText.IndexOf(NorveRaFormat.TerminatorChar, nodeIndex)
				NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
				If result = -1 Then result = NorveRaFormat.DataLength + 1
				
				TreeExporter.OutputBuilder.Append(NorveRaFormat.DataText)
				' The separator before the root record is replaced with HeaderBuffer(11) in the
				' copy.
				TreeExporter.OutputBuilder(nodeIndex - 1) = NorveRaFormat.HeaderBuffer(11)
				NorveRaFormat.TraversalStatus = 0
				If NorveRaFormat.DelimiterFlags >= 1 Then
					NorveRaFormat.ReplaceMarkersInTree(node, result)
				Else
					NorveRaFormat.RestoreMarkersInTree(node)
				End If
				' A positive TraversalStatus means a delimiter clashed with the data, and the copy
				' is abandoned.
				If NorveRaFormat.TraversalStatus > 0 Then Exit Do
				
				NorveRaFormat.SaveTemplateToBackup(1, True)
				
				TreeExporter.TargetText = TreeExporter.OutputBuilder.ToString
				TreeExporter.ResetOutputBuilder()
				
			Loop While False
			
			' The marker rewrite failed, so the partial output is dropped and the saved data is
			' restored through EndOfMerging.
			If Not NorveRaFormat.TraversalStatus = 0 Then
				Utilities.ShowError("追加ファイルのデータが不正です。" & vbCrLf & "区切りコードがファイルパスまたは続柄・種類の識別コードに使われています。")
				TreeExporter.ResetOutputBuilder()
				GoTo EndOfMerging
			End If
		End If
		
		' Runs once, or twice when mergeType 4 is turned into 10 to parse the other buffer too.
		Do
			If mergeType = 2 OrElse mergeType = 10 Then
				NorveRaFormat.DataText = TreeExporter.TargetText
				' SpanMarker starts at the root record's index. ComputeRangeMarker and
				' BuildUnlinkedPath then give the span to replace and its new text in
				' OutputBuilder.
				TreeExporter.SpanMarker = CType(node.Tag, NodeTag).Index
				TreeExporter.SpanEnd = 0
				NorveRaFormat.ComputeRangeMarker()
				nodeIndex = TreeExporter.SpanMarker
				BuildUnlinkedPath(node, nodeIndex)
				
				TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString
				TreeExporter.ResetOutputBuilder()
				If nodeIndex < 0 Then
					TreeExporter.OutputText = ""
					GoTo RejectMerge
				End If
				
				' Example: with SpanMarker 40, nodeIndex 120 and a 60-char output, the text
				' becomes the first 40 chars, then the output, then the text from 120 on. The
				' result is parsed again.
				If nodeIndex > TreeExporter.SpanMarker Then
					NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, TreeExporter.SpanMarker) & TreeExporter.OutputText & NorveRaFormat.DataText.Substring(nodeIndex)
					TreeExporter.OutputText = ""
					NorveRaFormat.CursorPos = 0
					NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
					NorveRaFormat.StatusCode = 0
					NorveRaFormat.SpareFlagA = 0
					
					Utilities.ChangeCounter = 0
					Utilities.CurrentFilePath = ""
					node = New TreeNode("?")
					NorveRaFormat.CreateDirectoryNode(node)
					
					If Utilities.ChangeCounter > 0 Then
						NorveRaFormat.CursorPos = Utilities.ChangeCounter
					End If
					
					' The same check and diagnostic as the first parse, applied to the rewritten
					' text.
					If NorveRaFormat.CursorPos <= NorveRaFormat.DataLength Then
						
						If Not Utilities.ViewMode = 0 Then
							
							retryTailLength = 1000
							If retryTailLength > NorveRaFormat.DataLength - NorveRaFormat.CursorPos + 1 Then retryTailLength = NorveRaFormat.DataLength - NorveRaFormat.CursorPos + 1
							retryHeadStart = NorveRaFormat.CursorPos - 1000
							retryHeadLength = 1000
							If retryHeadStart < 0 Then
								retryHeadStart = 0
								retryHeadLength = NorveRaFormat.CursorPos
							End If
							Utilities.ShowPlainMessage("エラー値:" & NorveRaFormat.StatusCode.ToString & ChrW(&HFFF0) & "エラーの説明:" & Utilities.CurrentFilePath & ChrW(&HFFF0) & "第1区切り:" & NorveRaFormat.SeparatorChar & ChrW(&HFFF0) & "第2区切り:" & NorveRaFormat.TerminatorChar & ChrW(&HFFF0) & NorveRaFormat.DataText.Substring(retryHeadStart, retryHeadLength) & ChrW(&HFFF0) & "**************************" & ChrW(&HFFF0) & NorveRaFormat.DataText.Substring(NorveRaFormat.CursorPos, retryTailLength))
						End If
						
						GoTo RejectMerge
					End If
					TreeExporter.TargetText = NorveRaFormat.DataText
				Else
					TreeExporter.OutputText = ""
				End If
				
				' Sorting keeps a clone, while a merge hands over the parsed node itself and drops
				' the local reference.
				If mode = 2 Then
					TreeExporter.TargetRoot = CType(node.Clone, TreeNode)
				Else
					TreeExporter.TargetRoot = node
					node = Nothing
				End If
			End If
			
			' Only types 3, 4 and 5 go on to swap buffers and load the second tree view.
			If Not (mergeType = 3 OrElse mergeType = 4 OrElse mergeType = 5) Then
				Exit Do
			End If
			
			NorveRaFormat.DataText = savedData
			savedData = ""
			NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
			NorveRaFormat.SaveTemplateToBackup(1, True)
			
			' A subfolder-limited merge skips the drive prompt; otherwise the first char of the
			' parsed text is offered. A result of 0 ends without further work.
			If folderState = 1 Then
				result = -1
			Else
				result = ConfirmDriveSelection(TreeExporter.TargetText.Chars(0))
			End If
			If result = 0 Then
				Exit Sub
			End If
			
			CaptureSelectionLabels()
			CaptureSnapshot()
			
			' Swaps the buffers: DataText now holds the parsed incoming text and TargetText holds
			' the current data.
			savedData = NorveRaFormat.DataText
			NorveRaFormat.DataText = TreeExporter.TargetText
			TreeExporter.TargetText = savedData
			mergeRoot = RootPath
			savedData = ""
			
			node = FolderTree2.Nodes(0)
			
			If ApplyViewMode(result, 0) < 0 Then
				TreeExporter.TargetText = ""
				GoTo NotExpected
			End If
			
			'古いバッファの中身を移す
			savedData = NorveRaFormat.DataText
			
			' Only type 4 loops again, as 10, so the other buffer is also parsed into TargetRoot.
			If mergeType <> 4 Then
				Exit Do
			End If
			mergeType = 10
		Loop
		
		' Except for type 3, the current DataText is backed up and replaced by the text kept in
		' savedData.
		If mergeType <> 3 Then
			NorveRaFormat.SaveTemplateToBackup(2, True)
			NorveRaFormat.DataText = savedData
			savedData = ""
			NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
		End If
		
		' Splits the root into parent and name. For example, "C:\Data\Pics" gives ParentFolderPath
		' "C:\Data" and the single folder name "Pics". The root must contain a separator.
		result = mergeRoot.LastIndexOf(NorveRaFormat.DirectorySeparator)
		_selectedPath = mergeRoot
		ParentFolderPath = mergeRoot.Substring(0, result)
		IsFolderSelected = 1
		IsFileSelected = 0
		ReDim _folderNames(0)
		_fileNames = Nothing
		_folderNames(0) = mergeRoot.Substring(result + 1)
		
		Select Case mergeType
			Case 1, 3
				
				' Types 1 and 3 rebuild the selected node directly, without the worker thread.
				node.Nodes.Clear()
				node = Nothing
				
				mergeData = ""
				
				If mergeType = 1 Then
					
					TreeExporter.SourceRoot = RefreshSelectedNode()
					
				Else
					
					IsBuildingNode = 1
					TreeExporter.SourceRoot = RefreshSelectedNode()
					IsBuildingNode = 0
					
				End If
				
				If IsNothing(TreeExporter.SourceRoot) Then
					TreeExporter.TreeOrder = 1
					GoTo End_Renamed
				End If
				
				LastRootPath = mergeRoot
				TreeExporter.RootPath = LastRootPath
				' A source root with a parent needs a new leading record. It is built from the
				' separator, one char of DataText at the root's index, the char at root length + 2
				' of TargetText, the node text, and the rest of TargetText. Example: a 12-char
				' root gives a start of 15, and the old name ends at the next separator or at an
				' earlier terminator.
				If Not TreeExporter.SourceRoot.Parent Is Nothing Then
					status = mergeRoot.Length + 3
					nodeIndex = TreeExporter.TargetText.IndexOf(NorveRaFormat.SeparatorChar, status)
					' A separator missing or not beyond the start means the record has no name, so
					' it is rejected.
					If nodeIndex <= status Then
						GoTo NotExpected
					End If
					nodeIndex = nodeIndex - status
					result = TreeExporter.TargetText.Substring(status, nodeIndex).IndexOf(NorveRaFormat.TerminatorChar)
					If result >= 0 Then
						nodeIndex = result
					End If
					TreeExporter.OutputText = NorveRaFormat.SeparatorChar & NorveRaFormat.DataText.Substring(CType(TreeExporter.SourceRoot.Tag, NodeTag).Index, 1) & TreeExporter.TargetText.Substring(status - 1, 1) & TreeExporter.SourceRoot.Text & TreeExporter.TargetText.Substring(status + nodeIndex)
				Else
					TreeExporter.OutputText = TreeExporter.TargetText
				End If
				TreeExporter.TargetText = ""
				
				IsBuildingNode = 1
				If CommitPathEdit() < 0 Then
					IsBuildingNode = 0
					GoTo End_Renamed
				End If
				TreeExporter.SourceRoot = Nothing
				IsBuildingNode = 0
				node = TreeSearchEngine.FolderTree.SelectedNode
				
				If node Is Nothing Then
					GoTo End_Renamed
				End If
				
				' Updates are suspended so that expanding and scrolling repaint once.
				TreeSearchEngine.FolderTree.BeginUpdate()
				node.Expand()
				node.EnsureVisible()
				TreeSearchEngine.FolderTree.EndUpdate()
				
				TreeSearchEngine.SuppressSelectionEvents = 0
				
				RefreshEditorState()
				TreeExporter.HeaderText = ""
				RestoreSelection()
				' Only exit codes 0 to 2 are valid tab indexes. The tab is switched and the code
				' is reset to -1.
				If TreeExporter.LastExitCode < 0 OrElse TreeExporter.LastExitCode > 2 Then
				Else
					MainTabs.SelectedIndex = TreeExporter.LastExitCode
					TreeExporter.LastExitCode = -1
					TreeSearchEngine.FolderTree.Select()
					TreeSearchEngine.FolderTree.SelectedNode.Expand()
				End If
				' Done without the worker, so AbortIt only does the common cleanup.
				Utilities.PendingIndex = 1
				GoTo AbortIt
			Case 2
				TreeExporter.SourceRoot = RefreshSelectedNode()
				
			Case Else
				
				IsBuildingNode = 1
				' When the merge is limited to a subfolder, header char 0 is set to "1" only for
				' the refresh and then restored.
				If folderState = 1 Then
					savedFlag = NorveRaFormat.HeaderBuffer(0)
					NorveRaFormat.HeaderBuffer(0) = "1"c
				End If
				TreeExporter.SourceRoot = RefreshSelectedNode()
				If folderState = 1 Then
					NorveRaFormat.HeaderBuffer(0) = savedFlag
				End If
				IsBuildingNode = 0
				TreeExporter.SourceOrder = -1
				
		End Select
		' Flips SourceOrder between 0 and 1. A -1 from the default case becomes 0.
		If reverseOption = 1 Then
			If TreeExporter.SourceOrder = 0 Then
				TreeExporter.SourceOrder = 1
			Else
				TreeExporter.SourceOrder = 0
			End If
		End If
		
		If IsNothing(TreeExporter.SourceRoot) Then
			TreeExporter.TreeOrder = 1
			GoTo End_Renamed
		End If
		
		If mode = 2 Then
			
		Else
			
			' UnlinkSubfolders returns 1 to proceed and 0 to commit the edit and reread the
			' selected node; anything else ends the merge.
			position = UnlinkSubfolders(TreeExporter.SourceRoot)
			
			If position = 1 Then
			Else
				
				If position = 0 Then
					
					IsBuildingNode = 1
					If CommitPathEdit() < 0 Then
						IsBuildingNode = 0
						GoTo End_Renamed
					End If
					IsBuildingNode = 0
					
					TreeExporter.SourceRoot = TreeSearchEngine.FolderTree.SelectedNode
				Else
					GoTo End_Renamed
				End If
			End If
		End If
		
		If mode = 2 Then
			TreeExporter.TextSuffix = "ソートしています"
			TreeExporter.TextPrefix = "ソートを終了しました"
			Utilities.MessageTitle = "ツリーの整列"
		Else
			TreeExporter.TextSuffix = "2つのツリーを結合しています"
			TreeExporter.TextPrefix = "2つのツリーを結合しました"
			Utilities.MessageTitle = "ツリーの結合"
		End If
		
		If mode = 2 Then
			TreeExporter.ShowProgress = 2
		Else
			TreeExporter.ShowProgress = 1
		End If
		
		' The method returns while the worker runs command 20, so the TreeExporter fields set here
		' must stay untouched until it finishes.
		EnterBusyState()
		
		TreeExporter.MaxDepth = 0
		Utilities.WorkerThread = New Thread(AddressOf TreeExporter.ExecuteCommand)
		StatusLabel.Text = TreeExporter.TextSuffix & " Escキーで中断できます"
		TreeExporter.Command = 20
		Utilities.WorkerThread.Start()
		
		Exit Sub
		
End_Renamed:
		' The loaded data is dropped and the view refreshed. The apology shows unless SpareFlagB
		' is -1; then control falls into AbortIt.
		NorveRaFormat.DataText = ""
		OnRefreshRequested(Nothing, Nothing)
		TreeExporter.TreeOrder = 0
		If NorveRaFormat.SpareFlagB <> -1 Then
			MsgBox("申し訳ありません。" & vbCrLf & "当プログラムのバグでマージに失敗しました。", MsgBoxStyle.Information, "ツリーの結合")
		End If
		
AbortIt:
		
		NorveRaFormat.ResultText = ""
		Me.Cursor = System.Windows.Forms.Cursors.Default
		' DataLength is recomputed from whatever DataText now holds, so it stays one less than the
		' length.
		NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
		Exit Sub
		
RejectMerge:
		NorveRaFormat.DataText = savedData
		savedData = ""
		NorveRaFormat.SaveTemplateToBackup(1, True)
		
NotExpected:
		Utilities.ShowError("追加ファイルのデータが不正です。")
		GoTo AbortIt
		
EndOfMerging:
		
		' Type 4 has already swapped buffers, so it goes to End_Renamed instead of restoring
		' savedData.
		If mergeType = 4 Then
			savedData = ""
			GoTo End_Renamed
		End If
		NorveRaFormat.DataText = savedData
		savedData = ""
		NorveRaFormat.SaveTemplateToBackup(1, True)
		
		GoTo AbortIt
	End Sub
	
	''' <summary>
	''' Returns the last CommitPathEdit or LinkSubfolders result; negative values are errors.
	''' OutputText must be non-empty. Text not starting with SeparatorChar takes RootPath from
	''' LastRootPath. A second commit runs only when LinkSubfolders returns 0, and the roots are
	''' released before the collection.
	''' </summary>
	Private Function FinishMerge() As Integer
		
		'--------------------------------------------------------------------------------
		'機　能：追加処理の後始末
		'
		'引　数：なし
		'
		'戻り値：処理結果（負の値はエラー）
		'
		'備　考：
		'--------------------------------------------------------------------------------
		
		Dim result As Integer
		
		If TreeExporter.OutputText.Chars(0) <> NorveRaFormat.SeparatorChar Then
			TreeExporter.RootPath = LastRootPath
		End If
		
		IsBuildingNode = -1
		result = CommitPathEdit()
		If result >= 0 Then
			TreeExporter.SourceRoot = TreeSearchEngine.FolderTree.SelectedNode
			result = LinkSubfolders(TreeExporter.SourceRoot)
			If result = 0 Then
				result = CommitPathEdit()
			End If
		End If
		
		TreeExporter.TargetRoot = Nothing
		TreeExporter.SourceRoot = Nothing
		IsBuildingNode = 0
		NorveRaFormat.ResultText = ""
		
		System.GC.Collect()
		
		' Only exit codes 0 to 2 switch tabs, and the code is then reset to -1.
		If TreeExporter.LastExitCode < 0 OrElse TreeExporter.LastExitCode > 2 Then
		Else
			MainTabs.SelectedIndex = TreeExporter.LastExitCode
			TreeExporter.LastExitCode = -1
			TreeSearchEngine.FolderTree.Select()
			TreeSearchEngine.FolderTree.SelectedNode.Expand()
		End If
		
		FinishMerge = result
	End Function
	
	''' <summary>
	''' Pages from index 3 on have no item list to toggle. After the layout change, the focused item
	''' is scrolled into view, or else the first selected one.
	''' </summary>
	Private Sub ScrollToFocusedItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem272.Click
		If TreeSearchEngine.ActivePageIndex >= 3 Then
			Exit Sub
		End If
		
		'画面のレイアウト再制作
		ToggleListViewLayout(TreeSearchEngine.ActivePageIndex, TreeSearchEngine.ItemList)
		
		'スクロール
		If Not TreeSearchEngine.ItemList.FocusedItem Is Nothing Then
			EnsureItemVisible(TreeSearchEngine.ItemList.Items(TreeSearchEngine.ItemList.FocusedItem.Index))
		ElseIf TreeSearchEngine.ItemList.SelectedItems.Count >= 1 Then
			EnsureItemVisible(TreeSearchEngine.ItemList.Items(TreeSearchEngine.ItemList.SelectedIndices(0)))
		End If
	End Sub
	
	''' <summary>
	''' Switching from List to Details restores the page's saved first-column width, or 140 when
	''' none was saved (-1). Switching to List first stores that page's column header width, then
	''' auto-sizes column 0 with -1.
	''' </summary>
	Private Sub ToggleListViewLayout(ByVal pageIndex As Integer, ByVal list As System.Windows.Forms.ListView)
		Dim width As Integer
		
		If list.View = System.Windows.Forms.View.List Then
			
			'リスト表示の場合
			width = list.Columns(0).Width
			If pageIndex = 0 Then
				width = _pane0Mode
			ElseIf pageIndex = 1 Then
				width = _pane1Mode
			Else
				width = _pane2Mode
			End If
			
			list.View = System.Windows.Forms.View.Details
			
			If width = -1 Then
				list.Columns(0).Width = 140
			Else
				list.Columns(0).Width = width
			End If
			
		Else
			
			'リスト表示以外の場合
			If pageIndex = 0 Then
				_pane0Mode = NameColumn.Width
			ElseIf pageIndex = 1 Then
				_pane1Mode = DateColumn.Width
			Else
				_pane2Mode = NameColumnHeader.Width
			End If
			
			list.Columns(0).Width = -1
			width = list.Columns(0).Width
			list.View = System.Windows.Forms.View.List
			
		End If
	End Sub
	
	''' <summary>
	''' Forwards the menu click to ReorderSelectedItems.
	''' </summary>
	Private Sub OnMenuCommand(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem322.Click
		ReorderSelectedItems()
	End Sub
End Class
