' Reads, imports and writes the program's document files, and keeps the window title and
' bound-file state in step with them. It also holds handlers for pane layout, tab flags and tree
' navigation. A record is the text "Dir3", a 256-character header held in
' NorveRaFormat.HeaderBuffer, two tree texts and the data text, so the data starts at offset 260
' plus the two tree lengths. LoadDocument and ImportDocument both go through ParseRecord, but an
' import puts the previous data, header marker and template back and hands the parsed data out
' instead. Save and SaveAs end in WriteDocument, which takes its encoding from GetFileEncoding and
' on success calls SetDirtyState(True), which then refreshes the title through RefreshWindowTitle.
' Utilities.LoadState 1 means the window is bound to Utilities.DefaultNewPath, and 0 means it is
' untitled and named by Utilities.PendingPath.
Imports System.IO
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads a file into the window. Returns 0 on success, the non-zero code from ReadDocumentFile,
    ''' -10 when composing kinds 2 or 3 is refused, or 105 when SpareFlagA is non-zero after
    ''' RebuildTrees.
    ''' </summary>
    Private Function LoadDocument(ByVal path As String) As Integer
        Dim kind As Integer
        Dim treeA As String = "", treeB As String = ""
        ' The pending texts are captured before parsing so that a failed read or a refused compose
        ' can put them back unchanged.
        Dim savedA As String = NorveRaFormat.PendingTextA
        Dim savedB As String = NorveRaFormat.PendingTextB
        Dim result As Integer = ReadDocumentFile(path, kind, treeA, treeB)
        If result <> 0 Then
            NorveRaFormat.PendingTextA = savedA
            NorveRaFormat.PendingTextB = savedB
            Return result
        End If
        ' Kinds 2 and 3 come from header markers "2" and "3". Unless ComposeStatus returns 3, the
        ' text left in TreeExporter.OutputText replaces DataText, and a one-character output
        ' aborts the load with -10.
        If kind = 2 OrElse kind = 3 Then
            If Utilities.ComposeStatus(kind, path, 0) <> 3 Then
                If TreeExporter.OutputText.Length = 1 Then
                    NorveRaFormat.PendingTextA = savedA
                    NorveRaFormat.PendingTextB = savedB
                    Return -10
                End If
                NorveRaFormat.DataText = TreeExporter.OutputText
            End If
            ' OutputText is cleared on both branches, because WriteDocument would otherwise take
            ' any leftover text longer than one character as its data.
            TreeExporter.OutputText = ""
        End If
        RebuildTrees()
        ' Only SpareFlagA = 0 binds the window to the file; otherwise the dialog result is applied
        ' and 105 is returned.
        If NorveRaFormat.SpareFlagA = 0 Then
            Utilities.DefaultNewPath = path
            Utilities.UntitledFileName = New FileInfo(Utilities.DefaultNewPath).Name
            TreeExporter.NoteText = ""
            RefreshWindowTitle(-1)
            _expandFlags = 0
            RestoreDefaultSelection()
            ' Layout is suspended while the tree texts and the selected tab change together.
            MainTabs.SuspendLayout()
            NorveRaFormat.TreeTextA = treeA
            NorveRaFormat.TreeTextB = treeB
            ' ShowHidden is used as the tab to open, and an out-of-range value falls back to the
            ' first tab; for example, 5 with three tabs gives 0.
            If Utilities.ShowHidden < 0 OrElse MainTabs.TabCount <= Utilities.ShowHidden Then
                Utilities.ShowHidden = 0
            End If
            MainTabs.SelectedIndex = Utilities.ShowHidden
            MainTabs.Select()
            MainTabs.ResumeLayout()
            TreeSearchEngine.SearchPattern = ""
            TreeSearchEngine.SearchTarget = 5
            TreeSearchEngine.SearchFlags = 0
            TreeSearchEngine.InitialPageIndex = 0
            TreeSearchEngine.TraversalPhase = 0
            ' IsDirty and PendingIndex are cleared before SetDirtyState(True), so the derived
            ' title has no change mark.
            Utilities.Options.IsDirty = 0
            Utilities.PendingIndex = 0
            TreeExporter.NoteText = ""
            ResetView()
            SetDirtyState(True)
            Return 0
        Else
            ApplyDialogResult(1)
            Return 105
        End If
    End Function

    ''' <summary>
    ''' Reads the whole file with the system default encoding (StreamReader still honours a byte
    ''' order mark) and checks its framing before ParseRecord. Returns 100 on an exception, -1 for
    ''' 12 characters or fewer, 102 when OpenDocument gives a negative offset, -3 when 12 or fewer
    ''' characters remain after the offset, and -4 when the remainder does not start with "Dir".
    ''' </summary>
    Private Function ReadDocumentFile(ByVal path As String, ByRef kind As Integer, ByRef treeA As String, ByRef treeB As String) As Integer
        Dim reader As StreamReader = Nothing
        Dim content As String = Nothing
        Dim offset As Integer
        Dim result As Integer
        Try
            reader = New StreamReader(path, Encoding.Default)
            content = reader.ReadToEnd()
        Catch ex As Exception
            If reader IsNot Nothing Then reader.Close()
            Utilities.ShowException(ex)
            Return 100
        End Try
        reader.Close()
        If content.Length <= 12 Then
            result = -1
        Else
            offset = OpenDocument(content)
            If offset < 0 Then
                result = 102
            Else
                content = content.Substring(offset)
                If content.Length <= 12 Then
                    result = -3
                ElseIf content.Substring(0, 3) <> "Dir3".Substring(0, 3) Then
                    result = -4
                Else
                    result = ParseRecord(content, kind, treeA, treeB)
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Parses a record whose index 4 holds the header marker. It fills the shared header, template
    ''' and data text, and returns the kind and the two tree texts through ByRef. Returns 0, -21 to
    ''' -24 for structural errors, or 107 after showing a message for a bad key or header.
    ''' </summary>
    Private Function ParseRecord(ByRef text As String, ByRef kind As Integer, ByRef treeA As String, ByRef treeB As String) As Integer
        Dim marker As Char = text(4)
        ' Records with this marker carry no header: the text must end with "|", and the distance
        ' from index 5 to the first "|" must be 3 to 299. For example, "DirX", the marker and then
        ' "abcd|" put the "|" at index 9, giving 4, which passes.
        If marker = "照" Then
            If text(text.Length - 1) <> "|"c Then Return -21
            kind = text.IndexOf("|"c, 5) - 5
            If Not (kind > 2 AndAlso kind < 300) Then Return -22
            ' ApplyDialogResult(1) runs only while _closeAction is still 0; setting it to 2
            ' suppresses it on later parses, and ImportDocument relies on this.
            If _closeAction = 0 Then ApplyDialogResult(1)
            _closeAction = 2
            If NorveRaFormat.HeaderBuffer Is Nothing Then
                ' A fresh header is "1" plus 255 spaces. An existing header keeps its characters
                ' 11 to 30: "1" + 10 spaces + 20 kept + 225 spaces = 256.
                NorveRaFormat.HeaderBuffer = New StringBuilder("1" & New String(" "c, 255))
            Else
                NorveRaFormat.HeaderBuffer = New StringBuilder("1" & New String(" "c, 10) & NorveRaFormat.HeaderBuffer.ToString().Substring(11, 20) & New String(" "c, 225))
            End If
            NorveRaFormat.LoadTemplate(-1, False)
            NorveRaFormat.HexFieldValues = New Integer(19) {}
            NorveRaFormat.DataText = text.Substring(5)
            NorveRaFormat.InsertMarkerAfterSeparator(NorveRaFormat.DataText)
            ' The length found above was only a check; the record is stored as kind 1.
            kind = 1
        Else
            ' Markers "0" and "1" both give kind 1, "2" and "3" give kinds 2 and 3, and anything
            ' else fails with -23.
            kind = "0123".IndexOf(marker)
            If kind = 0 Then kind = 1
            If kind = -1 Then Return -23
            ' At least 268 characters are required, so the 256-character header at indexes 4 to
            ' 259 fits with room after it.
            If text.Length <= 267 Then Return -24
            ' Text characters 5 to 14, which are header positions 1 to 10, are validated as the
            ' key before any shared state changes.
            If NorveRaFormat.ValidateRecordKey(text.Substring(5, 10)) <> 0 Then
                Utilities.ShowEscapedMessage("ファイルの内容が不正です。識別子が不正です" & ChrW(&HFFF0) & text.Substring(5, 10))
                Return 107
            End If
            If NorveRaFormat.ParseHeaderFields(text) < 0 Then
                Utilities.ShowError("ファイルの内容が不正です。データ領域の長さが不正です")
                Return 107
            End If
            If _closeAction = 0 Then ApplyDialogResult(1)
            _closeAction = 2
            ' With an existing header, positions 11 to 30 survive. text.Substring(4, 11) supplies
            ' header 0 to 10, the old buffer supplies 11 to 30, and text from index 35 supplies 31
            ' to 255: 11 + 20 + 225 = 256.
            If NorveRaFormat.HeaderBuffer Is Nothing Then
                NorveRaFormat.HeaderBuffer = New StringBuilder(text.Substring(4, 256))
            Else
                NorveRaFormat.HeaderBuffer = New StringBuilder(text.Substring(4, 11) & NorveRaFormat.HeaderBuffer.ToString().Substring(11, 20) & text.Substring(35, 225))
            End If
            NorveRaFormat.LoadTemplate(1, False)
            ' A "0" marker is written back as "1", matching kind 1.
            If kind = 1 Then NorveRaFormat.HeaderBuffer(0) = "1"c
            ' The tree texts start at index 260, with lengths HexFieldValues(0) and
            ' HexFieldValues(1), and the rest is data. For example, lengths 10 and 20 put tree B
            ' at 270 and the data at 290.
            treeA = text.Substring(260, NorveRaFormat.HexFieldValues(0))
            treeB = text.Substring(260 + NorveRaFormat.HexFieldValues(0), NorveRaFormat.HexFieldValues(1))
            NorveRaFormat.DataText = text.Substring(260 + NorveRaFormat.HexFieldValues(0) + NorveRaFormat.HexFieldValues(1))
            ' A header position 95 of "A" skips InsertMarkerAfterSeparator; other values get it,
            ' as headerless records always do.
            If NorveRaFormat.HeaderBuffer(95) <> "A"c Then NorveRaFormat.InsertMarkerAfterSeparator(NorveRaFormat.DataText)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Parses another file's record into importedText while keeping the current document. The
    ''' current data, template backup and header marker are saved first and restored once parsing
    ''' succeeds, and the imported marker is left at header position 94. Return codes match
    ''' ReadDocumentFile, plus -10 when composing kinds 2 or 3 is refused.
    ''' </summary>
    Private Function ImportDocument(ByVal path As String, ByRef kind As Integer, ByRef importedText As String) As Integer
        Dim reader As StreamReader = Nothing
        Dim treeA As String = "", treeB As String = ""
        Dim parseResult As Integer
        Dim savedMarker As Char
        Dim offset As Integer
        Dim result As Integer
        Dim content As String = Nothing
        Dim savedData As String
        Try
            reader = New StreamReader(path, Encoding.Default)
            content = reader.ReadToEnd()
        Catch ex As Exception
            If reader IsNot Nothing Then reader.Close()
            Utilities.ShowException(ex)
            Return 100
        End Try
        reader.Close()
        If content.Length <= 12 Then
            result = -1
        Else
            ' The offset comes from OpenDocumentAt with 1, whereas loading uses OpenDocument.
            offset = OpenDocumentAt(content, 1)
            If offset < 0 Then
                result = 102
            Else
                content = content.Substring(offset)
                If content.Length <= 12 Then
                    result = -3
                ElseIf content.Substring(0, 3) <> "Dir3".Substring(0, 3) Then
                    result = -4
                Else
                    NorveRaFormat.SaveTemplateToBackup(0, False)
                    savedMarker = NorveRaFormat.HeaderBuffer(0)
                    savedData = NorveRaFormat.DataText
                    ' Setting _closeAction to 2 before ParseRecord keeps it from calling
                    ' ApplyDialogResult(1) during an import.
                    _closeAction = 2
                    parseResult = ParseRecord(content, kind, treeA, treeB)
                    If parseResult <> 0 Then
                        result = parseResult
                    Else
                        If kind = 2 OrElse kind = 3 Then
                            If Utilities.ComposeStatus(kind, path, 0) <> 3 Then
                                ' A refused compose still restores the saved data, template and
                                ' marker before returning -10.
                                If TreeExporter.OutputText.Length = 1 Then
                                    NorveRaFormat.DataText = savedData
                                    NorveRaFormat.SaveTemplateToBackup(2, True)
                                    NorveRaFormat.HeaderBuffer(0) = savedMarker
                                    Return -10
                                End If
                                NorveRaFormat.DataText = TreeExporter.OutputText
                            End If
                            TreeExporter.OutputText = ""
                        End If
                        ' The parsed data is handed out before DataText is put back. The imported
                        ' marker moves to position 94 because position 0 gets the current
                        ' document's marker back.
                        importedText = NorveRaFormat.DataText
                        NorveRaFormat.DataText = savedData
                        NorveRaFormat.SaveTemplateToBackup(2, True)
                        NorveRaFormat.HeaderBuffer(94) = NorveRaFormat.HeaderBuffer(0)
                        NorveRaFormat.HeaderBuffer(0) = savedMarker
                        result = 0
                    End If
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds the caption from the pending title or bound file name, a " *" when changed, and the
    ''' root path, which is the DataText prefix up to the first SeparatorChar. A dirty value of -1
    ''' means derive it: changed when PendingIndex is 1, Options.IsDirty is 1 or EditState is 2.
    ''' </summary>
    Private Sub RefreshWindowTitle(ByVal dirty As Integer)
        Dim separatorPos As Integer
        Dim suffix As String = ""
        Dim title As String
        RootPath = ""
        If NorveRaFormat.DataText.Length > 0 Then
            separatorPos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar)
            RootPath = NorveRaFormat.DataText.Substring(0, separatorPos)
        End If
        ' When PendingIndex is -1 and a derived state is requested, the caption is left as it is
        ' and SelectedIndex becomes -1.
        If Utilities.PendingIndex = -1 And dirty = -1 Then
            Utilities.SelectedIndex = -1
        Else
            If RootPath.Length > 0 Then suffix = " [" & RootPath & "]"
            If dirty = -1 Then
                If Utilities.PendingIndex = 1 OrElse Utilities.Options.IsDirty = 1 OrElse EditState = 2 Then
                    dirty = 1
                Else
                    dirty = 0
                End If
            End If
            title = Utilities.PendingPath
            ' A bound window (LoadState 1) shows its file name rather than PendingPath.
            If Utilities.LoadState = 1 Then title = Utilities.UntitledFileName
            If title.Length = 0 Then title = "NorveRa(無題)"
            If dirty = 1 Then title &= " *"
            ' For example, a bound, changed file "tree.db" with root "C:\Data" gives the title
            ' "tree.db * - NorveRa [C:\Data]".
            Text = title & " - NorveRa" & suffix
            ' SelectedIndex records the resolved changed state, or the value passed in when it was
            ' not -1.
            Utilities.SelectedIndex = dirty
        End If
    End Sub

    ''' <summary>
    ''' True binds the window to its file and clears the pending title; False makes it an untitled
    ''' window named after the file. LoadState is cleared before RenameWindowTitle because that
    ''' method returns at once while LoadState is 1, so the rename is offered only when the window
    ''' was bound.
    ''' </summary>
    Private Sub SetDirtyState(ByVal isSaved As Boolean)
        If isSaved Then
            Utilities.LoadState = 1
            Utilities.PendingPath = ""
        Else
            Utilities.PendingPath = Utilities.UntitledFileName
            If Utilities.LoadState = 1 Then
                Utilities.LoadState = 0
                RenameWindowTitle()
            Else
                Utilities.LoadState = 0
            End If
        End If
        RefreshWindowTitle(-1)
    End Sub

    ''' <summary>
    ''' Lets the user edit the pending title of an untitled window that has data. A bound window or
    ''' empty data returns without a dialog, Cancel keeps the old title, and an empty entry becomes
    ''' a fixed default.
    ''' </summary>
    Public Sub RenameWindowTitle()
        Dim dialog As PageTitleForm
        Dim answer As DialogResult
        Dim titleBox As TextBox
        If NorveRaFormat.DataText.Length = 0 OrElse Utilities.LoadState = 1 Then Return
        dialog = New PageTitleForm()
        dialog.TopMost = TopMost
        titleBox = dialog.TitleTextBox
        dialog.Text = "ウィンドウのタイトルを変更"
        titleBox.Text = Utilities.PendingPath
        answer = dialog.ShowDialog()
        If answer <> DialogResult.OK Then
            dialog.Dispose()
        Else
            Utilities.PendingPath = titleBox.Text
            If Utilities.PendingPath.Length = 0 Then Utilities.PendingPath = "タイトル無題"
            dialog.Dispose()
            RefreshWindowTitle(-1)
            titleBox = Nothing
        End If
    End Sub

    ''' <summary>
    ''' An untitled window goes through SaveAs; a bound one is written straight to DefaultNewPath
    ''' with the same mode.
    ''' </summary>
    Private Sub Save(ByVal mode As Integer)
        If Utilities.LoadState = 0 Then
            SaveAs(mode)
        Else
            WriteDocument(Utilities.DefaultNewPath, mode)
        End If
    End Sub

    ''' <summary>
    ''' Picks a starting folder and name for the save dialog by header marker, then repeats the
    ''' dialog until a write is attempted, the user cancels, or the user declines to pick another
    ''' name for a file open in another process. With no data, the save-changes prompt is shown
    ''' instead.
    ''' </summary>
    Private Sub SaveAs(ByVal mode As Integer)
        Dim fileName As String
        Dim openedIndex As Integer
        Dim dialog As SaveFileDialog
        If NorveRaFormat.DataText.Length = 0 Then
            PromptToSaveChanges(-1)
        Else
            dialog = OutputSaveDialog
            ' Marker "3" starts in the root folder with a fixed placeholder name. Marker "2"
            ' starts beside the current file when the root and the file share a first character,
            ' compared without case (for example "D:\Work" and "d:\x\a.db"), and in the root
            ' folder otherwise.
            If NorveRaFormat.HeaderBuffer(0) = "3"c Then
                dialog.InitialDirectory = RootPath
                dialog.FileName = "ThisFolder"
            ElseIf NorveRaFormat.HeaderBuffer(0) = "2"c Then
                If Char.ToUpper(RootPath(0)) = Char.ToUpper(Utilities.DefaultNewPath(0)) Then
                    dialog.InitialDirectory = GetParentFolder()
                    dialog.FileName = GetSuggestedFileName()
                Else
                    dialog.InitialDirectory = RootPath
                    OutputSaveDialog.FileName = GetSuggestedFileName()
                End If
            Else
                dialog.InitialDirectory = GetParentFolder()
                dialog.FileName = GetSuggestedFileName()
            End If
            Do
                If dialog.ShowDialog() <> DialogResult.OK Then Exit Do
                fileName = dialog.FileName
                ' A 0 from SearchOpenedFileList lets the write go ahead. mode + 10 is passed, so
                ' mode 1 arrives as 11, which WriteDocument treats like 1. Only a return of 1
                ' rebinds the window to the new path.
                If SearchOpenedFileList(fileName, openedIndex) = 0 Then
                    If WriteDocument(fileName, mode + 10) = 1 Then
                        Utilities.DefaultNewPath = fileName
                        Utilities.UntitledFileName = New FileInfo(Utilities.DefaultNewPath).Name
                        RefreshWindowTitle(-1)
                        dialog.FileName = Utilities.DefaultNewPath
                    End If
                    ' Any write attempt, successful or not, ends the loop.
                    Exit Do
                End If
                ' Yes shows the dialog again; No explains how to free the file and gives up.
                If MsgBox("すでに同一のパスを持つファイルが別のプロセスで開かれています。" & vbCrLf & "別のファイルを指定して保存しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "名前を付けて保存") = MsgBoxResult.No Then
                    MsgBox("別のプロセスで開かれているファイルを当プロセスのデータで上書きしたいときは、" & vbCrLf & "以下の処理を先に実行してください。" & vbCrLf & vbCrLf & "別のプロセスで開かれているファイルを閉じる。" & vbCrLf & "または、別のプロセスで開かれているファイルを初期化コマンドを使い新規ファイルに変換してしまう。", MsgBoxStyle.Information, "プロセス間のファイルの競合")
                    Exit Do
                End If
            Loop
        End If
    End Sub

    ''' <summary>
    ''' An untitled window suggests its pending title when it has 1 to 29 characters, with \ / : * ?
    ''' " &lt; &gt; | removed; for example, "a/b:c" gives "abc". A title outside that range, or one
    ''' left empty after removal, gives the default title. A bound window suggests its full path.
    ''' </summary>
    Private Function GetSuggestedFileName() As String
        If Utilities.LoadState = 0 Then
            Dim safeName As String
            Dim title As String
            Dim ch As String
            If Utilities.PendingPath.Length >= 1 AndAlso Utilities.PendingPath.Length < 30 Then
                safeName = ""
                title = Utilities.PendingPath
                For i As Integer = 0 To title.Length - 1
                    ch = title(i)
                    If "\/:*?""<>|".IndexOf(ch) = -1 Then safeName &= ch
                Next
                If safeName.Length > 0 Then Return safeName
            End If
            Return "NorveRa(無題)"
        Else
            Return Utilities.DefaultNewPath
        End If
    End Function

    Private Function GetParentFolder() As String
        Dim pos As Integer
        Dim path As String = Utilities.DefaultNewPath
        pos = path.LastIndexOf(NorveRaFormat.DirectorySeparator)
        ' A separator at index 0 or 1 is not treated as a folder boundary, so the path is
        ' returned as it is. For example, "C:\x.db" gives "C:".
        If Not (pos > 1) Then
            Return path
        Else
            Return path.Substring(0, pos)
        End If
    End Function

    ''' <summary>
    ''' Serializes the document and writes it to path. Returns 1 on success, 0 when the root dialog
    ''' is cancelled or the rebuilt tree is abandoned, -2 or -3 when a serializer adds nothing, and
    ''' -10 when writing throws. For kinds 2 and 3, unless ComposeStatus returns 3, RootOpenForm's
    ''' Tag picks between cancel (0), marker "1" (1), status -30 (2) and status -20 (anything else).
    ''' </summary>
    Private Function WriteDocument(ByVal path As String, ByVal mode As Integer) As Integer
        Dim status As Integer
        Dim writer As StreamWriter = Nothing
        Dim output As String = ""
        ' kind is the marker's position in "0123". Kinds 0 and 1 skip the root check, and status
        ' then stays 0.
        Dim kind As Integer = "0123".IndexOf(NorveRaFormat.HeaderBuffer(0))
        Dim choice As Integer
        Dim body As String
        Dim rootForm As RootOpenForm
        Dim record As String
        Dim startLength As Integer

        If kind >= 2 Then
            status = Utilities.ComposeStatus(kind, path, 1)
            If status <> 3 Then
                rootForm = New RootOpenForm()
                rootForm.TopMost = TopMost
                rootForm.Mode = 1
                ' The drive change button stays enabled only for marker "3" data whose first
                ' character matches the target path's first character, compared without case.
                If NorveRaFormat.HeaderBuffer(0) = "2"c OrElse Char.ToUpper(NorveRaFormat.DataText(0)) <> Char.ToUpper(path(0)) Then
                    rootForm.ChangeDriveButton.Enabled = False
                End If
                rootForm.ShowDialog()
                choice = CInt(rootForm.Tag)
                rootForm.Dispose()
                rootForm = Nothing
                If choice = 0 Then Return 0
                If choice = 1 Then
                    NorveRaFormat.HeaderBuffer(0) = "1"c
                ElseIf choice = 2 Then
                    status = -30
                Else
                    status = -20
                End If
            End If
        End If
        ' Both -20 and -30 take a snapshot. -30 also recomposes as kind 2 and falls back to -20
        ' when ComposeStatus returns 0.
        If status <= -20 Then
            CaptureSnapshot()
            If status = -30 Then
                kind = 2
                NorveRaFormat.HeaderBuffer(0) = "2"c
                kind = Utilities.ComposeStatus(kind, path, 0)
                If kind = 0 Then status = -20
            End If
            ' Composed output longer than one character replaces the data before saving, and it is
            ' cleared either way.
            If TreeExporter.OutputText.Length > 1 Then NorveRaFormat.DataText = TreeExporter.OutputText
            TreeExporter.OutputText = ""
            ' Modes 1 and 11 skip the rebuild. For -20, if SpareFlagA is non-zero after
            ' RebuildTrees or ConfirmOkCancel returns 0, the data is cleared, a refresh is
            ' requested, and 0 is returned without writing.
            If Not (mode = 1 OrElse mode = 11) Then
                If status = -20 Then
                    RebuildTrees()
                    If NorveRaFormat.SpareFlagA = 0 Then
                        If Utilities.ConfirmOkCancel("オープン時のルートパスの設定を適用してツリーを更新しました。" & vbCrLf & "現状において整合性のないまま保存します。", "オープン時のルートパスの変更") = 0 Then
                            NorveRaFormat.SpareFlagA = 1
                        End If
                    End If
                    If NorveRaFormat.SpareFlagA <> 0 Then
                        NorveRaFormat.DataText = ""
                        OnRefreshRequested(Nothing, Nothing)
                        Return 0
                    End If
                End If
                TreeExporter.NoteText = ""
            End If
        Else
            TreeExporter.OutputText = ""
        End If
        Me.Cursor = Cursors.WaitCursor
        Try
            status = 0
            ' output keeps what BuildHeaderText leaves in it, then gets each block's length as
            ' 8-digit hex and the record length, followed by body (the returned text plus both
            ' blocks) and the record. For example, a 300-character block adds "0000012C".
            body = BuildHeaderText(output)
            startLength = body.Length
            body &= Utilities.Options.BuildClipboardData(FirstPaneSettings.ActiveSide, ListSplit.ActiveSide, TextSplit.ActiveSide)
            If startLength = body.Length Then Return -2
            output &= (body.Length - startLength).ToString("X8")
            startLength = body.Length
            body &= Utilities.Options.BuildPageProperties()
            If startLength = body.Length Then Return -3
            output &= (body.Length - startLength).ToString("X8")
            ' The header is rebuilt just before HeaderBuffer is copied into the record, in the
            ' layout ParseRecord reads.
            NorveRaFormat.RebuildHeader()
            record = "Dir3" & NorveRaFormat.HeaderBuffer.ToString() & NorveRaFormat.TreeTextA & NorveRaFormat.TreeTextB & NorveRaFormat.DataText
            output = output & record.Length.ToString("X8") & body & record
            ' The file is opened only now, so a refused serializer above leaves it untouched. A
            ' status of 1 marks that the writer exists, so the Catch closes only a writer that
            ' was actually opened.
            writer = New StreamWriter(path, False, GetFileEncoding())
            status = 1
            writer.Write(output)
            writer.Flush()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Utilities.ShowException(ex)
            If status = 1 Then writer.Close()
            Return -10
        End Try
        Me.Cursor = Cursors.Default
        ' writer is set only once the file was opened, so success clears the change flags and
        ' binds the window through SetDirtyState(True).
        If writer IsNot Nothing Then
            writer.Close()
            Utilities.PendingIndex = 0
            Utilities.Options.IsDirty = 0
            TreeExporter.NoteText = ""
            SetDirtyState(True)
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Header position 93 picks the encoding: "1" is UTF-16 little endian (1200), "2" is UTF-16 big
    ''' endian (1201), "3" is UTF-8 (65001), and anything else or a failed lookup gives the system
    ''' default. These encodings write a byte order mark, which StreamReader detects when the file
    ''' is read back.
    ''' </summary>
    Private Function GetFileEncoding() As Encoding
        Dim marker As Char = NorveRaFormat.HeaderBuffer(93)
        Dim codePage As Integer
        Try
            If marker = "1"c Then
                codePage = 1200
            ElseIf marker = "2"c Then
                codePage = 1201
            ElseIf marker = "3"c Then
                codePage = 65001
            Else
                Return Encoding.Default
            End If
            Return Encoding.GetEncoding(codePage)
        Catch ex As Exception
            Return Encoding.Default
        End Try
    End Function

    ''' <summary>
    ''' Only the low bit of flag is kept, so 3 acts as 1 and 2 acts as 0; a 1 shows the status
    ''' strip.
    ''' </summary>
    Private Sub SetDetailPane(ByVal flag As Integer)
        _detailPaneFlag = flag And 1
        StatusStrip.Visible = _detailPaneFlag = 1
        Utilities.ClosingStage = 2
        Me.OnWindowStateChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resets the page-independent layout: pane assignments, hidden editor boxes and splitters,
    ''' view mode 7, equal side panels, the detail pane turned on, and list views in list mode.
    ''' </summary>
    Private Sub InitializeLayout()
        'ページ依存ではない環境の初期化
        SetSlotState(7, -1, 0)
        _globalFlags = 1
        FirstPaneSettings.ActivePane = 0
        ListSplit.ActivePane = 1
        TextSplit.ActivePane = 2
        ' DefaultOffset is 0 while SetViewMode(7) runs and is set to 1 afterwards.
        PaneLayout.DefaultOffset = 0
        Dim visible As Boolean = False
        SearchTextBox.Visible = visible
        NameTextBox.Visible = visible
        TopSplitter.Visible = visible
        InnerSplitter.Visible = visible
        SizeTextBox.Visible = visible
        PathTextBox.Visible = visible
        MiddleSplitter.Visible = visible
        OuterSplitter.Visible = visible
        BottomSplitter.Visible = visible
        EdgeSplitter.Visible = visible
        DateTextBox.Visible = visible
        CommentTextBox.Visible = visible
        Me.SetViewMode(7)
        PaneLayout.DefaultOffset = 1
        '左右ペインのサイズ調整
        Me.FooterPanel.Width = CInt((Me.FirstTabPage.Width - Me.LeftSplitter.Width) / 2)
        Me.ThirdTabPanel.Width = Me.FooterPanel.Width
        Me.SidePanel.Width = Me.FooterPanel.Width
        Me.SetDetailPane(1)
        Me._pane0Mode = -1
        ' A details view has its first column autosized (width -1) before it switches to list
        ' view, after the pane mode is set to -1.
        If Me.FileListView.View = View.Details Then
            Me.FileListView.Columns(0).Width = -1
            Me.FileListView.View = View.List
        End If
        Me._pane1Mode = -1
        If Me.DetailListView.View = View.Details Then
            Me.DetailListView.Columns(0).Width = -1
            Me.DetailListView.View = View.List
        End If
        Me._pane2Mode = -1
        If Me.ItemsList.View = View.Details Then
            Me.ItemsList.Columns(0).Width = -1
            Me.ItemsList.View = View.List
        End If
        'ページ非依存な初期化 終

        EditState = 0
        LeftSplitter.BackColor = Color.Red
        RightSplitter.BackColor = Color.Red
        MainSplitter.BackColor = Color.Red
    End Sub

    ''' <summary>
    ''' Resolves the selected object to a tree node and returns it with a message to show, or
    ''' returns Nothing with an empty message when the user backs out. A registered file is
    ''' redirected only through a "+||" folder path in its description.
    ''' </summary>
    Private Sub ResolveNodeTarget(ByRef node As TreeNode, ByVal registeredFile As String, ByVal caption As String, ByRef message As String)
        Dim resultCode, markerPos, lineEnd, nodeIndex As Integer
        Dim targetPath, description As String
        Dim depth, level As Integer
        Me.RefreshSelection()
        description = ""
        targetPath = ""
        node = Nothing
        registeredFile = ""
        depth = 0
        level = 0
        ' A result of -1 returns at once. A result of 1 keeps the selected node unless the
        ' description redirects it. Any other result resolves targetPath below.
        resultCode = Me.GetSelectedObjectPath(targetPath, message, caption, description, node, registeredFile, depth, level)
        If resultCode = -1 Then
            Return
        ElseIf resultCode = 1 Then
            ' The path runs from just after "+||" to the end of that line and is trimmed; for
            ' example, "memo" & vbCrLf & "+|| C:\Docs" & vbCrLf gives "C:\Docs".
            If description.Length >= 0 AndAlso WindowApi.IsKeyDown(16) >= 0 Then
                markerPos = description.IndexOf("+||")
                If markerPos <> -1 Then
                    lineEnd = description.IndexOf(vbCrLf, markerPos)
                    If lineEnd = -1 Then
                        targetPath = description.Substring(markerPos + 3).Trim()
                    Else
                        targetPath = description.Substring(markerPos + 3, lineEnd - markerPos - 3).Trim()
                    End If
                    resultCode = 2
                End If
            End If
            If resultCode = 1 Then
                If registeredFile.Length >= 1 Then
                    node = Nothing
                    message = "登録ファイルを選択したときは、" & vbCrLf & "説明に +||の文字列の後に続く登録フォルダのパス名がなければなりません。"
                End If
                Return
            End If
        End If


        ' The outputs are reset before the lookup. The message begins with the path, cut to 80
        ' characters plus "..." when longer.
        node = Nothing
        registeredFile = ""
        depth = 0
        level = 0
        nodeIndex = -1
        If targetPath.Length > 80 Then
            message = targetPath.Substring(0, 80) + "..."
        Else
            message = targetPath
        End If
        message = message & vbCrLf & vbCrLf
        ' A non-zero result from ResolveLinePath stops here and keeps its message.
        markerPos = Me.ResolveLinePath(targetPath, message, caption, 100)
        If markerPos <> 0 Then Return
        Me.FindNodeByPath(targetPath, message, caption, node, registeredFile, depth, level, nodeIndex)
        ' A path naming a registered file asks before working on its parent folder. A 0 answer
        ' clears node and message, so FindTargetNode shows nothing.
        If registeredFile.Length >= 1 Then
            message = message & "登録ファイルのパスです。" & vbCrLf & "このファイルの親フォルダを処理の対象にします。"
            Me.UpdateToolbarState()
            If Utilities.ConfirmYesNoDefault(message, caption) = 0 Then
                message = ""
                node = Nothing
                Return
            End If
        End If
    End Sub


    '繰り返し行われる共通の処理

    Public Sub OpenPropertiesWindow(ByVal target As String)
        ' A result of 0 or less from ShowProperties is reported as a failure.
        Dim ret As Integer = WindowApi.ShowProperties(target, Me).ToInt32()
        If ret <= 0 Then
            Utilities.ShowErrorTitled(target & vbCrLf & "のプロパティを開くことができませんでした。", "オブジェクトのプロパティを開く")
        End If
    End Sub

    Public Sub ShowPropertiesSheet(ByVal target As String)
        WindowApi.OpenInExplorer(target, Me)
    End Sub

    ''' <summary>
    ''' Opens or runs target, but refuses the file this window is bound to (compared without case).
    ''' A GetParentDirectory result of 0 or less is a failure, 2 runs with the returned folder as
    ''' working directory, and other values run without one. A StartProcess result of 32 or less is
    ''' reported and clears PendingActivation.
    ''' </summary>
    Public Sub OpenObject(ByVal target As String)
        Dim ret As Integer
        Dim path As String = Nothing
        Dim openResult As Integer
        If Utilities.LoadState = 1 AndAlso Utilities.DefaultNewPath.ToUpper() = target.ToUpper() Then
            Utilities.ShowErrorTitled(target & vbCrLf & "自分自身は開けません。", "オブジェクトを開くまたは実行する")
            Return
        End If
        ret = Utilities.GetParentDirectory(target, path)
        If (ret <= 0) Then
            openResult = 0
        ElseIf ret = 2 Then
            TreeSearchEngine.PrepareWindowFocus(ret)
            openResult = WindowApi.StartProcess(target, "", path)
            Me.StartPolling()
        Else
            TreeSearchEngine.PrepareWindowFocus(ret)
            openResult = WindowApi.StartProcess(target, "", "")
            Me.StartPolling()
        End If
        If openResult <= 32 Then
            TreeSearchEngine.PendingActivation = 0
            Utilities.ShowErrorTitled(target & vbCrLf & "を開くまたは実行することができませんでした。", "オブジェクトを開くまたは実行する")
        End If
    End Sub

    Private Sub ClearDetailText()
        'フォルダー選択パスをクリアー
        StatusLabel.Text = ""
        StatusDetailLabel.Text = ""
    End Sub

    Private Sub OnBlankEventOne()
    End Sub

    Private Sub OnBlankEventTwo()
    End Sub

    ''' <summary>
    ''' Only pages 0 to 2 have these panes. Mode 1 also scrolls to the caret, in DetailBox when
    ''' ActiveSide is 1 and in ContentBox otherwise.
    ''' </summary>
    Private Sub SyncScrollLeft(ByVal mode As Integer)
        If TreeSearchEngine.ActivePageIndex >= 3 Then Return
        TreeSearchEngine.ViewState.ApplyFirstPane(mode)
        If mode = 1 Then
            If TreeSearchEngine.ViewState.ActiveSide = 1 Then
                TreeSearchEngine.DetailBox.ScrollToCaret()
            Else
                TreeSearchEngine.ContentBox.ScrollToCaret()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors SyncScrollLeft for the second pane, with the two boxes swapped for each side.
    ''' </summary>
    Private Sub SyncScrollRight(ByVal mode As Integer)
        If TreeSearchEngine.ActivePageIndex >= 3 Then Return
        TreeSearchEngine.ViewState.ApplySecondPane(mode)
        If mode = 1 Then
            If TreeSearchEngine.ViewState.ActiveSide = 1 Then
                TreeSearchEngine.ContentBox.ScrollToCaret()
            Else
                TreeSearchEngine.DetailBox.ScrollToCaret()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the low three bits are kept, so 12 becomes 4.
    ''' </summary>
    Private Sub SetViewMode(ByVal mode As Integer)
        _viewMode = mode And 7
        UpdateToolStripPanelVisibility()
        Utilities.ClosingStage = 2
        Me.OnWindowStateChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Flips bit 1 of the current page's _tabFlags; pages 3 and above are ignored.
    ''' </summary>
    Private Sub ToggleFirstFlag(ByVal sender As Object, ByVal e As System.EventArgs) Handles SortByNameMenuItem.Click
        If TreeSearchEngine.ActivePageIndex < 3 Then
            _tabFlags(TreeSearchEngine.ActivePageIndex) = _tabFlags(TreeSearchEngine.ActivePageIndex) Xor 1
        End If
    End Sub

    ''' <summary>
    ''' Flips bit 2 of the current page's _tabFlags; pages 3 and above are ignored.
    ''' </summary>
    Private Sub ToggleSecondFlag(ByVal sender As Object, ByVal e As System.EventArgs) Handles SortBySizeMenuItem.Click
        If TreeSearchEngine.ActivePageIndex < 3 Then
            _tabFlags(TreeSearchEngine.ActivePageIndex) = _tabFlags(TreeSearchEngine.ActivePageIndex) Xor 2
        End If
    End Sub

    ''' <summary>
    ''' A page's lock lives at index page * 2 of _historyA. -2 unlocks to -1; any other value locks
    ''' to -2 and clears bit 1 of _tabFlags while keeping bit 2, so 3 becomes 2.
    ''' </summary>
    Private Sub TogglePageLock(ByVal sender As Object, ByVal e As System.EventArgs) Handles LanguageMenuItem.Click
        If TreeSearchEngine.ActivePageIndex >= 3 Then Return
        Select Case _historyA(TreeSearchEngine.ActivePageIndex * 2)
            Case -2
                _historyA(TreeSearchEngine.ActivePageIndex * 2) = -1
            Case Else
                _historyA(TreeSearchEngine.ActivePageIndex * 2) = -2
                _tabFlags(TreeSearchEngine.ActivePageIndex) = _tabFlags(TreeSearchEngine.ActivePageIndex) And 2
        End Select
    End Sub

    ''' <summary>
    ''' Backspace moves the tree selection to the parent, collapses it, and selects the list item at
    ''' the index the old node had among its siblings. Enter activates the selection on pages 0 to
    ''' 2.
    ''' </summary>
    Private Sub OnListKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FileListView.KeyDown, DetailListView.KeyDown, ItemsList.KeyDown
        If e.KeyCode = Keys.Back Then
            If TreeSearchEngine.FolderTree.SelectedNode.Parent Is Nothing Then Return
            Dim index As Integer = TreeSearchEngine.FolderTree.SelectedNode.Index
            TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.SelectedNode.Parent
            TreeSearchEngine.FolderTree.SelectedNode.Collapse()
            TreeSearchEngine.ItemList.SelectedItems.Clear()
            With TreeSearchEngine.ItemList.Items(index)
                .Selected = True
                .Focused = True
                EnsureItemVisible(TreeSearchEngine.ItemList.Items(index))
            End With
            Return
        End If
        If e.KeyCode = Keys.Enter AndAlso TreeSearchEngine.ActivePageIndex < 3 Then
            Me.ActivateSelectedItem(0)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Flipping _globalFlags back to 1 also zeroes the three item counts.
    ''' </summary>
    Private Sub ToggleTreeBlock(ByVal sender As Object, ByVal e As System.EventArgs) Handles SortByDateMenuItem.Click
        _globalFlags = _globalFlags Xor 1
        If _globalFlags = 1 Then
            _itemCounts(0) = 0
            _itemCounts(1) = 0
            _itemCounts(2) = 0
        End If
    End Sub

    ''' <summary>
    ''' For each of pages 0 to 2, a lock (-2) becomes -1 and the tab flags are cleared.
    ''' </summary>
    Private Sub ResetAllPages(ByVal sender As Object, ByVal e As System.EventArgs) Handles SortDescendingMenuItem.Click
        _globalFlags = 1
        For index As Integer = 0 To 2
            If _historyA(index * 2) = -2 Then
                _historyA(index * 2) = -1
            End If
            _tabFlags(index) = 0
        Next
    End Sub

    ''' <summary>
    ''' Pages are visited from 2 down to 0 with OnNavigateForward on each, so page 0 is selected
    ''' when ReloadDocument runs.
    ''' </summary>
    Private Sub CycleThroughPages(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem372.Click
        For index As Integer = 2 To 0 Step -1
            Me.MainTabs.SelectedIndex = index
            Me.OnNavigateForward(Nothing, Nothing)
        Next
        Me.ReloadDocument()
    End Sub

    ''' <summary>
    ''' Collapses the whole tree and reveals only the selected node again. EditState is held at -2
    ''' meanwhile and restored afterwards, and BeginUpdate/EndUpdate hide the redraw.
    ''' </summary>
    Public Sub RefreshTreeSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem382.Click
        Dim tree As System.Windows.Forms.TreeView = TreeSearchEngine.FolderTree
        Dim node As TreeNode
        node = tree.SelectedNode
        If node Is Nothing Then Return
        Me.RefreshSelection()
        Dim savedState As Integer
        savedState = Me.EditState
        Me.EditState = -2
        tree.BeginUpdate()
        tree.Nodes(0).Collapse()
        node.EnsureVisible()
        tree.SelectedNode = node
        tree.EndUpdate()
        Me.EditState = savedState

    End Sub

    ''' <summary>
    ''' Bit 1 is set by adding 1, which is done only while it is clear. Clearing SelectedNode before
    ''' reassigning it makes the reassignment a real selection change. Otherwise the bit is cleared.
    ''' </summary>
    Private Sub ToggleFirstExpand(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem452.Click
        If (Me._expandFlags And 1) <> 1 Then
            Me.RefreshSelection()
            Me._expandFlags = Me._expandFlags + 1
            Dim tn As TreeNode
            tn = Me.FolderTree2.SelectedNode
            Me.FolderTree2.SelectedNode = Nothing
            Me.FolderTree2.SelectedNode = tn

        Else
            Me._expandFlags = Me._expandFlags And (Not 1)
        End If
    End Sub

    ''' <summary>
    ''' Same as ToggleFirstExpand, using bit 2 and FolderTree.
    ''' </summary>
    Private Sub ToggleSecondExpand(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem462.Click
        If (Me._expandFlags And 2) <> 2 Then
            Me.RefreshSelection()
            Me._expandFlags = Me._expandFlags + 2
            Dim tn As TreeNode
            tn = Me.FolderTree.SelectedNode
            Me.FolderTree.SelectedNode = Nothing
            Me.FolderTree.SelectedNode = tn
        Else
            Me._expandFlags = Me._expandFlags And (Not 2)
        End If
    End Sub

    ''' <summary>
    ''' The history entry is pushed before the node is shown on tab index 1; the tree is then
    ''' focused and scrolled to its selection.
    ''' </summary>
    Private Sub ExpandNodeOnPageTwo(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem432.Click
        Dim node As TreeNode
        node = Me.FindTargetNode("2ページにノードを展開する")
        If node Is Nothing Then Return

        TreeSearchEngine.PushHistory(TreeSearchEngine.CurrentHistoryEntry())
        Me.ExpandNodeOnPage(1, node)
        Me.MainTabs.SelectedIndex = 1
        TreeSearchEngine.FolderTree.Select()
        TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Shows the resolver's message only when no node came back and the message is non-empty, so an
    ''' empty message means a silent cancel.
    ''' </summary>
    Private Function FindTargetNode(ByVal caption As String) As TreeNode
        Dim node As TreeNode
        Dim registeredFile As String
        node = Nothing
        registeredFile = ""
        Dim message As String
        message = ""
        ResolveNodeTarget(node, registeredFile, caption, message)
        If node Is Nothing AndAlso message.Length > 0 Then
            Utilities.ShowErrorTitled(message, caption)
            Return Nothing
        End If
        Return node
    End Function

    ''' <summary>
    ''' Page 1 clears bit 1 of _expandFlags and uses ShowNodeInTab2; any other page clears bit 2 and
    ''' uses ShowNodeInTab3.
    ''' </summary>
    Private Sub ExpandNodeOnPage(ByVal page As Integer, ByVal node As TreeNode)
        If node Is Nothing Then Return
        If page = 1 Then
            _expandFlags = _expandFlags And (Not 1)
            Me.ShowNodeInTab2(node, 0)
        Else
            _expandFlags = _expandFlags And (Not 2)
            Me.ShowNodeInTab3(node, 0)
        End If
    End Sub

    Private Sub ExpandNodeOnPageThree(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem442.Click
        Dim node As TreeNode
        node = Me.FindTargetNode("3ページにノードを展開する")
        If node Is Nothing Then Return
        TreeSearchEngine.PushHistory(TreeSearchEngine.CurrentHistoryEntry())
        Me.ExpandNodeOnPage(2, node)
        Me.MainTabs.SelectedIndex = 2
        TreeSearchEngine.FolderTree.Select()
        TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Clears tab 1, then sets slot 2 from page 1's flags.
    ''' </summary>
    Private Sub ApplyPageOneFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem472.Click

        Me.ClearTabs(1)
        Me.SetSlotState(2, 0, _tabFlags(1))
    End Sub

    ''' <summary>
    ''' Clears tab 2, then sets slot 4 from page 2's flags.
    ''' </summary>
    Private Sub ApplyPageTwoFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem482.Click
        Me.ClearTabs(2)

        Me.SetSlotState(4, 0, _tabFlags(2))
    End Sub

    ''' <summary>
    ''' ClearTabs(3), then both slot states in the same order as the two single-page handlers.
    ''' </summary>
    Private Sub ApplyAllFilters(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ClearTabs(3)
        Me.SetSlotState(2, 0, _tabFlags(1))

        Me.SetSlotState(4, 0, _tabFlags(2))

    End Sub
End Class
