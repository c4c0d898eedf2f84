<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenewalDialog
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
        Me.KeepNotedFilesCheck = New System.Windows.Forms.CheckBox
        Me.TreeTabs = New System.Windows.Forms.TabControl
        Me.AddTab = New System.Windows.Forms.TabPage
        Me.AddFoldersAndFilesFlatRadio = New System.Windows.Forms.RadioButton
        Me.AddFoldersAndFilesTreeRadio = New System.Windows.Forms.RadioButton
        Me.AddFoldersFlatRadio = New System.Windows.Forms.RadioButton
        Me.AddFoldersTreeRadio = New System.Windows.Forms.RadioButton
        Me.AddFilesRadio = New System.Windows.Forms.RadioButton
        Me.AddHintLabel = New System.Windows.Forms.Label
        Me.RenewTab = New System.Windows.Forms.TabPage
        Me.RenewSingleLevelTreeRadio = New System.Windows.Forms.RadioButton
        Me.RenewExistingFoldersOnlyRadio = New System.Windows.Forms.RadioButton
        Me.RenewSortNodesCheck = New System.Windows.Forms.CheckBox
        Me.RenewFoldersAndFilesRadio = New System.Windows.Forms.RadioButton
        Me.RenewFoldersAndFilesTreeRadio = New System.Windows.Forms.RadioButton
        Me.RenewFoldersRadio = New System.Windows.Forms.RadioButton
        Me.RenewFoldersTreeRadio = New System.Windows.Forms.RadioButton
        Me.RenewFilesRadio = New System.Windows.Forms.RadioButton
        Me.RenewHintLabel = New System.Windows.Forms.Label
        Me.DeleteTab = New System.Windows.Forms.TabPage
        Me.DeleteAllRadio = New System.Windows.Forms.RadioButton
        Me.DeleteTreeOfRegisteredRadio = New System.Windows.Forms.RadioButton
        Me.DeleteAllFilesRadio = New System.Windows.Forms.RadioButton
        Me.DeleteNonexistentRadio = New System.Windows.Forms.RadioButton
        Me.DeleteNonexistentFoldersRadio = New System.Windows.Forms.RadioButton
        Me.DeleteNonexistentFilesRadio = New System.Windows.Forms.RadioButton
        Me.DeleteHintLabel = New System.Windows.Forms.Label
        Me.NewTab = New System.Windows.Forms.TabPage
        Me.NewSingleLevelTreeRadio = New System.Windows.Forms.RadioButton
        Me.NewFoldersOnlyTreeRadio = New System.Windows.Forms.RadioButton
        Me.NewFilesOnlyTreeRadio = New System.Windows.Forms.RadioButton
        Me.NewFoldersAndFilesTreeRadio = New System.Windows.Forms.RadioButton
        Me.NewFoldersOnlyRadio = New System.Windows.Forms.RadioButton
        Me.NewSingleNodeRadio = New System.Windows.Forms.RadioButton
        Me.NewHintLabel = New System.Windows.Forms.Label
        Me.FileRenewTab = New System.Windows.Forms.TabPage
        Me.FileRenewAddDeleteSortRadio = New System.Windows.Forms.RadioButton
        Me.FileRenewLimitDescribedCheck = New System.Windows.Forms.CheckBox
        Me.FileRenewAppendRadio = New System.Windows.Forms.RadioButton
        Me.FileRenewRemoveMissingRadio = New System.Windows.Forms.RadioButton
        Me.FileRenewAddUnregisteredRadio = New System.Windows.Forms.RadioButton
        Me.FileRenewHintLabel = New System.Windows.Forms.Label
        Me.FileDeleteTab = New System.Windows.Forms.TabPage
        Me.FileDeleteAllFoldersCheck = New System.Windows.Forms.CheckBox
        Me.FileDeleteSkipDescribedCheck = New System.Windows.Forms.CheckBox
        Me.FileDeleteAllRegisteredRadio = New System.Windows.Forms.RadioButton
        Me.FileDeleteDescribedRadio = New System.Windows.Forms.RadioButton
        Me.FileDeleteUndescribedRadio = New System.Windows.Forms.RadioButton
        Me.FileDeleteMissingRadio = New System.Windows.Forms.RadioButton
        Me.FileDeleteHintLabel = New System.Windows.Forms.Label
        Me.FolderExtractTab = New System.Windows.Forms.TabPage
        Me.ExtractNoSubfolderCheck = New System.Windows.Forms.CheckBox
        Me.ExtractDescribedFilesOnlyCheck = New System.Windows.Forms.CheckBox
        Me.ExtractDescribedFoldersOnlyCheck = New System.Windows.Forms.CheckBox
        Me.ExtractFoldersWithDescribedFilesRadio = New System.Windows.Forms.RadioButton
        Me.ExtractDescribedFoldersRadio = New System.Windows.Forms.RadioButton
        Me.ExtractFoldersWithBothRadio = New System.Windows.Forms.RadioButton
        Me.ExtractHintLabel = New System.Windows.Forms.Label
        Me.FileExtractTab = New System.Windows.Forms.TabPage
        Me.ExtractUnregisteredFilesRadio = New System.Windows.Forms.RadioButton
        Me.ExtractMissingFilesRadio = New System.Windows.Forms.RadioButton
        Me.ExtractUndescribedFilesRadio = New System.Windows.Forms.RadioButton
        Me.ExtractDescribedFilesRadio = New System.Windows.Forms.RadioButton
        Me.FileExtractHintLabel = New System.Windows.Forms.Label
        Me.InfoTextBox = New System.Windows.Forms.TextBox
        Me.CancelButton = New System.Windows.Forms.Button
        Me.OutputNewWindowCheck = New System.Windows.Forms.CheckBox
        Me.ProtectOneLevelCheck = New System.Windows.Forms.CheckBox
        Me.OneLevelRunButton = New System.Windows.Forms.Button
        Me.RunButton = New System.Windows.Forms.Button
        Me.FolderLabel = New System.Windows.Forms.Label
        Me.ProtectAllLevelsCheck = New System.Windows.Forms.CheckBox
        Me.TreeTabs.SuspendLayout()
        Me.AddTab.SuspendLayout()
        Me.RenewTab.SuspendLayout()
        Me.DeleteTab.SuspendLayout()
        Me.NewTab.SuspendLayout()
        Me.FileRenewTab.SuspendLayout()
        Me.FileDeleteTab.SuspendLayout()
        Me.FolderExtractTab.SuspendLayout()
        Me.FileExtractTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'KeepNotedFilesCheck
        '
        Me.KeepNotedFilesCheck.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.KeepNotedFilesCheck.ForeColor = System.Drawing.Color.Red
        Me.KeepNotedFilesCheck.Location = New System.Drawing.Point(48, 195)
        Me.KeepNotedFilesCheck.Name = "cb7"
        Me.KeepNotedFilesCheck.Size = New System.Drawing.Size(292, 24)
        Me.KeepNotedFilesCheck.TabIndex = 20
        Me.KeepNotedFilesCheck.Tag = "0"
        Me.KeepNotedFilesCheck.Text = "説明付きファイルがあるフォルダのファイルは削除しない"
        '
        'TreeTabs
        '
        Me.TreeTabs.Controls.Add(Me.AddTab)
        Me.TreeTabs.Controls.Add(Me.RenewTab)
        Me.TreeTabs.Controls.Add(Me.DeleteTab)
        Me.TreeTabs.Controls.Add(Me.NewTab)
        Me.TreeTabs.Controls.Add(Me.FileRenewTab)
        Me.TreeTabs.Controls.Add(Me.FileDeleteTab)
        Me.TreeTabs.Controls.Add(Me.FolderExtractTab)
        Me.TreeTabs.Controls.Add(Me.FileExtractTab)
        Me.TreeTabs.Location = New System.Drawing.Point(5, 45)
        Me.TreeTabs.Name = "TabControl1"
        Me.TreeTabs.SelectedIndex = 0
        Me.TreeTabs.Size = New System.Drawing.Size(472, 288)
        Me.TreeTabs.TabIndex = 11
        '
        'AddTab
        '
        Me.AddTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.AddTab.Controls.Add(Me.AddFoldersAndFilesFlatRadio)
        Me.AddTab.Controls.Add(Me.AddFoldersAndFilesTreeRadio)
        Me.AddTab.Controls.Add(Me.AddFoldersFlatRadio)
        Me.AddTab.Controls.Add(Me.AddFoldersTreeRadio)
        Me.AddTab.Controls.Add(Me.AddFilesRadio)
        Me.AddTab.Controls.Add(Me.AddHintLabel)
        Me.AddTab.Location = New System.Drawing.Point(4, 21)
        Me.AddTab.Name = "tbpAdd"
        Me.AddTab.Size = New System.Drawing.Size(464, 263)
        Me.AddTab.TabIndex = 0
        Me.AddTab.Tag = "1"
        Me.AddTab.Text = "追加"
        '
        'AddFoldersAndFilesFlatRadio
        '
        Me.AddFoldersAndFilesFlatRadio.Location = New System.Drawing.Point(28, 212)
        Me.AddFoldersAndFilesFlatRadio.Name = "RadioButton1"
        Me.AddFoldersAndFilesFlatRadio.Size = New System.Drawing.Size(400, 24)
        Me.AddFoldersAndFilesFlatRadio.TabIndex = 5
        Me.AddFoldersAndFilesFlatRadio.Tag = "15"
        Me.AddFoldersAndFilesFlatRadio.Text = "フォルダとファイルを追加する (追加フォルダはフォルダだけで構成する)"
        '
        'AddFoldersAndFilesTreeRadio
        '
        Me.AddFoldersAndFilesTreeRadio.Location = New System.Drawing.Point(28, 175)
        Me.AddFoldersAndFilesTreeRadio.Name = "rb1_4"
        Me.AddFoldersAndFilesTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.AddFoldersAndFilesTreeRadio.TabIndex = 4
        Me.AddFoldersAndFilesTreeRadio.Tag = "14"
        Me.AddFoldersAndFilesTreeRadio.Text = "フォルダとファイルを追加する (追加フォルダはフォルダとファイルで構成する)"
        '
        'AddFoldersFlatRadio
        '
        Me.AddFoldersFlatRadio.Location = New System.Drawing.Point(28, 138)
        Me.AddFoldersFlatRadio.Name = "rb1_3"
        Me.AddFoldersFlatRadio.Size = New System.Drawing.Size(400, 24)
        Me.AddFoldersFlatRadio.TabIndex = 3
        Me.AddFoldersFlatRadio.Tag = "13"
        Me.AddFoldersFlatRadio.Text = "フォルダを追加する (追加フォルダはフォルダだけで構成する)"
        '
        'AddFoldersTreeRadio
        '
        Me.AddFoldersTreeRadio.Location = New System.Drawing.Point(28, 101)
        Me.AddFoldersTreeRadio.Name = "rb1_2"
        Me.AddFoldersTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.AddFoldersTreeRadio.TabIndex = 2
        Me.AddFoldersTreeRadio.Tag = "12"
        Me.AddFoldersTreeRadio.Text = "フォルダを追加する (追加フォルダはフォルダとファイルで構成する)"
        '
        'AddFilesRadio
        '
        Me.AddFilesRadio.Location = New System.Drawing.Point(28, 64)
        Me.AddFilesRadio.Name = "rb1_1"
        Me.AddFilesRadio.Size = New System.Drawing.Size(400, 24)
        Me.AddFilesRadio.TabIndex = 1
        Me.AddFilesRadio.Tag = "11"
        Me.AddFilesRadio.Text = "ファイルを追加する"
        '
        'AddHintLabel
        '
        Me.AddHintLabel.ForeColor = System.Drawing.Color.Green
        Me.AddHintLabel.Location = New System.Drawing.Point(20, 16)
        Me.AddHintLabel.Name = "lbl_1"
        Me.AddHintLabel.Size = New System.Drawing.Size(424, 40)
        Me.AddHintLabel.TabIndex = 0
        Me.AddHintLabel.Tag = "0"
        Me.AddHintLabel.UseMnemonic = False
        '
        'RenewTab
        '
        Me.RenewTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.RenewTab.Controls.Add(Me.RenewSingleLevelTreeRadio)
        Me.RenewTab.Controls.Add(Me.RenewExistingFoldersOnlyRadio)
        Me.RenewTab.Controls.Add(Me.RenewSortNodesCheck)
        Me.RenewTab.Controls.Add(Me.RenewFoldersAndFilesRadio)
        Me.RenewTab.Controls.Add(Me.RenewFoldersAndFilesTreeRadio)
        Me.RenewTab.Controls.Add(Me.RenewFoldersRadio)
        Me.RenewTab.Controls.Add(Me.RenewFoldersTreeRadio)
        Me.RenewTab.Controls.Add(Me.RenewFilesRadio)
        Me.RenewTab.Controls.Add(Me.RenewHintLabel)
        Me.RenewTab.Location = New System.Drawing.Point(4, 21)
        Me.RenewTab.Name = "tbpRenewal"
        Me.RenewTab.Size = New System.Drawing.Size(464, 263)
        Me.RenewTab.TabIndex = 1
        Me.RenewTab.Tag = "2"
        Me.RenewTab.Text = "更新"
        '
        'RenewSingleLevelTreeRadio
        '
        Me.RenewSingleLevelTreeRadio.Location = New System.Drawing.Point(28, 208)
        Me.RenewSingleLevelTreeRadio.Name = "rb2_7"
        Me.RenewSingleLevelTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.RenewSingleLevelTreeRadio.TabIndex = 7
        Me.RenewSingleLevelTreeRadio.Tag = "17"
        Me.RenewSingleLevelTreeRadio.Text = "実在するフォルダとファイルの1階層ツリーを作る"
        '
        'RenewExistingFoldersOnlyRadio
        '
        Me.RenewExistingFoldersOnlyRadio.Location = New System.Drawing.Point(28, 184)
        Me.RenewExistingFoldersOnlyRadio.Name = "rb2_6"
        Me.RenewExistingFoldersOnlyRadio.Size = New System.Drawing.Size(400, 24)
        Me.RenewExistingFoldersOnlyRadio.TabIndex = 6
        Me.RenewExistingFoldersOnlyRadio.Tag = "16"
        Me.RenewExistingFoldersOnlyRadio.Text = "実在するフォルダだけでツリーを構成する (ファイルはすべて削除される)"
        '
        'RenewSortNodesCheck
        '
        Me.RenewSortNodesCheck.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RenewSortNodesCheck.ForeColor = System.Drawing.Color.Red
        Me.RenewSortNodesCheck.Location = New System.Drawing.Point(84, 236)
        Me.RenewSortNodesCheck.Name = "cb1"
        Me.RenewSortNodesCheck.Size = New System.Drawing.Size(224, 20)
        Me.RenewSortNodesCheck.TabIndex = 8
        Me.RenewSortNodesCheck.Tag = "0"
        Me.RenewSortNodesCheck.Text = "フォルダとファイルのノードを整列し直す"
        '
        'RenewFoldersAndFilesRadio
        '
        Me.RenewFoldersAndFilesRadio.Location = New System.Drawing.Point(28, 160)
        Me.RenewFoldersAndFilesRadio.Name = "rb2_5"
        Me.RenewFoldersAndFilesRadio.Size = New System.Drawing.Size(400, 24)
        Me.RenewFoldersAndFilesRadio.TabIndex = 5
        Me.RenewFoldersAndFilesRadio.Tag = "15"
        Me.RenewFoldersAndFilesRadio.Text = "フォルダとファイルを更新する (追加フォルダはフォルダだけで構成する)"
        '
        'RenewFoldersAndFilesTreeRadio
        '
        Me.RenewFoldersAndFilesTreeRadio.Location = New System.Drawing.Point(28, 136)
        Me.RenewFoldersAndFilesTreeRadio.Name = "rb2_4"
        Me.RenewFoldersAndFilesTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.RenewFoldersAndFilesTreeRadio.TabIndex = 4
        Me.RenewFoldersAndFilesTreeRadio.Tag = "14"
        Me.RenewFoldersAndFilesTreeRadio.Text = "フォルダとファイルを更新する (追加フォルダはフォルダとファイルで構成する)"
        '
        'RenewFoldersRadio
        '
        Me.RenewFoldersRadio.Location = New System.Drawing.Point(28, 112)
        Me.RenewFoldersRadio.Name = "rb2_3"
        Me.RenewFoldersRadio.Size = New System.Drawing.Size(400, 24)
        Me.RenewFoldersRadio.TabIndex = 3
        Me.RenewFoldersRadio.Tag = "13"
        Me.RenewFoldersRadio.Text = "フォルダを更新する (追加フォルダはフォルダだけで構成する)"
        '
        'RenewFoldersTreeRadio
        '
        Me.RenewFoldersTreeRadio.Location = New System.Drawing.Point(28, 88)
        Me.RenewFoldersTreeRadio.Name = "rb2_2"
        Me.RenewFoldersTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.RenewFoldersTreeRadio.TabIndex = 2
        Me.RenewFoldersTreeRadio.Tag = "12"
        Me.RenewFoldersTreeRadio.Text = "フォルダを更新する (追加フォルダはフォルダとファイルで構成する)"
        '
        'RenewFilesRadio
        '
        Me.RenewFilesRadio.Location = New System.Drawing.Point(28, 64)
        Me.RenewFilesRadio.Name = "rb2_1"
        Me.RenewFilesRadio.Size = New System.Drawing.Size(400, 24)
        Me.RenewFilesRadio.TabIndex = 1
        Me.RenewFilesRadio.Tag = "11"
        Me.RenewFilesRadio.Text = "ファイルを更新する (フォルダの追加はしないが、実在しないフォルダは削除する)"
        '
        'RenewHintLabel
        '
        Me.RenewHintLabel.ForeColor = System.Drawing.Color.Green
        Me.RenewHintLabel.Location = New System.Drawing.Point(20, 16)
        Me.RenewHintLabel.Name = "lbl_2"
        Me.RenewHintLabel.Size = New System.Drawing.Size(424, 40)
        Me.RenewHintLabel.TabIndex = 0
        Me.RenewHintLabel.Tag = "0"
        '
        'DeleteTab
        '
        Me.DeleteTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.DeleteTab.Controls.Add(Me.DeleteAllRadio)
        Me.DeleteTab.Controls.Add(Me.DeleteTreeOfRegisteredRadio)
        Me.DeleteTab.Controls.Add(Me.DeleteAllFilesRadio)
        Me.DeleteTab.Controls.Add(Me.DeleteNonexistentRadio)
        Me.DeleteTab.Controls.Add(Me.DeleteNonexistentFoldersRadio)
        Me.DeleteTab.Controls.Add(Me.DeleteNonexistentFilesRadio)
        Me.DeleteTab.Controls.Add(Me.DeleteHintLabel)
        Me.DeleteTab.Location = New System.Drawing.Point(4, 21)
        Me.DeleteTab.Name = "tbpDel"
        Me.DeleteTab.Size = New System.Drawing.Size(464, 263)
        Me.DeleteTab.TabIndex = 2
        Me.DeleteTab.Tag = "3"
        Me.DeleteTab.Text = "削除"
        '
        'DeleteAllRadio
        '
        Me.DeleteAllRadio.Location = New System.Drawing.Point(28, 214)
        Me.DeleteAllRadio.Name = "rb3_6"
        Me.DeleteAllRadio.Size = New System.Drawing.Size(386, 24)
        Me.DeleteAllRadio.TabIndex = 6
        Me.DeleteAllRadio.Tag = "16"
        Me.DeleteAllRadio.Text = "すべてのフォルダとファイルを削除する (単一ノードとなる)"
        '
        'DeleteTreeOfRegisteredRadio
        '
        Me.DeleteTreeOfRegisteredRadio.Location = New System.Drawing.Point(28, 184)
        Me.DeleteTreeOfRegisteredRadio.Name = "rb3_5"
        Me.DeleteTreeOfRegisteredRadio.Size = New System.Drawing.Size(424, 24)
        Me.DeleteTreeOfRegisteredRadio.TabIndex = 5
        Me.DeleteTreeOfRegisteredRadio.Tag = "15"
        Me.DeleteTreeOfRegisteredRadio.Text = "登録済みのフォルダとファイルの1階層ツリーを作る"
        '
        'DeleteAllFilesRadio
        '
        Me.DeleteAllFilesRadio.Location = New System.Drawing.Point(28, 154)
        Me.DeleteAllFilesRadio.Name = "rb3_4"
        Me.DeleteAllFilesRadio.Size = New System.Drawing.Size(386, 24)
        Me.DeleteAllFilesRadio.TabIndex = 4
        Me.DeleteAllFilesRadio.Tag = "14"
        Me.DeleteAllFilesRadio.Text = "すべてのファイルを削除する (ツリーは登録済みフォルダだけで構成される)"
        '
        'DeleteNonexistentRadio
        '
        Me.DeleteNonexistentRadio.Location = New System.Drawing.Point(28, 124)
        Me.DeleteNonexistentRadio.Name = "rb3_3"
        Me.DeleteNonexistentRadio.Size = New System.Drawing.Size(386, 24)
        Me.DeleteNonexistentRadio.TabIndex = 3
        Me.DeleteNonexistentRadio.Tag = "13"
        Me.DeleteNonexistentRadio.Text = "実在しないフォルダとファイルを削除する"
        '
        'DeleteNonexistentFoldersRadio
        '
        Me.DeleteNonexistentFoldersRadio.Location = New System.Drawing.Point(28, 94)
        Me.DeleteNonexistentFoldersRadio.Name = "rb3_2"
        Me.DeleteNonexistentFoldersRadio.Size = New System.Drawing.Size(424, 24)
        Me.DeleteNonexistentFoldersRadio.TabIndex = 2
        Me.DeleteNonexistentFoldersRadio.Tag = "12"
        Me.DeleteNonexistentFoldersRadio.Text = "実在しないフォルダを削除する (実在するフォルダの実在しないファイルは削除しない)"
        '
        'DeleteNonexistentFilesRadio
        '
        Me.DeleteNonexistentFilesRadio.Location = New System.Drawing.Point(28, 64)
        Me.DeleteNonexistentFilesRadio.Name = "rb3_1"
        Me.DeleteNonexistentFilesRadio.Size = New System.Drawing.Size(424, 24)
        Me.DeleteNonexistentFilesRadio.TabIndex = 1
        Me.DeleteNonexistentFilesRadio.Tag = "11"
        Me.DeleteNonexistentFilesRadio.Text = "実在する登録済みフォルダの実在しないファイルを削除する"
        '
        'DeleteHintLabel
        '
        Me.DeleteHintLabel.ForeColor = System.Drawing.Color.Green
        Me.DeleteHintLabel.Location = New System.Drawing.Point(20, 16)
        Me.DeleteHintLabel.Name = "lbl_3"
        Me.DeleteHintLabel.Size = New System.Drawing.Size(424, 40)
        Me.DeleteHintLabel.TabIndex = 0
        Me.DeleteHintLabel.Tag = "0"
        '
        'NewTab
        '
        Me.NewTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.NewTab.Controls.Add(Me.NewSingleLevelTreeRadio)
        Me.NewTab.Controls.Add(Me.NewFoldersOnlyTreeRadio)
        Me.NewTab.Controls.Add(Me.NewFilesOnlyTreeRadio)
        Me.NewTab.Controls.Add(Me.NewFoldersAndFilesTreeRadio)
        Me.NewTab.Controls.Add(Me.NewFoldersOnlyRadio)
        Me.NewTab.Controls.Add(Me.NewSingleNodeRadio)
        Me.NewTab.Controls.Add(Me.NewHintLabel)
        Me.NewTab.Location = New System.Drawing.Point(4, 21)
        Me.NewTab.Name = "tbpNew"
        Me.NewTab.Size = New System.Drawing.Size(464, 263)
        Me.NewTab.TabIndex = 3
        Me.NewTab.Tag = "4"
        Me.NewTab.Text = "新規"
        '
        'NewSingleLevelTreeRadio
        '
        Me.NewSingleLevelTreeRadio.Location = New System.Drawing.Point(28, 224)
        Me.NewSingleLevelTreeRadio.Name = "rb4_6"
        Me.NewSingleLevelTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.NewSingleLevelTreeRadio.TabIndex = 12
        Me.NewSingleLevelTreeRadio.Tag = "16"
        Me.NewSingleLevelTreeRadio.Text = "フォルダとファイルの1階層ツリー"
        '
        'NewFoldersOnlyTreeRadio
        '
        Me.NewFoldersOnlyTreeRadio.Location = New System.Drawing.Point(28, 192)
        Me.NewFoldersOnlyTreeRadio.Name = "rb4_5"
        Me.NewFoldersOnlyTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.NewFoldersOnlyTreeRadio.TabIndex = 11
        Me.NewFoldersOnlyTreeRadio.Tag = "15"
        Me.NewFoldersOnlyTreeRadio.Text = "フォルダだけの1階層ツリー"
        '
        'NewFilesOnlyTreeRadio
        '
        Me.NewFilesOnlyTreeRadio.Location = New System.Drawing.Point(28, 160)
        Me.NewFilesOnlyTreeRadio.Name = "rb4_4"
        Me.NewFilesOnlyTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.NewFilesOnlyTreeRadio.TabIndex = 10
        Me.NewFilesOnlyTreeRadio.Tag = "14"
        Me.NewFilesOnlyTreeRadio.Text = "ファイルだけの1階層ツリー"
        '
        'NewFoldersAndFilesTreeRadio
        '
        Me.NewFoldersAndFilesTreeRadio.Location = New System.Drawing.Point(28, 128)
        Me.NewFoldersAndFilesTreeRadio.Name = "rb4_3"
        Me.NewFoldersAndFilesTreeRadio.Size = New System.Drawing.Size(400, 24)
        Me.NewFoldersAndFilesTreeRadio.TabIndex = 9
        Me.NewFoldersAndFilesTreeRadio.Tag = "13"
        Me.NewFoldersAndFilesTreeRadio.Text = "フォルダとファイルで構成されるツリー"
        '
        'NewFoldersOnlyRadio
        '
        Me.NewFoldersOnlyRadio.Location = New System.Drawing.Point(28, 96)
        Me.NewFoldersOnlyRadio.Name = "rb4_2"
        Me.NewFoldersOnlyRadio.Size = New System.Drawing.Size(400, 24)
        Me.NewFoldersOnlyRadio.TabIndex = 8
        Me.NewFoldersOnlyRadio.Tag = "12"
        Me.NewFoldersOnlyRadio.Text = "フォルダだけで構成されるツリー"
        '
        'NewSingleNodeRadio
        '
        Me.NewSingleNodeRadio.Location = New System.Drawing.Point(28, 64)
        Me.NewSingleNodeRadio.Name = "rb4_1"
        Me.NewSingleNodeRadio.Size = New System.Drawing.Size(400, 24)
        Me.NewSingleNodeRadio.TabIndex = 7
        Me.NewSingleNodeRadio.Tag = "11"
        Me.NewSingleNodeRadio.Text = "単一ノードだけのツリー"
        '
        'NewHintLabel
        '
        Me.NewHintLabel.ForeColor = System.Drawing.Color.Green
        Me.NewHintLabel.Location = New System.Drawing.Point(20, 16)
        Me.NewHintLabel.Name = "lbl_4"
        Me.NewHintLabel.Size = New System.Drawing.Size(424, 40)
        Me.NewHintLabel.TabIndex = 1
        Me.NewHintLabel.Tag = "0"
        '
        'FileRenewTab
        '
        Me.FileRenewTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.FileRenewTab.Controls.Add(Me.FileRenewAddDeleteSortRadio)
        Me.FileRenewTab.Controls.Add(Me.FileRenewLimitDescribedCheck)
        Me.FileRenewTab.Controls.Add(Me.FileRenewAppendRadio)
        Me.FileRenewTab.Controls.Add(Me.FileRenewRemoveMissingRadio)
        Me.FileRenewTab.Controls.Add(Me.FileRenewAddUnregisteredRadio)
        Me.FileRenewTab.Controls.Add(Me.FileRenewHintLabel)
        Me.FileRenewTab.Location = New System.Drawing.Point(4, 21)
        Me.FileRenewTab.Name = "tbpFrenewal"
        Me.FileRenewTab.Size = New System.Drawing.Size(464, 263)
        Me.FileRenewTab.TabIndex = 6
        Me.FileRenewTab.Tag = "7"
        Me.FileRenewTab.Text = "ファイルの更新"
        '
        'FileRenewAddDeleteSortRadio
        '
        Me.FileRenewAddDeleteSortRadio.Location = New System.Drawing.Point(28, 169)
        Me.FileRenewAddDeleteSortRadio.Name = "rb7_4"
        Me.FileRenewAddDeleteSortRadio.Size = New System.Drawing.Size(400, 24)
        Me.FileRenewAddDeleteSortRadio.TabIndex = 4
        Me.FileRenewAddDeleteSortRadio.Tag = "14"
        Me.FileRenewAddDeleteSortRadio.Text = "ファイルの追加と削除(更新)をする (整列し直す)"
        '
        'FileRenewLimitDescribedCheck
        '
        Me.FileRenewLimitDescribedCheck.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FileRenewLimitDescribedCheck.ForeColor = System.Drawing.Color.Red
        Me.FileRenewLimitDescribedCheck.Location = New System.Drawing.Point(52, 204)
        Me.FileRenewLimitDescribedCheck.Name = "cb5"
        Me.FileRenewLimitDescribedCheck.Size = New System.Drawing.Size(368, 24)
        Me.FileRenewLimitDescribedCheck.TabIndex = 5
        Me.FileRenewLimitDescribedCheck.Tag = "0"
        Me.FileRenewLimitDescribedCheck.Text = "説明付きフォルダのファイルに処理を限定する"
        '
        'FileRenewAppendRadio
        '
        Me.FileRenewAppendRadio.Location = New System.Drawing.Point(28, 134)
        Me.FileRenewAppendRadio.Name = "rb7_3"
        Me.FileRenewAppendRadio.Size = New System.Drawing.Size(400, 24)
        Me.FileRenewAppendRadio.TabIndex = 3
        Me.FileRenewAppendRadio.Tag = "13"
        Me.FileRenewAppendRadio.Text = "ファイルの追加と削除(更新)をする (末尾に追加)"
        '
        'FileRenewRemoveMissingRadio
        '
        Me.FileRenewRemoveMissingRadio.Location = New System.Drawing.Point(28, 99)
        Me.FileRenewRemoveMissingRadio.Name = "rb7_2"
        Me.FileRenewRemoveMissingRadio.Size = New System.Drawing.Size(400, 24)
        Me.FileRenewRemoveMissingRadio.TabIndex = 2
        Me.FileRenewRemoveMissingRadio.Tag = "12"
        Me.FileRenewRemoveMissingRadio.Text = "実在しない登録済みファイルを削除する"
        '
        'FileRenewAddUnregisteredRadio
        '
        Me.FileRenewAddUnregisteredRadio.Location = New System.Drawing.Point(28, 64)
        Me.FileRenewAddUnregisteredRadio.Name = "rb7_1"
        Me.FileRenewAddUnregisteredRadio.Size = New System.Drawing.Size(400, 24)
        Me.FileRenewAddUnregisteredRadio.TabIndex = 1
        Me.FileRenewAddUnregisteredRadio.Tag = "11"
        Me.FileRenewAddUnregisteredRadio.Text = "実在する未登録ファイルを末尾に追加する"
        '
        'FileRenewHintLabel
        '
        Me.FileRenewHintLabel.ForeColor = System.Drawing.Color.Green
        Me.FileRenewHintLabel.Location = New System.Drawing.Point(20, 16)
        Me.FileRenewHintLabel.Name = "lbl_7"
        Me.FileRenewHintLabel.Size = New System.Drawing.Size(424, 40)
        Me.FileRenewHintLabel.TabIndex = 0
        Me.FileRenewHintLabel.Tag = "0"
        '
        'FileDeleteTab
        '
        Me.FileDeleteTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.FileDeleteTab.Controls.Add(Me.FileDeleteAllFoldersCheck)
        Me.FileDeleteTab.Controls.Add(Me.KeepNotedFilesCheck)
        Me.FileDeleteTab.Controls.Add(Me.FileDeleteSkipDescribedCheck)
        Me.FileDeleteTab.Controls.Add(Me.FileDeleteAllRegisteredRadio)
        Me.FileDeleteTab.Controls.Add(Me.FileDeleteDescribedRadio)
        Me.FileDeleteTab.Controls.Add(Me.FileDeleteUndescribedRadio)
        Me.FileDeleteTab.Controls.Add(Me.FileDeleteMissingRadio)
        Me.FileDeleteTab.Controls.Add(Me.FileDeleteHintLabel)
        Me.FileDeleteTab.Location = New System.Drawing.Point(4, 21)
        Me.FileDeleteTab.Name = "tbpFdel"
        Me.FileDeleteTab.Size = New System.Drawing.Size(464, 263)
        Me.FileDeleteTab.TabIndex = 7
        Me.FileDeleteTab.Tag = "8"
        Me.FileDeleteTab.Text = "ファイルの削除"
        '
        'FileDeleteAllFoldersCheck
        '
        Me.FileDeleteAllFoldersCheck.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FileDeleteAllFoldersCheck.ForeColor = System.Drawing.Color.Red
        Me.FileDeleteAllFoldersCheck.Location = New System.Drawing.Point(48, 222)
        Me.FileDeleteAllFoldersCheck.Name = "cb8"
        Me.FileDeleteAllFoldersCheck.Size = New System.Drawing.Size(408, 34)
        Me.FileDeleteAllFoldersCheck.TabIndex = 21
        Me.FileDeleteAllFoldersCheck.Tag = "0"
        Me.FileDeleteAllFoldersCheck.Text = "削除処理を実在しないフォルダを含むすべての登録済みフォルダのファイルに適用する " & _
            "ただし「実在しない登録済みファイルを削除する」の処理には適用しない"
        '
        'FileDeleteSkipDescribedCheck
        '
        Me.FileDeleteSkipDescribedCheck.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FileDeleteSkipDescribedCheck.ForeColor = System.Drawing.Color.Red
        Me.FileDeleteSkipDescribedCheck.Location = New System.Drawing.Point(48, 172)
        Me.FileDeleteSkipDescribedCheck.Name = "cb6"
        Me.FileDeleteSkipDescribedCheck.Size = New System.Drawing.Size(296, 20)
        Me.FileDeleteSkipDescribedCheck.TabIndex = 19
        Me.FileDeleteSkipDescribedCheck.Tag = "0"
        Me.FileDeleteSkipDescribedCheck.Text = "説明付きフォルダのファイルは削除しない"
        '
        'FileDeleteAllRegisteredRadio
        '
        Me.FileDeleteAllRegisteredRadio.Location = New System.Drawing.Point(28, 145)
        Me.FileDeleteAllRegisteredRadio.Name = "rb8_4"
        Me.FileDeleteAllRegisteredRadio.Size = New System.Drawing.Size(400, 24)
        Me.FileDeleteAllRegisteredRadio.TabIndex = 18
        Me.FileDeleteAllRegisteredRadio.Tag = "14"
        Me.FileDeleteAllRegisteredRadio.Text = "すべての登録済みファイルを削除する"
        '
        'FileDeleteDescribedRadio
        '
        Me.FileDeleteDescribedRadio.Location = New System.Drawing.Point(28, 118)
        Me.FileDeleteDescribedRadio.Name = "rb8_3"
        Me.FileDeleteDescribedRadio.Size = New System.Drawing.Size(400, 24)
        Me.FileDeleteDescribedRadio.TabIndex = 17
        Me.FileDeleteDescribedRadio.Tag = "13"
        Me.FileDeleteDescribedRadio.Text = "説明付きの登録済みファイルを削除する"
        '
        'FileDeleteUndescribedRadio
        '
        Me.FileDeleteUndescribedRadio.Location = New System.Drawing.Point(28, 91)
        Me.FileDeleteUndescribedRadio.Name = "rb8_2"
        Me.FileDeleteUndescribedRadio.Size = New System.Drawing.Size(400, 24)
        Me.FileDeleteUndescribedRadio.TabIndex = 16
        Me.FileDeleteUndescribedRadio.Tag = "12"
        Me.FileDeleteUndescribedRadio.Text = "説明のない登録済みファイルを削除する"
        '
        'FileDeleteMissingRadio
        '
        Me.FileDeleteMissingRadio.Location = New System.Drawing.Point(28, 64)
        Me.FileDeleteMissingRadio.Name = "rb8_1"
        Me.FileDeleteMissingRadio.Size = New System.Drawing.Size(400, 24)
        Me.FileDeleteMissingRadio.TabIndex = 15
        Me.FileDeleteMissingRadio.Tag = "11"
        Me.FileDeleteMissingRadio.Text = "実在しない登録済みファイルを削除する"
        '
        'FileDeleteHintLabel
        '
        Me.FileDeleteHintLabel.ForeColor = System.Drawing.Color.Green
        Me.FileDeleteHintLabel.Location = New System.Drawing.Point(20, 16)
        Me.FileDeleteHintLabel.Name = "lbl_8"
        Me.FileDeleteHintLabel.Size = New System.Drawing.Size(424, 40)
        Me.FileDeleteHintLabel.TabIndex = 14
        Me.FileDeleteHintLabel.Tag = "0"
        '
        'FolderExtractTab
        '
        Me.FolderExtractTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.FolderExtractTab.Controls.Add(Me.ExtractNoSubfolderCheck)
        Me.FolderExtractTab.Controls.Add(Me.ExtractDescribedFilesOnlyCheck)
        Me.FolderExtractTab.Controls.Add(Me.ExtractDescribedFoldersOnlyCheck)
        Me.FolderExtractTab.Controls.Add(Me.ExtractFoldersWithDescribedFilesRadio)
        Me.FolderExtractTab.Controls.Add(Me.ExtractDescribedFoldersRadio)
        Me.FolderExtractTab.Controls.Add(Me.ExtractFoldersWithBothRadio)
        Me.FolderExtractTab.Controls.Add(Me.ExtractHintLabel)
        Me.FolderExtractTab.Location = New System.Drawing.Point(4, 21)
        Me.FolderExtractTab.Name = "tbpFolda"
        Me.FolderExtractTab.Size = New System.Drawing.Size(464, 263)
        Me.FolderExtractTab.TabIndex = 5
        Me.FolderExtractTab.Tag = "5"
        Me.FolderExtractTab.Text = "フォルダ抽出"
        '
        'ExtractNoSubfolderCheck
        '
        Me.ExtractNoSubfolderCheck.ForeColor = System.Drawing.Color.Red
        Me.ExtractNoSubfolderCheck.Location = New System.Drawing.Point(48, 216)
        Me.ExtractNoSubfolderCheck.Name = "cb4"
        Me.ExtractNoSubfolderCheck.Size = New System.Drawing.Size(408, 32)
        Me.ExtractNoSubfolderCheck.TabIndex = 19
        Me.ExtractNoSubfolderCheck.Text = "抽出したフォルダのサブフォルダに抽出処理を適用しない (サブフォルダは無変更)" & _
            "ただし、選択フォルダのサブフォルダには適用する"
        '
        'ExtractDescribedFilesOnlyCheck
        '
        Me.ExtractDescribedFilesOnlyCheck.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ExtractDescribedFilesOnlyCheck.ForeColor = System.Drawing.Color.Red
        Me.ExtractDescribedFilesOnlyCheck.Location = New System.Drawing.Point(48, 184)
        Me.ExtractDescribedFilesOnlyCheck.Name = "cb3"
        Me.ExtractDescribedFilesOnlyCheck.Size = New System.Drawing.Size(376, 24)
        Me.ExtractDescribedFilesOnlyCheck.TabIndex = 18
        Me.ExtractDescribedFilesOnlyCheck.Tag = "0"
        Me.ExtractDescribedFilesOnlyCheck.Text = "説明付きファイルがあるフォルダは説明付きファイルだけで構成される"
        '
        'ExtractDescribedFoldersOnlyCheck
        '
        Me.ExtractDescribedFoldersOnlyCheck.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ExtractDescribedFoldersOnlyCheck.ForeColor = System.Drawing.Color.Red
        Me.ExtractDescribedFoldersOnlyCheck.Location = New System.Drawing.Point(48, 157)
        Me.ExtractDescribedFoldersOnlyCheck.Name = "cb2"
        Me.ExtractDescribedFoldersOnlyCheck.Size = New System.Drawing.Size(320, 20)
        Me.ExtractDescribedFoldersOnlyCheck.TabIndex = 17
        Me.ExtractDescribedFoldersOnlyCheck.Tag = "0"
        Me.ExtractDescribedFoldersOnlyCheck.Text = "説明付きのフォルダは説明付きファイルだけで構成される"
        '
        'ExtractFoldersWithDescribedFilesRadio
        '
        Me.ExtractFoldersWithDescribedFilesRadio.Location = New System.Drawing.Point(28, 126)
        Me.ExtractFoldersWithDescribedFilesRadio.Name = "rb5_3"
        Me.ExtractFoldersWithDescribedFilesRadio.Size = New System.Drawing.Size(400, 24)
        Me.ExtractFoldersWithDescribedFilesRadio.TabIndex = 16
        Me.ExtractFoldersWithDescribedFilesRadio.Tag = "13"
        Me.ExtractFoldersWithDescribedFilesRadio.Text = "説明付きのファイルを持つフォルダを抽出する"
        '
        'ExtractDescribedFoldersRadio
        '
        Me.ExtractDescribedFoldersRadio.Location = New System.Drawing.Point(28, 95)
        Me.ExtractDescribedFoldersRadio.Name = "rb5_2"
        Me.ExtractDescribedFoldersRadio.Size = New System.Drawing.Size(400, 24)
        Me.ExtractDescribedFoldersRadio.TabIndex = 15
        Me.ExtractDescribedFoldersRadio.Tag = "12"
        Me.ExtractDescribedFoldersRadio.Text = "説明付きのフォルダを抽出する"
        '
        'ExtractFoldersWithBothRadio
        '
        Me.ExtractFoldersWithBothRadio.Location = New System.Drawing.Point(28, 64)
        Me.ExtractFoldersWithBothRadio.Name = "rb5_1"
        Me.ExtractFoldersWithBothRadio.Size = New System.Drawing.Size(400, 24)
        Me.ExtractFoldersWithBothRadio.TabIndex = 14
        Me.ExtractFoldersWithBothRadio.Tag = "11"
        Me.ExtractFoldersWithBothRadio.Text = "説明付きのフォルダと説明付きファイルを持つフォルダを抽出する"
        '
        'ExtractHintLabel
        '
        Me.ExtractHintLabel.ForeColor = System.Drawing.Color.Green
        Me.ExtractHintLabel.Location = New System.Drawing.Point(20, 16)
        Me.ExtractHintLabel.Name = "lbl_5"
        Me.ExtractHintLabel.Size = New System.Drawing.Size(424, 40)
        Me.ExtractHintLabel.TabIndex = 13
        Me.ExtractHintLabel.Tag = "0"
        '
        'FileExtractTab
        '
        Me.FileExtractTab.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.FileExtractTab.Controls.Add(Me.ExtractUnregisteredFilesRadio)
        Me.FileExtractTab.Controls.Add(Me.ExtractMissingFilesRadio)
        Me.FileExtractTab.Controls.Add(Me.ExtractUndescribedFilesRadio)
        Me.FileExtractTab.Controls.Add(Me.ExtractDescribedFilesRadio)
        Me.FileExtractTab.Controls.Add(Me.FileExtractHintLabel)
        Me.FileExtractTab.Location = New System.Drawing.Point(4, 21)
        Me.FileExtractTab.Name = "tbpFile"
        Me.FileExtractTab.Size = New System.Drawing.Size(464, 263)
        Me.FileExtractTab.TabIndex = 4
        Me.FileExtractTab.Tag = "6"
        Me.FileExtractTab.Text = "ファイル抽出"
        '
        'ExtractUnregisteredFilesRadio
        '
        Me.ExtractUnregisteredFilesRadio.Location = New System.Drawing.Point(28, 196)
        Me.ExtractUnregisteredFilesRadio.Name = "rb6_4"
        Me.ExtractUnregisteredFilesRadio.Size = New System.Drawing.Size(400, 24)
        Me.ExtractUnregisteredFilesRadio.TabIndex = 13
        Me.ExtractUnregisteredFilesRadio.Tag = "14"
        Me.ExtractUnregisteredFilesRadio.Text = "実在する未登録ファイルを抽出する (登録済みファイルはすべて削除される)"
        '
        'ExtractMissingFilesRadio
        '
        Me.ExtractMissingFilesRadio.Location = New System.Drawing.Point(28, 152)
        Me.ExtractMissingFilesRadio.Name = "rb6_3"
        Me.ExtractMissingFilesRadio.Size = New System.Drawing.Size(400, 24)
        Me.ExtractMissingFilesRadio.TabIndex = 12
        Me.ExtractMissingFilesRadio.Tag = "13"
        Me.ExtractMissingFilesRadio.Text = "実在しないファイルを抽出する"
        '
        'ExtractUndescribedFilesRadio
        '
        Me.ExtractUndescribedFilesRadio.Location = New System.Drawing.Point(28, 108)
        Me.ExtractUndescribedFilesRadio.Name = "rb6_2"
        Me.ExtractUndescribedFilesRadio.Size = New System.Drawing.Size(400, 24)
        Me.ExtractUndescribedFilesRadio.TabIndex = 11
        Me.ExtractUndescribedFilesRadio.Tag = "12"
        Me.ExtractUndescribedFilesRadio.Text = "説明なしファイルを抽出する"
        '
        'ExtractDescribedFilesRadio
        '
        Me.ExtractDescribedFilesRadio.Location = New System.Drawing.Point(28, 64)
        Me.ExtractDescribedFilesRadio.Name = "rb6_1"
        Me.ExtractDescribedFilesRadio.Size = New System.Drawing.Size(400, 24)
        Me.ExtractDescribedFilesRadio.TabIndex = 10
        Me.ExtractDescribedFilesRadio.Tag = "11"
        Me.ExtractDescribedFilesRadio.Text = "説明付きファイルを抽出する"
        '
        'FileExtractHintLabel
        '
        Me.FileExtractHintLabel.ForeColor = System.Drawing.Color.Green
        Me.FileExtractHintLabel.Location = New System.Drawing.Point(20, 16)
        Me.FileExtractHintLabel.Name = "lbl_6"
        Me.FileExtractHintLabel.Size = New System.Drawing.Size(424, 40)
        Me.FileExtractHintLabel.TabIndex = 2
        Me.FileExtractHintLabel.Tag = "0"
        '
        'InfoTextBox
        '
        Me.InfoTextBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.InfoTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InfoTextBox.ForeColor = System.Drawing.Color.Blue
        Me.InfoTextBox.Location = New System.Drawing.Point(9, 25)
        Me.InfoTextBox.Name = "TextBox1"
        Me.InfoTextBox.ReadOnly = True
        Me.InfoTextBox.Size = New System.Drawing.Size(460, 12)
        Me.InfoTextBox.TabIndex = 10
        Me.InfoTextBox.TabStop = False
        Me.InfoTextBox.Text = "?"
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelButton.Location = New System.Drawing.Point(300, 391)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(112, 24)
        Me.CancelButton.TabIndex = 17
        Me.CancelButton.Text = "キャンセル(&C)"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'OutputNewWindowCheck
        '
        Me.OutputNewWindowCheck.ForeColor = System.Drawing.Color.Blue
        Me.OutputNewWindowCheck.Location = New System.Drawing.Point(53, 365)
        Me.OutputNewWindowCheck.Name = "cbNew"
        Me.OutputNewWindowCheck.Size = New System.Drawing.Size(212, 20)
        Me.OutputNewWindowCheck.TabIndex = 14
        Me.OutputNewWindowCheck.Text = "処理結果を新規ウィンドウに出力する"
        '
        'ProtectOneLevelCheck
        '
        Me.ProtectOneLevelCheck.ForeColor = System.Drawing.Color.Red
        Me.ProtectOneLevelCheck.Location = New System.Drawing.Point(53, 339)
        Me.ProtectOneLevelCheck.Name = "cbSK1"
        Me.ProtectOneLevelCheck.Size = New System.Drawing.Size(192, 20)
        Me.ProtectOneLevelCheck.TabIndex = 12
        Me.ProtectOneLevelCheck.Text = "1階層スキップのフォルダを保護する"
        '
        'OneLevelRunButton
        '
        Me.OneLevelRunButton.BackColor = System.Drawing.Color.Teal
        Me.OneLevelRunButton.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.OneLevelRunButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OneLevelRunButton.ForeColor = System.Drawing.Color.White
        Me.OneLevelRunButton.Location = New System.Drawing.Point(188, 391)
        Me.OneLevelRunButton.Name = "btnOneOK"
        Me.OneLevelRunButton.Size = New System.Drawing.Size(112, 24)
        Me.OneLevelRunButton.TabIndex = 16
        Me.OneLevelRunButton.Text = "1階層実行(&O)"
        Me.OneLevelRunButton.UseVisualStyleBackColor = False
        '
        'RunButton
        '
        Me.RunButton.BackColor = System.Drawing.Color.Teal
        Me.RunButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.RunButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.RunButton.ForeColor = System.Drawing.Color.White
        Me.RunButton.Location = New System.Drawing.Point(76, 391)
        Me.RunButton.Name = "btnOK"
        Me.RunButton.Size = New System.Drawing.Size(112, 24)
        Me.RunButton.TabIndex = 15
        Me.RunButton.Text = "実行(&E)"
        Me.RunButton.UseVisualStyleBackColor = False
        '
        'FolderLabel
        '
        Me.FolderLabel.AutoSize = True
        Me.FolderLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FolderLabel.ForeColor = System.Drawing.Color.Blue
        Me.FolderLabel.Location = New System.Drawing.Point(9, 9)
        Me.FolderLabel.Name = "Label1"
        Me.FolderLabel.Size = New System.Drawing.Size(100, 13)
        Me.FolderLabel.TabIndex = 9
        Me.FolderLabel.Text = "変更するフォルダ"
        '
        'ProtectAllLevelsCheck
        '
        Me.ProtectAllLevelsCheck.ForeColor = System.Drawing.Color.Red
        Me.ProtectAllLevelsCheck.Location = New System.Drawing.Point(251, 339)
        Me.ProtectAllLevelsCheck.Name = "cbSKA"
        Me.ProtectAllLevelsCheck.Size = New System.Drawing.Size(233, 20)
        Me.ProtectAllLevelsCheck.TabIndex = 13
        Me.ProtectAllLevelsCheck.Text = "全階層スキップのフォルダを保護する"
        '
        'RenewalDialog
        '
        Me.AcceptButton = Me.RunButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(488, 424)
        Me.Controls.Add(Me.TreeTabs)
        Me.Controls.Add(Me.InfoTextBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OutputNewWindowCheck)
        Me.Controls.Add(Me.ProtectOneLevelCheck)
        Me.Controls.Add(Me.OneLevelRunButton)
        Me.Controls.Add(Me.RunButton)
        Me.Controls.Add(Me.FolderLabel)
        Me.Controls.Add(Me.ProtectAllLevelsCheck)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRenewal"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ノードのツリーの構成を変更"
        Me.TreeTabs.ResumeLayout(False)
        Me.AddTab.ResumeLayout(False)
        Me.RenewTab.ResumeLayout(False)
        Me.DeleteTab.ResumeLayout(False)
        Me.NewTab.ResumeLayout(False)
        Me.FileRenewTab.ResumeLayout(False)
        Me.FileDeleteTab.ResumeLayout(False)
        Me.FolderExtractTab.ResumeLayout(False)
        Me.FileExtractTab.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents KeepNotedFilesCheck As System.Windows.Forms.CheckBox
    Friend WithEvents TreeTabs As System.Windows.Forms.TabControl
    Friend WithEvents AddTab As System.Windows.Forms.TabPage
    Friend WithEvents AddFoldersAndFilesFlatRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AddFoldersAndFilesTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AddFoldersFlatRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AddFoldersTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AddFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AddHintLabel As System.Windows.Forms.Label
    Friend WithEvents RenewTab As System.Windows.Forms.TabPage
    Friend WithEvents RenewSingleLevelTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RenewExistingFoldersOnlyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RenewSortNodesCheck As System.Windows.Forms.CheckBox
    Friend WithEvents RenewFoldersAndFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RenewFoldersAndFilesTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RenewFoldersRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RenewFoldersTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RenewFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RenewHintLabel As System.Windows.Forms.Label
    Friend WithEvents DeleteTab As System.Windows.Forms.TabPage
    Friend WithEvents DeleteAllRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteTreeOfRegisteredRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteAllFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteNonexistentRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteNonexistentFoldersRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteNonexistentFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteHintLabel As System.Windows.Forms.Label
    Friend WithEvents NewTab As System.Windows.Forms.TabPage
    Friend WithEvents NewSingleLevelTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NewFoldersOnlyTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NewFilesOnlyTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NewFoldersAndFilesTreeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NewFoldersOnlyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NewSingleNodeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NewHintLabel As System.Windows.Forms.Label
    Friend WithEvents FileRenewTab As System.Windows.Forms.TabPage
    Friend WithEvents FileRenewAddDeleteSortRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileRenewLimitDescribedCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FileRenewAppendRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileRenewRemoveMissingRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileRenewAddUnregisteredRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileRenewHintLabel As System.Windows.Forms.Label
    Friend WithEvents FileDeleteTab As System.Windows.Forms.TabPage
    Friend WithEvents FileDeleteAllFoldersCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FileDeleteSkipDescribedCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FileDeleteAllRegisteredRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileDeleteDescribedRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileDeleteUndescribedRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileDeleteMissingRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileDeleteHintLabel As System.Windows.Forms.Label
    Friend WithEvents FolderExtractTab As System.Windows.Forms.TabPage
    Friend WithEvents ExtractNoSubfolderCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExtractDescribedFilesOnlyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExtractDescribedFoldersOnlyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExtractFoldersWithDescribedFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExtractDescribedFoldersRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExtractFoldersWithBothRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExtractHintLabel As System.Windows.Forms.Label
    Friend WithEvents FileExtractTab As System.Windows.Forms.TabPage
    Friend WithEvents ExtractUnregisteredFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExtractMissingFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExtractUndescribedFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExtractDescribedFilesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FileExtractHintLabel As System.Windows.Forms.Label
    Friend WithEvents InfoTextBox As System.Windows.Forms.TextBox
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OutputNewWindowCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ProtectOneLevelCheck As System.Windows.Forms.CheckBox
    Friend WithEvents OneLevelRunButton As System.Windows.Forms.Button
    Friend WithEvents RunButton As System.Windows.Forms.Button
    Friend WithEvents FolderLabel As System.Windows.Forms.Label
    Friend WithEvents ProtectAllLevelsCheck As System.Windows.Forms.CheckBox
End Class
