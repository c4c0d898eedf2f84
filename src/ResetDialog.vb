''' <summary>
''' Loads reset options from shared TreeSearchEngine fields into the controls and writes them back
''' only when OK is pressed. Tag reports the outcome: 1 after OK, and 0 after Cancel or any other
''' close, since Load sets it to 0. FoundTotal is a bit set, with bit 1 for FolderCheck and bit 2
''' for SkipCheck. ViewKind is one-based, while the combo index is zero-based.
''' </summary>
Public Class ResetDialog
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        '    この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '    InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Tag = 0
        If TreeSearchEngine.AddedCount = 0 Then
            IconButton.Checked = True
        ElseIf TreeSearchEngine.AddedCount = 1 Then
            ExpButton.Checked = True
        Else
            ' Any value other than 0 or 1 is normalized to 2 here, so the field changes even if
            ' the dialog is then cancelled.
            TreeSearchEngine.AddedCount = 2
            BothButton.Checked = True
        End If

        FolderCheck.Checked = ((TreeSearchEngine.FoundTotal And 1) = 1)  '選択されたフォルダ自身もリセットするならTrue
        ' For example, FoundTotal 3 checks both boxes, and 2 checks only SkipCheck.
        SkipCheck.Checked = ((TreeSearchEngine.FoundTotal And 2) = 2)

        ' Without extended ranges, ErrorCount and SkipCount are neither shown nor written back.
        If NorveRaFormat.UseExtendedRanges Then
            FolderIconCombo.SelectedIndex = TreeSearchEngine.ErrorCount
            FileIconCombo.SelectedIndex = TreeSearchEngine.SkipCount
        Else
            FolderIconCombo.Enabled = False
            FileIconCombo.Enabled = False
        End If
        ObjectTypeCombo.SelectedIndex = TreeSearchEngine.ViewKind - 1
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.Tag = 1
        SetOption()
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Tag = 0
        Me.Close()
    End Sub

    Private Sub SetOption()
        If IconButton.Checked Then
            TreeSearchEngine.AddedCount = 0
        ElseIf ExpButton.Checked Then
            TreeSearchEngine.AddedCount = 1
        Else
            TreeSearchEngine.AddedCount = 2
        End If
        ' Rebuilt from zero so that unchecked boxes clear their bits.
        TreeSearchEngine.FoundTotal = 0
        If FolderCheck.Checked Then TreeSearchEngine.FoundTotal += 1
        If SkipCheck.Checked Then TreeSearchEngine.FoundTotal += 2
        If NorveRaFormat.UseExtendedRanges Then
            TreeSearchEngine.ErrorCount = FolderIconCombo.SelectedIndex
            TreeSearchEngine.SkipCount = FileIconCombo.SelectedIndex
        End If
        TreeSearchEngine.ViewKind = ObjectTypeCombo.SelectedIndex + 1
    End Sub
End Class
