<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewTreeForm
    Inherits System.Windows.Forms.Form

    'Form は dispose をオーバーライドして、コンポーネント一覧をクリーンアップします。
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
        Me.ResetPagesCheck = New System.Windows.Forms.CheckBox()
        Me.FolderOnlyOption = New System.Windows.Forms.RadioButton()
        Me.DriveCombo = New System.Windows.Forms.ComboBox()
        Me.RootPathLabel = New System.Windows.Forms.Label()
        Me.SingleNodeOption = New System.Windows.Forms.RadioButton()
        Me.DriveLabel = New System.Windows.Forms.Label()
        Me.TreeTypeGroup = New System.Windows.Forms.GroupBox()
        Me.FolderAndFileOption = New System.Windows.Forms.RadioButton()
        Me.FileOnlyOneLevelOption = New System.Windows.Forms.RadioButton()
        Me.FolderOnlyOneLevelOption = New System.Windows.Forms.RadioButton()
        Me.FolderFileOneLevelOption = New System.Windows.Forms.RadioButton()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SelectDriveButton = New System.Windows.Forms.Button()
        Me.ReferButton = New System.Windows.Forms.Button()
        Me.PathTextBox = New System.Windows.Forms.TextBox()
        Me.CreateButton = New System.Windows.Forms.Button()
        Me.ResetFormatCheck = New System.Windows.Forms.CheckBox()
        Me.TreeTypeGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'ResetPagesCheck
        '
        Me.ResetPagesCheck.ForeColor = System.Drawing.Color.Red
        Me.ResetPagesCheck.Location = New System.Drawing.Point(19, 285)
        Me.ResetPagesCheck.Name = "chkTP"
        Me.ResetPagesCheck.Size = New System.Drawing.Size(364, 20)
        Me.ResetPagesCheck.TabIndex = 9
        Me.ResetPagesCheck.Text = "テキストページをリセットする。(すべてのテキストページは削除される)"
        '
        'FolderOnlyOption
        '
        Me.FolderOnlyOption.Location = New System.Drawing.Point(16, 56)
        Me.FolderOnlyOption.Name = "optFolda"
        Me.FolderOnlyOption.Size = New System.Drawing.Size(216, 16)
        Me.FolderOnlyOption.TabIndex = 1
        Me.FolderOnlyOption.Text = "フォルダだけで構成されるツリー"
        '
        'DriveCombo
        '
        Me.DriveCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DriveCombo.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DriveCombo.Location = New System.Drawing.Point(347, 73)
        Me.DriveCombo.MaxDropDownItems = 26
        Me.DriveCombo.Name = "ComboBox1"
        Me.DriveCombo.Size = New System.Drawing.Size(44, 20)
        Me.DriveCombo.TabIndex = 3
        '
        'RootPathLabel
        '
        Me.RootPathLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RootPathLabel.ForeColor = System.Drawing.Color.Blue
        Me.RootPathLabel.Location = New System.Drawing.Point(7, 241)
        Me.RootPathLabel.Name = "Label1"
        Me.RootPathLabel.Size = New System.Drawing.Size(368, 16)
        Me.RootPathLabel.TabIndex = 5
        Me.RootPathLabel.Text = "ルートノードに設定するフォルダまたはドライブのフルパス"
        '
        'SingleNodeOption
        '
        Me.SingleNodeOption.Checked = True
        Me.SingleNodeOption.Location = New System.Drawing.Point(16, 24)
        Me.SingleNodeOption.Name = "optRoot"
        Me.SingleNodeOption.Size = New System.Drawing.Size(216, 16)
        Me.SingleNodeOption.TabIndex = 0
        Me.SingleNodeOption.TabStop = True
        Me.SingleNodeOption.Text = "単一ノードだけのツリー"
        '
        'DriveLabel
        '
        Me.DriveLabel.Location = New System.Drawing.Point(291, 77)
        Me.DriveLabel.Name = "Label2"
        Me.DriveLabel.Size = New System.Drawing.Size(60, 16)
        Me.DriveLabel.TabIndex = 2
        Me.DriveLabel.Text = "ドライブ(&G)"
        '
        'TreeTypeGroup
        '
        Me.TreeTypeGroup.Controls.Add(Me.SingleNodeOption)
        Me.TreeTypeGroup.Controls.Add(Me.FolderOnlyOption)
        Me.TreeTypeGroup.Controls.Add(Me.FolderAndFileOption)
        Me.TreeTypeGroup.Controls.Add(Me.FileOnlyOneLevelOption)
        Me.TreeTypeGroup.Controls.Add(Me.FolderOnlyOneLevelOption)
        Me.TreeTypeGroup.Controls.Add(Me.FolderFileOneLevelOption)
        Me.TreeTypeGroup.Location = New System.Drawing.Point(15, 9)
        Me.TreeTypeGroup.Name = "grpType"
        Me.TreeTypeGroup.Size = New System.Drawing.Size(264, 224)
        Me.TreeTypeGroup.TabIndex = 0
        Me.TreeTypeGroup.TabStop = False
        Me.TreeTypeGroup.Text = "ツリーの種類"
        '
        'FolderAndFileOption
        '
        Me.FolderAndFileOption.Location = New System.Drawing.Point(16, 88)
        Me.FolderAndFileOption.Name = "optBoth"
        Me.FolderAndFileOption.Size = New System.Drawing.Size(216, 16)
        Me.FolderAndFileOption.TabIndex = 2
        Me.FolderAndFileOption.Text = "フォルダとファイルで構成されるツリー"
        '
        'FileOnlyOneLevelOption
        '
        Me.FileOnlyOneLevelOption.Location = New System.Drawing.Point(16, 120)
        Me.FileOnlyOneLevelOption.Name = "optOneFile"
        Me.FileOnlyOneLevelOption.Size = New System.Drawing.Size(216, 24)
        Me.FileOnlyOneLevelOption.TabIndex = 3
        Me.FileOnlyOneLevelOption.Text = "ファイルだけの1階層ツリー"
        '
        'FolderOnlyOneLevelOption
        '
        Me.FolderOnlyOneLevelOption.Location = New System.Drawing.Point(16, 160)
        Me.FolderOnlyOneLevelOption.Name = "optOneFolda"
        Me.FolderOnlyOneLevelOption.Size = New System.Drawing.Size(216, 16)
        Me.FolderOnlyOneLevelOption.TabIndex = 4
        Me.FolderOnlyOneLevelOption.Text = "フォルダだけの1階層ツリー"
        '
        'FolderFileOneLevelOption
        '
        Me.FolderFileOneLevelOption.Location = New System.Drawing.Point(16, 192)
        Me.FolderFileOneLevelOption.Name = "optOneBoth"
        Me.FolderFileOneLevelOption.Size = New System.Drawing.Size(216, 16)
        Me.FolderFileOneLevelOption.TabIndex = 5
        Me.FolderFileOneLevelOption.Text = "フォルダとファイルの1階層ツリー"
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelButton.Location = New System.Drawing.Point(287, 185)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(104, 24)
        Me.CancelButton.TabIndex = 8
        Me.CancelButton.Text = "キャンセル(&C)"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'SelectDriveButton
        '
        Me.SelectDriveButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.SelectDriveButton.Location = New System.Drawing.Point(287, 97)
        Me.SelectDriveButton.Name = "btnSelect"
        Me.SelectDriveButton.Size = New System.Drawing.Size(104, 24)
        Me.SelectDriveButton.TabIndex = 4
        Me.SelectDriveButton.Text = "ドライブ選択(&D)"
        '
        'ReferButton
        '
        Me.ReferButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ReferButton.Location = New System.Drawing.Point(287, 41)
        Me.ReferButton.Name = "btnRefer"
        Me.ReferButton.Size = New System.Drawing.Size(104, 24)
        Me.ReferButton.TabIndex = 1
        Me.ReferButton.Text = "フォルダ参照(&F)..."
        '
        'PathTextBox
        '
        Me.PathTextBox.Location = New System.Drawing.Point(7, 257)
        Me.PathTextBox.Name = "TextBox1"
        Me.PathTextBox.Size = New System.Drawing.Size(392, 19)
        Me.PathTextBox.TabIndex = 6
        '
        'CreateButton
        '
        Me.CreateButton.BackColor = System.Drawing.Color.Teal
        Me.CreateButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CreateButton.ForeColor = System.Drawing.Color.White
        Me.CreateButton.Location = New System.Drawing.Point(287, 153)
        Me.CreateButton.Name = "btnOK"
        Me.CreateButton.Size = New System.Drawing.Size(104, 24)
        Me.CreateButton.TabIndex = 7
        Me.CreateButton.Text = "ツリーの作成(&M)"
        Me.CreateButton.UseVisualStyleBackColor = False
        '
        'ResetFormatCheck
        '
        Me.ResetFormatCheck.ForeColor = System.Drawing.Color.Red
        Me.ResetFormatCheck.Location = New System.Drawing.Point(19, 309)
        Me.ResetFormatCheck.Name = "chkFon"
        Me.ResetFormatCheck.Size = New System.Drawing.Size(364, 20)
        Me.ResetFormatCheck.TabIndex = 10
        Me.ResetFormatCheck.Text = "書式と画面分割をリセットする。"
        '
        'NewTreeForm
        '
        Me.AcceptButton = Me.CreateButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(406, 338)
        Me.Controls.Add(Me.ResetPagesCheck)
        Me.Controls.Add(Me.DriveCombo)
        Me.Controls.Add(Me.RootPathLabel)
        Me.Controls.Add(Me.DriveLabel)
        Me.Controls.Add(Me.TreeTypeGroup)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.SelectDriveButton)
        Me.Controls.Add(Me.ReferButton)
        Me.Controls.Add(Me.PathTextBox)
        Me.Controls.Add(Me.CreateButton)
        Me.Controls.Add(Me.ResetFormatCheck)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMkNew"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ツリーの新規作成"
        Me.TreeTypeGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ResetPagesCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FolderOnlyOption As System.Windows.Forms.RadioButton
    Friend WithEvents DriveCombo As System.Windows.Forms.ComboBox
    Friend WithEvents RootPathLabel As System.Windows.Forms.Label
    Friend WithEvents SingleNodeOption As System.Windows.Forms.RadioButton
    Friend WithEvents DriveLabel As System.Windows.Forms.Label
    Friend WithEvents TreeTypeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FolderAndFileOption As System.Windows.Forms.RadioButton
    Friend WithEvents FileOnlyOneLevelOption As System.Windows.Forms.RadioButton
    Friend WithEvents FolderOnlyOneLevelOption As System.Windows.Forms.RadioButton
    Friend WithEvents FolderFileOneLevelOption As System.Windows.Forms.RadioButton
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SelectDriveButton As System.Windows.Forms.Button
    Friend WithEvents ReferButton As System.Windows.Forms.Button
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CreateButton As System.Windows.Forms.Button
    Friend WithEvents ResetFormatCheck As System.Windows.Forms.CheckBox
End Class
