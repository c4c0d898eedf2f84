<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RootPathDialog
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
        Me.components = New System.ComponentModel.Container
        Me.FolderCombo = New System.Windows.Forms.ComboBox
        Me.FolderTab = New System.Windows.Forms.TabPage
        Me.FolderLabel = New System.Windows.Forms.Label
        Me.DriveLabel = New System.Windows.Forms.Label
        Me.DriveCombo = New System.Windows.Forms.ComboBox
        Me.BrowseButton = New System.Windows.Forms.Button
        Me.DriveTab = New System.Windows.Forms.TabPage
        Me.PathLabel = New System.Windows.Forms.Label
        Me.PathTextBox = New System.Windows.Forms.TextBox
        Me.CurrentValueBox = New System.Windows.Forms.TextBox
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.CurrentLabel = New System.Windows.Forms.Label
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ResetButton = New System.Windows.Forms.Button
        Me.AbortButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.FolderTab.SuspendLayout()
        Me.DriveTab.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'FolderCombo
        '
        Me.FolderCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FolderCombo.ItemHeight = 12
        Me.FolderCombo.Location = New System.Drawing.Point(6, 26)
        Me.FolderCombo.Name = "ComboBox1"
        Me.FolderCombo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FolderCombo.Size = New System.Drawing.Size(608, 20)
        Me.FolderCombo.TabIndex = 1
        '
        'FolderTab
        '
        Me.FolderTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.FolderTab.Controls.Add(Me.FolderCombo)
        Me.FolderTab.Controls.Add(Me.FolderLabel)
        Me.FolderTab.Controls.Add(Me.DriveLabel)
        Me.FolderTab.Controls.Add(Me.DriveCombo)
        Me.FolderTab.Location = New System.Drawing.Point(4, 21)
        Me.FolderTab.Name = "tp1"
        Me.FolderTab.Padding = New System.Windows.Forms.Padding(3)
        Me.FolderTab.Size = New System.Drawing.Size(626, 88)
        Me.FolderTab.TabIndex = 0
        Me.FolderTab.Text = "補足的変更"
        '
        'FolderLabel
        '
        Me.FolderLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.FolderLabel.Location = New System.Drawing.Point(6, 10)
        Me.FolderLabel.Name = "Label1"
        Me.FolderLabel.Size = New System.Drawing.Size(232, 16)
        Me.FolderLabel.TabIndex = 0
        Me.FolderLabel.Text = "&F: ルートノードにするフォルダを選択してください"
        '
        'DriveLabel
        '
        Me.DriveLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.DriveLabel.Location = New System.Drawing.Point(6, 57)
        Me.DriveLabel.Name = "Label2"
        Me.DriveLabel.Size = New System.Drawing.Size(277, 16)
        Me.DriveLabel.TabIndex = 2
        Me.DriveLabel.Text = "&D: ルートノードにするフォルダのドライブを選択してください"
        '
        'DriveCombo
        '
        Me.DriveCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DriveCombo.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DriveCombo.ItemHeight = 12
        Me.DriveCombo.Location = New System.Drawing.Point(289, 54)
        Me.DriveCombo.MaxDropDownItems = 26
        Me.DriveCombo.Name = "ComboBox2"
        Me.DriveCombo.Size = New System.Drawing.Size(52, 20)
        Me.DriveCombo.TabIndex = 3
        '
        'BrowseButton
        '
        Me.BrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BrowseButton.Location = New System.Drawing.Point(306, 14)
        Me.BrowseButton.Name = "btnFol"
        Me.BrowseButton.Size = New System.Drawing.Size(113, 24)
        Me.BrowseButton.TabIndex = 2
        Me.BrowseButton.Text = "フォルダ参照(&F)..."
        Me.BrowseButton.UseVisualStyleBackColor = False
        '
        'DriveTab
        '
        Me.DriveTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.DriveTab.Controls.Add(Me.BrowseButton)
        Me.DriveTab.Controls.Add(Me.PathLabel)
        Me.DriveTab.Controls.Add(Me.PathTextBox)
        Me.DriveTab.Location = New System.Drawing.Point(4, 21)
        Me.DriveTab.Name = "tp2"
        Me.DriveTab.Padding = New System.Windows.Forms.Padding(3)
        Me.DriveTab.Size = New System.Drawing.Size(626, 88)
        Me.DriveTab.TabIndex = 1
        Me.DriveTab.Text = "1対1の変更"
        '
        'PathLabel
        '
        Me.PathLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.PathLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PathLabel.Location = New System.Drawing.Point(7, 22)
        Me.PathLabel.Name = "Label4"
        Me.PathLabel.Size = New System.Drawing.Size(293, 16)
        Me.PathLabel.TabIndex = 0
        Me.PathLabel.Text = "&P: ルートノードに設定するフォルダまたはドライブのフルパス"
        '
        'PathTextBox
        '
        Me.PathTextBox.Location = New System.Drawing.Point(7, 44)
        Me.PathTextBox.Name = "tbFol"
        Me.PathTextBox.Size = New System.Drawing.Size(607, 19)
        Me.PathTextBox.TabIndex = 1
        '
        'CurrentValueBox
        '
        Me.CurrentValueBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CurrentValueBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CurrentValueBox.ForeColor = System.Drawing.Color.Blue
        Me.CurrentValueBox.Location = New System.Drawing.Point(10, 27)
        Me.CurrentValueBox.Name = "tbV"
        Me.CurrentValueBox.ReadOnly = True
        Me.CurrentValueBox.Size = New System.Drawing.Size(608, 12)
        Me.CurrentValueBox.TabIndex = 7
        Me.CurrentValueBox.TabStop = False
        Me.CurrentValueBox.Text = "?"
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.FolderTab)
        Me.TabControl.Controls.Add(Me.DriveTab)
        Me.TabControl.Location = New System.Drawing.Point(0, 50)
        Me.TabControl.Name = "tbc1"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(634, 113)
        Me.TabControl.TabIndex = 8
        '
        'CurrentLabel
        '
        Me.CurrentLabel.AutoSize = True
        Me.CurrentLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CurrentLabel.ForeColor = System.Drawing.Color.Blue
        Me.CurrentLabel.Location = New System.Drawing.Point(10, 11)
        Me.CurrentLabel.Name = "LabelV"
        Me.CurrentLabel.Size = New System.Drawing.Size(100, 13)
        Me.CurrentLabel.TabIndex = 6
        Me.CurrentLabel.Text = "変更するフォルダ"
        '
        'ResetButton
        '
        Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ResetButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ResetButton.Location = New System.Drawing.Point(366, 176)
        Me.ResetButton.Name = "btnReset"
        Me.ResetButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ResetButton.Size = New System.Drawing.Size(128, 24)
        Me.ResetButton.TabIndex = 11
        Me.ResetButton.Text = "リセット(&R)"
        '
        'AbortButton
        '
        Me.AbortButton.BackColor = System.Drawing.Color.Yellow
        Me.AbortButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AbortButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.AbortButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.AbortButton.Location = New System.Drawing.Point(238, 176)
        Me.AbortButton.Name = "btnCancel"
        Me.AbortButton.Size = New System.Drawing.Size(128, 24)
        Me.AbortButton.TabIndex = 10
        Me.AbortButton.Text = "キャンセル(&C)"
        Me.AbortButton.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.Color.Teal
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OkButton.ForeColor = System.Drawing.Color.White
        Me.OkButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.OkButton.Location = New System.Drawing.Point(110, 176)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(128, 24)
        Me.OkButton.TabIndex = 9
        Me.OkButton.Text = "変更(&A)"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'RootPathDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.AbortButton
        Me.ClientSize = New System.Drawing.Size(634, 211)
        Me.Controls.Add(Me.CurrentValueBox)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.CurrentLabel)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.AbortButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRoot"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ルートノードのパスの変更"
        Me.FolderTab.ResumeLayout(False)
        Me.DriveTab.ResumeLayout(False)
        Me.DriveTab.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolderCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FolderTab As System.Windows.Forms.TabPage
    Friend WithEvents FolderLabel As System.Windows.Forms.Label
    Friend WithEvents DriveLabel As System.Windows.Forms.Label
    Friend WithEvents DriveCombo As System.Windows.Forms.ComboBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents DriveTab As System.Windows.Forms.TabPage
    Friend WithEvents PathLabel As System.Windows.Forms.Label
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CurrentValueBox As System.Windows.Forms.TextBox
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents CurrentLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents AbortButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
End Class
