' Handles the FileNewMenuItem click by locating the parent folder of the pending selection
' relative to the tree's root path, then inserting, splitting or reusing tree nodes so the
' selected folders and files show up and get selected. SyncTree parses both paths into cumulative
' parts. MatchPaths walks FolderTree2 and leaves its verdict in MergeMode, _matchDepth,
' _matchIndex and TreeExporter.PreviousRoot. SyncTree then either rewrites one branch through
' OutputText and CommitPathEdit or rebuilds the whole DataText. BuildPathText turns the pending
' _folderNames and _fileNames into entry text, and ApplySelection selects them in the item list
' and then clears them, so it must run after all text has been built from them.
Option Strict Off
Option Explicit On
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sorts the click into one of three cases: the root lies on the parent's path, the parent lies
    ''' above the root, or the two branch apart. Each case builds new tree text, commits it and
    ''' selects the node for the new entries; entries that already exist jump to SelectExisting
    ''' instead. SpareFlagB ends as 0 on success, -1 when the final drive prompt is declined, and
    ''' stays 1 on the other early exits.
    ''' </summary>
    Private Sub SyncTree(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileNewMenuItem.Click
        Dim commonIndex As Integer
        Dim insertIndex As Integer
        Dim childNode As System.Windows.Forms.TreeNode
        Dim headText As String
        Dim tailText As String
        Dim lastSource As Integer
        Dim rootParts() As String
        Dim lastTarget As Integer
        Dim singleFolder As Boolean
        Dim targetParts() As String
        Dim markerChar As Char
        Dim i As Integer
        Dim splitIndex As Integer
        Dim textOffset As Integer
        Dim tailLength As Integer
        Dim targetNode As System.Windows.Forms.TreeNode
        Dim lineText As String
        Dim driveResult As Integer
        Dim segments() As String
        Dim driveCheck As Integer
        Dim selectedNode As System.Windows.Forms.TreeNode

        ' When another page is active, its state is pushed to history before switching to the
        ' first tab, so the tree page is showing before it is edited.
        If TreeSearchEngine.ActivePageIndex <> 0 Then
            TreeSearchEngine.PushHistory(TreeSearchEngine.CurrentHistoryEntry())
            MainTabs.SelectedIndex = 0
        End If

        'ツリービューの状態初期化
        TreeSearchEngine.FolderTree.Select()
        TreeSearchEngine.PushHistory(TreeSearchEngine.CurrentHistoryEntry())
        ' Set to 1 up front, so any exit below that does not overwrite it leaves it at 1.
        NorveRaFormat.SpareFlagB = 1
        ' An empty tree has no root node to match against, and Nodes(0) is used without a check
        ' further down.
        If TreeSearchEngine.FolderTree.GetNodeCount(False) = 0 Then
            Exit Sub
        End If

        'フルパスの分割
        rootParts = ParsePathParts(RootPath)
        ' The extra part built from ">|<" uses characters Windows file names cannot contain, so
        ' MatchPaths never matches a real folder at that last level and its walk stops at or
        ' before the parent folder.
        targetParts = ParsePathParts(ParentFolderPath & NorveRaFormat.DirectorySeparator & ">|<")

        NorveRaFormat.ComputeRangeMarker()

        ' With that extra part, MergeMode is 2 afterwards exactly when the root is an ancestor of,
        ' or equal to, the parent folder, and PreviousRoot is then the node below which something
        ' is missing.
        MatchPaths(rootParts, targetParts)

        ' singleFolder means one folder and no files are pending; only then can an existing node
        ' be reused, and the folder is named directly instead of going through BuildPathText.
        singleFolder = IsFileSelected = 0 AndAlso IsFolderSelected = 1

        ' Default marker taken from the root's text; the MergeMode 2 branch replaces it with the
        ' second character of PreviousRoot's own line.
        markerChar = NorveRaFormat.DataText.Chars(RootPath.Length + 2)

        ' Do ... Loop While False runs once and acts as a block that Exit Do leaves, landing on
        ' the shared selection code after it.
        Do
            ' The root is on the parent's path, so only the branch under PreviousRoot is rewritten
            ' through OutputText and CommitPathEdit instead of rebuilding all of DataText.
            If MergeMode = 2 Then
                TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.PreviousRoot

                ' Here lastTarget indexes the ">|<" part. So _matchIndex = lastTarget means the
                ' whole parent path exists, and a smaller _matchIndex means folders on it are
                ' missing.
                lastTarget = targetParts.Length - 1

                ' A value other than -1 means the walk diverged inside a node whose text joins
                ' several segments, so that node has to be split.
                If _matchDepth <> -1 Then
                    segments = TreeExporter.PreviousRoot.Text.Split(NorveRaFormat.DirectorySeparator)

                    ' With m matched segments _matchDepth is -(m + 1), so this covers indexes 0 to
                    ' m - 1. Example, writing the separator as \: node text A\B\C matched on A and
                    ' B gives -3, headText "A\B", splitIndex 2 and tailText "C".
                    For i = 0 To 0 - _matchDepth - 2
                        If i = 0 Then
                            headText = segments(0)
                        Else
                            headText = headText & NorveRaFormat.DirectorySeparator & segments(i)
                        End If
                    Next

                    ' After the loop i is one past its last value, the index of the first
                    ' unmatched segment.
                    splitIndex = i

                    For i = splitIndex To segments.Length - 1
                        If i = splitIndex Then
                            tailText = segments(splitIndex)
                        Else
                            tailText = tailText & NorveRaFormat.DirectorySeparator & segments(i)
                        End If
                    Next

                    ' A single tail segment, a fully found parent and a match with the one pending
                    ' folder mean the folder already exists; PreviousRoot is already selected for
                    ' SelectExisting.
                    If i = splitIndex + 1 _
                    AndAlso _matchIndex = lastTarget _
                    AndAlso singleFolder _
                    AndAlso segments(splitIndex).ToUpper = _folderNames(0).ToUpper Then
                        If Utilities.ViewMode = 2 Then
                            MsgBox("分割ありフォルダ一つ既存")
                        End If

                        GoTo SelectExisting
                    End If

                    ' The code treats the first two characters of this line as prefix and marker;
                    ' what follows those two plus the node's Text is carried over unchanged as the
                    ' remainder.
                    lineText = NorveRaFormat.GetNodeText(TreeExporter.PreviousRoot)

                    ' The matched head becomes a line of its own: SeparatorChar, the old first
                    ' character, WildcardChar, the head segments, SeparatorChar.
                    TreeExporter.OutputText = NorveRaFormat.SeparatorChar & lineText.Chars(0) & _
                            TreeExporter.WildcardChar & headText & NorveRaFormat.SeparatorChar

                    markerChar = lineText.Chars(1)

                    ' Folders are missing below the split point, so the old tail becomes one child
                    ' and a new branch the second.
                    If _matchIndex < lastTarget Then
                        TreeExporter.OutputText = TreeExporter.OutputText & NorveRaFormat.OpenMarkerChar & _
                                markerChar & tailText & _
                                lineText.Substring(2 + TreeExporter.PreviousRoot.Text.Length)

                        ' Relative path from the first missing level to the parent. The substrings
                        ' imply each part extends the previous one; e.g. parts "C:\", "C:\A",
                        ' "C:\A\B" with _matchIndex 1 and lastTarget 3 give "C:\A\B".Substring(3 +
                        ' 0) = "A\B".
                        lineText = NorveRaFormat.CloseMarkerChar & NorveRaFormat.RangeEndChar & _
                                targetParts(lastTarget - 1).Substring(targetParts(_matchIndex - 1).Length + _
                                CInt(IIf(_matchIndex = 1, 0, 1)))

                        If singleFolder Then
                            TreeExporter.OutputText = TreeExporter.OutputText & lineText & _
                                    NorveRaFormat.DirectorySeparator & _folderNames(0) & NorveRaFormat.SeparatorChar
                            ' insertIndex 2 picks the committed node's second child, the new
                            ' branch, after the commit.
                            insertIndex = 2

                            If Utilities.ViewMode = 2 Then
                                MsgBox("分割ありフォルダ一つ新規1")
                            End If

                        Else
                            ' The negative -2 still picks the second child, because without
                            ' singleFolder a non-negative value would pick the committed node
                            ' itself.
                            TreeExporter.OutputText &= BuildPathText(lineText & NorveRaFormat.SeparatorChar)

                            insertIndex = -2

                            If Utilities.ViewMode = 2 Then
                                MsgBox("分割あり内部新規")
                            End If

                        End If

                    Else
                        ' The parent ends inside the split node, so entries follow the tail
                        ' directly; insertIndex as it stands after FormatPathLine decides the
                        ' debug message and which node is selected.
                        headText = FormatPathLine(tailText, markerChar, insertIndex)

                        TreeExporter.OutputText = TreeExporter.OutputText & _
                                    tailText & _
                                    lineText.Substring(2 + TreeExporter.PreviousRoot.Text.Length) & headText

                        If Utilities.ViewMode = 2 Then

                            If singleFolder Then

                                If insertIndex = 1 Then
                                    MsgBox("分割ありフォルダ一つ連結")
                                Else
                                    MsgBox("分割ありフォルダ一つ新規2")
                                End If

                            Else
                                MsgBox("分割あり内部既存")
                            End If

                        End If
                    End If
                Else
                    ' _matchDepth -1: no child matched at the stopping level, so PreviousRoot
                    ' itself gets a new child.
                    If _matchIndex < lastTarget Then
                        lineText = NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & _
                                targetParts(lastTarget - 1).Substring(targetParts(_matchIndex - 1).Length + _
                                CInt(IIf(_matchIndex = 1, 0, 1)))

                        ' The new child is appended after the existing ones, so its 1-based
                        ' position is the child count plus one; e.g. three children give 4, later
                        ' looked up as Nodes(3).
                        insertIndex = TreeExporter.PreviousRoot.GetNodeCount(False) + 1

                        splitIndex = insertIndex - 1

                        If singleFolder Then
                            lineText = lineText & NorveRaFormat.DirectorySeparator & _folderNames(0) & NorveRaFormat.SeparatorChar

                            If Utilities.ViewMode = 2 Then
                                MsgBox("分割なしフォルダ一つ新規1")
                            End If

                        Else
                            lineText = BuildPathText(lineText & NorveRaFormat.SeparatorChar)
                            ' Negated so the lookup after the commit still picks this child rather
                            ' than PreviousRoot.
                            insertIndex = 0 - insertIndex

                            If Utilities.ViewMode = 2 Then
                                MsgBox("分割なし内部新規1")
                            End If

                        End If

                        ' PreviousRoot's segment, followed by its serialized content with lineText
                        ' added, becomes the replacement text.
                        TreeExporter.OutputText = NorveRaFormat.SeparatorChar & _
                                GetNodeSegment(TreeExporter.PreviousRoot) & _
                                SerializeNode(TreeExporter.PreviousRoot, lineText)

                    Else
                        ' The parent folder exists as PreviousRoot; an empty single name means the
                        ' parent itself is the target.
                        If singleFolder AndAlso _folderNames(0).Length = 0 Then
                            If Utilities.ViewMode = 2 Then
                                MsgBox("分割なし内部既存ルート")
                            End If

                            GoTo SelectExisting
                        End If

                        If Utilities.ViewMode = 2 Then
                            MsgBox("分割なし内部既存")
                        End If

                        ' The existing children are scanned case-insensitively, and a hit selects
                        ' that child without any commit. With no hit insertIndex stays -1, which
                        ' the lookup after the commit turns into Nodes(0).
                        If singleFolder Then
                            insertIndex = -1
                            splitIndex = 0

                            lineText = _folderNames(0).ToUpper

                            For Each childNode In TreeExporter.PreviousRoot.Nodes
                                'ノードが既にあるか
                                If childNode.Text.ToUpper = lineText Then
                                    insertIndex = splitIndex
                                    Exit For
                                End If

                                splitIndex = splitIndex + 1
                            Next

                            If insertIndex >= 0 Then
                                TreeSearchEngine.FolderTree.SelectedNode = childNode

                                GoTo SelectExisting
                            End If

                        End If

                        ' Without singleFolder insertIndex keeps its initial 0, which later
                        ' selects the committed node itself.
                        TreeExporter.OutputText = NorveRaFormat.SeparatorChar & _
                                GetNodeSegment(TreeExporter.PreviousRoot) & _
                                SerializeBranch(TreeExporter.PreviousRoot, insertIndex)
                    End If
                End If

                ' SourceRoot is set before the commit because the lookup below reads it; a
                ' negative CommitPathEdit result clears both references and leaves SpareFlagB at
                ' 1.
                TreeExporter.SourceRoot = TreeExporter.PreviousRoot
                If CommitPathEdit() < 0 Then
                    TreeExporter.SourceRoot = Nothing
                    TreeExporter.PreviousRoot = Nothing

                    Exit Sub
                End If

                ' A negative insertIndex n picks child -n (1-based). A non-negative one, for a
                ' single folder, picks the node itself for 0 or its n-th child; otherwise it picks
                ' the node itself.
                If insertIndex < 0 Then
                    targetNode = TreeExporter.SourceRoot.Nodes.Item(0 - insertIndex - 1)
                Else
                    If singleFolder Then
                        If insertIndex = 0 Then
                            targetNode = TreeExporter.SourceRoot
                        Else
                            targetNode = TreeExporter.SourceRoot.Nodes.Item(insertIndex - 1)
                        End If
                    Else
                        targetNode = TreeExporter.SourceRoot
                    End If

                End If

                TreeExporter.PreviousRoot = Nothing

                TreeExporter.SourceRoot = Nothing

                Exit Do
            End If

            ' Reached for every MergeMode except 2, so the value from MatchPaths is replaced here.
            MergeMode = 1

            ' lastTarget now indexes the real parent folder, leaving out the ">|<" part.
            lastSource = rootParts.Length - 1
            lastTarget = targetParts.Length - 2

            splitIndex = lastSource
            ' A shorter parent path that agrees with the root at its own depth is an ancestor of
            ' the root (MergeMode 3); otherwise the two paths branch apart (MergeMode 1).
            If lastTarget < lastSource Then
                splitIndex = lastTarget
                If rootParts(splitIndex).ToUpper = targetParts(splitIndex).ToUpper Then
                    MergeMode = 3
                End If
            End If

            ' DataText.Substring(textOffset) is the text after the root node's header, reused
            ' unchanged as the body of each rebuilt DataText below.
            textOffset = RootPath.Length + 3 + TreeSearchEngine.FolderTree.Nodes(0).Text.Length

            ' Finds the deepest level below splitIndex where both paths agree; commonIndex stays 0
            ' when none does.
            If MergeMode = 1 Then
                '独立分岐

                For i = splitIndex - 1 To 0 Step -1
                    If rootParts(i).ToUpper = targetParts(i).ToUpper Then
                        commonIndex = i
                        Exit For
                    End If
                Next

                If Utilities.ViewMode = 2 Then
                    MsgBox("独立分岐")
                End If

                ' headText rebuilds the root chain from the common ancestor down with
                ' OpenMarkerChar; tailText builds the parent's chain with CloseMarkerChar and
                ' RangeEndChar, and the pending entries are added to it.
                headText = RebuildPath(rootParts(lastSource), lastSource - commonIndex, NorveRaFormat.OpenMarkerChar, splitIndex, True, markerChar)

                tailText = RebuildPath(targetParts(lastTarget), lastTarget - commonIndex, NorveRaFormat.CloseMarkerChar, splitIndex, True, NorveRaFormat.RangeEndChar)

                If singleFolder Then
                    tailText = tailText & NorveRaFormat.DirectorySeparator & _folderNames(0) & NorveRaFormat.SeparatorChar
                Else
                    tailText = BuildPathText(tailText & NorveRaFormat.SeparatorChar)
                End If

                ' The new branch sits at the end of DataText, so FindNodeByOffset at
                ' DataText.Length - tailLength finds it after the rebuild.
                tailLength = tailText.Length

                ' Gets the new text's first character; 0 cancels before DataText is touched.
                driveCheck = ConfirmDriveSelection(headText.Chars(0))
                If driveCheck = 0 Then
                    Exit Sub
                End If

                ' Labels and a snapshot are taken before DataText is replaced, and
                ' RestoreSelection runs only after ApplyViewMode has rebuilt the view.
                CaptureSelectionLabels()
                CaptureSnapshot()

                NorveRaFormat.DataText = headText & NorveRaFormat.DataText.Substring(textOffset) & tailText

                ' A negative result aborts with SpareFlagB still 1.
                If ApplyViewMode(driveCheck, 0) < 0 Then
                    Exit Sub
                End If

                TreeExporter.HeaderText = ""
                RestoreSelection()

                targetNode = FindNodeByOffset(NorveRaFormat.DataText.Length - tailLength)

                Exit Do
            End If

            ' The parent lies above the root. Each case in this single-pass block leaves lineText
            ' and insertIndex for the shared commit after it.
            Do
                If singleFolder Then
                    ' An empty single name makes the parent itself the new top, rebuilt with
                    ' DashMarkerChar.
                    If _folderNames(0).Length = 0 Then
                        lineText = RebuildPathByMode(rootParts(lastSource), lastSource - lastTarget, NorveRaFormat.DashMarkerChar, splitIndex, True, markerChar) & _
                                NorveRaFormat.DataText.Substring(textOffset)

                        If Utilities.ViewMode = 2 Then
                            MsgBox("包括単一ドライブルート")
                        End If

                        Exit Do
                    End If

                    ' The folder lies on the root's own path when the root part one level below
                    ' the parent equals the parent, a separator (none after part 0) and the folder
                    ' name.
                    If rootParts(lastTarget + 1).ToUpper = targetParts(lastTarget).ToUpper & _
                            CStr(IIf(lastTarget = 0, "", NorveRaFormat.DirectorySeparator)) & _folderNames(0).ToUpper Then

                        ' That part is the root itself, so the existing root node already is the
                        ' folder.
                        If lastTarget + 1 = lastSource Then
                            If Utilities.ViewMode = 2 Then
                                MsgBox("包括単一ルートノードと一致")
                            End If

                            TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.Nodes(0)

                            GoTo SelectExisting
                        End If

                        ' Otherwise the tree is rebuilt from that folder downward, one level fewer
                        ' than from the parent.
                        lineText = RebuildPathByMode(rootParts(lastSource), lastSource - (lastTarget + 1), NorveRaFormat.DashMarkerChar, splitIndex, True, markerChar) & _
                                NorveRaFormat.DataText.Substring(textOffset)

                        If Utilities.ViewMode = 2 Then
                            MsgBox("包括単一新ルートノード")
                        End If

                    Else
                        ' The folder is off the root's path, so it is added after the existing
                        ' body as the second child, which insertIndex 2 picks.
                        lineText = RebuildPath(rootParts(lastSource), lastSource - lastTarget, NorveRaFormat.OpenMarkerChar, splitIndex, True, markerChar) & _
                                NorveRaFormat.DataText.Substring(textOffset) & _
                                NorveRaFormat.CloseMarkerChar & NorveRaFormat.RangeEndChar & _
                                _folderNames(0) & NorveRaFormat.SeparatorChar

                        If Utilities.ViewMode = 2 Then
                            MsgBox("包括単一独立分岐")
                        End If

                        insertIndex = 2
                    End If

                    Exit Do
                End If

                lineText = RebuildPath(rootParts(lastSource), lastSource - lastTarget, NorveRaFormat.OpenMarkerChar, splitIndex, True, markerChar)

                ' The last splitIndex characters of the rebuilt chain are handed to FormatPathLine
                ' as the tail.
                tailText = lineText.Substring(lineText.Length - splitIndex)

                headText = FormatPathLine(tailText, markerChar, insertIndex)

                ' Reset after FormatPathLine so the root node is the one selected.
                insertIndex = 0

                ' The chain without its tail and the two characters before it, then the tail, the
                ' body and FormatPathLine's text make the new DataText.
                lineText = lineText.Substring(0, lineText.Length - splitIndex - 2) & tailText & _
                        NorveRaFormat.DataText.Substring(textOffset) & headText

                If Utilities.ViewMode = 2 Then
                    MsgBox("包括独立分岐")
                End If

            Loop While False

            ' Declining the drive prompt here is the one exit that sets SpareFlagB to -1.
            driveResult = ConfirmDriveSelection(lineText.Chars(0))
            If driveResult = 0 Then
                NorveRaFormat.SpareFlagB = -1
                Exit Sub
            End If

            CaptureSelectionLabels()
            CaptureSnapshot()

            NorveRaFormat.DataText = lineText

            If ApplyViewMode(driveResult, 0) < 0 Then
                Exit Sub
            End If

            ' Pending files force the root node; otherwise a positive insertIndex n picks the
            ' root's n-th child.
            If IsFileSelected >= 1 Then
                insertIndex = 0
            End If

            If insertIndex = 0 Then
                targetNode = TreeSearchEngine.FolderTree.Nodes(0)
            Else
                targetNode = TreeSearchEngine.FolderTree.Nodes(0).Nodes(insertIndex - 1)
            End If

            TreeExporter.HeaderText = ""
            RestoreSelection()

        Loop While False

        ' When no node was found, the root is used instead and SpareFlagB 1 records that.
        If targetNode Is Nothing Then
            targetNode = TreeSearchEngine.FolderTree.Nodes(0)
            NorveRaFormat.SpareFlagB = 1
        Else
            NorveRaFormat.SpareFlagB = 0
        End If

        TreeSearchEngine.FolderTree.BeginUpdate()
        TreeSearchEngine.FolderTree.SelectedNode = targetNode
        targetNode.EnsureVisible()

        ' For a single folder the node itself is the folder, so list selection and expansion are
        ' skipped.
        If Not singleFolder Then
            ApplySelection(IsFolderSelected, IsFileSelected)
            targetNode.Expand()
        End If

        TreeSearchEngine.FolderTree.EndUpdate()

        Exit Sub

' Shared ending for entries that already exist; each jump here has set SelectedNode to the
' matching node first.
SelectExisting:
        If Utilities.ViewMode = 2 Then
            MsgBox("G0")
        End If

        selectedNode = TreeSearchEngine.FolderTree.SelectedNode

        If IsBuildingNode <> 1 AndAlso NorveRaFormat.UseExtendedRanges Then
            ' The DataText character after the node's Tag index decides whether ApplyStyleMark(0)
            ' runs.
            If NorveRaFormat.DataText.Chars(CType(selectedNode.Tag, NodeTag).Index + 1) = TreeExporter.WildcardChar Then
                ApplyStyleMark(0)
            End If
        End If

        selectedNode.EnsureVisible()

        NorveRaFormat.SpareFlagB = 0
    End Sub

    ''' <summary>
    ''' Matches a path against FolderTree2 only to refresh MergeMode, _matchDepth, _matchIndex and
    ''' PreviousRoot; nothing is drawn or selected.
    ''' </summary>
    Private Sub RefreshTree(ByVal path As String)
        If FolderTree2.GetNodeCount(False) = 0 Then
            Exit Sub
        End If

        Dim rootParts() As String
        rootParts = ParsePathParts(RootPath)

        Dim pathParts() As String

        pathParts = ParsePathParts(path)

        Call MatchPaths(rootParts, pathParts)
    End Sub

    ''' <summary>
    ''' Compares the part lists case-insensitively and walks FolderTree2 from its root down the
    ''' target path. MergeMode becomes 1 when the paths branch apart and 3 when the target is above
    ''' the source. It becomes 2 when the source lies on the target's path, 4 when both are equal,
    ''' and 5 when the target's last part was found.
    ''' </summary>
    Private Sub MatchPaths(ByVal sourceParts() As String, ByVal targetParts() As String)

        Dim matchKind As Integer
        Dim childNode As System.Windows.Forms.TreeNode

        TreeExporter.PreviousRoot = Nothing

        Dim lastSource As Integer
        Dim lastTarget As Integer

        lastSource = sourceParts.Length - 1
        lastTarget = targetParts.Length - 1

        Dim level As Integer
        Dim position As Integer
        Dim parentNode As System.Windows.Forms.TreeNode
        Dim result As Integer
        Dim partText As String
        Dim restText As String

        ' Only the part at the shorter list's last index is compared; cumulative parts make a
        ' match there mean the whole prefix is shared.
        If lastSource <= lastTarget Then
            position = lastSource

            If sourceParts(position).ToUpper = targetParts(position).ToUpper Then
                matchKind = 1
            End If
        Else
            position = lastTarget

            If sourceParts(position).ToUpper = targetParts(position).ToUpper Then
                matchKind = 2
            End If
        End If

        MergeMode = matchKind + 1

        ' -1 means no child matched, and 1 an exact match. Values of 2 or more count the matched
        ' segments of a joined node plus one, negated when the match ends inside it.
        _matchDepth = 0

        Select Case matchKind
            Case 0
            Case 1
                parentNode = FolderTree2.Nodes(0)
                If lastSource = lastTarget Then
                    MergeMode = 4

                    TreeExporter.PreviousRoot = parentNode
                    Exit Select
                End If

                ' One level per pass, though level can also advance inside a pass when a single
                ' node holds several levels.
                For level = lastSource + 1 To lastTarget

                    ' A childless node leaves the rest of the target path missing.
                    If parentNode.GetNodeCount(False) = 0 Then
                        '独立分岐
                        _matchDepth = -1

                        TreeExporter.PreviousRoot = parentNode

                        _matchIndex = level

                        Exit Select
                    End If

                    _matchDepth = 0

                    ' partText is the name added at this level: the part minus its parent part and
                    ' one separator, with no separator to skip after part 0.
                    result = 0

                    '親の文字数まで加算
                    partText = targetParts(level).Substring(targetParts(level - 1).Length + CInt(IIf(level = 1, 0, 1))).ToUpper

                    For Each childNode In parentNode.Nodes

                        ' A child whose text contains the separator stands for several levels
                        ' joined into one node.
                        position = childNode.Text.IndexOf(NorveRaFormat.DirectorySeparator)

                        If position = -1 Then
                            If partText = childNode.Text.ToUpper Then
                                result = 1
                                Exit For
                            End If
                        Else
                            If partText = childNode.Text.Substring(0, position).ToUpper Then
                                ' 2 records the first matched segment; each further matched
                                ' segment adds one.
                                _matchDepth = 2

                                If level = lastTarget Then
                                    result = 3
                                    Exit For
                                End If

                                restText = childNode.Text.Substring(position + 1).ToUpper

                                ' Takes the remaining segments, one level each. A matching final
                                ' segment gives result 2 at the last level and 5 earlier (descend
                                ' further). A mismatch gives 4, and a matching middle segment at
                                ' the last level gives 3.
                                Do While restText.Length > 0

                                    level = level + 1

                                    partText = targetParts(level).Substring(targetParts(level - 1).Length + 1).ToUpper

                                    position = restText.IndexOf(NorveRaFormat.DirectorySeparator)

                                    If position = -1 Then

                                        If partText = restText Then

                                            If level = lastTarget Then
                                                _matchDepth = _matchDepth + 1

                                                result = 2

                                                Exit For

                                            End If

                                            result = 5
                                            Exit For

                                        End If

                                        result = 4
                                        Exit For
                                    End If

                                    If partText = restText.Substring(0, position) Then

                                        _matchDepth = _matchDepth + 1

                                        If level = lastTarget Then
                                            result = 3
                                            Exit For
                                        End If

                                    Else
                                        result = 4
                                        Exit For
                                    End If

                                    restText = restText.Substring(position + 1)
                                Loop

                                ' Reached only if the remaining text runs out, as after a trailing
                                ' separator.
                                result = 5

                                Exit For

                            End If

                        End If

                    Next

                    ' Result 1 below the last level and result 5 fall through and descend into
                    ' childNode, which still holds the matched child after Exit For.
                    If result = 1 Then
                        If level = lastTarget Then
                            _matchDepth = 1

                            TreeExporter.PreviousRoot = childNode
                            MergeMode = 5

                            Exit Select
                        End If

                    ElseIf result = 0 Then
                        '独立分岐

                        _matchDepth = -1

                        TreeExporter.PreviousRoot = parentNode
                        _matchIndex = level

                        Exit Select
                    ElseIf result = 2 Then

                        _matchDepth = 1

                        TreeExporter.PreviousRoot = childNode
                        MergeMode = 5
                        Exit Select
                    ElseIf result = 3 Then
                        TreeExporter.PreviousRoot = childNode

                        MergeMode = 5
                        Exit Select
                    ElseIf result = 4 Then

                        ' Negated so callers can tell a split inside the node from a full match;
                        ' _matchIndex keeps the level of the mismatch.
                        _matchDepth = 0 - _matchDepth
                        TreeExporter.PreviousRoot = childNode
                        _matchIndex = level

                        Exit Select
                    End If

                    parentNode = childNode

                Next

            Case 2
        End Select

    End Sub

    ''' <summary>
    ''' Selects the ItemList items whose text matches a pending folder or file name, ignoring case;
    ''' folders are sought only among the first CInt(list.Tag) items and files only after them. When
    ''' the list has items, the pending names and both counts are cleared at the end.
    ''' </summary>
    Private Sub ApplySelection(ByVal folderCount As Integer, ByVal fileCount As Integer)

        Dim i As Integer
        Dim j As Integer
        Dim itemText As String
        Dim lastFolder As Integer = folderCount - 1

        ' Names are uppercased once so each comparison below only uppercases the item text.
        For i = 0 To lastFolder

            _folderNames(i) = _folderNames(i).ToUpper

        Next

        Dim lastFile As Integer = fileCount - 1

        For i = 0 To lastFile

            _fileNames(i) = _fileNames(i).ToUpper

        Next

        Dim list As System.Windows.Forms.ListView
        list = TreeSearchEngine.ItemList

        If list.Items.Count = 0 Then
            Exit Sub
        End If

        Dim folderItem As System.Windows.Forms.ListViewItem
        Dim fileItem As System.Windows.Forms.ListViewItem

        list.BeginUpdate()

        For i = 0 To list.Items.Count - 1
            list.Items.Item(i).Selected = False
        Next

        If folderCount >= 1 Then
            For i = 0 To CInt(list.Tag) - 1

                folderItem = list.Items.Item(i)

                itemText = folderItem.Text.ToUpper

                For j = 0 To folderCount - 1

                    If itemText = _folderNames(j) Then
                        folderItem.Selected = True

                        ' A found name is replaced by the last one and the count shrinks, so each
                        ' name selects one item at most; e.g. names (A, B, C) with A found leave
                        ' (C, B).
                        _folderNames(j) = _folderNames(folderCount - 1)

                        folderCount = folderCount - 1
                        Exit For
                    End If

                Next
                folderItem = Nothing

                If folderCount <= 0 Then
                    Exit For
                End If

            Next

        End If

        If fileCount >= 1 Then
            For i = CInt(list.Tag) To list.Items.Count - 1

                fileItem = list.Items.Item(i)

                itemText = fileItem.Text.ToUpper

                For j = 0 To fileCount - 1

                    If itemText = _fileNames(j) Then
                        fileItem.Selected = True

                        _fileNames(j) = _fileNames(fileCount - 1)
                        fileCount = fileCount - 1
                        Exit For
                    End If

                Next
                fileItem = Nothing

                If fileCount <= 0 Then
                    Exit For
                End If
            Next

        End If

        list.EndUpdate()

        ' The first selected item is scrolled into view and focused, and focus moves to the list.
        If list.SelectedItems.Count > 0 Then
            EnsureItemVisible(list.SelectedItems.Item(0))
            list.SelectedItems.Item(0).Focused = True
            list.Select()
        End If

        list = Nothing
        _folderNames = Nothing
        _fileNames = Nothing
        IsFolderSelected = 0
        IsFileSelected = 0

    End Sub

    ''' <summary>
    ''' Appends one entry per pending folder (OpenStartChar, RangeEndChar, name, SeparatorChar),
    ''' then one per pending file with RangeStartChar instead, and finally rewrites the opening
    ''' character of the first and last appended entries.
    ''' </summary>
    Private Function BuildPathText(ByVal baseText As String) As String
        Dim i As Integer
        Dim startLength As Integer
        Dim lastStart As Integer
        Dim entryName As String
        Dim builder As New StringBuilder(baseText)

        startLength = builder.Length
        ' lastStart tracks where the latest entry began; it equals startLength only when a single
        ' entry was appended.
        lastStart = startLength

        If IsFolderSelected >= 1 Then
            For i = 0 To IsFolderSelected - 1
                entryName = _folderNames(i)
                lastStart = builder.Length
                builder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & entryName & NorveRaFormat.SeparatorChar)
            Next
        End If

        If IsFileSelected >= 1 Then
            For i = 0 To IsFileSelected - 1
                entryName = _fileNames(i)
                lastStart = builder.Length
                builder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & entryName & NorveRaFormat.SeparatorChar)
            Next
        End If

        ' A lone entry gets DashMarkerChar; otherwise the first gets OpenMarkerChar, the last
        ' CloseMarkerChar, and any between keep OpenStartChar. E.g. folders A and B append
        ' OpenMarker RangeEnd A Sep CloseMarker RangeEnd B Sep.
        If startLength = lastStart Then
            builder.Chars(startLength) = NorveRaFormat.DashMarkerChar
        Else
            builder.Chars(startLength) = NorveRaFormat.OpenMarkerChar
            builder.Chars(lastStart) = NorveRaFormat.CloseMarkerChar
        End If

        Return builder.ToString()
    End Function

End Class
