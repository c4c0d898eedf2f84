<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RootOpenForm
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
        Me.OpenAsNewButton = New System.Windows.Forms.Button()
        Me.ChangeDriveButton = New System.Windows.Forms.Button()
        Me.FixedPathButton = New System.Windows.Forms.Button()
        Me.KeepRootButton = New System.Windows.Forms.Button()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'OpenAsNewButton
        '
        Me.OpenAsNewButton.Location = New System.Drawing.Point(17, 59)
        Me.OpenAsNewButton.Name = "Button1"
        Me.OpenAsNewButton.Size = New System.Drawing.Size(404, 28)
        Me.OpenAsNewButton.TabIndex = 6
        Me.OpenAsNewButton.Tag = "1"
        Me.OpenAsNewButton.Text = "現在のドキュメントを新規ファイルのデータとして扱う"
        '
        'ChangeDriveButton
        '
        Me.ChangeDriveButton.Location = New System.Drawing.Point(17, 87)
        Me.ChangeDriveButton.Name = "Button2"
        Me.ChangeDriveButton.Size = New System.Drawing.Size(404, 28)
        Me.ChangeDriveButton.TabIndex = 7
        Me.ChangeDriveButton.Tag = "2"
        Me.ChangeDriveButton.Text = "オープン時のルートパスをドライブ以外固定パスに変更する"
        '
        'FixedPathButton
        '
        Me.FixedPathButton.Location = New System.Drawing.Point(17, 115)
        Me.FixedPathButton.Name = "Button3"
        Me.FixedPathButton.Size = New System.Drawing.Size(404, 28)
        Me.FixedPathButton.TabIndex = 8
        Me.FixedPathButton.Tag = "3"
        Me.FixedPathButton.Text = "オープン時のルートパスを固定パスに変更する"
        '
        'KeepRootButton
        '
        Me.KeepRootButton.Location = New System.Drawing.Point(17, 143)
        Me.KeepRootButton.Name = "Button4"
        Me.KeepRootButton.Size = New System.Drawing.Size(404, 28)
        Me.KeepRootButton.TabIndex = 9
        Me.KeepRootButton.Tag = "4"
        Me.KeepRootButton.Text = "ルートノードのパスを変更しない(キャンセル)"
        '
        'StatusLabel
        '
        Me.StatusLabel.ForeColor = System.Drawing.Color.Green
        Me.StatusLabel.Location = New System.Drawing.Point(19, 11)
        Me.StatusLabel.Name = "Label1"
        Me.StatusLabel.Size = New System.Drawing.Size(402, 44)
        Me.StatusLabel.TabIndex = 5
        Me.StatusLabel.Tag = "-1"
        Me.StatusLabel.Text = "Label1"
        '
        'frmRootOpen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.ClientSize = New System.Drawing.Size(438, 182)
        Me.Controls.Add(Me.OpenAsNewButton)
        Me.Controls.Add(Me.ChangeDriveButton)
        Me.Controls.Add(Me.FixedPathButton)
        Me.Controls.Add(Me.KeepRootButton)
        Me.Controls.Add(Me.StatusLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRootOpen"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmRootOpen"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpenAsNewButton As System.Windows.Forms.Button
    Friend WithEvents ChangeDriveButton As System.Windows.Forms.Button
    Friend WithEvents FixedPathButton As System.Windows.Forms.Button
    Friend WithEvents KeepRootButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel As System.Windows.Forms.Label

End Class
