<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ResetOptionsForm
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
        Me.ScopeGroup = New System.Windows.Forms.GroupBox
        Me.ResetBothRadio = New System.Windows.Forms.RadioButton
        Me.ResetBackRadio = New System.Windows.Forms.RadioButton
        Me.ResetFontRadio = New System.Windows.Forms.RadioButton
        Me.CurrentPageButton = New System.Windows.Forms.Button
        Me.AllPagesButton = New System.Windows.Forms.Button
        Me.AllTextPagesButton = New System.Windows.Forms.Button
        Me.NonTextPagesButton = New System.Windows.Forms.Button
        Me.AbortButton = New System.Windows.Forms.Button
        Me.HintLabel = New System.Windows.Forms.Label
        Me.ScopeGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDo
        '
        Me.ScopeGroup.Controls.Add(Me.ResetBothRadio)
        Me.ScopeGroup.Controls.Add(Me.ResetBackRadio)
        Me.ScopeGroup.Controls.Add(Me.ResetFontRadio)
        Me.ScopeGroup.Location = New System.Drawing.Point(14, 6)
        Me.ScopeGroup.Name = "grpDo"
        Me.ScopeGroup.Size = New System.Drawing.Size(302, 92)
        Me.ScopeGroup.TabIndex = 0
        Me.ScopeGroup.TabStop = False
        Me.ScopeGroup.Text = "処理の内容(&R)"
        '
        'rdb3
        '
        Me.ResetBothRadio.AutoSize = True
        Me.ResetBothRadio.Location = New System.Drawing.Point(16, 66)
        Me.ResetBothRadio.Name = "rdb3"
        Me.ResetBothRadio.Size = New System.Drawing.Size(156, 16)
        Me.ResetBothRadio.TabIndex = 2
        Me.ResetBothRadio.TabStop = True
        Me.ResetBothRadio.Text = "フォントと背景色のリセット(&3)"
        Me.ResetBothRadio.UseVisualStyleBackColor = True
        '
        'rdb2
        '
        Me.ResetBackRadio.AutoSize = True
        Me.ResetBackRadio.Location = New System.Drawing.Point(16, 45)
        Me.ResetBackRadio.Name = "rdb2"
        Me.ResetBackRadio.Size = New System.Drawing.Size(115, 16)
        Me.ResetBackRadio.TabIndex = 1
        Me.ResetBackRadio.TabStop = True
        Me.ResetBackRadio.Text = "背景色のリセット(&2)"
        Me.ResetBackRadio.UseVisualStyleBackColor = True
        '
        'rdb1
        '
        Me.ResetFontRadio.AutoSize = True
        Me.ResetFontRadio.Location = New System.Drawing.Point(16, 24)
        Me.ResetFontRadio.Name = "rdb1"
        Me.ResetFontRadio.Size = New System.Drawing.Size(267, 16)
        Me.ResetFontRadio.TabIndex = 0
        Me.ResetFontRadio.TabStop = True
        Me.ResetFontRadio.Text = "フォントのリセット(タブコントロールのフォントを適用)(&1)"
        Me.ResetFontRadio.UseVisualStyleBackColor = True
        '
        'btn1
        '
        Me.CurrentPageButton.Location = New System.Drawing.Point(36, 108)
        Me.CurrentPageButton.Name = "btn1"
        Me.CurrentPageButton.Size = New System.Drawing.Size(258, 26)
        Me.CurrentPageButton.TabIndex = 2
        Me.CurrentPageButton.Tag = ""
        Me.CurrentPageButton.Text = "現在のページ"
        Me.CurrentPageButton.UseVisualStyleBackColor = False
        '
        'btn2
        '
        Me.AllPagesButton.Location = New System.Drawing.Point(36, 134)
        Me.AllPagesButton.Name = "btn2"
        Me.AllPagesButton.Size = New System.Drawing.Size(258, 26)
        Me.AllPagesButton.TabIndex = 3
        Me.AllPagesButton.Tag = "2"
        Me.AllPagesButton.Text = "すべてのページ"
        Me.AllPagesButton.UseVisualStyleBackColor = False
        '
        'btn3
        '
        Me.AllTextPagesButton.Location = New System.Drawing.Point(36, 160)
        Me.AllTextPagesButton.Name = "btn3"
        Me.AllTextPagesButton.Size = New System.Drawing.Size(258, 26)
        Me.AllTextPagesButton.TabIndex = 4
        Me.AllTextPagesButton.Tag = "3"
        Me.AllTextPagesButton.Text = "すべてのテキストページ"
        Me.AllTextPagesButton.UseVisualStyleBackColor = False
        '
        'btn4
        '
        Me.NonTextPagesButton.Location = New System.Drawing.Point(36, 186)
        Me.NonTextPagesButton.Name = "btn4"
        Me.NonTextPagesButton.Size = New System.Drawing.Size(258, 26)
        Me.NonTextPagesButton.TabIndex = 5
        Me.NonTextPagesButton.Tag = "4"
        Me.NonTextPagesButton.Text = "テキストページ以外のページ"
        Me.NonTextPagesButton.UseVisualStyleBackColor = False
        '
        'btn5
        '
        Me.AbortButton.Location = New System.Drawing.Point(36, 212)
        Me.AbortButton.Name = "btn5"
        Me.AbortButton.Size = New System.Drawing.Size(258, 26)
        Me.AbortButton.TabIndex = 6
        Me.AbortButton.Tag = "5"
        Me.AbortButton.Text = "キャンセル"
        Me.AbortButton.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(10, 114)
        Me.HintLabel.Name = "Label1"
        Me.HintLabel.Size = New System.Drawing.Size(19, 12)
        Me.HintLabel.TabIndex = 1
        Me.HintLabel.Text = "(&4)"
        '
        'frmRsB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.AbortButton
        Me.ClientSize = New System.Drawing.Size(331, 251)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.AbortButton)
        Me.Controls.Add(Me.NonTextPagesButton)
        Me.Controls.Add(Me.AllTextPagesButton)
        Me.Controls.Add(Me.AllPagesButton)
        Me.Controls.Add(Me.CurrentPageButton)
        Me.Controls.Add(Me.ScopeGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRsB"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "フォントと背景色のリセット"
        Me.ScopeGroup.ResumeLayout(False)
        Me.ScopeGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ScopeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ResetBothRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ResetBackRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ResetFontRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CurrentPageButton As System.Windows.Forms.Button
    Friend WithEvents AllPagesButton As System.Windows.Forms.Button
    Friend WithEvents AllTextPagesButton As System.Windows.Forms.Button
    Friend WithEvents NonTextPagesButton As System.Windows.Forms.Button
    Friend WithEvents AbortButton As System.Windows.Forms.Button
    Friend WithEvents HintLabel As System.Windows.Forms.Label
End Class
