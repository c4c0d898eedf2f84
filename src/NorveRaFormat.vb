' Holds the shared state and routines for a delimited tree text format: ten configurable
' identifier characters, a 256-character header buffer, and parsers that walk DataText one record
' at a time. A record is a marker character, a code character, a name that a terminator may cut
' short, and a separator. Marker characters chain sibling records into groups, and code characters
' tell folders from files. LoadTemplate and the slot transfer routines keep the public identifier
' fields in step with the header slots, so the two must change together. Translate builds TreeView
' nodes whose NodeTag offsets then drive text extraction, offset fixups, validation and character
' remapping for export.
Imports System.IO
Imports System.Text

Friend Module NorveRaFormat
	'
	'   共通関数
	'
    Public Const SignatureText As String = "Dir3"               ' 登録情報 Vectorソフト登録用
    Public Const DrbExtensionName As String = "drb"             ' 登録情報 Vectorファイル種別用
    Public Const FileDialogFilter As String = "NorveRaデータファイル (*.drb)|*.drb|テキストファイル (*.txt/*.doc)|*.txt;*.doc|すべてのファイル (*.*)|*.*"
    Public Const DrbExtensionUpper As String = ".DRB"
    '   設定値の判断用
    '
    Public Const DefaultSeparatorChar As Char = "|"c    ' 通常 = 0x7c
    Public Const NullChar As Char = ChrW(0)             ' 終端子 = '\0'
    Public Const SpaceChar As Char = " "c               '         = 0x20
    Public Const DashChar As Char = "-"c                ' フォルダ識別 = 0x2d
    Public Const TwoChar As Char = "2"c                 ' 0x32
    Public Const ThreeChar As Char = "3"c               ' 終端 = 0x33
    '
    Public Const PadSpaceChar As Char = " "c            ' 部分集合 = 0x20
    Public Const StarChar As Char = "*"c                ' 終端     = 0x2a
    Public Const BlankFillChar As Char = " "c           ' 隠しフラグ = 0x20 = 通常
    Public Const BlankTrailChar As Char = " "c          ' チェックマーク = 0x20    チェックなし

    ''' <summary>
    ''' Active identifier characters, in header slot order 1 to 10. LoadTemplate and
    ''' TransferTemplateSlots reload them all together, and the parsers below compare against these
    ''' fields rather than the constants.
    ''' </summary>
    Public SeparatorChar As Char = "|"c
    Public TerminatorChar As Char = ChrW(0)
    Public OpenStartChar As Char = " "c
    Public DashMarkerChar As Char = "-"c
    Public OpenMarkerChar As Char = "2"c
    Public CloseMarkerChar As Char = "3"c
    Public RangeStartChar As Char = " "c
    Public RangeEndChar As Char = "*"c
    Public ReservedChar As Char = "|"c
    Public ExtraChar As Char = ChrW(0)

    ' 特殊文字 = revers, bold, under
    '
    Public Const CodeStartHeader As Char = ChrW(1)      ' 0x01
    Public Const CodeTextStart As Char = ChrW(2)        ' 0x02
    Public Const DigitZeroChar As Char = "0"c           ' 0x30
    Public Const DigitOneChar As Char = "1"c            ' 0x31
    Public Const DigitTwoChar As Char = "2"c            ' 0x32
    Public Const DigitThreeChar As Char = "3"c          ' 0x33
    '
    ' 初期値集合
    '
    Public Const GroupLimitLow As Integer = 64          ' 0x40   @
    Public Const GroupLimitHigh As Integer = 96         ' 0x60   `
    Public Const AtMarkChar As Char = "@"c              ' 0x40
    Public Const BacktickChar As Char = "`"c            ' 0x60
    ''' <summary>
    ''' True only when the range pair is '@' and '`'. In that mode a code from '@' up to but not
    ''' including '`' marks a file, '`' and above marks a folder, and the low four bits of a code
    ''' select an image set. The initializer runs once, so every routine that reloads the range
    ''' characters recomputes this flag.
    ''' </summary>
    Public UseExtendedRanges As Boolean = (RangeStartChar = AtMarkChar AndAlso RangeEndChar = BacktickChar)
    '
    ' 制御文字の属性値
    '
    Public LowNibbleMask As Integer = 15
    ''' <summary>
    ''' Image list distance between image sets: set n adds n * 14 to the base image indexes 0, 4, 8
    ''' and 9.
    ''' </summary>
    Public ImageStride As Integer = 14
    ''' <summary>
    ''' Error result of ReplaceMarkersInTree and RestoreMarkersInTree: 1 when a separator is
    ''' missing, 2 when a name already holds a new delimiter. Neither method clears it, so callers
    ''' set it to 0 first.
    ''' </summary>
    Public TraversalStatus As Integer
    ''' <summary>
    ''' Change flags set by DetectTemplateFlags from a comparison of the active slots with the
    ''' backup slots; the remapping and validation routines read them.
    ''' </summary>
    Public DelimiterFlags As Integer
    Public MatchFlags As Integer
    Public ExtraFlags As Integer
    Public Const MaskChar As Char = ChrW(&HFFF0)

    ''' <summary>
    ''' Platform path separator, which MatchEntryName uses to split both the searched path and
    ''' multi-component entry names.
    ''' </summary>
    Public DirectorySeparator As Char = System.IO.Path.DirectorySeparatorChar  ' '\\' 0x5c
    Public Const PipeChar As Char = "|"c
    Public MaxLineWidth As Integer = 80
    Public Const EqualsFence As String = "==="
    Public Const EqualsChar As Char = "="c
    Public Const BangChar As Char = "!"c
    Public Const DoublePipe As String = "||"
    Public Const StarDoublePipe As String = "*||"
    Public Const PlusDoublePipe As String = "+||"
    Public Const ParenDoublePipe As String = ")||"
    ''' <summary>
    ''' Index 0 holds '0', slots 1-10 the active identifier set, 11-20 a backup set and 21-30 a
    ''' secondary set. RebuildHeader replaces the last 161 characters with hex fields, so the buffer
    ''' stays 256 characters long.
    ''' </summary>
    Public HeaderBuffer As StringBuilder = New StringBuilder("0" & New String(SpaceChar, 255))
    Public Const DataStartOffset As Integer = 100
    Public Const CounterCount As Integer = 20
    ''' <summary>
    ''' Twenty integers that RebuildHeader writes as eight hex digits each: 0 and 1 hold the two
    ''' tree text lengths, and 12 to 19 hold selection indexes and node offsets.
    ''' </summary>
    Public HexFieldValues(19) As Integer
    Public PendingTextA As String
    Public PendingTextB As String
    Public Const TrailerLength As Integer = 93
    Public TreeTextA As String = ""
    Public TreeTextB As String = ""
    ''' <summary>
    ''' Tree text parsed by Translate and the Read functions. DataLength bounds their reads, and
    ''' CursorPos is the shared read position that ReadFieldToken and Translate advance.
    ''' </summary>
    Public DataText As String = ""
    Public ResultText As String = ""
    Public CursorPos As Integer
    ''' <summary>
    ''' Zero while parsing succeeds. ReadFieldToken and Translate set a distinct nonzero code for
    ''' each failure, and the parsing routines stop on any nonzero value.
    ''' </summary>
    Public StatusCode As Integer
    Public DataLength As Integer
    Public SpareFlagA As Integer
    Public SpareFlagB As Integer
    '
	'	共通関数
	'	識別文字を変更する
	'
    Public Sub LoadTemplate(ByVal ie As Integer, ByVal anLoc As Boolean)
        If anLoc Then SaveTemplateToBackup(0, False)
        If ie <> 1 Then
            If ie = 0 Then
                HeaderBuffer(1) = CodeStartHeader
                HeaderBuffer(2) = CodeTextStart
                HeaderBuffer(3) = DigitZeroChar
                HeaderBuffer(4) = DigitOneChar
                HeaderBuffer(5) = DigitTwoChar
                HeaderBuffer(6) = DigitThreeChar
                HeaderBuffer(7) = AtMarkChar
                HeaderBuffer(8) = BacktickChar
                HeaderBuffer(9) = BlankTrailChar
                HeaderBuffer(10) = BlankFillChar
            Else
                HeaderBuffer(1) = DefaultSeparatorChar
                HeaderBuffer(2) = NullChar
                HeaderBuffer(3) = SpaceChar
                HeaderBuffer(4) = DashChar
                HeaderBuffer(5) = TwoChar
                HeaderBuffer(6) = ThreeChar
                HeaderBuffer(7) = PadSpaceChar
                HeaderBuffer(8) = StarChar
                HeaderBuffer(9) = BlankTrailChar
                HeaderBuffer(10) = BlankFillChar
            End If
        End If
        ' The public fields are refreshed from the slots on every path, ie 1 included, so they
        ' never lag behind the buffer.
        SeparatorChar = HeaderBuffer(1)
        TerminatorChar = HeaderBuffer(2)
        OpenStartChar = HeaderBuffer(3)
        DashMarkerChar = HeaderBuffer(4)
        OpenMarkerChar = HeaderBuffer(5)
        CloseMarkerChar = HeaderBuffer(6)
        RangeStartChar = HeaderBuffer(7)
        RangeEndChar = HeaderBuffer(8)
        ReservedChar = HeaderBuffer(9)
        ExtraChar = HeaderBuffer(10)
        UseExtendedRanges = (RangeStartChar = AtMarkChar AndAlso RangeEndChar = BacktickChar)
    End Sub
    ''' <summary>
    ''' Works on the active and backup blocks: ie 0 copies active to backup, ie 1 restores backup to
    ''' active, and ie 2 swaps them.
    ''' </summary>
    Public Sub SaveTemplateToBackup(ByVal ie As Integer, ByVal anLoc As Boolean)
        TransferTemplateSlots(ie, anLoc, 1, 11)
    End Sub
    ''' <summary>
    ''' Same as SaveTemplateToBackup, but with the secondary block at slot 21.
    ''' </summary>
    Public Sub SaveTemplateToSecondary(ByVal ie As Integer, ByVal anLoc As Boolean)
        TransferTemplateSlots(ie, anLoc, 1, 21)
    End Sub
    ''' <summary>
    ''' Moves data between the backup block at 11 and the secondary block at 21; with anLoc the
    ''' public fields are loaded from the backup block.
    ''' </summary>
    Public Sub CopyBackupToSecondary(ByVal ie As Integer, ByVal anLoc As Boolean)
        TransferTemplateSlots(ie, anLoc, 11, 21)
    End Sub
    ''' <summary>
    ''' Moves ten consecutive slots between the blocks that start at jm and lj. ie 0 copies jm to
    ''' lj, ie 1 copies lj to jm, and any other value swaps them. With anLoc the public identifier
    ''' fields are then reloaded from the jm block. Example: ie 2, jm 1, lj 11 exchanges slot 5 with
    ''' slot 15.
    ''' </summary>
    Public Sub TransferTemplateSlots(ByVal ie As Integer, ByVal anLoc As Boolean, ByVal jm As Integer, ByVal lj As Integer)
        Dim swapChar As Char
        Dim k As Integer = 0
        Do
            If ie = 0 Then
                HeaderBuffer(lj + k) = HeaderBuffer(jm + k)
            Else
                If ie = 1 Then
                    HeaderBuffer(jm + k) = HeaderBuffer(lj + k)
                Else
                    swapChar = HeaderBuffer(jm + k)
                    HeaderBuffer(jm + k) = HeaderBuffer(lj + k)
                    HeaderBuffer(lj + k) = swapChar
                End If
            End If
            k = k + 1
        Loop While k <= 9
        If anLoc Then
            SeparatorChar = HeaderBuffer(jm + 0)
            TerminatorChar = HeaderBuffer(jm + 1)
            OpenStartChar = HeaderBuffer(jm + 2)
            DashMarkerChar = HeaderBuffer(jm + 3)
            OpenMarkerChar = HeaderBuffer(jm + 4)
            CloseMarkerChar = HeaderBuffer(jm + 5)
            RangeStartChar = HeaderBuffer(jm + 6)
            RangeEndChar = HeaderBuffer(jm + 7)
            ReservedChar = HeaderBuffer(jm + 8)
            ExtraChar = HeaderBuffer(jm + 9)
            UseExtendedRanges = (RangeStartChar = AtMarkChar AndAlso RangeEndChar = BacktickChar)
        End If
    End Sub

    ' TABCODE=True用の関数
    '
    Public Sub InsertMarkerAfterSeparator(ByRef wd As String)
        Dim sepIndex As Integer = DataText.IndexOf(SeparatorChar)
        If sepIndex > 2 Then wd = wd.Substring(0, sepIndex + 1) & DashMarkerChar & RangeEndChar & wd.Substring(sepIndex + 1)
    End Sub

    ''' <summary>
    ''' Sets TreeExporter.WildcardChar for BuildReplacement. In extended mode it is RangeEndChar
    ''' plus 14, so '`' (0x60) becomes 0x6E, a folder code whose low nibble is 14. Otherwise it is
    ''' the plain range-end code.
    ''' </summary>
    Public Sub ComputeRangeMarker()
        If UseExtendedRanges Then
            TreeExporter.WildcardChar = ChrW(AscW(RangeEndChar) + (LowNibbleMask - 1))
        Else
            TreeExporter.WildcardChar = RangeEndChar
        End If
    End Sub
    ''' <summary>
    ''' Saves the two tree text lengths and the main form's current selections into HexFieldValues.
    ''' All twenty values are then written as 'A' plus 160 hex digits over the end of HeaderBuffer.
    ''' Fields 2 to 11 are not touched and keep their earlier values. Example: a length of 26 is
    ''' written as 0000001A.
    ''' </summary>
    Public Sub RebuildHeader()
        Dim hexText As String
        Dim nd As TreeNode
        Dim rt As MainForm = Utilities.Workspace
        HexFieldValues(0) = TreeTextA.Length
        HexFieldValues(1) = TreeTextB.Length
        Dim k As Integer
        ' Selection fields are cleared first, so an unselected control stores 0 instead of a stale
        ' value.
        For k = 12 To 19
            HexFieldValues(k) = 0
        Next k
        If rt.FolderTree2.SelectedNode IsNot Nothing Then
            ' Stores the data offset held in the node's NodeTag, not the node's position in the
            ' tree.
            HexFieldValues(15) = CType(rt.FolderTree2.SelectedNode.Tag, NodeTag).Index
        End If
        nd = rt.FolderTree.SelectedNode
        If nd IsNot Nothing Then
            ' Stores the offset of the tree's first root node together with that of the selected
            ' node.
            HexFieldValues(16) = CType(rt.FolderTree.Nodes(0).Tag, NodeTag).Index
            HexFieldValues(17) = CType(nd.Tag, NodeTag).Index
        End If
        nd = rt.ItemTree.SelectedNode
        If nd IsNot Nothing Then
            HexFieldValues(18) = CType(rt.ItemTree.Nodes(0).Tag, NodeTag).Index
            HexFieldValues(19) = CType(nd.Tag, NodeTag).Index
        End If
        ' Only the first selected item of each list is recorded.
        If rt.FileListView.SelectedIndices.Count > 0 Then HexFieldValues(12) = rt.FileListView.SelectedIndices(0)
        If rt.DetailListView.SelectedIndices.Count > 0 Then HexFieldValues(13) = rt.DetailListView.SelectedIndices(0)
        If rt.ItemsList.SelectedIndices.Count > 0 Then HexFieldValues(14) = rt.ItemsList.SelectedIndices(0)
        rt = Nothing
        k = 0
        Do While k <= 19
            ' hexText starts as Nothing, which the & operator treats as an empty string.
            hexText &= HexFieldValues(k).ToString("X8")
            k = k + 1
        Loop
        hexText = "A" & hexText
        ' 256 - 161 = 95 leading characters are kept, so the identifier slots stay intact.
        HeaderBuffer = New StringBuilder(HeaderBuffer.ToString().Substring(0, 256 - hexText.Length) & hexText)
    End Sub
    ''' <summary>
    ''' Reads twenty eight-digit hex fields from characters 100 to 259 of text, so text must be at
    ''' least 260 characters long. The array is freshly allocated and parse exceptions are
    ''' swallowed, so a field that fails to parse reads as 0. Returns the sum of the first two
    ''' fields, or a negative code from CheckHeaderLengths.
    ''' </summary>
    Public Function ParseHeaderFields(ByRef text As String) As Integer
        HexFieldValues = New Integer(19) {}

        Dim fieldText As String = text.Substring(100, 160)
        Dim k As Integer = 0
        Do
            Try
                HexFieldValues(k) = Integer.Parse(fieldText.Substring(8 * k, 8), Globalization.NumberStyles.HexNumber)
            Catch
            End Try
            k = k + 1
        Loop While k <= 19

        Return CheckHeaderLengths(HexFieldValues(0), HexFieldValues(1), text.Length)
    End Function
    '
    Private Function CheckHeaderLengths(ByVal lengthA As Integer, ByVal lengthB As Integer, ByVal textLength As Integer) As Integer
        If lengthA < 0 OrElse lengthB < 0 Then Return -1
        If textLength < (lengthA + lengthB + 8) Then Return -2
        Return lengthA + lengthB
    End Function

    '
    '	共通関数
    '
    ' 設定文字からの識別文字の読取り処理
    '
    Public Function ValidateRecordKey(ByVal key As String) As Integer
        Dim stIdentifiers As String
        Dim k As Integer
        '
        If key.Length <> 10 Then Return 1
        If key.Chars(0) = key.Chars(1) Then Return 2
        If key.Chars(2) = key.Chars(3) OrElse key.Chars(2) = key.Chars(4) OrElse key.Chars(2) = key.Chars(5) Then Return 3
        If key.Chars(3) = key.Chars(4) OrElse key.Chars(3) = key.Chars(5) OrElse key.Chars(4) = key.Chars(5) Then Return 4
        If key.Chars(6) = key.Chars(7) Then Return 5
        stIdentifiers = "00/01/02/03/04/05/06/07/08/0E/0F/10/11/12/13/14/15/16/17/18/19/1C/1D/1E/1F/"
        k = 0
        Do While k < 2
            ' A character below 256 is formatted as four hex digits, and its last two digits plus
            ' '/' must occur in stIdentifiers; ChrW(3), for example, is looked up as '03/'.
            ' Characters at 256 and above skip this check.
            If AscW(key.Chars(k)) < 256 AndAlso stIdentifiers.IndexOf(AscW(key.Chars(k)).ToString("X4").Substring(2) & "/") = -1 Then Return -(k + 1)
            k = k + 1
        Loop
        '
        k = 2
        Do While k < 10
            If Char.IsControl(key.Chars(k)) OrElse key.Chars(k) = key.Chars(0) OrElse key.Chars(k) = key.Chars(1) Then Return -(k + 1)
            k = k + 1
        Loop
        Return 0
    End Function

    ''' <summary>
    ''' True when cl marks a file record. In extended mode that is the half-open range from
    ''' RangeStartChar up to below RangeEndChar, so with '@' and '`' the letter 'A' qualifies.
    ''' Otherwise only RangeStartChar itself qualifies.
    ''' </summary>
    Public Function IsCodeChar(ByVal cl As Char) As Boolean
        If UseExtendedRanges Then
            Return cl < RangeEndChar AndAlso cl >= RangeStartChar
        Else
            Return cl = RangeStartChar
        End If
    End Function


    ''' <summary>
    ''' True when cl marks a folder record: RangeEndChar or anything above it in extended mode, and
    ''' exactly RangeEndChar otherwise. In the default set ' ' is a file and '*' a folder; any other
    ''' code is neither, and Translate reports it as an error.
    ''' </summary>
    Public Function IsBranchCode(ByVal cl As Char) As Boolean

        If UseExtendedRanges Then
            Return cl >= RangeEndChar
        Else
            Return cl = RangeEndChar
        End If
    End Function

    '
    ' Data の操作
    ' DATA --> Array 操作
    '
    Public Function PeekOpenMarker() As Integer
        If CursorPos < DataLength AndAlso (DataText.Chars(CursorPos) = OpenMarkerChar OrElse DataText.Chars(CursorPos) = DashMarkerChar) Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Reads the whole record at CursorPos, prefix included, and moves CursorPos past its
    ''' separator. Status 40 means end of data. Status 41 means no separator follows (IndexOf gives
    ''' -1) or the record is shorter than three characters. On failure CursorPos is left unchanged.
    ''' </summary>
    Public Function ReadFieldToken() As String
        If CursorPos >= DataLength Then
            StatusCode = 40
            Return ""
        End If
        Dim k As Integer = DataText.IndexOf(SeparatorChar, CursorPos)
        If k <= (CursorPos + 2) Then
            StatusCode = 41
            '       ｋが一つのタグ長さ以内にある場合
            Return ""
        End If
        Dim wd As String = DataText.Substring(CursorPos, k - CursorPos)
        CursorPos = k + 1
        Return wd
    End Function

    ''' <summary>
    ''' Drops the two-character marker and code prefix and cuts at the first terminator, so '2*Docs'
    ''' followed by a terminator and 'x' gives 'Docs'. Input of two characters or fewer shows a
    ''' message and yields an empty name.
    ''' </summary>
    Public Function ExtractNodeName(ByRef wd As String) As String
        If wd.Length <= 2 Then
            MsgBox("Invalid Data " & wd)
            Return ""
        End If
        Dim k As Integer = wd.IndexOf(TerminatorChar, 2)
        If k = -1 Then
            Return wd.Substring(2)
        End If
        Return wd.Substring(2, k - 2)
    End Function

    ''' <summary>
    ''' Cuts at the first terminator but keeps the prefix; empty input shows a message.
    ''' </summary>
    Public Function TrimToTerminator(ByRef wd As String) As String
        If wd.Length <= 0 Then
            MsgBox("Invalid Data " & wd)
            Return ""
        End If
        Dim k As Integer = wd.IndexOf(TerminatorChar)
        If k = -1 Then
            Return wd
        End If
        Return wd.Substring(0, k)
    End Function

    ''' <summary>
    ''' Returns the name part of the record at i with a terminator appended. The name held no
    ''' terminator of its own exactly when the first terminator is the last character, which
    ''' IsNodeVisible tests. Errors go to TreeExporter.ExportedCount: 3 past the end, 2 for a
    ''' missing separator or a record of two characters or fewer.
    ''' </summary>
    Public Function ReadLabelWithTerminator(ByVal i As Integer) As String
        If i >= DataLength Then
            TreeExporter.ExportedCount = 3
            Return ""
        End If
        Dim k As Integer = DataText.IndexOf(SeparatorChar, i)
        If (k - i) <= 2 Then
            TreeExporter.ExportedCount = 2
            Return ""
        End If
        Return DataText.Substring(i + 2, k - i - 2) & TerminatorChar
    End Function

    ''' <summary>
    ''' Returns the whole record, prefix included, that starts at TreeExporter.SourceRoot's offset.
    ''' An empty record or a missing separator sets ExportedCount to 2.
    ''' </summary>
    Public Function ReadNodeKey() As String
        Dim i As Integer = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
        If i >= DataLength Then
            TreeExporter.ExportedCount = 3
            Return ""
        End If
        Dim k As Integer = DataText.IndexOf(SeparatorChar, i)
        If (k - i) <= 0 Then
            TreeExporter.ExportedCount = 2
            Return ""
        End If
        Return DataText.Substring(i, k - i)
    End Function

    ''' <summary>
    ''' Same bounds and error codes as ReadLabelWithTerminator, but returns the raw name part,
    ''' including any extra data after a terminator.
    ''' </summary>
    Public Function ReadNodeName(ByVal i As Integer) As String
        If i >= DataLength Then
            TreeExporter.ExportedCount = 3
            Return ""
        End If
        Dim k As Integer = DataText.IndexOf(SeparatorChar, i)
        '
        If (k - i) <= 2 Then
            TreeExporter.ExportedCount = 2
            Return ""
        End If
        Return DataText.Substring(i + 2, k - i - 2)
    End Function

    ''' <summary>
    ''' Returns the record at i from offset k onward, including its trailing separator. With k 1 the
    ''' first character is the code character, which the validators inspect.
    ''' </summary>
    Public Function ReadNodeSegment(ByVal i As Integer, ByVal k As Integer) As String
        If i >= DataLength Then
            TreeExporter.ExportedCount = 3
            Return ""
        End If
        Dim s As Integer
        s = DataText.IndexOf(SeparatorChar, i)
        If (s - i) <= 2 Then
            TreeExporter.ExportedCount = 2
            Return ""
        End If
        Return DataText.Substring(i + k, s - i - k + 1)
    End Function

    ''' <summary>
    ''' Returns the name part of the record at i plus a terminator, and moves i for iteration over a
    ''' sibling run. i goes to the next record when this record's marker is OpenStartChar or
    ''' OpenMarkerChar, because more siblings follow. It goes to 0 when this is the last sibling or
    ''' on any error.
    ''' </summary>
    Public Function ReadNodeEntry(ByRef i As Integer) As String
        Dim k As Integer = i
        If k >= DataLength Then
            TreeExporter.ExportedCount = 3
            i = 0
            Return ""
        End If
        i = DataText.IndexOf(SeparatorChar, k)
        If (i - k) <= 2 Then
            i = 0
            TreeExporter.ExportedCount = 2
            Return ""
        End If
        Dim wd As String = DataText.Substring(k, i - k)
        ' These two markers mean the run continues after this record.
        If wd(0) = OpenStartChar OrElse wd(0) = OpenMarkerChar Then
            i += 1
        Else
            i = 0
        End If
        Return wd.Substring(2) & TerminatorChar
    End Function

    '
    '	共通関数
    ' フォルダのデータを取り出す
    '
    Public Function ReadNodeEntryNoTerm(ByRef i As Integer) As String
        Dim k As Integer = i
        If k >= DataLength Then
            TreeExporter.ExportedCount = 3
            i = 0
            Return ""
        End If
        i = DataText.IndexOf(SeparatorChar, k)
        If (i - k) <= 2 Then
            i = 0
            TreeExporter.ExportedCount = 2
            Return ""
        End If
        Dim wd As String = DataText.Substring(k, i - k)
        If wd(0) = OpenStartChar OrElse wd(0) = OpenMarkerChar Then
            i += 1
        Else
            i = 0
        End If
        Return wd.Substring(2)
    End Function

    Public Sub PrependNodeToken(ByVal i As Integer, ByRef wd As String)
        Dim nameLength, k, s As Integer
        Dim p As Integer = i
        nameLength = wd.Length
        Do
            If p >= DataLength Then
                TreeExporter.ExportedCount = 3
                wd = RangeStartChar & wd
                Exit Sub
            End If
            i = DataText.IndexOf(SeparatorChar, p)
            If (i - p) <= 2 Then
                TreeExporter.ExportedCount = 2
                wd = RangeStartChar & wd
                Exit Sub
            End If
            k = i - p - 2
            ' Only names at least as long as wd are examined. A terminator position then gives the
            ' exact name length for the comparison.
            If k >= nameLength Then
                Dim record As String = DataText.Substring(p, i - p)
                s = record.IndexOf(TerminatorChar)
                If s <> -1 Then k = s - 2
                If k = nameLength AndAlso record.Substring(2, nameLength).ToUpper() = wd.ToUpper() Then
                    wd = record.Chars(1) & wd & record.Substring(2 + nameLength)
                    Exit Sub
                End If
            End If
            ' The run ends at a record marked with neither OpenStartChar nor OpenMarkerChar, which
            ' is the last sibling.
            If DataText.Chars(p) <> OpenStartChar AndAlso DataText.Chars(p) <> OpenMarkerChar Then
                wd = RangeStartChar & wd
                Exit Do
            End If
            p = i + 1
        Loop
    End Sub

    ''' <summary>
    ''' Returns the text of a whole sibling run, from i through the separator of its last record,
    ''' the first one marked with neither OpenStartChar nor OpenMarkerChar. i is left at that
    ''' separator, or at 0 on error.
    ''' </summary>
    Public Function ReadClosedRun(ByRef i As Integer) As String
        Dim wd As String
        Dim runStart As Integer = i
        Dim k As Integer = i
        Do
            If k >= DataLength Then
                TreeExporter.ExportedCount = 3
                i = 0
                Return ""
            End If
            i = DataText.IndexOf(SeparatorChar, k)
            If (i - k) <= 2 Then
                i = 0
                TreeExporter.ExportedCount = 2
                Return ""
            End If
            If DataText.Chars(k) <> OpenStartChar AndAlso DataText.Chars(k) <> OpenMarkerChar Then
                wd = DataText.Substring(runStart, i - runStart + 1)
                Exit Do
            End If
            k = i + 1
        Loop
        Return wd
    End Function

    ''' <summary>
    ''' Works like ReadClosedRun on the run that starts at i, and also returns the number of records
    ''' read; k receives the offset of the last record from the run's start. Returns 0 on a read
    ''' error, leaving wd and k as they were. Example: three files starting at 200 whose last record
    ''' starts at 230 give 3, with k 30.
    ''' </summary>
    Public Function ReadNodeRecord(ByVal i As Integer, ByRef wd As String, ByRef k As Integer) As Integer
        Dim result As Integer
        Dim n As Integer = 0
        Dim p As Integer = i
        Dim recordPos As Integer = i
        Do
            If recordPos >= DataLength Then
                TreeExporter.ExportedCount = 3
                i = 0
                result = 0
                Exit Do
            End If
            i = DataText.IndexOf(SeparatorChar, recordPos)
            If (i - recordPos) <= 2 Then
                i = 0
                TreeExporter.ExportedCount = 2
                result = 0
                Exit Do
            End If
            n += 1
            If DataText.Chars(recordPos) <> OpenStartChar AndAlso DataText.Chars(recordPos) <> OpenMarkerChar Then
                wd = DataText.Substring(p, i - p + 1)
                k = recordPos - p
                result = n
                Exit Do
            End If
            recordPos = i + 1
        Loop
        Return result
    End Function

    ''' <summary>
    ''' Returns a node's full span of DataText: its own record, its child groups and any file run.
    ''' The span ends where the next sibling or the parent's file run starts, or at the end of the
    ''' text. ComputeNodeOffset called with n -1 only measures and changes no offsets.
    ''' </summary>
    Public Function GetNodeText(ByVal nd As TreeNode) As String
        If nd Is Nothing Then Return ""
        Dim k As Integer = CType(nd.Tag, NodeTag).Index
        Dim n As Integer
        Dim i As Integer = ComputeNodeOffset(nd, k, n, -1)
        If i = -2 Then Return ""
        Return DataText.Substring(k, n)
    End Function

    ''' <summary>
    ''' Returns the number of direct children and the text that spans them. With no children wd is
    ''' empty and i is -1. With one child wd is that child's text and i is 0. Otherwise wd runs from
    ''' the first child's offset to the end of the last child's span, and i is the last child's
    ''' offset relative to the first.
    ''' </summary>
    Public Function ExportNodeRange(ByVal nd As TreeNode, ByRef wd As String, ByRef i As Integer) As Integer
        ' 子ノードの数を求める
        Dim count As Integer
        count = nd.GetNodeCount(False)
        If count = 0 Then
            wd = ""
            i = -1
            Return count
        End If
        If count = 1 Then
            wd = GetNodeText(nd.FirstNode)
            i = 0
            Return count
        End If
        Dim firstIndex As Integer = CType(nd.FirstNode.Tag, NodeTag).Index
        Dim lastIndex As Integer = CType(nd.LastNode.Tag, NodeTag).Index
        Dim p As Integer
        Dim s As Integer = ComputeNodeOffset(nd.LastNode, lastIndex, p, -1)
        ' When the last child's span reaches the end of the text, the range extends to the end.
        If s = -1 Then s = DataText.Length
        i = lastIndex - firstIndex
        wd = DataText.Substring(firstIndex, s - firstIndex)
        Return count
    End Function

    ''' <summary>
    ''' Finds where nd's span ends: the next sibling's offset, else the file run of the nearest
    ''' ancestor that has one (file runs follow all subfolders), else the end of DataText. With n -1
    ''' it returns that end and sets i to the span length. With a new length n it treats the span as
    ''' replaced: i becomes the difference, which is added to the offsets after the span. Example: a
    ''' span from 100 to 140 rewritten with n 50 gives i 10, so a node at 140 moves to 150.
    ''' </summary>
    Public Function ComputeNodeOffset(ByVal nd As TreeNode, ByVal k As Integer, ByRef i As Integer, ByVal n As Integer) As Integer
        Dim p As Integer
        Dim ptr As TreeNode
        '
        i = -1
        If nd Is Nothing Then Return -2
        '
        Dim ancestor As TreeNode = nd
        Do
            ptr = nd
            If ptr.Parent Is Nothing Then
                nd = Nothing
            Else
                nd = nd.NextNode
            End If
            If nd IsNot Nothing Then
                p = CType(nd.Tag, NodeTag).Index
                Exit Do
            End If
            nd = ptr.Parent
            If nd Is Nothing Then
                ' The root was reached, so the span runs to the end of DataText; the result is -1
                ' and no offsets are adjusted.
                i = DataText.Length - k
                If n = -1 Then Return -1
                i = n - i
                p = -1
                Exit Do
            End If
            p = CType(nd.Tag, NodeTag).HitCount
            If p > 0 Then
                ' The file run belongs to this ancestor, so the offset fixups start at the node
                ' that follows the ancestor in the tree.
                If n <> -1 Then nd = NextSiblingOrUp(nd)
                Exit Do
            End If
        Loop
        If p <> -1 Then
            i = p - k
            If n = -1 Then Return p
            i = n - i
        End If
        If p = -1 Then Return -1
        ' A zero difference needs no fixup.
        If i = 0 Then Return p
        ancestor = ancestor.Parent
        While ancestor IsNot Nothing
            Dim ancestorTag As NodeTag = CType(ancestor.Tag, NodeTag)
            ' Ancestors start before the span, so only their file-run offsets, which lie after it,
            ' move.
            If ancestorTag.HitCount > 0 Then ancestorTag.HitCount += i
            ancestorTag = Nothing
            ancestor = ancestor.Parent
        End While
        While nd IsNot Nothing
            Dim laterTag As NodeTag = CType(nd.Tag, NodeTag)
            ' Each node after the span in preorder, and its file run, shifts by the difference.
            laterTag.Index += i
            If laterTag.HitCount > 0 Then laterTag.HitCount += i
            laterTag = Nothing
            nd = GetNextPreorderNode(nd)
        End While
        Return p
    End Function
    ''' <summary>
    ''' Returns nd's next sibling, or else the next sibling of the nearest ancestor that has one.
    ''' Returns Nothing when nd lies in the last branch of the tree.
    ''' </summary>
    Public Function NextSiblingOrUp(ByVal nd As TreeNode) As TreeNode
        Dim ptr As TreeNode
        While True
            If nd Is Nothing Then
                ptr = Nothing
                Exit While
            End If
            ptr = nd
            nd = nd.NextNode
            If nd IsNot Nothing Then
                ptr = nd
                Exit While
            End If
            nd = ptr.Parent
        End While
        Return ptr
    End Function
    ''' <summary>
    ''' Preorder successor: the first child if there is one, else the same climb as NextSiblingOrUp.
    ''' This matches the order in which Translate read the records, which the offset fixup loop
    ''' depends on.
    ''' </summary>
    Public Function GetNextPreorderNode(ByVal nd As TreeNode) As TreeNode
        Dim ptr As TreeNode
        If nd Is Nothing Then
            ptr = Nothing
        Else
            If nd.GetNodeCount(False) > 0 Then
                ptr = nd.FirstNode
            Else
                Do
                    ptr = nd
                    nd = nd.NextNode
                    If nd IsNot Nothing Then
                        ptr = nd
                        Exit Do
                    End If
                    nd = ptr.Parent
                    If nd Is Nothing Then
                        ptr = Nothing
                        Exit Do
                    End If
                Loop
            End If
        End If
        Return ptr
    End Function
    ''' <summary>
    ''' Preorder predecessor: the deepest last descendant of the previous sibling, or the parent
    ''' when nd is a first child; Nothing for the first root.
    ''' </summary>
    Public Function GetPreviousNode(ByVal nd As TreeNode) As TreeNode
        Dim ptr As TreeNode
        If nd.PrevNode Is Nothing Then
            If nd.Parent Is Nothing Then
                ptr = Nothing
            Else
                ptr = nd.Parent
            End If
        Else
            nd = nd.PrevNode
            Do
                If nd.GetNodeCount(False) > 0 Then
                    nd = nd.LastNode
                Else
                    ptr = nd
                    Exit Do
                End If
            Loop
        End If
        Return ptr
    End Function

    ''' <summary>
    ''' Checks the folder titles of a subtree. In extended mode a code whose low four bits are 14
    ''' gives -2, and 15 gives -3. A terminator in the node's record gives 1, and any failing
    ''' descendant gives -1. 0 means every title is plain. File runs are not examined here.
    ''' </summary>
    Public Function ValidateNodeTree(ByVal nd As TreeNode) As Integer
        '
        ' フォルダとして成り立つか調べる
        '
        Dim wd As String
        Dim k As Integer
        wd = ReadNodeSegment(CType(nd.Tag, NodeTag).Index, 1)
        If UseExtendedRanges Then
            ' This is 14 for the wildcard code that ComputeRangeMarker produces.
            k = AscW(wd.Chars(0)) And LowNibbleMask
            If k = (LowNibbleMask - 1) Then Return -2
            If k = LowNibbleMask Then Return -3
        End If
        If wd.IndexOf(TerminatorChar) <> -1 Then Return 1
        nd = nd.FirstNode
        If nd Is Nothing Then Return 0
        Do
            If ValidateNodeTree(nd) <> 0 Then Return -1
            nd = nd.NextNode
            If nd Is Nothing Then Return 0
        Loop
    End Function
    ''' <summary>
    ''' Uses the same scheme as ValidateNodeTree, but reads the code character directly from
    ''' DataText (k + 1 follows the marker). It tests each node's file run, found through HitCount,
    ''' for a terminator instead of the folder title.
    ''' </summary>
    Public Function ValidateNodeTag(ByVal nd As TreeNode) As Integer
        Dim wd As String
        Dim n As Integer
        Dim k As Integer
        k = CType(nd.Tag, NodeTag).Index
        If UseExtendedRanges Then
            k = AscW(DataText.Chars(k + 1)) And LowNibbleMask
            If k = (LowNibbleMask - 1) Then Return -2
            If k = LowNibbleMask Then Return -3
        End If
        k = CType(nd.Tag, NodeTag).HitCount
        If k > 0 Then
            ReadNodeRecord(k, wd, n)
            If wd.IndexOf(TerminatorChar) <> -1 Then Return 1
        End If
        ' 下位の調査
        nd = nd.FirstNode
        If nd Is Nothing Then Return 0
        Do
            If ValidateNodeTag(nd) <> 0 Then Return -1
            nd = nd.NextNode
            If nd Is Nothing Then Return 0
        Loop
    End Function

    ''' <summary>
    ''' Combines both checks: 1 for a terminator in the folder record, plus 2 for one in its file
    ''' run, and 4 or 5 for the reserved code values. The first failing descendant's code is
    ''' returned negated, so a negative result means the fault lies below nd. Example: a child whose
    ''' title and files both hold terminators makes the parent return -3.
    ''' </summary>
    Public Function CountTreeErrors(ByVal nd As TreeNode) As Integer
        Dim wd As String
        Dim k As Integer
        Dim n As Integer
        Dim ef As Integer
        wd = ReadNodeSegment(CType(nd.Tag, NodeTag).Index, 1)
        If UseExtendedRanges Then
            k = AscW(wd.Chars(0)) And LowNibbleMask
            If k = (LowNibbleMask - 1) Then Return 4
            If k = LowNibbleMask Then Return 5
        End If
        If wd.IndexOf(TerminatorChar) <> -1 Then ef = 1
        k = CType(nd.Tag, NodeTag).HitCount
        If k > 0 Then
            ReadNodeRecord(k, wd, n)
            If wd.IndexOf(TerminatorChar) <> -1 Then ef += 2
        End If
        If ef <> 0 Then Return ef
        nd = nd.FirstNode
        If nd Is Nothing Then Return 0
        Do
            ef = CountTreeErrors(nd)
            If ef < 0 Then Return ef
            If ef > 0 Then Return -ef
            nd = nd.NextNode
            If nd Is Nothing Then Return 0
        Loop
    End Function

    ''' <summary>
    ''' Filters nodes by the two TreeExporter options. With SkipEmptyFolders a node whose name holds
    ''' a terminator is hidden, and with SkipHiddenItems a node whose file run holds a terminator is
    ''' hidden. With neither option set, every node passes without any data being read.
    ''' </summary>
    Public Function IsNodeVisible(ByVal nd As TreeNode) As Boolean
        If Not (TreeExporter.SkipEmptyFolders OrElse TreeExporter.SkipHiddenItems) Then Return True
        '
        '	共通関数
        '
        Dim k As Integer
        Dim n As Integer
        ' タイトル文字列
        Dim wd As String = ReadLabelWithTerminator(CType(nd.Tag, NodeTag).Index)
        If TreeExporter.SkipEmptyFolders Then
            If wd.IndexOf(TerminatorChar) <> (wd.Length - 1) Then Return False
            If Not TreeExporter.SkipHiddenItems Then Return True
        End If
        ' ファイル文字列
        k = CType(nd.Tag, NodeTag).HitCount
        If k > 0 Then
            ReadNodeRecord(k, wd, n)
            If wd.IndexOf(TerminatorChar) <> -1 Then Return False
        End If
        Return True
    End Function
    '
    '	共通関数
    '
    Public Sub CreateDirectoryNode(ByVal nd As TreeNode)
        Dim ptr As DirectoryInfo
        Dim uu As Integer
        Dim folderPath As String = ReadFieldToken()
        If StatusCode = 0 Then
            Dim record As String = ReadFieldToken()
            If StatusCode <> 0 Then Exit Sub
            Dim nodeName As String = ExtractNodeName(record)
            Try
                ptr = New DirectoryInfo(folderPath)
            Catch
                StatusCode = 100
                CursorPos = 0
                Utilities.CurrentFilePath = folderPath & " フォルダとして認識できません"
                Exit Sub
            End Try
            If folderPath = ptr.FullName AndAlso nodeName.ToUpper() = ptr.Name.ToUpper() Then
                Dim nt As TreeNode = nd
                nt.Text = nodeName
                ' ReadFieldToken has already moved past the separator, so subtracting the record
                ' length and one gives the record's start. Example: a 6-character record at 50
                ' leaves CursorPos at 57, and 57 - 6 - 1 = 50.
                uu = CursorPos - record.Length - 1
                nt.Tag = New NodeTag(uu)
                If UseExtendedRanges Then
                    uu = AscW(DataText.Chars(uu + 1)) And LowNibbleMask
                Else
                    uu = 0
                End If
                ' A record longer than its name plus prefix has a terminator and extra data after
                ' the name, which selects the image pair 4 and 9 instead of 0 and 8.
                If (record.Length - 2) > nt.Text.Length Then
                    ' Example: in extended mode the code 'A' has low nibble 1, which gives images
                    ' 18 and 23.
                    nt.ImageIndex = 4 + (uu * ImageStride)
                    nt.SelectedImageIndex = 9 + (uu * ImageStride)
                Else
                    nt.ImageIndex = 0 + (uu * ImageStride)
                    nt.SelectedImageIndex = 8 + (uu * ImageStride)
                End If
                nt = Nothing
                If PeekOpenMarker() <> 0 Then
                    Translate(nd)
                End If
            Else
                StatusCode = 101
                CursorPos = 0
                Utilities.CurrentFilePath = folderPath & "  " & nodeName & " ルートフォルダが整合していません"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same as the root part of CreateDirectoryNode, without the path check. Reads one record,
    ''' labels nd, tags it with the record's offset and images, and parses its child group if one
    ''' follows.
    ''' </summary>
    Public Sub SetNodeFromData(ByVal nd As TreeNode)
        Dim wd As String = ReadFieldToken()
        If StatusCode = 0 Then
            Dim nt As TreeNode = nd
            '
            nt.Text = ExtractNodeName(wd)
            Dim k As Integer = CursorPos - wd.Length - 1
            nt.Tag = New NodeTag(k)
            If UseExtendedRanges Then
                k = AscW(DataText.Chars(k + 1)) And LowNibbleMask
            Else
                k = 0
            End If
            If (wd.Length - 2) > nt.Text.Length Then
                nt.ImageIndex = 4 + (k * ImageStride)
                nt.SelectedImageIndex = 9 + (k * ImageStride)
            Else
                nt.ImageIndex = 0 + (k * ImageStride)
                nt.SelectedImageIndex = 8 + (k * ImageStride)
            End If
            nt = Nothing
            If PeekOpenMarker() <> 0 Then
                Translate(nd)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recursively parses the child group that follows nd's record. Folder records become child
    ''' nodes, and the offset of the first file record goes into nd's NodeTag.HitCount. A group is
    ''' either one dash-marked record, or an OpenMarkerChar record, then OpenStartChar records, then
    ''' a CloseMarkerChar record. A folder followed by an open or dash marker owns the next group,
    ''' which the recursion consumes before the loop reads the next sibling. Folders must precede
    ''' files. Errors set StatusCode from 31 to 39 and stop the walk.
    ''' </summary>
    Private Sub Translate(ByVal nd As TreeNode)
        Dim fileSeen As Integer = -1
        Dim i As Integer
        Dim childNode As TreeNode
        Dim sepPos As Integer
        Dim wd As String
        Dim k As Integer
        If CursorPos >= DataLength Then
            StatusCode = 31
        Else
            sepPos = DataText.IndexOf(SeparatorChar, CursorPos)
            If (sepPos - CursorPos) <= 2 Then
                StatusCode = 32
                '       "データ数に異変があります";
            Else
                '       タブコードまでのデータをwdに取得
                wd = DataText.Substring(CursorPos, sepPos - CursorPos)
                If IsBranchCode(wd.Chars(1)) Then
                    ' フォルダの場合
                    Dim childTag As New NodeTag(CursorPos)
                    ' フォルダタイトルの終わり
                    k = wd.IndexOf(TerminatorChar, 2)
                    If UseExtendedRanges Then
                        i = AscW(DataText.Chars(CursorPos + 1)) And LowNibbleMask
                    Else
                        i = 0
                    End If
                    If k = -1 Then
                        childNode = nd.Nodes.Add(wd.Substring(2))
                        childNode.ImageIndex = 0 + (i * ImageStride)
                        childNode.SelectedImageIndex = 8 + (i * ImageStride)
                    Else
                        childNode = nd.Nodes.Add(wd.Substring(2, k - 2))
                        childNode.ImageIndex = 4 + (i * ImageStride)
                        childNode.SelectedImageIndex = 9 + (i * ImageStride)
                    End If
                    ' フォルダノードにデータの位置を格納
                    childNode.Tag = childTag
                    CursorPos = sepPos + 1
                    If PeekOpenMarker() <> 0 Then
                        Translate(childNode)
                        ' An error below ends parsing at this level too.
                        If StatusCode > 0 Then Exit Sub
                    End If
                Else
                    ' A file in the first position: its offset becomes the start of nd's file run.
                    If IsCodeChar(wd.Chars(1)) Then
                        With CType(nd.Tag, NodeTag)
                            .HitCount = CursorPos
                        End With
                        fileSeen = 1
                        CursorPos = sepPos + 1
                    Else
                        Utilities.CurrentFilePath = "オブジェクト識別コードの不正"
                        StatusCode = 33
                        Exit Sub
                    End If
                End If
                ' A dash-marked record forms a single-item group, so the group ends here.
                If wd.Chars(0) = DashMarkerChar Then Exit Sub
                ' Otherwise the group must open with OpenMarkerChar and more data must follow.
                ' Status 34 leaves the position after the failing record in ChangeCounter.
                If Not (wd.Chars(0) = OpenMarkerChar AndAlso CursorPos < DataLength) Then
                    Utilities.CurrentFilePath = nd.Text & "は" & OpenMarkerChar & "で開かれていません"
                    Utilities.ChangeCounter = sepPos + 1
                    StatusCode = 34
                Else
                    sepPos = DataText.IndexOf(SeparatorChar, CursorPos)
                    If (sepPos - CursorPos) <= 2 Then
                        StatusCode = 35
                        ' データ数に異変があります
                    Else
                        ' タブコードまでのデータをwdに取得
                        wd = DataText.Substring(CursorPos, sepPos - CursorPos)
                        Do
                            If IsBranchCode(wd.Chars(1)) Then
                                ' A folder after a file breaks the folders-then-files order and
                                ' fails with status 39.
                                If fileSeen = 1 Then
                                    Utilities.CurrentFilePath = nd.Text & "はファイルとフォルダに分離されていません"
                                    Utilities.ChangeCounter = sepPos + 1
                                    StatusCode = 39
                                    Exit Do
                                End If
                                '        フォルダの場合
                                '
                                Dim childTag As New NodeTag(CursorPos)
                                '       フォルダタイトルの終わり
                                k = wd.IndexOf(TerminatorChar, 2)
                                If UseExtendedRanges Then
                                    i = AscW(DataText.Chars(CursorPos + 1)) And LowNibbleMask
                                Else
                                    i = 0
                                End If
                                If k = -1 Then
                                    childNode = nd.Nodes.Add(wd.Substring(2))
                                    childNode.ImageIndex = 0 + (i * ImageStride)
                                    childNode.SelectedImageIndex = 8 + (i * ImageStride)
                                Else
                                    childNode = nd.Nodes.Add(wd.Substring(2, k - 2))
                                    childNode.ImageIndex = 4 + (i * ImageStride)
                                    childNode.SelectedImageIndex = 9 + (i * ImageStride)
                                End If
                                '       フォルダノードにデータの位置を格納
                                childNode.Tag = childTag
                                CursorPos = sepPos + 1
                                If PeekOpenMarker() <> 0 Then
                                    Translate(childNode)
                                    If StatusCode > 0 Then Exit Do
                                End If
                            Else
                                If IsCodeChar(wd.Chars(1)) Then
                                    ' Only the first file of the run is recorded; later files are
                                    ' reached by walking the run.
                                    If fileSeen = -1 Then
                                        With CType(nd.Tag, NodeTag)
                                            .HitCount = CursorPos
                                        End With
                                        fileSeen = 1
                                    End If
                                    CursorPos = sepPos + 1
                                Else
                                    StatusCode = 36
                                    Utilities.ShowEscapedMessage(wd)
                                    Exit Do
                                End If
                            End If
                            ' CloseMarkerChar ends the group; any other record must be marked
                            ' OpenStartChar for the group to continue.
                            If wd.Chars(0) = CloseMarkerChar Then
                                Exit Do
                            End If
                            If Not (wd.Chars(0) = OpenStartChar AndAlso CursorPos < DataLength) Then
                                Utilities.CurrentFilePath = nd.Text & "は" & CloseMarkerChar & "で閉じられていません"
                                Utilities.ChangeCounter = sepPos + 1
                                StatusCode = 37
                                Exit Do
                            End If
                            sepPos = DataText.IndexOf(SeparatorChar, CursorPos)
                            If (sepPos - CursorPos) <= 2 Then
                                StatusCode = 38
                                Exit Do
                            End If
                            ' タブコードまでのデータをwdに取得
                            wd = DataText.Substring(CursorPos, sepPos - CursorPos)
                        Loop
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rewrites TreeExporter.OutputBuilder, a copy of DataText, from the active identifier set to
    ''' the backup set in slots 11-20. It walks nd, then its subfolders, then its file run, in data
    ''' order. Markers map by kind to slots 13-16 and codes to 17 or 18; separators become slot 11
    ''' and terminators slot 12. In extra data after a terminator, characters equal to slot 11 or 12
    ''' become slots 19 and 20. uu carries the position of the next terminator through the
    ''' recursion.
    ''' </summary>
    Public Sub ReplaceMarkersInTree(ByVal nd As TreeNode, ByRef uu As Integer)
        Dim Chr As Char
        Dim codeChar As Char
        Dim k As Integer
        Dim i As Integer
        Dim n As Integer
        Dim wp As Integer
        Dim ptr As TreeNode
        i = CType(nd.Tag, NodeTag).Index + 2
        ' Bit 1 of MatchFlags enables marker rewriting, and a value of 2 or more enables code
        ' rewriting, as set by DetectTemplateFlags.
        If MatchFlags >= 1 Then
            If (MatchFlags And 1) = 1 Then
                ' The marker kind selects the slot: OpenStartChar 13, DashMarkerChar 14,
                ' OpenMarkerChar 15, anything else such as CloseMarkerChar 16.
                Chr = TreeExporter.OutputBuilder(i - 2)
                If Chr = OpenStartChar Then
                    k = 13
                ElseIf Chr = DashMarkerChar Then
                    k = 14
                ElseIf Chr = OpenMarkerChar Then
                    k = 15
                Else
                    k = 16
                End If
                TreeExporter.OutputBuilder(i - 2) = HeaderBuffer(k)
            End If
            If MatchFlags >= 2 Then
                Chr = TreeExporter.OutputBuilder(i - 1)
                If IsCodeChar(Chr) Then
                    k = 17
                Else
                    k = 18
                End If
                TreeExporter.OutputBuilder(i - 1) = HeaderBuffer(k)
            End If
        End If
        ' Positions found in DataText index OutputBuilder directly, so the two must still line up
        ' character for character.
        wp = DataText.IndexOf(SeparatorChar, i)
        If wp = -1 Then
            TraversalStatus = 1
            Exit Sub
        End If
        ' The next terminator lies inside this record, so the name ends there, and the text from
        ' the terminator to the separator is extra data.
        If uu < wp Then
            If (DelimiterFlags And 1) = 1 Then
                TreeExporter.OutputBuilder.Replace(HeaderBuffer(11), HeaderBuffer(19), uu, wp - uu)
            End If
            If DelimiterFlags >= 2 Then
                TreeExporter.OutputBuilder.Replace(HeaderBuffer(12), HeaderBuffer(20), uu, wp - uu)
                ' Written after the range replacement, so the new terminator itself is not turned
                ' into slot 20.
                TreeExporter.OutputBuilder(uu) = HeaderBuffer(12)
            End If
            n = uu - i
            uu = DataText.IndexOf(TerminatorChar, wp)
            ' With no later terminator, uu moves past the data, so no later record is treated as
            ' having extra data.
            If uu = -1 Then uu = DataLength + 1
            If n <= 0 Then
                TraversalStatus = 1
                Exit Sub
            End If
        Else
            n = wp - i
        End If
        TreeExporter.OutputBuilder(wp) = HeaderBuffer(11)
        ' A name that holds the new separator or terminator could not be read back, so the walk
        ' stops with status 2. The check reads the original DataText, not the rewritten copy.
        If DataText.IndexOf(HeaderBuffer(11), i, n) <> -1 OrElse DataText.IndexOf(HeaderBuffer(12), i, n) <> -1 Then
            TraversalStatus = 2
            Exit Sub
        End If
        For Each ptr In nd.Nodes
            ReplaceMarkersInTree(ptr, uu)
            If TraversalStatus > 0 Then Exit Sub
        Next ptr
        ' HitCount is the offset of the first file record; 0 means the folder has no files.
        wp = CType(nd.Tag, NodeTag).HitCount
        If wp <= 0 Then
            Exit Sub
        End If
        wp -= 1
        Do
            ' i steps to the name start: separator, marker and code come first, hence +3. The
            ' first pass starts from HitCount - 1, so the same arithmetic lands on the first
            ' file's name.
            i = wp + 3
            wp = DataText.IndexOf(SeparatorChar, i)
            If wp = -1 Then
                TraversalStatus = 1
                Exit Do
            End If
            If uu < wp Then
                TreeExporter.OutputBuilder.Replace(HeaderBuffer(11), HeaderBuffer(19), uu, wp - uu)
                TreeExporter.OutputBuilder.Replace(HeaderBuffer(12), HeaderBuffer(20), uu, wp - uu)
                TreeExporter.OutputBuilder(uu) = HeaderBuffer(12)
                n = uu - i
                uu = DataText.IndexOf(TerminatorChar, wp)
                If uu = -1 Then uu = DataLength + 1
            Else
                n = wp - i
            End If
            TreeExporter.OutputBuilder(wp) = HeaderBuffer(11)
            If DataText.IndexOf(HeaderBuffer(11), i, n) <> -1 OrElse DataText.IndexOf(HeaderBuffer(12), i, n) <> -1 Then
                TraversalStatus = 2
                Exit Do
            End If
            ' The marker is read before it is rewritten, so the loop test sees the original and
            ' stops after the last file of the run.
            Chr = TreeExporter.OutputBuilder(i - 2)
            If MatchFlags >= 1 Then
                If (MatchFlags And 1) = 1 Then
                    If Chr = OpenStartChar Then
                        k = 13
                    ElseIf Chr = DashMarkerChar Then
                        k = 14
                    ElseIf Chr = OpenMarkerChar Then
                        k = 15
                    Else
                        k = 16
                    End If
                    TreeExporter.OutputBuilder(i - 2) = HeaderBuffer(k)
                End If
                If MatchFlags >= 2 Then
                    codeChar = TreeExporter.OutputBuilder(i - 1)
                    If IsCodeChar(codeChar) Then
                        k = 17
                    Else
                        k = 18
                    End If
                    TreeExporter.OutputBuilder(i - 1) = HeaderBuffer(k)
                End If
            End If
        Loop While Chr = OpenStartChar OrElse Chr = OpenMarkerChar
    End Sub

    ''' <summary>
    ''' Same walk as ReplaceMarkersInTree, but rewrites only marker and code characters; separators,
    ''' terminators and extra data in OutputBuilder stay as they are.
    ''' </summary>
    Public Sub RestoreMarkersInTree(ByVal nd As TreeNode)
        Dim Chr As Char
        Dim codeChar As Char
        Dim k As Integer
        Dim i As Integer
        Dim sepPos As Integer
        i = CType(nd.Tag, NodeTag).Index + 2
        If MatchFlags >= 1 Then
            If (MatchFlags And 1) = 1 Then
                Chr = TreeExporter.OutputBuilder(i - 2)
                If Chr = OpenStartChar Then
                    k = 13
                ElseIf Chr = DashMarkerChar Then
                    k = 14
                ElseIf Chr = OpenMarkerChar Then
                    k = 15
                Else
                    k = 16
                End If
                TreeExporter.OutputBuilder(i - 2) = HeaderBuffer(k)
            End If
            If MatchFlags >= 2 Then
                Chr = TreeExporter.OutputBuilder(i - 1)
                If IsCodeChar(Chr) Then
                    k = 17
                Else
                    k = 18
                End If
                TreeExporter.OutputBuilder(i - 1) = HeaderBuffer(k)
            End If
        End If
        Dim ptr As TreeNode
        For Each ptr In nd.Nodes
            RestoreMarkersInTree(ptr)
            If TraversalStatus > 0 Then Exit Sub
        Next ptr
        sepPos = CType(nd.Tag, NodeTag).HitCount
        If sepPos <= 0 Then
        Else
            sepPos -= 1
            Do
                i = sepPos + 3
                sepPos = DataText.IndexOf(SeparatorChar, i)
                If sepPos = -1 Then
                    TraversalStatus = 1
                    Exit Do
                End If
                Chr = TreeExporter.OutputBuilder(i - 2)
                ' In the file run each rewrite is gated by the MatchFlags bits alone.
                If (MatchFlags And 1) = 1 Then
                    If Chr = OpenStartChar Then
                        k = 13
                    ElseIf Chr = DashMarkerChar Then
                        k = 14
                    ElseIf Chr = OpenMarkerChar Then
                        k = 15
                    Else
                        k = 16
                    End If
                    TreeExporter.OutputBuilder(i - 2) = HeaderBuffer(k)
                End If
                If MatchFlags >= 2 Then
                    codeChar = TreeExporter.OutputBuilder(i - 1)
                    If IsCodeChar(codeChar) Then
                        k = 17
                    Else
                        k = 18
                    End If
                    TreeExporter.OutputBuilder(i - 1) = HeaderBuffer(k)
                End If
            Loop While Chr = OpenStartChar OrElse Chr = OpenMarkerChar
        End If
    End Sub

    ''' <summary>
    ''' Checks the backup set in slots 11-20 before ReplaceMarkersInTree uses it. When markers or
    ''' codes are to change, slots 13-16 must hold distinct characters, and so must slots 17-18.
    ''' When delimiters change, slots 11 and 12 must differ from all of 13-18. Returns -1 at the
    ''' first clash, with a message only when ie is 1; otherwise returns 0.
    ''' </summary>
    Public Function ValidateCodeSet(ByVal ie As Integer) As Integer
        Dim rsn As Integer, k As Integer, i As Integer

        Dim chr As Char
        If MatchFlags >= 1 Then
            rsn = 0
            ' IDCodeの重複を調べる
            Do
                If rsn = 0 Then
                    k = 13
                    i = 4
                Else
                    k = k + i
                    i = 2
                End If
                For slot As Integer = k To k + i - 2
                    chr = HeaderBuffer(slot)
                    For otherSlot As Integer = slot + 1 To k + i - 1
                        If chr = HeaderBuffer(otherSlot) Then
                            rsn = -1
                            Exit Do
                        End If
                    Next otherSlot
                Next slot
                rsn = rsn + 1
            Loop While rsn <= 1
            If rsn = -1 Then
                If ie = 1 Then Utilities.ShowInfo("識別文字 '" & chr & "' が同じ集合の中で重複しています")
                Return -1
            End If
        End If
        ' 終端設定値を固定値と比較する
        If DelimiterFlags >= 1 Then
            rsn = 13
            While rsn <= 18
                If HeaderBuffer(11) = HeaderBuffer(rsn) Then
                    ' The negated value records which slot clashed, for the message.
                    rsn = -rsn
                    Exit While
                End If
                If HeaderBuffer(12) = HeaderBuffer(rsn) Then
                    rsn = -rsn
                    Exit While
                End If
                rsn = rsn + 1
            End While
            ' 制御コード = 区切り・終端コード
            If rsn < 0 Then
                If ie = 1 Then Utilities.ShowInfo("区切りコードは他の識別コードと重複しています '" & HeaderBuffer(-rsn) & "' であってはなりません")
                Return -1
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Compares active slots 1-10 with backup slots 11-20. DelimiterFlags adds 1 when the separator
    ''' differs and 2 when the terminator differs. MatchFlags is 1 when any marker in slots 3-6
    ''' differs, plus 2 when a range character in slots 7-8 differs. ExtraFlags is 1 when slot 9 or
    ''' 10 differs. Example: a new separator and new range characters give DelimiterFlags 1 and
    ''' MatchFlags 2.
    ''' </summary>
    Public Sub DetectTemplateFlags()
        '
        ' 終端コード
        '
        DelimiterFlags = 0
        MatchFlags = 0
        ExtraFlags = 0
        Dim k As Integer = 1
        Do
            ' Slot k is compared with its backup at k + 10. k 1 adds 1 and k 2 adds 2, so both
            ' changes together give 3.
            Dim changed As Boolean = HeaderBuffer(k) <> HeaderBuffer(10 + k)
            If changed = True Then DelimiterFlags += k
            k = k + 1
        Loop While k <= 2
        k = 3
        Do
            Dim changed As Boolean = HeaderBuffer(k) <> HeaderBuffer(10 + k)
            If changed = True Then
                MatchFlags = 1
                Exit Do
            End If
            k = k + 1
        Loop While k <= 6
        k = 7
        Do
            Dim changed As Boolean = HeaderBuffer(k) <> HeaderBuffer(10 + k)
            If changed = True Then
                MatchFlags += 2
                Exit Do
            End If
            k = k + 1
        Loop While k <= 8
        k = 9
        '
        ' チェックマークとチェックレス
        '
        Do
            Dim changed As Boolean = HeaderBuffer(k) <> HeaderBuffer(10 + k)
            If changed = True Then
                ExtraFlags = 1
                Exit Do
            End If
            k = k + 1
        Loop While k <= 10
    End Sub

    ''' <summary>
    ''' Runs MatchEntryName under the backup identifier set. The first swap exchanges slots 1-10
    ''' with 11-20 and reloads the public fields, and the second swaps them back, so both sets are
    ''' unchanged afterwards.
    ''' </summary>
    Public Function ParseEntryWithMarker(ByRef wd As String, ByVal brra As String, ByVal asi As Integer) As Integer
        SaveTemplateToBackup(2, True)
        Dim k As Integer = MatchEntryName(wd, brra, asi)
        SaveTemplateToBackup(2, True)
        Return k
    End Function

    ''' <summary>
    ''' Checks the group that starts at record i of wd, where eg is that record's marker, and leaves
    ''' i after the group. Each record needs at least three characters before its separator. Returns
    ''' 1 when a dash group ends exactly at the end of wd, 0 when text follows the group, and a code
    ''' in the -100 range otherwise. A child group after the first record is parsed recursively; an
    ''' open group continues through OpenStartChar records and ends at its last tail.
    ''' </summary>
    Public Function ParseNestedGroup(ByVal wd As String, ByRef i As Integer, ByVal eg As Char) As Integer
        Dim l As Char
        Dim uu As Integer = wd.IndexOf(SeparatorChar, i)
        If uu < (i + 3) Then Return (-101)
        i = uu + 1
        ' Fewer than four remaining characters cannot hold another marker, code, name character
        ' and separator, so this is the end of the text.
        If i > (wd.Length - 4) Then
            If eg = DashMarkerChar AndAlso i = wd.Length Then
                Return 1
            Else
                Return (-102)
            End If
        End If
        l = wd.Chars(i)
        If l = DashMarkerChar OrElse l = OpenMarkerChar Then
            If eg = DashMarkerChar Then Return ParseNestedGroup(wd, i, l)
            uu = ParseNestedGroup(wd, i, l)
            ' A child group inside an open group must not reach the end, because siblings still
            ' follow.
            If uu <> 0 Then Return (-102)
            l = wd.Chars(i)
        End If
        If eg = DashMarkerChar Then Return 0
        While l = OpenStartChar
            uu = ParseGroupTail(wd, i, l)
            If uu <> 0 Then Return (-103)
            l = wd.Chars(i)
        End While
        Return ParseGroupTail(wd, i, l)
    End Function
    ''' <summary>
    ''' Steps over one member of an open group and any child group it owns. Returns 1 when a
    ''' close-marked member ends exactly at the end of wd, 0 to continue, and -201 or -202 for a
    ''' short record or an early end.
    ''' </summary>
    Private Function ParseGroupTail(ByRef wd As String, ByRef i As Integer, ByVal eg As Char) As Integer
        Dim l As Char
        Dim uu As Integer
        uu = wd.IndexOf(SeparatorChar, i)
        If uu < (i + 3) Then Return (-201)
        i = uu + 1
        If i > (wd.Length - 4) Then
            If eg = CloseMarkerChar AndAlso i = wd.Length Then
                Return 1
            Else
                Return (-202)
            End If
        End If
        l = wd.Chars(i)
        If l = DashMarkerChar OrElse l = OpenMarkerChar Then Return ParseNestedGroup(wd, i, l)
        Return 0
    End Function

    '
    ' 設定値のチェック
    '
    Public Function MatchEntryName(ByRef ns As String, ByVal qw As String, ByVal sh As Integer) As Integer
        Dim l As Char
        Dim uu, k, i, mi As Integer
        '
        Dim af As Integer = 0
        Dim bo, p, np, q, br, hn, rn, cnt, found As Integer
        Dim entryName As String
        Dim pn As String = qw
        Dim pathLength As Integer = qw.Length
        qw = qw.ToUpper()
        Dim mh As Integer = ns.Length - 1
        p = ns.IndexOf(SeparatorChar)
        ' The root must be longer than two characters and fit within qw, and ns must be long
        ' enough to hold more than the root.
        If p <= 2 OrElse p > pathLength OrElse mh <= 8 Then
            uu = -1
        ElseIf ns.Substring(0, p).ToUpper() <> qw.Substring(0, p) Then
            uu = 0
        ElseIf p = pathLength Then
            If sh = 1 Then ResultText = ns
            uu = p + 1
        Else
            ' bo is where the first component starts in qw: right after a three-character root
            ' such as 'C:\', or otherwise one character past the root.
            If p = 3 Then
                bo = p
            Else
                bo = p + 1
                If bo >= pathLength Then
                    ' 設定の途中でキーワードが終わってしまった
                    uu = (-2)
                    Return uu
                End If
            End If
            p = ns.IndexOf(SeparatorChar, p + 1)
            If p = mh Then
                uu = 1
            Else
                p += 1
                If p > (mh - 3) Then
                    ' 行の終了以前に集合が終わってしまった
                    uu = (-2)
                Else
                    l = ns.Chars(p)
                    If l = OpenStartChar OrElse l = CloseMarkerChar Then
                        uu = (-3)
                    Else
                        ' A file record right after the root leaves no folders to match.
                        If af = 0 AndAlso IsCodeChar(ns.Chars(p + 1)) Then
                            uu = 1
                        Else
                            Do
                                ' キーワードの複数指定
                                '       すべての可能性をチェックする
                                np = ns.IndexOf(SeparatorChar, p)
                                If np < (p + 3) Then
                                    uu = -4
                                    Exit Do
                                End If
                                mi = np - p - 2
                                ' The name ends at a terminator if there is one; a terminator at
                                ' the very start of the name is malformed (-5).
                                k = ns.Substring(p + 2, mi).IndexOf(TerminatorChar)
                                If k > 0 Then
                                    mi = k
                                ElseIf k = 0 Then
                                    uu = (-5)
                                    Exit Do
                                End If
                                entryName = ns.Substring(p + 2, mi).ToUpper()
                                q = 0
                                found = 0
                                cnt = 0
                                ' Each pass compares one path component of qw from bo with one
                                ' component of entryName from q.
                                Do
                                    hn = qw.IndexOf(DirectorySeparator, bo)
                                    If hn = -1 Then
                                        br = pathLength - bo
                                    Else
                                        br = hn - bo
                                        If br = 0 Then
                                            uu = (-6)
                                            Return uu
                                        End If
                                    End If
                                    rn = entryName.IndexOf(DirectorySeparator, q)

                                    If rn = -1 Then
                                        i = mi - q
                                        ' entryName's last component matches. If qw also ends
                                        ' here, the whole path is found; otherwise found marks a
                                        ' folder to descend into.
                                        If i = br AndAlso entryName.Substring(q) = qw.Substring(bo, br) Then
                                            If hn = -1 Then
                                                If sh = 1 Then BuildReplacement(ns, pn, p, mi, bo, rn)
                                                uu = p
                                                Return uu
                                            End If
                                            found = 1
                                            cnt += 1
                                        End If
                                        Exit Do
                                    End If
                                    i = rn - q
                                    If i = 0 Then
                                        uu = (-7)
                                        Return uu
                                    End If
                                    ' An inner component of entryName matches. When qw ends here,
                                    ' the path stops inside this multi-component name, and
                                    ' BuildReplacement receives rn so it can split the name.
                                    If i = br AndAlso entryName.Substring(q, i) = qw.Substring(bo, br) Then
                                        If hn = -1 Then
                                            If sh = 1 Then BuildReplacement(ns, pn, p, mi, bo, rn)
                                            uu = p
                                            Return uu
                                        End If
                                        cnt += 1
                                    Else
                                        Exit Do
                                    End If
                                    bo = hn + 1
                                    q = rn + 1
                                    If bo >= pathLength OrElse q >= mi Then
                                        uu = (-8)
                                        Return uu
                                    End If
                                Loop
                                ' Descend: the matched folder's child group must follow directly,
                                ' otherwise the search ends with 1.
                                If found = 1 Then
                                    bo = hn + 1
                                    If bo >= pathLength Then
                                        uu = (-9)
                                        Exit Do
                                    End If
                                    If np = mh Then
                                        '集合が存在し、次の文字がない
                                        uu = 1
                                        Exit Do
                                    End If
                                    p = np + 1
                                    If p > (mh - 3) Then
                                        uu = -10
                                        Exit Do
                                    End If
                                    l = ns.Chars(p)
                                    If l = OpenStartChar OrElse l = CloseMarkerChar Then
                                        uu = 1
                                        Exit Do
                                    End If
                                    If af = 0 AndAlso IsCodeChar(ns.Chars(p + 1)) Then
                                        uu = 1
                                        Exit Do
                                    End If
                                Else
                                    ' No component matched, so move to the next sibling, skipping
                                    ' any child group of the current record with ParseNestedGroup.
                                    If cnt = 0 Then
                                        ' A dash or close marker means the current record was the
                                        ' last sibling.
                                        If l = DashMarkerChar OrElse l = CloseMarkerChar Then
                                            uu = 1
                                            Exit Do
                                        End If
                                        p = np + 1
                                        If p > (mh - 3) Then
                                            uu = (-11)
                                            Exit Do
                                        End If
                                        l = ns.Chars(p)
                                        If l = DashMarkerChar OrElse l = OpenMarkerChar Then
                                            k = ParseNestedGroup(ns, p, l)
                                            If k < 0 Then
                                                uu = k
                                                Exit Do
                                            ElseIf k = 1 Then
                                                uu = (-12)
                                                Exit Do
                                            Else
                                                l = ns.Chars(p)
                                            End If
                                        End If
                                        If af = 0 AndAlso IsCodeChar(ns.Chars(p + 1)) Then
                                            uu = 1
                                            Exit Do
                                        End If
                                    Else
                                        ' Some leading components matched but a later one did not,
                                        ' so the search ends without a match.
                                        uu = 1
                                        Exit Do
                                    End If
                                End If
                            Loop
                        End If
                    End If
                End If
            End If
        End If
        Return uu
    End Function

    ''' <summary>
    ''' Moves i past the record at i and any child group that record opens. Returns 1 when a dash-
    ''' or close-marked record ends exactly at the end of ns, 0 when more text follows, and a
    ''' negative code otherwise. BuildReplacement uses the new i as the end of the text it copies.
    ''' </summary>
    Public Function ParseEntryHeader(ByRef ns As String, ByRef i As Integer) As Integer
        Dim l As Char = ns.Chars(i)
        Dim p As Integer = ns.IndexOf(SeparatorChar, i)

        If p < (i + 3) Then Return -200
        i = p + 1
        If i > (ns.Length - 4) Then
            Dim uu As Integer
            If (l = DashMarkerChar OrElse l = CloseMarkerChar) AndAlso i = ns.Length Then
                uu = 1
            Else
                uu = -201
            End If
            Return uu
        Else
            l = ns.Chars(i)
            If l = DashMarkerChar OrElse l = OpenMarkerChar Then Return ParseNestedGroup(ns, i, l)
            Return 0
        End If
    End Function

    '
    ' 設定値のチェック
    '
    Public Function ValidateTreeString(ByRef ns As String) As Integer
        Dim p As Integer = ns.IndexOf(SeparatorChar)
        If p < 3 Then Return -300
        p += 1
        If p > ns.Length - 4 Then Return -301

        Dim marker As Char = ns(p)
        If marker = DashMarkerChar OrElse marker = OpenMarkerChar Then Return ParseNestedGroup(ns, p, marker)
        Return 302
    End Function
    Public Sub ShowTreeValidation(ByRef ns As String)
        Dim result As Integer = ValidateTreeString(ns)

        ' Only 1, given when the last group ends exactly at the string's end, counts as valid; 0
        ' means text follows the tree.
        If result = 1 Then
            MsgBox(result & " ツリーは正常")
        Else
            MsgBox(result & " ツリーは不正")
        End If

    End Sub
    ''' <summary>
    ''' Builds ResultText, a tree string for the record matched at asi: the full path brra, then a
    ''' dash-marked record named by the last path component from cyq, then the matched record's text
    ''' after its name through its child group. When mt is -1 the new record takes the matched code
    ''' character. Otherwise a wildcard-coded folder holds the last path component, and a
    ''' dash-marked child holds the rest of the name after mt. A record that fails to parse, or an
    ''' empty remainder, clears ResultText.
    ''' </summary>
    Private Sub BuildReplacement(ByRef wd As String, ByVal brra As String, ByVal asi As Integer, ByVal rt As Integer, ByVal cyq As Integer, ByVal mt As Integer)
        Dim p As Integer
        p = asi
        Dim result As Integer = ParseEntryHeader(wd, p)
        If result < 0 Then
            ResultText = ""
        Else
            ' tgp is the end of the name inside the record, where any terminator and extra data
            ' begin. Example: path 'C:\Data\Docs' matching record '2*DOCS' yields
            ' 'C:\Data\Docs|-*Docs', followed by the record's separator and any child group.
            Dim tgp As Integer = asi + rt + 2
            If mt = -1 Then
                Dim parts() As String
                ReDim parts(4)
                parts(0) = brra
                parts(1) = SeparatorChar
                parts(2) = DashMarkerChar
                parts(3) = wd(asi + 1)
                parts(4) = brra.Substring(cyq)
                ResultText = Join(parts, "")
            Else

                ' No part of the name would remain after the split point.
                If mt + 1 >= rt Then
                    ResultText = ""
                    Exit Sub
                Else
                    Dim matchedName As String = wd.Substring(asi + 2, rt)
                    ComputeRangeMarker()
                    Dim wildcardParts() As String
                    ReDim wildcardParts(8)
                    wildcardParts(0) = brra
                    wildcardParts(1) = SeparatorChar
                    wildcardParts(2) = DashMarkerChar
                    wildcardParts(3) = TreeExporter.WildcardChar
                    wildcardParts(4) = brra.Substring(cyq)
                    wildcardParts(5) = SeparatorChar
                    wildcardParts(6) = DashMarkerChar
                    wildcardParts(7) = wd(asi + 1)
                    wildcardParts(8) = matchedName.Substring(mt + 1)
                    ResultText = Join(wildcardParts, "")
                End If
            End If
            ' Copies from the end of the name up to where ParseEntryHeader left p, which covers
            ' the record's extra data, its separator and its child group.
            ResultText &= wd.Substring(tgp, p - tgp)
        End If
    End Sub
    ''' <summary>
    ''' Reads clipboard format kwd as a string whose first eight hex digits give the length of the
    ''' text after them. A valid text therefore has exactly that length plus eight, and at least 278
    ''' characters. Characters 13-22 go into backup slots 11-20, and wd keeps the text from
    ''' character 268 on. Returns -1 when too short, -2 on a length mismatch, -3 when the format is
    ''' absent, and -4 on any exception, such as bad hex.
    ''' </summary>
    Public Function ReadClipboardData(ByRef wd As String, ByVal kwd As String) As Integer
        wd = ""

        Dim data As IDataObject

        Try

            data = Clipboard.GetDataObject()

            If data.GetDataPresent(kwd) Then
                wd = CStr(data.GetData(kwd))
                If wd.Length < 278 Then Return (-1)
                Dim bodyLength As Integer = Integer.Parse(wd.Substring(0, 8), Globalization.NumberStyles.HexNumber)
                If bodyLength + 8 <> wd.Length Then Return (-2)
                ' The buffer stays 256 characters long: 11 characters kept, 10 copied, 235 kept.
                HeaderBuffer = New StringBuilder(HeaderBuffer.ToString().Substring(0, 11) & wd.Substring(13, 10) & HeaderBuffer.ToString().Substring(21, 235))
                wd = wd.Substring(268)
                Return (0)
            Else
                Return (-3)
            End If

        Catch
        End Try

        Return (-4)
    End Function

    ''' <summary>
    ''' True only when the clipboard offers format kwd; any exception reads as False.
    ''' </summary>
    Public Function HasClipboardFormat(ByVal kwd As String) As Boolean
		Dim data As IDataObject
		Try

            data = Clipboard.GetDataObject()
			If data.GetDataPresent(kwd) Then
				Return True
			End If

		Catch
		End Try

		Return False
	End Function

End Module
