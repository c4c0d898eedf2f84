<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageTitleForm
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
        Me.CancelTitleButton = New System.Windows.Forms.Button()
        Me.ConfirmTitleButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TitleTextBox
        '
        Me.TitleTextBox.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TitleTextBox.Location = New System.Drawing.Point(11, 7)
        Me.TitleTextBox.Name = "tbTitle"
        Me.TitleTextBox.Size = New System.Drawing.Size(308, 22)
        Me.TitleTextBox.TabIndex = 3
        '
        'CancelTitleButton
        '
        Me.CancelTitleButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelTitleButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelTitleButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelTitleButton.Location = New System.Drawing.Point(167, 35)
        Me.CancelTitleButton.Name = "btnCancel"
        Me.CancelTitleButton.Size = New System.Drawing.Size(112, 24)
        Me.CancelTitleButton.TabIndex = 5
        Me.CancelTitleButton.Text = "キャンセル"
        Me.CancelTitleButton.UseVisualStyleBackColor = False
        '
        'ConfirmTitleButton
        '
        Me.ConfirmTitleButton.BackColor = System.Drawing.Color.Teal
        Me.ConfirmTitleButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ConfirmTitleButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ConfirmTitleButton.ForeColor = System.Drawing.Color.White
        Me.ConfirmTitleButton.Location = New System.Drawing.Point(55, 35)
        Me.ConfirmTitleButton.Name = "btnOK"
        Me.ConfirmTitleButton.Size = New System.Drawing.Size(112, 24)
        Me.ConfirmTitleButton.TabIndex = 4
        Me.ConfirmTitleButton.Text = "OK"
        Me.ConfirmTitleButton.UseVisualStyleBackColor = False
        '
        'PageTitleForm
        '
        Me.AcceptButton = Me.ConfirmTitleButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.CancelTitleButton
        Me.ClientSize = New System.Drawing.Size(330, 66)
        Me.Controls.Add(Me.TitleTextBox)
        Me.Controls.Add(Me.CancelTitleButton)
        Me.Controls.Add(Me.ConfirmTitleButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPgTitle"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ページのタイトル変更"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CancelTitleButton As System.Windows.Forms.Button
    Friend WithEvents ConfirmTitleButton As System.Windows.Forms.Button

End Class
