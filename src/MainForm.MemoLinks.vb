' Resolves paths and marked links written in an object's memo text, and acts on them.
' ResolveLinePath turns one line into a full path and, when asked, expands the =! drive shorthand
' through ExpandDrivePath. ExtractMarkedValue takes the text after a +|| or *|| marker out of one
' record of NorveRaFormat.DataText. Menu handlers build, copy and paste jump commands through
' TreeSearchEngine.JumpCommandText; other methods jump to or create entries by name, select or add
' tab pages, and create a missing empty file whose extension is listed in the <-> setting. The
' rest rebuild list views after font changes, read or clear the pending flags kept in Utilities,
' and build fixed-width hexadecimal header and position strings from the window state.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "オブジェクトのメモ書きにある *||abc.txt のようにオブジェクトの実行"
    ''' <summary>
    ''' Rewrites path in place as a full path and returns 0, or returns -1 with a reason in message.
    ''' Some reasons replace message with title plus text; others are appended to what message
    ''' already holds. The Do...Loop Until True body runs once; it exists so that Exit Do can reach
    ''' the shared quote error after the loop.
    ''' </summary>
    Private Function ResolveLinePath(ByRef path As String, _
     ByRef message As String, ByRef title As String, ByVal mode As Integer) As Integer
        '戻り 正常終了0 エラー-1
        'mode が-1以下なら=!置換も実行する
        Dim first As Char
        Dim basePath As String
        Dim length As Integer
        Dim resolved As Integer
        Dim info As System.IO.FileInfo = Nothing

        ' Trimming first means a line of only spaces is reported as empty.
        path = path.Trim
        length = path.Length
        If length = 0 Then
            message = title & ControlChars.NewLine & "オブジェクトのパスを指定してください"
            ResolveLinePath = -1
            Exit Function
        End If
        Do
            first = path.Chars(0)
            ' A leading double or single quote must be closed by the same character at the end.
            ' For example "C:\a b" becomes C:\a b, while 'abc, a two-character '' or quotes around
            ' only spaces fall through to the quote error.
            If """'".IndexOf(first) >= 0 Then
                If length <= 2 Then Exit Do
                If path.Chars(length - 1) <> first Then Exit Do
                path = path.Substring(1, length - 2).Trim
                length = path.Length
                If length = 0 Then Exit Do
            End If

            'フルパス化
            resolved = 0
            If Utilities.IsRootedWithoutDrive(path) Then
                ' A system without drive letters roots a full path at its separator.
                resolved = 1
            ElseIf Not (path.Chars(0) = "\"c OrElse _
             (path.Length <> 1 AndAlso path.Chars(1) = ":"c)) Then
                If TreeSearchEngine.ActivePageIndex < 3 Then
                    basePath = GetCurrentPath()
                    If basePath.Length > 0 AndAlso _
                     (Me.ViewMode = 2 OrElse _
                     TreeSearchEngine.ItemList Is GetActiveControl()) AndAlso _
                     TreeSearchEngine.ItemList.SelectedIndices.Count > 0 AndAlso _
                     TreeSearchEngine.ItemList.SelectedIndices.Item(0) < DirectCast(TreeSearchEngine.ItemList.Tag, Integer) Then
                        ' Bases of three characters or fewer, such as a drive root C:\, get no
                        ' extra backslash; longer ones do. The same rule is used wherever a base
                        ' is joined in this file.
                        If basePath.Length >= 4 Then basePath += "\"
                        basePath += TreeSearchEngine.ItemList.SelectedItems.Item(0).Text
                    End If
                Else
                    basePath = Me.RootPath
                End If
                ' The process working directory is the fallback when neither source gave a base.
                If basePath.Length = 0 Then basePath = Environment.CurrentDirectory
                If basePath.Length >= 4 Then basePath += "\"
                path = basePath & path
                resolved = 1
            End If

            ' resolved is still 0 only for paths that start with \ or carry a drive colon; these
            ' are anchored to RootPath or checked as absolute drive paths.
            If resolved = 0 Then
                basePath = Me.RootPath
                If basePath.Length = 0 Then basePath = Environment.CurrentDirectory
                If path.Chars(0) = "\"c Then '先頭が\
                    If basePath.Length >= 4 Then basePath += "\"
                    ' A leading \ is taken relative to RootPath, not to the drive root: with
                    ' RootPath D:\work, \a\b becomes D:\work\a\b.
                    path = basePath & path.Substring(1)
                Else
                    If length = 1 Then
                        path &= ":\"
                    ElseIf length = 2 Then
                        path &= "\"
                    End If
                    ' With the colon in second place, the third character must be \ or /, so C:abc
                    ' is rejected.
                    If path.Substring(1, 2) <> ":\" AndAlso _
                     path.Substring(1, 2) <> ":/" Then
                        message &= "指定した行のテキストは絶対パスとして認識できませんでした。"
                        ResolveLinePath = -1 : Exit Function
                    End If
                    ' A ? drive letter takes the first character of the base, so ?:\x becomes D:\x
                    ' when RootPath is D:\work.
                    If path.Chars(0) = "?"c Then
                        path = basePath.Chars(0) & path.Substring(1)
                    End If
                End If
            End If

            ' Expansion runs after the base has been joined and only for mode -1 or less.
            If mode <= -1 Then path = ExpandDrivePath(path) '=!置換
            Try
                ' Building a FileInfo checks the syntax, and FullName normalizes segments such as
                ' . and ..; any exception means the text is not a usable path.
                info = New System.IO.FileInfo(path)
                path = info.FullName
            Catch ex As Exception
                message &= "指定した行のテキストはパスとして認識できませんでした。"
                ResolveLinePath = -1 : Exit Function
            End Try
            ResolveLinePath = 0
            Exit Function
        Loop Until True
        ' Reached only through Exit Do, when quotes were unmatched or enclosed nothing; first
        ' still holds the opening quote.
        message = title & ControlChars.NewLine & _
         first & "文字で始まる行は行末にも" & first & _
         "文字を置いてパスを囲む必要があります"
        ResolveLinePath = -1
    End Function

    ''' <summary>
    ''' Looks for a +|| marker in the record beginning at start; ExtractMarkedValue sets the
    ''' results.
    ''' </summary>
    Private Sub ScanPathLinks(ByRef found As Boolean, ByRef value As String, _
     ByRef caption As String, ByVal start As Integer)
        '+||で始まるパスを抜き出す
        ExtractMarkedValue("+||", "オブジェクトの説明内にある+||で始まるパスへジャンプ", _
         found, value, caption, start)
    End Sub

    ''' <summary>
    ''' Reads the record from start up to the next SeparatorChar in DataText and skips records of
    ''' two characters or fewer. The marker is searched only after the record's first
    ''' TerminatorChar. The rest of the marker's line is trimmed, environment variables in it are
    ''' expanded, and it is returned in value with found True and caption set to message. value
    ''' already holds the raw record even when no marker is found.
    ''' </summary>
    Private Sub ExtractMarkedValue(ByVal marker As String, ByVal message As String, _
     ByRef found As Boolean, _
     ByRef value As String, ByRef caption As String, ByVal start As Integer)
        'marker で始まる行の残りを value へ返す
        Dim index As Integer
        found = False
        index = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, start)
        If index > start + 2 Then
            value = NorveRaFormat.DataText.Substring(start, index - start)
            index = value.IndexOf(NorveRaFormat.TerminatorChar)
            If index <> -1 Then
                ' start is reused here as the marker's position inside value, not inside DataText.
                start = value.IndexOf(marker, index)
                If start <> -1 Then
                    found = True
                    caption = message
                    index = value.IndexOf(ControlChars.NewLine, start)
                    If index = -1 Then
                        ' The fixed 3 is the marker length, and both callers pass three-character
                        ' markers. A line "*|| %TEMP%\a.txt" yields the expanded temp folder
                        ' followed by \a.txt.
                        value = value.Substring(start + 3).Trim
                    Else
                        value = value.Substring(start + 3, index - start - 3).Trim
                    End If
                    value = Environment.ExpandEnvironmentVariables(value)
                End If
            End If
        End If
    End Sub

    Private Sub ScanStarredLinks(ByRef found As Boolean, ByRef value As String, _
     ByRef caption As String, ByVal start As Integer)
        '*||で始まる文字列を抜き出す
        If Me.DragState < 0 Then Exit Sub
        ExtractMarkedValue("*||", "オブジェクトの説明内にある*||で始まる文字列の実行", _
         found, value, caption, start)
    End Sub

    ''' <summary>
    ''' Compares NodeTag.Index values, not node references: a node counts as the root when its tag
    ''' index equals that of FolderTree2's first top-level node. An empty tree gives 0.
    ''' </summary>
    Private Function CompareNodeWithRoot(ByVal node As TreeNode) As Integer
        '0 一致しない 1 nodeはルートフォルダ
        CompareNodeWithRoot = 0
        If FolderTree2.GetNodeCount(False) = 0 Then Exit Function
        If CType(FolderTree2.Nodes.Item(0).Tag, NodeTag).Index = _
         CType(node.Tag, NodeTag).Index Then CompareNodeWithRoot = 1
    End Function

    ''' <summary>
    ''' Expands the last =! in path: the character before it is the drive letter, and ! characters
    ''' after it, up to the first backslash, become backslashes. Any text before that drive
    ''' character is dropped. For example x=!win!sys\a.dll becomes x:\win\sys\a.dll, and $=!tmp uses
    ''' RootPath's first character, or C when RootPath is empty.
    ''' </summary>
    Public Function ExpandDrivePath(ByVal path As String) As String
        '=!の前の1文字をドライブ名とし、以降の!を\に置き換える
        '=!の前が!?$なら現在のドライブ
        Dim tail As String
        Dim rest As String
        Dim rem1 As String      '=!
        Dim rem2 As String      '!!
        Dim ren1 As Integer     '=!のIndex
        Dim ren2 As Integer     '\のIndex
        Dim chr1 As Char        'ドライブ文字

        ' With SubstitutionEnabled at 0 the shorthand is off for every caller of this function.
        If SubstitutionEnabled = 0 Then Return path
        tail = ""
        rem1 = "=!"
        rem2 = "!!"
        ren1 = path.LastIndexOf(rem1)
        ' An index of 0 means =! opens the string and has no drive character before it.
        If ren1 <= 0 Then Return path
        chr1 = path.Chars(ren1 - 1)
        ' !, ? or $ before =! stands for the current drive.
        If "!?$".IndexOf(chr1) >= 0 Then
            If Me.RootPath.Length > 0 Then
                chr1 = Me.RootPath.Chars(0)
            Else
                chr1 = "C"c
            End If
        End If
        ' A drive character that is not a letter leaves the input unchanged.
        If Char.IsLetter(chr1) = False Then Return path
        rest = path.Substring(ren1 + 2)
        ' x=! alone yields the drive root x:\.
        If rest.Length <= 0 Then
            path = chr1.ToString() & ":\"
        Else
            ren2 = rest.IndexOf("\")
            If ren2 = path.Length - 1 Then Return path
            ' When a backslash follows =! directly, the rest is kept as it is: x=!\a!b becomes
            ' x:\a!b.
            If ren2 = 0 Then
                path = chr1.ToString() & ":\" & rest.Substring(1)
            Else
                If ren2 >= 1 Then
                    tail = rest.Substring(ren2)
                    rest = rest.Substring(0, ren2)
                End If
                ' Wrapping rest in ! makes a leading or trailing ! count as an empty segment. So
                ' x=!a! and x=!!a are returned unchanged, just like a!!b.
                If ("!" & rest & "!").IndexOf(rem2) >= 0 Then Return path
                path = chr1.ToString() & ":\" & rest.Replace("!"c, "\"c) & tail
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' For a value of the form head, SeparatorChar, field, it rewrites the parts only when head
    ''' changes under =! expansion. head becomes the expanded path; the separator and the two
    ''' characters after it are kept. The old text up to the field's TerminatorChar, or up to the
    ''' second separator, is replaced by the expanded path's file name, such as f.txt from
    ''' x:\a\f.txt. Returns the new length, or 0 with value untouched when any check fails.
    ''' </summary>
    Public Function ApplyPathTemplate(ByRef value As String) As Integer
        '先頭のパスを=!置換し、ファイル名をcell名の位置へ入れる
        '戻り 置換後の長さ 置換しなければ0
        Dim sepIndex As Integer
        Dim index As Integer
        Dim check As Integer
        Dim head As String
        Dim expanded As String
        Dim cutIndex As Integer
        Dim fileName As String
        sepIndex = value.IndexOf(NorveRaFormat.SeparatorChar)
        ' The head needs at least three characters, and at least four characters must follow the
        ' separator; index serves only as a pass/fail flag here.
        If sepIndex > 2 AndAlso sepIndex + 4 <= value.Length - 1 Then
            index = 0
        Else
            index = 1
        End If
        If index <> 0 Then Return 0

        head = value.Substring(0, sepIndex)
        expanded = ExpandDrivePath(head)
        ' A head without =! shorthand leaves nothing to rewrite.
        If expanded = head Then Return 0
        ' A three-character result is a drive root such as x:\ and is used whole as the file name.
        If expanded.Length = 3 Then
            fileName = expanded
        Else
            index = expanded.LastIndexOf(NorveRaFormat.DirectorySeparator)
            If index > 1 AndAlso index <> expanded.Length - 1 Then
                check = 0
            Else
                check = 1
            End If
            If check <> 0 Then Return 0
            fileName = expanded.Substring(index + 1)
        End If
        index = value.IndexOf(NorveRaFormat.SeparatorChar, sepIndex + 1)
        ' The second separator must lie at least four characters after the first.
        If index < sepIndex + 4 Then Return 0

        head = value.Substring(sepIndex + 1, index - sepIndex)
        ' The terminator is searched only up to and including the second separator. It must lie
        ' more than two characters into the field, otherwise nothing is rewritten.
        cutIndex = head.IndexOf(NorveRaFormat.TerminatorChar)
        If cutIndex = -1 Then
            cutIndex = index
        ElseIf cutIndex <= 2 Then
            Return 0
        Else
            cutIndex += sepIndex + 1
        End If
        value = expanded & value.Substring(sepIndex, 3) & fileName & value.Substring(cutIndex)
        Return value.Length
    End Function

    ''' <summary>
    ''' Acts only when path starts with the same three characters as RootPath, compared
    ''' case-insensitively, and GetParentDirectory reports it as existing. After a Yes it makes the
    ''' path the current selection, filling _selectedPath, ParentFolderPath and a one-element
    ''' _folderNames or _fileNames, then calls SyncTree. Returns 1 only when that registration
    ''' happened.
    ''' </summary>
    Private Function RegisterExistingPath(ByVal path As String, _
     ByVal message As String, ByVal mode As Integer) As Integer
        '実在するフォルダかファイルなら登録して1ページへ移動
        '1 登録した 0 何もせず戻り
        Dim kind As String
        Dim result As Integer
        Dim dir As String
        Dim pos As Integer
        Dim lis(0) As String

        '先頭一致チェック
        If NorveRaFormat.DataText.Length = 0 OrElse _
         path.Length <= 2 OrElse _
         path.Substring(0, 3).ToUpper <> Me.RootPath.Substring(0, 3).ToUpper Then
            RegisterExistingPath = 0 : Exit Function
        End If

        dir = ""
        ' mode 3 skips the existence check and only shows message, as does a result of 0 or less.
        If mode <> 3 Then result = Utilities.GetParentDirectory(path, dir)
        If mode = 3 OrElse result <= 0 Then
            Utilities.ShowInformation(message, "") : RegisterExistingPath = 0 : Exit Function
        End If
        ' A trailing separator is dropped so the name can be split off: D:\a\b\ becomes D:\a\b.
        ' For a folder result of 1 only paths of four or more characters qualify, which keeps a
        ' root like D:\ intact.
        If (result = 2 OrElse path.Length >= 4) AndAlso _
         path.Chars(path.Length - 1) = NorveRaFormat.DirectorySeparator Then
            path = path.Substring(0, path.Length - 1)
        End If

        ' A result of 1 is treated as a folder and any other positive result as a file.
        If result = 1 Then
            kind = "フォルダ"
        Else
            kind = "ファイル"
        End If

        message &= ControlChars.NewLine & _
         "実在している" & kind & "なので、登録して1ページへジャンプしますか？"
        If MessageBox.Show(message, "ジャンプ", _
         MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
            RegisterExistingPath = 0 : Exit Function
        End If

        Me._selectedPath = path
        ' pos is the last separator, so D:\a\b gives parent D:\a and name b.
        pos = path.LastIndexOf(NorveRaFormat.DirectorySeparator)
        Me.ParentFolderPath = path.Substring(0, pos)
        kind = path.Substring(pos + 1) 'fileNameのみ
        If result = 1 Then
            ' Exactly one of the folder and file lists holds the name; its Is...Selected flag is
            ' set to 1 and the other is cleared.
            lis(0) = kind : Me._folderNames = lis
            Me.IsFolderSelected = 1 : Me._fileNames = Nothing : Me.IsFileSelected = 0
        Else
            Me._folderNames = Nothing : Me.IsFolderSelected = 0 : lis(0) = kind
            Me._fileNames = lis : Me.IsFileSelected = 1
        End If
        SyncTree(Nothing, Nothing)
        RegisterExistingPath = 1
    End Function

    'cellメニューのお気に入りを登録
    Public Sub BuildJumpCommand(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles MenuItem152.Click
        ' With no active text box, it stores in JumpCommandText a >P>="..." line for the current
        ' folder when the folder tree is active. When the item list is active, it stores one such
        ' line per selected item, joined by new lines. The drive letter is written as ?, the
        ' convention ResolveLinePath maps onto RootPath's drive. With a text box active, a node
        ' reference is inserted there instead.
        Dim box As TextBox
        Dim path As String
        Dim builder As System.Text.StringBuilder
        Dim selected As ListView.SelectedListViewItemCollection
        Dim started As Integer
        box = GetActiveTextBox()
        If box Is Nothing Then
            ' Pages 3 and above have no folder path to record.
            If TreeSearchEngine.ActivePageIndex >= 3 Then Exit Sub
            path = GetCurrentPath()
            If path.Length = 0 Then Exit Sub
            ' "?" stands for the drive letter; a rooted path of a system without drive letters has none.
            If Not Utilities.IsRootedWithoutDrive(path) Then path = "?" & path.Substring(1)
            If TreeSearchEngine.FolderTree Is GetActiveControl() Then
                TreeSearchEngine.JumpCommandText = ">P>=" & ChrW(34) & path & ChrW(34)
            ElseIf TreeSearchEngine.ItemList Is GetActiveControl() Then
                selected = TreeSearchEngine.ItemList.SelectedItems
                If selected.Count = 0 Then Exit Sub
                builder = New System.Text.StringBuilder
                ' The separator is added once so each item name can be appended directly.
                If path.Chars(path.Length - 1) <> NorveRaFormat.DirectorySeparator Then
                    path &= NorveRaFormat.DirectorySeparator
                End If
                For Each item As ListViewItem In selected
                    ' started keeps the first line free of a leading new line.
                    If started = 0 Then
                        started = 1
                    Else
                        builder.Append(ControlChars.NewLine)
                    End If
                    builder.Append(">P>=" & ChrW(34) & path & item.Text & ChrW(34))
                Next
                TreeSearchEngine.JumpCommandText = builder.ToString
            End If
        Else 'タグ用のcell書き込み
            TreeSearchEngine.InsertNodeReference(box, 0)
        End If
    End Sub

    'タグタイプのcellをコピー
    Public Sub RunTextAction(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles MenuItem162.Click
        ' Passes 1 where BuildJumpCommand passes 0, which selects the other InsertNodeReference
        ' variant.
        TreeSearchEngine.InsertNodeReference(GetActiveTextBox(), 1)
    End Sub

    'cellメニューに保存されているcellを貼りつける
    Public Sub InsertCommandText(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles MenuItem172.Click
        ' Text that contains ^ is inserted directly at the start of the caret's line, followed by
        ' a new line. Other text is typed with SendKeys: Home first, Enter (~) last, and the
        ' characters SendKeys treats as special escaped.
        Dim index As Integer
        Dim lineStart As Integer
        Dim command As String
        Dim specials As String
        Dim escaped As String
        Dim box As TextBox
        If TreeSearchEngine.JumpCommandText.Length = 0 Then Exit Sub
        box = GetActiveTextBox()
        If box Is Nothing Then Exit Sub
        If TreeSearchEngine.JumpCommandText.IndexOf("^"c) >= 0 Then 'tagタイプの文字列
            index = box.SelectionStart
            lineStart = 0
            ' lineStart is the character after the last CR LF before the caret, or 0. For the text
            ' ab CR LF cd with the caret at 5, the CR LF at 2 gives a line start of 4.
            If index >= 2 Then
                lineStart = box.Text.LastIndexOf(ControlChars.NewLine, index - 1)
                If lineStart = -1 Then
                    lineStart = 0
                Else
                    lineStart += 2
                End If
            End If
            box.SelectionLength = 0
            box.SelectionStart = lineStart
            box.SelectedText = TreeSearchEngine.JumpCommandText & ControlChars.NewLine
        Else
            specials = "+^%~()[]"
            escaped = "{+}{^}{%}{~}{(}{)}{[}{]}"
            '+^%~()[]はSendKeys.Sendに対し{+}のように入力する
            command = TreeSearchEngine.JumpCommandText
            ' Braces are first parked on SeparatorChar and TerminatorChar so the {x} escapes added
            ' by the loop are not escaped again; they become {{} and {}} at the end. Any
            ' SeparatorChar or TerminatorChar already in the command is turned into those brace
            ' escapes too.
            command = command.Replace("{"c, NorveRaFormat.SeparatorChar)
            command = command.Replace("}"c, NorveRaFormat.TerminatorChar)
            ' Each of the eight characters maps to the three-character slice starting at index*3;
            ' for index 4, ( becomes {(}.
            For index = 0 To 7
                command = command.Replace(specials.Chars(index), escaped.Substring(index * 3, 3))
            Next index
            'その上で{の表記は{{}に}の表記は{}}に置き換え
            command = command.Replace(NorveRaFormat.SeparatorChar, "{{}")
            command = command.Replace(NorveRaFormat.TerminatorChar, "{}}")
            ' {Home} moves the caret to the line start, and the trailing ~ presses Enter.
            SendKeysSafely(box, "{Home}" & command & "~")
        End If
    End Sub

    ''' <summary>
    ''' When the box's IME is on, it is switched off around SendKeys.Send. DoEvents runs before the
    ''' send so the mode change takes effect, and after it so the queued keys are handled before the
    ''' earlier mode is restored. Otherwise the keys are sent directly.
    ''' </summary>
    Public Sub SendKeysSafely(ByVal box As TextBox, ByVal sequence As String)
        Dim ime As System.Windows.Forms.ImeMode
        If box.ImeMode <> System.Windows.Forms.ImeMode.Off Then
            ime = box.ImeMode
            box.ImeMode = System.Windows.Forms.ImeMode.Off
            Application.DoEvents()
            SendKeys.Send(sequence)
            Application.DoEvents()
            box.ImeMode = ime
        Else
            SendKeys.Send(sequence)
        End If
    End Sub

    'ディレクトリリスト上で名前によるジャンプ
    Private Function OpenPathEntry(ByVal command As String, ByVal message As String) As Integer
        'command の2文字目 "0""1" ジャンプ "2" 作成
        Dim chn As Integer      '1 フォルダ 2 ファイルリストの実在する行 3 それ以外の行
        Dim ast As Integer      '戻すテキストカーソル位置
        Dim fic As System.IO.FileInfo
        Dim jtm As Integer
        Dim nameLength As Integer
        Dim fok As Integer
        Dim tnn As TreeNode
        Dim cai As String
        Dim ex1 As System.Exception
        Dim entry As String

        ' The second character of command picks the action: 0 or 1 jump, 2 opens or adds a tab
        ' page named by the rest. A jump name must be a bare file name. It is matched
        ' case-insensitively against the item list entries, and when nothing matches
        ' InsertNewEntry creates it under the active node with jtm. chn records whether the folder
        ' view (1), a real list entry (2) or a list line past them (3) was current, which decides
        ' focus and history.
        entry = TreeSearchEngine.CurrentHistoryEntry()
        chn = 1
        If ViewMode = 2 Then
            If TreeSearchEngine.ItemList.SelectedItems.Item(0).Index >= DirectCast(TreeSearchEngine.ItemList.Tag, Integer) Then
                chn = 3
            Else  'リストに実在の値存在
                chn = 2
            End If
        End If

        ' jtm is 0, 1 or 2; any other second character is an error.
        jtm = "012".IndexOf(command.Chars(1))
        If jtm = -1 Then GoTo Eme

        command = command.Substring(2).Trim
        ' The name after the first two characters must have 1 to 299 characters.
        If command.Length = 0 OrElse command.Length >= 300 Then
            GoTo Eme
        End If

        If jtm = 2 Then 'ファイル作成
            SelectTabByName(command)
            OpenPathEntry = 0
            Exit Function
        End If

        '名前として使えるか調べる
        fok = 0
        ' Building a FileInfo rejects invalid characters. The checks that follow also refuse a
        ' leading or trailing dot, a drive prefix and any separator, so only a bare name passes.
        Try
            fic = New System.IO.FileInfo(command)
        Catch ex1
            fok = -1
        End Try
        If fok = -1 Then GoTo Eme
        If command.Chars(command.Length - 1) = "."c Then GoTo Eme
        If command.Length >= 2 AndAlso command.Chars(1) = ":"c Then GoTo Eme
        If command.IndexOf("\") >= 0 OrElse command.IndexOf("/") >= 0 Then GoTo Eme
        If command.Chars(0) = "."c Then GoTo Eme

        ' With a real entry selected, the tree first moves to the child node at that list index,
        ' so the search runs in that folder. ContentBox is scrolled to its end and then back to
        ' ast so the caret line comes into view.
        If chn = 2 Then
            ast = TreeSearchEngine.DetailBox.SelectionStart
            TreeSearchEngine.FolderTree.SelectedNode = _
             TreeSearchEngine.FolderTree.SelectedNode.Nodes.Item(TreeSearchEngine.ItemList.SelectedItems.Item(0).Index)
            If TreeSearchEngine.ContentBox.Visible Then
                TreeSearchEngine.ContentBox.SelectionStart = TreeSearchEngine.ContentBox.Text.Length
                TreeSearchEngine.ContentBox.SelectionLength = 0
                TreeSearchEngine.ContentBox.ScrollToCaret()
                TreeSearchEngine.ContentBox.SelectionStart = ast
                TreeSearchEngine.ContentBox.Select()
                TreeSearchEngine.ContentBox.ScrollToCaret()
            End If
        Else
            ast = TreeSearchEngine.ContentBox.SelectionStart
        End If
        nameLength = command.Length
        cai = command.ToUpper()
        If chn = 3 Then TreeSearchEngine.ItemList.Select()

        '大文字小文字同一視で一致する行を選択
        TreeSearchEngine.ItemList.SelectedItems.Clear()
        For Each itm As ListViewItem In TreeSearchEngine.ItemList.Items
            ' An entry matches when it equals the name or begins with it followed by a separator
            ' and at least one more character. Name abc matches ABC and abc\x but not abcd or
            ' abc\.
            If itm.Text.Length = nameLength Then
                If itm.Text.ToUpper = cai Then
                    itm.Selected = True
                    Exit For
                End If
            ElseIf itm.Text.Length >= nameLength + 2 Then
                If itm.Text.Chars(nameLength) = NorveRaFormat.DirectorySeparator AndAlso _
                 itm.Text.Substring(0, nameLength).ToUpper = cai Then
                    itm.Selected = True
                    Exit For
                End If
            End If
        Next

        ' A match only selects and reveals the entry; history is pushed only when chn is 3.
        If TreeSearchEngine.ItemList.SelectedItems.Count >= 1 Then
            TreeSearchEngine.ItemList.FocusedItem = TreeSearchEngine.ItemList.SelectedItems.Item(0)
            EnsureItemVisible(TreeSearchEngine.ItemList.Items(TreeSearchEngine.ItemList.SelectedIndices(0))) '範囲内にする

            If chn = 3 Then TreeSearchEngine.DetailBox.Select()
            If chn = 3 Then TreeSearchEngine.PushHistory(entry)
            Exit Function
        End If

        If chn <> 3 Then RefreshSelection()

        tnn = GetActiveNode()
        ' A nonzero result from InsertNewEntry ends here without history or focus changes.
        If InsertNewEntry(command, tnn, jtm) <> 0 Then Exit Function

        ' History is recorded only when the command started from the list view (chn 2 or 3).
        If chn <> 1 Then TreeSearchEngine.PushHistory(entry)

        If chn = 3 Then
            TreeSearchEngine.DetailBox.Select()
            TreeSearchEngine.DetailBox.SelectionStart = 0
            TreeSearchEngine.ContentBox.SelectionLength = 0
        ElseIf TreeSearchEngine.ContentBox.Visible Then
            TreeSearchEngine.ContentBox.Select()
            TreeSearchEngine.ContentBox.SelectionStart = TreeSearchEngine.ContentBox.Text.Length
            TreeSearchEngine.ContentBox.SelectionLength = 0
            TreeSearchEngine.ContentBox.ScrollToCaret()
            TreeSearchEngine.ContentBox.SelectionStart = ast
            TreeSearchEngine.ContentBox.Select()
            TreeSearchEngine.ContentBox.ScrollToCaret()
        End If
        Exit Function

Eme:
        ' Every validation failure shares this error box, with the caller's message first.
        Utilities.ShowErrorTitled(message & "#から始まるオブジェクトの名前が不正です。上記の内容を確認してください", "#から始まるオブジェクト作成")
    End Function

    ''' <summary>
    ''' Compares each tab's text after its first colon, or the whole text when it has no colon,
    ''' case-insensitively, starting from page 3. A tab 4:Notes matches notes. Without a match, a
    ''' page with 0 before the name is inserted and both pending flags are set so HasPendingState
    ''' can report it; with a match that tab is selected and its first control, cast to TextBox,
    ''' gets focus. RecordHistory runs before either.
    ''' </summary>
    Private Sub SelectTabByName(ByVal name As String)
        '名前が一致するページを選択 無ければページを追加
        Dim drl As TabControl
        Dim als As Integer      'first
        Dim idx As Integer
        Dim dac As Integer
        Dim buf As String
        Dim upper As String
        drl = MainTabs

        als = 3
        idx = -1
        upper = name.ToUpper
        For dac = als To drl.TabCount - 1
            buf = drl.TabPages.Item(dac).Text
            buf = buf.Substring(buf.IndexOf(":") + 1).ToUpper
            If buf = upper Then
                idx = dac : Exit For
            End If
        Next dac
        TreeSearchEngine.RecordHistory()
        If idx = -1 Then
            Utilities.Options.InsertPage(-1, "0" & name, "", "")
            Utilities.PendingIndex = 1 : Utilities.Options.IsDirty = 1 '記録ＯＮ
        Else
            drl.SelectedIndex = idx
            CType(drl.SelectedTab.Controls.Item(0), TextBox).Select()
        End If

        drl = Nothing
    End Sub

    ''' <summary>
    ''' Goes on only when GetMoveState returns 5 and the selected name has an extension. The target
    ''' is the =!-expanded name, or the name inside the expanded current folder; the target must not
    ''' exist while its parent folder does. The extension must appear in the comma list on the first
    ''' line starting with &lt;-&gt; of the ReadExecutionText text. Returns 1 once the user has been
    ''' asked, whatever the answer or the creation outcome, and 0 otherwise.
    ''' </summary>
    Public Function CreateMissingFile() As Integer
        '選択したファイルが実在せず拡張子が<->設定にあれば長さ0で作成
        '戻り 1 作成処理へ進んだ 0 無処理
        Dim startIndex As Integer
        Dim endIndex As Integer
        Dim fis As IO.FileStream
        Dim buf As String       '親フォルダ
        Dim nam As String
        Dim commandText As String       '実行文字列
        Dim fullPath As String       'フルパス
        Dim sli() As String     '<->リスト　分解した文字格納
        Dim ext As String       '拡張子
        Dim upperExt As String       '拡張子(大文字)
        Dim fol As System.IO.FileInfo
        Dim apb As Integer
        Dim ers As String
        Dim msg As String

        If GetMoveState(startIndex, endIndex) <> 5 Then Return 0

        nam = TreeSearchEngine.ItemList.SelectedItems.Item(0).Text
        startIndex = nam.LastIndexOf("."c)
        ' A dot at position 0 or at the end gives no usable extension, so .txt and a. are skipped.
        If startIndex <= 0 OrElse startIndex = nam.Length - 1 Then Return 0

        ext = nam.Substring(startIndex + 1)
        upperExt = ext.ToUpper
        commandText = ""
        apb = TreeSearchEngine.ReadExecutionText(commandText)
        If apb = 0 Then Return 0

        ' A name containing =! is a full path in itself; FileInfo splits its expansion into folder
        ' and file name.
        If nam.IndexOf("=!") >= 0 Then
            fullPath = ExpandDrivePath(nam)
            If fullPath = nam Then Return 0
            Try
                fol = New System.IO.FileInfo(fullPath)
                buf = fol.DirectoryName
                nam = fol.Name
                If buf.Length = 0 OrElse fullPath.Length = 0 Then Return 0
            Catch
                Return 0
            End Try
        Else
            buf = GetCurrentPath()
            buf = ExpandDrivePath(buf)
        End If

        ' A three-character folder is a drive root that already ends with a separator.
        If buf.Length = 3 Then
            fullPath = buf & nam
        Else
            fullPath = buf & "\" & nam
        End If
        If Utilities.DirectoryExists(buf) = False OrElse Utilities.FileExists(fullPath) Then Return 0

        If commandText.Length <= 3 Then Return 0
        ' startIndex skips the marker: 3 at the very start, or 5 for a CR LF plus <-> further in.
        If commandText.Substring(0, 3) = "<->" Then
            startIndex = 3
        Else
            startIndex = commandText.IndexOf(ControlChars.NewLine & "<->")
            If startIndex = -1 Then Return 0
            startIndex += 5
        End If
        endIndex = commandText.IndexOf(ControlChars.NewLine, startIndex)
        If endIndex = -1 Then endIndex = commandText.Length
        If endIndex = startIndex Then Return 0
        commandText = commandText.Substring(startIndex, endIndex - startIndex).Trim
        If commandText.Length = 0 Then Return 0
        apb = 0
        ' Both sides are upper-cased and each entry is trimmed, so the line <-> txt, md matches
        ' a.TXT.
        sli = commandText.ToUpper.Split(","c)
        For Each part As String In sli
            ers = part.Trim
            If upperExt = ers Then
                apb = 2 : Exit For
            End If
        Next
        If apb = 0 Then Return 0

        msg = fullPath & ControlChars.NewLine & _
         "は実在していないファイルです。" & _
         ControlChars.NewLine & "親フォルダが実在しているので4ページの" & _
         "<->設定に従って" & ControlChars.NewLine & _
         "長さ0の同名のファイルを作成します。"
        If Utilities.ConfirmYesNoDefault(msg, "拡張子 " & ext & " のファイルの作成") = 0 Then
            Return 1
        End If

        ' Any exception from creating the file is discarded, and 1 is still returned.
        Try
            fis = New IO.FileStream(fullPath, IO.FileMode.CreateNew)
            fis.Close()
        Catch
        End Try
        Return 1
    End Function

    Private Sub ShowSelectedTabPage(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles MainTabs.FontChanged
        ' After the tab font changes, the active page is reselected, ClosingStage is set to 1 and
        ' the window-state handler runs again.
        Me.MainTabs.TabPages.Item(TreeSearchEngine.ActivePageIndex).Select()
        Utilities.ClosingStage = 1
        OnWindowStateChanged(Nothing, Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' One handler serves all three list views; sender tells which one to rebuild.
    ''' </summary>
    Private Sub OnListViewUpdate(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles FileListView.FontChanged, DetailListView.FontChanged, ItemsList.FontChanged
        'フォントが変わった場合などリストを作り直す
        RefreshListView(CType(sender, ListView))
    End Sub

    ''' <summary>
    ''' Refills a list view with FillListView and keeps the first selected index, or 0, visible. The
    ''' views map to pages 0, 1 and 2. A view on a page other than the active one is refilled while
    ''' MainTabs shows its page, and the page saved in jmp is restored afterwards. An empty view is
    ''' left as it is.
    ''' </summary>
    Private Sub RefreshListView(ByVal view As ListView)
        Dim jmp As Integer  '元のページ
        Dim chn As Integer  '0～2
        Dim anm As Integer
        Dim jmpc As Integer
        If view.Items.Count = 0 Then Exit Sub
        If view Is FileListView Then
            chn = 0
        ElseIf view Is DetailListView Then
            chn = 1
        Else
            chn = 2
        End If
        If chn = TreeSearchEngine.ActivePageIndex Then

            anm = 0
            If TreeSearchEngine.ItemList.SelectedItems.Count > 0 Then
                anm = TreeSearchEngine.ItemList.SelectedItems.Item(0).Index
            End If

            view.BeginUpdate()
            TreeSearchEngine.FolderTree.Tag = -1

            FillListView(anm)
            view.EndUpdate()
            EnsureItemVisible(view.Items(anm)) '可視範囲内に

            If Me.ViewMode = 2 Then
                ' A PendingItemIndex outside the item range, including a negative one, leaves the
                ' images unchanged.
                If PendingItemIndex >= 0 AndAlso PendingItemIndex < TreeSearchEngine.ItemList.Items.Count Then
                    jmpc = 1
                Else
                    jmpc = 0
                End If
                If jmpc = 1 Then
                    TreeSearchEngine.ItemList.Items.Item(PendingItemIndex).ImageIndex += 1
                End If
            End If
        Else
            jmp = TreeSearchEngine.ActivePageIndex
            MainTabs.SelectedIndex = chn
            anm = 0
            If TreeSearchEngine.ItemList.SelectedItems.Count > 0 Then _
             anm = TreeSearchEngine.ItemList.SelectedItems.Item(0).Index
            view.BeginUpdate()
            TreeSearchEngine.FolderTree.Tag = -1
            FillListView(anm)
            view.EndUpdate()

            EnsureItemVisible(view.Items(anm)) '可視範囲内に

            MainTabs.SelectedIndex = jmp
        End If

    End Sub

    ''' <summary>
    ''' Clears both flags that SelectTabByName sets when it adds a page.
    ''' </summary>
    Private Sub ClearPendingFlags()
        Utilities.PendingIndex = 0
        Utilities.Options.IsDirty = 0
    End Sub

    ''' <summary>
    ''' True only when SaveState is 0 and PendingIndex or Options.IsDirty equals 1.
    ''' </summary>
    Private Function HasPendingState() As Boolean
        If Utilities.SaveState <> 0 OrElse _
         (Utilities.PendingIndex <> 1 AndAlso Utilities.Options.IsDirty <> 1) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The return value holds "0" padded with spaces to 32 characters, eight zeros, PendingTextA,
    ''' "DirBasic" padded to 32, eight zeros, PendingTextB and the position text. header receives
    ''' 0000, 6 as four hex digits, then eight hex digits each for PendingTextA's length plus 40,
    ''' PendingTextB's length plus 40 and the position text's length. A 10-character PendingTextA is
    ''' written as 00000032.
    ''' </summary>
    Private Function BuildHeaderText(ByRef header As String) As String
        Dim position As String

        position = BuildPositionText()
        header = "0000" & (6).ToString("X4") & _
         (40 + NorveRaFormat.PendingTextA.Length).ToString("X8") & _
         (40 + NorveRaFormat.PendingTextB.Length).ToString("X8") & _
         position.Length.ToString("X8")
        BuildHeaderText = "0" & New String(" "c, 32 - "0".Length) & _
         "00000000" & NorveRaFormat.PendingTextA & "DirBasic" & _
         New String(" "c, 32 - "DirBasic".Length) & _
         "00000000" & NorveRaFormat.PendingTextB & position
    End Function

    ''' <summary>
    ''' Writes 2, then 6 as four hex digits, then six eight-digit upper-case hex fields: window X,
    ''' Y, width, height, DirtyCount and the selected tab index, 53 characters in all. An X of 100
    ''' is written 00000064, and a negative coordinate such as -1 as FFFFFFFF.
    ''' </summary>
    Private Function BuildPositionText() As String
        'ウィンドウの位置と大きさ、選択ページ
        BuildPositionText = "2" & (6).ToString("X4") & _
         Utilities.WindowLocation.X.ToString("X8") & Utilities.WindowLocation.Y.ToString("X8") & _
         Utilities.WindowSize.Width.ToString("X8") & Utilities.WindowSize.Height.ToString("X8") & _
         Utilities.DirtyCount.ToString("X8") & _
         Me.MainTabs.SelectedIndex.ToString("X8")
    End Function

End Class
