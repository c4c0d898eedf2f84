' Converts between a folder tree and an outline text in which each line's count of leading periods
' gives its depth, and the non-period lines after it form that node's memo. Export walks a node
' recursively through AppendNodeTree and FormatNodeLine and writes into
' TreeExporter.OutputBuilder; ShowImportDialog then sends the result to a page, a file or the
' clipboard. Import starts in OnImportClicked, which loads text from a file, the clipboard or a
' text page into TreeExporter.OutputText and starts a worker thread. RunImport drives the
' recursive ProcessImportText, which reads lines through ReadNextLine and FindNextDelimiter and
' cleans titles with ExtractTitle. These methods share the cursor fields _readPosition,
' _nextLevelOffset, _currentLine and _currentBody, so reads must happen in strict sequence. A
' negative _nextLevelOffset is an error code, which ApplyImportAction turns into a message.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'ノードとその下層を階層化テキストとして出力
    Private Sub AppendNodeTree(ByVal absNode As TreeNode, ByVal indentOffset As Integer, ByVal indent As Integer)
        ' Writes one line for absNode (CR LF, indent periods, node text, memo), then recurses so
        ' every descendant follows at indent + 1. After the children, any entries counted by the
        ' node tag's HitCount are written one level deeper beneath a (((---))) marker line, which
        ' ProcessImportText recognises on re-import.
        Dim i As Integer, tabCount As Integer, num As Integer, nodeCount As Integer
        Dim memoText As String, notice As String, title As String
        Dim indentDots As String = New String("."c, indent)
        title = "" : nodeCount = absNode.GetNodeCount(False)
        'オフセットを適用したパスを取得
        If indentOffset >= 3 Then
            title = BuildNodePath(absNode, False)
            If title.Length <= indentOffset Then : title = "." : Else : title = title.Substring(indentOffset) : End If
        Else : title = BuildNodePath(absNode, False).Substring(indentOffset)
        End If
        'メモ欄テキストをホルト
        notice = NorveRaFormat.ReadNodeName(CType(absNode.Tag, NodeTag).Index)
        'メモ欄を置換
        tabCount = notice.IndexOf(NorveRaFormat.TerminatorChar) : If tabCount > 0 Then
            ' The memo is the text after the first TerminatorChar of the stored name; a terminator
            ' at position 0 leaves no memo.
            memoText = notice.Substring(tabCount + 1)
            ' A memo line that starts with a period would be read back as a new hierarchy line, so
            ' each such line gets a leading space; the next check covers the memo's first line,
            ' which has no CR LF before it.
            memoText = memoText.Replace(ChrW(&HD) & ChrW(&HA) & ChrW(&H2E), ChrW(&HD) & ChrW(&HA) & " " & ChrW(&H2E))
            If memoText.Length > 0 AndAlso memoText(0) = ChrW(&H2E) Then : memoText = " " + memoText : End If
            ' The memo starts on its own line below the node text.
            memoText = ChrW(&HD) & ChrW(&HA) & memoText
        Else : memoText = ""
        End If
        '階層化マーク挿入
        notice = absNode.Text : tabCount = notice.IndexOf(ChrW(&H5C))
        ' A backslash that is neither the first nor the last character makes the text look like a
        ' path, so it is prefixed with <<\>>. ExtractTitle strips that marker on import when every
        ' backslash-separated part is valid.
        If tabCount >= 1 AndAlso tabCount <= notice.Length - 2 Then : notice = "<<\>>" & notice : End If
        ' Style 0 escapes a leading period as (.) so it is not counted as an extra level. Any
        ' other style prefixes the icon as one bracketed half-width hex digit; for example,
        ' ImageIndex \ ImageStride = 11 gives [B], which ExtractTitle reads back as the image
        ' code.
        If _numberingStyle = 0 Then
            If notice(0) = "." Then : notice = "(.)" & notice.Substring(1) : End If
        Else
            notice = "[" & "0123456789ABCDEF０１２３４５６７８９ＡＢＣＤＥＦ"(absNode.ImageIndex \ NorveRaFormat.ImageStride) & "]" & notice
        End If
        TreeExporter.OutputBuilder.Append(ChrW(&HD) & ChrW(&HA) & indentDots & notice & memoText)
        '下層のノードを取得
        If nodeCount > 0 Then
            ' Children are visited in index order, so the text keeps sibling order.
            For i = 0 To nodeCount - 1
                AppendNodeTree(absNode.Nodes(i), indentOffset, indent + 1)
            Next
        End If
        If Not title.EndsWith(NorveRaFormat.DirectorySeparator.ToString) Then : title += NorveRaFormat.DirectorySeparator : End If
        num = CType(absNode.Tag, NodeTag).HitCount
        'メモ欄の追加内容があればここに挿入
        If num > 0 Then
            ' Hit entries sit one period deeper than the node, on the same level as the marker
            ' line.
            indentDots += ChrW(&H2E)
            TreeExporter.OutputBuilder.Append(ChrW(&HD) & ChrW(&HA) & indentDots & ChrW(&H28) & ChrW(&H28) & ChrW(&H28) & ChrW(&H2D) & ChrW(&H2D) & ChrW(&H2D) & ChrW(&H29) & ChrW(&H29) & ChrW(&H29))
            ' FormatNodeLine takes num ByRef, and the loop stops only once num becomes 0 through
            ' that reference. So at least one entry is written whenever HitCount is positive.
            Do
                TreeExporter.OutputBuilder.Append(ChrW(&HD) & ChrW(&HA) & indentDots & FormatNodeLine(num))
            Loop While num <> 0
        End If
    End Sub

    ''' <summary>
    ''' Formats one stored entry the way AppendNodeTree formats a node: the title, then escaped memo
    ''' lines after CR LF.
    ''' </summary>
    Private Function FormatNodeLine(ByRef nm As Integer) As String
        Dim num As Integer
        Dim tmpStr0 As String, title As String
        Dim index As Integer
        ' The icon code is the character after the entry's start, masked with LowNibbleMask. It
        ' indexes the same digit string that nodes use.
        num = AscW(NorveRaFormat.DataText(nm + 1)) And NorveRaFormat.LowNibbleMask
        tmpStr0 = NorveRaFormat.ReadNodeEntryNoTerm(nm)
        index = tmpStr0.IndexOf(NorveRaFormat.TerminatorChar)
        If index > 0 Then
            ' The title is the text before the first TerminatorChar; the rest is the memo, escaped
            ' so that none of its lines starts with a period.
            title = tmpStr0.Substring(0, index) : tmpStr0 = tmpStr0.Substring(index + 1)
            tmpStr0 = tmpStr0.Replace(ChrW(&HD) & ChrW(&HA) & ChrW(&H2E), ChrW(&HD) & ChrW(&HA) & " " & ChrW(&H2E))
            If tmpStr0.Length > 0 AndAlso tmpStr0(0) = ChrW(&H2E) Then : tmpStr0 = " " + tmpStr0 : End If
            tmpStr0 = ChrW(&HD) & ChrW(&HA) + tmpStr0
        Else : title = tmpStr0.Substring(0) : tmpStr0 = ""
        End If
        If _numberingStyle = 0 Then
            If title(0) = "." Then : title = "(.)" + title.Substring(1) : End If
        Else
            title = "[" & "0123456789ABCDEF０１２３４５６７８９ＡＢＣＤＥＦ"(num) & "]" & title
        End If
        Return title & tmpStr0
    End Function

    ''' <summary>
    ''' Enters the busy state and sets the progress and completion texts. Command 30 is set before
    ''' the worker thread on TreeExporter.ExecuteCommand is started, so the thread sees it.
    ''' </summary>
    Private Sub StartImportThread()
        EnterBusyState()
        TreeExporter.MaxDepth = 0 : TreeExporter.TextSuffix = "階層化テキストをインポートしています" : TreeExporter.TextPrefix = "インポートを終了しました"
        Utilities.MessageTitle = "階層化テキストの読み込み" : Utilities.WorkerThread = New Thread(AddressOf TreeExporter.ExecuteCommand)
        StatusLabel.Text = TreeExporter.TextSuffix & " Escキーで中断できます"
        TreeExporter.Command = 30
        Utilities.WorkerThread.Start()
    End Sub

    ''' <summary>
    ''' Parses from a clean state and moves the produced data from OutputBuilder into OutputText. It
    ''' always returns 0; parse errors are left in _nextLevelOffset instead.
    ''' </summary>
    Public Function RunImport() As Integer

        ' A _parseState of 0 makes ProcessImportText normalise the input and read the first line
        ' before parsing.
        TreeExporter.ProgressCount = 0 : _parseState = 0 : ProcessImportText()

        _currentLine = "" : _currentBody = ""
        TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString

        TreeExporter.ResetOutputBuilder()

        Return 0

    End Function

    ''' <summary>
    ''' Parses one level of the outline and calls itself for each deeper level, appending encoded
    ''' entries to OutputBuilder. It returns when the next line is shallower than its starting
    ''' level, or when _nextLevelOffset turns negative, which every caller passes upward.
    ''' </summary>
    Private Sub ProcessImportText()

        Dim i As Integer, pos As Integer, tabCount As Integer, separatorIndex As Integer

        ' sb collects the uppercased titles already used at this level, so duplicate detection in
        ' ExtractTitle only compares siblings.
        Dim sb As New StringBuilder()
        Dim entryTitle As String = ""
        Dim delimiter As String

        If _parseState = 0 Then
            '0段目は無いので1ずつ追加していく
            delimiter = ""
            ' The hierarchy delimiter is a single period; each extra leading period is one level
            ' deeper.
            delimiter += ChrW(&H2E)
            ' Terminator and separator characters in the input become spaces so they cannot clash
            ' with the data format. Every line-break style then becomes SeparatorChar, and one
            ' SeparatorChar is prepended, so every line, the first included, begins right after a
            ' separator. Example: "A" CR LF ".B" becomes separator, "A", separator, ".B".
            TreeExporter.OutputText = NorveRaFormat.SeparatorChar & TreeExporter.OutputText.Replace(NorveRaFormat.TerminatorChar, Chr(32)).Replace(NorveRaFormat.SeparatorChar, Chr(32)).Replace(vbCrLf, NorveRaFormat.SeparatorChar).Replace(vbCr, NorveRaFormat.SeparatorChar).Replace(vbLf, NorveRaFormat.SeparatorChar)

            If delimiter.Length >= 2 Then
                '階層化デリミタの前にある空白を除去
                TreeExporter.ResetOutputBuilder()
                pos = 0
                Do
                    i = TreeExporter.OutputText.IndexOf(delimiter, pos)
                    If i = -1 Then
                        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(pos, TreeExporter.OutputText.Length - pos))
                        Exit Do
                    End If
                    separatorIndex = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.SeparatorChar, i)
                    If separatorIndex < pos Then
                        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(pos, i - pos))
                    Else
                        separatorIndex += 1
                        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(pos, separatorIndex - pos))
                        If separatorIndex < i AndAlso TreeExporter.OutputText.Substring(separatorIndex, i - separatorIndex).Trim.Length >= 1 Then
                            TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(separatorIndex, i - separatorIndex))
                        End If
                    End If
                    TreeExporter.OutputBuilder.Append(delimiter) : pos = i + delimiter.Length
                    If pos >= TreeExporter.OutputText.Length Then : Exit Do : End If
                Loop
                TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString() : TreeExporter.ResetOutputBuilder()
            End If

            ' Reading starts just past the leading separator. The search pattern is a separator
            ' plus a period, which marks the start of any hierarchy line; text before the first
            ' such line is skipped.
            _readPosition = 1 : _lastError = NorveRaFormat.SeparatorChar & delimiter : ReadNextLine()
            ' No hierarchy line was found. The code is -10 when the input was empty and -20 when
            ' text exists but no line starts with a period.
            If _nextLevelOffset = 0 Then
                If _currentBody.Length = 0 Then : _nextLevelOffset = -10 : Else : _nextLevelOffset = -20 : End If : Return
            End If

            TreeExporter.ResetOutputBuilder()

            ' Whether [x] prefixes are read as icons is decided once for the whole import, judged
            ' only from the first hierarchy line.
            _parseState = 1 : _hasImageCode = 0

            If NorveRaFormat.UseExtendedRanges Then
                ' With UseExtendedRanges, a first line such as "[A]Title" turns icon reading on.
                If _currentLine.Length >= 4 AndAlso _currentLine(0) = ChrW(&H5B) AndAlso _currentLine(2) = ChrW(&H5D) Then
                    _hasImageCode = 1
                Else
                    ' When the first line is the (((---))) marker, the check moves to the line
                    ' after it. _readPosition is that line's start, and adding the current period
                    ' count lands on its first character after the periods, because exported hit
                    ' entries use the same count as the marker.
                    If _currentLine = ChrW(&H28) & ChrW(&H28) & ChrW(&H28) & ChrW(&H2D) & ChrW(&H2D) & ChrW(&H2D) & ChrW(&H29) & ChrW(&H29) & ChrW(&H29) AndAlso _readPosition > 0 AndAlso TreeExporter.OutputText.Length > _readPosition + _nextLevelOffset + 2 Then
                        If TreeExporter.OutputText.Chars(_readPosition + _nextLevelOffset) = ChrW(&H5B) AndAlso TreeExporter.OutputText.Chars(_readPosition + _nextLevelOffset + 2) = ChrW(&H5D) Then
                            _hasImageCode = 1
                        End If
                    End If
                End If
            End If

        End If

        ' A negative _parseState means a deeper level inside a (((---))) section is being read.
        ' Those lines are consumed and level changes are still tracked, but nothing is appended
        ' for them.
        If _parseState < 0 Then

            '階層化整形モード
            Dim baseLevel As Integer = _nextLevelOffset
            '整形開始
            Do
                ReadNextLine()
                If _nextLevelOffset > baseLevel Then
                    ' A jump of more than one level is flattened to exactly one deeper; for
                    ' example, base 2 followed by a line with five periods is treated as level 3.
                    If _nextLevelOffset > baseLevel + 1 Then : _nextLevelOffset = baseLevel + 1 : End If
                    ProcessImportText()
                    If _nextLevelOffset < 0 Then : Exit Sub : End If
                End If
                If _nextLevelOffset < baseLevel Then : Exit Do : End If
            Loop

        Else

            '非整形モード

            Dim baseLevel As Integer = _nextLevelOffset, rewriteAt As Integer, rewriteTo As Integer

            ' rewriteAt marks where this level's first entry begins, and rewriteTo follows the
            ' start of its latest entry, so their lead characters can be rewritten after the loop.
            ' tabCount is the counter that ExtractTitle updates.
            rewriteAt = TreeExporter.OutputBuilder.Length : rewriteTo = rewriteAt : tabCount = 0

            Do

                ' Only the first marker seen while _parseState is positive switches mode. After
                ' it, this level's entries use the other lead-character range, and deeper levels
                ' are skipped.
                If _parseState > 0 AndAlso _currentLine = ChrW(&H28) & ChrW(&H28) & ChrW(&H28) & ChrW(&H2D) & ChrW(&H2D) & ChrW(&H2D) & ChrW(&H29) & ChrW(&H29) & ChrW(&H29) Then

                    '(((---)))が記されていれば整形モードに変える
                    _parseState = -_parseState : ReadNextLine()

                Else

                    ' A positive _parseState also counts entries; only its sign is tested in this
                    ' code.
                    If _parseState > 0 Then : _parseState += 1 : End If

                    'ノードテキストとメモ欄テキストを結合し、改行コードを整理してデータ部に挿入
                    entryTitle = ExtractTitle(sb, tabCount)
                    ' ExtractTitle returns an empty string on an illegal character and leaves a
                    ' negative _nextLevelOffset for the callers.
                    If entryTitle.Length = 0 Then : Exit Sub : End If

                    ' The title must be taken before this call, because reading the next line also
                    ' fills _currentBody with the text between the two hierarchy lines, which is
                    ' the memo of the entry being written.
                    ReadNextLine()

                    rewriteTo = TreeExporter.OutputBuilder.Length

                    If _parseState > 0 Then
                        ' The character after OpenStartChar carries the icon code, offset by 96
                        ' for ordinary entries and by 64 for entries after a (((---))) marker, so
                        ' the two kinds differ by 32.
                        TreeExporter.OutputBuilder.Append(NorveRaFormat.OpenStartChar & ChrW(96 + _imageCode) & entryTitle)
                    Else
                        TreeExporter.OutputBuilder.Append(NorveRaFormat.OpenStartChar & ChrW(64 + _imageCode) & entryTitle)
                    End If

                    'メモ欄テキストの改行コードは置き換えられていないので、ここで整形して挿入
                    If _currentBody.Length >= 2 Then
                        ' Separators inside the memo were line breaks in the input and become CR
                        ' LF again. The memo follows a TerminatorChar, and the entry ends with
                        ' SeparatorChar.
                        TreeExporter.OutputBuilder.Append(NorveRaFormat.TerminatorChar & _currentBody.Replace(NorveRaFormat.SeparatorChar, vbCrLf) & NorveRaFormat.SeparatorChar)
                    Else
                        ' FindNextDelimiter reports an empty memo as a lone SeparatorChar, so both
                        ' forms mean the entry has no memo.
                        If _currentBody.Length = 0 OrElse _currentBody = NorveRaFormat.SeparatorChar Then : TreeExporter.OutputBuilder.Append(NorveRaFormat.SeparatorChar)
                        Else : TreeExporter.OutputBuilder.Append(NorveRaFormat.TerminatorChar & _currentBody & NorveRaFormat.SeparatorChar) : End If
                    End If

                    '処理したノード数をカウント
                    TreeExporter.ProgressCount += 1
                    ' Progress is reported once per 500 entries.
                    If TreeExporter.ProgressCount Mod 500 = 0 Then : TreeExporter.ReportProgress(TreeExporter.ProgressCount) : End If

                End If

                If _nextLevelOffset > baseLevel Then
                    If _nextLevelOffset > baseLevel + 1 Then : _nextLevelOffset = baseLevel + 1 : End If
                    ProcessImportText() : If _nextLevelOffset < 0 Then : Exit Sub : End If
                End If

                ' A shallower line ends this level; the caller's loop then handles it against its
                ' own base level.
                If _nextLevelOffset < baseLevel Then : Exit Do : End If

            Loop

            ' If at most one entry was written at this level, its lead character becomes
            ' DashMarkerChar. Otherwise the first entry's becomes OpenMarkerChar and the last
            ' one's CloseMarkerChar; for example, siblings A, B, C get open, unchanged, close.
            If rewriteAt = rewriteTo Then

                If TreeExporter.OutputBuilder.Length > rewriteAt Then : TreeExporter.OutputBuilder(rewriteAt) = NorveRaFormat.DashMarkerChar : End If

            Else
                TreeExporter.OutputBuilder(rewriteAt) = NorveRaFormat.OpenMarkerChar : TreeExporter.OutputBuilder(rewriteTo) = NorveRaFormat.CloseMarkerChar
            End If

            ' Leaving the level that entered the marker section restores positive mode for its
            ' parent.
            If _parseState < 0 Then : _parseState = -_parseState : End If

        End If

    End Sub

    '階層化テキストからデータへの変換
    'データの多言語文字の取扱に特別な注意が必要
    Private Function ExtractTitle(ByRef seenTitles As StringBuilder, ByRef tcount As Integer) As String

        Dim i As Integer, offset As Integer
        Dim notice As String, title As String, result As String
        Dim segments() As String

        ' Turns _currentLine into a title in several steps. It reads an optional [x] icon prefix
        ' into _imageCode, accepts a <<\>> path, rejects or replaces special characters, trims,
        ' and limits the length to 178. It then makes the title unique among its siblings using
        ' seenTitles, where tcount counts consecutive new titles.
        _imageCode = 0

        ' This only runs when the first line had an icon prefix; "[B]Notes" gives code 11 and the
        ' title "Notes".
        If _hasImageCode = 1 AndAlso _currentLine.Length >= 4 AndAlso _currentLine.Chars(0) = ChrW(&H5B) AndAlso _currentLine.Chars(2) = ChrW(&H5D) Then
            _imageCode = ("0123456789ABCDEF０１２３４５６７８９ＡＢＣＤＥＦ").IndexOf(_currentLine.Chars(1))
            If _imageCode >= 0 Then
                ' Full-width digits and letters sit 16 places after their half-width forms in the
                ' lookup string, so both map to 0 to 15.
                If _imageCode >= 16 Then : _imageCode -= 16 : End If : _currentLine = _currentLine.Substring(3)
                If _currentLine.Length = 0 Then : _currentLine = "無題" : End If
            Else
                _imageCode = 0
            End If
        End If

        offset = 0

        ' The <<\>> marker is honoured outside (((---))) sections and needs at least three
        ' characters after it.
        If _parseState >= 0 AndAlso _currentLine.Length >= 8 AndAlso _currentLine.Substring(0, 5) = "<<\>>" Then
            '"<<\>>"に続く文字列が、適正な階層化デリミタが行われた行を構成するか確認する
            Dim pathText As String = _currentLine.Substring(5)
            segments = pathText.Split(New Char() {ChrW(&H5C)})
            If segments.Length = 0 Then
                GoTo NamSubseikeiExit
            Else
                For Each segment As String In segments
                    ' Each backslash-separated part must be 1 to 178 characters long, contain none
                    ' of _invalidChars and have no surrounding whitespace. Any failure keeps the
                    ' marker in the title and falls back to the normal character checks.
                    If segment.Length = 0 OrElse segment.Length > 178 Then : GoTo NamSubseikeiExit : End If
                    If segment.IndexOfAny(_invalidChars) = -1 Then
                        If segment.Length <> segment.Trim.Length Then : GoTo NamSubseikeiExit : End If
                    Else
                        GoTo NamSubseikeiExit
                    End If
                Next
                ' offset 1 records that the path was accepted, so the character checks and
                ' substitutions below are skipped.
                _currentLine = _currentLine.Substring(5) : offset = 1
            End If
        End If
NamSubseikeiExit:

        If offset = 0 Then
            ' _illegalChars is tested only after _invalidChars matched. An illegal character
            ' aborts with -100 minus its code; a character with code 9 gives -109, which
            ' ApplyImportAction reports as 9.
            If _currentLine.IndexOfAny(_invalidChars) >= 0 Then
                If _currentLine.IndexOfAny(_illegalChars) >= 0 Then
                    _nextLevelOffset = -100 - AscW(_currentLine(_currentLine.IndexOfAny(_illegalChars))) : result = ""

                    GoTo NamSubExit

                Else
                    ' Otherwise each of the nine _configName strings is replaced by the matching
                    ' _configPath string.
                    For i = 0 To 8
                        _currentLine = _currentLine.Replace(_configName(i), _configPath(i))
                    Next
                End If
            End If
        End If
        _currentLine = _currentLine.Trim()

        ' Titles longer than 178 characters are cut to 175 plus "---", exactly 178.
        If _currentLine.Length > 178 Then : _currentLine = _currentLine.Substring(0, 175) + "---" : End If

        '重複タイトル検出モードか否か
        If tcount > _duplicateCheckLimit Then

            ' After more than _duplicateCheckLimit consecutive new titles at this level, titles
            ' are taken as they are, without searching seenTitles.
            result = _currentLine

        Else

            ' The comparison ignores case, and each title is wrapped in TerminatorChar so that one
            ' title cannot match inside another.
            title = _currentLine.ToUpper
            notice = NorveRaFormat.TerminatorChar & title & NorveRaFormat.TerminatorChar

            If seenTitles.Length = 0 Then
                seenTitles.Append(notice) : result = _currentLine
            Else
                ' i counts attempts: the plain title first, then TITLE(2), TITLE(3) and so on,
                ' until an unused form is found. A second sibling "memo" after "Memo" becomes
                ' "memo(2)".
                i = 1
                Do
                    ' A collision resets tcount, so duplicate checking stays on while repeats keep
                    ' appearing.
                    If seenTitles.ToString.LastIndexOf(notice) = -1 Then
                        seenTitles.Append(notice) : tcount += 1
                        If i = 1 Then
                            result = _currentLine : Exit Do
                        Else
                            ' The numbered form is kept within 178 characters. When it is too
                            ' long, the title is cut to 173 minus the digit count and followed by
                            ' the number and "---"; for i = 2 that is 172 + 3 + 3 = 178.
                            If _currentLine.Length + 2 + i.ToString.Length <= 178 Then : result = _currentLine & ChrW(&H28) & i.ToString & ChrW(&H29)
                            Else : result = _currentLine.Substring(0, 173 - i.ToString.Length) & ChrW(&H28) & i.ToString & ChrW(&H29) & ChrW(&H2D) & ChrW(&H2D) & ChrW(&H2D) : End If
                            Exit Do
                        End If
                    Else : tcount = 0
                    End If
                    i += 1
                    notice = NorveRaFormat.TerminatorChar & title & ChrW(&H28) & i.ToString & ChrW(&H29) & NorveRaFormat.TerminatorChar
                Loop
            End If

        End If

NamSubExit:

        Return result

    End Function

    '次のデータ行のタイトル・メモ欄を抽出する
    Private Sub ReadNextLine()

        ' Moves to the next hierarchy line, setting _nextLevelOffset to its number of leading
        ' periods and _currentLine to the text after them, while _currentBody receives the
        ' preceding memo. At the end of input _nextLevelOffset is 0, which is below every level's
        ' base and so unwinds all levels.
        Dim i As Integer, pos As Integer, num As Integer, indent As Integer
        pos = FindNextDelimiter() : _nextLevelOffset = 0 : _currentLine = ""
        If pos <= -1 Then : Exit Sub : End If
        ' When the last line has no separator after it, the line runs to the end of the text, and
        ' _readPosition is set to the length so the next read returns -2. Otherwise the line ends
        ' just before the separator that precedes _readPosition.
        If _readPosition = -1 Then
            _currentLine = TreeExporter.OutputText.Substring(pos) : _readPosition = TreeExporter.OutputText.Length
        Else : _currentLine = TreeExporter.OutputText.Substring(pos, _readPosition - pos - 1)
        End If
        ' pos points at the first period, so counting starts at index 1; "...Title" gives level 3
        ' and the title "Title".
        indent = -1 : num = _currentLine.Length - 1
        For i = 1 To num
            If Not _currentLine(i) = ChrW(&H2E) Then : indent = i : Exit For : End If
        Next

        ' A line made only of periods takes its length as the level and an empty title, which
        ' becomes 無題.
        If indent = -1 Then
            _nextLevelOffset = num + 1 : _currentLine = ""
        Else
            _nextLevelOffset = indent : _currentLine = _currentLine.Substring(indent)
        End If

        If _currentLine.Length = 0 Then : _currentLine = "無題" : End If

    End Sub

    'データの次のタイトルの位置を知る
    Private Function FindNextDelimiter() As Integer

        ' Finds the next separator-plus-period pattern from the read position and returns the
        ' index of its first period: -1 when none remains, -2 when the input is used up. The text
        ' skipped over is stored as _currentBody, and _readPosition moves to the start of the line
        ' after the one found.
        Dim index As Integer

        _currentBody = ""
        If _readPosition >= TreeExporter.OutputText.Length Then : Return -2 : End If

        ' The search starts one character back, so a hierarchy line that begins exactly at
        ' _readPosition is found through the separator before it; this is also how the first line
        ' is found with _readPosition 1.
        index = TreeExporter.OutputText.IndexOf(_lastError, _readPosition - 1)
        If index = -1 Then : _currentBody = TreeExporter.OutputText.Substring(_readPosition) : Return -1 : End If
        ' index equals _readPosition - 1 only when no memo lies between the two lines, which gives
        ' an empty body.
        If index < _readPosition Then : _currentBody = "" : Else : _currentBody = TreeExporter.OutputText.Substring(_readPosition, index - _readPosition) : End If
        index += _lastError.Length - 1
        If _currentBody.Length = 0 Then : _currentBody = NorveRaFormat.SeparatorChar : End If

        ' _readPosition becomes the character after the separator that ends the found line, or -1
        ' when that line is the last.
        _readPosition = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, index)
        If Not _readPosition = -1 Then : _readPosition += 1 : End If

        Return index

    End Function

    'インポート結果をデータに適用する
    Private Function ApplyImportAction() As Integer

        ' Applies the parsed result. A negative _nextLevelOffset becomes an error message and a
        ' return of -1. Otherwise source 1 inserts the data through AddNewEntry and CommitPathEdit
        ' and returns 9; other sources build a label from the selected node, hand over to
        ' RunMerge(3) and return -9.
        Dim pos As Integer, nodeIndex As Integer
        Dim notice As String = ""
        Dim tmpstr0 As String
        Dim curPage As Integer, tmpint0 As Integer

        If _nextLevelOffset < 0 Then

            If _nextLevelOffset = -10 Then '入力テキストが0
                notice = "入力データがありません。"
            ElseIf _nextLevelOffset = -20 Then
                notice = "階層化を示す行(先頭に半角ピリオドの'.'がある行)が検出されませんでした。"
            ElseIf _nextLevelOffset = -30 Then
                notice = "階層の深度が連続していません。下の階層への二段以上の飛び越しは認められません。"
            ElseIf _nextLevelOffset <= -100 AndAlso _nextLevelOffset >= -131 Then
                notice = "タイトル行にテキストデータとみなされない不正文字コード(" & (-_nextLevelOffset - 100).ToString & ")を検出しました。"
            Else : notice = "未定義のエラーが発生しました。"
            End If
            MsgBox(notice, MsgBoxStyle.Critical, Utilities.MessageTitle) : ClearDetailText() : TreeExporter.OutputText = "" : Return -1

        Else

            _nextLevelOffset = 0

            pos = _importSource

            If pos = 1 Then
                ' Presetting -100 means the import continues only if AddNewEntry leaves the value
                ' at 0.
                _nextLevelOffset = -100 : AddNewEntry(1, 2)
                ' Any value other than 0 after AddNewEntry ends the import with 9.
                If Not _nextLevelOffset = 0 Then : Return 9 : Else : _nextLevelOffset = 0 : End If
                tmpstr0 = ResolveSelectionText()
                ' The text to commit is the selection path, a separator, the root's two data
                ' characters at its index, its text, a separator, and then the parsed entries.
                nodeIndex = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
                'データ部にテキストを挿入
                TreeExporter.OutputText = tmpstr0 & NorveRaFormat.SeparatorChar & NorveRaFormat.DataText.Substring(nodeIndex, 2) & TreeExporter.SourceRoot.Text & NorveRaFormat.SeparatorChar & TreeExporter.OutputText
                ' ErrorCount is 1 only during CommitPathEdit, and HeaderText is saved and restored
                ' around the call. A result of 0 reselects the tree and expands the newly added
                ' last child; a result of 1 adds a note that the data was unchanged.
                curPage = TreeSearchEngine.ActivePageIndex : TreeExporter.ErrorCount = 1 : notice = TreeExporter.HeaderText : pos = CommitPathEdit() : TreeExporter.HeaderText = notice : TreeExporter.ErrorCount = 0
                If pos = 0 Then
                    RestoreSelection()
                    MainTabs.SelectedIndex = curPage
                    TreeSearchEngine.FolderTree.Select() : TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.SelectedNode.LastNode : TreeSearchEngine.FolderTree.SelectedNode.Expand()
                Else
                    If pos = 1 Then : TreeExporter.TextPrefix += ChrW(&HD) & ChrW(&HA) & "データは変更されませんでした。" : End If
                End If
            Else
                tmpstr0 = ResolveSelectionText()
                nodeIndex = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
                notice = TreeSearchEngine.FolderTree.SelectedNode.Text
                pos = notice.LastIndexOf(NorveRaFormat.DirectorySeparator)
                ' Same rule as on export: a directory separator that is neither first nor last
                ' splits the text, and only the part after the last separator becomes the label.
                If pos >= 1 AndAlso pos <= TreeSearchEngine.FolderTree.SelectedNode.Text.Length - 2 Then : pos = pos + 1
                Else : pos = 0
                End If
                ' The label uses DashMarkerChar as its lead character and keeps the icon character
                ' that follows the node's start in the data.
                TreeExporter.TargetText = tmpstr0 & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & NorveRaFormat.DataText.Substring(nodeIndex + 1, 1) & notice.Substring(pos)
                'メモ欄の情報とともに新設したラベルを挿入
                tmpint0 = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, nodeIndex) : If tmpint0 <= nodeIndex + 2 Then : Return 9 : End If
                ' The selected node's memo, which is the text after its TerminatorChar, is copied
                ' onto the new label.
                notice = NorveRaFormat.DataText.Substring(nodeIndex, tmpint0 - nodeIndex) : tmpint0 = notice.IndexOf(NorveRaFormat.TerminatorChar) : If Not tmpint0 = -1 Then : TreeExporter.TargetText += NorveRaFormat.TerminatorChar & notice.Substring(tmpint0 + 1) : End If
                TreeExporter.OutputText = TreeExporter.TargetText & NorveRaFormat.SeparatorChar & TreeExporter.OutputText : ClearDetailText()
                TreeExporter.LastExitCode = TreeSearchEngine.ActivePageIndex
                RunMerge(3)
                Return -9
            End If

        End If

        Return 9

    End Function

    'フォームの指定領域を解放する
    Private Sub ClearImportState()

        TreeExporter.OutputText = "" : TreeExporter.TargetText = "" : NorveRaFormat.ResultText = "" : TreeExporter.ResetOutputBuilder() : System.GC.Collect()

    End Sub

    'インポート前処理のエントリポイント
    Private Sub OnImportClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem383.Click

        ' Import is offered only on the first three pages and with a tree node selected.
        If TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing Then
            Dim tmpint0 As Integer, idx As Integer, i As Integer, k As Integer, sourceList As String, importForm As TextImportForm
            TreeSearchEngine.FolderTree.Select() : LastRootPath = ResolveSelectionText()
            ' The dialog list holds "code,label" pairs separated by CR: 0 for a file, 1 for the
            ' clipboard, and each tab page's index from 3 onward.
            sourceList = "0,ファイル"
            ' The clipboard is offered only when it holds text. It is checked again after the
            ' dialog, since it can change while the dialog is open. ContainsData also answers an
            ' empty clipboard, for which Mono's GetDataObject is Nothing.
            If System.Windows.Forms.Clipboard.ContainsData(DataFormats.Text) Then
                sourceList = sourceList & ChrW(&HD) & "1,クリップボード"
            End If
            i = MainTabs.TabPages.Count - 1
            For k = 3 To i
                sourceList = sourceList & ChrW(&HD) & k.ToString() & "," & MainTabs.TabPages(k).Text
            Next
            importForm = New TextImportForm()
            With importForm
                ._sourceText = sourceList : If TopMost Then : importForm.TopMost = True : End If : .ShowDialog()
                'ダイアログで適用すべき要素をメンバから受け取る
                tmpint0 = Integer.Parse(DirectCast(.Tag, String)) : idx = ._selectedTypeIndex : i = ._selectedPageNumber : .Dispose()
            End With
            ' A Tag of 0 cancels. Any other value is kept in _importSource for ApplyImportAction,
            ' while the selected page number chooses where the text comes from.
            TreeSearchEngine.FolderTree.Select() : If tmpint0 = 0 Then : Exit Sub : End If : k = i : _importSource = tmpint0 : If k = 0 Then
                If Not OpenImportFile() = 0 Then : Exit Sub : End If
            ElseIf k = 1 Then
                Dim iDataObject As IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
                If iDataObject IsNot Nothing AndAlso iDataObject.GetDataPresent(DataFormats.Text) Then : TreeExporter.OutputText = CType(iDataObject.GetData(DataFormats.Text), String)
                Else : Exit Sub : End If
            ElseIf k >= 3 AndAlso k < MainTabs.TabPages.Count Then
                ' A text page's first control holds its text.
                TreeExporter.OutputText = CType(MainTabs.TabPages(k).Controls(0), TextBox).Text
            Else : Exit Sub
            End If
            StartImportThread()
        End If

    End Sub

    'インポートするテキストファイルを読み込む
    Private Function OpenImportFile() As Integer

        ' Shows an open-file dialog and reads the chosen file into TreeExporter.OutputText. It
        ' returns 0 on success, -1 when cancelled, and -2 after showing a read error.
        Dim dataFile As String
        Dim filePath As String = ""
        ' The dialog is created once and starts in the user's documents folder; later calls reuse
        ' it with its directory and file name cleared.
        If _fileDialog Is Nothing Then
            _fileDialog = New System.Windows.Forms.OpenFileDialog()
            _fileDialog.Filter = "テキストファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*"
            _fileDialog.FilterIndex = 1 : _fileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Else : filePath = _fileDialog.FileName : _fileDialog.InitialDirectory = "" : _fileDialog.FileName = ""
        End If
        If _fileDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then : Return -1 : End If
        filePath = _fileDialog.FileName : Dim sr As StreamReader = Nothing : dataFile = ""
        Try
            sr = New StreamReader(filePath, System.Text.Encoding.Default) : dataFile = sr.ReadToEnd()
        Catch ex As Exception
            ' The reader is closed before the exception is shown.
            If Not sr Is Nothing Then : sr.Close() : End If : Utilities.ShowException(ex) : Return -2
        End Try
        sr.Close() : TreeExporter.OutputText = dataFile : Return 0

    End Function

    Private Sub OnImportFileClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem393.Click

        TreeExporter.OutputText = "" : ShowImportDialog(0)

    End Sub

    ''' <summary>
    ''' Exports outline text. With a mode of 0 it takes the tree selection (mode 1) or the list
    ''' selection (mode 2) and builds the text with BuildOutlineText; with any other argument it
    ''' collects text from child windows through EnumerateChildWindows. The dialog then chooses the
    ''' destination.
    ''' </summary>
    Private Sub ShowImportDialog(ByVal mode As Integer)

        Dim num As Integer, position As Integer, strSeek As String
        Dim dialog As ExportDialog, targetPage As Integer
        Dim rm As Integer, sourceList As String, pageBox As TextBox

        If mode = 0 Then
            If TreeSearchEngine.ActivePageIndex >= 3 OrElse TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then : Exit Sub : End If
            ' The active control decides the source; if neither the tree nor a list with a
            ' selection has focus, nothing happens.
            If GetActiveControl() Is TreeSearchEngine.FolderTree Then : mode = 1 : ElseIf GetActiveControl() Is TreeSearchEngine.ItemList Then
                If TreeSearchEngine.ItemList.SelectedIndices.Count >= 1 Then : mode = 2 : End If
            End If
            If mode = 0 Then : Exit Sub : End If
        Else : mode = 0
        End If

        sourceList = "0,ファイル"
        ' Destination codes are 0 for a file, 1 for the clipboard, 2 for a new text page and 3 for
        ' the last text page. The last is offered only when at least one page exists beyond the
        ' first three.
        sourceList += ChrW(&HD) & "1,クリップボード" : sourceList += ChrW(&HD) & "2,新規テキストページ (新規ページを末尾に追加します)"
        If MainTabs.TabPages.Count - 3 >= 1 Then : sourceList += ChrW(&HD) & "3," & MainTabs.TabPages.Count.ToString() & ":ページ (末尾のテキストページにテキストを追加します)" : End If

        If mode = 2 Then
            strSeek = TreeSearchEngine.ItemList.SelectedIndices.Count.ToString() & " (リスト側で選択されている項目)"
        ElseIf Not mode = 0 Then
            strSeek = "1 (ツリー側で選択されている単一ノード)"
        End If
        dialog = New ExportDialog()
        With dialog
            ' On the child-window path the dialog receives this form's handle as its root window.
            If mode = 0 Then : ._exportMode = 1 : ._rootWindow = Me.Handle.ToInt32 : Else : ._exportMode = 0 : End If
            ._textSourceList = sourceList : ._iconFlag = _numberingStyle : ._countSuffix = strSeek : If TopMost Then : dialog.TopMost = True : End If : .ShowDialog()
            'ダイアログで適用すべき要素をメンバから受け取る
            targetPage = Integer.Parse(DirectCast(.Tag, String)) : _numberingStyle = ._iconFlag : position = ._selectedTextCode : num = ._selectedFolderId : .Dispose()
        End With
        ' A Tag of 0 cancels, but the numbering style read back from the dialog is kept even then.
        If targetPage = 0 Then : Exit Sub : End If

        If Not mode = 0 Then
            Me.Cursor = Cursors.WaitCursor : BuildOutlineText(mode) : Me.Cursor = Cursors.Default
        Else
            ' Child-window text is gathered into OutputBuilder using a fresh work buffer with a
            ' capacity of 1,000,000 characters; both are released after the copy.
            _childTextBuffer = New StringBuilder(1000000) : TreeExporter.ResetOutputBuilder() : _keyIndex = 1 : _copiedUrls = "" : Dim stateBack As WindowApi.WindowInfo = New WindowApi.WindowInfo
            stateBack.Size = Marshal.SizeOf(stateBack) : EnumerateChildWindows(position, 1, stateBack)
            ' Two characters or fewer count as nothing collected.
            If TreeExporter.OutputBuilder.ToString.Length <= 2 Then : Exit Sub : End If
            TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString : _copiedUrls = "" : _childTextBuffer = Nothing : TreeExporter.ResetOutputBuilder()
        End If

        If TreeExporter.OutputText.Length = 0 Then : Exit Sub : End If

        ' The first two characters of the text are dropped for every destination except appending
        ' to a page that already has text, where they are kept.
        Select Case num
            Case 2
                '新規ページを追加
                Utilities.Options.InsertPage(-1, "0", TreeExporter.OutputText.Substring(2), "")
                rm = MainTabs.TabPages.Count - 1 : pageBox = CType(MainTabs.TabPages(rm).Controls(0), TextBox)
                ' Scrolls to the top and selects the whole inserted text.
                pageBox.SelectionStart = 0 : pageBox.SelectionLength = 0 : pageBox.ScrollToCaret() : pageBox.SelectionLength = TreeExporter.OutputText.Length - 2
            Case 3
                '末尾のページを探し、そこにテキストを追加する
                rm = MainTabs.TabPages.Count - 1 : pageBox = CType(MainTabs.TabPages(rm).Controls(0), TextBox)
                If pageBox.Text.Length = 0 Then
                    pageBox.Text += TreeExporter.OutputText.Substring(2)
                Else
                    pageBox.Text += TreeExporter.OutputText
                End If
                MainTabs.SelectedIndex = MainTabs.TabPages.Count - 1
                pageBox.SelectionLength = 0 : pageBox.SelectionStart = pageBox.Text.Length : pageBox.ScrollToCaret()
                ' Scrolls to the end first, then selects the appended text without its first two
                ' characters.
                pageBox.SelectionStart = pageBox.Text.Length - TreeExporter.OutputText.Length + 2 : pageBox.ScrollToCaret() : pageBox.SelectionLength = TreeExporter.OutputText.Length - 2
            Case 0
                SaveTextFile()
            Case Else
                'クリップボードに保存
                Clipboard.SetDataObject(TreeExporter.OutputText.Substring(2))
        End Select

        ' OutputText is cleared once the text has been delivered.
        TreeExporter.OutputText = ""

    End Sub

End Class
