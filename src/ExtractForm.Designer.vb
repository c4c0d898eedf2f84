<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExtractForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OverwriteCheckBox = New System.Windows.Forms.CheckBox
        Me.SkipEmptyFolderCheckBox = New System.Windows.Forms.CheckBox
        Me.NotExtractButton = New System.Windows.Forms.Button
        Me.IncludeExtensionCheckBox = New System.Windows.Forms.CheckBox
        Me.ExactNameCheckBox = New System.Windows.Forms.CheckBox
        Me.DelimiterHintLabel = New System.Windows.Forms.Label
        Me.AllFilesInFileModeCheckBox = New System.Windows.Forms.CheckBox
        Me.FolderAndFileRadio = New System.Windows.Forms.RadioButton
        Me.AndModeCheckBox = New System.Windows.Forms.CheckBox
        Me.AllFilesInFolderModeCheckBox = New System.Windows.Forms.CheckBox
        Me.TargetStringLabel = New System.Windows.Forms.Label
        Me.NameRadio = New System.Windows.Forms.RadioButton
        Me.DividerLabel = New System.Windows.Forms.Label
        Me.ExtensionRadio = New System.Windows.Forms.RadioButton
        Me.DescriptionRadio = New System.Windows.Forms.RadioButton
        Me.IconRadio = New System.Windows.Forms.RadioButton
        Me.TargetTypeGroupBox = New System.Windows.Forms.GroupBox
        Me.FileRadio = New System.Windows.Forms.RadioButton
        Me.FolderRadio = New System.Windows.Forms.RadioButton
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ExtractKindGroupBox = New System.Windows.Forms.GroupBox
        Me.TargetTextBox = New System.Windows.Forms.TextBox
        Me.ExecuteButton = New System.Windows.Forms.Button
        Me.CaseSensitiveCheckBox = New System.Windows.Forms.CheckBox
        Me.TargetTypeGroupBox.SuspendLayout()
        Me.ExtractKindGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'OverwriteCheckBox
        '
        Me.OverwriteCheckBox.ForeColor = System.Drawing.Color.Blue
        Me.OverwriteCheckBox.Location = New System.Drawing.Point(50, 274)
        Me.OverwriteCheckBox.Name = "chkOver"
        Me.OverwriteCheckBox.Size = New System.Drawing.Size(328, 16)
        Me.OverwriteCheckBox.TabIndex = 30
        Me.OverwriteCheckBox.Text = "選択されているツリー側フォルダを抽出データで書き換える(&R)"
        Me.OverwriteCheckBox.UseVisualStyleBackColor = True
        '
        'SkipEmptyFolderCheckBox
        '
        Me.SkipEmptyFolderCheckBox.Location = New System.Drawing.Point(10, 239)
        Me.SkipEmptyFolderCheckBox.Name = "chkEmp"
        Me.SkipEmptyFolderCheckBox.Size = New System.Drawing.Size(339, 16)
        Me.SkipEmptyFolderCheckBox.TabIndex = 28
        Me.SkipEmptyFolderCheckBox.Text = "ファイル抽出のとき、抽出ファイルのないフォルダは抽出しない(&D)"
        '
        'NotExtractButton
        '
        Me.NotExtractButton.BackColor = System.Drawing.Color.Teal
        Me.NotExtractButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.NotExtractButton.ForeColor = System.Drawing.Color.White
        Me.NotExtractButton.Location = New System.Drawing.Point(146, 300)
        Me.NotExtractButton.Name = "btnNot"
        Me.NotExtractButton.Size = New System.Drawing.Size(124, 26)
        Me.NotExtractButton.TabIndex = 32
        Me.NotExtractButton.Text = "NOT抽出実行(&T)"
        Me.NotExtractButton.UseVisualStyleBackColor = False
        '
        'IncludeExtensionCheckBox
        '
        Me.IncludeExtensionCheckBox.Location = New System.Drawing.Point(193, 156)
        Me.IncludeExtensionCheckBox.Name = "chkExt"
        Me.IncludeExtensionCheckBox.Size = New System.Drawing.Size(191, 16)
        Me.IncludeExtensionCheckBox.TabIndex = 23
        Me.IncludeExtensionCheckBox.Text = "ファイル名に拡張子を含める(&K)"
        '
        'ExactNameCheckBox
        '
        Me.ExactNameCheckBox.Location = New System.Drawing.Point(10, 176)
        Me.ExactNameCheckBox.Name = "chkFull"
        Me.ExactNameCheckBox.Size = New System.Drawing.Size(126, 16)
        Me.ExactNameCheckBox.TabIndex = 24
        Me.ExactNameCheckBox.Text = "名前の完全一致(&H)"
        '
        'DelimiterHintLabel
        '
        Me.DelimiterHintLabel.AutoSize = True
        Me.DelimiterHintLabel.ForeColor = System.Drawing.Color.Green
        Me.DelimiterHintLabel.Location = New System.Drawing.Point(114, 10)
        Me.DelimiterHintLabel.Name = "Label2"
        Me.DelimiterHintLabel.Size = New System.Drawing.Size(252, 12)
        Me.DelimiterHintLabel.TabIndex = 18
        Me.DelimiterHintLabel.Text = "区切り記号は、半角カギコンマ または 全角句点です"
        '
        'AllFilesInFileModeCheckBox
        '
        Me.AllFilesInFileModeCheckBox.Location = New System.Drawing.Point(10, 218)
        Me.AllFilesInFileModeCheckBox.Name = "chkFile"
        Me.AllFilesInFileModeCheckBox.Size = New System.Drawing.Size(406, 16)
        Me.AllFilesInFileModeCheckBox.TabIndex = 27
        Me.AllFilesInFileModeCheckBox.Text = "ファイル抽出のとき、抽出ファイルのあるフォルダのすべてのファイルを抽出する(&M)"
        '
        'FolderAndFileRadio
        '
        Me.FolderAndFileRadio.Location = New System.Drawing.Point(23, 18)
        Me.FolderAndFileRadio.Name = "rdoBoth"
        Me.FolderAndFileRadio.Size = New System.Drawing.Size(116, 18)
        Me.FolderAndFileRadio.TabIndex = 0
        Me.FolderAndFileRadio.TabStop = True
        Me.FolderAndFileRadio.Tag = "0"
        Me.FolderAndFileRadio.Text = "フォルダとファイル(&B)"
        '
        'AndModeCheckBox
        '
        Me.AndModeCheckBox.ForeColor = System.Drawing.Color.Red
        Me.AndModeCheckBox.Location = New System.Drawing.Point(154, 176)
        Me.AndModeCheckBox.Name = "chkAnd"
        Me.AndModeCheckBox.Size = New System.Drawing.Size(239, 16)
        Me.AndModeCheckBox.TabIndex = 25
        Me.AndModeCheckBox.Text = "名前/説明による抽出をORからAND変更する(&A)"
        '
        'AllFilesInFolderModeCheckBox
        '
        Me.AllFilesInFolderModeCheckBox.Location = New System.Drawing.Point(10, 197)
        Me.AllFilesInFolderModeCheckBox.Name = "chkFolder"
        Me.AllFilesInFolderModeCheckBox.Size = New System.Drawing.Size(354, 16)
        Me.AllFilesInFolderModeCheckBox.TabIndex = 26
        Me.AllFilesInFolderModeCheckBox.Text = "フォルダ抽出のとき、抽出フォルダにあるすべてのファイルを抽出する(&L)"
        '
        'TargetStringLabel
        '
        Me.TargetStringLabel.Location = New System.Drawing.Point(6, 10)
        Me.TargetStringLabel.Name = "Label1"
        Me.TargetStringLabel.Size = New System.Drawing.Size(113, 16)
        Me.TargetStringLabel.TabIndex = 17
        Me.TargetStringLabel.Text = "抽出対象文字列(&S)"
        '
        'NameRadio
        '
        Me.NameRadio.Location = New System.Drawing.Point(16, 20)
        Me.NameRadio.Name = "rdoName"
        Me.NameRadio.Size = New System.Drawing.Size(65, 18)
        Me.NameRadio.TabIndex = 0
        Me.NameRadio.TabStop = True
        Me.NameRadio.Tag = "0"
        Me.NameRadio.Text = "名前(&N)"
        '
        'DividerLabel
        '
        Me.DividerLabel.BackColor = System.Drawing.Color.Red
        Me.DividerLabel.Location = New System.Drawing.Point(-2, 262)
        Me.DividerLabel.Name = "Label3"
        Me.DividerLabel.Size = New System.Drawing.Size(425, 2)
        Me.DividerLabel.TabIndex = 29
        '
        'ExtensionRadio
        '
        Me.ExtensionRadio.Location = New System.Drawing.Point(95, 20)
        Me.ExtensionRadio.Name = "rdoExtent"
        Me.ExtensionRadio.Size = New System.Drawing.Size(80, 18)
        Me.ExtensionRadio.TabIndex = 1
        Me.ExtensionRadio.TabStop = True
        Me.ExtensionRadio.Tag = "0"
        Me.ExtensionRadio.Text = "拡張子(&E)"
        '
        'DescriptionRadio
        '
        Me.DescriptionRadio.Location = New System.Drawing.Point(189, 20)
        Me.DescriptionRadio.Name = "rdoExplain"
        Me.DescriptionRadio.Size = New System.Drawing.Size(68, 17)
        Me.DescriptionRadio.TabIndex = 2
        Me.DescriptionRadio.TabStop = True
        Me.DescriptionRadio.Tag = "1"
        Me.DescriptionRadio.Text = "説明(&P)"
        '
        'IconRadio
        '
        Me.IconRadio.Location = New System.Drawing.Point(271, 20)
        Me.IconRadio.Name = "rdoIcon"
        Me.IconRadio.Size = New System.Drawing.Size(81, 17)
        Me.IconRadio.TabIndex = 3
        Me.IconRadio.TabStop = True
        Me.IconRadio.Tag = "1"
        Me.IconRadio.Text = "アイコン(&I)"
        '
        'TargetTypeGroupBox
        '
        Me.TargetTypeGroupBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.TargetTypeGroupBox.Controls.Add(Me.FolderAndFileRadio)
        Me.TargetTypeGroupBox.Controls.Add(Me.FileRadio)
        Me.TargetTypeGroupBox.Controls.Add(Me.FolderRadio)
        Me.TargetTypeGroupBox.Location = New System.Drawing.Point(31, 104)
        Me.TargetTypeGroupBox.Name = "GroupBox2"
        Me.TargetTypeGroupBox.Size = New System.Drawing.Size(357, 42)
        Me.TargetTypeGroupBox.TabIndex = 21
        Me.TargetTypeGroupBox.TabStop = False
        Me.TargetTypeGroupBox.Text = "抽出対象オブジェクト(&O)"
        '
        'FileRadio
        '
        Me.FileRadio.Location = New System.Drawing.Point(155, 19)
        Me.FileRadio.Name = "rdoFile"
        Me.FileRadio.Size = New System.Drawing.Size(76, 18)
        Me.FileRadio.TabIndex = 1
        Me.FileRadio.TabStop = True
        Me.FileRadio.Tag = "0"
        Me.FileRadio.Text = "ファイル(&F)"
        '
        'FolderRadio
        '
        Me.FolderRadio.Location = New System.Drawing.Point(252, 18)
        Me.FolderRadio.Name = "rdoFolder"
        Me.FolderRadio.Size = New System.Drawing.Size(94, 17)
        Me.FolderRadio.TabIndex = 2
        Me.FolderRadio.TabStop = True
        Me.FolderRadio.Tag = "1"
        Me.FolderRadio.Text = "フォルダ(&D)"
        '
        'CloseButton
        '
        Me.CloseButton.BackColor = System.Drawing.Color.Yellow
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CloseButton.Location = New System.Drawing.Point(270, 300)
        Me.CloseButton.Name = "btnCancel"
        Me.CloseButton.Size = New System.Drawing.Size(124, 26)
        Me.CloseButton.TabIndex = 33
        Me.CloseButton.Text = "閉じる(&C)"
        Me.CloseButton.UseVisualStyleBackColor = False
        '
        'ExtractKindGroupBox
        '
        Me.ExtractKindGroupBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.ExtractKindGroupBox.Controls.Add(Me.NameRadio)
        Me.ExtractKindGroupBox.Controls.Add(Me.ExtensionRadio)
        Me.ExtractKindGroupBox.Controls.Add(Me.DescriptionRadio)
        Me.ExtractKindGroupBox.Controls.Add(Me.IconRadio)
        Me.ExtractKindGroupBox.Location = New System.Drawing.Point(31, 56)
        Me.ExtractKindGroupBox.Name = "GroupBox1"
        Me.ExtractKindGroupBox.Size = New System.Drawing.Size(357, 42)
        Me.ExtractKindGroupBox.TabIndex = 20
        Me.ExtractKindGroupBox.TabStop = False
        Me.ExtractKindGroupBox.Text = "抽出の種類(&T)"
        '
        'TargetTextBox
        '
        Me.TargetTextBox.Location = New System.Drawing.Point(9, 28)
        Me.TargetTextBox.Name = "TB1"
        Me.TargetTextBox.Size = New System.Drawing.Size(400, 19)
        Me.TargetTextBox.TabIndex = 19
        '
        'ExecuteButton
        '
        Me.ExecuteButton.BackColor = System.Drawing.Color.Teal
        Me.ExecuteButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ExecuteButton.ForeColor = System.Drawing.Color.White
        Me.ExecuteButton.Location = New System.Drawing.Point(24, 300)
        Me.ExecuteButton.Name = "btnExe"
        Me.ExecuteButton.Size = New System.Drawing.Size(124, 26)
        Me.ExecuteButton.TabIndex = 31
        Me.ExecuteButton.Text = "抽出実行(&G)"
        Me.ExecuteButton.UseVisualStyleBackColor = False
        '
        'CaseSensitiveCheckBox
        '
        Me.CaseSensitiveCheckBox.Location = New System.Drawing.Point(10, 156)
        Me.CaseSensitiveCheckBox.Name = "chkCap"
        Me.CaseSensitiveCheckBox.Size = New System.Drawing.Size(183, 16)
        Me.CaseSensitiveCheckBox.TabIndex = 22
        Me.CaseSensitiveCheckBox.Text = "大文字と小文字を区別する(&U)"
        '
        'ExtractForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(421, 337)
        Me.Controls.Add(Me.OverwriteCheckBox)
        Me.Controls.Add(Me.SkipEmptyFolderCheckBox)
        Me.Controls.Add(Me.NotExtractButton)
        Me.Controls.Add(Me.IncludeExtensionCheckBox)
        Me.Controls.Add(Me.ExactNameCheckBox)
        Me.Controls.Add(Me.DelimiterHintLabel)
        Me.Controls.Add(Me.AllFilesInFileModeCheckBox)
        Me.Controls.Add(Me.AndModeCheckBox)
        Me.Controls.Add(Me.AllFilesInFolderModeCheckBox)
        Me.Controls.Add(Me.TargetStringLabel)
        Me.Controls.Add(Me.DividerLabel)
        Me.Controls.Add(Me.TargetTypeGroupBox)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ExtractKindGroupBox)
        Me.Controls.Add(Me.TargetTextBox)
        Me.Controls.Add(Me.ExecuteButton)
        Me.Controls.Add(Me.CaseSensitiveCheckBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExtract"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ファイルとフォルダを抽出 (新規ウィンドウに抽出)"
        Me.TopMost = True
        Me.TargetTypeGroupBox.ResumeLayout(False)
        Me.ExtractKindGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OverwriteCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SkipEmptyFolderCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents NotExtractButton As System.Windows.Forms.Button
    Friend WithEvents IncludeExtensionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ExactNameCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DelimiterHintLabel As System.Windows.Forms.Label
    Friend WithEvents AllFilesInFileModeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FolderAndFileRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AndModeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AllFilesInFolderModeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TargetStringLabel As System.Windows.Forms.Label
    Friend WithEvents NameRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DividerLabel As System.Windows.Forms.Label
    Friend WithEvents ExtensionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DescriptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents IconRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TargetTypeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FileRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FolderRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ExtractKindGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TargetTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ExecuteButton As System.Windows.Forms.Button
    Friend WithEvents CaseSensitiveCheckBox As System.Windows.Forms.CheckBox
End Class
