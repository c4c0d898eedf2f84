<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpecialExtractDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SkipEmptyFoldersCheck = New System.Windows.Forms.CheckBox
        Me.NotExtractButton = New System.Windows.Forms.Button
        Me.ExtractAllFilesCheck = New System.Windows.Forms.CheckBox
        Me.ExtractAllInFolderCheck = New System.Windows.Forms.CheckBox
        Me.ExtractButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ConditionGroup = New System.Windows.Forms.GroupBox
        Me.FileWithDescriptionRadio = New System.Windows.Forms.RadioButton
        Me.FolderWithDescriptionRadio = New System.Windows.Forms.RadioButton
        Me.BothWithDescriptionRadio = New System.Windows.Forms.RadioButton
        Me.RemoveFolderWithoutFilesRadio = New System.Windows.Forms.RadioButton
        Me.RemoveEmptyFolderRadio = New System.Windows.Forms.RadioButton
        Me.WarningLabel = New System.Windows.Forms.Label
        Me.OverwriteTreeCheck = New System.Windows.Forms.CheckBox
        Me.ConditionGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'SkipEmptyFoldersCheck
        '
        Me.SkipEmptyFoldersCheck.Location = New System.Drawing.Point(10, 195)
        Me.SkipEmptyFoldersCheck.Name = "chkEmp"
        Me.SkipEmptyFoldersCheck.Size = New System.Drawing.Size(339, 16)
        Me.SkipEmptyFoldersCheck.TabIndex = 3
        Me.SkipEmptyFoldersCheck.Text = "ファイル抽出のとき、抽出ファイルのないフォルダは抽出しない(&D)"
        '
        'NotExtractButton
        '
        Me.NotExtractButton.BackColor = System.Drawing.Color.Teal
        Me.NotExtractButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.NotExtractButton.ForeColor = System.Drawing.Color.White
        Me.NotExtractButton.Location = New System.Drawing.Point(148, 254)
        Me.NotExtractButton.Name = "btnNot"
        Me.NotExtractButton.Size = New System.Drawing.Size(124, 26)
        Me.NotExtractButton.TabIndex = 7
        Me.NotExtractButton.Text = "NOT抽出実行(&T)"
        Me.NotExtractButton.UseVisualStyleBackColor = False
        '
        'ExtractAllFilesCheck
        '
        Me.ExtractAllFilesCheck.Location = New System.Drawing.Point(10, 174)
        Me.ExtractAllFilesCheck.Name = "chkFile"
        Me.ExtractAllFilesCheck.Size = New System.Drawing.Size(406, 16)
        Me.ExtractAllFilesCheck.TabIndex = 2
        Me.ExtractAllFilesCheck.Text = "ファイル抽出のとき、抽出ファイルのあるフォルダのすべてのファイルを抽出する(&M)"
        '
        'ExtractAllInFolderCheck
        '
        Me.ExtractAllInFolderCheck.Location = New System.Drawing.Point(10, 153)
        Me.ExtractAllInFolderCheck.Name = "chkFolder"
        Me.ExtractAllInFolderCheck.Size = New System.Drawing.Size(354, 16)
        Me.ExtractAllInFolderCheck.TabIndex = 1
        Me.ExtractAllInFolderCheck.Text = "フォルダ抽出のとき、抽出フォルダにあるすべてのファイルを抽出する(&L)"
        '
        'ExtractButton
        '
        Me.ExtractButton.BackColor = System.Drawing.Color.Teal
        Me.ExtractButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ExtractButton.ForeColor = System.Drawing.Color.White
        Me.ExtractButton.Location = New System.Drawing.Point(24, 254)
        Me.ExtractButton.Name = "btnExe"
        Me.ExtractButton.Size = New System.Drawing.Size(124, 26)
        Me.ExtractButton.TabIndex = 6
        Me.ExtractButton.Text = "抽出実行(&G)"
        Me.ExtractButton.UseVisualStyleBackColor = False
        '
        'CloseButton
        '
        Me.CloseButton.BackColor = System.Drawing.Color.Yellow
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CloseButton.Location = New System.Drawing.Point(272, 254)
        Me.CloseButton.Name = "btnCancel"
        Me.CloseButton.Size = New System.Drawing.Size(124, 26)
        Me.CloseButton.TabIndex = 8
        Me.CloseButton.Text = "閉じる(&C)"
        Me.CloseButton.UseVisualStyleBackColor = False
        '
        'ConditionGroup
        '
        Me.ConditionGroup.Controls.Add(Me.FileWithDescriptionRadio)
        Me.ConditionGroup.Controls.Add(Me.FolderWithDescriptionRadio)
        Me.ConditionGroup.Controls.Add(Me.BothWithDescriptionRadio)
        Me.ConditionGroup.Controls.Add(Me.RemoveFolderWithoutFilesRadio)
        Me.ConditionGroup.Controls.Add(Me.RemoveEmptyFolderRadio)
        Me.ConditionGroup.Location = New System.Drawing.Point(12, 6)
        Me.ConditionGroup.Name = "GroupBox1"
        Me.ConditionGroup.Size = New System.Drawing.Size(397, 140)
        Me.ConditionGroup.TabIndex = 0
        Me.ConditionGroup.TabStop = False
        Me.ConditionGroup.Text = "抽出条件"
        '
        'FileWithDescriptionRadio
        '
        Me.FileWithDescriptionRadio.Location = New System.Drawing.Point(20, 18)
        Me.FileWithDescriptionRadio.Name = "rdoFile"
        Me.FileWithDescriptionRadio.Size = New System.Drawing.Size(182, 18)
        Me.FileWithDescriptionRadio.TabIndex = 0
        Me.FileWithDescriptionRadio.TabStop = True
        Me.FileWithDescriptionRadio.Tag = "0"
        Me.FileWithDescriptionRadio.Text = "説明のあるファイルを抽出する(&1)"
        '
        'FolderWithDescriptionRadio
        '
        Me.FolderWithDescriptionRadio.Location = New System.Drawing.Point(20, 44)
        Me.FolderWithDescriptionRadio.Name = "rdoFolder"
        Me.FolderWithDescriptionRadio.Size = New System.Drawing.Size(178, 18)
        Me.FolderWithDescriptionRadio.TabIndex = 1
        Me.FolderWithDescriptionRadio.TabStop = True
        Me.FolderWithDescriptionRadio.Tag = "0"
        Me.FolderWithDescriptionRadio.Text = "説明のあるフォルダを抽出する(&2)"
        '
        'BothWithDescriptionRadio
        '
        Me.BothWithDescriptionRadio.Location = New System.Drawing.Point(20, 70)
        Me.BothWithDescriptionRadio.Name = "rdoBoth"
        Me.BothWithDescriptionRadio.Size = New System.Drawing.Size(276, 16)
        Me.BothWithDescriptionRadio.TabIndex = 2
        Me.BothWithDescriptionRadio.TabStop = True
        Me.BothWithDescriptionRadio.Text = "説明のあるファイルと説明のあるフォルダを抽出する(&3)"
        Me.BothWithDescriptionRadio.UseVisualStyleBackColor = True
        '
        'RemoveFolderWithoutFilesRadio
        '
        Me.RemoveFolderWithoutFilesRadio.Location = New System.Drawing.Point(20, 94)
        Me.RemoveFolderWithoutFilesRadio.Name = "rdoNoFile"
        Me.RemoveFolderWithoutFilesRadio.Size = New System.Drawing.Size(210, 16)
        Me.RemoveFolderWithoutFilesRadio.TabIndex = 4
        Me.RemoveFolderWithoutFilesRadio.TabStop = True
        Me.RemoveFolderWithoutFilesRadio.Text = "ファイルを持たないフォルダを取り除く(&4)"
        Me.RemoveFolderWithoutFilesRadio.UseVisualStyleBackColor = True
        '
        'RemoveEmptyFolderRadio
        '
        Me.RemoveEmptyFolderRadio.Location = New System.Drawing.Point(20, 118)
        Me.RemoveEmptyFolderRadio.Name = "rdoNoEFile"
        Me.RemoveEmptyFolderRadio.Size = New System.Drawing.Size(274, 16)
        Me.RemoveEmptyFolderRadio.TabIndex = 5
        Me.RemoveEmptyFolderRadio.TabStop = True
        Me.RemoveEmptyFolderRadio.Text = "説明がなくファイルを持たないフォルダを取り除く(&5)"
        Me.RemoveEmptyFolderRadio.UseVisualStyleBackColor = True
        '
        'WarningLabel
        '
        Me.WarningLabel.BackColor = System.Drawing.Color.Red
        Me.WarningLabel.Location = New System.Drawing.Point(-2, 218)
        Me.WarningLabel.Name = "Label3"
        Me.WarningLabel.Size = New System.Drawing.Size(425, 2)
        Me.WarningLabel.TabIndex = 4
        '
        'OverwriteTreeCheck
        '
        Me.OverwriteTreeCheck.ForeColor = System.Drawing.Color.Blue
        Me.OverwriteTreeCheck.Location = New System.Drawing.Point(54, 230)
        Me.OverwriteTreeCheck.Name = "chkOver"
        Me.OverwriteTreeCheck.Size = New System.Drawing.Size(324, 16)
        Me.OverwriteTreeCheck.TabIndex = 5
        Me.OverwriteTreeCheck.Text = "選択されているツリー側フォルダを抽出データで書き換える(&R)"
        Me.OverwriteTreeCheck.UseVisualStyleBackColor = True
        '
        'SpecialExtractDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(421, 293)
        Me.Controls.Add(Me.WarningLabel)
        Me.Controls.Add(Me.OverwriteTreeCheck)
        Me.Controls.Add(Me.ConditionGroup)
        Me.Controls.Add(Me.SkipEmptyFoldersCheck)
        Me.Controls.Add(Me.NotExtractButton)
        Me.Controls.Add(Me.ExtractAllFilesCheck)
        Me.Controls.Add(Me.ExtractAllInFolderCheck)
        Me.Controls.Add(Me.ExtractButton)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExtractS"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "特別な抽出 (新規ウィンドウに抽出)"
        Me.ConditionGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SkipEmptyFoldersCheck As System.Windows.Forms.CheckBox
    Friend WithEvents NotExtractButton As System.Windows.Forms.Button
    Friend WithEvents ExtractAllFilesCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExtractAllInFolderCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExtractButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ConditionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FileWithDescriptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FolderWithDescriptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents BothWithDescriptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RemoveFolderWithoutFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RemoveEmptyFolderRadio As System.Windows.Forms.RadioButton
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Friend WithEvents OverwriteTreeCheck As System.Windows.Forms.CheckBox
End Class
