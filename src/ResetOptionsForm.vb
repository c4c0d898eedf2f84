''' <summary>
''' A modal option dialog for resetting or pasting font and background colour. Load picks defaults
''' and reshapes the buttons from _operationMode and _targetPageName, which the caller sets before
''' showing the form. A button click stores the radio choice in _selectedMode and the button number
''' in _chosenButton, then closes the form. The caller reads both fields afterwards. Closing the
''' form any other way leaves the Load defaults: mode 3 and button 5, meaning cancel.
''' </summary>
Public Class ResetOptionsForm
    ''' <summary>
    ''' 使用者の行った指定
    ''' 1: フォント / 2: 背景色 / 3: フォントと背景色
    ''' </summary>
    ''' <remarks></remarks>
    Public _selectedMode As Integer

    ''' <summary>
    ''' おされたボタンの番号
    ''' <list type="bullet">
    ''' <item>1: 現在のページ(単体)のボタンがおされた</item>
    ''' <item>2: 2 番目のボタンがおされた</item>
    ''' <item>3: 3 番目のボタンがおされた</item>
    ''' <item>4: 4 番目のボタンがおされた</item>
    ''' <item>5: キャンセル</item>
    ''' </list>
    ''' </summary>
    ''' <remarks></remarks>
    Public _chosenButton As Integer

    ''' <summary>
    ''' この form の実行モード
    ''' 1: 単体のリセットモード
    ''' 10: ツリービューへの貼り付けモード
    ''' 20: リストビューへの貼り付けモード
    ''' それ以外の 10 以上: テキストページへの貼り付けモード
    ''' それ以外: リセットモード
    ''' </summary>
    ''' <remarks></remarks>
    Public _operationMode As Integer

    ''' <summary>
    ''' 貼り付けモード時にボタンに表示する文字列の元
    ''' </summary>
    ''' <remarks></remarks>
    Public _targetPageName As String

    Private Sub sndCmd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentPageButton.Click, AllPagesButton.Click, AllTextPagesButton.Click, NonTextPagesButton.Click, AbortButton.Click
        ' Every handled button, cancel included, records the radio choice, so _selectedMode is set
        ' even when the user aborts.
        If Me.ResetFontRadio.Checked = True Then
            Me._selectedMode = 1
        ElseIf Me.ResetBackRadio.Checked = True Then
            Me._selectedMode = 2
        Else
            Me._selectedMode = 3
        End If
        ' The fourth character of the clicked button's Name must be one digit; Integer.Parse
        ' throws on anything else, and that digit becomes _chosenButton.
        Me._chosenButton = Integer.Parse(CType(sender, Button).Name.Substring(3, 1))
        Me.Close()
    End Sub

    Private Sub focusGOt(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentPageButton.Enter, AllPagesButton.Enter, AllTextPagesButton.Enter, NonTextPagesButton.Enter, AbortButton.Enter
        ' Highlights the focused button green; Leave restores the form colour, so only the focused
        ' button stays highlighted.
        CType(sender, Button).BackColor = Color.FromArgb(128, 255, 128)
    End Sub
    Private Sub focusQUITt(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentPageButton.Leave, AllPagesButton.Leave, AllTextPagesButton.Leave, NonTextPagesButton.Leave, AbortButton.Leave
        CType(sender, Button).BackColor = Me.BackColor
    End Sub
    'アクティブなコントロールでなければ、マウスカーソルのホバーでボタンにフォーカスを移動する。

    Private Sub btnMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CurrentPageButton.MouseMove, AllPagesButton.MouseMove, AllTextPagesButton.MouseMove, NonTextPagesButton.MouseMove, AbortButton.MouseMove
        ' Select moves the focus, which raises the Enter and Leave handlers and so moves the
        ' highlight along with the mouse.
        If sender Is Me.ActiveControl Then
            Return
        Else
            CType(sender, Button).Select()
        End If
    End Sub

    Private Sub formload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These defaults match each other, and button 5 stands for cancel when the form is closed
        ' without a click.
        Me.ResetBothRadio.Checked = True
        Me._selectedMode = 3
        Me._chosenButton = 5

        REM 実行モードの値で処理分岐
        If Me._operationMode = 1 Then
            ' Single reset mode keeps one action button. Cancel takes the second slot, and the
            ' form shrinks by the three freed button heights.
            Me.AbortButton.Location = Me.AllPagesButton.Location
            Me.AllPagesButton.Visible = False
            Me.AllTextPagesButton.Visible = False
            Me.NonTextPagesButton.Visible = False
            Me.CurrentPageButton.Text = "リセット実行"
            Me.Height -= Me.AbortButton.Height * 3
        ElseIf Me._operationMode >= 10 Then
            Me.Text = "フォントと背景色の貼り付け"
            Me.ResetFontRadio.Text = "フォントの貼り付け(&1)"
            Me.ResetBackRadio.Text = "背景色の貼り付け(&2)"
            Me.ResetBothRadio.Text = "フォントと背景色の貼り付け(&3)"
            ' Drops the last four characters of the page name, so a 10-character name keeps its
            ' first 6; the name must be non-null and at least 4 characters long.
            Me.CurrentPageButton.Text = Me._targetPageName.Substring(0, Me._targetPageName.Length - 4) + "に貼り付け"
            If Me._operationMode = 10 Then
                Me.AllPagesButton.Text = "現在のページのツリービューとその説明に貼り付け"
                Me.AllTextPagesButton.Text = "全ページのツリービューとその説明に貼り付け"
                If Me._targetPageName.IndexOf("ツリー") >= 0 Then
                    Me.NonTextPagesButton.Text = "全ページのツリービューに貼り付け"
                Else
                    Me.NonTextPagesButton.Text = "全ページのツリービューの説明に貼り付け"
                End If
            ElseIf Me._operationMode = 20 Then
                Me.AllPagesButton.Text = "現在のページのリストビューとその説明に貼り付け"
                Me.AllTextPagesButton.Text = "全ページのリストビューとその説明に貼り付け"
                If Me._targetPageName.IndexOf("リスト") >= 0 Then
                    Me.NonTextPagesButton.Text = "全ページのリストビューに貼り付け"
                Else
                    Me.NonTextPagesButton.Text = "全ページのリストビューの説明に貼り付け"
                End If
            Else
                ' Any other mode of 10 or more keeps two action buttons and shrinks the form by
                ' two button heights.
                Me.AllPagesButton.Text = "すべてのテキストページに貼り付け"
                Me.AbortButton.Location = Me.AllTextPagesButton.Location
                Me.AllTextPagesButton.Visible = False
                Me.NonTextPagesButton.Visible = False
                Me.Height -= Me.AbortButton.Height * 2
            End If
        End If
        ' Puts the mouse pointer on the centre of the first button; for a 200×40 button that is
        ' (100, 20) converted to screen coordinates.
        Cursor.Position = Me.CurrentPageButton.PointToScreen(New Point(CInt(Me.CurrentPageButton.Width / 2), CInt(Me.CurrentPageButton.Height / 2)))
    End Sub
End Class
