<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportDialog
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
        Me.RootCountLabel = New System.Windows.Forms.Label
        Me.HintLabel = New System.Windows.Forms.Label
        Me.OutputPathLabel = New System.Windows.Forms.Label
        Me.TextTypeLabel = New System.Windows.Forms.Label
        Me.TextTypeCombo = New System.Windows.Forms.ComboBox
        Me.OutputCombo = New System.Windows.Forms.ComboBox
        Me.IconNumberCheck = New System.Windows.Forms.CheckBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.HiddenLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'RootCountLabel
        '
        Me.RootCountLabel.AutoSize = True
        Me.RootCountLabel.ForeColor = System.Drawing.Color.Blue
        Me.RootCountLabel.Location = New System.Drawing.Point(32, 96)
        Me.RootCountLabel.Name = "Label1"
        Me.RootCountLabel.Size = New System.Drawing.Size(139, 13)
        Me.RootCountLabel.TabIndex = 6
        Me.RootCountLabel.Text = "作成されるルートの個数: "
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HintLabel.Location = New System.Drawing.Point(10, 96)
        Me.HintLabel.Name = "lblMain"
        Me.HintLabel.Size = New System.Drawing.Size(26, 13)
        Me.HintLabel.TabIndex = 5
        Me.HintLabel.Text = "(&4) "
        '
        'OutputPathLabel
        '
        Me.OutputPathLabel.AutoSize = True
        Me.OutputPathLabel.Location = New System.Drawing.Point(8, 42)
        Me.OutputPathLabel.Name = "lblF"
        Me.OutputPathLabel.Size = New System.Drawing.Size(129, 13)
        Me.OutputPathLabel.TabIndex = 2
        Me.OutputPathLabel.Text = "(&2) テキスト出力の場所"
        '
        'TextTypeLabel
        '
        Me.TextTypeLabel.AutoSize = True
        Me.TextTypeLabel.Location = New System.Drawing.Point(8, 16)
        Me.TextTypeLabel.Name = "lblT"
        Me.TextTypeLabel.Size = New System.Drawing.Size(150, 13)
        Me.TextTypeLabel.TabIndex = 0
        Me.TextTypeLabel.Text = "(&1) 書き込むテキストの種類"
        '
        'TextTypeCombo
        '
        Me.TextTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TextTypeCombo.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextTypeCombo.Location = New System.Drawing.Point(164, 12)
        Me.TextTypeCombo.MaxDropDownItems = 25
        Me.TextTypeCombo.Name = "cmbT"
        Me.TextTypeCombo.Size = New System.Drawing.Size(256, 20)
        Me.TextTypeCombo.TabIndex = 1
        '
        'OutputCombo
        '
        Me.OutputCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutputCombo.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OutputCombo.Location = New System.Drawing.Point(143, 38)
        Me.OutputCombo.MaxDropDownItems = 25
        Me.OutputCombo.Name = "cmbF"
        Me.OutputCombo.Size = New System.Drawing.Size(277, 20)
        Me.OutputCombo.TabIndex = 3
        '
        'IconNumberCheck
        '
        Me.IconNumberCheck.AutoSize = True
        Me.IconNumberCheck.Location = New System.Drawing.Point(10, 72)
        Me.IconNumberCheck.Name = "chkE"
        Me.IconNumberCheck.Size = New System.Drawing.Size(238, 17)
        Me.IconNumberCheck.TabIndex = 4
        Me.IconNumberCheck.Text = "(&3) タイトルの前にアイコン番号を付加する"
        Me.IconNumberCheck.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(8, 118)
        Me.OkButton.Name = "btn1"
        Me.OkButton.Size = New System.Drawing.Size(412, 25)
        Me.OkButton.TabIndex = 7
        Me.OkButton.Text = "実行"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(8, 146)
        Me.CancelButton.Name = "btn0"
        Me.CancelButton.Size = New System.Drawing.Size(412, 25)
        Me.CancelButton.TabIndex = 8
        Me.CancelButton.Text = "キャンセル"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'HiddenLabel
        '
        Me.HiddenLabel.AutoSize = True
        Me.HiddenLabel.Location = New System.Drawing.Point(317, 72)
        Me.HiddenLabel.Name = "lblHide"
        Me.HiddenLabel.Size = New System.Drawing.Size(43, 13)
        Me.HiddenLabel.TabIndex = 9
        Me.HiddenLabel.Text = "lblHide"
        Me.HiddenLabel.Visible = False
        '
        'frmExport
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(430, 180)
        Me.Controls.Add(Me.HiddenLabel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.IconNumberCheck)
        Me.Controls.Add(Me.RootCountLabel)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.OutputPathLabel)
        Me.Controls.Add(Me.TextTypeLabel)
        Me.Controls.Add(Me.TextTypeCombo)
        Me.Controls.Add(Me.OutputCombo)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "選択フォルダをエクスポートする"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RootCountLabel As System.Windows.Forms.Label
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents OutputPathLabel As System.Windows.Forms.Label
    Friend WithEvents TextTypeLabel As System.Windows.Forms.Label
    Friend WithEvents TextTypeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents OutputCombo As System.Windows.Forms.ComboBox
    Friend WithEvents IconNumberCheck As System.Windows.Forms.CheckBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents HiddenLabel As System.Windows.Forms.Label
End Class
