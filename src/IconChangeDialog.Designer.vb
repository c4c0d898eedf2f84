<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IconChangeDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents FolderBeforeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FolderBeforeLabel As System.Windows.Forms.Label
    Friend WithEvents FolderAfterLabel As System.Windows.Forms.Label
    Friend WithEvents FolderAfterCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FileAfterLabel As System.Windows.Forms.Label
    Friend WithEvents FileAfterCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FileBeforeLabel As System.Windows.Forms.Label
    Friend WithEvents FileBeforeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FolderBeforeCombo = New System.Windows.Forms.ComboBox
        Me.FolderBeforeLabel = New System.Windows.Forms.Label
        Me.FolderAfterLabel = New System.Windows.Forms.Label
        Me.FolderAfterCombo = New System.Windows.Forms.ComboBox
        Me.FileAfterLabel = New System.Windows.Forms.Label
        Me.FileAfterCombo = New System.Windows.Forms.ComboBox
        Me.FileBeforeLabel = New System.Windows.Forms.Label
        Me.FileBeforeCombo = New System.Windows.Forms.ComboBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.SeparatorLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'FolderBeforeCombo
        '
        Me.FolderBeforeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FolderBeforeCombo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FolderBeforeCombo.FormattingEnabled = True
        Me.FolderBeforeCombo.ItemHeight = 12
        Me.FolderBeforeCombo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E(対象外)", "F", "すべて"})
        Me.FolderBeforeCombo.Location = New System.Drawing.Point(177, 12)
        Me.FolderBeforeCombo.MaxDropDownItems = 17
        Me.FolderBeforeCombo.Name = "Comb0"
        Me.FolderBeforeCombo.Size = New System.Drawing.Size(75, 20)
        Me.FolderBeforeCombo.TabIndex = 1
        Me.FolderBeforeCombo.Tag = "0"
        '
        'FolderBeforeLabel
        '
        Me.FolderBeforeLabel.Location = New System.Drawing.Point(14, 14)
        Me.FolderBeforeLabel.Name = "Lbl1"
        Me.FolderBeforeLabel.Size = New System.Drawing.Size(157, 18)
        Me.FolderBeforeLabel.TabIndex = 0
        Me.FolderBeforeLabel.Tag = ""
        Me.FolderBeforeLabel.Text = "変更前のフォルダのアイコン(&H)"
        Me.FolderBeforeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FolderAfterLabel
        '
        Me.FolderAfterLabel.Location = New System.Drawing.Point(14, 40)
        Me.FolderAfterLabel.Name = "Lbl2"
        Me.FolderAfterLabel.Size = New System.Drawing.Size(157, 18)
        Me.FolderAfterLabel.TabIndex = 2
        Me.FolderAfterLabel.Tag = ""
        Me.FolderAfterLabel.Text = "変更後のフォルダのアイコン(&J)"
        Me.FolderAfterLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FolderAfterCombo
        '
        Me.FolderAfterCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FolderAfterCombo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FolderAfterCombo.FormattingEnabled = True
        Me.FolderAfterCombo.ItemHeight = 12
        Me.FolderAfterCombo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E(対象外)", "F", "無変更"})
        Me.FolderAfterCombo.Location = New System.Drawing.Point(177, 38)
        Me.FolderAfterCombo.MaxDropDownItems = 17
        Me.FolderAfterCombo.Name = "Comb1"
        Me.FolderAfterCombo.Size = New System.Drawing.Size(75, 20)
        Me.FolderAfterCombo.TabIndex = 3
        Me.FolderAfterCombo.Tag = "1"
        '
        'FileAfterLabel
        '
        Me.FileAfterLabel.Location = New System.Drawing.Point(14, 99)
        Me.FileAfterLabel.Name = "Lbl4"
        Me.FileAfterLabel.Size = New System.Drawing.Size(157, 18)
        Me.FileAfterLabel.TabIndex = 7
        Me.FileAfterLabel.Tag = ""
        Me.FileAfterLabel.Text = "変更後のファイルのアイコン(&L)"
        Me.FileAfterLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FileAfterCombo
        '
        Me.FileAfterCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FileAfterCombo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FileAfterCombo.FormattingEnabled = True
        Me.FileAfterCombo.ItemHeight = 12
        Me.FileAfterCombo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F", "無変更"})
        Me.FileAfterCombo.Location = New System.Drawing.Point(177, 97)
        Me.FileAfterCombo.MaxDropDownItems = 17
        Me.FileAfterCombo.Name = "Comb3"
        Me.FileAfterCombo.Size = New System.Drawing.Size(75, 20)
        Me.FileAfterCombo.TabIndex = 8
        Me.FileAfterCombo.Tag = "9"
        '
        'FileBeforeLabel
        '
        Me.FileBeforeLabel.Location = New System.Drawing.Point(14, 73)
        Me.FileBeforeLabel.Name = "Lbl3"
        Me.FileBeforeLabel.Size = New System.Drawing.Size(157, 18)
        Me.FileBeforeLabel.TabIndex = 5
        Me.FileBeforeLabel.Tag = ""
        Me.FileBeforeLabel.Text = "変更前のファイルのアイコン(&K)"
        Me.FileBeforeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FileBeforeCombo
        '
        Me.FileBeforeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FileBeforeCombo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FileBeforeCombo.FormattingEnabled = True
        Me.FileBeforeCombo.ItemHeight = 12
        Me.FileBeforeCombo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F", "すべて"})
        Me.FileBeforeCombo.Location = New System.Drawing.Point(177, 71)
        Me.FileBeforeCombo.MaxDropDownItems = 17
        Me.FileBeforeCombo.Name = "Comb2"
        Me.FileBeforeCombo.Size = New System.Drawing.Size(75, 20)
        Me.FileBeforeCombo.TabIndex = 6
        Me.FileBeforeCombo.Tag = "8"
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.Color.Teal
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OkButton.ForeColor = System.Drawing.Color.White
        Me.OkButton.Location = New System.Drawing.Point(24, 132)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(114, 25)
        Me.OkButton.TabIndex = 9
        Me.OkButton.Text = "実行(&E)"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelButton.Location = New System.Drawing.Point(138, 132)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(114, 25)
        Me.CancelButton.TabIndex = 10
        Me.CancelButton.Text = "キャンセル(&C)"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.BackColor = System.Drawing.Color.Red
        Me.SeparatorLabel.Location = New System.Drawing.Point(0, 63)
        Me.SeparatorLabel.Name = "Label2"
        Me.SeparatorLabel.Size = New System.Drawing.Size(300, 2)
        Me.SeparatorLabel.TabIndex = 4
        '
        'IconChangeDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(277, 171)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.FileAfterLabel)
        Me.Controls.Add(Me.FileAfterCombo)
        Me.Controls.Add(Me.FileBeforeLabel)
        Me.Controls.Add(Me.FileBeforeCombo)
        Me.Controls.Add(Me.FolderAfterLabel)
        Me.Controls.Add(Me.FolderAfterCombo)
        Me.Controls.Add(Me.FolderBeforeLabel)
        Me.Controls.Add(Me.FolderBeforeCombo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetIcon"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ツリー内のアイコンの変更"
        Me.ResumeLayout(False)

    End Sub

End Class
