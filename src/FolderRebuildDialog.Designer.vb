<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FolderRebuildDialog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub

#Region " Windows フォーム デザイナで生成されたコード "

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.RangeCombo = New System.Windows.Forms.ComboBox
        Me.SortCombo = New System.Windows.Forms.ComboBox
        Me.ConnectButton = New System.Windows.Forms.Button
        Me.TailButton = New System.Windows.Forms.Button
        Me.TopButton = New System.Windows.Forms.Button
        Me.SortButton = New System.Windows.Forms.Button
        Me.ResetButton = New System.Windows.Forms.Button
        Me.NonSelectButton = New System.Windows.Forms.Button
        Me.HighlightLabel = New System.Windows.Forms.Label
        Me.AbortButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.AddAllButton = New System.Windows.Forms.Button
        Me.DelAllButton = New System.Windows.Forms.Button
        Me.AddButton = New System.Windows.Forms.Button
        Me.DelButton = New System.Windows.Forms.Button
        Me.DownButton = New System.Windows.Forms.Button
        Me.UpButton = New System.Windows.Forms.Button
        Me.RegisterLabel = New System.Windows.Forms.Label
        Me.RemoveLabel = New System.Windows.Forms.Label
        Me.RegisterList = New System.Windows.Forms.ListBox
        Me.RemoveList = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        'RangeCombo
        Me.RangeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RangeCombo.DropDownWidth = 96
        Me.RangeCombo.Items.AddRange(New Object() {"すべての範囲", "選択された範囲"})
        Me.RangeCombo.Location = New System.Drawing.Point(217, 309)
        Me.RangeCombo.Name = "cmb2"
        Me.RangeCombo.Size = New System.Drawing.Size(102, 20)
        Me.RangeCombo.TabIndex = 38
        'SortCombo
        Me.SortCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SortCombo.DropDownWidth = 96
        Me.SortCombo.Items.AddRange(New Object() {"名前 昇順", "アイコン 昇順", "アイコン 降順", "更新日時 昇順", "更新日時 降順", "作成日時 昇順", "作成日時 降順"})
        Me.SortCombo.Location = New System.Drawing.Point(217, 289)
        Me.SortCombo.MaxDropDownItems = 10
        Me.SortCombo.Name = "cmb1"
        Me.SortCombo.Size = New System.Drawing.Size(102, 20)
        Me.SortCombo.TabIndex = 37
        'ConnectButton
        Me.ConnectButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.ConnectButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ConnectButton.Location = New System.Drawing.Point(219, 236)
        Me.ConnectButton.Name = "btnConn"
        Me.ConnectButton.Size = New System.Drawing.Size(96, 22)
        Me.ConnectButton.TabIndex = 35
        Me.ConnectButton.Text = "隣接させる(&3)"
        Me.ConnectButton.UseVisualStyleBackColor = False
        'TailButton
        Me.TailButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.TailButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TailButton.Location = New System.Drawing.Point(219, 216)
        Me.TailButton.Name = "btnTail"
        Me.TailButton.Size = New System.Drawing.Size(96, 22)
        Me.TailButton.TabIndex = 34
        Me.TailButton.Text = "末尾へ(&2)"
        Me.TailButton.UseVisualStyleBackColor = False
        'TopButton
        Me.TopButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.TopButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TopButton.Location = New System.Drawing.Point(219, 196)
        Me.TopButton.Name = "btnTop"
        Me.TopButton.Size = New System.Drawing.Size(96, 22)
        Me.TopButton.TabIndex = 33
        Me.TopButton.Text = "先頭へ(&1)"
        Me.TopButton.UseVisualStyleBackColor = False
        'SortButton
        Me.SortButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.SortButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SortButton.Location = New System.Drawing.Point(219, 267)
        Me.SortButton.Name = "btnSort"
        Me.SortButton.Size = New System.Drawing.Size(96, 22)
        Me.SortButton.TabIndex = 36
        Me.SortButton.Text = "整列(&S)"
        Me.SortButton.UseVisualStyleBackColor = False
        'ResetButton
        Me.ResetButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.ResetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ResetButton.Location = New System.Drawing.Point(219, 329)
        Me.ResetButton.Name = "btnReset"
        Me.ResetButton.Size = New System.Drawing.Size(96, 22)
        Me.ResetButton.TabIndex = 39
        Me.ResetButton.Text = "リセット(&R)"
        Me.ResetButton.UseVisualStyleBackColor = False
        'NonSelectButton
        Me.NonSelectButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.NonSelectButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.NonSelectButton.Location = New System.Drawing.Point(219, 45)
        Me.NonSelectButton.Name = "btnNonDel"
        Me.NonSelectButton.Size = New System.Drawing.Size(96, 22)
        Me.NonSelectButton.TabIndex = 27
        Me.NonSelectButton.Text = "<非選択(&K)"
        Me.NonSelectButton.UseVisualStyleBackColor = False
        'HighlightLabel
        Me.HighlightLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.HighlightLabel.ForeColor = System.Drawing.Color.Blue
        Me.HighlightLabel.Location = New System.Drawing.Point(7, 5)
        Me.HighlightLabel.Name = "Label3"
        Me.HighlightLabel.Size = New System.Drawing.Size(520, 16)
        Me.HighlightLabel.TabIndex = 21
        Me.HighlightLabel.Text = "Label3"
        Me.HighlightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'AbortButton
        Me.AbortButton.BackColor = System.Drawing.Color.Yellow
        Me.AbortButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AbortButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AbortButton.Location = New System.Drawing.Point(219, 379)
        Me.AbortButton.Name = "btnCancel"
        Me.AbortButton.Size = New System.Drawing.Size(96, 22)
        Me.AbortButton.TabIndex = 41
        Me.AbortButton.Text = "キャンセル(&C)"
        Me.AbortButton.UseVisualStyleBackColor = False
        'OkButton
        Me.OkButton.BackColor = System.Drawing.Color.Teal
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OkButton.ForeColor = System.Drawing.Color.White
        Me.OkButton.Location = New System.Drawing.Point(219, 357)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(96, 22)
        Me.OkButton.TabIndex = 40
        Me.OkButton.Text = "登録実行(&E)"
        Me.OkButton.UseVisualStyleBackColor = False
        'AddAllButton
        Me.AddAllButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.AddAllButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddAllButton.Location = New System.Drawing.Point(219, 115)
        Me.AddAllButton.Name = "btnAddAll"
        Me.AddAllButton.Size = New System.Drawing.Size(96, 22)
        Me.AddAllButton.TabIndex = 30
        Me.AddAllButton.Text = "全部>>(&M)"
        Me.AddAllButton.UseVisualStyleBackColor = False
        'DelAllButton
        Me.DelAllButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.DelAllButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DelAllButton.Location = New System.Drawing.Point(219, 65)
        Me.DelAllButton.Name = "btnDelAll"
        Me.DelAllButton.Size = New System.Drawing.Size(96, 22)
        Me.DelAllButton.TabIndex = 28
        Me.DelAllButton.Text = "<<全部(&L)"
        Me.DelAllButton.UseVisualStyleBackColor = False
        'AddButton
        Me.AddButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.AddButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddButton.Location = New System.Drawing.Point(219, 95)
        Me.AddButton.Name = "btnADD"
        Me.AddButton.Size = New System.Drawing.Size(96, 22)
        Me.AddButton.TabIndex = 29
        Me.AddButton.Text = "選択>(&N)"
        Me.AddButton.UseVisualStyleBackColor = False
        'DelButton
        Me.DelButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.DelButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DelButton.Location = New System.Drawing.Point(219, 25)
        Me.DelButton.Name = "btnDel"
        Me.DelButton.Size = New System.Drawing.Size(96, 22)
        Me.DelButton.TabIndex = 26
        Me.DelButton.Text = "<選択(&J)"
        Me.DelButton.UseVisualStyleBackColor = False
        'DownButton
        Me.DownButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.DownButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DownButton.Location = New System.Drawing.Point(219, 165)
        Me.DownButton.Name = "btnDown"
        Me.DownButton.Size = New System.Drawing.Size(96, 22)
        Me.DownButton.TabIndex = 32
        Me.DownButton.Text = "下へ(&9)"
        Me.DownButton.UseVisualStyleBackColor = False
        'UpButton
        Me.UpButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.UpButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UpButton.Location = New System.Drawing.Point(219, 145)
        Me.UpButton.Name = "btnUp"
        Me.UpButton.Size = New System.Drawing.Size(96, 22)
        Me.UpButton.TabIndex = 31
        Me.UpButton.Text = "上へ(&8)"
        Me.UpButton.UseVisualStyleBackColor = False
        'RegisterLabel
        Me.RegisterLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RegisterLabel.ForeColor = System.Drawing.Color.Black
        Me.RegisterLabel.Location = New System.Drawing.Point(319, 21)
        Me.RegisterLabel.Name = "Label2"
        Me.RegisterLabel.Size = New System.Drawing.Size(200, 16)
        Me.RegisterLabel.TabIndex = 22
        Me.RegisterLabel.Text = "&P: 登録するフォルダ"
        Me.RegisterLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'RemoveLabel
        Me.RemoveLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RemoveLabel.ForeColor = System.Drawing.Color.Black
        Me.RemoveLabel.Location = New System.Drawing.Point(7, 21)
        Me.RemoveLabel.Name = "Label1"
        Me.RemoveLabel.Size = New System.Drawing.Size(208, 16)
        Me.RemoveLabel.TabIndex = 24
        Me.RemoveLabel.Text = "&O: 削除するフォルダ"
        Me.RemoveLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'RegisterList
        Me.RegisterList.AllowDrop = True
        Me.RegisterList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.RegisterList.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RegisterList.ItemHeight = 18
        Me.RegisterList.Location = New System.Drawing.Point(319, 37)
        Me.RegisterList.Name = "ListBoxA"
        Me.RegisterList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.RegisterList.Size = New System.Drawing.Size(208, 364)
        Me.RegisterList.TabIndex = 23
        'RemoveList
        Me.RemoveList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.RemoveList.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RemoveList.ItemHeight = 18
        Me.RemoveList.Location = New System.Drawing.Point(7, 37)
        Me.RemoveList.Name = "ListBoxB"
        Me.RemoveList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.RemoveList.Size = New System.Drawing.Size(208, 364)
        Me.RemoveList.TabIndex = 25
        'frmComposition
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.CancelButton = Me.AbortButton
        Me.ClientSize = New System.Drawing.Size(534, 406)
        Me.Controls.Add(Me.RangeCombo)
        Me.Controls.Add(Me.SortCombo)
        Me.Controls.Add(Me.ConnectButton)
        Me.Controls.Add(Me.TailButton)
        Me.Controls.Add(Me.TopButton)
        Me.Controls.Add(Me.SortButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.NonSelectButton)
        Me.Controls.Add(Me.HighlightLabel)
        Me.Controls.Add(Me.AbortButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.AddAllButton)
        Me.Controls.Add(Me.DelAllButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.DelButton)
        Me.Controls.Add(Me.DownButton)
        Me.Controls.Add(Me.UpButton)
        Me.Controls.Add(Me.RegisterLabel)
        Me.Controls.Add(Me.RemoveLabel)
        Me.Controls.Add(Me.RegisterList)
        Me.Controls.Add(Me.RemoveList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmComposition"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "リストビューのフォルダの再構築"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RangeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents SortCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ConnectButton As System.Windows.Forms.Button
    Friend WithEvents TailButton As System.Windows.Forms.Button
    Friend WithEvents TopButton As System.Windows.Forms.Button
    Friend WithEvents SortButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents NonSelectButton As System.Windows.Forms.Button
    Friend WithEvents HighlightLabel As System.Windows.Forms.Label
    Friend WithEvents AbortButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents AddAllButton As System.Windows.Forms.Button
    Friend WithEvents DelAllButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents DelButton As System.Windows.Forms.Button
    Friend WithEvents DownButton As System.Windows.Forms.Button
    Friend WithEvents UpButton As System.Windows.Forms.Button
    Friend WithEvents RegisterLabel As System.Windows.Forms.Label
    Friend WithEvents RemoveLabel As System.Windows.Forms.Label
    Friend WithEvents RegisterList As System.Windows.Forms.ListBox
    Friend WithEvents RemoveList As System.Windows.Forms.ListBox

#End Region

End Class
