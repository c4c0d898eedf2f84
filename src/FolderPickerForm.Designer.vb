<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FolderPickerForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AddButton = New System.Windows.Forms.Button
        Me.ExplorerButton = New System.Windows.Forms.Button
        Me.DismissButton = New System.Windows.Forms.Button
        Me.FolderComboBox = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'AddButton
        '
        Me.AddButton.BackColor = System.Drawing.Color.Teal
        Me.AddButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.AddButton.ForeColor = System.Drawing.Color.White
        Me.AddButton.Location = New System.Drawing.Point(58, 36)
        Me.AddButton.Name = "btnAdd"
        Me.AddButton.Size = New System.Drawing.Size(108, 24)
        Me.AddButton.TabIndex = 1
        Me.AddButton.Text = "追加(&A)"
        Me.AddButton.UseVisualStyleBackColor = False
        '
        'ExplorerButton
        '
        Me.ExplorerButton.BackColor = System.Drawing.Color.Teal
        Me.ExplorerButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ExplorerButton.ForeColor = System.Drawing.Color.White
        Me.ExplorerButton.Location = New System.Drawing.Point(166, 36)
        Me.ExplorerButton.Name = "btnExp"
        Me.ExplorerButton.Size = New System.Drawing.Size(108, 24)
        Me.ExplorerButton.TabIndex = 2
        Me.ExplorerButton.Text = "エクスプローラ(&E)"
        Me.ExplorerButton.UseVisualStyleBackColor = False
        '
        'DismissButton
        '
        Me.DismissButton.BackColor = System.Drawing.Color.Yellow
        Me.DismissButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DismissButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DismissButton.Location = New System.Drawing.Point(274, 36)
        Me.DismissButton.Name = "btnCancel"
        Me.DismissButton.Size = New System.Drawing.Size(108, 24)
        Me.DismissButton.TabIndex = 3
        Me.DismissButton.Text = "キャンセル(&C)"
        Me.DismissButton.UseVisualStyleBackColor = False
        '
        'FolderComboBox
        '
        Me.FolderComboBox.FormattingEnabled = True
        Me.FolderComboBox.Location = New System.Drawing.Point(8, 8)
        Me.FolderComboBox.MaxDropDownItems = 25
        Me.FolderComboBox.Name = "cmbF"
        Me.FolderComboBox.Size = New System.Drawing.Size(428, 20)
        Me.FolderComboBox.TabIndex = 0
        '
        'frmAddF
        '
        Me.AcceptButton = Me.AddButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.DismissButton
        Me.ClientSize = New System.Drawing.Size(440, 71)
        Me.Controls.Add(Me.FolderComboBox)
        Me.Controls.Add(Me.DismissButton)
        Me.Controls.Add(Me.ExplorerButton)
        Me.Controls.Add(Me.AddButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "フォルダの追加"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents ExplorerButton As System.Windows.Forms.Button
    Friend WithEvents DismissButton As System.Windows.Forms.Button
    Friend WithEvents FolderComboBox As System.Windows.Forms.ComboBox
End Class
