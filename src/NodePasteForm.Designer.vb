<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class NodePasteForm
	Inherits System.Windows.Forms.Form

	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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

	' メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	' 変更するには、Windows フォーム デザイナを使用して行ってください。  
	' コード エディタを使って変更しないでください。
	Friend WithEvents CurrentPathLabel As System.Windows.Forms.Label
	Friend WithEvents RootPathLabel As System.Windows.Forms.Label
	Friend WithEvents CurrentPathTextBox As System.Windows.Forms.TextBox
	Friend WithEvents RootPathTextBox As System.Windows.Forms.TextBox
	Friend WithEvents ModifyGroupBox As System.Windows.Forms.GroupBox
	Friend WithEvents ChildPositionRadio As System.Windows.Forms.RadioButton
	Friend WithEvents SiblingPositionRadio As System.Windows.Forms.RadioButton
	Friend WithEvents SamePathRadio As System.Windows.Forms.RadioButton
	Friend WithEvents NewNameTextBox As System.Windows.Forms.TextBox
	Friend WithEvents ResetButton As System.Windows.Forms.Button
	Friend WithEvents NewNameLabel As System.Windows.Forms.Label
	Friend WithEvents PasteButton As System.Windows.Forms.Button
	Friend WithEvents FullPathButton As System.Windows.Forms.Button
	Friend WithEvents CancelActionButton As System.Windows.Forms.Button
	Friend WithEvents TargetPathTextBox As System.Windows.Forms.TextBox
	Friend WithEvents TargetLabel As System.Windows.Forms.Label
	Friend WithEvents SetButton As System.Windows.Forms.Button
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.CurrentPathLabel = New System.Windows.Forms.Label
		Me.RootPathLabel = New System.Windows.Forms.Label
		Me.CurrentPathTextBox = New System.Windows.Forms.TextBox
		Me.RootPathTextBox = New System.Windows.Forms.TextBox
		Me.ModifyGroupBox = New System.Windows.Forms.GroupBox
		Me.SetButton = New System.Windows.Forms.Button
		Me.NewNameLabel = New System.Windows.Forms.Label
		Me.ResetButton = New System.Windows.Forms.Button
		Me.NewNameTextBox = New System.Windows.Forms.TextBox
		Me.ChildPositionRadio = New System.Windows.Forms.RadioButton
		Me.SiblingPositionRadio = New System.Windows.Forms.RadioButton
		Me.SamePathRadio = New System.Windows.Forms.RadioButton
		Me.PasteButton = New System.Windows.Forms.Button
		Me.FullPathButton = New System.Windows.Forms.Button
		Me.CancelActionButton = New System.Windows.Forms.Button
		Me.TargetPathTextBox = New System.Windows.Forms.TextBox
		Me.TargetLabel = New System.Windows.Forms.Label
		Me.ModifyGroupBox.SuspendLayout()
		Me.SuspendLayout()
		'
		'CurrentPathLabel
		'
		Me.CurrentPathLabel.AutoSize = True
		Me.CurrentPathLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.CurrentPathLabel.Location = New System.Drawing.Point(12, 14)
		Me.CurrentPathLabel.Name = "Label1"
		Me.CurrentPathLabel.Size = New System.Drawing.Size(199, 12)
		Me.CurrentPathLabel.TabIndex = 0
		Me.CurrentPathLabel.Text = "現在の選択ノードのフルパス(カレントパス)"
		'
		'RootPathLabel
		'
		Me.RootPathLabel.AutoSize = True
		Me.RootPathLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.RootPathLabel.Location = New System.Drawing.Point(11, 55)
		Me.RootPathLabel.Name = "Label2"
		Me.RootPathLabel.Size = New System.Drawing.Size(301, 12)
		Me.RootPathLabel.TabIndex = 2
		Me.RootPathLabel.Text = "クリップボードにコピーされているルートノードのフルパス(追加パス)"
		'
		'CurrentPathTextBox
		'
		Me.CurrentPathTextBox.BackColor = System.Drawing.Color.PaleGoldenrod
		Me.CurrentPathTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.CurrentPathTextBox.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.CurrentPathTextBox.ForeColor = System.Drawing.Color.Blue
		Me.CurrentPathTextBox.Location = New System.Drawing.Point(14, 29)
		Me.CurrentPathTextBox.Name = "txtCurrent"
		Me.CurrentPathTextBox.ReadOnly = True
		Me.CurrentPathTextBox.Size = New System.Drawing.Size(453, 12)
		Me.CurrentPathTextBox.TabIndex = 1
		Me.CurrentPathTextBox.TabStop = False
		'
		'RootPathTextBox
		'
		Me.RootPathTextBox.BackColor = System.Drawing.Color.PaleGoldenrod
		Me.RootPathTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.RootPathTextBox.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.RootPathTextBox.ForeColor = System.Drawing.Color.Blue
		Me.RootPathTextBox.Location = New System.Drawing.Point(15, 72)
		Me.RootPathTextBox.Name = "txtRoot"
		Me.RootPathTextBox.ReadOnly = True
		Me.RootPathTextBox.Size = New System.Drawing.Size(453, 12)
		Me.RootPathTextBox.TabIndex = 3
		Me.RootPathTextBox.TabStop = False
		'
		'ModifyGroupBox
		'
		Me.ModifyGroupBox.Controls.Add(Me.SetButton)
		Me.ModifyGroupBox.Controls.Add(Me.NewNameLabel)
		Me.ModifyGroupBox.Controls.Add(Me.ResetButton)
		Me.ModifyGroupBox.Controls.Add(Me.NewNameTextBox)
		Me.ModifyGroupBox.Controls.Add(Me.ChildPositionRadio)
		Me.ModifyGroupBox.Controls.Add(Me.SiblingPositionRadio)
		Me.ModifyGroupBox.Controls.Add(Me.SamePathRadio)
		Me.ModifyGroupBox.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.ModifyGroupBox.Location = New System.Drawing.Point(24, 144)
		Me.ModifyGroupBox.Name = "GroupBox1"
		Me.ModifyGroupBox.Size = New System.Drawing.Size(431, 126)
		Me.ModifyGroupBox.TabIndex = 6
		Me.ModifyGroupBox.TabStop = False
		Me.ModifyGroupBox.Text = "クリップボードにコピーされているルートノードのフルパスの変更(&F)"
		'
		'SetButton
		'
		Me.SetButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.SetButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.SetButton.Location = New System.Drawing.Point(292, 40)
		Me.SetButton.Name = "btnSet"
		Me.SetButton.Size = New System.Drawing.Size(118, 23)
		Me.SetButton.TabIndex = 5
		Me.SetButton.Text = "フォルダ名変更(&N)"
		Me.SetButton.UseVisualStyleBackColor = False
		'
		'NewNameLabel
		'
		Me.NewNameLabel.AutoSize = True
		Me.NewNameLabel.Location = New System.Drawing.Point(10, 96)
		Me.NewNameLabel.Name = "Label4"
		Me.NewNameLabel.Size = New System.Drawing.Size(114, 12)
		Me.NewNameLabel.TabIndex = 3
		Me.NewNameLabel.Text = "変更後のフォルダ名(&G)"
		'
		'ResetButton
		'
		Me.ResetButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.ResetButton.Location = New System.Drawing.Point(292, 63)
		Me.ResetButton.Name = "btnReset"
		Me.ResetButton.Size = New System.Drawing.Size(118, 23)
		Me.ResetButton.TabIndex = 6
		Me.ResetButton.Text = "リセット(&R)"
		Me.ResetButton.UseVisualStyleBackColor = False
		'
		'NewNameTextBox
		'
		Me.NewNameTextBox.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.NewNameTextBox.Location = New System.Drawing.Point(124, 90)
		Me.NewNameTextBox.Name = "txtName"
		Me.NewNameTextBox.Size = New System.Drawing.Size(286, 23)
		Me.NewNameTextBox.TabIndex = 4
		'
		'ChildPositionRadio
		'
		Me.ChildPositionRadio.AutoSize = True
		Me.ChildPositionRadio.Location = New System.Drawing.Point(37, 66)
		Me.ChildPositionRadio.Name = "Rbtn2"
		Me.ChildPositionRadio.Size = New System.Drawing.Size(236, 16)
		Me.ChildPositionRadio.TabIndex = 2
		Me.ChildPositionRadio.TabStop = True
		Me.ChildPositionRadio.Text = "カレントパスの子フォルダの位置に配置する(&B)"
		Me.ChildPositionRadio.UseVisualStyleBackColor = True
		'
		'SiblingPositionRadio
		'
		Me.SiblingPositionRadio.AutoSize = True
		Me.SiblingPositionRadio.Location = New System.Drawing.Point(37, 44)
		Me.SiblingPositionRadio.Name = "Rbtn1"
		Me.SiblingPositionRadio.Size = New System.Drawing.Size(234, 16)
		Me.SiblingPositionRadio.TabIndex = 1
		Me.SiblingPositionRadio.TabStop = True
		Me.SiblingPositionRadio.Text = "カレントパスと兄弟関係の位置に配置する(&S)"
		Me.SiblingPositionRadio.UseVisualStyleBackColor = True
		'
		'SamePathRadio
		'
		Me.SamePathRadio.AutoSize = True
		Me.SamePathRadio.Location = New System.Drawing.Point(37, 22)
		Me.SamePathRadio.Name = "Rbtn0"
		Me.SamePathRadio.Size = New System.Drawing.Size(150, 16)
		Me.SamePathRadio.TabIndex = 0
		Me.SamePathRadio.TabStop = True
		Me.SamePathRadio.Text = "カレントパスと同じにする(&D)"
		Me.SamePathRadio.UseVisualStyleBackColor = True
		'
		'PasteButton
		'
		Me.PasteButton.BackColor = System.Drawing.Color.Teal
		Me.PasteButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.PasteButton.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.PasteButton.ForeColor = System.Drawing.Color.White
		Me.PasteButton.Location = New System.Drawing.Point(63, 284)
		Me.PasteButton.Name = "btn0"
		Me.PasteButton.Size = New System.Drawing.Size(359, 24)
		Me.PasteButton.TabIndex = 7
		Me.PasteButton.Text = "貼り付け位置の指定にしたがって貼り付けを実行(&A)"
		Me.PasteButton.UseVisualStyleBackColor = False
		'
		'FullPathButton
		'
		Me.FullPathButton.BackColor = System.Drawing.Color.Teal
		Me.FullPathButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.FullPathButton.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.FullPathButton.ForeColor = System.Drawing.Color.White
		Me.FullPathButton.Location = New System.Drawing.Point(63, 308)
		Me.FullPathButton.Name = "btn1"
		Me.FullPathButton.Size = New System.Drawing.Size(359, 24)
		Me.FullPathButton.TabIndex = 8
		Me.FullPathButton.Text = "クリップボードのパスを貼り付け位置にしたがったフルパスに変更(&W)"
		Me.FullPathButton.UseVisualStyleBackColor = False
		'
		'CancelActionButton
		'
		Me.CancelActionButton.BackColor = System.Drawing.Color.Yellow
		Me.CancelActionButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CancelActionButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.CancelActionButton.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.CancelActionButton.Location = New System.Drawing.Point(63, 332)
		Me.CancelActionButton.Name = "btn2"
		Me.CancelActionButton.Size = New System.Drawing.Size(359, 24)
		Me.CancelActionButton.TabIndex = 9
		Me.CancelActionButton.Text = "キャンセル(&C)"
		Me.CancelActionButton.UseVisualStyleBackColor = False
		'
		'TargetPathTextBox
		'
		Me.TargetPathTextBox.BackColor = System.Drawing.Color.PaleGoldenrod
		Me.TargetPathTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.TargetPathTextBox.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.TargetPathTextBox.ForeColor = System.Drawing.Color.Blue
		Me.TargetPathTextBox.Location = New System.Drawing.Point(16, 112)
		Me.TargetPathTextBox.Name = "txtTarget"
		Me.TargetPathTextBox.ReadOnly = True
		Me.TargetPathTextBox.Size = New System.Drawing.Size(453, 12)
		Me.TargetPathTextBox.TabIndex = 5
		Me.TargetPathTextBox.TabStop = False
		'
		'TargetLabel
		'
		Me.TargetLabel.AutoSize = True
		Me.TargetLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.TargetLabel.Location = New System.Drawing.Point(14, 96)
		Me.TargetLabel.Name = "Label3"
		Me.TargetLabel.Size = New System.Drawing.Size(164, 12)
		Me.TargetLabel.TabIndex = 4
		Me.TargetLabel.Text = "変更後のクリップボードの配置パス"
		'
		'NodePasteForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.PaleGoldenrod
		Me.CancelButton = Me.CancelActionButton
		Me.ClientSize = New System.Drawing.Size(478, 370)
		Me.Controls.Add(Me.TargetPathTextBox)
		Me.Controls.Add(Me.TargetLabel)
		Me.Controls.Add(Me.CancelActionButton)
		Me.Controls.Add(Me.FullPathButton)
		Me.Controls.Add(Me.PasteButton)
		Me.Controls.Add(Me.ModifyGroupBox)
		Me.Controls.Add(Me.RootPathTextBox)
		Me.Controls.Add(Me.CurrentPathTextBox)
		Me.Controls.Add(Me.RootPathLabel)
		Me.Controls.Add(Me.CurrentPathLabel)
		Me.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmChPaste"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "選択ノードの位置に貼り付け"
		Me.ModifyGroupBox.ResumeLayout(False)
		Me.ModifyGroupBox.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
