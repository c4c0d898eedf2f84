<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchForm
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
        Me.WholeWordCheck = New System.Windows.Forms.CheckBox
        Me.SearchModeGroup = New System.Windows.Forms.GroupBox
        Me.LikeRadio = New System.Windows.Forms.RadioButton
        Me.MultiIconRadio = New System.Windows.Forms.RadioButton
        Me.PartialMatchRadio = New System.Windows.Forms.RadioButton
        Me.TargetComboBox = New System.Windows.Forms.ComboBox
        Me.TargetLabel = New System.Windows.Forms.Label
        Me.SearchTextBox = New System.Windows.Forms.TextBox
        Me.IncludeExtensionCheck = New System.Windows.Forms.CheckBox
        Me.ReorganizeNodesCheck = New System.Windows.Forms.CheckBox
        Me.SearchListButton = New System.Windows.Forms.Button
        Me.SearchTopButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.ExactMatchCheck = New System.Windows.Forms.CheckBox
        Me.DescriptionRadio = New System.Windows.Forms.RadioButton
        Me.FolderRadio = New System.Windows.Forms.RadioButton
        Me.SearchTargetGroup = New System.Windows.Forms.GroupBox
        Me.ExtensionRadio = New System.Windows.Forms.RadioButton
        Me.FolderAndFileRadio = New System.Windows.Forms.RadioButton
        Me.FileRadio = New System.Windows.Forms.RadioButton
        Me.TreeFolderRadio = New System.Windows.Forms.RadioButton
        Me.SearchStringLabel = New System.Windows.Forms.Label
        Me.PrevButton = New System.Windows.Forms.Button
        Me.CaseSensitiveCheck = New System.Windows.Forms.CheckBox
        Me.NextButton = New System.Windows.Forms.Button
        Me.GoToTreeDescCheck = New System.Windows.Forms.CheckBox
        Me.FileOrderCheck = New System.Windows.Forms.CheckBox
        Me.SearchModeGroup.SuspendLayout()
        Me.SearchTargetGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'WholeWordCheck
        '
        Me.WholeWordCheck.Location = New System.Drawing.Point(42, 186)
        Me.WholeWordCheck.Name = "CheckWord"
        Me.WholeWordCheck.Size = New System.Drawing.Size(160, 16)
        Me.WholeWordCheck.TabIndex = 5
        Me.WholeWordCheck.Text = "単語単位で説明を検索(&W)"
        '
        'SearchModeGroup
        '
        Me.SearchModeGroup.Controls.Add(Me.LikeRadio)
        Me.SearchModeGroup.Controls.Add(Me.MultiIconRadio)
        Me.SearchModeGroup.Controls.Add(Me.PartialMatchRadio)
        Me.SearchModeGroup.Location = New System.Drawing.Point(9, 234)
        Me.SearchModeGroup.Name = "GroupBox2"
        Me.SearchModeGroup.Size = New System.Drawing.Size(353, 49)
        Me.SearchModeGroup.TabIndex = 8
        Me.SearchModeGroup.TabStop = False
        Me.SearchModeGroup.Text = "検索の種類(&Z)"
        '
        'LikeRadio
        '
        Me.LikeRadio.Location = New System.Drawing.Point(243, 18)
        Me.LikeRadio.Name = "rdo2"
        Me.LikeRadio.Size = New System.Drawing.Size(96, 25)
        Me.LikeRadio.TabIndex = 2
        Me.LikeRadio.TabStop = True
        Me.LikeRadio.Tag = "0"
        Me.LikeRadio.Text = "Like演算子(&3)"
        '
        'MultiIconRadio
        '
        Me.MultiIconRadio.Location = New System.Drawing.Point(128, 18)
        Me.MultiIconRadio.Name = "rdo1"
        Me.MultiIconRadio.Size = New System.Drawing.Size(109, 25)
        Me.MultiIconRadio.TabIndex = 1
        Me.MultiIconRadio.TabStop = True
        Me.MultiIconRadio.Tag = "0"
        Me.MultiIconRadio.Text = "複数のアイコン(&2)"
        '
        'PartialMatchRadio
        '
        Me.PartialMatchRadio.Location = New System.Drawing.Point(13, 18)
        Me.PartialMatchRadio.Name = "rdo0"
        Me.PartialMatchRadio.Size = New System.Drawing.Size(109, 25)
        Me.PartialMatchRadio.TabIndex = 0
        Me.PartialMatchRadio.TabStop = True
        Me.PartialMatchRadio.Tag = "0"
        Me.PartialMatchRadio.Text = "全体の一部分(&1)"
        '
        'TargetComboBox
        '
        Me.TargetComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TargetComboBox.Items.AddRange(New Object() {"フォルダとファイル/テキストページ", "ファイル/テキストページ", "フォルダ/テキストページ", "選択されているテキストボックス"})
        Me.TargetComboBox.Location = New System.Drawing.Point(142, 158)
        Me.TargetComboBox.Name = "ComboBox1"
        Me.TargetComboBox.Size = New System.Drawing.Size(209, 20)
        Me.TargetComboBox.TabIndex = 4
        '
        'TargetLabel
        '
        Me.TargetLabel.Location = New System.Drawing.Point(27, 161)
        Me.TargetLabel.Name = "Label2"
        Me.TargetLabel.Size = New System.Drawing.Size(108, 16)
        Me.TargetLabel.TabIndex = 3
        Me.TargetLabel.Text = "説明の検索対象(&J):"
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(4, 29)
        Me.SearchTextBox.Name = "TB1"
        Me.SearchTextBox.Size = New System.Drawing.Size(368, 19)
        Me.SearchTextBox.TabIndex = 1
        '
        'IncludeExtensionCheck
        '
        Me.IncludeExtensionCheck.Location = New System.Drawing.Point(9, 315)
        Me.IncludeExtensionCheck.Name = "CheckExt"
        Me.IncludeExtensionCheck.Size = New System.Drawing.Size(195, 16)
        Me.IncludeExtensionCheck.TabIndex = 11
        Me.IncludeExtensionCheck.Text = "拡張子も含めたファイル名を検索(&K)"
        '
        'ReorganizeNodesCheck
        '
        Me.ReorganizeNodesCheck.Location = New System.Drawing.Point(211, 314)
        Me.ReorganizeNodesCheck.Name = "CheckAR"
        Me.ReorganizeNodesCheck.Size = New System.Drawing.Size(165, 16)
        Me.ReorganizeNodesCheck.TabIndex = 12
        Me.ReorganizeNodesCheck.Text = "検索後、ノードを整理する(&A)"
        '
        'SearchListButton
        '
        Me.SearchListButton.BackColor = System.Drawing.Color.Teal
        Me.SearchListButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.SearchListButton.ForeColor = System.Drawing.Color.White
        Me.SearchListButton.Location = New System.Drawing.Point(186, 366)
        Me.SearchListButton.Name = "btnList"
        Me.SearchListButton.Size = New System.Drawing.Size(131, 26)
        Me.SearchListButton.TabIndex = 16
        Me.SearchListButton.Text = "現在のリストを検索(&L)"
        Me.SearchListButton.UseVisualStyleBackColor = False
        '
        'SearchTopButton
        '
        Me.SearchTopButton.BackColor = System.Drawing.Color.Teal
        Me.SearchTopButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.SearchTopButton.ForeColor = System.Drawing.Color.White
        Me.SearchTopButton.Location = New System.Drawing.Point(56, 366)
        Me.SearchTopButton.Name = "btnTop"
        Me.SearchTopButton.Size = New System.Drawing.Size(130, 26)
        Me.SearchTopButton.TabIndex = 15
        Me.SearchTopButton.Text = "先頭から検索(&T)"
        Me.SearchTopButton.UseVisualStyleBackColor = False
        '
        'CloseButton
        '
        Me.CloseButton.BackColor = System.Drawing.Color.Yellow
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CloseButton.Location = New System.Drawing.Point(56, 392)
        Me.CloseButton.Name = "btnCancel"
        Me.CloseButton.Size = New System.Drawing.Size(261, 26)
        Me.CloseButton.TabIndex = 17
        Me.CloseButton.Text = "閉じる(&C)"
        Me.CloseButton.UseVisualStyleBackColor = False
        '
        'ExactMatchCheck
        '
        Me.ExactMatchCheck.Location = New System.Drawing.Point(211, 291)
        Me.ExactMatchCheck.Name = "CheckComp"
        Me.ExactMatchCheck.Size = New System.Drawing.Size(135, 16)
        Me.ExactMatchCheck.TabIndex = 10
        Me.ExactMatchCheck.Text = "文字列の完全一致(&H)"
        '
        'DescriptionRadio
        '
        Me.DescriptionRadio.Location = New System.Drawing.Point(178, 67)
        Me.DescriptionRadio.Name = "RadioExplain"
        Me.DescriptionRadio.Size = New System.Drawing.Size(145, 24)
        Me.DescriptionRadio.TabIndex = 5
        Me.DescriptionRadio.TabStop = True
        Me.DescriptionRadio.Tag = "5"
        Me.DescriptionRadio.Text = "説明/テキストページ(&X)"
        '
        'FolderRadio
        '
        Me.FolderRadio.Location = New System.Drawing.Point(178, 18)
        Me.FolderRadio.Name = "RadioFoldaL"
        Me.FolderRadio.Size = New System.Drawing.Size(120, 25)
        Me.FolderRadio.TabIndex = 1
        Me.FolderRadio.TabStop = True
        Me.FolderRadio.Tag = "0"
        Me.FolderRadio.Text = "フォルダ(&R)"
        '
        'SearchTargetGroup
        '
        Me.SearchTargetGroup.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.SearchTargetGroup.Controls.Add(Me.DescriptionRadio)
        Me.SearchTargetGroup.Controls.Add(Me.FolderRadio)
        Me.SearchTargetGroup.Controls.Add(Me.ExtensionRadio)
        Me.SearchTargetGroup.Controls.Add(Me.FolderAndFileRadio)
        Me.SearchTargetGroup.Controls.Add(Me.FileRadio)
        Me.SearchTargetGroup.Controls.Add(Me.TreeFolderRadio)
        Me.SearchTargetGroup.Location = New System.Drawing.Point(11, 53)
        Me.SearchTargetGroup.Name = "GroupBox1"
        Me.SearchTargetGroup.Size = New System.Drawing.Size(357, 94)
        Me.SearchTargetGroup.TabIndex = 2
        Me.SearchTargetGroup.TabStop = False
        Me.SearchTargetGroup.Text = "検索対象(&O)"
        '
        'ExtensionRadio
        '
        Me.ExtensionRadio.Location = New System.Drawing.Point(178, 43)
        Me.ExtensionRadio.Name = "RadioExtent"
        Me.ExtensionRadio.Size = New System.Drawing.Size(120, 24)
        Me.ExtensionRadio.TabIndex = 3
        Me.ExtensionRadio.TabStop = True
        Me.ExtensionRadio.Tag = "3"
        Me.ExtensionRadio.Text = "拡張子(&E)"
        '
        'FolderAndFileRadio
        '
        Me.FolderAndFileRadio.Location = New System.Drawing.Point(37, 67)
        Me.FolderAndFileRadio.Name = "RadioBoth"
        Me.FolderAndFileRadio.Size = New System.Drawing.Size(124, 24)
        Me.FolderAndFileRadio.TabIndex = 4
        Me.FolderAndFileRadio.TabStop = True
        Me.FolderAndFileRadio.Tag = "2"
        Me.FolderAndFileRadio.Text = "フォルダとファイル(&B)"
        '
        'FileRadio
        '
        Me.FileRadio.Location = New System.Drawing.Point(37, 43)
        Me.FileRadio.Name = "RadioFile"
        Me.FileRadio.Size = New System.Drawing.Size(120, 24)
        Me.FileRadio.TabIndex = 2
        Me.FileRadio.TabStop = True
        Me.FileRadio.Tag = "1"
        Me.FileRadio.Text = "ファイル(&F)"
        '
        'TreeFolderRadio
        '
        Me.TreeFolderRadio.Location = New System.Drawing.Point(37, 18)
        Me.TreeFolderRadio.Name = "RadioFolda"
        Me.TreeFolderRadio.Size = New System.Drawing.Size(120, 25)
        Me.TreeFolderRadio.TabIndex = 0
        Me.TreeFolderRadio.TabStop = True
        Me.TreeFolderRadio.Tag = "0"
        Me.TreeFolderRadio.Text = "ツリー側フォルダ(&D)"
        '
        'SearchStringLabel
        '
        Me.SearchStringLabel.Location = New System.Drawing.Point(1, 11)
        Me.SearchStringLabel.Name = "Label1"
        Me.SearchStringLabel.Size = New System.Drawing.Size(88, 16)
        Me.SearchStringLabel.TabIndex = 0
        Me.SearchStringLabel.Text = "検索文字列(&S)"
        '
        'PrevButton
        '
        Me.PrevButton.BackColor = System.Drawing.Color.Teal
        Me.PrevButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.PrevButton.ForeColor = System.Drawing.Color.White
        Me.PrevButton.Location = New System.Drawing.Point(186, 340)
        Me.PrevButton.Name = "btnPrev"
        Me.PrevButton.Size = New System.Drawing.Size(131, 26)
        Me.PrevButton.TabIndex = 14
        Me.PrevButton.Text = "前を検索(&P)"
        Me.PrevButton.UseVisualStyleBackColor = False
        '
        'CaseSensitiveCheck
        '
        Me.CaseSensitiveCheck.Location = New System.Drawing.Point(9, 292)
        Me.CaseSensitiveCheck.Name = "CheckCap"
        Me.CaseSensitiveCheck.Size = New System.Drawing.Size(173, 16)
        Me.CaseSensitiveCheck.TabIndex = 9
        Me.CaseSensitiveCheck.Text = "大文字と小文字を区別する(&U)"
        '
        'NextButton
        '
        Me.NextButton.BackColor = System.Drawing.Color.Teal
        Me.NextButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.NextButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.NextButton.ForeColor = System.Drawing.Color.White
        Me.NextButton.Location = New System.Drawing.Point(56, 340)
        Me.NextButton.Name = "btnNext"
        Me.NextButton.Size = New System.Drawing.Size(130, 26)
        Me.NextButton.TabIndex = 13
        Me.NextButton.Text = "次を検索(&N)"
        Me.NextButton.UseVisualStyleBackColor = False
        '
        'GoToTreeDescCheck
        '
        Me.GoToTreeDescCheck.Location = New System.Drawing.Point(210, 186)
        Me.GoToTreeDescCheck.Name = "CheckTB"
        Me.GoToTreeDescCheck.Size = New System.Drawing.Size(150, 16)
        Me.GoToTreeDescCheck.TabIndex = 6
        Me.GoToTreeDescCheck.Text = "ツリー側の説明に移動(&T)"
        '
        'FileOrderCheck
        '
        Me.FileOrderCheck.Location = New System.Drawing.Point(42, 206)
        Me.FileOrderCheck.Name = "CheckOrder"
        Me.FileOrderCheck.Size = New System.Drawing.Size(308, 16)
        Me.FileOrderCheck.TabIndex = 7
        Me.FileOrderCheck.Text = "ファイル項目をフォルダ項目とみなした順序で説明を検索(&O)"
        '
        'SearchForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(383, 426)
        Me.Controls.Add(Me.FileOrderCheck)
        Me.Controls.Add(Me.GoToTreeDescCheck)
        Me.Controls.Add(Me.WholeWordCheck)
        Me.Controls.Add(Me.SearchModeGroup)
        Me.Controls.Add(Me.TargetComboBox)
        Me.Controls.Add(Me.TargetLabel)
        Me.Controls.Add(Me.SearchTextBox)
        Me.Controls.Add(Me.IncludeExtensionCheck)
        Me.Controls.Add(Me.ReorganizeNodesCheck)
        Me.Controls.Add(Me.SearchListButton)
        Me.Controls.Add(Me.SearchTopButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.ExactMatchCheck)
        Me.Controls.Add(Me.SearchTargetGroup)
        Me.Controls.Add(Me.SearchStringLabel)
        Me.Controls.Add(Me.PrevButton)
        Me.Controls.Add(Me.CaseSensitiveCheck)
        Me.Controls.Add(Me.NextButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearch"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "検索"
        Me.SearchModeGroup.ResumeLayout(False)
        Me.SearchTargetGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WholeWordCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SearchModeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LikeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents MultiIconRadio As System.Windows.Forms.RadioButton
    Friend WithEvents PartialMatchRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TargetComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TargetLabel As System.Windows.Forms.Label
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IncludeExtensionCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ReorganizeNodesCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SearchListButton As System.Windows.Forms.Button
    Friend WithEvents SearchTopButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ExactMatchCheck As System.Windows.Forms.CheckBox
    Friend WithEvents DescriptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FolderRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SearchTargetGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ExtensionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FolderAndFileRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TreeFolderRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SearchStringLabel As System.Windows.Forms.Label
    Friend WithEvents PrevButton As System.Windows.Forms.Button
    Friend WithEvents CaseSensitiveCheck As System.Windows.Forms.CheckBox
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents GoToTreeDescCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FileOrderCheck As System.Windows.Forms.CheckBox
End Class
