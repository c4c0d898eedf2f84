<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpenPathForm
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PathTextBox = New System.Windows.Forms.TextBox
        Me.RootPathLabel = New System.Windows.Forms.Label
        Me.RestoreHintLabel = New System.Windows.Forms.Label
        Me.CancelChangeButton = New System.Windows.Forms.Button
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.FullRelativePathRadio = New System.Windows.Forms.RadioButton
        Me.DrivePathRadio = New System.Windows.Forms.RadioButton
        Me.FixedPathRadio = New System.Windows.Forms.RadioButton
        Me.OptionDescriptionLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'PathTextBox
        '
        Me.PathTextBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.PathTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PathTextBox.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.PathTextBox.ForeColor = System.Drawing.Color.Blue
        Me.PathTextBox.Location = New System.Drawing.Point(15, 53)
        Me.PathTextBox.Name = "tb1"
        Me.PathTextBox.ReadOnly = True
        Me.PathTextBox.Size = New System.Drawing.Size(528, 13)
        Me.PathTextBox.TabIndex = 18
        Me.PathTextBox.Tag = "0"
        '
        'RootPathLabel
        '
        Me.RootPathLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RootPathLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RootPathLabel.Location = New System.Drawing.Point(15, 37)
        Me.RootPathLabel.Name = "Label3"
        Me.RootPathLabel.Size = New System.Drawing.Size(528, 16)
        Me.RootPathLabel.TabIndex = 17
        Me.RootPathLabel.Tag = "0"
        Me.RootPathLabel.Text = "ルートノードに対応するフォルダのパス(現在のルートパス)"
        '
        'RestoreHintLabel
        '
        Me.RestoreHintLabel.ForeColor = System.Drawing.Color.Green
        Me.RestoreHintLabel.Location = New System.Drawing.Point(15, 9)
        Me.RestoreHintLabel.Name = "Label2"
        Me.RestoreHintLabel.Size = New System.Drawing.Size(528, 28)
        Me.RestoreHintLabel.TabIndex = 16
        Me.RestoreHintLabel.Tag = "0"
        Me.RestoreHintLabel.Text = "Label2"
        '
        'CancelChangeButton
        '
        Me.CancelChangeButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelChangeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelChangeButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelChangeButton.Location = New System.Drawing.Point(279, 177)
        Me.CancelChangeButton.Name = "bt3"
        Me.CancelChangeButton.Size = New System.Drawing.Size(124, 24)
        Me.CancelChangeButton.TabIndex = 14
        Me.CancelChangeButton.Tag = "0"
        Me.CancelChangeButton.Text = "キャンセル(&C)"
        Me.CancelChangeButton.UseVisualStyleBackColor = False
        '
        'ApplyButton
        '
        Me.ApplyButton.BackColor = System.Drawing.Color.Teal
        Me.ApplyButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ApplyButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ApplyButton.ForeColor = System.Drawing.Color.White
        Me.ApplyButton.Location = New System.Drawing.Point(155, 177)
        Me.ApplyButton.Name = "bt1"
        Me.ApplyButton.Size = New System.Drawing.Size(124, 24)
        Me.ApplyButton.TabIndex = 13
        Me.ApplyButton.Tag = "1"
        Me.ApplyButton.Text = "適用(&A)"
        Me.ApplyButton.UseVisualStyleBackColor = False
        '
        'FullRelativePathRadio
        '
        Me.FullRelativePathRadio.Location = New System.Drawing.Point(71, 137)
        Me.FullRelativePathRadio.Name = "rb3"
        Me.FullRelativePathRadio.Size = New System.Drawing.Size(292, 28)
        Me.FullRelativePathRadio.TabIndex = 12
        Me.FullRelativePathRadio.Tag = "13"
        Me.FullRelativePathRadio.Text = "現在のルートパスを無効にして自己のドキュメントファイルを格納しているフォルダの" & _
            "パスを使用する(完全相対パス)"
        '
        'DrivePathRadio
        '
        Me.DrivePathRadio.Location = New System.Drawing.Point(71, 101)
        Me.DrivePathRadio.Name = "rb2"
        Me.DrivePathRadio.Size = New System.Drawing.Size(412, 28)
        Me.DrivePathRadio.TabIndex = 11
        Me.DrivePathRadio.Tag = "12"
        Me.DrivePathRadio.Text = "現在のルートパスのうちでドライブに相当する部分だけを自己のドキュメントファイル" & _
            "を格納しているドライブに変える(ドライブ以外固定パス)"
        '
        'FixedPathRadio
        '
        Me.FixedPathRadio.Location = New System.Drawing.Point(71, 73)
        Me.FixedPathRadio.Name = "rb1"
        Me.FixedPathRadio.Size = New System.Drawing.Size(260, 20)
        Me.FixedPathRadio.TabIndex = 10
        Me.FixedPathRadio.Tag = "11"
        Me.FixedPathRadio.Text = "現在のルートパスを固定して使用する(固定パス)"
        '
        'OptionDescriptionLabel
        '
        Me.OptionDescriptionLabel.ForeColor = System.Drawing.Color.Green
        Me.OptionDescriptionLabel.Location = New System.Drawing.Point(15, 213)
        Me.OptionDescriptionLabel.Name = "Label1"
        Me.OptionDescriptionLabel.Size = New System.Drawing.Size(528, 72)
        Me.OptionDescriptionLabel.TabIndex = 15
        Me.OptionDescriptionLabel.Tag = "0"
        Me.OptionDescriptionLabel.Text = "Label1"
        '
        'OpenPathForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.ClientSize = New System.Drawing.Size(558, 294)
        Me.Controls.Add(Me.PathTextBox)
        Me.Controls.Add(Me.RootPathLabel)
        Me.Controls.Add(Me.RestoreHintLabel)
        Me.Controls.Add(Me.CancelChangeButton)
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.FullRelativePathRadio)
        Me.Controls.Add(Me.DrivePathRadio)
        Me.Controls.Add(Me.FixedPathRadio)
        Me.Controls.Add(Me.OptionDescriptionLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOpenPath"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "0"
        Me.Text = "自己のドキュメントファイルを開くときルートノードに対応するフォルダのパスを設定す" & _
            "る"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RootPathLabel As System.Windows.Forms.Label
    Friend WithEvents RestoreHintLabel As System.Windows.Forms.Label
    Friend WithEvents CancelChangeButton As System.Windows.Forms.Button
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents FullRelativePathRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DrivePathRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FixedPathRadio As System.Windows.Forms.RadioButton
    Friend WithEvents OptionDescriptionLabel As System.Windows.Forms.Label
End Class
