''' <summary>
''' A dialog that lets the user pick a text type (or, when _exportMode is 1, a root window) and an
''' output entry, and hands the choice back through its public fields. The caller sets _exportMode,
''' _textSourceList, _iconFlag, _countSuffix and _rootWindow before showing it. On load,
''' createStartList fills both combo boxes and builds the key strings strh4 and strhCombo in the
''' same order as the combo items. The SelectedIndexChanged handlers turn the selected index back
''' into _selectedFolderId and _selectedTextCode. When a button closes the dialog, Tag holds part of
''' that button's name and _iconFlag mirrors the checkbox.
''' </summary>
Public Class ExportDialog
    Public _selectedTextCode As Integer = 0
    Public _selectedFolderId As Integer = 0
    Public _textSourceList As String = ""
    Public _iconFlag As Integer = 1
    Public _countSuffix As String = ""
    ''' <summary>
    ''' Each OutputCombo item has a four-digit decimal key here, so item i's key is at offset i*4.
    ''' </summary>
    Private strh4 As String = ""
    Public _textTypeList As String = ""
    ''' <summary>
    ''' Each TextTypeCombo item has an eight-digit hex key here, so item i's key is at offset i*8.
    ''' </summary>
    Private strhCombo As String = ""
    Public _exportMode As Integer = 0
    Public _rootWindow As Integer = 0

    '初期化
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Activated fires every time the form regains focus, so in mode 1 the window list is rebuilt
    ''' and the selection goes back to the first entry.
    ''' </summary>
    Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If _exportMode = 1 AndAlso _textTypeList.Length > 0 Then
            mainWindows()
            createCombos()
            TextTypeCombo.SelectedIndex = 0
        End If
    End Sub

    '初期化
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' "0" stays in Tag if the dialog is closed without either button.
        Me.Tag = "0"
        IconNumberCheck.Checked = _iconFlag = 1

        Call createStartList()

        TextTypeCombo.SelectedIndex = 0
        OutputCombo.SelectedIndex = 0

        If _exportMode = 1 Then
            IconNumberCheck.Visible = False
            TextTypeLabel.Text = "(&1)ルートとなるウィンドウ"
            HiddenLabel.Text = "次のウィンドウの内部のウィンドウクラスの階層がエクスポートの対象になります"
            HiddenLabel.Location = New Point(8, 72)
            HiddenLabel.Visible = True
            Me.Text = "ウィンドウの階層をエクスポートする"
        End If


        ' Moves the pointer onto the centre of OK; the MouseMove handler then selects that button.
        System.Windows.Forms.Cursor.Position = OkButton.PointToScreen(New Point(CInt(OkButton.Width / 2), CInt(OkButton.Height / 2)))

    End Sub

    Private Sub createStartList()
        TextTypeCombo.Items.Clear()

        If _exportMode = 0 Then
            ' Mode 0 has one entry whose key is all zeros.
            _textTypeList = "00000000階層付テキスト(半角ピリオド)"
            RootCountLabel.Text = RootCountLabel.Text & _countSuffix
        Else
            mainWindows()
        End If

        createCombos()

        ' Entries are separated by CR and have the form "id,label". For example, "12,Desktop" is
        ' padded to "000012", its last four characters "0012" are stored, and "Desktop" is shown.
        ' An entry without a comma or with a non-numeric id throws.
        Dim arr As String() = _textSourceList.Split(ControlChars.Cr)

        With OutputCombo
            .Items.Clear()
            Dim i As Integer = 0

            For i = 0 To arr.Length - 1
                Dim str As String = arr(i)
                Dim idx As Integer = str.IndexOf(","c)
                Dim hexa As Integer = Integer.Parse(str.Substring(0, idx))
                Dim hexaStr As String = "0000" & str.Substring(0, idx)
                strh4 = strh4 & hexaStr.Substring(hexaStr.Length - 4)
                .Items.Add(str.Substring(idx + 1))
            Next i
        End With
    End Sub

    Private Sub mainWindows()

        Dim win As Integer = _rootWindow
        Dim targetIndex As Integer = 0
        Dim buffer As WindowApi.TextBuffer
        Dim i As Integer = 0

        buffer.Text = ""

        _textTypeList = ""

        ' Steps from _rootWindow with GetWindow(..., 2) until the result is 0 or _rootWindow
        ' again. The first visible window with a title and a nonzero GetWindow(..., 5) result
        ' becomes the first entry.
        Do
            win = WindowApi.GetWindow(win, 2)

            If win = 0 OrElse win = _rootWindow Then
                Exit Do
            End If

            WindowApi.GetWindowText(win, buffer, 300)

            If WindowApi.IsWindowVisible(win) AndAlso buffer.Text.Length <> 0 AndAlso WindowApi.GetWindow(win, 5) <> 0 Then
                _textTypeList = win.ToString("x8") & buffer.Text
                targetIndex = win
                Exit Do
            End If

        Loop


        ' CollectWindows fills arr in groups of three: the label at offset 0 and the handle at
        ' offset 1. The window already chosen above is skipped so it isn't listed twice.
        Dim arr As New System.Collections.ArrayList
        WindowApi.CollectWindows(arr)

        For i = 0 To arr.Count \ 3 - 1
            Dim chWin As Integer = DirectCast(arr(i * 3 + 1), Integer)
            If chWin <> targetIndex Then
                Dim strChild As String = DirectCast(arr(i * 3), String)
                If _textTypeList.Length = 0 Then
                    _textTypeList = chWin.ToString("x8") & strChild
                Else
                    _textTypeList = _textTypeList & vbCr & chWin.ToString("x8") & strChild
                End If
            End If

        Next i
    End Sub



    Private Sub createCombos()
        ' Every entry must have at least eight characters. For example, "0001a2b3Notepad" gives
        ' the key "0001a2b3" and shows "Notepad".
        Dim arr As String() = _textTypeList.Split(ControlChars.Cr)
        strhCombo = ""

        With TextTypeCombo
            .Items.Clear()

            Dim intFirst As Integer = 8
            Dim i As Integer = 0
            For i = 0 To arr.Length - 1
                Dim str As String = arr(i)
                strhCombo = strhCombo & str.Substring(0, intFirst)
                .Items.Add(str.Substring(intFirst))
            Next i

        End With


    End Sub

    Private Sub OutputCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutputCombo.SelectedIndexChanged
        _selectedFolderId = Integer.Parse(strh4.Substring(OutputCombo.SelectedIndex * 4, 4))
    End Sub

    Private Sub TextTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextTypeCombo.SelectedIndexChanged
        ' For example, index 2 reads characters 16 to 23 and parses them as hex.
        _selectedTextCode = _
            Integer.Parse( _
                strhCombo.Substring(TextTypeCombo.SelectedIndex * 8, 8) _
                , System.Globalization.NumberStyles.HexNumber)
        If _exportMode = 1 Then
            RootCountLabel.Text = TextTypeCombo.SelectedItem.ToString
        End If

    End Sub

    Private Sub btn_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Enter, OkButton.Enter
        ' The button gets a light green colour while it has focus; the Leave handler gives it the
        ' form's colour again.
        CType(sender, System.Windows.Forms.Button).BackColor = Color.FromArgb(&H80, &HFF, &H80)
    End Sub

    Private Sub btn_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Leave, OkButton.Leave
        CType(sender, System.Windows.Forms.Button).BackColor = Me.BackColor
    End Sub

    Private Sub btn_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CancelButton.MouseMove, OkButton.MouseMove
        If sender Is Me.ActiveControl Then Exit Sub
        CType(sender, System.Windows.Forms.Button).Select()
    End Sub

    Private Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click, OkButton.Click
        If IconNumberCheck.Checked Then
            _iconFlag = 1
        Else
            _iconFlag = 0
        End If

        ' Tag gets the button's Name from its fourth character on, which tells which button closed
        ' the dialog.
        Me.Tag = CType(sender, System.Windows.Forms.Button).Name.Substring(3)
        Me.Close()
    End Sub

End Class
