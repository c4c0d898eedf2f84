<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SeparatorDialog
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
        Me.ResetButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.HeaderBar = New System.Windows.Forms.Label
        Me.SubstituteLabel2 = New System.Windows.Forms.Label
        Me.SubstituteLabel1 = New System.Windows.Forms.Label
        Me.SecondSeparatorLabel = New System.Windows.Forms.Label
        Me.FirstSeparatorLabel = New System.Windows.Forms.Label
        Me.SubstituteBox2 = New System.Windows.Forms.TextBox
        Me.SubstituteBox1 = New System.Windows.Forms.TextBox
        Me.SecondSeparatorBox = New System.Windows.Forms.ComboBox
        Me.FirstSeparatorBox = New System.Windows.Forms.ComboBox
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ResetButton
        '
        Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ResetButton.Location = New System.Drawing.Point(299, 83)
        Me.ResetButton.Name = "btnReset"
        Me.ResetButton.Size = New System.Drawing.Size(140, 24)
        Me.ResetButton.TabIndex = 25
        Me.ResetButton.Text = "リセット(&R)"
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelButton.Location = New System.Drawing.Point(175, 83)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(124, 24)
        Me.CancelButton.TabIndex = 24
        Me.CancelButton.Text = "キャンセル(&C)"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.Color.Teal
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OkButton.ForeColor = System.Drawing.Color.White
        Me.OkButton.Location = New System.Drawing.Point(43, 83)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(132, 24)
        Me.OkButton.TabIndex = 23
        Me.OkButton.Text = "変更を適用する(&A)"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'HeaderBar
        '
        Me.HeaderBar.BackColor = System.Drawing.Color.Lime
        Me.HeaderBar.Location = New System.Drawing.Point(37, 35)
        Me.HeaderBar.Name = "Label6"
        Me.HeaderBar.Size = New System.Drawing.Size(404, 4)
        Me.HeaderBar.TabIndex = 22
        '
        'SubstituteLabel2
        '
        Me.SubstituteLabel2.Location = New System.Drawing.Point(263, 47)
        Me.SubstituteLabel2.Name = "Label5"
        Me.SubstituteLabel2.Size = New System.Drawing.Size(72, 12)
        Me.SubstituteLabel2.TabIndex = 19
        Me.SubstituteLabel2.Text = "代替文字(&4)"
        '
        'SubstituteLabel1
        '
        Me.SubstituteLabel1.Location = New System.Drawing.Point(263, 15)
        Me.SubstituteLabel1.Name = "Label4"
        Me.SubstituteLabel1.Size = New System.Drawing.Size(72, 12)
        Me.SubstituteLabel1.TabIndex = 15
        Me.SubstituteLabel1.Text = "代替文字(&2)"
        '
        'SecondSeparatorLabel
        '
        Me.SecondSeparatorLabel.Location = New System.Drawing.Point(79, 47)
        Me.SecondSeparatorLabel.Name = "Label3"
        Me.SecondSeparatorLabel.Size = New System.Drawing.Size(100, 12)
        Me.SecondSeparatorLabel.TabIndex = 17
        Me.SecondSeparatorLabel.Text = "第2区切りコード(&3)"
        '
        'FirstSeparatorLabel
        '
        Me.FirstSeparatorLabel.Location = New System.Drawing.Point(79, 15)
        Me.FirstSeparatorLabel.Name = "Label2"
        Me.FirstSeparatorLabel.Size = New System.Drawing.Size(100, 12)
        Me.FirstSeparatorLabel.TabIndex = 13
        Me.FirstSeparatorLabel.Text = "第1区切りコード(&1)"
        '
        'SubstituteBox2
        '
        Me.SubstituteBox2.Location = New System.Drawing.Point(335, 43)
        Me.SubstituteBox2.Name = "tb2"
        Me.SubstituteBox2.Size = New System.Drawing.Size(60, 19)
        Me.SubstituteBox2.TabIndex = 20
        '
        'SubstituteBox1
        '
        Me.SubstituteBox1.Location = New System.Drawing.Point(335, 11)
        Me.SubstituteBox1.Name = "tb1"
        Me.SubstituteBox1.Size = New System.Drawing.Size(60, 19)
        Me.SubstituteBox1.TabIndex = 16
        '
        'SecondSeparatorBox
        '
        Me.SecondSeparatorBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SecondSeparatorBox.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SecondSeparatorBox.Location = New System.Drawing.Point(179, 43)
        Me.SecondSeparatorBox.MaxDropDownItems = 32
        Me.SecondSeparatorBox.Name = "cb2"
        Me.SecondSeparatorBox.Size = New System.Drawing.Size(72, 20)
        Me.SecondSeparatorBox.TabIndex = 18
        '
        'FirstSeparatorBox
        '
        Me.FirstSeparatorBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FirstSeparatorBox.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FirstSeparatorBox.Location = New System.Drawing.Point(179, 11)
        Me.FirstSeparatorBox.MaxDropDownItems = 32
        Me.FirstSeparatorBox.Name = "cb1"
        Me.FirstSeparatorBox.Size = New System.Drawing.Size(72, 20)
        Me.FirstSeparatorBox.TabIndex = 14
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.ForeColor = System.Drawing.Color.Green
        Me.DescriptionLabel.Location = New System.Drawing.Point(7, 119)
        Me.DescriptionLabel.Name = "Label1"
        Me.DescriptionLabel.Size = New System.Drawing.Size(464, 136)
        Me.DescriptionLabel.TabIndex = 21
        Me.DescriptionLabel.Text = "Label1"
        '
        'frmCode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.ClientSize = New System.Drawing.Size(478, 266)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.HeaderBar)
        Me.Controls.Add(Me.SubstituteLabel2)
        Me.Controls.Add(Me.SubstituteLabel1)
        Me.Controls.Add(Me.SecondSeparatorLabel)
        Me.Controls.Add(Me.FirstSeparatorLabel)
        Me.Controls.Add(Me.SubstituteBox2)
        Me.Controls.Add(Me.SubstituteBox1)
        Me.Controls.Add(Me.SecondSeparatorBox)
        Me.Controls.Add(Me.FirstSeparatorBox)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCode"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "区切りコードの変更"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents HeaderBar As System.Windows.Forms.Label
    Friend WithEvents SubstituteLabel2 As System.Windows.Forms.Label
    Friend WithEvents SubstituteLabel1 As System.Windows.Forms.Label
    Friend WithEvents SecondSeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents FirstSeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents SubstituteBox2 As System.Windows.Forms.TextBox
    Friend WithEvents SubstituteBox1 As System.Windows.Forms.TextBox
    Friend WithEvents SecondSeparatorBox As System.Windows.Forms.ComboBox
    Friend WithEvents FirstSeparatorBox As System.Windows.Forms.ComboBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
End Class
