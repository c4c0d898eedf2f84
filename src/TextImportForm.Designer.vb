<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextImportForm
	Inherits System.Windows.Forms.Form

	'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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
		Me.LocationCombo = New System.Windows.Forms.ComboBox
		Me.TypeCombo = New System.Windows.Forms.ComboBox
		Me.TypeLabel = New System.Windows.Forms.Label
		Me.LocationLabel = New System.Windows.Forms.Label
		Me.AppendChildButton = New System.Windows.Forms.Button
		Me.MergeButton = New System.Windows.Forms.Button
		Me.DismissButton = New System.Windows.Forms.Button
		Me.MainLabel = New System.Windows.Forms.Label
		Me.PlacementLabel = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'LocationCombo
		'
		Me.LocationCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.LocationCombo.Location = New System.Drawing.Point(174, 38)
		Me.LocationCombo.MaxDropDownItems = 25
		Me.LocationCombo.Name = "cmbF"
		Me.LocationCombo.Size = New System.Drawing.Size(236, 21)
		Me.LocationCombo.TabIndex = 3
		'
		'TypeCombo
		'
		Me.TypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.TypeCombo.Location = New System.Drawing.Point(174, 12)
		Me.TypeCombo.MaxDropDownItems = 25
		Me.TypeCombo.Name = "cmbT"
		Me.TypeCombo.Size = New System.Drawing.Size(236, 21)
		Me.TypeCombo.TabIndex = 1
		'
		'TypeLabel
		'
		Me.TypeLabel.AutoSize = True
		Me.TypeLabel.Location = New System.Drawing.Point(8, 16)
		Me.TypeLabel.Name = "lblT"
		Me.TypeLabel.Size = New System.Drawing.Size(152, 13)
		Me.TypeLabel.TabIndex = 0
		Me.TypeLabel.Text = "(&1) 読み込むテキストの種類"
		'
		'LocationLabel
		'
		Me.LocationLabel.AutoSize = True
		Me.LocationLabel.Location = New System.Drawing.Point(8, 42)
		Me.LocationLabel.Name = "lblF"
		Me.LocationLabel.Size = New System.Drawing.Size(124, 13)
		Me.LocationLabel.TabIndex = 2
		Me.LocationLabel.Text = "(&2) テキストがある場所"
		'
		'AppendChildButton
		'
		Me.AppendChildButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.AppendChildButton.Location = New System.Drawing.Point(6, 108)
		Me.AppendChildButton.Name = "btn1"
		Me.AppendChildButton.Size = New System.Drawing.Size(404, 25)
		Me.AppendChildButton.TabIndex = 6
		Me.AppendChildButton.Text = "選択ノードに新規の子ノードを追加した後に、このノードの下に配置する"
		Me.AppendChildButton.UseVisualStyleBackColor = False
		'
		'MergeButton
		'
		Me.MergeButton.Location = New System.Drawing.Point(6, 134)
		Me.MergeButton.Name = "btn2"
		Me.MergeButton.Size = New System.Drawing.Size(404, 25)
		Me.MergeButton.TabIndex = 7
		Me.MergeButton.Text = "選択ノードに新規の子ノードを追加しないで、直下にあるノードと結合する"
		Me.MergeButton.UseVisualStyleBackColor = False
		'
		'DismissButton
		'
		Me.DismissButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.DismissButton.Location = New System.Drawing.Point(6, 160)
		Me.DismissButton.Name = "btn0"
		Me.DismissButton.Size = New System.Drawing.Size(404, 25)
		Me.DismissButton.TabIndex = 8
		Me.DismissButton.Text = "キャンセル"
		Me.DismissButton.UseVisualStyleBackColor = False
		'
		'MainLabel
		'
		Me.MainLabel.AutoSize = True
		Me.MainLabel.ForeColor = System.Drawing.Color.Green
		Me.MainLabel.Location = New System.Drawing.Point(8, 68)
		Me.MainLabel.Name = "lblMain"
		Me.MainLabel.Size = New System.Drawing.Size(334, 13)
		Me.MainLabel.TabIndex = 4
		Me.MainLabel.Text = "(&3) テキストから取り込んだノードを選択ノードの下に配置します。"
		'
		'PlacementLabel
		'
		Me.PlacementLabel.AutoSize = True
		Me.PlacementLabel.ForeColor = System.Drawing.Color.Green
		Me.PlacementLabel.Location = New System.Drawing.Point(8, 84)
		Me.PlacementLabel.Name = "Label1"
		Me.PlacementLabel.Size = New System.Drawing.Size(156, 13)
		Me.PlacementLabel.TabIndex = 5
		Me.PlacementLabel.Text = "     どのように配置しますか？"
		'
		'frmInport
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.PaleGoldenrod
		Me.CancelButton = Me.DismissButton
		Me.ClientSize = New System.Drawing.Size(417, 192)
		Me.Controls.Add(Me.PlacementLabel)
		Me.Controls.Add(Me.MainLabel)
		Me.Controls.Add(Me.DismissButton)
		Me.Controls.Add(Me.MergeButton)
		Me.Controls.Add(Me.AppendChildButton)
		Me.Controls.Add(Me.LocationLabel)
		Me.Controls.Add(Me.TypeLabel)
		Me.Controls.Add(Me.TypeCombo)
		Me.Controls.Add(Me.LocationCombo)
		Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmInport"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "テキストデータをインポートする"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents LocationCombo As System.Windows.Forms.ComboBox
	Friend WithEvents TypeCombo As System.Windows.Forms.ComboBox
	Friend WithEvents TypeLabel As System.Windows.Forms.Label
	Friend WithEvents LocationLabel As System.Windows.Forms.Label
	Friend WithEvents AppendChildButton As System.Windows.Forms.Button
	Friend WithEvents MergeButton As System.Windows.Forms.Button
	Friend WithEvents DismissButton As System.Windows.Forms.Button
	Friend WithEvents MainLabel As System.Windows.Forms.Label
	Friend WithEvents PlacementLabel As System.Windows.Forms.Label
End Class
