<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MergeDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SwapAndAddCheck = New System.Windows.Forms.CheckBox
        Me.MergeMethodLabel = New System.Windows.Forms.Label
        Me.DescriptionMergeCombo = New System.Windows.Forms.ComboBox
        Me.LimitToFolderCheck = New System.Windows.Forms.CheckBox
        Me.OverwriteButton = New System.Windows.Forms.Button
        Me.ExtractCommonButton = New System.Windows.Forms.Button
        Me.DeleteCommonButton = New System.Windows.Forms.Button
        Me.ExtractBothButton = New System.Windows.Forms.Button
        Me.WarningLabel = New System.Windows.Forms.Label
        Me.SeparatorTextBox = New System.Windows.Forms.TextBox
        Me.AddedPrefixTextBox = New System.Windows.Forms.TextBox
        Me.NewPrefixTextBox = New System.Windows.Forms.TextBox
        Me.SeparatorLabel = New System.Windows.Forms.Label
        Me.AddedPrefixLabel = New System.Windows.Forms.Label
        Me.NewPrefixLabel = New System.Windows.Forms.Label
        Me.SecondDataTextBox = New System.Windows.Forms.TextBox
        Me.FirstDataTextBox = New System.Windows.Forms.TextBox
        Me.DescriptionInfoLabel = New System.Windows.Forms.Label
        Me.SecondInfoLabel = New System.Windows.Forms.Label
        Me.AbortButton = New System.Windows.Forms.Button
        Me.CombineCurrentDescButton = New System.Windows.Forms.Button
        Me.AddToFolderButton = New System.Windows.Forms.Button
        Me.AddAllButton = New System.Windows.Forms.Button
        Me.AddKeepStructureButton = New System.Windows.Forms.Button
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'SwapAndAddCheck
        '
        Me.SwapAndAddCheck.ForeColor = System.Drawing.Color.Red
        Me.SwapAndAddCheck.Location = New System.Drawing.Point(9, 145)
        Me.SwapAndAddCheck.Name = "Chk2"
        Me.SwapAndAddCheck.Size = New System.Drawing.Size(473, 20)
        Me.SwapAndAddCheck.TabIndex = 35
        Me.SwapAndAddCheck.Text = "現在のデータと追加データを入れ替えて追加する。 (ただし、上書きには適用しない)"
        '
        'MergeMethodLabel
        '
        Me.MergeMethodLabel.ForeColor = System.Drawing.Color.Green
        Me.MergeMethodLabel.Location = New System.Drawing.Point(6, 177)
        Me.MergeMethodLabel.Name = "Lbl4"
        Me.MergeMethodLabel.Size = New System.Drawing.Size(132, 16)
        Me.MergeMethodLabel.TabIndex = 36
        Me.MergeMethodLabel.Text = "説明の追加結合の方法"
        Me.MergeMethodLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DescriptionMergeCombo
        '
        Me.DescriptionMergeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DescriptionMergeCombo.Items.AddRange(New Object() {"両データの説明を結合する", "追加データの説明を優先する", "現在のデータの説明を優先する", "追加データの説明を無視する"})
        Me.DescriptionMergeCombo.Location = New System.Drawing.Point(6, 193)
        Me.DescriptionMergeCombo.Name = "Cmb1"
        Me.DescriptionMergeCombo.Size = New System.Drawing.Size(200, 20)
        Me.DescriptionMergeCombo.TabIndex = 37
        '
        'LimitToFolderCheck
        '
        Me.LimitToFolderCheck.ForeColor = System.Drawing.Color.Red
        Me.LimitToFolderCheck.Location = New System.Drawing.Point(9, 125)
        Me.LimitToFolderCheck.Name = "Chk1"
        Me.LimitToFolderCheck.Size = New System.Drawing.Size(473, 20)
        Me.LimitToFolderCheck.TabIndex = 34
        Me.LimitToFolderCheck.Text = "ツリー内選択フォルダ 'C:\' の内部に処理を限定する"
        '
        'OverwriteButton
        '
        Me.OverwriteButton.Location = New System.Drawing.Point(218, 169)
        Me.OverwriteButton.Name = "Btn1"
        Me.OverwriteButton.Size = New System.Drawing.Size(260, 22)
        Me.OverwriteButton.TabIndex = 25
        Me.OverwriteButton.Text = "現在のデータを追加ファイルで上書きする"
        Me.OverwriteButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ExtractCommonButton
        '
        Me.ExtractCommonButton.Location = New System.Drawing.Point(218, 301)
        Me.ExtractCommonButton.Name = "Btn7"
        Me.ExtractCommonButton.Size = New System.Drawing.Size(260, 22)
        Me.ExtractCommonButton.TabIndex = 31
        Me.ExtractCommonButton.Text = "現在のデータから共通のファイルを抽出する"
        Me.ExtractCommonButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DeleteCommonButton
        '
        Me.DeleteCommonButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DeleteCommonButton.Location = New System.Drawing.Point(218, 323)
        Me.DeleteCommonButton.Name = "Btn8"
        Me.DeleteCommonButton.Size = New System.Drawing.Size(260, 22)
        Me.DeleteCommonButton.TabIndex = 32
        Me.DeleteCommonButton.Text = "現在のデータから共通のファイルを削除する"
        Me.DeleteCommonButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ExtractBothButton
        '
        Me.ExtractBothButton.Location = New System.Drawing.Point(218, 279)
        Me.ExtractBothButton.Name = "Btn6"
        Me.ExtractBothButton.Size = New System.Drawing.Size(260, 22)
        Me.ExtractBothButton.TabIndex = 30
        Me.ExtractBothButton.Text = "両データに共通のフォルダとファイルを抽出する"
        Me.ExtractBothButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'WarningLabel
        '
        Me.WarningLabel.BackColor = System.Drawing.Color.Red
        Me.WarningLabel.Location = New System.Drawing.Point(-2, 117)
        Me.WarningLabel.Name = "LblX"
        Me.WarningLabel.Size = New System.Drawing.Size(492, 4)
        Me.WarningLabel.TabIndex = 49
        '
        'SeparatorTextBox
        '
        Me.SeparatorTextBox.Location = New System.Drawing.Point(6, 345)
        Me.SeparatorTextBox.Name = "TxtSep"
        Me.SeparatorTextBox.Size = New System.Drawing.Size(200, 19)
        Me.SeparatorTextBox.TabIndex = 43
        '
        'AddedPrefixTextBox
        '
        Me.AddedPrefixTextBox.Location = New System.Drawing.Point(6, 297)
        Me.AddedPrefixTextBox.Name = "TxtAdd"
        Me.AddedPrefixTextBox.Size = New System.Drawing.Size(200, 19)
        Me.AddedPrefixTextBox.TabIndex = 41
        '
        'NewPrefixTextBox
        '
        Me.NewPrefixTextBox.Location = New System.Drawing.Point(6, 249)
        Me.NewPrefixTextBox.Name = "TxtNew"
        Me.NewPrefixTextBox.Size = New System.Drawing.Size(200, 19)
        Me.NewPrefixTextBox.TabIndex = 39
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.ForeColor = System.Drawing.Color.Green
        Me.SeparatorLabel.Location = New System.Drawing.Point(6, 321)
        Me.SeparatorLabel.Name = "LblSep"
        Me.SeparatorLabel.Size = New System.Drawing.Size(160, 24)
        Me.SeparatorLabel.TabIndex = 42
        Me.SeparatorLabel.Text = "両データの説明の間に挿入する区切り文字列"
        '
        'AddedPrefixLabel
        '
        Me.AddedPrefixLabel.ForeColor = System.Drawing.Color.Green
        Me.AddedPrefixLabel.Location = New System.Drawing.Point(6, 273)
        Me.AddedPrefixLabel.Name = "LblAdd"
        Me.AddedPrefixLabel.Size = New System.Drawing.Size(176, 24)
        Me.AddedPrefixLabel.TabIndex = 40
        Me.AddedPrefixLabel.Text = "両データの説明が結合されるとき、説明の先頭に挿入する文字列"
        '
        'NewPrefixLabel
        '
        Me.NewPrefixLabel.ForeColor = System.Drawing.Color.Green
        Me.NewPrefixLabel.Location = New System.Drawing.Point(6, 225)
        Me.NewPrefixLabel.Name = "LblNew"
        Me.NewPrefixLabel.Size = New System.Drawing.Size(192, 28)
        Me.NewPrefixLabel.TabIndex = 38
        Me.NewPrefixLabel.Text = "追加側のデータだけに説明があるとき、説明の先頭に挿入する文字列"
        '
        'SecondDataTextBox
        '
        Me.SecondDataTextBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.SecondDataTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SecondDataTextBox.Location = New System.Drawing.Point(9, 62)
        Me.SecondDataTextBox.Name = "Txt2"
        Me.SecondDataTextBox.ReadOnly = True
        Me.SecondDataTextBox.Size = New System.Drawing.Size(473, 12)
        Me.SecondDataTextBox.TabIndex = 47
        Me.SecondDataTextBox.TabStop = False
        Me.SecondDataTextBox.Text = "abc"
        '
        'FirstDataTextBox
        '
        Me.FirstDataTextBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.FirstDataTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FirstDataTextBox.Location = New System.Drawing.Point(9, 25)
        Me.FirstDataTextBox.Name = "Txt1"
        Me.FirstDataTextBox.ReadOnly = True
        Me.FirstDataTextBox.Size = New System.Drawing.Size(473, 12)
        Me.FirstDataTextBox.TabIndex = 45
        Me.FirstDataTextBox.TabStop = False
        Me.FirstDataTextBox.Text = "abc"
        '
        'DescriptionInfoLabel
        '
        Me.DescriptionInfoLabel.ForeColor = System.Drawing.Color.Green
        Me.DescriptionInfoLabel.Location = New System.Drawing.Point(9, 81)
        Me.DescriptionInfoLabel.Name = "Lbl3"
        Me.DescriptionInfoLabel.Size = New System.Drawing.Size(473, 36)
        Me.DescriptionInfoLabel.TabIndex = 48
        '
        'SecondInfoLabel
        '
        Me.SecondInfoLabel.ForeColor = System.Drawing.Color.Green
        Me.SecondInfoLabel.Location = New System.Drawing.Point(9, 44)
        Me.SecondInfoLabel.Name = "Lbl2"
        Me.SecondInfoLabel.Size = New System.Drawing.Size(473, 18)
        Me.SecondInfoLabel.TabIndex = 46
        '
        'AbortButton
        '
        Me.AbortButton.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.AbortButton.Location = New System.Drawing.Point(218, 345)
        Me.AbortButton.Name = "Btn0"
        Me.AbortButton.Size = New System.Drawing.Size(260, 22)
        Me.AbortButton.TabIndex = 33
        Me.AbortButton.Text = "キャンセル"
        Me.AbortButton.UseVisualStyleBackColor = False
        '
        'CombineCurrentDescButton
        '
        Me.CombineCurrentDescButton.Location = New System.Drawing.Point(218, 257)
        Me.CombineCurrentDescButton.Name = "Btn5"
        Me.CombineCurrentDescButton.Size = New System.Drawing.Size(260, 22)
        Me.CombineCurrentDescButton.TabIndex = 29
        Me.CombineCurrentDescButton.Text = "現在のデータの説明に限定して結合する"
        Me.CombineCurrentDescButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AddToFolderButton
        '
        Me.AddToFolderButton.Location = New System.Drawing.Point(218, 235)
        Me.AddToFolderButton.Name = "Btn4"
        Me.AddToFolderButton.Size = New System.Drawing.Size(260, 22)
        Me.AddToFolderButton.TabIndex = 28
        Me.AddToFolderButton.Text = "現在のデータのフォルダに限定して追加する"
        Me.AddToFolderButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AddAllButton
        '
        Me.AddAllButton.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.AddAllButton.Location = New System.Drawing.Point(218, 213)
        Me.AddAllButton.Name = "Btn3"
        Me.AddAllButton.Size = New System.Drawing.Size(260, 22)
        Me.AddAllButton.TabIndex = 27
        Me.AddAllButton.Text = "追加データのすべてを追加する"
        Me.AddAllButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AddKeepStructureButton
        '
        Me.AddKeepStructureButton.Location = New System.Drawing.Point(218, 191)
        Me.AddKeepStructureButton.Name = "Btn2"
        Me.AddKeepStructureButton.Size = New System.Drawing.Size(260, 22)
        Me.AddKeepStructureButton.TabIndex = 26
        Me.AddKeepStructureButton.Text = "現在のデータのファイルの構成を変えずに追加する"
        Me.AddKeepStructureButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HeaderLabel
        '
        Me.HeaderLabel.ForeColor = System.Drawing.Color.Green
        Me.HeaderLabel.Location = New System.Drawing.Point(9, 7)
        Me.HeaderLabel.Name = "Lbl1"
        Me.HeaderLabel.Size = New System.Drawing.Size(473, 18)
        Me.HeaderLabel.TabIndex = 44
        '
        'MergeDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.AbortButton
        Me.ClientSize = New System.Drawing.Size(488, 374)
        Me.Controls.Add(Me.SwapAndAddCheck)
        Me.Controls.Add(Me.MergeMethodLabel)
        Me.Controls.Add(Me.DescriptionMergeCombo)
        Me.Controls.Add(Me.LimitToFolderCheck)
        Me.Controls.Add(Me.OverwriteButton)
        Me.Controls.Add(Me.ExtractCommonButton)
        Me.Controls.Add(Me.DeleteCommonButton)
        Me.Controls.Add(Me.ExtractBothButton)
        Me.Controls.Add(Me.WarningLabel)
        Me.Controls.Add(Me.SeparatorTextBox)
        Me.Controls.Add(Me.AddedPrefixTextBox)
        Me.Controls.Add(Me.NewPrefixTextBox)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.AddedPrefixLabel)
        Me.Controls.Add(Me.NewPrefixLabel)
        Me.Controls.Add(Me.SecondDataTextBox)
        Me.Controls.Add(Me.FirstDataTextBox)
        Me.Controls.Add(Me.DescriptionInfoLabel)
        Me.Controls.Add(Me.SecondInfoLabel)
        Me.Controls.Add(Me.AbortButton)
        Me.Controls.Add(Me.CombineCurrentDescButton)
        Me.Controls.Add(Me.AddToFolderButton)
        Me.Controls.Add(Me.AddAllButton)
        Me.Controls.Add(Me.AddKeepStructureButton)
        Me.Controls.Add(Me.HeaderLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMerge"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "0"
        Me.Text = "現在のデータと追加データの結合"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SwapAndAddCheck As System.Windows.Forms.CheckBox
    Friend WithEvents MergeMethodLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionMergeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents LimitToFolderCheck As System.Windows.Forms.CheckBox
    Friend WithEvents OverwriteButton As System.Windows.Forms.Button
    Friend WithEvents ExtractCommonButton As System.Windows.Forms.Button
    Friend WithEvents DeleteCommonButton As System.Windows.Forms.Button
    Friend WithEvents ExtractBothButton As System.Windows.Forms.Button
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Friend WithEvents SeparatorTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AddedPrefixTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NewPrefixTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents AddedPrefixLabel As System.Windows.Forms.Label
    Friend WithEvents NewPrefixLabel As System.Windows.Forms.Label
    Friend WithEvents SecondDataTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstDataTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionInfoLabel As System.Windows.Forms.Label
    Friend WithEvents SecondInfoLabel As System.Windows.Forms.Label
    Friend WithEvents AbortButton As System.Windows.Forms.Button
    Friend WithEvents CombineCurrentDescButton As System.Windows.Forms.Button
    Friend WithEvents AddToFolderButton As System.Windows.Forms.Button
    Friend WithEvents AddAllButton As System.Windows.Forms.Button
    Friend WithEvents AddKeepStructureButton As System.Windows.Forms.Button
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
End Class
