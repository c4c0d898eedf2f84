<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExtractLikeForm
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
        Me.TargetTextBox = New System.Windows.Forms.TextBox
        Me.TargetLabel = New System.Windows.Forms.Label
        Me.ObjectGroup = New System.Windows.Forms.GroupBox
        Me.BothRadio = New System.Windows.Forms.RadioButton
        Me.FileRadio = New System.Windows.Forms.RadioButton
        Me.FolderRadio = New System.Windows.Forms.RadioButton
        Me.ExtCheck = New System.Windows.Forms.CheckBox
        Me.CapCheck = New System.Windows.Forms.CheckBox
        Me.EmptyCheck = New System.Windows.Forms.CheckBox
        Me.NotButton = New System.Windows.Forms.Button
        Me.FileCheck = New System.Windows.Forms.CheckBox
        Me.FolderCheck = New System.Windows.Forms.CheckBox
        Me.ExecuteButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.OverwriteCheck = New System.Windows.Forms.CheckBox
        Me.WarningLabel = New System.Windows.Forms.Label
        Me.ObjectGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'TargetTextBox
        '
        Me.TargetTextBox.Location = New System.Drawing.Point(30, 27)
        Me.TargetTextBox.Name = "TB1"
        Me.TargetTextBox.Size = New System.Drawing.Size(350, 19)
        Me.TargetTextBox.TabIndex = 1
        '
        'TargetLabel
        '
        Me.TargetLabel.Location = New System.Drawing.Point(27, 9)
        Me.TargetLabel.Name = "Label1"
        Me.TargetLabel.Size = New System.Drawing.Size(113, 16)
        Me.TargetLabel.TabIndex = 0
        Me.TargetLabel.Text = "抽出対象文字列(&S)"
        '
        'ObjectGroup
        '
        Me.ObjectGroup.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.ObjectGroup.Controls.Add(Me.BothRadio)
        Me.ObjectGroup.Controls.Add(Me.FileRadio)
        Me.ObjectGroup.Controls.Add(Me.FolderRadio)
        Me.ObjectGroup.Location = New System.Drawing.Point(29, 52)
        Me.ObjectGroup.Name = "GroupBox1"
        Me.ObjectGroup.Size = New System.Drawing.Size(357, 42)
        Me.ObjectGroup.TabIndex = 2
        Me.ObjectGroup.TabStop = False
        Me.ObjectGroup.Text = "抽出対象オブジェクト(&O)"
        '
        'BothRadio
        '
        Me.BothRadio.Location = New System.Drawing.Point(23, 18)
        Me.BothRadio.Name = "rdoBoth"
        Me.BothRadio.Size = New System.Drawing.Size(116, 18)
        Me.BothRadio.TabIndex = 0
        Me.BothRadio.TabStop = True
        Me.BothRadio.Tag = "0"
        Me.BothRadio.Text = "フォルダとファイル(&B)"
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
        'ExtCheck
        '
        Me.ExtCheck.Location = New System.Drawing.Point(203, 103)
        Me.ExtCheck.Name = "chkExt"
        Me.ExtCheck.Size = New System.Drawing.Size(191, 16)
        Me.ExtCheck.TabIndex = 4
        Me.ExtCheck.Text = "ファイル名に拡張子を含める(&K)"
        '
        'CapCheck
        '
        Me.CapCheck.Location = New System.Drawing.Point(8, 103)
        Me.CapCheck.Name = "chkCap"
        Me.CapCheck.Size = New System.Drawing.Size(183, 16)
        Me.CapCheck.TabIndex = 3
        Me.CapCheck.Text = "大文字と小文字を区別する(&U)"
        '
        'EmptyCheck
        '
        Me.EmptyCheck.Location = New System.Drawing.Point(8, 172)
        Me.EmptyCheck.Name = "chkEmp"
        Me.EmptyCheck.Size = New System.Drawing.Size(339, 16)
        Me.EmptyCheck.TabIndex = 7
        Me.EmptyCheck.Text = "ファイル抽出のとき、抽出ファイルのないフォルダは抽出しない(&D)"
        '
        'NotButton
        '
        Me.NotButton.BackColor = System.Drawing.Color.Teal
        Me.NotButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.NotButton.ForeColor = System.Drawing.Color.White
        Me.NotButton.Location = New System.Drawing.Point(146, 234)
        Me.NotButton.Name = "btnNot"
        Me.NotButton.Size = New System.Drawing.Size(124, 26)
        Me.NotButton.TabIndex = 11
        Me.NotButton.Text = "NOT抽出実行(&T)"
        Me.NotButton.UseVisualStyleBackColor = False
        '
        'FileCheck
        '
        Me.FileCheck.Location = New System.Drawing.Point(8, 149)
        Me.FileCheck.Name = "chkFile"
        Me.FileCheck.Size = New System.Drawing.Size(396, 16)
        Me.FileCheck.TabIndex = 6
        Me.FileCheck.Text = "ファイル抽出のとき、抽出ファイルのあるフォルダのすべてのファイル" & _
            "を抽出する(&M)"
        '
        'FolderCheck
        '
        Me.FolderCheck.Location = New System.Drawing.Point(8, 126)
        Me.FolderCheck.Name = "chkFolder"
        Me.FolderCheck.Size = New System.Drawing.Size(354, 16)
        Me.FolderCheck.TabIndex = 5
        Me.FolderCheck.Text = "フォルダ抽出のとき、抽出フォルダにあるすべてのファイルを抽出する(&L" & _
            ")"
        '
        'ExecuteButton
        '
        Me.ExecuteButton.BackColor = System.Drawing.Color.Teal
        Me.ExecuteButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ExecuteButton.ForeColor = System.Drawing.Color.White
        Me.ExecuteButton.Location = New System.Drawing.Point(22, 234)
        Me.ExecuteButton.Name = "btnExe"
        Me.ExecuteButton.Size = New System.Drawing.Size(124, 26)
        Me.ExecuteButton.TabIndex = 10
        Me.ExecuteButton.Text = "抽出実行(&G)"
        Me.ExecuteButton.UseVisualStyleBackColor = False
        '
        'CloseButton
        '
        Me.CloseButton.BackColor = System.Drawing.Color.Yellow
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CloseButton.Location = New System.Drawing.Point(270, 234)
        Me.CloseButton.Name = "btnCancel"
        Me.CloseButton.Size = New System.Drawing.Size(124, 26)
        Me.CloseButton.TabIndex = 12
        Me.CloseButton.Text = "閉じる(&C)"
        Me.CloseButton.UseVisualStyleBackColor = False
        '
        'OverwriteCheck
        '
        Me.OverwriteCheck.ForeColor = System.Drawing.Color.Blue
        Me.OverwriteCheck.Location = New System.Drawing.Point(52, 210)
        Me.OverwriteCheck.Name = "chkOver"
        Me.OverwriteCheck.Size = New System.Drawing.Size(310, 16)
        Me.OverwriteCheck.TabIndex = 9
        Me.OverwriteCheck.Text = "選択されているツリー側フォルダを抽出データで書き換える(&R)"
        Me.OverwriteCheck.UseVisualStyleBackColor = True
        '
        'WarningLabel
        '
        Me.WarningLabel.BackColor = System.Drawing.Color.Red
        Me.WarningLabel.Location = New System.Drawing.Point(-4, 198)
        Me.WarningLabel.Name = "Label3"
        Me.WarningLabel.Size = New System.Drawing.Size(425, 2)
        Me.WarningLabel.TabIndex = 8
        '
        'ExtractLikeForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(414, 275)
        Me.Controls.Add(Me.WarningLabel)
        Me.Controls.Add(Me.OverwriteCheck)
        Me.Controls.Add(Me.EmptyCheck)
        Me.Controls.Add(Me.NotButton)
        Me.Controls.Add(Me.FileCheck)
        Me.Controls.Add(Me.FolderCheck)
        Me.Controls.Add(Me.ExecuteButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ExtCheck)
        Me.Controls.Add(Me.CapCheck)
        Me.Controls.Add(Me.ObjectGroup)
        Me.Controls.Add(Me.TargetTextBox)
        Me.Controls.Add(Me.TargetLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExtractL"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Like演算による抽出 (新規ウィンドウに抽出)"
        Me.ObjectGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TargetTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TargetLabel As System.Windows.Forms.Label
    Friend WithEvents ObjectGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BothRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FolderRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExtCheck As System.Windows.Forms.CheckBox
    Friend WithEvents CapCheck As System.Windows.Forms.CheckBox
    Friend WithEvents EmptyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents NotButton As System.Windows.Forms.Button
    Friend WithEvents FileCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FolderCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExecuteButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OverwriteCheck As System.Windows.Forms.CheckBox
    Friend WithEvents WarningLabel As System.Windows.Forms.Label

End Class
