<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddItemForm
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
        Me.TitleTextBox = New System.Windows.Forms.TextBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.FileButton = New System.Windows.Forms.Button()
        Me.DirButton = New System.Windows.Forms.Button()
        Me.ItemHeadingLabel = New System.Windows.Forms.Label()
        Me.RejectedTextBox = New System.Windows.Forms.TextBox()
        Me.RejectedLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.ReenterButton = New System.Windows.Forms.Button()
        Me.ReenterHintLabel = New System.Windows.Forms.Label()
        Me.ExistsLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TitleTextBox
        '
        Me.TitleTextBox.AcceptsReturn = True
        Me.TitleTextBox.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TitleTextBox.Location = New System.Drawing.Point(11, 45)
        Me.TitleTextBox.Multiline = True
        Me.TitleTextBox.Name = "tbTitle"
        Me.TitleTextBox.ScrollBars = System.Windows.Forms.ScrollBars.[Both]
        Me.TitleTextBox.Size = New System.Drawing.Size(270, 200)
        Me.TitleTextBox.TabIndex = 3
        Me.TitleTextBox.WordWrap = False
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelButton.Location = New System.Drawing.Point(192, 406)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(91, 24)
        Me.CancelButton.TabIndex = 8
        Me.CancelButton.Text = "キャンセル"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'FileButton
        '
        Me.FileButton.BackColor = System.Drawing.Color.Teal
        Me.FileButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.FileButton.ForeColor = System.Drawing.Color.White
        Me.FileButton.Location = New System.Drawing.Point(101, 406)
        Me.FileButton.Name = "btnFile"
        Me.FileButton.Size = New System.Drawing.Size(91, 24)
        Me.FileButton.TabIndex = 7
        Me.FileButton.Text = "ファイル追加(&F)"
        Me.FileButton.UseVisualStyleBackColor = False
        '
        'DirButton
        '
        Me.DirButton.BackColor = System.Drawing.Color.Teal
        Me.DirButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DirButton.ForeColor = System.Drawing.Color.White
        Me.DirButton.Location = New System.Drawing.Point(10, 406)
        Me.DirButton.Name = "btnDir"
        Me.DirButton.Size = New System.Drawing.Size(91, 24)
        Me.DirButton.TabIndex = 6
        Me.DirButton.Text = "フォルダ追加(&D)"
        Me.DirButton.UseVisualStyleBackColor = False
        '
        'ItemHeadingLabel
        '
        Me.ItemHeadingLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ItemHeadingLabel.ForeColor = System.Drawing.Color.Blue
        Me.ItemHeadingLabel.Location = New System.Drawing.Point(34, 25)
        Me.ItemHeadingLabel.Name = "Label1"
        Me.ItemHeadingLabel.Size = New System.Drawing.Size(240, 14)
        Me.ItemHeadingLabel.TabIndex = 2
        Me.ItemHeadingLabel.Text = "abc"
        '
        'RejectedTextBox
        '
        Me.RejectedTextBox.AcceptsReturn = True
        Me.RejectedTextBox.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RejectedTextBox.Location = New System.Drawing.Point(11, 280)
        Me.RejectedTextBox.Multiline = True
        Me.RejectedTextBox.Name = "tbNon"
        Me.RejectedTextBox.ReadOnly = True
        Me.RejectedTextBox.ScrollBars = System.Windows.Forms.ScrollBars.[Both]
        Me.RejectedTextBox.Size = New System.Drawing.Size(270, 118)
        Me.RejectedTextBox.TabIndex = 5
        Me.RejectedTextBox.WordWrap = False
        '
        'RejectedLabel
        '
        Me.RejectedLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RejectedLabel.ForeColor = System.Drawing.Color.Blue
        Me.RejectedLabel.Location = New System.Drawing.Point(4, 260)
        Me.RejectedLabel.Name = "Label2"
        Me.RejectedLabel.Size = New System.Drawing.Size(206, 14)
        Me.RejectedLabel.TabIndex = 4
        Me.RejectedLabel.Text = "(&2)  除外された不正な項目名"
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.Color.Teal
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OkButton.ForeColor = System.Drawing.Color.White
        Me.OkButton.Location = New System.Drawing.Point(10, 430)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(137, 24)
        Me.OkButton.TabIndex = 9
        Me.OkButton.Text = "入力確定(&A)"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'ReenterButton
        '
        Me.ReenterButton.BackColor = System.Drawing.Color.Teal
        Me.ReenterButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ReenterButton.ForeColor = System.Drawing.Color.White
        Me.ReenterButton.Location = New System.Drawing.Point(147, 430)
        Me.ReenterButton.Name = "btnReIn"
        Me.ReenterButton.Size = New System.Drawing.Size(136, 24)
        Me.ReenterButton.TabIndex = 10
        Me.ReenterButton.Text = "再入力(&R)"
        Me.ReenterButton.UseVisualStyleBackColor = False
        '
        'ReenterHintLabel
        '
        Me.ReenterHintLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ReenterHintLabel.ForeColor = System.Drawing.Color.Blue
        Me.ReenterHintLabel.Location = New System.Drawing.Point(5, 25)
        Me.ReenterHintLabel.Name = "Label3"
        Me.ReenterHintLabel.Size = New System.Drawing.Size(28, 14)
        Me.ReenterHintLabel.TabIndex = 1
        Me.ReenterHintLabel.Text = "(&1)"
        '
        'ExistsLabel
        '
        Me.ExistsLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ExistsLabel.ForeColor = System.Drawing.Color.Blue
        Me.ExistsLabel.Location = New System.Drawing.Point(30, 5)
        Me.ExistsLabel.Name = "Label4"
        Me.ExistsLabel.Size = New System.Drawing.Size(214, 14)
        Me.ExistsLabel.TabIndex = 0
        Me.ExistsLabel.Text = "このフォルダは実在しています"
        Me.ExistsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AddItemForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(292, 440)
        Me.Controls.Add(Me.ExistsLabel)
        Me.Controls.Add(Me.ReenterHintLabel)
        Me.Controls.Add(Me.ReenterButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.RejectedLabel)
        Me.Controls.Add(Me.RejectedTextBox)
        Me.Controls.Add(Me.ItemHeadingLabel)
        Me.Controls.Add(Me.DirButton)
        Me.Controls.Add(Me.TitleTextBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.FileButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMkItem"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "追加する項目のタイトルを入力"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TitleTextBox As System.Windows.Forms.TextBox
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents FileButton As System.Windows.Forms.Button
    Friend WithEvents DirButton As System.Windows.Forms.Button
    Friend WithEvents ItemHeadingLabel As System.Windows.Forms.Label
    Friend WithEvents RejectedTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RejectedLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents ReenterButton As System.Windows.Forms.Button
    Friend WithEvents ReenterHintLabel As System.Windows.Forms.Label
    Friend WithEvents ExistsLabel As System.Windows.Forms.Label
End Class
