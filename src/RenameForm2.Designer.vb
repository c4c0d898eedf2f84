<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RenameForm2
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
        Me.TitleBox = New System.Windows.Forms.TextBox
        Me.CancelButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.InfoBox = New System.Windows.Forms.TextBox
        Me.FolderLabel = New System.Windows.Forms.Label
        Me.SymbolButton0 = New System.Windows.Forms.Button
        Me.SymbolButton1 = New System.Windows.Forms.Button
        Me.SymbolButton2 = New System.Windows.Forms.Button
        Me.SymbolButton3 = New System.Windows.Forms.Button
        Me.SymbolButton4 = New System.Windows.Forms.Button
        Me.SymbolButton5 = New System.Windows.Forms.Button
        Me.SymbolButton6 = New System.Windows.Forms.Button
        Me.SymbolButton7 = New System.Windows.Forms.Button
        Me.SymbolButton8 = New System.Windows.Forms.Button
        Me.SymbolButton9 = New System.Windows.Forms.Button
        Me.SymbolButtonA = New System.Windows.Forms.Button
        Me.SymbolButtonB = New System.Windows.Forms.Button
        Me.SymbolButtonC = New System.Windows.Forms.Button
        Me.SymbolButtonD = New System.Windows.Forms.Button
        Me.SymbolButtonE = New System.Windows.Forms.Button
        Me.SymbolButtonF = New System.Windows.Forms.Button
        Me.LetterLabelA = New System.Windows.Forms.Label
        Me.LetterLabelB = New System.Windows.Forms.Label
        Me.LetterLabelC = New System.Windows.Forms.Label
        Me.LetterLabelD = New System.Windows.Forms.Label
        Me.LetterLabelE = New System.Windows.Forms.Label
        Me.LetterLabelF = New System.Windows.Forms.Label
        Me.LetterLabelG = New System.Windows.Forms.Label
        Me.LetterLabelH = New System.Windows.Forms.Label
        Me.LetterLabelI = New System.Windows.Forms.Label
        Me.LetterLabelJ = New System.Windows.Forms.Label
        Me.LetterLabelK = New System.Windows.Forms.Label
        Me.LetterLabelL = New System.Windows.Forms.Label
        Me.LetterLabelM = New System.Windows.Forms.Label
        Me.LetterLabelN = New System.Windows.Forms.Label
        Me.LetterLabelO = New System.Windows.Forms.Label
        Me.LetterLabelP = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TitleBox
        '
        Me.TitleBox.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TitleBox.Location = New System.Drawing.Point(12, 80)
        Me.TitleBox.Name = "tbTitle"
        Me.TitleBox.Size = New System.Drawing.Size(454, 22)
        Me.TitleBox.TabIndex = 3
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.Color.Yellow
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CancelButton.Location = New System.Drawing.Point(232, 164)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(112, 24)
        Me.CancelButton.TabIndex = 5
        Me.CancelButton.Text = "キャンセル"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.Color.Teal
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.OkButton.ForeColor = System.Drawing.Color.White
        Me.OkButton.Location = New System.Drawing.Point(120, 164)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(112, 24)
        Me.OkButton.TabIndex = 4
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'PromptLabel
        '
        Me.PromptLabel.Location = New System.Drawing.Point(10, 45)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(453, 30)
        Me.PromptLabel.TabIndex = 2
        Me.PromptLabel.Text = "Label1"
        '
        'InfoBox
        '
        Me.InfoBox.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.InfoBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InfoBox.ForeColor = System.Drawing.Color.Blue
        Me.InfoBox.Location = New System.Drawing.Point(8, 25)
        Me.InfoBox.Name = "TextBox1"
        Me.InfoBox.ReadOnly = True
        Me.InfoBox.Size = New System.Drawing.Size(460, 12)
        Me.InfoBox.TabIndex = 1
        Me.InfoBox.TabStop = False
        Me.InfoBox.Text = "?"
        '
        'FolderLabel
        '
        Me.FolderLabel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FolderLabel.ForeColor = System.Drawing.Color.Blue
        Me.FolderLabel.Location = New System.Drawing.Point(8, 5)
        Me.FolderLabel.Name = "Label2"
        Me.FolderLabel.Size = New System.Drawing.Size(462, 14)
        Me.FolderLabel.TabIndex = 0
        Me.FolderLabel.Text = "変更するフォルダ"
        '
        'SymbolButton0
        '
        Me.SymbolButton0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton0.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton0.Location = New System.Drawing.Point(46, 108)
        Me.SymbolButton0.Name = "B0"
        Me.SymbolButton0.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton0.TabIndex = 6
        Me.SymbolButton0.Text = "▼&A"
        Me.SymbolButton0.UseVisualStyleBackColor = True
        '
        'SymbolButton1
        '
        Me.SymbolButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton1.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton1.Location = New System.Drawing.Point(70, 108)
        Me.SymbolButton1.Name = "B1"
        Me.SymbolButton1.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton1.TabIndex = 7
        Me.SymbolButton1.Text = "▽&B"
        Me.SymbolButton1.UseVisualStyleBackColor = True
        '
        'SymbolButton2
        '
        Me.SymbolButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton2.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton2.Location = New System.Drawing.Point(94, 108)
        Me.SymbolButton2.Name = "B2"
        Me.SymbolButton2.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton2.TabIndex = 8
        Me.SymbolButton2.Text = "◆&C"
        Me.SymbolButton2.UseVisualStyleBackColor = True
        '
        'SymbolButton3
        '
        Me.SymbolButton3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton3.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton3.Location = New System.Drawing.Point(118, 108)
        Me.SymbolButton3.Name = "B3"
        Me.SymbolButton3.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton3.TabIndex = 9
        Me.SymbolButton3.Text = "◇&D"
        Me.SymbolButton3.UseVisualStyleBackColor = True
        '
        'SymbolButton4
        '
        Me.SymbolButton4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton4.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton4.Location = New System.Drawing.Point(142, 108)
        Me.SymbolButton4.Name = "B4"
        Me.SymbolButton4.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton4.TabIndex = 10
        Me.SymbolButton4.Text = "●&E"
        Me.SymbolButton4.UseVisualStyleBackColor = True
        '
        'SymbolButton5
        '
        Me.SymbolButton5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton5.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton5.Location = New System.Drawing.Point(166, 108)
        Me.SymbolButton5.Name = "B5"
        Me.SymbolButton5.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton5.TabIndex = 11
        Me.SymbolButton5.Text = "○&F"
        Me.SymbolButton5.UseVisualStyleBackColor = True
        '
        'SymbolButton6
        '
        Me.SymbolButton6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton6.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton6.Location = New System.Drawing.Point(190, 108)
        Me.SymbolButton6.Name = "B6"
        Me.SymbolButton6.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton6.TabIndex = 12
        Me.SymbolButton6.Text = "■&G"
        Me.SymbolButton6.UseVisualStyleBackColor = True
        '
        'SymbolButton7
        '
        Me.SymbolButton7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton7.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton7.Location = New System.Drawing.Point(214, 108)
        Me.SymbolButton7.Name = "B7"
        Me.SymbolButton7.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton7.TabIndex = 13
        Me.SymbolButton7.Text = "□&H"
        Me.SymbolButton7.UseVisualStyleBackColor = True
        '
        'SymbolButton8
        '
        Me.SymbolButton8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton8.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton8.Location = New System.Drawing.Point(238, 108)
        Me.SymbolButton8.Name = "B8"
        Me.SymbolButton8.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton8.TabIndex = 14
        Me.SymbolButton8.Text = "★&I"
        Me.SymbolButton8.UseVisualStyleBackColor = True
        '
        'SymbolButton9
        '
        Me.SymbolButton9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButton9.ForeColor = System.Drawing.Color.Black
        Me.SymbolButton9.Location = New System.Drawing.Point(262, 108)
        Me.SymbolButton9.Name = "B9"
        Me.SymbolButton9.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButton9.TabIndex = 15
        Me.SymbolButton9.Text = "☆&J"
        Me.SymbolButton9.UseVisualStyleBackColor = True
        '
        'SymbolButtonA
        '
        Me.SymbolButtonA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButtonA.ForeColor = System.Drawing.Color.Black
        Me.SymbolButtonA.Location = New System.Drawing.Point(286, 108)
        Me.SymbolButtonA.Name = "BA"
        Me.SymbolButtonA.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButtonA.TabIndex = 16
        Me.SymbolButtonA.Text = "+&K"
        Me.SymbolButtonA.UseVisualStyleBackColor = True
        '
        'SymbolButtonB
        '
        Me.SymbolButtonB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButtonB.ForeColor = System.Drawing.Color.Black
        Me.SymbolButtonB.Location = New System.Drawing.Point(310, 108)
        Me.SymbolButtonB.Name = "BB"
        Me.SymbolButtonB.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButtonB.TabIndex = 17
        Me.SymbolButtonB.Text = "@&L"
        Me.SymbolButtonB.UseVisualStyleBackColor = True
        '
        'SymbolButtonC
        '
        Me.SymbolButtonC.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButtonC.ForeColor = System.Drawing.Color.Black
        Me.SymbolButtonC.Location = New System.Drawing.Point(334, 108)
        Me.SymbolButtonC.Name = "BC"
        Me.SymbolButtonC.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButtonC.TabIndex = 18
        Me.SymbolButtonC.Text = "※&M"
        Me.SymbolButtonC.UseVisualStyleBackColor = True
        '
        'SymbolButtonD
        '
        Me.SymbolButtonD.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButtonD.ForeColor = System.Drawing.Color.Black
        Me.SymbolButtonD.Location = New System.Drawing.Point(358, 108)
        Me.SymbolButtonD.Name = "BD"
        Me.SymbolButtonD.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButtonD.TabIndex = 19
        Me.SymbolButtonD.Text = "◎&N"
        Me.SymbolButtonD.UseVisualStyleBackColor = True
        '
        'SymbolButtonE
        '
        Me.SymbolButtonE.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButtonE.ForeColor = System.Drawing.Color.Black
        Me.SymbolButtonE.Location = New System.Drawing.Point(382, 108)
        Me.SymbolButtonE.Name = "BE"
        Me.SymbolButtonE.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButtonE.TabIndex = 20
        Me.SymbolButtonE.Text = "↑&O"
        Me.SymbolButtonE.UseVisualStyleBackColor = True
        '
        'SymbolButtonF
        '
        Me.SymbolButtonF.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.SymbolButtonF.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SymbolButtonF.ForeColor = System.Drawing.Color.Black
        Me.SymbolButtonF.Location = New System.Drawing.Point(406, 108)
        Me.SymbolButtonF.Name = "BF"
        Me.SymbolButtonF.Size = New System.Drawing.Size(24, 22)
        Me.SymbolButtonF.TabIndex = 21
        Me.SymbolButtonF.Text = "↓&P"
        Me.SymbolButtonF.UseVisualStyleBackColor = False
        '
        'LetterLabelA
        '
        Me.LetterLabelA.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelA.Location = New System.Drawing.Point(46, 130)
        Me.LetterLabelA.Name = "LA"
        Me.LetterLabelA.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelA.TabIndex = 22
        Me.LetterLabelA.Text = "A"
        Me.LetterLabelA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelB
        '
        Me.LetterLabelB.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelB.Location = New System.Drawing.Point(70, 130)
        Me.LetterLabelB.Name = "LB"
        Me.LetterLabelB.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelB.TabIndex = 23
        Me.LetterLabelB.Text = "B"
        Me.LetterLabelB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelC
        '
        Me.LetterLabelC.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelC.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelC.Location = New System.Drawing.Point(94, 130)
        Me.LetterLabelC.Name = "LC"
        Me.LetterLabelC.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelC.TabIndex = 24
        Me.LetterLabelC.Text = "C"
        Me.LetterLabelC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelD
        '
        Me.LetterLabelD.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelD.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelD.Location = New System.Drawing.Point(118, 130)
        Me.LetterLabelD.Name = "LD"
        Me.LetterLabelD.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelD.TabIndex = 25
        Me.LetterLabelD.Text = "D"
        Me.LetterLabelD.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelE
        '
        Me.LetterLabelE.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelE.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelE.Location = New System.Drawing.Point(142, 130)
        Me.LetterLabelE.Name = "LE"
        Me.LetterLabelE.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelE.TabIndex = 26
        Me.LetterLabelE.Text = "E"
        Me.LetterLabelE.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelF
        '
        Me.LetterLabelF.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelF.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelF.Location = New System.Drawing.Point(166, 130)
        Me.LetterLabelF.Name = "LF"
        Me.LetterLabelF.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelF.TabIndex = 27
        Me.LetterLabelF.Text = "F"
        Me.LetterLabelF.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelG
        '
        Me.LetterLabelG.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelG.Location = New System.Drawing.Point(190, 130)
        Me.LetterLabelG.Name = "LG"
        Me.LetterLabelG.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelG.TabIndex = 28
        Me.LetterLabelG.Text = "G"
        Me.LetterLabelG.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelH
        '
        Me.LetterLabelH.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelH.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelH.Location = New System.Drawing.Point(214, 130)
        Me.LetterLabelH.Name = "LH"
        Me.LetterLabelH.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelH.TabIndex = 29
        Me.LetterLabelH.Text = "H"
        Me.LetterLabelH.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelI
        '
        Me.LetterLabelI.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelI.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelI.Location = New System.Drawing.Point(238, 130)
        Me.LetterLabelI.Name = "LI"
        Me.LetterLabelI.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelI.TabIndex = 30
        Me.LetterLabelI.Text = "I"
        Me.LetterLabelI.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelJ
        '
        Me.LetterLabelJ.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelJ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelJ.Location = New System.Drawing.Point(262, 130)
        Me.LetterLabelJ.Name = "LJ"
        Me.LetterLabelJ.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelJ.TabIndex = 31
        Me.LetterLabelJ.Text = "J"
        Me.LetterLabelJ.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelK
        '
        Me.LetterLabelK.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelK.Location = New System.Drawing.Point(286, 130)
        Me.LetterLabelK.Name = "LK"
        Me.LetterLabelK.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelK.TabIndex = 32
        Me.LetterLabelK.Text = "K"
        Me.LetterLabelK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelL
        '
        Me.LetterLabelL.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelL.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelL.Location = New System.Drawing.Point(310, 130)
        Me.LetterLabelL.Name = "LL"
        Me.LetterLabelL.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelL.TabIndex = 33
        Me.LetterLabelL.Text = "L"
        Me.LetterLabelL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelM
        '
        Me.LetterLabelM.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelM.Location = New System.Drawing.Point(334, 130)
        Me.LetterLabelM.Name = "LM"
        Me.LetterLabelM.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelM.TabIndex = 34
        Me.LetterLabelM.Text = "M"
        Me.LetterLabelM.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelN
        '
        Me.LetterLabelN.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelN.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelN.Location = New System.Drawing.Point(358, 130)
        Me.LetterLabelN.Name = "LN"
        Me.LetterLabelN.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelN.TabIndex = 35
        Me.LetterLabelN.Text = "N"
        Me.LetterLabelN.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelO
        '
        Me.LetterLabelO.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelO.Location = New System.Drawing.Point(382, 130)
        Me.LetterLabelO.Name = "LO"
        Me.LetterLabelO.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelO.TabIndex = 36
        Me.LetterLabelO.Text = "O"
        Me.LetterLabelO.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LetterLabelP
        '
        Me.LetterLabelP.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.LetterLabelP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterLabelP.Location = New System.Drawing.Point(406, 130)
        Me.LetterLabelP.Name = "LP"
        Me.LetterLabelP.Size = New System.Drawing.Size(24, 20)
        Me.LetterLabelP.TabIndex = 37
        Me.LetterLabelP.Text = "P"
        Me.LetterLabelP.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RenameForm2
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(476, 202)
        Me.Controls.Add(Me.LetterLabelP)
        Me.Controls.Add(Me.LetterLabelO)
        Me.Controls.Add(Me.LetterLabelN)
        Me.Controls.Add(Me.LetterLabelM)
        Me.Controls.Add(Me.LetterLabelL)
        Me.Controls.Add(Me.LetterLabelK)
        Me.Controls.Add(Me.LetterLabelJ)
        Me.Controls.Add(Me.LetterLabelI)
        Me.Controls.Add(Me.LetterLabelH)
        Me.Controls.Add(Me.LetterLabelG)
        Me.Controls.Add(Me.LetterLabelF)
        Me.Controls.Add(Me.LetterLabelE)
        Me.Controls.Add(Me.LetterLabelD)
        Me.Controls.Add(Me.LetterLabelC)
        Me.Controls.Add(Me.LetterLabelB)
        Me.Controls.Add(Me.LetterLabelA)
        Me.Controls.Add(Me.SymbolButtonF)
        Me.Controls.Add(Me.SymbolButtonE)
        Me.Controls.Add(Me.SymbolButtonD)
        Me.Controls.Add(Me.SymbolButtonC)
        Me.Controls.Add(Me.SymbolButtonB)
        Me.Controls.Add(Me.SymbolButtonA)
        Me.Controls.Add(Me.SymbolButton9)
        Me.Controls.Add(Me.SymbolButton8)
        Me.Controls.Add(Me.SymbolButton7)
        Me.Controls.Add(Me.SymbolButton6)
        Me.Controls.Add(Me.SymbolButton5)
        Me.Controls.Add(Me.SymbolButton4)
        Me.Controls.Add(Me.SymbolButton3)
        Me.Controls.Add(Me.SymbolButton2)
        Me.Controls.Add(Me.SymbolButton1)
        Me.Controls.Add(Me.SymbolButton0)
        Me.Controls.Add(Me.InfoBox)
        Me.Controls.Add(Me.FolderLabel)
        Me.Controls.Add(Me.PromptLabel)
        Me.Controls.Add(Me.TitleBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRename_"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ファイル項目名の変更"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TitleBox As System.Windows.Forms.TextBox
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents InfoBox As System.Windows.Forms.TextBox
    Friend WithEvents FolderLabel As System.Windows.Forms.Label
    Friend WithEvents SymbolButton0 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton1 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton2 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton3 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton4 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton5 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton6 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton7 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton8 As System.Windows.Forms.Button
    Friend WithEvents SymbolButton9 As System.Windows.Forms.Button
    Friend WithEvents SymbolButtonA As System.Windows.Forms.Button
    Friend WithEvents SymbolButtonB As System.Windows.Forms.Button
    Friend WithEvents SymbolButtonC As System.Windows.Forms.Button
    Friend WithEvents SymbolButtonD As System.Windows.Forms.Button
    Friend WithEvents SymbolButtonE As System.Windows.Forms.Button
    Friend WithEvents SymbolButtonF As System.Windows.Forms.Button
    Friend WithEvents LetterLabelA As System.Windows.Forms.Label
    Friend WithEvents LetterLabelB As System.Windows.Forms.Label
    Friend WithEvents LetterLabelC As System.Windows.Forms.Label
    Friend WithEvents LetterLabelD As System.Windows.Forms.Label
    Friend WithEvents LetterLabelE As System.Windows.Forms.Label
    Friend WithEvents LetterLabelF As System.Windows.Forms.Label
    Friend WithEvents LetterLabelG As System.Windows.Forms.Label
    Friend WithEvents LetterLabelH As System.Windows.Forms.Label
    Friend WithEvents LetterLabelI As System.Windows.Forms.Label
    Friend WithEvents LetterLabelJ As System.Windows.Forms.Label
    Friend WithEvents LetterLabelK As System.Windows.Forms.Label
    Friend WithEvents LetterLabelL As System.Windows.Forms.Label
    Friend WithEvents LetterLabelM As System.Windows.Forms.Label
    Friend WithEvents LetterLabelN As System.Windows.Forms.Label
    Friend WithEvents LetterLabelO As System.Windows.Forms.Label
    Friend WithEvents LetterLabelP As System.Windows.Forms.Label
End Class
