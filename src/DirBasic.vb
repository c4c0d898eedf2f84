''' <summary>
''' Holds a small tag record for tree nodes, a layout helper for any one of three panes of the main
''' form, and a module of shared state and helpers for messages, path parsing and tree cleanup.
''' PaneLayout first binds, through ActivePane, the chosen pane's tree, list, two text boxes, detail
''' panel and three splitters on the form held in Workspace. ApplyFirstPane, ApplySecondPane,
''' RecalculateLayout and HitTestSplitter then work on those references and on the shared LastSize
''' and ClientSize. The path functions read DataText through ParseDataText, and ComposeStatus writes
''' its rebuilt text to TreeExporter.OutputText.
''' </summary>
Public Class NodeTag
	Public Index As Integer
	Public HitCount As Integer

	Public Sub New(ByVal index As Integer)
		Me.Index = index
		HitCount = 0
	End Sub
End Class

Public Class PaneLayout
	''' <summary>
	''' Shared by all instances: RecalculateLayout reads LastSize as the size before a resize and
	''' ClientSize as the size after it, and scales the panes by their ratio.
	''' </summary>
	Public Shared LastSize As Size
	Public Shared ClientSize As Size
	Public Shared DefaultLayoutHeight As Integer = 38
	Public Shared DefaultOffset As Integer = 0
	''' <summary>
	''' Heights of the two text-box panes. They are -1 from the constructor until ApplyFirstPane,
	''' ApplySecondPane or RecalculateLayout computes them.
	''' </summary>
	Public FirstPaneHeight As Integer
	Public SecondPaneHeight As Integer
	''' <summary>
	''' Decides whether Tree or FileList gets focus and the detail refresh. It is also the first
	''' check made by HitTestSplitter.
	''' </summary>
	Public ActiveSide As Integer = 0
	''' <summary>
	''' Only the low bit of the state passed to ApplyFirstPane or ApplySecondPane is kept, and 1
	''' means shown.
	''' </summary>
	Public FirstPaneState As Integer = 1
	Public SecondPaneState As Integer = 1
	Private currentPane As Integer
	Public Tree As TreeView
	Public FileList As ListView
	Public PathBox As TextBox
	Public NameBox As TextBox
	Public DetailPanel As Panel
	Public TopSplitter As Splitter
	Public BottomSplitter As Splitter
	Public SideSplitter As Splitter

	Public Sub New()
		ActiveSide = 0
		FirstPaneHeight = -1
		SecondPaneHeight = -1
	End Sub

	''' <summary>
	''' Binds the controls of pane 0, 1 or 2 of Workspace to the public fields. Any other value is
	''' still recorded but keeps the earlier references, and HitTestSplitter treats it like pane 2.
	''' Set it before calling the other methods, because they dereference these fields.
	''' </summary>
	Public WriteOnly Property ActivePane() As Integer
		Set(ByVal Value As Integer)
			currentPane = Value
			Dim form As MainForm = Workspace
			If currentPane = 0 Then
				Tree = form.FolderTree2
				FileList = form.FileListView
				PathBox = form.SearchTextBox
				NameBox = form.NameTextBox
				DetailPanel = form.FooterPanel
				TopSplitter = form.TopSplitter
				BottomSplitter = form.InnerSplitter
				SideSplitter = form.LeftSplitter
			ElseIf currentPane = 1 Then
				Tree = form.FolderTree
				FileList = form.DetailListView
				PathBox = form.SizeTextBox
				NameBox = form.PathTextBox
				DetailPanel = form.ThirdTabPanel
				TopSplitter = form.MiddleSplitter
				BottomSplitter = form.OuterSplitter
				SideSplitter = form.RightSplitter
			ElseIf currentPane = 2 Then
				Tree = form.ItemTree
				FileList = form.ItemsList
				PathBox = form.DateTextBox
				NameBox = form.CommentTextBox
				DetailPanel = form.SidePanel
				TopSplitter = form.BottomSplitter
				BottomSplitter = form.EdgeSplitter
				SideSplitter = form.MainSplitter
			End If
			form = Nothing
		End Set
	End Property

	Public Sub ApplyFirstPane(ByVal state As Integer)
		' And 1 keeps only the low bit, so 3 shows the pane and 2 hides it.
		FirstPaneState = state And 1
		Dim flag As Boolean = FirstPaneState = 1
		Dim form As MainForm = Workspace
		If flag Then
			' Showing the pane always resets it to half of the client height less the splitter;
			' for example, height 600 and splitter 4 give 298.
			FirstPaneHeight = CInt((PaneLayout.ClientSize.Height - TopSplitter.Height) / 2)
		ElseIf form.GetActiveControl() Is PathBox Then
			If ActiveSide = 0 Then
				Tree.Select()
			Else
				FileList.Select()
			End If
		End If
		TopSplitter.Visible = flag
		PathBox.Visible = flag
		' Once shown, the pane is refreshed from the active side: either the tree's selected node
		' tag goes to ShowRecordDetails with LayoutMode 1, or the list's selection handler runs
		' with no sender.
		If flag Then
			PathBox.Height = FirstPaneHeight
			If ActiveSide = 0 Then
				If Not (Tree.SelectedNode Is Nothing) Then
					Workspace.LayoutMode = 1
					form.ShowRecordDetails(CType(Tree.SelectedNode.Tag, NodeTag))
				End If
			Else
				form.OnListSelectionChanged(Nothing, Nothing)
			End If
		End If
		form = Nothing
	End Sub

	''' <summary>
	''' Mirrors ApplyFirstPane for NameBox and BottomSplitter with the sides swapped: focus falls
	''' back to FileList for ActiveSide 0, the list is refreshed for side 0, and the tree is
	''' refreshed for any other side.
	''' </summary>
	Public Sub ApplySecondPane(ByVal state As Integer)
		SecondPaneState = state And 1
		Dim flag As Boolean = SecondPaneState = 1
		Dim form As MainForm = Workspace
		If flag Then
			SecondPaneHeight = CInt((PaneLayout.ClientSize.Height - BottomSplitter.Height) / 2)
		ElseIf form.GetActiveControl() Is NameBox Then
			If ActiveSide = 0 Then
				FileList.Select()
			Else
				Tree.Select()
			End If
		End If
		BottomSplitter.Visible = flag
		NameBox.Visible = flag
		If flag Then
			NameBox.Height = SecondPaneHeight
			If ActiveSide = 0 Then
				form.OnListSelectionChanged(Nothing, Nothing)
			ElseIf Not (Tree.SelectedNode Is Nothing) Then
				Workspace.LayoutMode = 1
				form.ShowRecordDetails(CType(Tree.SelectedNode.Tag, NodeTag))
			End If
		End If
		form = Nothing
	End Sub

	''' <summary>
	''' Rescales the detail width and both pane heights from LastSize to ClientSize, so the caller
	''' must set both shared sizes first.
	''' </summary>
	Public Sub RecalculateLayout()
		Dim form As MainForm = Workspace
		' When the old width is no wider than the splitter, the width is left as it is and only
		' the clamp below applies.
		If PaneLayout.LastSize.Width <= SideSplitter.Width Then
		Else
			' Scales the panel in proportion to the usable width. For example, width 300, old
			' width 600, new width 1000 and splitter 4 give 300 * 996 / 596, about 501. The
			' check above keeps the divisor from being zero or negative.
			DetailPanel.Width = CInt(CDbl(DetailPanel.Width) * CDbl(PaneLayout.ClientSize.Width - SideSplitter.Width) / (PaneLayout.LastSize.Width - SideSplitter.Width))
		End If
		' Keeps the detail panel within the usable width after scaling or after a shrink.
		If PaneLayout.ClientSize.Width - SideSplitter.Width < DetailPanel.Width Then
			DetailPanel.Width = PaneLayout.ClientSize.Width - SideSplitter.Width
		End If
		' An old height no larger than the splitter, as when LastSize is still empty, gives no
		' usable ratio, so the pane restarts at half height. Otherwise it scales: a height of 298
		' with old height 600, new height 800 and splitter 4 becomes 298 * 796 / 596, about 398.
		If PaneLayout.LastSize.Height <= TopSplitter.Height Then
			FirstPaneHeight = CInt((PaneLayout.ClientSize.Height - TopSplitter.Height) / 2)
		Else
			FirstPaneHeight = CInt(CDbl(FirstPaneHeight) * CDbl(PaneLayout.ClientSize.Height - TopSplitter.Height) / (PaneLayout.LastSize.Height - TopSplitter.Height))
		End If
		' A client area smaller than the splitter gives a negative height, which is raised to 0.
		If FirstPaneHeight < 0 Then
			FirstPaneHeight = 0
		End If
		PathBox.Height = FirstPaneHeight
		' Applies the same scaling to the second pane, measured against BottomSplitter.
		If PaneLayout.LastSize.Height <= BottomSplitter.Height Then
			SecondPaneHeight = CInt((PaneLayout.ClientSize.Height - BottomSplitter.Height) / 2)
		Else
			SecondPaneHeight = CInt(CDbl(SecondPaneHeight) * CDbl(PaneLayout.ClientSize.Height - BottomSplitter.Height) / (PaneLayout.LastSize.Height - BottomSplitter.Height))
		End If
		If SecondPaneHeight < 0 Then
			SecondPaneHeight = 0
		End If
		NameBox.Height = SecondPaneHeight
		form = Nothing
	End Sub

	''' <summary>
	''' Returns 0 when the layout matches the preset for the given mode, or else the code of the
	''' first failing check. The codes are 1 or 2 for the wrong side (side 1 with mode 0, or another
	''' side with a nonzero mode), 3 for the detail width, 4 for splitter visibility, and 5 or 6 for
	''' pane sizes. A mode other than 0, 1 or 2 returns 0 once the width check passes.
	''' </summary>
	Public Function HitTestSplitter(ByVal mode As Integer) As Integer
		If ActiveSide = 1 Then
			If mode = 0 Then
				Return 1
			End If
		Else
			If Not (mode = 0) Then
				Return 2
			End If
		End If
		Dim num As Integer
		If currentPane = 0 Then
			num = Workspace.HeaderPanel.Width
		Else
			If currentPane = 1 Then
				num = Workspace.SecondTabPanel.Width
			Else
				num = Workspace.FourthTabPanel.Width
			End If
		End If
		' The detail panel must be within 2 pixels of half the tab panel width less the splitter.
		' For example, a panel of 804 with splitter 4 wants 400, so widths from 398 to 402 pass.
		' CInt rounds halves to even.
		num = DetailPanel.Width - CInt((num - SideSplitter.Width) / 2)
		If num > 2 OrElse num < -2 Then
			Return 3
		End If
		If mode = 0 Then
			' Mode 0 wants both panes shown, each within 2 pixels of its half-height default.
			If Not TopSplitter.Visible OrElse Not BottomSplitter.Visible Then
				Return 4
			End If
			num = FirstPaneHeight - CInt((PaneLayout.ClientSize.Height - TopSplitter.Height) / 2)
			If num > 2 OrElse num < -2 Then
				Return 5
			End If
			num = SecondPaneHeight - CInt((PaneLayout.ClientSize.Height - BottomSplitter.Height) / 2)
			If num > 2 OrElse num < -2 Then
				Return 6
			End If
		Else
			' Mode 1 wants only the second pane shown and the list collapsed to height 0. Mode 2
			' wants only the first pane shown and the tree at height 0.
			If mode = 1 Then
				If TopSplitter.Visible OrElse Not BottomSplitter.Visible Then
					Return 4
				End If
				If Not (FileList.Height = 0) Then
					Return 5
				End If
			ElseIf mode = 2 Then
				If Not TopSplitter.Visible OrElse BottomSplitter.Visible Then
					Return 4
				End If
				If Not (Tree.Height = 0) Then
					Return 5
				End If
			End If
		End If
		Return 0
	End Function
End Class

''' <summary>
''' Global state shared across the program, including Workspace, the main form that every pane and
''' the idle handler reach through.
''' </summary>
Module Utilities
	Public ViewMode As Integer = 1
	Public ModifiedFlag As Integer = 0
	Public ReadOnlyFlag As Integer = 0
	Public SortOrder As Integer = 0
	Public ChangeCounter As Integer
	Public CurrentFilePath As String
	Public MessageTitle As String
	Public Const ZeroCode As String = "0000"
	Public Const ZeroDigit As String = "0"
	Public Const BasicFormatName As String = "DirBasic"
	Public Const SmallSpacing As Integer = 4
	Public Const ItemLimit As Integer = 32
	Public Const MinimumSegments As Integer = 6
	Public WindowLocation As Point
	Public WindowSize As Size
	Public DirtyCount As Integer = 0
	Public ShowHidden As Integer = 0
	Public ExpandLevel As Integer = 1
	Public Options As PageEditor
	Public Const BaseTitle As String = "NorveRa"
	Public Const TitleSuffix As String = " - NorveRa"
	Public Const UntitledName As String = "NorveRa(無題)"
	''' <summary>
	''' The user's Personal folder, which DefaultNewPath is built on.
	''' </summary>
	Public DocumentsFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
	''' <summary>
	''' Prompt templates, each with one {0} placeholder for a file name or a tree title.
	''' </summary>
	Public ModifiedPrompt As String = "ファイル '{0}' の内容は変更されています。" & Environment.NewLine & Environment.NewLine & "変更を保存してから閉じますか？"
	Public UnsavedPrompt As String = "タイトル '{0}' のツリーは未保存の新規データです" & Environment.NewLine & Environment.NewLine & "ファイルに保存してから閉じますか？"
	''' <summary>
	''' When this is 1, ParseDirectoryPath and ParseFilePath accept an empty path and use
	''' DefaultNewPath in its place.
	''' </summary>
	Public LoadState As Integer = 0
	Public PendingIndex As Integer = -1
	Public SaveState As Integer = 0
	Public UntitledFileName As String = "NorveRa(無題)"
	Public DefaultNewPath As String = DocumentsFolder & NorveRaFormat.DirectorySeparator & "NorveRa(無題)"
	Public PendingPath As String = ""
	Public SelectedIndex As Integer = -1
	Public Workspace As MainForm
	''' <summary>
	''' OnApplicationIdle moves this from 1 to 2 before calling OnWindowStateChanged, so that call
	''' happens only once.
	''' </summary>
	Public ClosingStage As Integer = 0
	Public ChangedHandler As ValueChangedHandler = Nothing
	Public UpdatedHandler As ValueUpdatedHandler = Nothing
	Public Delegate Sub ValueChangedHandler(ByVal Value As Integer)
	Public Delegate Sub ValueUpdatedHandler(ByVal Value As Integer)
	Public WorkerThread As Threading.Thread


	Public Sub ShowInfo(ByVal message As String)
		MsgBox(message, MsgBoxStyle.Information, MessageTitle)
	End Sub

	Public Sub ShowPlainMessage(ByVal message As String)
		' Shows control characters as uppercase hex codes in parentheses and leaves spaces as they
		' are; ShowEscapedMessage also marks spaces.
		ShowCharacterDump(message, "X"c, "("c, False)
	End Sub

	Public Sub ShowEscapedMessage(ByVal message As String)
		ShowCharacterDump(message, "X"c, "("c, True)
	End Sub

	Public Sub ShowTruncatedMessage(ByVal message As String, ByVal length As Integer)
		' A message shorter than length is shown whole, so Substring does not run past its end.
		If message.Length < length Then
			length = message.Length
		End If
		ShowEscapedMessage(message.Substring(0, length))
	End Sub

	''' <summary>
	''' Shows text in an OK-only box with every control character made visible. The marker picks the
	''' form: d or D gives the decimal code, so a tab shows as (9); x or X gives at least two hex
	''' digits in that case, so a carriage return shows as (0d) or (0D). Any other marker simply
	''' replaces each control character.
	''' </summary>
	Public Sub ShowCharacterDump(ByVal text As String, ByVal marker As Char, ByVal openBracket As Char, ByVal markSpaces As Boolean)
		Dim ch As Char
		Dim closeBracket As Char
		Dim markerIndex As Integer
		Dim builder As New System.Text.StringBuilder()
		' Only <, {, [ and the CJK corner bracket get their matching closer; any other opening
		' character falls back to parentheses.
		Select Case openBracket
			Case "<"c
				closeBracket = ">"c
				Exit Select
			Case "{"c
				closeBracket = "}"c
				Exit Select
			Case "["c
				closeBracket = "]"c
				Exit Select
			Case ChrW(12300)
				closeBracket = ChrW(12301)
				Exit Select
			Case Else
				openBracket = "("c
				closeBracket = ")"c
				Exit Select
		End Select
		markerIndex = "dDxX".IndexOf(marker)
		For Each ch In text
			If Char.IsControl(ch) Then
				If markerIndex = -1 Then
					builder.Append(marker)
				ElseIf markerIndex <= 1 Then
					builder.Append(openBracket & AscW(ch).ToString() & closeBracket)
				Else
					builder.Append(openBracket & AscW(ch).ToString(CStr(marker) & "2") & closeBracket)
				End If
			ElseIf ch = ChrW(&HFFF0) Then
				builder.Append(vbCrLf)
			ElseIf Not markSpaces Then
				builder.Append(ch)
			ElseIf ch = " "c Then
				builder.Append("(半)")
			ElseIf ch = ChrW(12288) Then
				builder.Append("(全)")
			Else
				builder.Append(ch)
			End If
		Next ch
		MsgBox(builder.ToString(), MsgBoxStyle.OkOnly, Nothing)
	End Sub

	Public Sub ShowException(ByVal ex As Exception)
		ShowError(ex.Message)
	End Sub

	Public Sub ShowError(ByVal message As String)
		MessageBox.Show(message, BaseTitle, MessageBoxButtons.OK, MessageBoxIcon.Hand)
	End Sub

	Public Function ShowErrorTitled(message As String, title As String) As Integer
		MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Hand)
	End Function

	Public Function ShowInformation(message As String, title As String) As Integer
		MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
	End Function

	Public Function ConfirmOkCancel(message As String, title As String) As Integer
		' A fixed question line is appended to the message. Cancel is the default button, so
		' pressing Enter does not confirm; only OK returns 1.
		If MessageBox.Show(message & vbCrLf & "よろしいですか？", title, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.OK Then
			Return 1
		Else
			Return 0
		End If
	End Function

	Public Function ShowWarning(message As String, title As String) As Integer
		If MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation) = DialogResult.OK Then
			Return 1
		Else
			Return 0
		End If
	End Function

	Public Function ConfirmYesNo(message As String, title As String) As Integer
		' No is the default button, and only Yes returns 1.
		Select Case MessageBox.Show(message & vbCrLf & "よろしいですか？", title, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
			Case DialogResult.Yes
				Return 1
			Case Else
				Return 0
		End Select
	End Function

	Public Function ConfirmYesNoDefault(message As String, title As String) As Integer
		Select Case MessageBox.Show(message & vbCrLf & "よろしいですか？", title, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
			Case DialogResult.Yes
				Return 1
			Case Else
				Return 0
		End Select
	End Function

	''' <summary>
	''' Splits DataText at SeparatorChar into a header, a type name and an extra field. It returns
	''' 0, or a negative code for the first rule broken: -1 for empty text, -2 when the first
	''' separator is at index 2 or less or has fewer than four characters after it, -3 when the
	''' second field is shorter than 3, and -4 when the type name starts with TerminatorChar.
	''' </summary>
	Private Function ParseDataText(ByRef header As String, ByRef typeName As String, ByRef extra As String) As Integer
		If NorveRaFormat.DataText.Length = 0 Then
			Return -1
		End If
		Dim pos As Integer = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar)
		If pos <= 2 OrElse pos > NorveRaFormat.DataText.Length - 5 Then
			Return -2
		End If
		header = NorveRaFormat.DataText.Substring(0, pos)
		pos += 1
		Dim nextPos As Integer = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, pos)
		Dim length As Integer = nextPos - pos
		If length < 3 Then
			Return -3
		End If
		' The first two characters of the second field are skipped, and the type name runs to
		' TerminatorChar or to the end of the field. For example, with S as the separator, ABC S
		' xyName S gives header ABC and type name Name.
		Dim part As String = NorveRaFormat.DataText.Substring(pos + 2, length - 2)
		pos = nextPos + 1
		nextPos = part.IndexOf(NorveRaFormat.TerminatorChar)
		If nextPos = 0 Then
			Return -4
		End If
		If Not (nextPos = -1) Then
			typeName = part.Substring(0, nextPos)
		Else
			typeName = part
		End If
		' When the text ends right after the second separator there is no third field, and extra
		' is set to the separator itself.
		If NorveRaFormat.DataText.Length = pos Then
			extra = NorveRaFormat.SeparatorChar
			Return 0
		End If
		' The third field needs a closing separator and at least 3 characters, or -5 is returned.
		' A terminator inside it must sit at index 3 or later, or -6 is returned. Extra drops the
		' field's first character and stops before any terminator.
		nextPos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, pos)
		length = nextPos - pos
		If length < 3 Then
			Return -5
		End If
		part = NorveRaFormat.DataText.Substring(pos, length)
		nextPos = part.IndexOf(NorveRaFormat.TerminatorChar)
		If nextPos < 3 AndAlso nextPos >= 0 Then
			Return -6
		End If
		If Not (nextPos = -1) Then
			extra = part.Substring(1, nextPos - 1)
		Else
			extra = part.Substring(1)
		End If
		Return 0
	End Function

	''' <summary>
	''' Returns -1 for an empty path unless LoadState is 1, and ParseDataText's code less 100 (-101
	''' to -106) when parsing fails, so the two kinds of failure stay apart. The directory is the
	''' header with its first character taken from the path: header C:\Data with path D:\x gives
	''' D:\Data. A three-character result such as D:\ doubles as the name; otherwise the type name
	''' is used.
	''' </summary>
	Public Function ParseDirectoryPath(path As String, ByRef directory As String, ByRef name As String, ByRef header As String, ByRef typeName As String, ByRef extra As String) As Integer
		If path.Length = 0 Then
			If Not (LoadState = 1) Then
				Return -1
			End If
			path = DefaultNewPath
		End If
		Dim num As Integer = ParseDataText(header, typeName, extra)
		If Not (num = 0) Then
			Return num - 100
		End If
		directory = path.Chars(0) & header.Substring(1)
		If directory.Length = 3 Then
			name = directory
		Else
			name = typeName
		End If

		Return 0
	End Function

	''' <summary>
	''' Uses the same return codes as ParseDirectoryPath. The directory is the path without its file
	''' name and the separator before it: C:\a\b.txt gives C:\a and name a, while C:\b.txt gives C:,
	''' which gets the directory separator appended and serves as its own name.
	''' </summary>
	Public Function ParseFilePath(path As String, ByRef directory As String, ByRef name As String, ByRef header As String, ByRef typeName As String, ByRef extra As String) As Integer
		If path.Length = 0 Then
			If Not (LoadState = 1) Then
				Return -1
			End If
			path = DefaultNewPath
		End If
		Dim num As Integer = ParseDataText(header, typeName, extra)
		If Not (num = 0) Then
			Return num - 100
		End If
		directory = path.Substring(0, path.Length - New IO.FileInfo(path).Name.Length - 1)
		If directory.Length = 2 Then
			directory &= NorveRaFormat.DirectorySeparator
			name = directory
		Else
			name = directory.Substring(directory.LastIndexOf(NorveRaFormat.DirectorySeparator) + 1)
		End If
		Return 0
	End Function

	''' <summary>
	''' Parses path as a directory (kind 2) or a file (kind 3) and writes the rebuilt text to
	''' TreeExporter.OutputText. It returns 3 when the derived directory equals the header, and 0 in
	''' every other case.
	''' </summary>
	Public Function ComposeStatus(ByVal kind As Integer, ByVal path As String, ByVal flag As Integer) As Integer
		Dim num As Integer
		' OutputText stays ? on every path that returns early.
		TreeExporter.OutputText = "?"
		Dim extra As String
		Dim typeName As String
		Dim header As String
		Dim directory As String
		Dim name As String
		If kind = 2 Then
			num = ParseDirectoryPath(path, directory, name, header, typeName, extra)
		ElseIf kind = 3 Then
			num = ParseFilePath(path, directory, name, header, typeName, extra)
		Else
			Return 0
		End If
		If Not (num = 0) Then
			Return 0
		End If
		If directory = header Then
			Return 3
		End If
		' The new text is the directory, the separator, the dash and range-end markers and the
		' name, followed by DataText from just past the header, separator, two prefix characters
		' and old type name. This keeps the terminator and any later fields.
		TreeExporter.OutputText = directory & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & NorveRaFormat.RangeEndChar & name & NorveRaFormat.DataText.Substring(header.Length + 3 + typeName.Length)
		If flag = 0 Then
			Return 0
		Else
			Return 0
		End If
	End Function

	''' <summary>
	''' Wraps the last path component in single quotes, or returns a fixed notice when
	''' GetDirectoryName yields an empty string.
	''' </summary>
	Public Function QuoteDirectoryName(path As String) As String
		Dim text As String = GetDirectoryName(path)
		If text.Length = 0 Then
			Return "<パスとして認識できません>"
		End If
		Return "'" & text & "'"
	End Function

	''' <summary>
	''' DirectoryInfo throws on a malformed path, and the catch turns that into an empty name.
	''' </summary>
	Public Function GetDirectoryName(path As String) As String
		Dim name As String
		Try
			Dim directoryInfo As New System.IO.DirectoryInfo(path)
			name = directoryInfo.Name
		Catch
			name = ""
		End Try
		Return name
	End Function

	Public Function DirectoryExists(path As String) As Boolean
		Dim exists As Boolean
		Try
			Dim directoryInfo As New System.IO.DirectoryInfo(path)
			exists = directoryInfo.Exists
		Catch
			exists = False
		End Try
		Return exists
	End Function

	''' <summary>
	''' Returns 0 for an existing directory, 1 when it is absent, and -1 when DirectoryInfo rejects
	''' the path.
	''' </summary>
	Public Function CheckDirectory(path As String) As Integer
		Try
			Dim directoryInfo As New System.IO.DirectoryInfo(path)
			If directoryInfo.Exists Then
				Return 0
			Else
				Return 1
			End If
		Catch
			Return -1
		End Try
	End Function

	Public Function FileExists(path As String) As Boolean
		Dim exists As Boolean
		Try
			Dim fileInfo As New System.IO.FileInfo(path)
			exists = fileInfo.Exists
		Catch
			exists = False
		End Try
		Return exists
	End Function

	''' <summary>
	''' Returns 0 for an existing file, 1 when it is absent, and -1 when FileInfo rejects the path.
	''' </summary>
	Public Function CheckFile(path As String) As Integer
		Try
			Dim fileInfo As New System.IO.FileInfo(path)
			If fileInfo.Exists Then
				Return 0
			Else
				Return 1
			End If
		Catch
			Return -1
		End Try
	End Function

	''' <summary>
	''' Returns 1 when path is a directory, 2 with parent set when it is an existing file, 0 when it
	''' is neither, and -1 when FileInfo rejects it. Parent stays empty except in case 2.
	''' </summary>
	Public Function GetParentDirectory(path As String, ByRef parent As String) As Integer
		parent = ""
		If DirectoryExists(path) Then
			Return 1
		End If
		Try
			Dim fileInfo As New System.IO.FileInfo(path)
			If Not fileInfo.Exists Then
				Return 0
			End If
			parent = fileInfo.DirectoryName
			Return 2
		Catch
			Return -1
		End Try
	End Function

	''' <summary>
	''' True for a rooted path of a system without drive letters, such as "/home/x", which the
	''' program accepts beside a drive path. Always False on Windows.
	''' </summary>
	Public Function IsRootedWithoutDrive(ByVal path As String) As Boolean
		Return System.IO.Path.VolumeSeparatorChar = System.IO.Path.DirectorySeparatorChar AndAlso System.IO.Path.IsPathRooted(path)
	End Function

	Public Sub MoveNode(ByVal source As TreeNode, ByVal target As TreeNode)
	End Sub

	Public Sub ClearTree(ByVal tree As TreeView)
		If tree.GetNodeCount(False) > 0 Then
			' Mono keeps a cleared tree's SelectedNode; the selection goes first, as on .NET.
			tree.SelectedNode = Nothing
			tree.Nodes.Clear()
		End If
	End Sub

	Public Sub FitListColumn(ByVal list As ListView)
		' Windows sizes a first column of width -1 to its longest item. Mono does so only in Details
		' view; in List view it keeps -1 as the step between item columns, so a filled list there
		' gets the width of its longest item.
		If Type.GetType("Mono.Runtime") Is Nothing OrElse list.View <> View.List Then Exit Sub
		' Mono's EnsureVisible scrolls a List view to the right only with RightToLeftLayout set,
		' which it reads nowhere else (and Windows only with RightToLeft on).
		list.RightToLeftLayout = True
		' Starting at -1 means an empty list leaves the column at -1.
		Dim width As Integer = -1
		For Each item As ListViewItem In list.Items
			width = Math.Max(width, item.Bounds.Width)
		Next
		list.Columns(0).Width = width
	End Sub

	Public Sub EnsureItemVisible(ByVal item As ListViewItem)
		' Mono's ListView.EnsureVisible moves its scroll bar by the item's distance from the view
		' without keeping it in the bar's range, and throws while the list is not laid out yet or
		' has less room than one item. The item is then left where it is, as on .NET.
		Try
			item.EnsureVisible()
		Catch ex As ArgumentOutOfRangeException
		End Try
	End Sub

	''' <summary>
	''' Clears tags depth-first: leaf children lose their tag here, children with nodes lose theirs
	''' in the recursive call, and each node's collection is emptied only after its loop has
	''' finished.
	''' </summary>
	Public Sub ClearNodeTags(ByVal node As TreeNode)
		For Each child As TreeNode In node.Nodes
			If child.GetNodeCount(False) > 0 Then
				ClearNodeTags(child)
			Else
				child.Tag = Nothing
			End If
		Next child
		node.Tag = Nothing
		node.Nodes.Clear()
	End Sub

	''' <summary>
	''' Runs on each idle pass. Stage 1 advances to 2 before the window-state handler runs, so that
	''' handler is called once, while the toolbar state is refreshed on every pass.
	''' </summary>
	Public Sub OnApplicationIdle(ByVal sender As Object, ByVal e As EventArgs)
		If ClosingStage = 1 Then
			ClosingStage = 2
			Workspace.OnWindowStateChanged(Nothing, Nothing)
		End If
		Workspace.UpdateToolbarState()
	End Sub
End Module
