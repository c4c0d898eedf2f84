''' <summary>
''' Shows a choice dialog whose title, message and button captions depend on Mode, and reports the
''' chosen option as an integer in the form's Tag. On load it picks the texts, stretches the buttons
''' in layout style 2, hides surplus buttons according to their numeric Tag, and makes the last
''' visible button the cancel button. Mode must be set before the form loads, and Tag is read after
''' it closes. ButtonClick stores the button's Tag, so the cancel button, whose Tag is rewritten to
''' "0", reports 0.
''' </summary>
Public Class RootOpenForm
    ''' <summary>
    ''' Set before loading. Values 1 to 4 choose a text set, and any other value is reset to 0,
    ''' which keeps the button captions from the designer.
    ''' </summary>
    Public Mode As Integer = 0
    ''' <summary>
    ''' Layout style. Style 2 makes each button taller to hold longer captions.
    ''' </summary>
    Private intStyle As Integer = 1
    ''' <summary>
    ''' Number of buttons the layout is designed for. It is also the count used to grow or shrink
    ''' the form's height.
    ''' </summary>
    Private Const intButtonStatStandard As Integer = 4
    Public Notice As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim prntCtl As Control
        Dim firstButton As Control
        Dim ButtonText() As String
        Dim ButtonHeight As Integer
        Dim TopPoint As Integer
        Dim ButtonCount As Integer
        Dim intButtonStat As Integer
        If Mode = 1 Then
            Me.Text = "ツリーの保存"
            StatusLabel.Text = " オープン時のルートノードのパスに固定パスが選択されていません、この設定のまま保存するとパスの整合性がなくなります。" & ControlChars.CrLf & " どうしますか？"
            ReDim ButtonText(3)
            ButtonText(0) = "オープン時のルートパスを固定パスに変更して保存する"
            ButtonText(1) = "オープン時のルートパスをドライブ以外固定パスに変更して保存する"
            ButtonText(2) = "このまま、かまわず保存する"
            ButtonText(3) = "保存をキャンセルする"
        ElseIf Mode = 2 Then
            Me.Text = "オープン時のルートパスの変更"
            intStyle = 2
            StatusLabel.Text = " 目的のパスのドライブを特定する必要があります。" & ControlChars.CrLf & " どうしますか？"
            ReDim ButtonText(2)
            ButtonText(0) = "ルートパスとドライブ部分が一致するパスを持つファイル作成するために、" & ControlChars.CrLf & "現在のドキュメントを新規ファイルとして扱う。"
            ButtonText(1) = "現在のファイルのパスと一致するようにルートパスのドライブ部分を変更する。"
            ButtonText(2) = "キャンセルする"
        ElseIf Mode = 3 Then
            Me.Text = "オープン時のルートパスの変更"
            intStyle = 2
            StatusLabel.Text = "目的のパスを特定する必要があります。" & ControlChars.CrLf & " どうしますか？"
            ReDim ButtonText(2)
            ButtonText(0) = "ルートパスと一致するパスを持つファイル作成するために、" & ControlChars.CrLf & "現在のドキュメントを新規ファイルとして扱う。"
            ButtonText(1) = "現在のファイルのパスと一致するようにルートパスを変更する。"
            ButtonText(2) = "キャンセルする"
        ElseIf Mode = 4 Then
            Me.Text = "初期化"
            intStyle = 1
            StatusLabel.Text = ControlChars.CrLf & "             以下の項目から目的とする初期化処理を選択してください" & ControlChars.CrLf
            ReDim ButtonText(3)
            ButtonText(0) = "すべて(ツリー、テキストページ)を初期化する"
            ButtonText(1) = "テキストページは初期化しない"
            ButtonText(2) = "初期化せず新規ファイルとして扱う"
            ButtonText(3) = "初期化処理をキャンセルする"
        Else
            Mode = 0
            Me.Text = "ルートノードの変更"
            StatusLabel.Text = " オープン時のルートノードのパスに固定パスが選択されていません、このままルートノードのパスを変更するとパスの整合性がなくなります。" & ControlChars.CrLf & " どうしますか？"
        End If
        ' Mode 0 shows all four designer buttons. The other modes show as many buttons as they
        ' have captions: four in modes 1 and 4, three in modes 2 and 3.
        If Mode = 0 Then
            intButtonStat = intButtonStatStandard
        Else
            intButtonStat = ButtonText.Length
        End If
        Me.SuspendLayout()
        If intStyle = 2 Then
            ButtonHeight = OpenAsNewButton.Height
            ' Each stretched control is twice the original button height less 20. For example, 40
            ' becomes 60.
            TopPoint = OpenAsNewButton.Height * 2 - 20
            For Each prntCtl In Me.Controls
                If CStr(prntCtl.Tag) <> "-1" Then
                    With prntCtl
                        ' ButtonCount is reused here as a running Y position. The first control
                        ' keeps its Top, and each later one is placed directly below the previous
                        ' one. For example, with a first Top of 100 and a height of 60, the next
                        ' controls go to 160 and then 220.
                        If ButtonCount <> 0 Then
                            .Top = ButtonCount
                        Else
                            ButtonCount = .Top
                        End If
                        .Height = TopPoint
                        ButtonCount = ButtonCount + TopPoint
                    End With
                End If
            Next
            ' Grows the form by the added height for all four buttons. With 40 stretched to 60,
            ' that is 20 × 4 = 80.
            Me.Height = Me.Height + (TopPoint - ButtonHeight) * intButtonStatStandard
        End If
        For Each prntCtl In Me.Controls
            ' Every control's Tag must convert to an integer. Controls with a Tag above the
            ' visible count are cast to Button, so only buttons may carry such Tags.
            ButtonCount = CInt(prntCtl.Tag)
            If ButtonCount > intButtonStat Then
                CType(prntCtl, Button).Visible = False
            ElseIf ButtonCount >= 1 Then
                If ButtonCount = 1 Then
                    firstButton = prntCtl
                End If
                If ButtonCount = intButtonStat Then
                    Me.CancelButton = CType(prntCtl, Button)
                    ' The cancel button's Tag becomes "0", so choosing it or pressing Escape
                    ' reports 0.
                    prntCtl.Tag = "0"
                End If
                If Mode <> 0 Then
                    ' Tag n takes caption n−1, so the Tags 1..n give the order of the captions.
                    CType(prntCtl, Button).Text = ButtonText(ButtonCount - 1)
                End If
            End If
        Next
        If intButtonStat < intButtonStatStandard Then
            ' Takes off one current button height for each hidden button. In style 2 this height
            ' has already been stretched if OpenAsNewButton was resized.
            Me.Height = Me.Height - (intButtonStatStandard - intButtonStat) * OpenAsNewButton.Height
        End If
        Me.ResumeLayout()
        If firstButton Is Nothing Then
        Else
            ' Moves the mouse pointer to the centre of the button tagged 1.
            Cursor.Position = firstButton.PointToScreen(New Point(CInt(firstButton.Width / 2), CInt(firstButton.Height / 2)))
        End If
    End Sub
    Private Sub ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenAsNewButton.Click, ChangeDriveButton.Click, FixedPathButton.Click, KeepRootButton.Click
        ' The result stays in Tag after Close, where the caller can read it.
        Me.Tag = Integer.Parse(CStr(CType(sender, Button).Tag))
        Me.Close()
    End Sub
    Private Sub ButtonEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenAsNewButton.Enter, ChangeDriveButton.Enter, FixedPathButton.Enter, KeepRootButton.Enter
        CType(sender, Button).BackColor = Color.FromArgb(128, 255, 128)
    End Sub
    Private Sub ButtonLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenAsNewButton.Leave, ChangeDriveButton.Leave, FixedPathButton.Leave, KeepRootButton.Leave
        CType(sender, Button).BackColor = Me.BackColor
    End Sub
    Private Sub ButtonMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles OpenAsNewButton.MouseMove, ChangeDriveButton.MouseMove, FixedPathButton.MouseMove, KeepRootButton.MouseMove
        ' Hovering over a button gives it focus. That fires Enter, so the green highlight follows
        ' the mouse.
        If CType(sender, Control) Is Me.ActiveControl Then
        Else
            CType(sender, Button).Select()
        End If
    End Sub
End Class
