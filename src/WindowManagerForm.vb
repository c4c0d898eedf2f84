''' <summary>
''' ウィンドウ管理。トップレベルウィンドウを一覧し、選んだウィンドウを前面へ出すか画面上に配置する。
''' The title must stay MainForm.CaptionText: another running copy finds this window by that title
''' with CollectWindowsByTitleStrict, which accepts only a fixed border with no maximize box.
''' </summary>
Public Class WindowManagerForm
    Inherits Form

    Private _windowList As New ListBox
    ' CollectWindows の結果。1 ウィンドウにつき タイトル, ハンドル, 種別 の 3 要素
    Private _windows As New ArrayList

    Public Sub New()
        Dim buttons As New FlowLayoutPanel
        Dim captions() As String = "前面へ(&0)|左(&1)|右(&2)|上(&3)|下(&4)|左上(&5)|右上(&6)|左下(&7)|右下(&8)|最大化(&9)|最小化(&S)|更新(&R)".Split("|"c)

        ' Button i sends WindowCommand i; the last one reloads the list.
        For i As Integer = 0 To captions.Length - 1
            Dim btn As New Button
            btn.Text = captions(i)
            btn.Tag = i
            btn.Size = New Size(72, 24)
            If i = captions.Length - 1 Then
                AddHandler btn.Click, AddressOf OnRefreshClick
            Else
                AddHandler btn.Click, AddressOf OnCommandClick
            End If
            buttons.Controls.Add(btn)
        Next
        buttons.Dock = DockStyle.Bottom
        buttons.Height = 92
        _windowList.Dock = DockStyle.Fill
        AddHandler _windowList.DoubleClick, AddressOf OnCommandClick

        Me.Controls.Add(_windowList)
        Me.Controls.Add(buttons)
        Me.ClientSize = New Size(320, 360)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Text = MainForm.CaptionText
    End Sub

    Public Sub AttachArranger(ByVal owner As MainForm)
        Me.Owner = owner
        RestoreWindow()
    End Sub

    Public Sub RestoreWindow()
        LoadWindowList()
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        Me.Show()
        Me.Activate()
    End Sub

    Private Sub LoadWindowList()
        _windows = New ArrayList
        WindowApi.CollectWindows(_windows)
        _windowList.Items.Clear()
        For i As Integer = 0 To _windows.Count - 1 Step 3
            _windowList.Items.Add(_windows(i))
        Next
    End Sub

    Private Sub OnRefreshClick(ByVal sender As Object, ByVal e As EventArgs)
        LoadWindowList()
    End Sub

    ' The list's double-click has no Tag and acts as 前面へ (command 0).
    Private Sub OnCommandClick(ByVal sender As Object, ByVal e As EventArgs)
        If _windowList.SelectedIndex < 0 Then
            Exit Sub
        End If
        TreeSearchEngine.TargetWindowHandle = CInt(_windows(_windowList.SelectedIndex * 3 + 1))
        TreeSearchEngine.PendingActivation = -2
        TreeSearchEngine.WindowCommand = CInt(If(TypeOf sender Is Button, CType(sender, Button).Tag, 0))
        TreeSearchEngine.ActivateTargetWindow()
    End Sub

    ' The close box only hides the form: MainForm keeps this instance and calls RestoreWindow,
    ' and a hidden arranger is still found by the strict title search.
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub

    ' Another copy's OnOpenArranger sends &H9000 / 1122; a non-zero result tells it this
    ' arranger took over.
    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = &H9000 AndAlso m.WParam.ToInt32 = 1122 Then
            RestoreWindow()
            m.Result = New IntPtr(1)
            Exit Sub
        End If
        MyBase.WndProc(m)
    End Sub
End Class
