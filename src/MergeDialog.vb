''' <summary>
''' A modal dialog that asks how to merge. The caller sets _mergeMode before showing it, and after
''' it closes reads the chosen button from Tag. Every choice button shares four handlers. Click
''' records the button's name in Tag and closes the form. Enter and Leave toggle a green highlight.
''' MouseMove gives focus to the hovered button, so the highlight follows the mouse. On load,
''' _mergeMode decides which controls stay enabled and where the mouse cursor is placed.
''' </summary>
Public Class MergeDialog

    '// フォームモーダル表示時の引き数設定
    '// 引き数：_mergeMode
    '// 戻り値：選択されたボタンに結びつけた対応値(String)
    '        ：キャンセルの場合は"0"
    Public _mergeMode As Integer           '// 表示するボタン数の連続値(0からの開始)
    Private Sub Finish(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            AbortButton.Click, OverwriteButton.Click, AddKeepStructureButton.Click, AddAllButton.Click, AddToFolderButton.Click, CombineCurrentDescButton.Click, ExtractBothButton.Click, ExtractCommonButton.Click, DeleteCommonButton.Click
        ' The result is the clicked button's Name with its first three characters removed, so
        ' renaming a button in the designer changes the value the caller receives.
        Me.Tag = CType(sender, Button).Name.Substring(3)
        Me.Close()
    End Sub
    Private Sub ColorON(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            AbortButton.Enter, OverwriteButton.Enter, AddKeepStructureButton.Enter, AddAllButton.Enter, AddToFolderButton.Enter, CombineCurrentDescButton.Enter, ExtractBothButton.Enter, ExtractCommonButton.Enter, DeleteCommonButton.Enter
        CType(sender, Button).BackColor = Color.FromArgb(128, 255, 128) '// 淡い緑色
    End Sub
    Private Sub ColorOFF(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            AbortButton.Leave, OverwriteButton.Leave, AddKeepStructureButton.Leave, AddAllButton.Leave, AddToFolderButton.Leave, CombineCurrentDescButton.Leave, ExtractBothButton.Leave, ExtractCommonButton.Leave, DeleteCommonButton.Leave
        ' Restores the form's own background rather than a fixed colour, so the button blends back
        ' in whatever the form colour is.
        CType(sender, Button).BackColor = Me.BackColor
    End Sub
    Private Sub KeyCursor(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
            AbortButton.MouseMove, OverwriteButton.MouseMove, AddKeepStructureButton.MouseMove, AddAllButton.MouseMove, AddToFolderButton.MouseMove, CombineCurrentDescButton.MouseMove, ExtractBothButton.MouseMove, ExtractCommonButton.MouseMove, DeleteCommonButton.MouseMove
        With CType(sender, Button)
            ' Selecting only when the button is not already active avoids re-selecting it on every
            ' mouse move while the pointer stays over it.
            If .Equals(Me.ActiveControl) Then
                Exit Sub '// すでにフォーカスがあるときは何もしない
            Else
                .Select() '// マウスの移動(フォーカスオーヴァー)
            End If
        End With
    End Sub
    Private Sub FrmLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With _mergeMode of 2 or more, every control keeps its designer state and the cursor
        ' starts on OverwriteButton.
        Dim btn As Button = Me.OverwriteButton
        If _mergeMode <= 1 Then
            '// ボタンがないか単独の時はマウスカーソルをキャンセルボタン上に
            Me.OverwriteButton.Enabled = False
            Me.AddKeepStructureButton.Enabled = False
            Me.AddAllButton.Enabled = False
            Me.AddToFolderButton.Enabled = False
            Me.CombineCurrentDescButton.Enabled = False
            Me.ExtractBothButton.Enabled = False
            Me.ExtractCommonButton.Enabled = False
            Me.DeleteCommonButton.Enabled = False
            Me.NewPrefixTextBox.Enabled = False
            Me.AddedPrefixTextBox.Enabled = False
            Me.SeparatorTextBox.Enabled = False
            Me.DescriptionMergeCombo.Enabled = False
            ' A _mergeMode of 0 or below leaves only the cancel button usable. Exactly 1
            ' re-enables OverwriteButton alone; the prefix and separator fields stay disabled.
            If _mergeMode <> 1 Then
                btn = Me.AbortButton '// 可能表示ボタンなしはキャンセルボタン
            Else
                Me.OverwriteButton.Enabled = True '// 可能表示ボタン1つの時は、そのボタンにカーソルを合わせる
                btn = Me.OverwriteButton
            End If
        End If
        With btn
            ' PointToScreen converts the button's centre from client to screen coordinates,
            ' because Cursor.Position is in screen coordinates.
            System.Windows.Forms.Cursor.Position = .PointToScreen(New Drawing.Point(CInt(.Width / 2), CInt(.Height / 2)))
        End With
    End Sub

    Private Sub DescriptionMergeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DescriptionMergeCombo.SelectedIndexChanged
        With CType(sender, ComboBox)
            ' Only the first combo item enables the three text fields; any other index, including
            ' -1 for no selection, disables them.
            Dim isJoin As Boolean = (.SelectedIndex = 0) '// 選択された場合 = 連結の時だけ追加文字列入力可能
            Me.NewPrefixTextBox.Enabled = isJoin
            Me.AddedPrefixTextBox.Enabled = isJoin
            Me.SeparatorTextBox.Enabled = isJoin
        End With
    End Sub
End Class
