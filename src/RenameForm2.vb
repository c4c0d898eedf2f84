Public Class RenameForm2
    Public _symbolsAll As String
    Public _markedSymbols As String
    Public _prefixText As String
    Public _checkMode As Integer
    ''' <summary>
    ''' The sixteen symbol buttons in fixed order 0 to 9 then A to F; the index of each decides its
    ''' symbol and its shortcut letter, and FormClosed reads the final selection from this array.
    ''' </summary>
    Private _symbolButtons() As Windows.Forms.Control

    ''' <summary>
    ''' The symbols allowed in a prefix: the distinct non-whitespace characters of _symbolsAll, cut
    ''' to at most 16. ValidatePrefix rejects any prefix character that is not in it.
    ''' </summary>
    Public _titleCharSet As String
    Private _okClicked As Integer = 0

    ''' <summary>
    ''' A LightGreen background is the only record of a selected symbol, so a click toggles between
    ''' LightGreen and PaleGoldenrod. Focus then returns to TitleBox so that typing still edits the
    ''' title.
    ''' </summary>
    Private Sub SymbolButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Windows.Forms.Button = CType(sender, Windows.Forms.Button)
        If ctl.BackColor = Drawing.Color.LightGreen Then
            ctl.BackColor = Drawing.Color.PaleGoldenrod
        Else
            ctl.BackColor = Drawing.Color.LightGreen
        End If
        TitleBox.Select()
    End Sub

    Private Sub SymbolButton_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        TitleBox.Select()
    End Sub

    Private Sub RenameForm2_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Only the OK button gives OK, so closing by Cancel, Esc or the window button puts no
        ' prefix back on the title. Mono raises FormClosed while the OK button sets DialogResult,
        ' before the button's Click handler runs, so the result is read here, not _okClicked.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then

            ' Rebuilds the prefix from the first character of each LightGreen button, in button
            ' order. For example, green on buttons 0 and 4 with title "abc" gives "▼●_abc".
            _prefixText = ""
            For Each ctl As System.Windows.Forms.Control In _symbolButtons
                If ctl.BackColor = Drawing.Color.LightGreen Then
                    _prefixText &= ctl.Text.Chars(0)
                End If
            Next
            ' With nothing selected, the title keeps no prefix and no underscore is added.
            If _prefixText.Length >= 1 Then
                TitleBox.Text = _prefixText & "_" & TitleBox.Text
            End If
        End If
    End Sub


    Private Sub RenameForm2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me._symbolsAll = ("▼▽◆◇●○■□★☆+@※◎↑↓")

        Me._markedSymbols = ("■★▼▽")

        Dim uniqueChars As String
        Dim ch As Char
        Dim i As Integer

        '重複する文字の削除
        uniqueChars = ""

        ' Keeps the first occurrence of each character, in order, and drops whitespace.
        Dim source As String = Me._symbolsAll


        ' 文字列を１文字ずつチェックする
        For i = 0 To source.Length - 1

            ch = source.Chars(i)

            ''空白は削除
            If Char.IsWhiteSpace(ch) = False Then

                ' すでに追加している文字の場合はスキップ
                If uniqueChars.IndexOf(ch) <> -1 Then Continue For

                ' 文字列の末尾に１文字追加する
                uniqueChars &= ch
            End If
        Next

        '文字数のあってない場合はスペース追加し16文字に
        If uniqueChars.Length <= 15 Then
            ' A shorter set is padded with spaces to 16 so that every button gets one character.
            ' The padded positions become hidden buttons in the loop below, while _titleCharSet
            ' keeps only the real symbols. The shown _symbolsAll has 16 distinct characters, so it
            ' takes the Else branch.
            _titleCharSet = uniqueChars
            uniqueChars &= Space(16 - uniqueChars.Length)
        Else
            uniqueChars = uniqueChars.Substring(0, 16)
            _titleCharSet = uniqueChars
        End If

        Me._symbolButtons = New System.Windows.Forms.Control(15) {SymbolButton0, SymbolButton1, SymbolButton2, SymbolButton3, SymbolButton4, SymbolButton5, SymbolButton6, SymbolButton7, SymbolButton8, SymbolButton9, _
        SymbolButtonA, SymbolButtonB, SymbolButtonC, SymbolButtonD, SymbolButtonE, SymbolButtonF}

        Dim letterLabels() As Windows.Forms.Control = New System.Windows.Forms.Control(15) {LetterLabelA, LetterLabelB, LetterLabelC, LetterLabelD, LetterLabelE, LetterLabelF, LetterLabelG, LetterLabelH, LetterLabelI, LetterLabelJ, _
          LetterLabelK, LetterLabelL, LetterLabelM, LetterLabelN, LetterLabelO, LetterLabelP}


        Dim index As Integer = 0
        Dim symbols As String = uniqueChars
        For Each ch In symbols

            ''空白の場合は無効にする
            If Char.IsWhiteSpace(ch) = False Then
                'イベント追加　表示文字追加　&文字でショートカットにする
                AddHandler _symbolButtons(index).Click, New System.EventHandler(AddressOf SymbolButton_Click)
                AddHandler _symbolButtons(index).Enter, New System.EventHandler(AddressOf SymbolButton_Enter)
                ' The symbol comes first because FormClosed and ValidatePrefix read Text.Chars(0).
                ' The "&" makes the next letter the mnemonic, so index 2 gives "◆&C" and Alt+C,
                ' matching LetterLabelC.
                _symbolButtons(index).Text = ch.ToString & "&" & ChrW(Asc("A"c) + index)
            Else
                ' Padding positions get no handlers, and both the button and its letter label are
                ' hidden.
                _symbolButtons(index).Visible = False
                letterLabels(index).Visible = False
            End If
            index += 1
        Next

        '指定名称の_より前の部分を取得
        Dim title As String
        ' Splits an existing title at its first underscore. For example, "▼★_abc" gives prefix
        ' "▼★" and rest "abc". A one-character title is skipped. A title with no underscore, with
        ' one at position 0, or with one as its last character is left unchanged.
        title = TitleBox.Text
        Dim rest As String = ""
        If title.Length <> 1 Then
            Me._prefixText = ""
            Dim separatorIndex As Integer = title.IndexOf("_"c)
            If (separatorIndex <= 0) OrElse _
             (separatorIndex = title.Length - 1) Then
                Return
            End If
            Me._prefixText = title.Substring(0, separatorIndex)
            rest = title.Substring(separatorIndex + 1)
            ' If the parsed prefix fails the check-only pass, the title is left whole. Otherwise
            ' the prefix is stripped from the box, and the applying pass marks its buttons green.
            If Me.ValidatePrefix(Me._prefixText, 0) = 0 Then Return
            TitleBox.Text = rest
            Me.ValidatePrefix(Me._prefixText, -1)
        End If

    End Sub


    ''' <summary>
    ''' Sets the prefix to _markedSymbols, and, when _checkMode is 1, turns the buttons whose symbol
    ''' is in it LightGreen. When _checkMode is 1 and a button's symbol is not marked, mode becomes
    ''' 1, so a Click handler is added to each later button in the loop. The second loop repeats the
    ''' same work with mode as the first left it.
    ''' </summary>
    Private Sub ApplyMarkedSymbols(ByVal mode As Integer)

        _prefixText = _markedSymbols

        For Each btn As System.Windows.Forms.Control In Me._symbolButtons

            If mode = 1 Then
                AddHandler btn.Click, New System.EventHandler(AddressOf Me.SymbolButton_Click)
            End If

            Dim symbol As Char = btn.Text.Chars(0)

            If _checkMode = 1 Then

                If _markedSymbols.IndexOf(symbol) <> -1 Then
                    btn.BackColor = Drawing.Color.LightGreen
                Else
                    mode = 1
                End If


            End If
        Next

        For Each btn As System.Windows.Forms.Control In Me._symbolButtons

            If mode = 1 Then
                AddHandler btn.Click, New System.EventHandler(AddressOf Me.SymbolButton_Click)
            End If
            Dim symbol As Char = btn.Text.Chars(0)
            If _checkMode = 1 Then

                If _markedSymbols.IndexOf(symbol) <> -1 Then
                    btn.BackColor = Drawing.Color.LightGreen
                Else
                    mode = 1
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Returns 1 only if the prefix repeats no character and every character is in _titleCharSet.
    ''' For example, "★★" and "★A" both give 0. With mode 0 it only reports. Any other mode stores
    ''' the result in _checkMode and updates the buttons, and the function then returns the default
    ''' 0.
    ''' </summary>
    Private Function ValidatePrefix(ByVal prefix As String, ByVal mode As Integer) As Integer
        Dim isCheckOnly As Boolean = (mode = 0)

        ' The same sixteen buttons in the same order as _symbolButtons. This array is built
        ' locally, so the method does not depend on Load having filled that field.
        Dim buttons() As Windows.Forms.Control = New System.Windows.Forms.Control(15) {SymbolButton0, SymbolButton1, SymbolButton2, SymbolButton3, SymbolButton4, SymbolButton5, SymbolButton6, SymbolButton7, SymbolButton8, SymbolButton9, SymbolButtonA, SymbolButtonB, SymbolButtonC, SymbolButtonD, SymbolButtonE, SymbolButtonF}
        Dim validFlag As Integer = 1
        Dim seen As String = ""
        For count As Integer = 0 To prefix.Length - 1
            If seen.IndexOf(prefix.Chars(count)) = -1 Then
                seen &= prefix.Chars(count)
            Else
                validFlag = 0
                Exit For
            End If
        Next

        If validFlag = 1 Then
            For count As Integer = 0 To prefix.Length - 1
                If Me._titleCharSet.IndexOf(prefix.Chars(count)) = -1 Then
                    validFlag = 0
                    Exit For
                End If
            Next
        End If

        If isCheckOnly Then
            ValidatePrefix = validFlag
        Else
            Me._checkMode = validFlag
            For Each btn As Windows.Forms.Control In buttons
                Dim symbol As Char = btn.Text.Chars(0)
                If Me._checkMode = 1 Then
                    btn.Enabled = True
                    ' This step only adds green and never clears it, so earlier selections stay.
                    ' An invalid prefix instead disables every button.
                    If prefix.IndexOf(symbol) <> -1 Then btn.BackColor = Drawing.Color.LightGreen
                Else
                    btn.Enabled = False
                End If
            Next
        End If
    End Function

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me._okClicked = 1
    End Sub

End Class
