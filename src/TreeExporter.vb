''' <summary>
''' Produces a text listing of a folder hierarchy in OutputBuilder in one of three ways: straight
''' from disk, by reconciling the disk with an existing TreeNode tree whose records live in
''' NorveRaFormat.DataText, or by merging a source and a target node tree into paired comparison
''' rows. ExecuteCommand picks the operation from Command and posts the outcome through
''' Utilities.Workspace.BeginInvoke. DispatchCommand then picks a walker from ViewMode and
''' DisplayMode. All walkers share module state: OutputBuilder, ProgressCount (entry counter, -1 on
''' failure) and the Omit and Skip flags. Each sibling group is appended first and then bracketed by
''' overwriting the leading character of its first and last entry with marker characters.
''' </summary>
Module TreeExporter

    ''' <summary>
    ''' Carries error and status text back to the caller. WaitForConfirmation also reads it as a
    ''' reply channel, where a one-character value is taken as the answer.
    ''' </summary>
    Public StatusMessage As String
    Public RootPath As String
    Public MaxDepth As Integer
    ''' <summary>
    ''' Operation code read by ExecuteCommand: 0 lists a folder fresh from disk, 10 lists it against
    ''' SourceRoot, 20 merges SourceRoot with TargetRoot, and 30 runs the workspace import. Any
    ''' other value fails with -1 and a status message.
    ''' </summary>
    Public Command As Integer
    Public ItemCount As Integer
    ''' <summary>
    ''' Existing tree whose node tags are NodeTag values pointing into NorveRaFormat.DataText.
    ''' Command 10 requires it, and Command 20 uses it as the source side of the merge.
    ''' </summary>
    Public SourceRoot As TreeNode
    Public ExportedCount As Integer
    ''' <summary>
    ''' Number of entries written so far, and the value ReadFolderTree and ExportTrees return. -1
    ''' marks failure, and ReadFolderTree then does not publish OutputText.
    ''' </summary>
    Public ProgressCount As Integer
    Private PathMode As Integer
    ''' <summary>
    ''' Initial capacity of OutputBuilder and the capacity ResetOutputBuilder restores after each
    ''' run, so one very large listing does not keep its memory afterwards.
    ''' </summary>
    Private Const BufferCapacity As Integer = 1024
    Public OutputText As String
    Public LastText As String
    Public TreeOrder As Integer
    ''' <summary>
    ''' ViewMode and DisplayMode together select the branch in DispatchCommand. DisplayMode is also
    ''' rewritten there for views 7 and 8 and then reused as the mode argument of AppendFileEntries
    ''' or AppendStoredEntries, so its value after dispatch can differ from the one set by the
    ''' caller.
    ''' </summary>
    Public ViewMode As Integer
    Public DisplayMode As Integer
    Public TextPrefix As String
    Public TextSuffix As String
    ''' <summary>
    ''' Selects which stored entries AppendStoredEntries mode 9 writes. 1 keeps entries whose
    ''' terminator is not their last character, 2 keeps entries ending in the terminator, and 0
    ''' writes none. DispatchCommand clears it on every call.
    ''' </summary>
    Private NameMatchMode As Integer
    ''' <summary>
    ''' ExpandLeft and ExpandRight decide whether the checked-tree copies write a node's stored
    ''' entries filtered through mode 9 instead of whole through mode 0.
    ''' </summary>
    Public ExpandLeft As Boolean
    Public ExpandRight As Boolean
    ''' <summary>
    ''' When set, a child check result of 1 or more is raised by 100 before its subtree is copied.
    ''' CopyValidatedTree and CopyTaggedTree treat such a value as copying the child's own children
    ''' whole from stored text.
    ''' </summary>
    Public MarkNewNodes As Boolean
    ''' <summary>
    ''' Used in view 7. When set, only nodes whose label has its terminator before the last
    ''' character get the disk file comparison; when clear, every existing folder is compared with
    ''' its files on disk.
    ''' </summary>
    Public UseCollapsedPaths As Boolean
    Public SkipEmptyFolders As Boolean
    Public SkipHiddenItems As Boolean
    ''' <summary>
    ''' In view 8, selects copying from the node tree alone without touching the disk. DisplayMode 1
    ''' of view 8 clears it.
    ''' </summary>
    Public FilterActive As Boolean
    Public IndentLevel As Integer
    ''' <summary>
    ''' Text of the target tree, indexed like NorveRaFormat.DataText by the Index of TargetRoot's
    ''' node tags. ExportTrees clears it when done and on error.
    ''' </summary>
    Public TargetText As String
    ''' <summary>
    ''' Second tree of a merge. ExportTrees empties and releases it once the merge has been captured
    ''' in NodeData.
    ''' </summary>
    Public TargetRoot As TreeNode
    Public NodeDataPos As Integer
    ''' <summary>
    ''' Holds five integers per merged node, written by BuildMergedTree at NodeDataPos: left Index,
    ''' left HitCount, right Index, right HitCount and name length. The merged node's Tag holds its
    ''' offset, so a node at offset 10 is followed by the next at 15. Slots of an absent side stay 0
    ''' in the freshly allocated array, and later code treats a position of 0 as "no such side".
    ''' </summary>
    Public NodeData As Integer()
    Public ResultRoot As TreeNode
    Public RangePos As Integer
    Public RangeLimit As Integer
    ''' <summary>
    ''' Holds four integers per entry collected by CollectRanges: entry start, name length, length
    ''' of the text after the terminator, and the partner entry's slot plus one (0 for no partner).
    ''' RangePos is the next free slot, and RangeLimit is the point past which the array doubles.
    ''' </summary>
    Public RangeData As Integer()
    ''' <summary>
    ''' Controls how BuildMergedTree combines children. 0 and 1 keep both sides, 2 keeps left
    ''' children with their partners, and 3 keeps only paired children. 4 keeps unpaired left
    ''' children and, with extended ranges, paired ones whose right marker is WildcardChar. The row
    ''' writers also prefer left text when it is 0.
    ''' </summary>
    Public MergeMode As Integer
    ''' <summary>
    ''' Selects which entries WriteChildRows lists: 0 one side only, 1 both sides, 2 all left
    ''' entries with partners, 3 only paired left entries, and higher values only unpaired left
    ''' entries.
    ''' </summary>
    Public SortMode As Integer
    ''' <summary>
    ''' A value of 0 makes SourceRoot with NorveRaFormat.DataText the left side and TargetRoot with
    ''' TargetText the right side. Any other value swaps them throughout the merge, the sorting and
    ''' the row writing.
    ''' </summary>
    Public SourceOrder As Integer
    ''' <summary>
    ''' Sets child order in the merged tree. 0 keeps build order, 1 sorts by upper-cased name, and 2
    ''' sorts by marker character then original position. Higher values sort by marker then reversed
    ''' position, in descending order.
    ''' </summary>
    Public NameKeyMode As Integer
    ''' <summary>
    ''' Sets the order of entry rows in WriteChildRows: 0 keeps collection order, 1 upper-cased
    ''' name, 2 marker then position, 3 marker then reversed position descending, and 4 upper-cased
    ''' extension.
    ''' </summary>
    Public SortKeyMode As Integer
    ''' <summary>
    ''' Controls how an entry's extra text is written. When both sides have some, 0 shows both with
    ''' BranchPrefix and BranchSuffix, 1 takes the right side, and other values take the left. When
    ''' only one side has some, 0 adds ItemPrefix, 1 and 2 copy it raw, and higher values write only
    ''' a separator.
    ''' </summary>
    Public TextMode As Integer
    Public ItemPrefix As String
    Public BranchPrefix As String
    Public BranchSuffix As String
    ''' <summary>
    ''' Set to 1 by BuildMergedTree's exception handler. Once set, further merge calls stop
    ''' attaching children, and ExportTrees returns -1.
    ''' </summary>
    Public ErrorFlag As Integer
    Public RowCount As Integer
    Public ColumnCount As Integer
    Public HeaderChar As Char
    Public WidthLimit As Integer
    Public HeightLimit As Integer
    Public IndentWidth As Integer
    Public PaddingWidth As Integer
    Public GapSize As Integer
    Public SpacerCount As Integer
    Public FirstMarker As Integer
    Public SecondMarker As Integer
    Public TotalRows As Integer
    Public TotalColumns As Integer
    Public MarkerCount As Integer
    Public DepthCounter As Integer
    Public NestingLevel As Integer
    Public SiblingCount As Integer
    Public ChildCount As Integer
    Public LeafTotal As Integer
    Public BranchTotal As Integer
    Public FolderTotal As Integer
    Public FileTotal As Integer
    Public HiddenTotal As Integer
    Public LinkTotal As Integer
    Public LabelA As String
    Public LabelB As String
    Public ExtensionText As String
    Public HeaderText As String
    Public FooterText As String
    Public SeparatorText As String
    Public QuoteText As String
    Public EscapeText As String
    Public PreviousRoot As TreeNode
    Public SpanMarker As Integer
    Public SpanStart As Integer
    Public SpanEnd As Integer
    ''' <summary>
    ''' Marker character compared against entry markers during merging, pruning and row writing.
    ''' </summary>
    Public WildcardChar As Char
    ''' <summary>
    ''' With a value of 1 or more, an export reports progress through ReportProgress; otherwise the
    ''' count is written straight into Utilities.Workspace.StatusDetailLabel.
    ''' </summary>
    Public ShowProgress As Integer = 0
    ''' <summary>
    ''' In view 2, 0 walks child folders in node order through the UpdateFolder methods, and any
    ''' other value walks them in disk order through the UpdatePreferred methods.
    ''' </summary>
    Public PreferLeft As Integer = 0
    ''' <summary>
    ''' OmitFiles, OmitDirectories and SkipChildren are set by DispatchCommand per view and display
    ''' pair. The checked-tree copies can also set OmitDirectories during a walk. This module never
    ''' sets OmitFiles or SkipChildren back to 0.
    ''' </summary>
    Public OmitFiles As Integer = 0
    Public OmitDirectories As Integer = 0
    Public SkipChildren As Integer = 0
    ''' <summary>
    ''' ShowUnmatched and ShowMatched enable the collapsed shortcuts in the TryAppend methods for
    ''' nodes flagged as unmatched and matched respectively.
    ''' </summary>
    Public ShowUnmatched As Integer = 0
    Public ShowMatched As Integer = 0
    ''' <summary>
    ''' Full path of the folder passed to ReadFolderTree. Views 7 and 8 build child paths from it by
    ''' string concatenation.
    ''' </summary>
    Private CurrentDirectory As String = ""
    Public ExportDepth As Integer = 0
    ''' <summary>
    ''' Shared output buffer that every walker appends to. Marker fix-ups write into it by absolute
    ''' position, so text already written must not move during a walk.
    ''' </summary>
    Public OutputBuilder As System.Text.StringBuilder = New System.Text.StringBuilder(BufferCapacity)
    Public LeafCount As Integer = 0
    Public PendingText As String = ""
    Public DescriptionJoiner As String = "説明の結合"
    Public AddLabel As String = "追加"
    Public NoteText As String = ""
    Public NoteCount As Integer = 0
    Public ErrorCount As Integer = 0
    Public LastExitCode As Integer = -1

    ''' <summary>
    ''' Empties the builder and shrinks it back to BufferCapacity. The Remove must come first,
    ''' because a StringBuilder's capacity cannot be set below its current length.
    ''' </summary>
    Public Sub ResetOutputBuilder()
        OutputBuilder.Remove(0, OutputBuilder.Length)
        OutputBuilder.Capacity = BufferCapacity
    End Sub

    ''' <summary>
    ''' Runs the operation chosen by Command and reports the outcome asynchronously. The result goes
    ''' to Utilities.UpdatedHandler through Utilities.Workspace.BeginInvoke instead of being
    ''' returned.
    ''' </summary>
    Public Sub ExecuteCommand()

        ' Clears any text left from an earlier run so it cannot prefix this run's listing.
        ResetOutputBuilder()

        Dim result As Integer

        Try

            ProgressCount = 0

            ' Commands 0 and 10 share ReadFolderTree, which checks Command again to choose a fresh
            ' listing or an update against SourceRoot.
            If Command = 0 Then
                result = ReadFolderTree(RootPath)
            ElseIf Command = 10 Then
                result = ReadFolderTree(RootPath)
            ElseIf Command = 20 Then
                result = ExportTrees()
            ElseIf Command = 30 Then
                result = Utilities.Workspace.RunImport()
            Else
                result = -1
                StatusMessage = "g_Command=" & Command.ToString() & " は登録されていません"
            End If

        Catch ex1 As System.Threading.ThreadAbortException
        Catch ex As Exception
            ' Other failures are shown with their stack trace and turned into a -1 result. A
            ' thread abort is caught above without showing a message box.
            MsgBox(ex.Message.ToString() & vbCrLf & ex.StackTrace)
            StatusMessage = ex.Message.ToString()
            result = -1
        End Try

        ' OutputText already holds a copy of the listing, so the builder is emptied and shrunk
        ' again before the result is posted.
        ResetOutputBuilder()
        ' Only a -1 result is copied back, so a failure is visible in ProgressCount even if the
        ' operation left another count there.
        If result = -1 Then
            ProgressCount = result
        End If
        Utilities.Workspace.BeginInvoke(Utilities.UpdatedHandler, New Object() {result})

    End Sub

    ''' <summary>
    ''' Counts one written entry and reports only every 500th, so a walk over many files posts few
    ''' UI updates. For example, the step from 499 to 500 reports, and the step to 501 does not.
    ''' </summary>
    Private Sub IncrementProgress()

        ProgressCount += 1
        If ProgressCount Mod 500 = 0 Then
            ReportProgress(ProgressCount)
        End If

    End Sub

    ''' <summary>
    ''' Adds a batch of entries and reports once if the batch crosses a multiple of 500. With
    ''' ProgressCount at 480 and 30 added, 480 + 30 = 510 reaches 500 and reports; starting from
    ''' 100, reaching 130 does not. A batch that crosses several multiples still reports only once.
    ''' </summary>
    Private Sub AddProgress(ByVal addCount As Integer)

        Dim remainder As Integer = ProgressCount Mod 500

        ProgressCount += addCount

        If remainder + addCount >= 500 Then
            ReportProgress(ProgressCount)
        End If

    End Sub

    ''' <summary>
    ''' Posts the count without waiting for it to be handled. When no ChangedHandler is registered,
    ''' the count is simply not reported.
    ''' </summary>
    Public Sub ReportProgress(ByVal count As Integer)

        If Utilities.ChangedHandler Is Nothing Then
        Else
            Utilities.Workspace.BeginInvoke(Utilities.ChangedHandler, New Object() {count})
        End If

    End Sub

    ''' <summary>
    ''' Signals the handler with -1, then loops without sleeping until another thread puts a
    ''' one-character answer into StatusMessage. N continues the run; any other single character
    ''' cancels it by setting ProgressCount to -1 and throwing a plain Exception. Without a
    ''' registered handler, it returns at once.
    ''' </summary>
    Private Sub WaitForConfirmation(ByVal title As String)

        If Utilities.ChangedHandler Is Nothing Then
            Exit Sub
        End If

        StatusMessage = title
        ' A one-character title would be read as the answer by the loop below, so it is padded
        ' with a space.
        If title.Length = 1 Then
            StatusMessage &= " "
        End If

        Utilities.Workspace.BeginInvoke(Utilities.ChangedHandler, New Object() {-1})

        Do
            If StatusMessage.Length = 1 Then
                If StatusMessage = "N" Then
                    Exit Do
                End If
                StatusMessage = "処理を打ち切りました!!"
                ProgressCount = -1
                Throw New Exception("処理を打ち切りました")
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Writes the root line and then the walk chosen by DispatchCommand into OutputBuilder.
    ''' OutputText is published only when ProgressCount is not -1. Returns the entry count, or -1.
    ''' </summary>
    Private Function ReadFolderTree(ByVal path As String) As Integer

        ' An update compares the disk against an existing tree, so it cannot run without
        ' SourceRoot.
        Dim missingRoot As Boolean = (Command = 10 AndAlso SourceRoot Is Nothing)

        If missingRoot Then
            StatusMessage = "更新処理にはルートノードのインスタンスが必要です"
            Return -1
        End If

        Dim dirInfo As System.IO.DirectoryInfo

        Try
            ' Existence is not checked here; only a path the constructor rejects fails at this
            ' point.
            dirInfo = New System.IO.DirectoryInfo(path)
        Catch ex As Exception
            StatusMessage = ex.Message.ToString()
            Return -1
        End Try

        ' Stored as the full path because views 7 and 8 append child names to it.
        CurrentDirectory = dirInfo.FullName

        ResetOutputBuilder()

        ' The root line counts as the first entry and is reported before the walk starts.
        ProgressCount = 1
        ReportProgress(ProgressCount)

        Try
            If Command = 0 Then
                ' Root line: the full path and a separator, then a single folder entry made of
                ' DashMarkerChar, RangeEndChar and the folder name. This is the same shape
                ' AppendFolderTree uses for subfolders, with the dash marking a group of one.
                OutputBuilder.Append(dirInfo.FullName & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & NorveRaFormat.RangeEndChar & dirInfo.Name & NorveRaFormat.SeparatorChar)
                DispatchCommand(dirInfo, Nothing)
            ElseIf Command = 10 Then
                ' For an update, the root entry text comes from the stored tree instead of the
                ' folder name, and the walk is matched against SourceRoot.
                OutputBuilder.Append(dirInfo.FullName & NorveRaFormat.SeparatorChar & NorveRaFormat.ReadNodeKey() & NorveRaFormat.SeparatorChar)
                DispatchCommand(dirInfo, SourceRoot)
            Else
                ' ExecuteCommand only calls this for Commands 0 and 10.
                StatusMessage = "g_Commandは0と10でなくてはなりません"
                Return -1
            End If

        Catch ex11 As Exception
            ' Any exception during the walk keeps the message with its source and stack trace, and
            ' marks the run as failed with -1.
            StatusMessage = ex11.Message.ToString() & vbCrLf & ex11.Source & vbCrLf & ex11.StackTrace
            ProgressCount = -1

        End Try

        ' DispatchCommand also sets -1 for an undefined view and display pair. In both failure
        ' cases, OutputText keeps its previous value.
        If ProgressCount <> -1 Then
            OutputText = OutputBuilder.ToString()
        End If

        Return ProgressCount

    End Function

    ''' <summary>
    ''' Merges SourceRoot and TargetRoot into ResultRoot, optionally prunes it, writes one row per
    ''' merged node plus its entries into OutputText, and releases the merge buffers. Returns
    ''' ProgressCount, which WriteChildRows raises once per node, or -1 if the merge failed.
    ''' </summary>
    Public Function ExportTrees() As Integer

        Dim count As Integer
        Dim targetName As String

        If ShowProgress >= 1 Then
            ProgressCount = 1
            ReportProgress(ProgressCount)
        Else
            Utilities.Workspace.StatusDetailLabel.Text = ProgressCount.ToString()
        End If

        ' Each merged node takes five NodeData slots, and the merged tree has at most one node per
        ' node of either tree plus the shared root. With 10 and 6 descendants, (10 + 6 + 1) × 5 =
        ' 85, and New Integer(85) gives 86 slots.
        count = (SourceRoot.GetNodeCount(True) + TargetRoot.GetNodeCount(True) + 1) * 5

        NodeData = New Integer(count) {}

        ' The result root carries the source root's text, so the root's NodeData name length is
        ' the source root's. The target root's name length is passed separately to WriteRowPair.
        ResultRoot = New TreeNode(SourceRoot.Text)
        NodeDataPos = 0

        NorveRaFormat.ComputeRangeMarker()

        ErrorFlag = 0

        ' SourceOrder decides which tree is the left argument. The text arguments of WriteRowPair
        ' below must follow the same order, because NodeData's first two slots always describe the
        ' left tree.
        If SourceOrder = 0 Then
            BuildMergedTree(ResultRoot, SourceRoot, TargetRoot, ResultRoot.Text.Length)
        Else
            BuildMergedTree(ResultRoot, TargetRoot, SourceRoot, ResultRoot.Text.Length)
        End If

        targetName = TargetRoot.Text
        ' After the merge, only NodeData and TargetText describe the target, so its nodes are
        ' cleared and the reference is dropped. The root name is saved first for its length.
        TargetRoot.Nodes.Clear()
        TargetRoot = Nothing

        ' A failed merge leaves a partial ResultRoot, so no output is written and -1 is returned.
        If ErrorFlag <> 0 Then
            TargetText = ""
            Return -1
        End If

        ' Pruning only runs for merge modes 3 and above with extended ranges and a non-empty
        ' result.
        If MergeMode >= 3 AndAlso NorveRaFormat.UseExtendedRanges AndAlso ResultRoot.GetNodeCount(True) > 0 Then
            PruneEmptyNodes(ResultRoot)
        End If

        ' The output starts with a separator and the character of DataText at SourceRoot's own
        ' Index, ahead of the root row.
        OutputText = NorveRaFormat.SeparatorChar & NorveRaFormat.DataText.Substring(DirectCast(SourceRoot.Tag, NodeTag).Index, 1)
        OutputBuilder.Append(OutputText)

        ' Makes room for 100 collected entries of four slots each. RangeLimit keeps four slots
        ' spare so CollectRanges can grow the array before writing past its end.
        RangeData = New Integer(399) {}
        RangeLimit = RangeData.Length - 4

        If SourceOrder = 0 Then
            ' The last argument is the target root's name length; WriteRowPair applies it to
            ' whichever text belongs to the target.
            WriteRowPair(NorveRaFormat.DataText, TargetText, ResultRoot, targetName.Length)
        Else
            WriteRowPair(TargetText, NorveRaFormat.DataText, ResultRoot, targetName.Length)
        End If

        OutputText = OutputBuilder.ToString()

        ' Merge buffers and the target text are released, leaving only OutputText.
        RangeData = Nothing
        ResultRoot = Nothing
        NodeData = Nothing
        TargetText = ""
        ResetOutputBuilder()

        Return ProgressCount

    End Function

    ''' <summary>
    ''' Lists a folder purely from disk. Each subfolder entry is followed by that subfolder's own
    ''' listing unless OmitDirectories is set, then the files come. Both lists are sorted
    ''' case-blind, and the level's entries are bracketed at the end.
    ''' </summary>
    Private Sub AppendFolderTree(ByVal dirInfo As System.IO.DirectoryInfo)

        Dim folders() As System.IO.DirectoryInfo = Nothing
        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0
        Dim files() As System.IO.FileInfo = Nothing
        Dim folder As System.IO.DirectoryInfo
        Dim fileItem As System.IO.FileInfo
        Dim count As Integer

        Try
            folders = dirInfo.GetDirectories()
            ' NTFS lists names in case-blind order; other file systems do not, so the listing is
            ' sorted that way here and at the other GetDirectories and GetFiles calls.
            Array.Sort(folders, Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
            count = folders.Length
        Catch ex1 As UnauthorizedAccessException
            count = 0
        End Try

        If count > 0 Then
            ' firstPos marks where this level's first entry starts. Position 0 always holds the
            ' root line, so 0 can stand for "nothing written at this level".
            firstPos = OutputBuilder.Length
            For Each folder In folders
                ' lastPos is taken before appending, so after the loop it points at the start of
                ' the last sibling, even though nested listings were appended after it.
                lastPos = OutputBuilder.Length
                ' Every entry starts with OpenStartChar, which the fix-up below replaces on the
                ' first and last entry only. Folders carry RangeEndChar after it, and files carry
                ' RangeStartChar.
                OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & folder.Name & NorveRaFormat.SeparatorChar)
                IncrementProgress()
                If OmitDirectories = 0 Then
                    AppendFolderTree(folder)
                End If
            Next
        End If

        If OmitFiles = 0 Then
            Try
                files = dirInfo.GetFiles()
                Array.Sort(files, Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
                count = files.Length
            Catch ex1 As UnauthorizedAccessException
                count = 0
            End Try

            If count > 0 Then
                ' With no subfolders written, the first file becomes the level's first entry.
                If firstPos = 0 Then
                    firstPos = OutputBuilder.Length
                End If
                For Each fileItem In files
                    lastPos = OutputBuilder.Length
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & fileItem.Name & NorveRaFormat.SeparatorChar)
                    IncrementProgress()
                Next
            End If
        End If

        ' A single entry gets DashMarkerChar. Several entries get OpenMarkerChar on the first and
        ' CloseMarkerChar on the last, and the middle ones keep OpenStartChar. With entries
        ' starting at 100, 120 and 140, only positions 100 and 140 are rewritten.
        If firstPos = 0 Then
        ElseIf firstPos = lastPos Then
            OutputBuilder(firstPos) = NorveRaFormat.DashMarkerChar
        Else
            OutputBuilder(firstPos) = NorveRaFormat.OpenMarkerChar
            OutputBuilder(lastPos) = NorveRaFormat.CloseMarkerChar
        End If

    End Sub

    ''' <summary>
    ''' Lists a folder that the node tree does not know. Subfolders go through AppendFolderEntries
    ''' mode 4, which recurses back here, and then the files are listed as new. Both calls share
    ''' firstPos and lastPos, so folders and files form one bracketed group.
    ''' </summary>
    Private Sub AppendNewFolder(ByVal dirInfo As System.IO.DirectoryInfo)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        AppendFolderEntries(4, Nothing, dirInfo, firstPos, lastPos)
        ' With files omitted, the folder group still needs the brackets that AppendFileEntries
        ' would otherwise apply.
        If OmitFiles = 1 Then
            CloseBranchMarkers(firstPos, lastPos)
        Else
            AppendFileEntries(2, 0, dirInfo, firstPos, lastPos)
        End If

    End Sub

    ''' <summary>
    ''' Lists only the files of a folder as new entries and brackets them.
    ''' </summary>
    Private Sub AppendNewFolderFiles(ByVal dirInfo As System.IO.DirectoryInfo)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        AppendFileEntries(2, 0, dirInfo, firstPos, lastPos)

    End Sub

    ''' <summary>
    ''' Uses the stored shortcut for a flagged node when possible. Otherwise it lists the whole
    ''' folder from disk and ignores the node's children.
    ''' </summary>
    Private Sub AppendKnownFolder(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        If TryAppendCollapsedFolder(4, node, dirInfo) Then
        Else
            AppendFolderTree(dirInfo)
        End If

    End Sub

    ''' <summary>
    ''' Uses the stored shortcut when possible. Otherwise only DisplayMode 4 lists the folder's
    ''' files, and other modes write nothing for it.
    ''' </summary>
    Private Sub AppendKnownFolderFiles(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        If TryAppendCollapsedFolder(5, node, dirInfo) Then
        Else
            If DisplayMode = 4 Then
                AppendNewFolderFiles(dirInfo)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same first-and-last marker rewrite as the end of the Append methods, for callers
    ''' that write no further entries after their folders.
    ''' </summary>
    Private Sub CloseBranchMarkers(ByRef firstPos As Integer, ByRef lastPos As Integer)

        If firstPos = 0 Then
        ElseIf firstPos = lastPos Then
            OutputBuilder(firstPos) = NorveRaFormat.DashMarkerChar
        Else
            OutputBuilder(firstPos) = NorveRaFormat.OpenMarkerChar
            OutputBuilder(lastPos) = NorveRaFormat.CloseMarkerChar
        End If

    End Sub

    ''' <summary>
    ''' Updates a known folder in node order without adding disk-only subfolders. Its files are
    ''' either the disk files matched to stored entries plus new ones (ViewMode 2), the whole stored
    ''' record (DisplayMode 2), or only the matched files.
    ''' </summary>
    Private Sub UpdateFolderFiles(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedFolder(0, node, dirInfo) Then
        Else
            AppendFolderEntries(0, node, dirInfo, firstPos, lastPos)
            If ViewMode = 2 Then
                AppendFileEntries(3, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            ElseIf DisplayMode = 2 Then
                AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            Else
                AppendFileEntries(6, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates a known folder in node order, then adds subfolders found only on disk. Files come
    ''' from the stored record for DisplayMode 3 or lower, from the disk comparison for 4, 5 and 7,
    ''' and are left out otherwise.
    ''' </summary>
    Private Sub UpdateFolderAll(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedFolder(1, node, dirInfo) Then
        Else
            AppendFolderEntries(1, node, dirInfo, firstPos, lastPos)
            If DisplayMode <= 3 Then
                AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            ElseIf DisplayMode <= 5 Then
                AppendFileEntries(3, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            ElseIf DisplayMode = 7 Then
                AppendFileEntries(3, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            Else
                CloseBranchMarkers(firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates a known folder in disk order, keeping only subfolders that have a node. Unless
    ''' OmitFiles is set, it lists every disk file passed through the stored entries.
    ''' </summary>
    Private Sub UpdatePreferredFolderFiles(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedFolder(2, node, dirInfo) Then
        Else
            AppendFolderEntries(2, node, dirInfo, firstPos, lastPos)
            If OmitFiles = 1 Then
                CloseBranchMarkers(firstPos, lastPos)
            Else
                AppendFileEntries(4, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates a known folder in disk order, writing every disk subfolder and listing unknown ones
    ''' as new. Files follow the same DisplayMode rules as UpdateFolderAll.
    ''' </summary>
    Private Sub UpdatePreferredFolderAll(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedFolder(3, node, dirInfo) Then
        Else
            AppendFolderEntries(3, node, dirInfo, firstPos, lastPos)
            If DisplayMode <= 3 Then
                AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            ElseIf DisplayMode <= 5 Then
                AppendFileEntries(4, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            ElseIf DisplayMode = 7 Then
                AppendFileEntries(4, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            Else
                CloseBranchMarkers(firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Refreshes a known folder in node order, keeping every stored child and adding disk-only
    ''' subfolders. Files come from the stored record for DisplayMode 2 and 3; otherwise they are
    ''' the union of stored entries and disk files.
    ''' </summary>
    Private Sub RefreshFolder(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedFolder(10, node, dirInfo) Then
        Else
            AppendFolderEntries(10, node, dirInfo, firstPos, lastPos)
            If DisplayMode = 2 OrElse DisplayMode = 3 Then
                AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            Else
                AppendFileEntries(5, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Refreshes a known folder in node order without adding disk-only subfolders. The file mode
    ''' follows ViewMode 1 (union), ViewMode 3 (matched only), DisplayMode 3 (stored entries missing
    ''' on disk) or DisplayMode 4 (disk files missing from the store).
    ''' </summary>
    Private Sub RefreshFolderFiles(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedFolder(20, node, dirInfo) Then
        Else
            AppendFolderEntries(20, node, dirInfo, firstPos, lastPos)
            If ViewMode = 1 Then
                AppendFileEntries(5, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            ElseIf ViewMode = 3 Then
                AppendFileEntries(6, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            ElseIf DisplayMode = 3 Then
                AppendFileEntries(7, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            ElseIf DisplayMode = 4 Then
                AppendFileEntries(8, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Chooses the walker for the root from the ViewMode and DisplayMode pair, first setting the
    ''' Omit and Skip flags that some pairs need. An undefined pair makes the run fail with -1 and a
    ''' message naming the pair.
    ''' </summary>
    Private Sub DispatchCommand(ByVal dirInfo As System.IO.DirectoryInfo, ByVal node As TreeNode)

        ' Reset on every dispatch; only views 5, 6 and 8 set a name filter.
        NameMatchMode = 0

        Dim undefinedCommand As Integer = 0
        Dim noNode As Boolean
        Dim checkResult As Integer

        Select Case ViewMode
            Case 1
                Select Case DisplayMode
                    Case 1
                        RefreshFolderFiles(dirInfo, node)
                    Case 2
                        RefreshFolder(dirInfo, node)
                    Case 3
                        ' OmitFiles is only read where new folders are listed from disk and in
                        ' UpdatePreferredFolderFiles. Here it therefore drops the files of
                        ' subfolders that are not in the node tree.
                        OmitFiles = 1
                        RefreshFolder(dirInfo, node)
                    Case 4
                        RefreshFolder(dirInfo, node)
                    Case 5
                        OmitFiles = 1
                        RefreshFolder(dirInfo, node)
                    Case Else
                        undefinedCommand = 1
                End Select
            Case 2
                Select Case DisplayMode
                    Case 1
                        ' PreferLeft chooses node order or disk order for every display mode in
                        ' this view.
                        If PreferLeft = 0 Then
                            UpdateFolderFiles(dirInfo, node)
                        Else
                            UpdatePreferredFolderFiles(dirInfo, node)
                        End If
                    Case 2
                        If PreferLeft = 0 Then
                            UpdateFolderAll(dirInfo, node)
                        Else
                            UpdatePreferredFolderAll(dirInfo, node)
                        End If
                    Case 3
                        OmitFiles = 1
                        If PreferLeft = 0 Then
                            UpdateFolderAll(dirInfo, node)
                        Else
                            UpdatePreferredFolderAll(dirInfo, node)
                        End If
                    Case 4
                        If PreferLeft = 0 Then
                            UpdateFolderAll(dirInfo, node)
                        Else
                            UpdatePreferredFolderAll(dirInfo, node)
                        End If
                    Case 5
                        OmitFiles = 1
                        If PreferLeft = 0 Then
                            UpdateFolderAll(dirInfo, node)
                        Else
                            UpdatePreferredFolderAll(dirInfo, node)
                        End If
                    Case 6
                        OmitFiles = 1
                        If PreferLeft = 0 Then
                            UpdateFolderAll(dirInfo, node)
                        Else
                            UpdatePreferredFolderAll(dirInfo, node)
                        End If
                    ' Case 7 lists the root's immediate subfolders without walking into them. The
                    ' root's own files still come through AppendFileEntries when DisplayMode is 7,
                    ' because that call does not read OmitFiles.
                    Case 7
                        OmitFiles = 1
                        SkipChildren = 1
                        OmitDirectories = 0
                        If PreferLeft = 0 Then
                            UpdateFolderAll(dirInfo, node)
                        Else
                            UpdatePreferredFolderAll(dirInfo, node)
                        End If
                    Case Else
                        undefinedCommand = 1
                End Select
            Case 3
                Select Case DisplayMode
                    Case 1
                        RefreshFolderFiles(dirInfo, node)
                    ' With ViewMode 3, UpdateFolderFiles writes the stored record for display 2
                    ' and only disk-matched files for display 3.
                    Case 2
                        UpdateFolderFiles(dirInfo, node)
                    Case 3
                        UpdateFolderFiles(dirInfo, node)
                    Case 4
                        OmitFiles = 1
                        ' View 3 displays 4 and 5 copy from the node tree without reading the
                        ' disk.
                        CopyNodeTree(node)
                    Case 5
                        SkipChildren = 1
                        OmitDirectories = 0
                        CopyNodeTree(node)
                    Case 6
                        AppendKnownFolderFiles(dirInfo, node)
                    Case Else
                        undefinedCommand = 1
                End Select
            Case 4
                ' Command 0 passes no node. Without one, most display modes fall back to a plain
                ' disk walk, and display 1 writes nothing.
                noNode = node Is Nothing
                Select Case DisplayMode
                    Case 1
                        If noNode Then
                            Exit Sub
                        End If
                        AppendKnownFolderFiles(dirInfo, node)
                    Case 2
                        OmitFiles = 1
                        If noNode Then
                            AppendFolderTree(dirInfo)
                        Else
                            AppendKnownFolder(dirInfo, node)
                        End If
                    Case 3
                        If noNode Then
                            AppendFolderTree(dirInfo)
                        Else
                            AppendKnownFolder(dirInfo, node)
                        End If
                    Case 4
                        If noNode Then
                            AppendNewFolderFiles(dirInfo)
                        Else
                            AppendKnownFolderFiles(dirInfo, node)
                        End If
                    ' Display 5 lists only the root's immediate subfolders, without recursion or
                    ' files. Display 6 lists the immediate subfolders together with the files.
                    Case 5
                        OmitDirectories = 1
                        OmitFiles = 1
                        If noNode Then
                            AppendFolderTree(dirInfo)
                        Else
                            AppendKnownFolder(dirInfo, node)
                        End If
                    Case 6
                        OmitDirectories = 1
                        If noNode Then
                            AppendFolderTree(dirInfo)
                        Else
                            AppendKnownFolder(dirInfo, node)
                        End If
                    Case Else
                        undefinedCommand = 1
                End Select
            Case 5
                NameMatchMode = 1
                Select Case DisplayMode
                    Case 1
                        ' Each check returns 0 when the node has nothing to write, and a code
                        ' otherwise. The code selects how much of the subtree the copy methods
                        ' write.
                        checkResult = NorveRaFormat.CountTreeErrors(node)
                        If checkResult <> 0 Then
                            CopyCountedTree(node, checkResult)
                        End If
                    Case 2
                        checkResult = NorveRaFormat.ValidateNodeTree(node)
                        If checkResult <> 0 Then
                            CopyValidatedTree(node, checkResult)
                        End If
                    Case 3
                        checkResult = NorveRaFormat.ValidateNodeTag(node)
                        If checkResult <> 0 Then
                            CopyTaggedTree(node, checkResult)
                        End If
                    Case Else
                        undefinedCommand = 1
                End Select
            Case 6
                Select Case DisplayMode
                    Case 1
                        NameMatchMode = 1
                        CopyNodeTree(node)
                    Case 2
                        NameMatchMode = 2
                        CopyNodeTree(node)
                    ' Displays 3 and 4 reach the DisplayMode branches of RefreshFolderFiles,
                    ' giving stored entries missing on disk and disk files missing from the store
                    ' respectively.
                    Case 3
                        RefreshFolderFiles(dirInfo, node)
                    Case 4
                        RefreshFolderFiles(dirInfo, node)
                    Case Else
                        undefinedCommand = 1
                End Select
            Case 7
                Select Case DisplayMode
                    Case 1, 2, 3, 4
                        If DisplayMode <= 2 Then
                            ' Displays 1 and 2 become 5 and 6 because CopyExistingTree passes
                            ' DisplayMode straight to AppendFileEntries. Displays 1 to 4 therefore
                            ' end up as file modes 5 (union), 6 (matched), 7 (stored only) and 8
                            ' (disk only).
                            DisplayMode += 4
                        End If
                        PathMode = 1
                        If UseCollapsedPaths Then
                            ' With UseCollapsedPaths, the root compares files only if the output
                            ' written so far contains TerminatorChar; otherwise it always does.
                            CopyExistingTree(CurrentDirectory, node, OutputBuilder.ToString().IndexOf(NorveRaFormat.TerminatorChar) <> -1, dirInfo)
                        Else
                            CopyExistingTree(CurrentDirectory, node, True, dirInfo)
                        End If
                    Case Else
                        undefinedCommand = 1
                End Select
            Case 8
                Select Case DisplayMode
                    ' Display 1 compares matched files on disk (DisplayMode -1), and displays 2
                    ' and 3 filter stored entries by name through mode 9. Display 4 maps to mode
                    ' 1, which writes no entries and only brackets the folders.
                    Case 1
                        DisplayMode = -1
                        FilterActive = False
                    Case 2
                        NameMatchMode = 1
                        DisplayMode = 9
                    Case 3
                        NameMatchMode = 2
                        DisplayMode = 9
                    Case 4
                        DisplayMode = 1
                    Case Else
                        undefinedCommand = 1
                End Select
                If undefinedCommand <> 1 Then
                    ' A filtered copy uses only the node tree. Otherwise each child is checked
                    ' under CurrentDirectory, and missing ones are copied from stored text.
                    If FilterActive AndAlso DisplayMode <> -1 Then
                        CopyVisibleNode(node, NorveRaFormat.IsNodeVisible(node))
                    Else
                        CopyVisibleTree(CurrentDirectory, node, NorveRaFormat.IsNodeVisible(node), dirInfo)
                    End If
                End If
        End Select

        ' The failure is reported through ProgressCount, so ReadFolderTree does not publish the
        ' partial output.
        If undefinedCommand = 1 Then
            ProgressCount = -1
            StatusMessage = ViewMode.ToString() & "-" & DisplayMode.ToString() & "は定義されていないコマンドです"
        End If

    End Sub

    ''' <summary>
    ''' Writes a node's stored entries, read through NorveRaFormat from the given position, then
    ''' brackets the group. Mode 0 appends the whole stored record, mode 1 writes nothing, and mode
    ''' 9 writes the entries chosen by NameMatchMode. Any other mode only brackets.
    ''' </summary>
    Private Sub AppendStoredEntries(ByVal mode As Integer, ByVal position As Integer,
            ByRef firstPos As Integer, ByRef lastPos As Integer)

        Dim recordText As String = Nothing
        Dim added As Integer
        Dim startPos As Integer
        Dim nameLength As Integer
        Dim savedFirst As Integer
        Dim savedLast As Integer
        Dim entryPos As Integer
        Dim currentPos As Integer
        Dim entry As String

        If mode = 0 Then
            If position > 0 Then
                startPos = OutputBuilder.Length
                If firstPos = 0 Then
                    firstPos = startPos
                End If
                ' lastPos comes back as an offset inside the record, so it is shifted by the
                ' current length. With the builder at 200 characters and an offset of 30, the last
                ' entry starts at 230.
                added = NorveRaFormat.ReadNodeRecord(position, recordText, lastPos)
                lastPos = OutputBuilder.Length + lastPos
                OutputBuilder.Append(recordText)
                ' The record's first character may carry a marker from its stored grouping. It is
                ' reset so the fix-up below marks it for this group.
                OutputBuilder(startPos) = NorveRaFormat.OpenStartChar
                AddProgress(added)
            End If
        ElseIf mode = 1 Then
        ElseIf mode = 9 Then
            If position <> 0 Then
                entryPos = position
                savedFirst = firstPos
                savedLast = lastPos
                If firstPos = 0 Then
                    firstPos = OutputBuilder.Length
                End If
                Do While entryPos > 0
                    ' The entry's start is kept because the loop relies on ReadNodeEntry moving
                    ' entryPos on to the next entry, ending at zero or below. The written marker
                    ' is the DataText character after that start.
                    currentPos = entryPos
                    entry = NorveRaFormat.ReadNodeEntry(entryPos)
                    ' A negative nameLength marks an entry to write. Take a 4-character entry
                    ' whose terminator is its last character: IndexOf gives 3, equal to
                    ' nameLength, so NameMatchMode 2 turns it into -3 and writes the first 3
                    ' characters. NameMatchMode 1 selects only entries whose terminator comes
                    ' earlier, and writes all but their final character.
                    nameLength = entry.Length - 1
                    If entry.IndexOf(NorveRaFormat.TerminatorChar) <> nameLength Then
                        If NameMatchMode = 1 Then
                            nameLength = 0 - nameLength
                        End If
                    Else
                        If NameMatchMode = 2 Then
                            nameLength = 0 - nameLength
                        End If
                    End If
                    If nameLength < 0 Then
                        lastPos = OutputBuilder.Length
                        OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(currentPos + 1) & entry.Substring(0, 0 - nameLength) & NorveRaFormat.SeparatorChar)
                        IncrementProgress()
                    End If
                Loop
                ' If no entry was chosen, firstPos is put back so the fix-up does not mark a
                ' position where this group wrote nothing.
                If lastPos = savedLast Then
                    firstPos = savedFirst
                End If
            End If
        End If

        If firstPos = 0 Then
        ElseIf firstPos = lastPos Then
            OutputBuilder(firstPos) = NorveRaFormat.DashMarkerChar
        Else
            OutputBuilder(firstPos) = NorveRaFormat.OpenMarkerChar
            OutputBuilder(lastPos) = NorveRaFormat.CloseMarkerChar
        End If

    End Sub

    ''' <summary>
    ''' Writes a folder's disk files, compared case-blind with the node's stored entries starting at
    ''' position, then brackets the group. Mode 2 lists all disk files as new, mode 3 matched files
    ''' plus unmatched disk files, and mode 4 every disk file passed through PrependNodeToken. Mode
    ''' 5 lists every stored entry plus unmatched files, 6 matched files only, 7 stored entries
    ''' without a file, and 8 files without a stored entry.
    ''' </summary>
    Private Sub AppendFileEntries(ByVal mode As Integer, ByVal position As Integer,
            ByVal dirInfo As System.IO.DirectoryInfo, ByRef firstPos As Integer, ByRef lastPos As Integer)

        Dim matched() As Integer = Nothing
        Dim files() As System.IO.FileInfo = Nothing
        Dim fileItem As System.IO.FileInfo
        Dim index As Integer
        Dim count As Integer
        Dim nameEnd As Integer
        Dim pos As Integer
        Dim entryPos As Integer
        Dim entry As String
        Dim nameText As String
        Dim savedFirst As Integer
        Dim savedLast As Integer

        Try
            files = dirInfo.GetFiles()
            Array.Sort(files, Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
            count = files.Length
        Catch ex1 As UnauthorizedAccessException
            count = 0
        End Try

        pos = position

        If mode = 2 Then
            If count <> 0 Then
                If firstPos = 0 Then
                    firstPos = OutputBuilder.Length
                End If
                For Each fileItem In files
                    lastPos = OutputBuilder.Length
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & fileItem.Name & NorveRaFormat.SeparatorChar)
                    IncrementProgress()
                Next
            End If
        ElseIf mode = 3 OrElse mode = 6 Then
            ' Mode 6 needs stored entries as well as files, since it writes only matches.
            If count <> 0 AndAlso (mode <> 6 OrElse pos > 0) Then
                savedFirst = firstPos
                savedLast = lastPos
                If firstPos = 0 Then
                    firstPos = OutputBuilder.Length
                End If
                ' matched flags each disk file once it is paired, so two stored entries with the
                ' same name cannot claim one file. count falls to 0 when every file is paired, and
                ' the scan then stops early.
                matched = New Integer(count - 1) {}
                Do While pos > 0
                    index = 0
                    entryPos = pos
                    entry = NorveRaFormat.ReadNodeEntry(pos)
                    nameEnd = entry.IndexOf(NorveRaFormat.TerminatorChar)
                    nameText = entry.Substring(0, nameEnd).ToUpper()
                    For Each fileItem In files
                        If matched(index) = 0 Then
                            ' The length test runs first and short-circuits the upper-casing for
                            ' names that cannot match.
                            If nameEnd = fileItem.Name.Length AndAlso fileItem.Name.ToUpper() = nameText Then
                                lastPos = OutputBuilder.Length
                                ' A match is written with the disk's spelling of the name, then
                                ' the stored entry from its terminator on, without the entry's
                                ' final character, then a separator.
                                OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(entryPos + 1) & fileItem.Name & entry.Substring(nameEnd, entry.Length - nameEnd - 1) & NorveRaFormat.SeparatorChar)
                                IncrementProgress()
                                matched(index) = 1
                                count -= 1
                                If count = 0 Then
                                    Exit Do
                                End If
                                Exit For
                            End If
                        End If
                        index += 1
                    Next
                Loop
                ' Mode 6 restores firstPos when nothing matched, so no marker lands where this
                ' group wrote nothing. Mode 3 goes on to list the unpaired disk files as new.
                If mode = 6 Then
                    If lastPos = savedLast Then
                        firstPos = savedFirst
                    End If
                Else
                    index = 0
                    For Each fileItem In files
                        If matched(index) = 0 Then
                            lastPos = OutputBuilder.Length
                            OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & fileItem.Name & NorveRaFormat.SeparatorChar)
                            IncrementProgress()
                        End If
                        index += 1
                    Next
                End If
            End If
        ElseIf mode = 4 Then
            If count <> 0 Then
                If firstPos = 0 Then
                    firstPos = OutputBuilder.Length
                End If
                For Each fileItem In files
                    lastPos = OutputBuilder.Length
                    nameText = fileItem.Name
                    If pos > 0 Then
                        ' With a stored position, each file name is passed to PrependNodeToken
                        ' together with it. Without one, the file is marked new with
                        ' RangeStartChar.
                        NorveRaFormat.PrependNodeToken(pos, nameText)
                    Else
                        nameText = NorveRaFormat.RangeStartChar & nameText
                    End If
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & nameText & NorveRaFormat.SeparatorChar)
                    IncrementProgress()
                Next
            End If
        ElseIf mode = 5 Then
            ' Mode 5 runs when there are files or stored entries, so a folder with stored entries
            ' but no files still lists those entries.
            If count > 0 OrElse pos <> 0 Then
                If count > 0 Then
                    matched = New Integer(count - 1) {}
                End If
                If firstPos = 0 Then
                    firstPos = OutputBuilder.Length
                End If
                Do While pos > 0
                    index = 0
                    entryPos = pos
                    entry = NorveRaFormat.ReadNodeEntry(pos)
                    nameEnd = entry.IndexOf(NorveRaFormat.TerminatorChar)
                    nameText = entry.Substring(0, nameEnd).ToUpper()
                    If count > 0 Then
                        For Each fileItem In files
                            If matched(index) = 0 Then
                                If nameEnd = fileItem.Name.Length AndAlso fileItem.Name.ToUpper() = nameText Then
                                    lastPos = OutputBuilder.Length
                                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(entryPos + 1) & fileItem.Name & entry.Substring(nameEnd, entry.Length - nameEnd - 1) & NorveRaFormat.SeparatorChar)
                                    matched(index) = 1
                                    count -= 1
                                    ' Setting index to -1 flags that the stored entry was already
                                    ' written with the disk name. Otherwise index stays at 0 or
                                    ' above, and the stored text is written as it is, including
                                    ' when the folder had no files.
                                    index = -1
                                    Exit For
                                End If
                            End If
                            index += 1
                        Next
                    End If
                    If index >= 0 Then
                        lastPos = OutputBuilder.Length
                        OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(entryPos + 1) & entry.Substring(0, entry.Length - 1) & NorveRaFormat.SeparatorChar)
                    End If
                    IncrementProgress()
                Loop
                If count <> 0 Then
                    index = 0
                    For Each fileItem In files
                        If matched(index) = 0 Then
                            lastPos = OutputBuilder.Length
                            OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & fileItem.Name & NorveRaFormat.SeparatorChar)
                            IncrementProgress()
                        End If
                        index += 1
                    Next
                End If
            End If
        ElseIf mode = 7 Then
            ' Mode 7 keeps only stored entries with no matching file: matches are flagged and
            ' skipped, and everything else is written from stored text.
            If count > 0 Then
                matched = New Integer(count - 1) {}
            End If
            savedFirst = firstPos
            savedLast = lastPos
            If firstPos = 0 Then
                firstPos = OutputBuilder.Length
            End If
            Do While pos > 0
                index = 0
                entryPos = pos
                entry = NorveRaFormat.ReadNodeEntry(pos)
                nameEnd = entry.IndexOf(NorveRaFormat.TerminatorChar)
                nameText = entry.Substring(0, nameEnd).ToUpper()
                If count > 0 Then
                    For Each fileItem In files
                        If matched(index) = 0 Then
                            If nameEnd = fileItem.Name.Length AndAlso fileItem.Name.ToUpper() = nameText Then
                                matched(index) = 1
                                count -= 1
                                index = -1
                                Exit For
                            End If
                        End If
                        index += 1
                    Next
                End If
                If index <> -1 Then
                    lastPos = OutputBuilder.Length
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(entryPos + 1) & entry.Substring(0, entry.Length - 1) & NorveRaFormat.SeparatorChar)
                    IncrementProgress()
                End If
            Loop
            If lastPos = savedLast Then
                firstPos = savedFirst
            End If
        ElseIf mode = 8 Then
            ' Mode 8 first consumes matches without writing, then lists the disk files left
            ' unmatched as new. firstPos is only taken after the matching pass.
            If count <> 0 Then
                matched = New Integer(count - 1) {}
                savedFirst = firstPos
                savedLast = lastPos
                Do While pos > 0
                    index = 0
                    entry = NorveRaFormat.ReadNodeEntry(pos)
                    nameEnd = entry.IndexOf(NorveRaFormat.TerminatorChar)
                    nameText = entry.Substring(0, nameEnd).ToUpper()
                    For Each fileItem In files
                        If matched(index) = 0 Then
                            If nameEnd = fileItem.Name.Length AndAlso fileItem.Name.ToUpper() = nameText Then
                                matched(index) = 1
                                count -= 1
                                If count = 0 Then
                                    Exit Do
                                End If
                                Exit For
                            End If
                        End If
                        index += 1
                    Next
                Loop
                index = 0
                If firstPos = 0 Then
                    firstPos = OutputBuilder.Length
                End If
                For Each fileItem In files
                    If matched(index) = 0 Then
                        lastPos = OutputBuilder.Length
                        OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & fileItem.Name & NorveRaFormat.SeparatorChar)
                        IncrementProgress()
                    End If
                    index += 1
                Next
                If lastPos = savedLast Then
                    firstPos = savedFirst
                End If
            End If
        End If

        If firstPos = 0 Then
        ElseIf firstPos = lastPos Then
            OutputBuilder(firstPos) = NorveRaFormat.DashMarkerChar
        Else
            OutputBuilder(firstPos) = NorveRaFormat.OpenMarkerChar
            OutputBuilder(lastPos) = NorveRaFormat.CloseMarkerChar
        End If

    End Sub

    ''' <summary>
    ''' Writes a folder's subfolder entries, matched case-blind between the disk and the node's
    ''' children, and recurses into them. It never applies markers itself, so callers pass the same
    ''' firstPos and lastPos on to a method that brackets the group. Mode 4 lists new folders, modes
    ''' 0 and 1 follow node order, modes 2 and 3 follow disk order, and modes 10 and 20 follow node
    ''' order while keeping every child.
    ''' </summary>
    Private Sub AppendFolderEntries(ByVal mode As Integer, ByVal node As TreeNode,
            ByVal dirInfo As System.IO.DirectoryInfo, ByRef firstPos As Integer, ByRef lastPos As Integer)

        Dim matched() As Integer = Nothing
        Dim folders() As System.IO.DirectoryInfo = Nothing
        Dim folder As System.IO.DirectoryInfo = Nothing
        Dim missingCount As Integer = 0
        Dim nameText As String = Nothing
        Dim basePath As String = Nothing
        Dim matchedNode As TreeNode = Nothing
        Dim state As Integer
        Dim candidate As System.IO.DirectoryInfo
        Dim index As Integer
        Dim sepPos As Integer
        Dim count As Integer
        Dim child As TreeNode
        Dim nodeIndex As Integer
        Dim entryName As String
        Dim nodeCount As Integer

        Try
            If dirInfo IsNot Nothing Then
                folders = dirInfo.GetDirectories()
                Array.Sort(folders, Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
            End If
            count = folders.Length
        Catch ex1 As UnauthorizedAccessException
            count = 0
        End Try

        ' Mode 4 ignores the node and lists every disk subfolder as new. With no subfolders, it
        ' returns with firstPos untouched.
        If mode = 4 Then
            If count = 0 Then
                Exit Sub
            End If
            firstPos = OutputBuilder.Length
            For Each folder In folders
                lastPos = OutputBuilder.Length
                OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & folder.Name & NorveRaFormat.SeparatorChar)
                IncrementProgress()
                If OmitDirectories = 0 Then
                    AppendNewFolder(folder)
                End If
            Next
        Else
            If count > 0 Then
                basePath = dirInfo.FullName
                ' Child node texts may hold a relative path containing separators, so a trailing
                ' separator is ensured before such text is appended.
                If basePath(basePath.Length - 1) <> NorveRaFormat.DirectorySeparator Then
                    basePath &= NorveRaFormat.DirectorySeparator
                End If
            End If

            If mode = 0 OrElse mode = 1 Then
                If count > 0 Then
                    ' Mode 1 prepares the flags even when the node has no children, because it
                    ' still lists every disk folder as new below. Mode 0 only needs them when
                    ' there are children to match.
                    If mode = 1 Then
                        firstPos = OutputBuilder.Length
                        matched = New Integer(count - 1) {}
                    End If
                    If node IsNot Nothing AndAlso node.GetNodeCount(False) > 0 Then
                        If mode = 0 Then
                            firstPos = OutputBuilder.Length
                            matched = New Integer(count - 1) {}
                        End If
                        For Each child In node.Nodes
                            If count = 0 Then
                                Exit For
                            End If
                            index = 0
                            nodeIndex = DirectCast(child.Tag, NodeTag).Index
                            entryName = child.Text.ToUpper()
                            ' A child whose text contains a separator is matched on its first path
                            ' part and then checked as a full relative path.
                            sepPos = entryName.IndexOf(NorveRaFormat.DirectorySeparator)
                            If sepPos >= 1 Then
                                entryName = entryName.Substring(0, sepPos)
                            End If
                            For Each folder In folders
                                If matched(index) = 0 Then
                                    If entryName = folder.Name.ToUpper() Then
                                        matched(index) = 1
                                        count -= 1
                                        If sepPos >= 1 Then
                                            Try
                                                ' If the relative path no longer exists, the disk
                                                ' folder is flagged -1 and counted in missingCount.
                                                ' That count is added back after the loop, so mode 1
                                                ' lists those folders as new.
                                                folder = New System.IO.DirectoryInfo(basePath & child.Text)
                                                If folder.Exists Then
                                                    nameText = NorveRaFormat.ReadNodeName(nodeIndex)
                                                Else
                                                    matched(index) = -1
                                                End If
                                            Catch ex As Exception
                                                matched(index) = -1
                                            End Try
                                            If matched(index) = -1 Then
                                                missingCount += 1
                                            End If
                                        Else
                                            ' The disk's spelling replaces the first part of the
                                            ' stored name. For example, a disk folder Docs with
                                            ' stored name DOCS keeps whatever followed the name in
                                            ' the stored text.
                                            nameText = folder.Name & NorveRaFormat.ReadNodeName(nodeIndex).Substring(folder.Name.Length)
                                        End If
                                        If matched(index) = 1 Then
                                            lastPos = OutputBuilder.Length
                                            ' With OmitDirectories, the child's stored subtree
                                            ' text is copied after the new name instead of reading
                                            ' the disk. Substring(2 + length) skips the two
                                            ' leading characters and the name.
                                            If OmitDirectories = 1 Then
                                                OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(nodeIndex + 1) & nameText & NorveRaFormat.GetNodeText(child).Substring(2 + nameText.Length))
                                                ProgressCount += 1
                                                ReportProgress(ProgressCount)
                                                Exit For
                                            End If
                                            OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(nodeIndex + 1) & nameText & NorveRaFormat.SeparatorChar)
                                            IncrementProgress()
                                            If SkipChildren = 0 Then
                                                If mode = 0 Then
                                                    UpdateFolderFiles(folder, child)
                                                Else
                                                    UpdateFolderAll(folder, child)
                                                End If
                                            End If
                                        End If
                                        Exit For
                                    End If
                                End If
                                index += 1
                            Next
                        Next
                        count += missingCount
                    End If
                    If mode = 1 Then
                        index = 0
                        If count <> 0 Then
                            For Each folder In folders
                                ' Folders still at 0, or flagged -1, are listed as new. Unless
                                ' directories are omitted or children skipped, they are then
                                ' walked as new folders.
                                If matched(index) <= 0 Then
                                    lastPos = OutputBuilder.Length
                                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & folder.Name & NorveRaFormat.SeparatorChar)
                                    IncrementProgress()
                                    If OmitDirectories = 0 AndAlso SkipChildren = 0 Then
                                        AppendNewFolder(folder)
                                    End If
                                End If
                                index += 1
                            Next
                        End If
                    End If
                End If
                ' A lastPos still at 0 means mode 0 wrote nothing, so firstPos is cleared to skip
                ' bracketing.
                If mode = 0 AndAlso lastPos = 0 Then
                    firstPos = 0
                End If

            ElseIf mode = 2 OrElse mode = 3 Then
                If count <> 0 Then
                    If node Is Nothing Then
                        nodeCount = 0
                    Else
                        nodeCount = node.GetNodeCount(False)
                    End If
                    If nodeCount > 0 Then
                        ' Here the flags are per child node: 0 not examined yet, -1 a plain name,
                        ' -(sepPos + 1) caching where a path-like name's first part ends, and 1
                        ' consumed. A child text with its separator at index 1 gets -2, and its
                        ' first part is Substring(0, 1).
                        matched = New Integer(nodeCount - 1) {}
                    End If
                    firstPos = OutputBuilder.Length
                    For Each folder In folders
                        entryName = folder.Name
                        nodeIndex = 0
                        If nodeCount > 0 Then
                            index = 0
                            nameText = entryName.ToUpper()
                            matchedNode = Nothing
                            For Each child In node.Nodes
                                If matched(index) <= 0 Then
                                    If matched(index) = 0 Then
                                        sepPos = child.Text.IndexOf(NorveRaFormat.DirectorySeparator)
                                        If sepPos <= 0 Then
                                            matched(index) = -1
                                        Else
                                            matched(index) = 0 - sepPos - 1
                                        End If
                                    End If
                                    ' A -1 child never matches through the second test, because
                                    ' Substring(0, 0) is empty and a folder name is not.
                                    If (matched(index) = -1 AndAlso nameText = child.Text.ToUpper()) OrElse
                                            nameText = child.Text.Substring(0, 0 - matched(index) - 1).ToUpper() Then
                                        nodeIndex = DirectCast(child.Tag, NodeTag).Index
                                        If matched(index) = -1 Then
                                            matchedNode = child
                                            entryName &= NorveRaFormat.ReadNodeName(nodeIndex).Substring(nameText.Length)
                                        Else
                                            Try
                                                candidate = New System.IO.DirectoryInfo(basePath & child.Text)
                                                If candidate.Exists Then
                                                    folder = candidate
                                                    matchedNode = child
                                                    entryName = NorveRaFormat.ReadNodeName(nodeIndex)
                                                Else
                                                    matchedNode = child
                                                    ' A negative nodeIndex marks a matched path-like
                                                    ' child whose full path is gone, and 0 means no
                                                    ' match. A failed path check also ends up as 0,
                                                    ' while the child stays consumed.
                                                    nodeIndex = 0 - nodeIndex
                                                End If
                                            Catch ex As Exception
                                                nodeIndex = 0
                                            End Try
                                        End If
                                        nodeCount -= 1
                                        matched(index) = 1
                                        Exit For
                                    End If
                                End If
                                index += 1
                            Next
                        End If
                        ' Unmatched or vanished folders are marked new with RangeEndChar. Matched
                        ' ones take the DataText character after the node's Index.
                        If nodeIndex <= 0 Then
                            entryName = NorveRaFormat.RangeEndChar & entryName
                        Else
                            entryName = NorveRaFormat.DataText(nodeIndex + 1) & entryName
                        End If
                        If mode = 2 Then
                            ' Mode 2 writes only folders that matched an existing node.
                            If nodeIndex > 0 Then
                                lastPos = OutputBuilder.Length
                                If OmitDirectories = 1 Then
                                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & entryName & NorveRaFormat.GetNodeText(matchedNode).Substring(2 + nameText.Length))
                                    ProgressCount += 1
                                    ReportProgress(ProgressCount)
                                Else
                                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & entryName & NorveRaFormat.SeparatorChar)
                                    IncrementProgress()
                                    If SkipChildren = 0 Then
                                        UpdatePreferredFolderFiles(folder, matchedNode)
                                    End If
                                End If
                            End If
                        Else
                            lastPos = OutputBuilder.Length
                            If OmitDirectories = 1 Then
                                If nodeIndex <= 0 Then
                                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & entryName & NorveRaFormat.SeparatorChar)
                                    IncrementProgress()
                                Else
                                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & entryName & NorveRaFormat.GetNodeText(matchedNode).Substring(2 + nameText.Length))
                                    ProgressCount += 1
                                    ReportProgress(ProgressCount)
                                End If
                            Else
                                ' For a vanished path-like child (nodeIndex -1 or less) with
                                ' children walked, the entry is written further below together
                                ' with the new-folder walk, so each folder still appears once.
                                If SkipChildren = 1 OrElse nodeIndex >= 0 Then
                                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & entryName & NorveRaFormat.SeparatorChar)
                                    IncrementProgress()
                                End If
                                If SkipChildren = 0 Then
                                    If nodeIndex = 0 Then
                                        AppendNewFolder(folder)
                                    Else
                                        If matchedNode Is Nothing Then
                                            MsgBox(mode.ToString() & "  " & folders.Length.ToString() & "  " & folder.ToString())
                                        End If
                                        If nodeIndex <= -1 Then
                                            OutputBuilder.Append(NorveRaFormat.OpenStartChar & entryName & NorveRaFormat.SeparatorChar)
                                            AppendNewFolder(folder)
                                        Else
                                            UpdatePreferredFolderAll(folder, matchedNode)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' As in mode 0, a mode 2 pass that wrote nothing clears firstPos.
                    If mode = 2 AndAlso lastPos = 0 Then
                        firstPos = 0
                    End If
                End If

            ElseIf mode = 10 OrElse mode = 20 Then
                ' Mode 10 needs the flags even when the node has no children, because it lists
                ' unmatched disk folders afterwards.
                If mode = 10 AndAlso count > 0 Then
                    matched = New Integer(count - 1) {}
                End If
                If node.GetNodeCount(False) > 0 Then
                    If mode = 20 AndAlso count > 0 Then
                        matched = New Integer(count - 1) {}
                    End If
                    firstPos = OutputBuilder.Length
                    For Each child In node.Nodes
                        index = 0
                        ' The state values are: 0 no disk folder, -2 a path-like child whose full
                        ' path is gone, 1 folder exists with OmitDirectories set, and -1 folder
                        ' exists and is walked.
                        state = 0
                        nameText = child.Text.ToUpper()
                        nodeIndex = DirectCast(child.Tag, NodeTag).Index
                        sepPos = nameText.IndexOf(NorveRaFormat.DirectorySeparator)
                        If sepPos >= 1 Then
                            nameText = nameText.Substring(0, sepPos)
                        End If
                        If count > 0 Then
                            For Each folder In folders
                                If matched(index) = 0 Then
                                    If nameText = folder.Name.ToUpper() Then
                                        matched(index) = 1
                                        count -= 1
                                        If sepPos <= 0 Then
                                            nameText = folder.Name
                                            If OmitDirectories = 0 Then
                                                state = -1
                                            Else
                                                state = 1
                                            End If
                                        Else
                                            Try
                                                candidate = New System.IO.DirectoryInfo(basePath & child.Text)
                                                If candidate.Exists Then
                                                    folder = candidate
                                                    If OmitDirectories = 0 Then
                                                        state = -1
                                                    Else
                                                        state = 1
                                                    End If
                                                Else
                                                    matched(index) = -1
                                                    state = -2
                                                End If
                                            Catch ex As Exception
                                                matched(index) = -1
                                                state = -2
                                            End Try
                                        End If
                                        Exit For
                                    End If
                                End If
                                index += 1
                            Next
                        End If
                        lastPos = OutputBuilder.Length
                        If state = 0 OrElse state = -2 Then
                            ' Children without a disk folder are copied from stored text. The
                            ' first character is reset so the caller's fix-up can mark it.
                            OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                            OutputBuilder(lastPos) = NorveRaFormat.OpenStartChar
                            ProgressCount += 1
                            ReportProgress(ProgressCount)
                        ElseIf state = 1 Then
                            OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(nodeIndex + 1) & nameText & NorveRaFormat.GetNodeText(child).Substring(2 + nameText.Length))
                            ProgressCount += 1
                            ReportProgress(ProgressCount)
                        Else
                            ' The first part of the name comes from the disk and the rest from the
                            ' stored name.
                            OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.DataText(nodeIndex + 1) & nameText & NorveRaFormat.ReadNodeName(nodeIndex).Substring(nameText.Length) & NorveRaFormat.SeparatorChar)
                            IncrementProgress()
                            If SkipChildren = 0 Then
                                If mode = 10 Then
                                    RefreshFolder(folder, child)
                                Else
                                    RefreshFolderFiles(folder, child)
                                End If
                            End If
                        End If
                    Next
                End If
                ' Only mode 10 adds disk folders that no child claimed. Folders flagged -1 because
                ' a path-like child vanished are not listed here. Progress is reported every 100
                ' entries in this loop.
                If mode <> 20 AndAlso count <> 0 Then
                    index = 0
                    If firstPos = 0 Then
                        firstPos = OutputBuilder.Length
                    End If
                    For Each folder In folders
                        If matched(index) = 0 Then
                            lastPos = OutputBuilder.Length
                            OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & folder.Name & NorveRaFormat.SeparatorChar)
                            ProgressCount += 1
                            If ProgressCount Mod 100 = 0 Then
                                ReportProgress(ProgressCount)
                            End If
                            If OmitDirectories = 0 AndAlso SkipChildren = 0 Then
                                AppendNewFolder(folder)
                            End If
                        End If
                        index += 1
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies a node's subtree from the node tree without reading the disk, using the stored
    ''' shortcut when the node is flagged. Entries then come from the store: filtered by name in
    ''' view 6, whole for DisplayMode 5, and none otherwise.
    ''' </summary>
    Private Sub CopyNodeTree(ByVal node As TreeNode)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedNode(0, node) Then
        Else
            AppendChildNodes(node, firstPos, lastPos)
            If ViewMode = 6 Then
                AppendStoredEntries(9, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            ElseIf DisplayMode = 5 Then
                AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            Else
                CloseBranchMarkers(firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the subtree selected by ValidateNodeTree's code. Values below -1 go to
    ''' TryAppendMarkedNode, and values under 100 copy the children that also validate. Values of 1
    ''' or more add the node's stored entries, while 0 or -1 only bracket the children written.
    ''' </summary>
    Private Sub CopyValidatedTree(ByVal node As TreeNode, ByVal result As Integer)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendMarkedNode(0, node, result) Then
        Else
            If result < 100 Then
                AppendValidatedChildren(node, firstPos, lastPos)
            End If
            If result >= 1 Then
                ' Above 100 (the MarkNewNodes case), the children are copied whole from stored
                ' text. OmitDirectories stays 1 for the rest of the walk, because nothing on this
                ' path sets it back.
                If result > 100 Then
                    OmitDirectories = 1
                    AppendChildNodes(node, firstPos, lastPos)
                End If
                ' With ExpandLeft, the entries are filtered by NameMatchMode through mode 9;
                ' otherwise the whole stored record is written.
                If ExpandLeft Then
                    AppendStoredEntries(9, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
                Else
                    AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
                End If
            Else
                ' With no children written, there is nothing to bracket.
                If firstPos = 0 Then
                    Exit Sub
                End If
                If firstPos = lastPos Then
                    OutputBuilder(firstPos) = NorveRaFormat.DashMarkerChar
                Else
                    OutputBuilder(firstPos) = NorveRaFormat.OpenMarkerChar
                    OutputBuilder(lastPos) = NorveRaFormat.CloseMarkerChar
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Follows the same scheme as CopyValidatedTree, driven by ValidateNodeTag and ExpandRight.
    ''' </summary>
    Private Sub CopyTaggedTree(ByVal node As TreeNode, ByVal result As Integer)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendMarkedNode(1, node, result) Then
        Else
            If result < 100 Then
                AppendTaggedChildren(node, firstPos, lastPos)
            End If
            If result >= 1 Then
                If result > 100 Then
                    OmitDirectories = 1
                    AppendChildNodes(node, firstPos, lastPos)
                End If
                If ExpandRight Then
                    AppendStoredEntries(9, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
                Else
                    AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
                End If
            Else
                If firstPos = 0 Then
                    Exit Sub
                End If
                If firstPos = lastPos Then
                    OutputBuilder(firstPos) = NorveRaFormat.DashMarkerChar
                Else
                    OutputBuilder(firstPos) = NorveRaFormat.OpenMarkerChar
                    OutputBuilder(lastPos) = NorveRaFormat.CloseMarkerChar
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Follows the same scheme, driven by CountTreeErrors. Codes 4 and above go to
    ''' TryAppendCountedNode; codes 1 to 3 copy the counted children and then the entries.
    ''' </summary>
    Private Sub CopyCountedTree(ByVal node As TreeNode, ByVal result As Integer)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCountedNode(node, result) Then
        Else
            If result < 100 Then
                AppendCountedChildren(node, firstPos, lastPos)
            End If
            If result >= 1 Then
                If result > 100 Then
                    OmitDirectories = 1
                    AppendChildNodes(node, firstPos, lastPos)
                End If
                ' Code 3 or 1 expands through mode 9 when ExpandLeft is set, and code 2 when
                ' ExpandRight is set. Any other combination writes the whole record.
                If (ExpandLeft AndAlso (result And 1) <> 0) OrElse (ExpandRight AndAlso result = 2) Then
                    AppendStoredEntries(9, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
                Else
                    AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
                End If
            Else
                If firstPos = 0 Then
                    Exit Sub
                End If
                If firstPos = lastPos Then
                    OutputBuilder(firstPos) = NorveRaFormat.DashMarkerChar
                Else
                    OutputBuilder(firstPos) = NorveRaFormat.OpenMarkerChar
                    OutputBuilder(lastPos) = NorveRaFormat.CloseMarkerChar
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Used by view 7. Copies the node tree while checking each child folder under path on disk.
    ''' useFiles chooses between comparing the node's stored entries with disk files (file mode =
    ''' DisplayMode) and copying the stored record.
    ''' </summary>
    Private Sub CopyExistingTree(ByVal path As String, ByVal node As TreeNode,
            ByVal useFiles As Boolean, ByVal dirInfo As System.IO.DirectoryInfo)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedPath(0, path, node) Then
        Else
            AppendExistingChildren(path, node, firstPos, lastPos)
            If useFiles Then
                AppendFileEntries(DisplayMode, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
            Else
                AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Used by view 8 without a filter. Works like CopyExistingTree, but the node's visibility
    ''' picks the entries: a visible node compares matched disk files for DisplayMode -1 or uses
    ''' DisplayMode as the stored-entry mode, and a hidden one gets the whole record.
    ''' </summary>
    Private Sub CopyVisibleTree(ByVal path As String, ByVal node As TreeNode,
            ByVal visible As Boolean, ByVal dirInfo As System.IO.DirectoryInfo)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedPath(1, path, node) Then
        Else
            AppendVisibleChildren(path, node, firstPos, lastPos)
            If visible Then
                If DisplayMode = -1 Then
                    AppendFileEntries(6, DirectCast(node.Tag, NodeTag).HitCount, dirInfo, firstPos, lastPos)
                Else
                    AppendStoredEntries(DisplayMode, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
                End If
            Else
                AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Used by view 8 with a filter. Copies from the node tree only, with the same visibility rule
    ''' for entries.
    ''' </summary>
    Private Sub CopyVisibleNode(ByVal node As TreeNode, ByVal visible As Boolean)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0

        If TryAppendCollapsedNode(1, node) Then
        Else
            AppendVisibleChildren("", node, firstPos, lastPos)
            If visible Then
                AppendStoredEntries(DisplayMode, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            Else
                AppendStoredEntries(0, DirectCast(node.Tag, NodeTag).HitCount, firstPos, lastPos)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies a node's child folder entries from stored segments, recursing through CopyNodeTree
    ''' unless SkipChildren is set. With OmitDirectories, each child's whole stored text is copied
    ''' instead, with its first character reset for the caller's fix-up.
    ''' </summary>
    Private Sub AppendChildNodes(ByVal node As TreeNode, ByRef firstPos As Integer, ByRef lastPos As Integer)

        If node.GetNodeCount(False) > 0 Then
            firstPos = OutputBuilder.Length
            For Each child As TreeNode In node.Nodes
                lastPos = OutputBuilder.Length
                If OmitDirectories = 1 Then
                    OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                    OutputBuilder(lastPos) = NorveRaFormat.OpenStartChar
                    ProgressCount += 1
                    ReportProgress(ProgressCount)
                Else
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.ReadNodeSegment(DirectCast(child.Tag, NodeTag).Index, 1))
                    IncrementProgress()
                    If SkipChildren = 0 Then
                        CopyNodeTree(child)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes only the children for which ValidateNodeTree returns nonzero, recursing with that
    ''' code. firstPos is cleared if none was written.
    ''' </summary>
    Private Sub AppendValidatedChildren(ByVal node As TreeNode, ByRef firstPos As Integer, ByRef lastPos As Integer)

        Dim result As Integer

        If node.GetNodeCount(False) > 0 Then
            firstPos = OutputBuilder.Length
            For Each child As TreeNode In node.Nodes
                result = NorveRaFormat.ValidateNodeTree(child)
                If result <> 0 Then
                    lastPos = OutputBuilder.Length
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.ReadNodeSegment(DirectCast(child.Tag, NodeTag).Index, 1))
                    IncrementProgress()
                    If MarkNewNodes AndAlso result >= 1 Then
                        result += 100
                    End If
                    CopyValidatedTree(child, result)
                End If
            Next
            If lastPos = 0 Then
                firstPos = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tag-checked counterpart of AppendValidatedChildren, using ValidateNodeTag and
    ''' CopyTaggedTree.
    ''' </summary>
    Private Sub AppendTaggedChildren(ByVal node As TreeNode, ByRef firstPos As Integer, ByRef lastPos As Integer)

        Dim result As Integer

        If node.GetNodeCount(False) > 0 Then
            firstPos = OutputBuilder.Length
            For Each child As TreeNode In node.Nodes
                result = NorveRaFormat.ValidateNodeTag(child)
                If result <> 0 Then
                    lastPos = OutputBuilder.Length
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.ReadNodeSegment(DirectCast(child.Tag, NodeTag).Index, 1))
                    IncrementProgress()
                    If MarkNewNodes AndAlso result >= 1 Then
                        result += 100
                    End If
                    CopyTaggedTree(child, result)
                End If
            Next
            If lastPos = 0 Then
                firstPos = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Error-count counterpart of AppendValidatedChildren, using CountTreeErrors and
    ''' CopyCountedTree.
    ''' </summary>
    Private Sub AppendCountedChildren(ByVal node As TreeNode, ByRef firstPos As Integer, ByRef lastPos As Integer)

        Dim result As Integer

        If node.GetNodeCount(False) > 0 Then
            firstPos = OutputBuilder.Length
            For Each child As TreeNode In node.Nodes
                result = NorveRaFormat.CountTreeErrors(child)
                If result <> 0 Then
                    lastPos = OutputBuilder.Length
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.ReadNodeSegment(DirectCast(child.Tag, NodeTag).Index, 1))
                    IncrementProgress()
                    If MarkNewNodes AndAlso result >= 1 Then
                        result += 100
                    End If
                    CopyCountedTree(child, result)
                End If
            Next
            If lastPos = 0 Then
                firstPos = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies a node's child folders while checking each one on disk under path. Existing folders
    ''' are written from their stored segment and walked by CopyExistingTree; invalid or missing
    ''' ones are copied whole from stored text.
    ''' </summary>
    Private Sub AppendExistingChildren(ByVal path As String, ByVal node As TreeNode,
            ByRef firstPos As Integer, ByRef lastPos As Integer)

        Dim childDir As System.IO.DirectoryInfo = Nothing
        Dim nodeIndex As Integer
        Dim label As String
        Dim childPath As String

        If node.GetNodeCount(False) > 0 Then
            firstPos = OutputBuilder.Length
            For Each child As TreeNode In node.Nodes
                lastPos = OutputBuilder.Length
                If OmitDirectories = 1 Then
                    OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                    OutputBuilder(lastPos) = NorveRaFormat.OpenStartChar
                    ProgressCount += 1
                    ReportProgress(ProgressCount)
                Else
                    nodeIndex = DirectCast(child.Tag, NodeTag).Index
                    label = NorveRaFormat.ReadLabelWithTerminator(nodeIndex)
                    childPath = label.Substring(0, label.IndexOf(NorveRaFormat.TerminatorChar))
                    ' A three-character path, such as a drive root, already ends with the
                    ' separator, so the child name is appended directly.
                    If path.Length = 3 Then
                        childPath = path & childPath
                    Else
                        childPath = path & NorveRaFormat.DirectorySeparator & childPath
                    End If
                    ' Cleared for each child so that a path the constructor rejects is treated as
                    ' missing.
                    childDir = Nothing
                    Try
                        childDir = New System.IO.DirectoryInfo(childPath)
                    Catch ex1 As ArgumentException
                    Catch ex2 As System.IO.PathTooLongException
                    End Try
                    If IsNothing(childDir) OrElse Not childDir.Exists Then
                        OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                        OutputBuilder(lastPos) = NorveRaFormat.OpenStartChar
                        ProgressCount += 1
                        ReportProgress(ProgressCount)
                    Else
                        OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.ReadNodeSegment(nodeIndex, 1))
                        IncrementProgress()
                        If UseCollapsedPaths Then
                            ' With UseCollapsedPaths, only labels whose terminator is not the last
                            ' character get the disk file comparison.
                            CopyExistingTree(childPath, child, label.IndexOf(NorveRaFormat.TerminatorChar) <> label.Length - 1, childDir)
                        Else
                            CopyExistingTree(childPath, child, True, childDir)
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    Private Sub AppendVisibleChildren(ByVal path As String, ByVal node As TreeNode,
            ByRef firstPos As Integer, ByRef lastPos As Integer)

        Dim childDir As System.IO.DirectoryInfo = Nothing
        Dim nodeIndex As Integer
        Dim label As String
        Dim childPath As String

        If node.GetNodeCount(False) > 0 Then
            firstPos = OutputBuilder.Length
            For Each child As TreeNode In node.Nodes
                lastPos = OutputBuilder.Length
                If OmitDirectories = 1 Then
                    OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                    OutputBuilder(lastPos) = NorveRaFormat.OpenStartChar
                    ProgressCount += 1
                    ReportProgress(ProgressCount)
                Else
                    nodeIndex = DirectCast(child.Tag, NodeTag).Index
                    label = NorveRaFormat.ReadLabelWithTerminator(nodeIndex)
                    ' With a filter active, the disk is not consulted, and the child is copied
                    ' from the node tree.
                    If FilterActive Then
                        OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.ReadNodeSegment(nodeIndex, 1))
                        IncrementProgress()
                        CopyVisibleNode(child, NorveRaFormat.IsNodeVisible(child))
                    Else
                        childPath = label.Substring(0, label.IndexOf(NorveRaFormat.TerminatorChar))
                        If path.Length = 3 Then
                            childPath = path & childPath
                        Else
                            childPath = path & NorveRaFormat.DirectorySeparator & childPath
                        End If
                        Try
                            childDir = New System.IO.DirectoryInfo(childPath)
                        Catch ex1 As ArgumentException
                        Catch ex2 As System.IO.PathTooLongException
                        End Try
                        If IsNothing(childDir) OrElse Not childDir.Exists Then
                            OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                            OutputBuilder(lastPos) = NorveRaFormat.OpenStartChar
                            ProgressCount += 1
                            ReportProgress(ProgressCount)
                        Else
                            OutputBuilder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.ReadNodeSegment(nodeIndex, 1))
                            IncrementProgress()
                            CopyVisibleTree(childPath, child, NorveRaFormat.IsNodeVisible(child), childDir)
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Shortcut for nodes whose flag bits equal LowNibbleMask - 1 or LowNibbleMask. The flag bits
    ''' are the character after the node's Index in DataText, masked by LowNibbleMask. Returns True
    ''' when it has written the node's content itself, so the caller skips its normal walk; False
    ''' leaves everything to the caller.
    ''' </summary>
    Private Function TryAppendCollapsedFolder(ByVal mode As Integer, ByVal node As TreeNode,
            ByVal dirInfo As System.IO.DirectoryInfo) As Boolean

        Dim childDir As System.IO.DirectoryInfo = Nothing
        Dim text As String = Nothing
        Dim found As Integer
        Dim flags As Integer
        Dim basePath As String

        If Not NorveRaFormat.UseExtendedRanges Then
            Return False
        End If

        flags = AscW(NorveRaFormat.DataText(DirectCast(node.Tag, NodeTag).Index + 1)) And NorveRaFormat.LowNibbleMask
        If flags < NorveRaFormat.LowNibbleMask - 1 Then
            Return False
        End If

        ' The LowNibbleMask value, with ShowMatched, copies the node's stored text after its first
        ' separator unchanged.
        If flags = NorveRaFormat.LowNibbleMask Then
            If ShowMatched = 0 Then
                Return False
            End If
            text = NorveRaFormat.GetNodeText(node)
            OutputBuilder.Append(text.Substring(text.IndexOf(NorveRaFormat.SeparatorChar) + 1))
            Return True
        End If

        ' The LowNibbleMask - 1 value, with ShowUnmatched, checks each child on disk. Existing
        ' children are written from their stored segment and walked with the walker matching mode;
        ' missing ones are copied as stored text.
        If ShowUnmatched = 0 Then
            Return False
        End If

        basePath = dirInfo.FullName
        If basePath.Substring(basePath.Length - 1, 1) <> NorveRaFormat.DirectorySeparator Then
            basePath &= NorveRaFormat.DirectorySeparator
        End If

        If node.GetNodeCount(False) = 0 Then
        Else
            For Each child As TreeNode In node.Nodes
                found = 0
                Try
                    childDir = New System.IO.DirectoryInfo(basePath & child.Text)
                    If childDir.Exists Then
                        found = 1
                    End If
                Catch ex As Exception
                    ' Only an exception of exactly System.Exception, whose text starts with that
                    ' type name, is rethrown. Derived types such as IO or argument errors leave
                    ' the child treated as missing.
                    If ex.ToString().IndexOf("System.Exception") = 0 Then
                        Throw ex
                    End If
                End Try
                If found = 1 Then
                    OutputBuilder.Append(NorveRaFormat.ReadNodeSegment(DirectCast(child.Tag, NodeTag).Index, 0))
                    Select Case mode
                        Case 0
                            UpdateFolderFiles(childDir, child)
                        Case 1
                            UpdateFolderAll(childDir, child)
                        Case 2
                            UpdatePreferredFolderFiles(childDir, child)
                        Case 3
                            UpdatePreferredFolderAll(childDir, child)
                        Case 4
                            AppendKnownFolder(childDir, child)
                        Case 5
                            AppendKnownFolderFiles(childDir, child)
                        Case 10
                            RefreshFolder(childDir, child)
                        Case 20
                            RefreshFolderFiles(childDir, child)
                    End Select
                Else
                    Select Case mode
                        Case 0, 1, 2, 3, 4, 5
                            OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                        Case 10, 20
                            OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                    End Select
                End If
            Next
        End If

        ' Finally, the node's own stored record is appended when its HitCount position is nonzero.
        found = DirectCast(node.Tag, NodeTag).HitCount
        If found = 0 Then
            Return True
        End If
        NorveRaFormat.ReadNodeRecord(found, text, flags)
        OutputBuilder.Append(text)
        Return True

    End Function

    ''' <summary>
    ''' Tree-only counterpart of TryAppendCollapsedFolder. In the unmatched case it recurses through
    ''' CopyNodeTree or CopyVisibleNode without checking the disk.
    ''' </summary>
    Private Function TryAppendCollapsedNode(ByVal mode As Integer, ByVal node As TreeNode) As Boolean

        Dim recordLength As Integer = 0
        Dim text As String = Nothing
        Dim flags As Integer

        If Not NorveRaFormat.UseExtendedRanges Then
            Return False
        End If

        flags = AscW(NorveRaFormat.DataText(DirectCast(node.Tag, NodeTag).Index + 1)) And NorveRaFormat.LowNibbleMask
        If flags < NorveRaFormat.LowNibbleMask - 1 Then
            Return False
        End If

        If flags = NorveRaFormat.LowNibbleMask Then
            If ShowMatched = 0 Then
                Return False
            End If
            text = NorveRaFormat.GetNodeText(node)
            OutputBuilder.Append(text.Substring(text.IndexOf(NorveRaFormat.SeparatorChar) + 1))
            Return True
        End If

        If ShowUnmatched = 0 Then
            Return False
        End If

        If node.GetNodeCount(False) = 0 Then
        Else
            For Each child As TreeNode In node.Nodes
                OutputBuilder.Append(NorveRaFormat.ReadNodeSegment(DirectCast(child.Tag, NodeTag).Index, 0))
                If mode = 0 Then
                    CopyNodeTree(child)
                Else
                    CopyVisibleNode(child, NorveRaFormat.IsNodeVisible(child))
                End If
            Next
        End If

        flags = DirectCast(node.Tag, NodeTag).HitCount
        If flags = 0 Then
            Return True
        End If
        NorveRaFormat.ReadNodeRecord(flags, text, recordLength)
        OutputBuilder.Append(text)
        Return True

    End Function

    ''' <summary>
    ''' Shortcut for checked trees. Codes -1 and above return False, and -3 copies the stored text
    ''' after its first separator. Any other code below -1 re-checks each child, copies the nonzero
    ''' ones, and then appends the node's stored record.
    ''' </summary>
    Private Function TryAppendMarkedNode(ByVal mode As Integer, ByVal node As TreeNode, ByVal result As Integer) As Boolean

        Dim recordLength As Integer = 0
        Dim text As String = Nothing
        Dim position As Integer

        If result >= -1 Then
            Return False
        End If

        If result = -3 Then
            text = NorveRaFormat.GetNodeText(node)
            OutputBuilder.Append(text.Substring(text.IndexOf(NorveRaFormat.SeparatorChar) + 1))
            Return True
        End If

        If node.GetNodeCount(False) = 0 Then
        Else
            For Each child As TreeNode In node.Nodes
                OutputBuilder.Append(NorveRaFormat.ReadNodeSegment(DirectCast(child.Tag, NodeTag).Index, 0))
                If mode = 0 Then
                    result = NorveRaFormat.ValidateNodeTree(child)
                    If result <> 0 Then
                        CopyValidatedTree(child, result)
                    End If
                Else
                    result = NorveRaFormat.ValidateNodeTag(child)
                    If result <> 0 Then
                        CopyTaggedTree(child, result)
                    End If
                End If
            Next
        End If

        position = DirectCast(node.Tag, NodeTag).HitCount
        If position = 0 Then
            Return True
        End If
        NorveRaFormat.ReadNodeRecord(position, text, recordLength)
        OutputBuilder.Append(text)
        Return True

    End Function

    ''' <summary>
    ''' Counterpart for CountTreeErrors codes. Codes 3 and below return False, 5 copies the stored
    ''' text, and any other code re-counts each child before appending the record.
    ''' </summary>
    Private Function TryAppendCountedNode(ByVal node As TreeNode, ByVal result As Integer) As Boolean

        Dim recordLength As Integer = 0
        Dim text As String = Nothing
        Dim position As Integer

        If result <= 3 Then
            Return False
        End If

        If result = 5 Then
            text = NorveRaFormat.GetNodeText(node)
            OutputBuilder.Append(text.Substring(text.IndexOf(NorveRaFormat.SeparatorChar) + 1))
            Return True
        End If

        If node.GetNodeCount(False) = 0 Then
        Else
            For Each child As TreeNode In node.Nodes
                OutputBuilder.Append(NorveRaFormat.ReadNodeSegment(DirectCast(child.Tag, NodeTag).Index, 0))
                result = NorveRaFormat.CountTreeErrors(child)
                If result <> 0 Then
                    CopyCountedTree(child, result)
                End If
            Next
        End If

        position = DirectCast(node.Tag, NodeTag).HitCount
        If position = 0 Then
            Return True
        End If
        NorveRaFormat.ReadNodeRecord(position, text, recordLength)
        OutputBuilder.Append(text)
        Return True

    End Function

    ''' <summary>
    ''' Path-based counterpart of TryAppendCollapsedFolder for views 7 and 8. Child paths are built
    ''' from labels under path, and existing children continue through CopyExistingTree (mode 0) or
    ''' CopyVisibleTree (mode 1).
    ''' </summary>
    Private Function TryAppendCollapsedPath(ByVal mode As Integer, ByVal path As String, ByVal node As TreeNode) As Boolean

        Dim recordLength As Integer = 0
        Dim text As String = Nothing
        Dim childDir As System.IO.DirectoryInfo = Nothing
        Dim flags As Integer
        Dim nodeIndex As Integer
        Dim childPath As String

        If Not NorveRaFormat.UseExtendedRanges Then
            Return False
        End If

        flags = AscW(NorveRaFormat.DataText(DirectCast(node.Tag, NodeTag).Index + 1)) And NorveRaFormat.LowNibbleMask
        If flags < NorveRaFormat.LowNibbleMask - 1 Then
            Return False
        End If

        If flags = NorveRaFormat.LowNibbleMask Then
            If ShowMatched = 0 Then
                Return False
            End If
            text = NorveRaFormat.GetNodeText(node)
            OutputBuilder.Append(text.Substring(text.IndexOf(NorveRaFormat.SeparatorChar) + 1))
            Return True
        End If

        If ShowUnmatched = 0 Then
            Return False
        End If

        If node.GetNodeCount(False) = 0 Then
        Else
            For Each child As TreeNode In node.Nodes
                nodeIndex = DirectCast(child.Tag, NodeTag).Index
                text = NorveRaFormat.ReadLabelWithTerminator(nodeIndex)
                childPath = text.Substring(0, text.IndexOf(NorveRaFormat.TerminatorChar))
                If path.Length = 3 Then
                    childPath = path & childPath
                Else
                    childPath = path & NorveRaFormat.DirectorySeparator & childPath
                End If
                childDir = Nothing
                Try
                    childDir = New System.IO.DirectoryInfo(childPath)
                Catch ex1 As ArgumentException
                Catch ex2 As System.IO.PathTooLongException
                End Try
                If IsNothing(childDir) OrElse Not childDir.Exists Then
                    OutputBuilder.Append(NorveRaFormat.GetNodeText(child))
                Else
                    OutputBuilder.Append(NorveRaFormat.ReadNodeSegment(nodeIndex, 0))
                    If mode = 0 Then
                        If UseCollapsedPaths Then
                            CopyExistingTree(childPath, child, text.IndexOf(NorveRaFormat.TerminatorChar) <> text.Length - 1, childDir)
                        Else
                            CopyExistingTree(childPath, child, True, childDir)
                        End If
                    Else
                        CopyVisibleTree(childPath, child, NorveRaFormat.IsNodeVisible(child), childDir)
                    End If
                End If
            Next
        End If

        flags = DirectCast(node.Tag, NodeTag).HitCount
        If flags = 0 Then
            Return True
        End If
        NorveRaFormat.ReadNodeRecord(flags, text, recordLength)
        OutputBuilder.Append(text)
        Return True

    End Function

    ''' <summary>
    ''' Builds one merged node from a left and a right node, either of which may be Nothing. It
    ''' records both sides in NodeData and recurses into the children that MergeMode keeps, pairing
    ''' them by case-blind text. The merged node's Tag is set to its NodeData offset as an Integer,
    ''' unlike the NodeTag tags of the input trees.
    ''' </summary>
    Public Sub BuildMergedTree(ByVal resultNode As TreeNode, ByVal leftNode As TreeNode,
            ByVal rightNode As TreeNode, ByVal nameLength As Integer)

        Dim leftCount As Integer = 0
        Dim rightCount As Integer = 0
        Dim filled As Integer = 0
        Dim matched() As Integer
        Dim marker As Char
        Dim index As Integer
        Dim remaining As Integer
        Dim child As TreeNode
        Dim newNode As TreeNode
        Dim partner As TreeNode
        Dim candidate As TreeNode
        Dim children() As TreeNode = Nothing
        Dim upperText As String
        Dim mergeBoth As Boolean = True

        Try
            resultNode.Tag = NodeDataPos

            If leftNode IsNot Nothing Then
                leftCount = leftNode.GetNodeCount(False)
                With DirectCast(leftNode.Tag, NodeTag)
                    NodeData(NodeDataPos) = .Index
                    NodeData(NodeDataPos + 1) = .HitCount
                End With
            End If

            If rightNode IsNot Nothing Then
                rightCount = rightNode.GetNodeCount(False)
                With DirectCast(rightNode.Tag, NodeTag)
                    NodeData(NodeDataPos + 2) = .Index
                    NodeData(NodeDataPos + 3) = .HitCount
                End With
            End If

            ' nameLength is the text length of the node that supplied this merged node: the left
            ' child for pairs and left-only nodes, the right child for right-only nodes.
            NodeData(NodeDataPos + 4) = nameLength
            NodeDataPos += 5

            ' Leaves of both trees produce a leaf here, with only their NodeData recorded.
            If leftCount + rightCount = 0 Then
                Exit Sub
            End If

            ' Mode 3 keeps only children present on both sides, so one empty side ends the branch.
            If MergeMode = 3 Then
                If leftCount = 0 OrElse rightCount = 0 Then
                    Exit Sub
                End If
            ElseIf MergeMode = 4 Then
                ' Mode 4 follows the left side. No left children ends the branch, and no right
                ' children copies the left ones alone.
                If leftCount = 0 Then
                    Exit Sub
                End If
                If rightCount = 0 Then
                    children = New TreeNode(leftCount - 1) {}
                    For Each child In leftNode.Nodes
                        newNode = New TreeNode()
                        BuildMergedTree(newNode, child, Nothing, child.Text.Length)
                        children(filled) = newNode
                        filled += 1
                    Next
                    mergeBoth = False
                End If
            Else
                ' Other modes copy whichever side alone has children, except that mode 2 drops
                ' children present only on the right.
                If rightCount = 0 Then
                    children = New TreeNode(leftCount - 1) {}
                    For Each child In leftNode.Nodes
                        newNode = New TreeNode()
                        BuildMergedTree(newNode, child, Nothing, child.Text.Length)
                        children(filled) = newNode
                        filled += 1
                    Next
                    mergeBoth = False
                ElseIf leftCount = 0 Then
                    If MergeMode = 2 Then
                        Exit Sub
                    End If
                    children = New TreeNode(rightCount - 1) {}
                    For Each child In rightNode.Nodes
                        newNode = New TreeNode()
                        BuildMergedTree(newNode, Nothing, child, child.Text.Length)
                        children(filled) = newNode
                        filled += 1
                    Next
                    mergeBoth = False
                End If
            End If

            If mergeBoth Then
                ' Modes 0 and 1 may keep every child of both sides, so the array is sized for
                ' both; filled counts the slots actually used.
                If MergeMode <= 1 Then
                    children = New TreeNode(leftCount + rightCount - 1) {}
                Else
                    children = New TreeNode(leftCount - 1) {}
                End If

                remaining = rightCount
                matched = New Integer(remaining - 1) {}

                ' Each left child takes the first unclaimed right child with the same upper-cased
                ' text, so duplicate names pair up in order. remaining counts the right children
                ' still unclaimed.
                For Each child In leftNode.Nodes
                    partner = Nothing
                    If remaining > 0 Then
                        upperText = child.Text.ToUpper()
                        index = 0
                        For Each candidate In rightNode.Nodes
                            If matched(index) = 0 AndAlso upperText = candidate.Text.ToUpper() Then
                                remaining -= 1
                                matched(index) = 1
                                partner = candidate
                                Exit For
                            End If
                            index += 1
                        Next
                    End If

                    If MergeMode <= 2 Then
                        newNode = New TreeNode()
                        BuildMergedTree(newNode, child, partner, child.Text.Length)
                        children(filled) = newNode
                        filled += 1
                    ElseIf partner IsNot Nothing Then
                        If MergeMode = 3 Then
                            newNode = New TreeNode()
                            BuildMergedTree(newNode, child, partner, child.Text.Length)
                            children(filled) = newNode
                            filled += 1
                        ElseIf NorveRaFormat.UseExtendedRanges Then
                            If SourceOrder = 0 Then
                                marker = TargetText(DirectCast(partner.Tag, NodeTag).Index + 1)
                            Else
                                marker = NorveRaFormat.DataText(DirectCast(partner.Tag, NodeTag).Index + 1)
                            End If
                            If marker = WildcardChar Then
                                newNode = New TreeNode()
                                BuildMergedTree(newNode, child, partner, child.Text.Length)
                                children(filled) = newNode
                                filled += 1
                            End If
                        End If
                    ElseIf MergeMode = 4 Then
                        newNode = New TreeNode()
                        BuildMergedTree(newNode, child, partner, child.Text.Length)
                        children(filled) = newNode
                        filled += 1
                    End If
                Next

                ' Modes 0 and 1 append the unclaimed right children after all the left ones, in
                ' right order, stopping once none remain.
                If MergeMode <= 1 AndAlso remaining <> 0 Then
                    With rightNode
                        For index = 0 To rightCount - 1
                            If matched(index) = 0 Then
                                newNode = New TreeNode()
                                BuildMergedTree(newNode, Nothing, .Nodes(index), .Nodes(index).Text.Length)
                                children(filled) = newNode
                                filled += 1
                                remaining -= 1
                                If remaining = 0 Then
                                    Exit For
                                End If
                            End If
                        Next
                    End With
                End If
            End If

            ' A failure anywhere in the recursion leaves ErrorFlag set, and no further children
            ' are attached.
            If ErrorFlag <> 0 Then
                Exit Sub
            End If

            ' NameKeyMode 0 keeps build order: left order first, then the unclaimed right
            ' children.
            If NameKeyMode = 0 Then
                For index = 0 To filled - 1
                    resultNode.Nodes.Add(children(index))
                Next
            Else
                AddSortedNodes(resultNode, children, filled)
            End If

        Catch ex As Exception
            ' Exceptions are shown in a message box and turned into ErrorFlag, which ExportTrees
            ' checks after the merge.
            MsgBox(ex.ToString())
            ErrorFlag = 1
        End Try

    End Sub

    ''' <summary>
    ''' Adds the first count merged nodes to parent in NameKeyMode order. Each node's key is built
    ''' from the side that exists, using the NodeData offset held in its Tag. The sort works on an
    ''' index array, so the keys stay in place.
    ''' </summary>
    Private Sub AddSortedNodes(ByVal parent As TreeNode, ByVal nodes() As TreeNode, ByVal count As Integer)

        Dim order() As Integer
        Dim keys() As String
        Dim i As Integer
        Dim j As Integer
        Dim nameLength As Integer
        Dim dataPos As Integer
        Dim best As String
        Dim bestIndex As Integer
        Dim reverseIndex As Integer
        Dim swap As Integer

        If count = 1 Then
            parent.Nodes.Add(nodes(0))
        Else
            If count = 0 Then
                MsgBox("エラー ありえない")
            Else
                ' From here on, count is the last index rather than the number of items.
                count -= 1
            End If

            order = New Integer(count) {}
            keys = New String(count) {}

            If SourceOrder = 0 Then
                For i = 0 To count
                    order(i) = i
                    dataPos = DirectCast(nodes(i).Tag, Integer)
                    nameLength = NodeData(dataPos + 4)
                    ' A left Index above 0 means the left side exists, so its text supplies the
                    ' key; otherwise the right side does. With SourceOrder 0 the left text is
                    ' DataText and the right is TargetText, and the other way round otherwise.
                    If NodeData(dataPos) > 0 Then
                        If NameKeyMode = 1 Then
                            keys(i) = NorveRaFormat.DataText.Substring(NodeData(dataPos) + 2, nameLength).ToUpper()
                        ElseIf NameKeyMode = 2 Then
                            keys(i) = NorveRaFormat.DataText.Substring(NodeData(dataPos) + 1, 1) & i.ToString("00000")
                        Else
                            ' Reversed positions make a descending sort keep the original order
                            ' among equal markers. Items 0 and 1 get 99999 and 99998, and
                            ' descending order puts item 0 first.
                            reverseIndex = 99999 - i
                            keys(i) = NorveRaFormat.DataText.Substring(NodeData(dataPos) + 1, 1) & reverseIndex.ToString("00000")
                        End If
                    Else
                        If NameKeyMode = 1 Then
                            keys(i) = TargetText.Substring(NodeData(dataPos + 2) + 2, nameLength).ToUpper()
                        ElseIf NameKeyMode = 2 Then
                            keys(i) = TargetText.Substring(NodeData(dataPos + 2) + 1, 1) & i.ToString("00000")
                        Else
                            reverseIndex = 99999 - i
                            keys(i) = TargetText.Substring(NodeData(dataPos + 2) + 1, 1) & reverseIndex.ToString("00000")
                        End If
                    End If
                Next
            Else
                For i = 0 To count
                    order(i) = i
                    dataPos = DirectCast(nodes(i).Tag, Integer)
                    nameLength = NodeData(dataPos + 4)
                    If NodeData(dataPos) > 0 Then
                        If NameKeyMode = 1 Then
                            keys(i) = TargetText.Substring(NodeData(dataPos) + 2, nameLength).ToUpper()
                        ElseIf NameKeyMode = 2 Then
                            keys(i) = TargetText.Substring(NodeData(dataPos) + 1, 1) & i.ToString("00000")
                        Else
                            reverseIndex = 99999 - i
                            keys(i) = TargetText.Substring(NodeData(dataPos) + 1, 1) & reverseIndex.ToString("00000")
                        End If
                    Else
                        If NameKeyMode = 1 Then
                            keys(i) = NorveRaFormat.DataText.Substring(NodeData(dataPos + 2) + 2, nameLength).ToUpper()
                        ElseIf NameKeyMode = 2 Then
                            keys(i) = NorveRaFormat.DataText.Substring(NodeData(dataPos + 2) + 1, 1) & i.ToString("00000")
                        Else
                            reverseIndex = 99999 - i
                            keys(i) = NorveRaFormat.DataText.Substring(NodeData(dataPos + 2) + 1, 1) & reverseIndex.ToString("00000")
                        End If
                    End If
                Next
            End If

            ' Up to 31 items use a selection sort that swaps each slot with the best later key;
            ' larger sets use HeapSort. Keys for modes 2 and above are unique through their
            ' position suffix.
            If count <= 30 Then
                For i = 0 To count - 1
                    best = keys(order(i))
                    bestIndex = -1
                    For j = i + 1 To count
                        If NameKeyMode <= 2 Then
                            If keys(order(j)) < best Then
                                best = keys(order(j))
                                bestIndex = j
                            End If
                        Else
                            If keys(order(j)) > best Then
                                best = keys(order(j))
                                bestIndex = j
                            End If
                        End If
                    Next
                    If bestIndex <> -1 Then
                        swap = order(bestIndex)
                        order(bestIndex) = order(i)
                        order(i) = swap
                    End If
                Next
            Else
                HeapSort(keys, order, count, NameKeyMode <= 2)
            End If

            For i = 0 To count
                parent.Nodes.Add(nodes(order(i)))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sorts the index array order(0..last) by keys(order(i)) in place, ascending or descending.
    ''' The first loop inserts items one by one into a heap with the largest key at the root (the
    ''' smallest when descending). The second loop moves the root to the end and sifts the displaced
    ''' item down.
    ''' </summary>
    Private Sub HeapSort(ByRef keys() As String, ByRef order() As Integer, ByVal last As Integer, ByVal ascending As Boolean)

        Dim flag As Boolean
        Dim parentPos As Integer
        Dim parentItem As Integer
        Dim compared As Integer
        Dim i As Integer
        Dim pos As Integer
        Dim item As Integer
        Dim itemKey As String

        For i = 1 To last
            pos = i
            item = order(pos)
            itemKey = keys(item)
            ' The parent of slot pos is (pos + 1) \ 2 - 1, so slots 1 and 2 have parent 0, and
            ' slots 3 and 4 have parent 1.
            parentPos = (pos + 1) \ 2 - 1
            parentItem = order(parentPos)
            compared = keys(parentItem).CompareTo(itemKey)
            If ascending Then
                flag = compared < 0
            Else
                flag = compared > 0
            End If
            If flag Then
                Do
                    order(pos) = order(parentPos)
                    pos = parentPos
                    If pos = 0 Then
                        Exit Do
                    End If
                    parentPos = (pos + 1) \ 2 - 1
                    parentItem = order(parentPos)
                    compared = keys(parentItem).CompareTo(itemKey)
                    If ascending Then
                        flag = compared >= 0
                    Else
                        flag = compared <= 0
                    End If
                    If flag Then
                        Exit Do
                    End If
                Loop
            End If
            order(pos) = item
        Next

        i = last
        Do
            If i = 0 Then
                Exit Do
            End If
            item = order(i)
            itemKey = keys(item)
            order(i) = order(0)
            i -= 1
            pos = 0
            ' parentPos here walks the children of pos, starting at slot 1 and later 2 × pos + 1.
            ' The larger child (the smaller when descending) is picked before comparing.
            parentPos = 1
            Do
                If parentPos > i Then
                    Exit Do
                End If
                If parentPos < i Then
                    compared = keys(order(parentPos + 1)).CompareTo(keys(order(parentPos)))
                    If ascending Then
                        flag = compared > 0
                    Else
                        flag = compared < 0
                    End If
                    If flag Then
                        parentPos += 1
                    End If
                End If
                compared = itemKey.CompareTo(keys(order(parentPos)))
                If ascending Then
                    flag = compared >= 0
                Else
                    flag = compared <= 0
                End If
                If flag Then
                    Exit Do
                End If
                order(pos) = order(parentPos)
                pos = parentPos
                parentPos = pos * 2 + 1
            Loop
            order(pos) = item
        Loop

    End Sub

    ''' <summary>
    ''' Bottom-up, marks a merged node for removal when it has no children left, no stored entries
    ''' and no extra text on either side, and a WildcardChar marker on the source side (and on the
    ''' target side when present). Returns True when the caller should remove this node.
    ''' </summary>
    Public Function PruneEmptyNodes(ByVal node As TreeNode) As Boolean

        Dim removed As Integer = 0
        Dim allWild As Boolean = False
        Dim count As Integer = node.GetNodeCount(False)
        Dim dataPos As Integer
        Dim lastIndex As Integer
        Dim i As Integer
        Dim child As TreeNode
        Dim leftPos As Integer
        Dim rightPos As Integer

        If count <> 0 Then
            lastIndex = node.GetNodeCount(False) - 1
            For i = 0 To lastIndex
                ' Removed children shift the collection, so the next original child sits at i -
                ' removed. After index 0 is removed, original child 1 sits at 0.
                child = node.Nodes(i - removed)
                If PruneEmptyNodes(child) Then
                    child.Remove()
                    removed += 1
                End If
            Next
            count = node.GetNodeCount(False)
            If count > 0 Then
                Return False
            End If
        End If

        dataPos = DirectCast(node.Tag, Integer)
        If NodeData(dataPos + 1) > 0 OrElse NodeData(dataPos + 3) > 0 Then
            Return False
        End If

        ' leftPos always ends up indexing the source tree in DataText, and rightPos the target
        ' tree in TargetText, whichever order the merge used.
        If SourceOrder = 0 Then
            leftPos = NodeData(dataPos)
            rightPos = NodeData(dataPos + 2)
        Else
            leftPos = NodeData(dataPos + 2)
            rightPos = NodeData(dataPos)
        End If

        If leftPos > 0 Then
            ' A TerminatorChar right after the marker and name means the entry has extra text,
            ' which keeps the node.
            If NorveRaFormat.DataText(leftPos + NodeData(dataPos + 4) + 2) = NorveRaFormat.TerminatorChar Then
                Return False
            End If
            ' allWild starts False, so a node present only in the target is never removed.
            allWild = NorveRaFormat.DataText(leftPos + 1) = WildcardChar
        End If

        If rightPos > 0 Then
            If TargetText(rightPos + NodeData(dataPos + 4) + 2) = NorveRaFormat.TerminatorChar Then
                Return False
            End If
            allWild = allWild AndAlso TargetText(rightPos + 1) = WildcardChar
        End If

        Return allWild

    End Function

    ''' <summary>
    ''' Writes the root row of the merged tree and then all rows below it. leftText and rightText
    ''' must be passed in SourceOrder's order. nameLen is the source root's name length from
    ''' NodeData, and nameLength is the target root's; each is applied to the text it belongs to.
    ''' </summary>
    Public Sub WriteRowPair(ByRef leftText As String, ByRef rightText As String, ByVal node As TreeNode, ByVal nameLength As Integer)

        Dim dataPos As Integer = DirectCast(node.Tag, Integer)
        Dim fromLeft As Integer = 0
        Dim leftPos As Integer
        Dim rightPos As Integer
        Dim nameLen As Integer = NodeData(dataPos + 4)

        leftPos = NodeData(dataPos)
        rightPos = NodeData(dataPos + 2)

        If SourceOrder = 0 Then
            ' The marker comes from the right side only when the left has no stored entries,
            ' extended ranges are on, the left marker is WildcardChar and no extra text follows
            ' the left name. Otherwise the left supplies the marker and fromLeft becomes 1. The
            ' name written is always the source root's.
            If NodeData(dataPos + 1) = 0 AndAlso NorveRaFormat.UseExtendedRanges AndAlso leftText(leftPos + 1) = WildcardChar AndAlso leftText(leftPos + 2 + nameLen) = NorveRaFormat.SeparatorChar Then
                OutputBuilder.Append(rightText(rightPos + 1) & leftText.Substring(leftPos + 2, nameLen))
            Else
                OutputBuilder.Append(leftText.Substring(leftPos + 1, nameLen + 1))
                fromLeft = 1
            End If
            ' An entry has its marker at pos + 1 and its name from pos + 2, followed by
            ' TerminatorChar when extra text follows. With pos 40 and a 5-character name, position
            ' 47 is tested; anything else there means no extra text, and the position becomes 0.
            If leftPos > 0 Then
                leftPos += 2 + nameLen
                If leftText(leftPos) <> NorveRaFormat.TerminatorChar Then
                    leftPos = 0
                End If
            End If
            If rightPos > 0 Then
                rightPos += 2 + nameLength
                If rightText(rightPos) <> NorveRaFormat.TerminatorChar Then
                    rightPos = 0
                End If
            End If
        Else
            If NodeData(dataPos + 1) = 0 AndAlso NorveRaFormat.UseExtendedRanges AndAlso leftText(leftPos + 1) = WildcardChar AndAlso leftText(leftPos + 2 + nameLength) = NorveRaFormat.SeparatorChar Then
                OutputBuilder.Append(rightText.Substring(rightPos + 1, nameLen + 1))
            Else
                OutputBuilder.Append(leftText(leftPos + 1) & rightText.Substring(rightPos + 2, nameLen))
                fromLeft = 1
            End If
            If leftPos > 0 Then
                leftPos += 2 + nameLength
                If leftText(leftPos) <> NorveRaFormat.TerminatorChar Then
                    leftPos = 0
                End If
            End If
            If rightPos > 0 Then
                rightPos += 2 + nameLen
                If rightText(rightPos) <> NorveRaFormat.TerminatorChar Then
                    rightPos = 0
                End If
            End If
        End If

        ' If neither side has extra text, only a separator is written. A left side alone, or mode
        ' 0 with a left side, copies the left text from its terminator through the next separator.
        ' A right side alone is written as a single column, unless mode 0 took the header from the
        ' left. When both sides have extra text, it goes to WriteDiffColumns.
        If leftPos + rightPos = 0 Then
            OutputBuilder.Append(NorveRaFormat.SeparatorChar)
        ElseIf rightPos = 0 OrElse (MergeMode = 0 AndAlso leftPos > 0) Then
            OutputBuilder.Append(leftText.Substring(leftPos, leftText.IndexOf(NorveRaFormat.SeparatorChar, leftPos) - leftPos + 1))
        ElseIf leftPos = 0 Then
            If MergeMode = 0 AndAlso fromLeft = 1 Then
                OutputBuilder.Append(NorveRaFormat.SeparatorChar)
            Else
                ' The length runs from after the terminator to before the separator. A terminator
                ' at 47 and a separator at 60 give start 48 and length 12.
                WriteSingleColumn(rightText, rightPos + 1, rightText.IndexOf(NorveRaFormat.SeparatorChar, rightPos) - rightPos - 1)
            End If
        Else
            WriteDiffColumns(leftText, rightText, leftPos + 1, leftText.IndexOf(NorveRaFormat.SeparatorChar, leftPos) - leftPos - 1,
                    rightPos + 1, rightText.IndexOf(NorveRaFormat.SeparatorChar, rightPos) - rightPos - 1)
        End If

        WriteChildRows(leftText, rightText, node, fromLeft)

    End Sub

    ''' <summary>
    ''' Writes the marker, name and extra text of one merged child from its NodeData slot, returning
    ''' 1 when the header came from the left. Children are paired only when their upper-cased names
    ''' are equal, so one name length serves both sides.
    ''' </summary>
    Private Function WriteChildRow(ByRef leftText As String, ByRef rightText As String, ByVal dataPos As Integer) As Integer

        Dim fromLeft As Integer = 0
        Dim leftPos As Integer
        Dim rightPos As Integer
        Dim nameLen As Integer = NodeData(dataPos + 4)

        leftPos = NodeData(dataPos)
        rightPos = NodeData(dataPos + 2)

        If leftPos > 0 Then
            If rightPos > 0 AndAlso NodeData(dataPos + 1) = 0 AndAlso NorveRaFormat.UseExtendedRanges AndAlso leftText(leftPos + 1) = WildcardChar AndAlso leftText(leftPos + 2 + nameLen) = NorveRaFormat.SeparatorChar Then
                OutputBuilder.Append(rightText.Substring(rightPos + 1, nameLen + 1))
            Else
                OutputBuilder.Append(leftText.Substring(leftPos + 1, nameLen + 1))
                fromLeft = 1
            End If
        Else
            ' Without a left side, the right side supplies the marker and name.
            OutputBuilder.Append(rightText.Substring(rightPos + 1, nameLen + 1))
        End If

        If leftPos > 0 Then
            leftPos += 2 + nameLen
            If leftText(leftPos) <> NorveRaFormat.TerminatorChar Then
                leftPos = 0
            End If
        End If
        If rightPos > 0 Then
            rightPos += 2 + nameLen
            If rightText(rightPos) <> NorveRaFormat.TerminatorChar Then
                rightPos = 0
            End If
        End If

        If leftPos + rightPos = 0 Then
            OutputBuilder.Append(NorveRaFormat.SeparatorChar)
        ElseIf rightPos = 0 OrElse (MergeMode = 0 AndAlso leftPos > 0) Then
            OutputBuilder.Append(leftText.Substring(leftPos, leftText.IndexOf(NorveRaFormat.SeparatorChar, leftPos) - leftPos + 1))
        ElseIf leftPos = 0 Then
            If MergeMode = 0 AndAlso fromLeft = 1 Then
                OutputBuilder.Append(NorveRaFormat.SeparatorChar)
            Else
                WriteSingleColumn(rightText, rightPos + 1, rightText.IndexOf(NorveRaFormat.SeparatorChar, rightPos) - rightPos - 1)
            End If
        Else
            WriteDiffColumns(leftText, rightText, leftPos + 1, leftText.IndexOf(NorveRaFormat.SeparatorChar, leftPos) - leftPos - 1,
                    rightPos + 1, rightText.IndexOf(NorveRaFormat.SeparatorChar, rightPos) - rightPos - 1)
        End If

        Return fromLeft

    End Function

    ''' <summary>
    ''' Writes the rows below a merged node. Each child becomes an OpenStartChar entry followed by
    ''' its own rows. Then the node's stored entries from one or both sides are paired by name,
    ''' filtered by SortMode and ordered by SortKeyMode. Finally the whole group is bracketed.
    ''' </summary>
    Private Sub WriteChildRows(ByRef leftText As String, ByRef rightText As String, ByVal node As TreeNode, ByVal fromLeft As Integer)

        Dim firstPos As Integer = 0
        Dim lastPos As Integer = 0
        Dim nameText As String = Nothing
        Dim pairCount As Integer = 0
        Dim leftEnd As Integer
        Dim pos As Integer
        Dim nameLen As Integer
        Dim result As Integer
        Dim i As Integer
        Dim j As Integer
        Dim remaining As Integer
        Dim pairs() As Integer
        Dim order() As Integer
        Dim keys() As String
        Dim reverseIndex As Integer

        If node.GetNodeCount(False) > 0 Then
            firstPos = OutputBuilder.Length
            For Each child As TreeNode In node.Nodes
                lastPos = OutputBuilder.Length
                ' The placeholder is written before the row so the fix-up can rewrite it; lastPos
                ' records where it sits.
                OutputBuilder.Append(NorveRaFormat.OpenStartChar)
                result = WriteChildRow(leftText, rightText, DirectCast(child.Tag, Integer))
                WriteChildRows(leftText, rightText, child, result)
            Next
        End If

        pos = DirectCast(node.Tag, Integer)
        leftEnd = 0
        ' Every node reuses RangeData, filling it only after the recursion into its children, so
        ' the children's entries do not mix into this node's list.
        RangePos = 0

        ' Mode 0 collects only the side the header came from. Other modes collect left then right,
        ' with leftEnd marking where the right side's slots begin.
        If SortMode = 0 Then
            If fromLeft = 1 Then
                CollectRanges(leftText, NodeData(pos + 1))
                leftEnd = RangePos
            Else
                CollectRanges(rightText, NodeData(pos + 3))
            End If
        Else
            CollectRanges(leftText, NodeData(pos + 1))
            leftEnd = RangePos
            CollectRanges(rightText, NodeData(pos + 3))
        End If

        ' This Do ... Loop While False block runs once and allows Exit Do. Each left entry is
        ' linked to a still-free right entry with the same length and upper-cased name, storing
        ' slot + 1 in both. remaining counts the right entries not yet linked.
        Do
            remaining = (RangePos - leftEnd) \ 4
            If remaining = 0 Then
                Exit Do
            End If
            If leftEnd = 0 Then
                Exit Do
            End If
            For i = 0 To leftEnd - 4 Step 4
                nameLen = RangeData(i + 1)
                nameText = leftText.Substring(RangeData(i) + 2, nameLen).ToUpper()
                For j = leftEnd To RangePos - 4 Step 4
                    If RangeData(j + 3) = 0 AndAlso nameLen = RangeData(j + 1) AndAlso nameText = rightText.Substring(RangeData(j) + 2, nameLen).ToUpper() Then
                        RangeData(i + 3) = j + 1
                        RangeData(j + 3) = i + 1
                        remaining -= 1
                        If remaining = 0 Then
                            Exit Do
                        End If
                    End If
                Next
            Next
        Loop While False

        Do
            If RangePos = 0 Then
                Exit Do
            End If

            ' Each entry needs two slots, its left slot (or -1) and its right slot (or -1), so
            ' RangePos \ 4 entries need RangePos \ 2 slots.
            pairs = New Integer(RangePos \ 2) {}

            For i = 0 To leftEnd - 4 Step 4
                j = RangeData(i + 3) - 1
                ' SortMode 0 to 2 keep every left entry, with mode 0 dropping its partner. Mode 3
                ' keeps only left entries with a partner, and higher modes only those without.
                If SortMode <= 2 Then
                    pos = 1
                    If SortMode = 0 Then
                        j = -1
                    End If
                Else
                    pos = 0
                    If SortMode = 3 Then
                        If j >= 0 Then
                            pos = 1
                        End If
                    Else
                        If j = -1 Then
                            pos = 1
                        End If
                    End If
                End If
                If pos = 1 Then
                    pairs(pairCount) = i
                    pairs(pairCount + 1) = j
                    pairCount += 2
                End If
            Next

            ' Modes 0 and 1 add the unlinked right entries. In mode 0 with the header from the
            ' right, only right entries were collected, so leftEnd is 0, remaining equals their
            ' number, and all of them are added here.
            If SortMode <= 1 AndAlso remaining > 0 Then
                For i = leftEnd To RangePos - 4 Step 4
                    If RangeData(i + 3) = 0 Then
                        pairs(pairCount) = -1
                        pairs(pairCount + 1) = i
                        pairCount += 2
                        remaining -= 1
                        If remaining = 0 Then
                            Exit For
                        End If
                    End If
                Next
            End If

            ' pairCount counts slots, two per pair, so a value of 1 or less means no pair at all.
            If pairCount <= 1 Then
                Exit Do
            End If

            ' Converted to the last pair index, so 3 pairs (6 slots) give index 2.
            pairCount = pairCount \ 2 - 1
            order = New Integer(pairCount) {}
            For i = 0 To pairCount
                order(i) = i
            Next

            If SortKeyMode >= 1 Then
                keys = New String(pairCount) {}
                For pos = 0 To pairCount
                    i = pairs(pos * 2)
                    j = pairs(pos * 2 + 1)
                    If i >= 0 Then
                        If SortKeyMode = 1 Then
                            keys(pos) = leftText.Substring(RangeData(i) + 2, RangeData(i + 1)).ToUpper()
                        ElseIf SortKeyMode = 2 Then
                            keys(pos) = leftText.Substring(RangeData(i) + 1, 1) & pos.ToString("00000")
                        ElseIf SortKeyMode = 3 Then
                            reverseIndex = 99999 - pos
                            keys(pos) = leftText.Substring(RangeData(i) + 1, 1) & reverseIndex.ToString("00000")
                        Else
                            nameText = leftText.Substring(RangeData(i) + 2, RangeData(i + 1))
                        End If
                    Else
                        If SortKeyMode = 1 Then
                            keys(pos) = rightText.Substring(RangeData(j) + 2, RangeData(j + 1)).ToUpper()
                        ElseIf SortKeyMode = 2 Then
                            keys(pos) = rightText.Substring(RangeData(j) + 1, 1) & pos.ToString("00000")
                        ElseIf SortKeyMode = 3 Then
                            reverseIndex = 99999 - pos
                            keys(pos) = rightText.Substring(RangeData(j) + 1, 1) & reverseIndex.ToString("00000")
                        Else
                            nameText = rightText.Substring(RangeData(j) + 2, RangeData(j + 1))
                        End If
                    End If
                    ' Mode 4 keys on the upper-cased extension from the last dot, padded or cut to
                    ' five characters, plus the position. Pair 3 named report.txt gets ".TXT " and
                    ' 00003, and archive.markdown gets ".MARK". Names without a dot, or ending in
                    ' one, get ChrW(65535) and the position.
                    If SortKeyMode = 4 Then
                        nameLen = nameText.LastIndexOf(".")
                        If nameLen = nameText.Length - 1 Then
                            nameLen = -1
                        End If
                        If nameLen = -1 Then
                            keys(pos) = ChrW(65535) & pos.ToString("00000")
                        Else
                            keys(pos) = (nameText.Substring(nameLen).ToUpper() & "    ").Substring(0, 5) & pos.ToString("00000")
                        End If
                    End If
                Next

                ' Fewer than 30 pairs use a selection sort, and larger sets use HeapSort. Mode 3
                ' sorts in descending order.
                If pairCount < 30 Then
                    For i = 0 To pairCount - 1
                        nameText = keys(order(i))
                        pos = -1
                        For j = i + 1 To pairCount
                            If SortKeyMode <> 3 Then
                                If keys(order(j)) < nameText Then
                                    nameText = keys(order(j))
                                    pos = j
                                End If
                            Else
                                If keys(order(j)) > nameText Then
                                    nameText = keys(order(j))
                                    pos = j
                                End If
                            End If
                        Next
                        If pos <> -1 Then
                            nameLen = order(pos)
                            order(pos) = order(i)
                            order(i) = nameLen
                        End If
                    Next
                Else
                    HeapSort(keys, order, pairCount, SortKeyMode <> 3)
                End If
            End If

            If firstPos = 0 Then
                firstPos = OutputBuilder.Length
            End If

            For pos = 0 To pairCount
                i = pairs(order(pos) * 2)
                j = pairs(order(pos) * 2 + 1)
                lastPos = OutputBuilder.Length
                If i >= 0 Then
                    ' A left entry writes its marker and name. Its extra text is compared with the
                    ' partner's when both have some, copied from its terminator through the
                    ' separator when only it has some, and otherwise taken from the partner as a
                    ' single column.
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & leftText.Substring(RangeData(i) + 1, RangeData(i + 1) + 1))
                    If RangeData(i + 2) > 0 Then
                        If j >= 0 AndAlso RangeData(j + 2) > 0 Then
                            ' Extra text starts at entry start + 3 + name length. With start 100,
                            ' a 6-character name and the terminator at 108, it begins at 109.
                            WriteDiffColumns(leftText, rightText, RangeData(i) + 3 + RangeData(i + 1), RangeData(i + 2),
                                    RangeData(j) + 3 + RangeData(j + 1), RangeData(j + 2))
                        Else
                            OutputBuilder.Append(leftText.Substring(RangeData(i) + 2 + RangeData(i + 1), RangeData(i + 2) + 2))
                        End If
                    Else
                        If j >= 0 AndAlso RangeData(j + 2) > 0 Then
                            WriteSingleColumn(rightText, RangeData(j) + 3 + RangeData(j + 1), RangeData(j + 2))
                        Else
                            OutputBuilder.Append(NorveRaFormat.SeparatorChar)
                        End If
                    End If
                Else
                    OutputBuilder.Append(NorveRaFormat.OpenStartChar & rightText.Substring(RangeData(j) + 1, RangeData(j + 1) + 1))
                    If RangeData(j + 2) > 0 Then
                        WriteSingleColumn(rightText, RangeData(j) + 3 + RangeData(j + 1), RangeData(j + 2))
                    Else
                        OutputBuilder.Append(NorveRaFormat.SeparatorChar)
                    End If
                End If
            Next
        Loop While False

        ' Counts one written node; the progress shown is refreshed every 10 nodes.
        ProgressCount += 1
        If ProgressCount Mod 10 = 0 Then
            If ShowProgress >= 1 Then
                ReportProgress(ProgressCount)
            Else
                Utilities.Workspace.StatusDetailLabel.Text = ProgressCount.ToString()
            End If
        End If

        Try
            ' If no entry was written there is nothing to bracket. The handler below reports the
            ' positions involved if a rewrite fails.
            If firstPos = 0 OrElse lastPos = 0 Then
                Exit Sub
            End If
            If firstPos = lastPos Then
                OutputBuilder(firstPos) = NorveRaFormat.DashMarkerChar
            Else
                OutputBuilder(firstPos) = NorveRaFormat.OpenMarkerChar
                OutputBuilder(lastPos) = NorveRaFormat.CloseMarkerChar
            End If
        Catch ex As Exception
            MsgBox(firstPos & "  " & lastPos & "  " & OutputBuilder.Length & "  " & RangePos & "  " & pos & " " & node.Text & "  " & remaining)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one side's extra text. TextMode 0 adds ItemPrefix and copies from start through the
    ''' separator that follows. Modes 1 and 2 copy from the terminator before start through that
    ''' separator. Higher modes write only a separator.
    ''' </summary>
    Public Sub WriteSingleColumn(ByRef text As String, ByVal start As Integer, ByVal length As Integer)

        If TextMode = 0 Then
            OutputBuilder.Append(ItemPrefix & text.Substring(start, length + 1))
        ElseIf TextMode <= 2 Then
            OutputBuilder.Append(text.Substring(start - 1, length + 2))
        Else
            OutputBuilder.Append(NorveRaFormat.SeparatorChar)
        End If

    End Sub

    ''' <summary>
    ''' Writes extra text present on both sides. TextMode 0 keeps the left text, terminator
    ''' included, when it contains the trimmed right text. Otherwise it writes BranchPrefix, the
    ''' left text, BranchSuffix and the right text with its separator, with no terminator. TextMode
    ''' 1 copies the right side raw, and other modes the left.
    ''' </summary>
    Public Sub WriteDiffColumns(ByRef leftText As String, ByRef rightText As String, ByVal leftStart As Integer,
            ByVal leftLength As Integer, ByVal rightStart As Integer, ByVal rightLength As Integer)

        Dim trimmedLength As Integer

        If TextMode = 0 Then
            trimmedLength = rightText.Substring(rightStart, rightLength).Trim().Length
            ' For example, left "alpha beta" and right " beta " keep the left text, while left "x"
            ' with right "yz" is shorter, so both are written. An empty trimmed right text is
            ' always found in the left text.
            If leftLength < trimmedLength OrElse leftText.Substring(leftStart, leftLength).IndexOf(rightText.Substring(rightStart, rightLength).Trim()) = -1 Then
                OutputBuilder.Append(BranchPrefix & leftText.Substring(leftStart, leftLength) & BranchSuffix & rightText.Substring(rightStart, rightLength + 1))
            Else
                OutputBuilder.Append(leftText.Substring(leftStart - 1, leftLength + 2))
            End If
        ElseIf TextMode = 1 Then
            OutputBuilder.Append(rightText.Substring(rightStart - 1, rightLength + 2))
        Else
            OutputBuilder.Append(leftText.Substring(leftStart - 1, leftLength + 2))
        End If

    End Sub

    ''' <summary>
    ''' Collects one sibling run of entries, starting at position, into RangeData. Each entry ends
    ''' at the next SeparatorChar. The run ends after an entry starting with DashMarkerChar or
    ''' CloseMarkerChar, the marks the bracketing fix-up leaves on a group's single or last entry.
    ''' </summary>
    Private Sub CollectRanges(ByRef text As String, ByVal position As Integer)

        Dim length As Integer
        Dim start As Integer
        Dim termPos As Integer

        If position <= 0 Then
        Else
            Do
                start = position
                position = text.IndexOf(NorveRaFormat.SeparatorChar, start)
                length = position - start
                ' The terminator search starts at offset 2 to skip the leading character pair;
                ' without a terminator, the whole rest counts as name. For a 20-character entry
                ' with the terminator at 8, the name is 6 characters and the extra text 11.
                termPos = text.Substring(start, length).IndexOf(NorveRaFormat.TerminatorChar, 2)
                RangeData(RangePos) = start
                RangeData(RangePos + 3) = 0
                If termPos <> -1 Then
                    RangeData(RangePos + 1) = termPos - 2
                    RangeData(RangePos + 2) = length - termPos - 1
                Else
                    RangeData(RangePos + 1) = length - 2
                    RangeData(RangePos + 2) = 0
                End If
                RangePos += 4
                ' The array doubles when the next entry could overflow. With the first 400 slots,
                ' the 100th entry brings RangePos to 400, which exceeds 396, so the array grows to
                ' 800.
                If RangePos > RangeLimit Then
                    ReDim Preserve RangeData(RangeData.Length * 2 - 1)
                    RangeLimit = RangeData.Length - 4
                End If
                If text(start) = NorveRaFormat.DashMarkerChar OrElse text(start) = NorveRaFormat.CloseMarkerChar Then
                    Exit Do
                End If
                ' Skips the separator to reach the next entry.
                position += 1
            Loop
        End If

    End Sub

End Module
