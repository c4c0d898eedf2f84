<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenameForm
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
        Me.TitleTextBox = New System.Windows.Forms.TextBox()
        Me.CancelRenameButton = New System.Windows.Forms.Button()
        Me.ConfirmRenameButton = New System.Windows.Forms.Button()
        Me.InstructionLabel = New System.Windows.Forms.Label()
        Me.CurrentNameTextBox = New System.Windows.Forms.TextBox()
        Me.TargetFolderLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TitleTextBox
        '
        Me.TitleTextBox.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TitleTextBox.Location = New System.Drawing.Point(12, 80)
        Me.TitleTextBox.Name = "tbTitle"
        Me.TitleTextBox.Size = New System.Drawing.Size(454, 22)
        Me.TitleTextBox.TabIndex = 3
        '
        'CancelRenameButton
        '
        Me.CancelRenameButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelRenameButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelRenameButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelRenameButton.Location = New System.Drawing.Point(235, 110)
        Me.CancelRenameButton.Name = "btnCancel"
        Me.CancelRenameButton.Size = New System.Drawing.Size(112, 24)
        Me.CancelRenameButton.TabIndex = 5
        Me.CancelRenameButton.Text = "キャンセル"
        Me.CancelRenameButton.UseVisualStyleBackColor = False
        '
        'ConfirmRenameButton
        '
        Me.ConfirmRenameButton.BackColor = System.Drawing.Color.Teal
        Me.ConfirmRenameButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ConfirmRenameButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ConfirmRenameButton.ForeColor = System.Drawing.Color.White
        Me.ConfirmRenameButton.Location = New System.Drawing.Point(123, 110)
        Me.ConfirmRenameButton.Name = "btnOK"
        Me.ConfirmRenameButton.Size = New System.Drawing.Size(112, 24)
        Me.ConfirmRenameButton.TabIndex = 4
        Me.ConfirmRenameButton.Text = "OK"
        Me.ConfirmRenameButton.UseVisualStyleBackColor = False
        '
        'InstructionLabel
        '
        Me.InstructionLabel.Location = New System.Drawing.Point(10, 45)
        Me.InstructionLabel.Name = "Label1"
        Me.InstructionLabel.Size = New System.Drawing.Size(453, 30)
        Me.InstructionLabel.TabIndex = 2
        Me.InstructionLabel.Text = "Label1"
        '
        'CurrentNameTextBox
        '
        Me.CurrentNameTextBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CurrentNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CurrentNameTextBox.ForeColor = System.Drawing.Color.Blue
        Me.CurrentNameTextBox.Location = New System.Drawing.Point(8, 25)
        Me.CurrentNameTextBox.Name = "TextBox1"
        Me.CurrentNameTextBox.ReadOnly = True
        Me.CurrentNameTextBox.Size = New System.Drawing.Size(460, 12)
        Me.CurrentNameTextBox.TabIndex = 1
        Me.CurrentNameTextBox.TabStop = False
        Me.CurrentNameTextBox.Text = "?"
        '
        'TargetFolderLabel
        '
        Me.TargetFolderLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TargetFolderLabel.ForeColor = System.Drawing.Color.Blue
        Me.TargetFolderLabel.Location = New System.Drawing.Point(8, 5)
        Me.TargetFolderLabel.Name = "Label2"
        Me.TargetFolderLabel.Size = New System.Drawing.Size(462, 14)
        Me.TargetFolderLabel.TabIndex = 0
        Me.TargetFolderLabel.Text = "変更するフォルダ"
        '
        'RenameForm
        '
        Me.AcceptButton = Me.ConfirmRenameButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.CancelRenameButton
        Me.ClientSize = New System.Drawing.Size(476, 146)
        Me.Controls.Add(Me.CurrentNameTextBox)
        Me.Controls.Add(Me.TargetFolderLabel)
        Me.Controls.Add(Me.InstructionLabel)
        Me.Controls.Add(Me.TitleTextBox)
        Me.Controls.Add(Me.CancelRenameButton)
        Me.Controls.Add(Me.ConfirmRenameButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRename"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ファイル項目名の変更"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CancelRenameButton As System.Windows.Forms.Button
    Friend WithEvents ConfirmRenameButton As System.Windows.Forms.Button
    Friend WithEvents InstructionLabel As System.Windows.Forms.Label
    Friend WithEvents CurrentNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TargetFolderLabel As System.Windows.Forms.Label

End Class
