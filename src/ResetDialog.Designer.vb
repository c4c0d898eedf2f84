<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResetDialog
    Inherits System.Windows.Forms.Form

    'Form は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    ' メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' 変更する場合は、Windows フォーム デザイナを使用してください。  
    ' コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ResetTypeGroup = New System.Windows.Forms.GroupBox
        Me.BothButton = New System.Windows.Forms.RadioButton
        Me.ExpButton = New System.Windows.Forms.RadioButton
        Me.IconButton = New System.Windows.Forms.RadioButton
        Me.FolderCheck = New System.Windows.Forms.CheckBox
        Me.SkipCheck = New System.Windows.Forms.CheckBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.FolderIconCombo = New System.Windows.Forms.ComboBox
        Me.FileIconCombo = New System.Windows.Forms.ComboBox
        Me.FolderIconLabel = New System.Windows.Forms.Label
        Me.FileIconLabel = New System.Windows.Forms.Label
        Me.ObjectTypeLabel = New System.Windows.Forms.Label
        Me.ObjectTypeCombo = New System.Windows.Forms.ComboBox
        Me.ResetTypeGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'ResetTypeGroup
        '
        Me.ResetTypeGroup.Controls.Add(Me.BothButton)
        Me.ResetTypeGroup.Controls.Add(Me.ExpButton)
        Me.ResetTypeGroup.Controls.Add(Me.IconButton)
        Me.ResetTypeGroup.Location = New System.Drawing.Point(21, 14)
        Me.ResetTypeGroup.Name = "GroupBox1"
        Me.ResetTypeGroup.Size = New System.Drawing.Size(297, 79)
        Me.ResetTypeGroup.TabIndex = 0
        Me.ResetTypeGroup.TabStop = False
        Me.ResetTypeGroup.Text = "リセットの種類"
        '
        'BothButton
        '
        Me.BothButton.Location = New System.Drawing.Point(18, 49)
        Me.BothButton.Name = "rdoBoth"
        Me.BothButton.Size = New System.Drawing.Size(201, 25)
        Me.BothButton.TabIndex = 2
        Me.BothButton.TabStop = True
        Me.BothButton.Text = "アイコンのリセットと説明の削除(&B)"
        Me.BothButton.UseVisualStyleBackColor = True
        '
        'ExpButton
        '
        Me.ExpButton.Location = New System.Drawing.Point(157, 18)
        Me.ExpButton.Name = "rdoExp"
        Me.ExpButton.Size = New System.Drawing.Size(124, 25)
        Me.ExpButton.TabIndex = 1
        Me.ExpButton.TabStop = True
        Me.ExpButton.Text = "説明の削除(&D)"
        Me.ExpButton.UseVisualStyleBackColor = True
        '
        'IconButton
        '
        Me.IconButton.Location = New System.Drawing.Point(18, 18)
        Me.IconButton.Name = "rdoIcon"
        Me.IconButton.Size = New System.Drawing.Size(133, 25)
        Me.IconButton.TabIndex = 0
        Me.IconButton.TabStop = True
        Me.IconButton.Text = "アイコンのリセット(&I)"
        Me.IconButton.UseVisualStyleBackColor = True
        '
        'FolderCheck
        '
        Me.FolderCheck.Location = New System.Drawing.Point(21, 189)
        Me.FolderCheck.Name = "chkFolder"
        Me.FolderCheck.Size = New System.Drawing.Size(233, 20)
        Me.FolderCheck.TabIndex = 5
        Me.FolderCheck.Text = "選択フォルダ自身もリセットの対象にする(&F)"
        Me.FolderCheck.UseVisualStyleBackColor = True
        '
        'SkipCheck
        '
        Me.SkipCheck.Location = New System.Drawing.Point(21, 211)
        Me.SkipCheck.Name = "chkSkip"
        Me.SkipCheck.Size = New System.Drawing.Size(297, 20)
        Me.SkipCheck.TabIndex = 6
        Me.SkipCheck.Text = "1階層スキップアイコンもアイコンのリセットの対象にする(&S)"
        Me.SkipCheck.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.Color.Teal
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OkButton.ForeColor = System.Drawing.Color.White
        Me.OkButton.Location = New System.Drawing.Point(21, 237)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(146, 26)
        Me.OkButton.TabIndex = 7
        Me.OkButton.Text = "実行(&E)"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelButton.Location = New System.Drawing.Point(167, 237)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(146, 26)
        Me.CancelButton.TabIndex = 8
        Me.CancelButton.Text = "キャンセル(&C)"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'FolderIconCombo
        '
        Me.FolderIconCombo.FormattingEnabled = True
        Me.FolderIconCombo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F", "無変更"})
        Me.FolderIconCombo.Location = New System.Drawing.Point(220, 106)
        Me.FolderIconCombo.MaxDropDownItems = 17
        Me.FolderIconCombo.Name = "Comb1"
        Me.FolderIconCombo.Size = New System.Drawing.Size(67, 20)
        Me.FolderIconCombo.TabIndex = 2
        '
        'FileIconCombo
        '
        Me.FileIconCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FileIconCombo.FormattingEnabled = True
        Me.FileIconCombo.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F", "無変更"})
        Me.FileIconCombo.Location = New System.Drawing.Point(220, 132)
        Me.FileIconCombo.MaxDropDownItems = 17
        Me.FileIconCombo.Name = "Comb2"
        Me.FileIconCombo.Size = New System.Drawing.Size(67, 20)
        Me.FileIconCombo.TabIndex = 4
        '
        'FolderIconLabel
        '
        Me.FolderIconLabel.AutoSize = True
        Me.FolderIconLabel.Location = New System.Drawing.Point(51, 109)
        Me.FolderIconLabel.Name = "Label1"
        Me.FolderIconLabel.Size = New System.Drawing.Size(163, 12)
        Me.FolderIconLabel.TabIndex = 1
        Me.FolderIconLabel.Text = "初期化に使うフォルダのアイコン(&1)"
        '
        'FileIconLabel
        '
        Me.FileIconLabel.AutoSize = True
        Me.FileIconLabel.Location = New System.Drawing.Point(51, 135)
        Me.FileIconLabel.Name = "Label2"
        Me.FileIconLabel.Size = New System.Drawing.Size(162, 12)
        Me.FileIconLabel.TabIndex = 3
        Me.FileIconLabel.Text = "初期化に使うファイルのアイコン(&2)"
        '
        'ObjectTypeLabel
        '
        Me.ObjectTypeLabel.AutoSize = True
        Me.ObjectTypeLabel.Location = New System.Drawing.Point(21, 162)
        Me.ObjectTypeLabel.Name = "Label3"
        Me.ObjectTypeLabel.Size = New System.Drawing.Size(180, 12)
        Me.ObjectTypeLabel.TabIndex = 9
        Me.ObjectTypeLabel.Text = "説明を削除するオブジェクトの種類(&3)"
        '
        'ObjectTypeCombo
        '
        Me.ObjectTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ObjectTypeCombo.FormattingEnabled = True
        Me.ObjectTypeCombo.Items.AddRange(New Object() {"フォルダ", "ファイル", "フォルダとファイル"})
        Me.ObjectTypeCombo.Location = New System.Drawing.Point(207, 159)
        Me.ObjectTypeCombo.MaxDropDownItems = 17
        Me.ObjectTypeCombo.Name = "comb3"
        Me.ObjectTypeCombo.Size = New System.Drawing.Size(110, 20)
        Me.ObjectTypeCombo.TabIndex = 10
        '
        'ResetDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(339, 277)
        Me.Controls.Add(Me.ObjectTypeLabel)
        Me.Controls.Add(Me.ObjectTypeCombo)
        Me.Controls.Add(Me.FileIconLabel)
        Me.Controls.Add(Me.FolderIconLabel)
        Me.Controls.Add(Me.FileIconCombo)
        Me.Controls.Add(Me.FolderIconCombo)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.SkipCheck)
        Me.Controls.Add(Me.FolderCheck)
        Me.Controls.Add(Me.ResetTypeGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReset"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ツリー内のアイコンと説明のリセット"
        Me.ResetTypeGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ResetTypeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BothButton As System.Windows.Forms.RadioButton
    Friend WithEvents ExpButton As System.Windows.Forms.RadioButton
    Friend WithEvents IconButton As System.Windows.Forms.RadioButton
    Friend WithEvents FolderCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SkipCheck As System.Windows.Forms.CheckBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents FolderIconCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FileIconCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FolderIconLabel As System.Windows.Forms.Label
    Friend WithEvents FileIconLabel As System.Windows.Forms.Label
    Friend WithEvents ObjectTypeLabel As System.Windows.Forms.Label
    Friend WithEvents ObjectTypeCombo As System.Windows.Forms.ComboBox
End Class
