''' <summary>
''' Dialog that collects extraction settings: before showing it, the mode and option bitmasks are
''' set in the public fields, and Load copies them onto the radios and checkboxes. Each radio's Tag
''' holds its mode number, and the shared radio handler writes the checked one back to
''' _selectedMode. Closing records the outcome in the form's Tag: 1 for Execute, 2 for Not, 0 for
''' Close or any other way of closing.
''' </summary>
Public Class ExtractLikeForm

#Region " フィールド部 "
    '抽出対象 0:フォルダとファイル 1:ファイル 2:フォルダ
    Public _selectedMode As Integer
    Public _fileOptions As Integer
    Public _folderOptions As Integer
#End Region

#Region " フォームリスナー "
    Private Sub ExtractLikeForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.FileRadio.Tag = 1
        Me.FolderRadio.Tag = 2
        Me.BothRadio.Tag = 0
        ' Set before any button can run, so closing the window without a button reports 0.
        Me.Tag = 0
        ' Picks the radio by its index in ObjectGroup's control collection, so that order must
        ' match the mode numbers.
        CType(ObjectGroup.Controls.Item(Me._selectedMode), RadioButton).Checked = True
        ' Bit 2 maps to FolderCheck and bit 4 to FileCheck, e.g. _fileOptions = 6 checks both.
        FolderCheck.Checked = (_fileOptions And 2) = 2
        FileCheck.Checked = (_fileOptions And 4) = 4
        CapCheck.Checked = (_folderOptions And 1) = 1
        ExtCheck.Checked = (_folderOptions And 2) = 2
        EmptyCheck.Checked = TreeSearchEngine.OutputMode = 1
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Me.Tag = 1
        Me.Close()
    End Sub

    Private Sub NotButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotButton.Click
        Me.Tag = 2
        Me.Close()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Tag = 0
        Me.Close()
    End Sub

    Private Sub TargetTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TargetTextBox.TextChanged
        Call Set_Btn()
    End Sub

    Private Sub Set_Btn()

        If (Me.TargetTextBox.Text.Length > 0) Then
            Me.ExecuteButton.Enabled = True
            ' In mode 0 (both files and folders) only Execute is offered.
            Me.NotButton.Enabled = (Me._selectedMode <> 0)
        Else
            Me.ExecuteButton.Enabled = False
            Me.NotButton.Enabled = False
        End If

    End Sub

    Private Sub BothRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileRadio.CheckedChanged _
                                                                                                        , FolderRadio.CheckedChanged _
                                                                                                        , BothRadio.CheckedChanged
        Dim radio As RadioButton = CType(sender, RadioButton)
        ' CheckedChanged also fires on the radio being unchecked, so only the newly checked one
        ' updates the mode.
        If (radio.Checked) Then
            Me._selectedMode = CType(radio.Tag, Integer)
            If (Me._selectedMode = 1) Then
                Me.EmptyCheck.Enabled = True
            Else
                Me.EmptyCheck.Enabled = False
            End If
            Call Set_Btn()
            ' Mode 1 enables only FileCheck, mode 2 only FolderCheck, and mode 0 enables both.
            Me.FileCheck.Enabled = ((Me._selectedMode = 0) Or (Me._selectedMode = 1))
            Me.FolderCheck.Enabled = ((Me._selectedMode = 0) Or (Me._selectedMode = 2))
        End If
    End Sub
#End Region

End Class
