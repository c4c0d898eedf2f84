' A picker dialog: it lists locations parsed from _sourceText, records the chosen location's
' number and text type in public fields, and stores which button closed it in Tag. _sourceText
' must be set before the form loads, because Load parses it.
Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic

Public Class TextImportForm
	''' <summary>
	''' Four characters per location line, in combo order, so combo index i maps to characters i*4
	''' through i*4+3.
	''' </summary>
	Dim codeNumber As String = ""
	Public _selectedTypeIndex As Integer = 0
	Public _selectedPageNumber As Integer = 0
	Public _sourceText As String = ""

	Private Sub F_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Tag stays "0" when the form closes without one of the three buttons.
		Me.Tag = "0"

		Call fileSetup()

		' Setting SelectedIndex raises SelectedIndexChanged, which fills the matching public
		' field.
		TypeCombo.SelectedIndex = 0

		LocationCombo.SelectedIndex = 0

		'カーソル位置をボタン中央に移動
		Windows.Forms.Cursor.Position = AppendChildButton.PointToScreen(New Point(CInt(AppendChildButton.Width / 2), CInt(AppendChildButton.Height / 2)))

	End Sub

	Private Sub fileSetup()

		'テキストの種類（一覧）
		TypeCombo.Items.Clear()
		TypeCombo.Items.Add("階層付テキスト(半角ピリオド)")
		' Only one type exists, so _selectedTypeIndex stays 0.
		TypeCombo.Enabled = False

		'テキストの保管場所（一覧）
		Dim itmFile() As String = _sourceText.Split(ControlChars.Cr)

		With LocationCombo
			.Items.Clear()

			For ii As Integer = 0 To itmFile.Length - 1
				Dim line As String = itmFile(ii)
				Dim commaIndex As Integer = line.IndexOf(","c)
				Dim sv As Integer = Integer.Parse((line.Substring(0, commaIndex)))
				Dim ss As String = "0000" & line.Substring(0, commaIndex)
				' Example: "7,Notes" gives "00007", whose last four characters "0007" are
				' appended.
				codeNumber &= ss.Substring(ss.Length - 4)
				' Numbers above 2 get the text-page suffix.
				If sv > 2 Then
					.Items.Add(line.Substring(commaIndex + 1) & " (テキストページ)")
				Else
					.Items.Add(line.Substring(commaIndex + 1))
				End If
			Next

		End With

	End Sub


	'本文対象物のアイテムINDEX
	Private Sub SelectedItem(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocationCombo.SelectedIndexChanged
		' Example: index 2 reads characters 8–11, so "0007" gives 7.
		_selectedPageNumber = Integer.Parse(codeNumber.Substring(LocationCombo.SelectedIndex * 4, 4))
	End Sub

	'TV. 種類選択
	Private Sub TextType(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeCombo.SelectedIndexChanged
		_selectedTypeIndex = TypeCombo.SelectedIndex
	End Sub

	'ボタンカラー
	Private Sub EnterButtonColor(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AppendChildButton.Enter, MergeButton.Enter, DismissButton.Enter
		CType(sender, Button).BackColor = Color.FromArgb(128, 255, 128)		'zzzPDA /009
	End Sub
	Private Sub LeaveButtonColor(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AppendChildButton.Leave, MergeButton.Leave, DismissButton.Leave
		CType(sender, Button).BackColor = Me.BackColor
	End Sub


	Private Sub Focus(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
	Handles AppendChildButton.MouseMove, MergeButton.MouseMove, DismissButton.MouseMove			'zzzPDA　アクティブなコントロールが上と異なる場合
		' Selecting only on change avoids calling Select on every mouse move.
		If Me.ActiveControl Is CType(sender, Control) Then Exit Sub

		'zzzPDA　フォーカス移行
		CType(sender, Button).Select()

	End Sub

	Private Sub ButtonOK(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AppendChildButton.Click, MergeButton.Click, DismissButton.Click
		' Tag becomes the clicked button's name without its first three characters, identifying
		' which button closed the form.
		Me.Tag = CType(sender, Button).Name.Substring(3)		'zzzPDA
		Me.Close()
	End Sub

End Class
