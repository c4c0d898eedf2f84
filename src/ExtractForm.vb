''' <summary>
''' Modal dialog. The caller sets KindIndex, TargetIndex and OptionFlags before showing it, then
''' reads them back with Me.Tag: 0 closed, 1 extract, 2 NOT extract.
''' </summary>
Public Class ExtractForm
    ''' <summary>
    ''' Selected extraction kind; it follows the Tag of the checked kind radio and is read back by
    ''' the caller after the dialog closes.
    ''' </summary>
    Public KindIndex As Integer     '抽出タイプ
    ''' <summary>
    ''' Selected target; it follows the Tag of the checked target radio and is forced to 1 when the
    ''' kind is 1.
    ''' </summary>
    Public TargetIndex As Integer   '抽出対象
    ''' <summary>
    ''' Bit 1 is case sensitive, bit 2 all files in folder mode, bit 4 all files in file mode.
    ''' </summary>
    Public OptionFlags As Integer   '抽出オプション

    Private Sub ExtractForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' These Tag values become KindIndex and TargetIndex when a radio is checked, so they must
        ' stay in step with the Controls(index) lookups below.
        NameRadio.Tag = 0
        ExtensionRadio.Tag = 1
        DescriptionRadio.Tag = 2
        IconRadio.Tag = 3
        FolderAndFileRadio.Tag = 0
        FileRadio.Tag = 1
        FolderRadio.Tag = 2
        ' Default result, so closing the window any other way than by the buttons reports 0 to the
        ' caller.
        Me.Tag = 0
        ' Both buttons start disabled. Checking the radios below raises their handlers, which
        ' recompute every enabled state.
        TargetTextBox_TextChanged(Nothing, Nothing)
        ' The radio is chosen by its position in the group box's Controls collection, while the
        ' handlers read the Tag back, so the collection order must match the Tag numbers.
        CType(Me.ExtractKindGroupBox.Controls(KindIndex), System.Windows.Forms.RadioButton).Checked = True
        CType(Me.TargetTypeGroupBox.Controls(TargetIndex), System.Windows.Forms.RadioButton).Checked = True
        CaseSensitiveCheckBox.Checked = (OptionFlags And 1) = 1
        AllFilesInFolderModeCheckBox.Checked = (OptionFlags And 2) = 2
        AllFilesInFileModeCheckBox.Checked = (OptionFlags And 4) = 4
        ' Restored after the radios, so a change here re-runs the option and button checks through
        ' AndModeCheckBox_CheckedChanged.
        AndModeCheckBox.Checked = TreeSearchEngine.ExtractStage = 1
        ' Each of these boxes is checked only when the engine field is exactly 1; any other value
        ' leaves it unchecked.
        IncludeExtensionCheckBox.Checked = TreeSearchEngine.NoDotExtension = 1
        ExactNameCheckBox.Checked = TreeSearchEngine.NegateFilter = 1
        SkipEmptyFolderCheckBox.Checked = TreeSearchEngine.KeepMatchesOnly = 1
    End Sub

    Private Sub TargetTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetTextBox.TextChanged
        UpdateButtonStates()
    End Sub
    Private Sub UpdateButtonStates()
        ' An empty target text disables both buttons, whatever the options are.
        If TargetTextBox.Text.Length > 0 Then
            ExecuteButton.Enabled = True
            'キャンセル・ロジックチェック
            If Not TargetIndex = 0 Then
                ' Example: with text entered, KindIndex 1 and TargetIndex 1, NotExtract is
                ' enabled; with KindIndex 0, TargetIndex 1 and AND mode on, it is disabled.
                If (KindIndex = 0 OrElse KindIndex = 2) AndAlso AndModeCheckBox.Checked Then
                    NotExtractButton.Enabled = False
                Else
                    NotExtractButton.Enabled = True
                End If
            Else
                NotExtractButton.Enabled = False
            End If
        Else
            ExecuteButton.Enabled = False
            NotExtractButton.Enabled = False
        End If
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Me.Tag = 1
        Me.Close()
    End Sub

    Private Sub NotExtractButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotExtractButton.Click
        Me.Tag = 2
        Me.Close()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Tag = 0
        Me.Close()
    End Sub

    Private Sub KindRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameRadio.CheckedChanged, ExtensionRadio.CheckedChanged, DescriptionRadio.CheckedChanged, IconRadio.CheckedChanged
        Dim r As RadioButton = CType(sender, RadioButton)
        ' Unchecking the previous radio also raises this event, and it is ignored so that only the
        ' newly checked radio sets KindIndex.
        If r.Checked Then
            KindIndex = CType(r.Tag, Integer)
            CaseSensitiveCheckBox.Enabled = KindIndex <> 1
            IncludeExtensionCheckBox.Enabled = KindIndex <> 1
            ' UpdateOptionStates below may disable this again when AND mode is on.
            ExactNameCheckBox.Enabled = KindIndex = 0
            AndModeCheckBox.Enabled = KindIndex = 0 OrElse KindIndex = 2

            If KindIndex = 1 Then
                '選択肢が拡張子の時はファイルのみ
                TargetIndex = 1
                FileRadio.Checked = True
                ' The target group is locked while the kind is 1, so the target cannot leave 1.
                TargetTypeGroupBox.Enabled = False
            Else
                TargetTypeGroupBox.Enabled = True
            End If
            UpdateOptionStates()
            UpdateButtonStates()
        End If
    End Sub

    Private Sub TargetRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderAndFileRadio.CheckedChanged, FileRadio.CheckedChanged, FolderRadio.CheckedChanged
        Dim r As RadioButton = CType(sender, RadioButton)
        If r.Checked Then
            TargetIndex = CInt(r.Tag)
            ' The skip-empty-folder option is offered only when the target is 1.
            If TargetIndex <> 1 Then
                SkipEmptyFolderCheckBox.Enabled = False
            Else
                SkipEmptyFolderCheckBox.Enabled = True
            End If
            UpdateOptionStates()
        End If
        ' Runs on every change, including when a radio is being unchecked.
        UpdateButtonStates()
    End Sub

    Private Sub AndModeCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AndModeCheckBox.CheckedChanged
        UpdateOptionStates()
        UpdateButtonStates()
    End Sub

    Private Sub UpdateOptionStates()
        Dim andMode As Integer
        ' AND mode only applies to name (0) and description (2).
        If (KindIndex = 0 OrElse KindIndex = 2) AndAlso AndModeCheckBox.Checked = True Then
            andMode = 1
        Else
            andMode = 0
        End If
        ' Example: KindIndex 2, AND mode on and TargetIndex 2 disable the file-mode box and enable
        ' the folder-mode box; any other target disables both boxes.
        If andMode <> 0 Then
            AllFilesInFileModeCheckBox.Enabled = False
            ' In AND mode, all files is kept only for folder extraction.
            If TargetIndex <> 2 Then
                AllFilesInFolderModeCheckBox.Enabled = False
            Else
                AllFilesInFolderModeCheckBox.Enabled = True
            End If
            ' For other kinds the box keeps the state set in KindRadio_CheckedChanged, which is
            ' already disabled.
            If KindIndex = 0 Then
                ExactNameCheckBox.Enabled = False
            End If
        Else
            ExactNameCheckBox.Enabled = KindIndex = 0
            ' Outside AND mode, target 0 enables both all-files boxes, target 1 enables only the
            ' file-mode box and target 2 only the folder-mode box.
            AllFilesInFileModeCheckBox.Enabled = TargetIndex = 1 OrElse TargetIndex = 0
            AllFilesInFolderModeCheckBox.Enabled = TargetIndex = 2 OrElse TargetIndex = 0
        End If
    End Sub

End Class
