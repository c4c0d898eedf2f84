''' <summary>
''' Dialog that lets the user choose where pasted clipboard content goes: at the current path
''' itself, beside it under its parent, or inside it, and under what name. Load splits CurrentPath
''' into a parent prefix and a child prefix, and takes the default name from the last segment of
''' ClipboardRootPath. The radio buttons set PositionMode, which then steers SetButton_Click and
''' MakeUniqueName as they validate the typed name, add a numeric suffix checked against the
''' uppercased sibling or child list, and rebuild the target path. The caller fills the In fields
''' before showing the form and reads CurrentPath and ClickedButtonIndex after it closes.
''' </summary>
Public Class NodePasteForm

	Public Sub New()
		MyBase.New()

		' Starting at 2 means that closing the form any other way than through the action buttons
		' reads as a cancel to the caller.
		ClickedButtonIndex = 2
		MaxNameLength = 100
		ParentPath = ""
		ChildBasePath = ""
		EditName = ""
		PositionMode = 0
		Separator = ""

		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub

	Public CurrentPath As String        ' In  - カレントパス / Out - 変更後のクリップボードの配置パス
	Public ClipboardRootPath As String  ' In  - クリップボードの入力パス
	Public ClickedButtonIndex As Integer ' Out - 0: 貼り付け  1: ファイル移動  2: キャンセル
	Public MaxNameLength As Integer     ' In  - フォルダ/ファイル名の最大入力文字数
	Public SiblingNameList As String    ' In  - 兄弟ノードパスの識別列
	Public ChildNameList As String      ' In  - 子ノードパスの識別列
	''' <summary>
	''' Parent of CurrentPath with its trailing separator, or empty for a drive root; it is the
	''' prefix for sibling targets.
	''' </summary>
	Private ParentPath As String
	Private ChildBasePath As String
	''' <summary>
	''' Name taken from the clipboard root; Reset and an empty entry both fall back to it.
	''' </summary>
	Private OriginalName As String
	''' <summary>
	''' Last accepted name, already made unique, that the target path was built from.
	''' </summary>
	Private EditName As String
	''' <summary>
	''' 0 is the same path, 1 is sibling and 2 is child; the mode picks both the name list and the
	''' path prefix.
	''' </summary>
	Private PositionMode As Integer
	Private Separator As String

	Private Sub ActionButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PasteButton.Click, FullPathButton.Click, CancelActionButton.Click
		'-----------------------------------------------------------------------
		Dim confirmText As String
		Dim answer As MsgBoxResult

		' The index is the last character of the clicked button's name read as a digit; 2 closes
		' without touching CurrentPath.
		ClickedButtonIndex = Integer.Parse(CType(sender, Button).Name.Substring(CType(sender, Button).Name.Length - 1, 1))
		If ClickedButtonIndex = 2 Then
			Close()     'キャンセル
			Exit Sub
		End If

		If PositionMode >= 1 Then
			'選択した兄弟/子
			If NewNameTextBox.Text <> EditName OrElse OriginalName <> EditName Then
				confirmText = "変更するフォルダ名は" & vbCrLf & _
					EditName & vbCrLf & _
					"でよろしいですか？"
				answer = MsgBox(confirmText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "フォルダ名の確認")
				If answer = MsgBoxResult.No Then
					' On No the dialog stays open, and an emptied box is refilled with the last
					' applied name.
					If NewNameTextBox.Text.Length = 0 Then
						NewNameTextBox.Text = EditName
					End If
					NewNameTextBox.Select()
					Exit Sub
				End If
			End If
		End If

		'1-3  フォルダ移動先の決定
		CurrentPath = TargetPathTextBox.Text           '配置パスにしたがったフルパスをセット
		' In mode 0 the target box still holds CurrentPath, so the caller gets the path back
		' unchanged.
		Close()                 '終了
	End Sub

	'----------------------------------------------------------------------------
	''<summary>
	''Form_loadイベントプロシージャ
	''</summary>
	Private Sub NodePasteForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		'-----------------------------------------------------------------------
		Dim i As Integer
		Dim x As Integer
		Dim p As Point

		' Uppercasing both lists once here lets MakeUniqueName match names without regard to case.
		SiblingNameList = SiblingNameList.ToUpper
		ChildNameList = ChildNameList.ToUpper

		CurrentPathTextBox.Text = CurrentPath

		' A three-character path such as "C:\" is a drive root: it already ends with a separator
		' and has no parent, so the sibling choice is switched off.
		If CurrentPath.Length = 3 Then
			'カレントパスはドライブ直下の場合
			Separator = ""
			ParentPath = ""
			SiblingPositionRadio.Enabled = False
		Else
			Separator = NorveRaFormat.DirectorySeparator
			i = CurrentPath.LastIndexOf(Separator)
			' The parent keeps its trailing separator. For example, "C:\A\B" gives i = 4 and "C:\A\".
			If i >= 2 Then
				'' ok
				ParentPath = CurrentPath.Substring(0, i + 1)
			Else
				ParentPath = ""
				'' ng - 表示対象にドライプのフォルダが存在しないのはあり得ない
			End If
		End If

		If ClipboardRootPath.Length = 3 Then
			OriginalName = "無題"
		Else
			' The name is the segment after the last separator, e.g. "D:\Work\Docs" gives "Docs".
			x = ClipboardRootPath.LastIndexOf(NorveRaFormat.DirectorySeparator)
			If x >= 2 Then
				OriginalName = ClipboardRootPath.Substring(x + 1)
			End If
		End If

		' Children go under CurrentPath plus a separator, e.g. "C:\A" gives "C:\A\", while "C:\"
		' stays as it is because Separator is empty.
		ChildBasePath = CurrentPath & Separator

		RootPathTextBox.Text = ClipboardRootPath

		TargetPathTextBox.Text = CurrentPath

		NewNameTextBox.Text = OriginalName
		EditName = OriginalName

		SamePathRadio.Select()

		' Puts the mouse pointer on the centre of the paste button.
		p = New Point(CInt(PasteButton.Width / 2), CInt(PasteButton.Height / 2))
		Cursor.Position = PasteButton.PointToScreen(p)
	End Sub

	Private Sub SamePathRadio_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SamePathRadio.CheckedChanged
		Dim canRename As Boolean

		' Renaming only applies when the content goes beside or inside the current node; going
		' back to the same path discards any edited target.
		canRename = Not SamePathRadio.Checked
		NewNameTextBox.Enabled = canRename
		ResetButton.Enabled = canRename
		SetButton.Enabled = canRename

		If SamePathRadio.Checked Then
			TargetPathTextBox.Text = CurrentPath
			PositionMode = 0       'カレントパスと同じ
		End If
	End Sub

	Private Sub SiblingPositionRadio_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SiblingPositionRadio.CheckedChanged
		If SiblingPositionRadio.Checked Then
			PositionMode = 1           '選択したノードと兄弟
			' Running SetButton_Click right after the mode changes re-checks the name against the
			' list for the new position and rebuilds the target path.
			SetButton_Click(Nothing, Nothing)
		End If
	End Sub

	Private Sub ChildPositionRadio_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChildPositionRadio.CheckedChanged
		If ChildPositionRadio.Checked Then
			PositionMode = 2           '選択したノードの子
			SetButton_Click(Nothing, Nothing)
		End If
	End Sub

	Private Sub ResetButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ResetButton.Click
		'----------------------------------------------------------------------------
		NewNameTextBox.Text = OriginalName
		EditName = OriginalName
		' Both branches make the original name unique; only the prefix differs, the parent path
		' for siblings and the child base path otherwise.
		If PositionMode = 1 Then
			EditName = MakeUniqueName(EditName)
			NewNameTextBox.Text = EditName
			TargetPathTextBox.Text = ParentPath & EditName
		Else
			EditName = MakeUniqueName(EditName)
			NewNameTextBox.Text = EditName
			TargetPathTextBox.Text = ChildBasePath & EditName
		End If
		NewNameTextBox.Select()
	End Sub

	Private Sub NewNameTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles NewNameTextBox.KeyPress
		'----------------------------------------------------------------------------
		If e.KeyChar = vbCr Then
			'代入の場合
			SetButton_Click(Nothing, Nothing)
		End If
	End Sub

	Private Sub SetButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SetButton.Click
		'----------------------------------------------------------------------------
		Dim errno As Integer
		Dim s As String
		Dim o As IO.FileInfo

		' The last applied name is kept so that an invalid entry can be rolled back.
		s = EditName
		EditName = NewNameTextBox.Text

		If EditName.Length = 0 Then
			EditName = OriginalName
			NewNameTextBox.Text = EditName
		End If
		' With the default limit, a 120-character name is cut to its first 100 characters.
		If EditName.Length > MaxNameLength Then
			EditName = EditName.Substring(0, MaxNameLength)
			NewNameTextBox.Text = EditName
		End If

		errno = 0
		Try
			' The FileInfo constructor throws on characters not allowed in a path, and that counts
			' as invalid.
			o = New IO.FileInfo(EditName)
		Catch
			errno = -1
		End Try
		If errno = -1 Then
			GoTo chkchr
		End If
		' errno is set to -1 before the checks so that every GoTo reaches chkchr as a failure;
		' only falling through all of them resets it to 0.
		errno = -1
		'//2101 名前の右端に"."を含んでいるか？ ---  START ---
		If EditName.Chars(EditName.Length - 1) = "."c Then
			GoTo chkchr
		End If
		'//2101 名前の右端に"."を含んでいるか？ ---  END ---
		'//1001 名前にコロン:が含まれている場合
		If EditName.Length >= 2 Then
			' A colon in the second place would make the name read like a drive.
			If EditName.Chars(1) = ":"c Then GoTo chkchr
		End If
		'//1002 名前に"\"が含まれていたら
		If (EditName.IndexOf("\") >= 0) OrElse _
		  (EditName.IndexOf("/") >= 0) Then GoTo chkchr
		'//1003 先頭に"."が含まれていれば
		If EditName.Chars(0) = "."c Then GoTo chkchr

		errno = 0
chkchr:
		If errno = -1 Then
			MsgBox("不正文字が使用されています", MsgBoxStyle.Exclamation, "フォルダ名の入力")
			' The box and EditName return to the previous name, and the target path is left as it
			' was.
			NewNameTextBox.Text = s
			EditName = s
			NewNameTextBox.Select()
			Exit Sub
		End If

		If EditName.Length >= 1 Then
			EditName = MakeUniqueName(EditName)
			NewNameTextBox.Text = EditName
			If PositionMode = 1 Then
				TargetPathTextBox.Text = ParentPath & EditName
			Else
				TargetPathTextBox.Text = ChildBasePath & EditName
			End If
		End If
	End Sub

	Private Sub PathTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CurrentPathTextBox.TextChanged, RootPathTextBox.TextChanged, TargetPathTextBox.TextChanged
		'ゴミ取り
		CType(sender, TextBox).SelectionStart = CType(sender, TextBox).Text.Length
	End Sub

	'----------------------------------------------------------------------------
	''<summary>
	''問題点!!
	''</summary>
	''<remarks>
	''catenateしてパスを作るが
	''既存のノードと重なる場合その名称を変えて使用したい
	''単純に使用できなかった場合には (2) から順に付加してゆくことで
	''新規の名称を作る
	''</remarks>
	Public Function MakeUniqueName(ByVal s As String) As String
		'-----------------------------------------------------------------------
		Dim candidate As String
		Dim suffixNumber As Integer
		Dim baseName As String

		' Names in the lists sit between slashes, as in "/DOCS/DOCS(2)/", so searching for
		' "/NAME/" matches whole names only; with that list, "docs" and "docs(2)" are both found
		' and "docs(3)" is returned.
		candidate = s
		baseName = s
		suffixNumber = 2

		Do
			s = "/" & candidate.ToUpper & "/"    'パスを変更しているため、その分もここはスラッシュを足しておかないとだめ。
			' Mode 2, and also mode 0, check against the child list.
			If PositionMode = 1 Then
				If SiblingNameList.IndexOf(s) = -1 Then
					Return candidate
				End If
			Else
				If ChildNameList.IndexOf(s) = -1 Then
					Return candidate
				End If
			End If
			' The suffix is always added to the base name and not to the last candidate, so the
			' tries run name(2), name(3) and so on; the loop exits only on a name that is absent.
			candidate = baseName & "(" & suffixNumber.ToString() & ")"
			suffixNumber += 1
		Loop
	End Function
End Class
