Option Strict On
Option Explicit On

Imports System.IO

Module TreeSearchEngine

    ''' <summary>
    ''' Pattern as typed. It is used as is for case-sensitive comparisons and Like tests;
    ''' UpperPattern holds the form used in every other case.
    ''' </summary>
    Public SearchPattern As String = ""
    ''' <summary>
    ''' Set to 1 by whichever matcher finds a hit. Every traversal loop checks it again after a
    ''' recursive call and unwinds at once, so callers reset it to 0 before a search.
    ''' </summary>
    Public SearchFound As Integer
    ''' <summary>
    ''' Controls whether a traversal inspects its start node. 1 checks it; 0 skips the first check
    ''' and then becomes 1; 2 makes the description and file searches start relative to the current
    ''' node, in the way each of them handles on entry.
    ''' </summary>
    Public NavigationState As Integer
    ''' <summary>
    ''' The tree node to select after a hit. For child and file targets it is the parent whose list
    ''' shows the matching items.
    ''' </summary>
    Public FoundNode As TreeNode
    ''' <summary>
    ''' Upper-cased pattern. For extension searches (SearchTarget 4) it is a dot followed by the
    ''' upper-cased extension, so 'txt' becomes '.TXT' and is tested with EndsWith.
    ''' </summary>
    Public UpperPattern As String
    ''' <summary>
    ''' With 1, description hits are walked forward in CheckNodeMatch and FindMatchOffset; any other
    ''' value walks backward. The value is also passed on to SelectNode and SelectNodeItem.
    ''' </summary>
    Public MatchKind As Integer
    ''' <summary>
    ''' Cached position in DataText of the terminator that CheckNodeMatch is working from. 0 means
    ''' none has been found yet, and -1 makes both node matchers return -1.
    ''' </summary>
    Public MatchOffset As Integer
    ''' <summary>
    ''' Copy of InitialPageIndex taken when a search starts. A value of 1 or more makes RunSearch
    ''' refresh the tree selection after a hit.
    ''' </summary>
    Public PageIndexSnapshot As Integer

    ''' <summary>
    ''' Sixteen ASCII hex digits followed by their sixteen full-width forms. Subtracting 16 from an
    ''' index of 16 or more gives the same digit value: the full-width A is at 26 and maps to 10.
    ''' </summary>
    Public Const HexDigitChars As String = "0123456789ABCDEF０１２３４５６７８９ＡＢＣＤＥＦ"

    ''' <summary>
    ''' What RunSearch and MatchAndShowNode test: 0 the tree node's own name, 1 its child folder
    ''' names, 2 its file names, 3 child folders and then files, 4 file extensions. 5 hands the
    ''' search over to Workspace.RunSearch.
    ''' </summary>
    Public SearchTarget As Integer = 5
    Public Const MaxFilterTerms As Integer = 3
    ''' <summary>
    ''' Bit 1 selects case-sensitive matching, bit 2 exact matching, and bit 4 keeps the extension
    ''' of file names when comparing. RunSearch copies these into CaseSensitive, ExactMatch and
    ''' StripExtension.
    ''' </summary>
    Public SearchFlags As Integer = 0
    Public InitialPageIndex As Integer = 0
    ''' <summary>
    ''' With 1, names are compared with SearchPattern as typed; with 0, upper-cased names are
    ''' compared with UpperPattern.
    ''' </summary>
    Public CaseSensitive As Integer = 0
    ''' <summary>
    ''' With 1, the whole name must equal the pattern; with 0, the pattern may appear anywhere in
    ''' the name.
    ''' </summary>
    Public ExactMatch As Integer = 0
    ''' <summary>
    ''' With 1, the text from the last dot of a file name is dropped before the name is compared.
    ''' </summary>
    Public StripExtension As Integer = 0
    ''' <summary>
    ''' 1 disables CheckNodeMatch and 2 disables CheckNodeFilterMatch, which limits a traversal to
    ''' files or to folder descriptions.
    ''' </summary>
    Public TraversalPhase As Integer = 0
    Public LastMatchIndex As Integer = 0
    ''' <summary>
    ''' End offset that CheckNodeFilterMatch uses for a node's file run when ComputeNodeOffset
    ''' returns -1.
    ''' </summary>
    Public FallbackOffset As Integer = 0
    ''' <summary>
    ''' Passed to FindWordMatch and FindPreviousWordMatch. With True, a description hit counts only
    ''' when it is bounded by separators, spaces, punctuation or symbols other than underscore.
    ''' </summary>
    Public MatchWholeWord As Boolean = False
    Public DisplayMode As Integer = 3
    Public SelectionMode As Integer = 0

    Public IsFiltered As Boolean = False
    ''' <summary>
    ''' 0 plain text, 1 icon codes, 2 Like pattern. It decides which input RunSearch requires and
    ''' which branch MatchAndShowNode and MatchesPattern take.
    ''' </summary>
    Public SearchMethod As Integer = 0
    ''' <summary>
    ''' Code characters of folder records for the chosen icon digits, built by ParseFilterIconCodes
    ''' as &amp;H60 plus the digit value.
    ''' </summary>
    Public LowerFlagChars As String = ""
    ''' <summary>
    ''' Code characters of file records for the chosen icon digits, built as &amp;H40 plus the digit
    ''' value.
    ''' </summary>
    Public UpperFlagChars As String = ""
    ''' <summary>
    ''' Only tested for emptiness here; RunSearch opens the options dialog when the input of the
    ''' chosen method is empty.
    ''' </summary>
    Public TextSearchInput As String = ""
    ''' <summary>
    ''' Distinct chosen icon digits in ASCII form and in hex order, as left by ParseFilterIconCodes.
    ''' An empty value disables icon searches.
    ''' </summary>
    Public IconCodeChars As String = ""
    ''' <summary>
    ''' Like pattern input. RunSearch treats an empty value as missing input when SearchMethod is 2.
    ''' </summary>
    Public LikePatternInput As String = ""
    Public PageTabs As TabControl
    ''' <summary>
    ''' Tree shown on the current page; searches start from its SelectedNode.
    ''' </summary>
    Public FolderTree As TreeView
    ''' <summary>
    ''' List of the selected node's contents. Its Tag holds the number of leading child-folder
    ''' items, so an item at or above that index is a file.
    ''' </summary>
    Public ItemList As ListView
    Public ViewState As PaneLayout
    ''' <summary>
    ''' ContentBox carries the caret saved in ViewMode 1, DetailBox the caret saved in ViewMode 2,
    ''' and CommandBox the caret on text pages, as CurrentHistoryEntry and NavigateToHistory use
    ''' them.
    ''' </summary>
    Public ContentBox As TextBox
    Public DetailBox As TextBox
    Public CommandBox As TextBox
    ''' <summary>
    ''' Pages below 3 show the tree and the list; pages 3 and above are text pages. Many methods
    ''' here branch on this split.
    ''' </summary>
    Public ActivePageIndex As Integer

    ''' <summary>
    ''' Raised to 1 by RunSearch only while it selects the found node itself.
    ''' </summary>
    Public SuppressSelectionEvents As Integer = 0
    ''' <summary>
    ''' Term list for extraction, in the form SplitFilterList reads. RunExtractionForEachTerm swaps
    ''' in one term at a time and restores the list afterwards.
    ''' </summary>
    Public CurrentFilterSpec As String = ""
    ''' <summary>
    ''' Which records an extraction term may mark: 0 any, 1 only files, 2 only folders. PruneNodes
    ''' also reads it when inverting.
    ''' </summary>
    Public IconFilterMode As Integer = 0
    ''' <summary>
    ''' Selects the matching pass in ExtractMatchingLines: 0 names, 1 extensions, 2 description
    ''' text, 3 icon digits.
    ''' </summary>
    Public ExtractPhase As Integer = 2
    ''' <summary>
    ''' Bit 1 keeps case when matching. Bit 2, and values of 4 or more, make a kept folder write all
    ''' of its files instead of only the matched ones.
    ''' </summary>
    Public ExtractOptions As Integer = 0
    ''' <summary>
    ''' 0 or 1 for a call that owns the whole extraction; -1 for an AND term whose result feeds the
    ''' next term, -2 for the last such term, -3 after such a term pruned everything; 9 when the
    ''' caller has already flagged TreeExporter.OutputBuilder.
    ''' </summary>
    Public ExtractStage As Integer = 0
    ''' <summary>
    ''' With 0, a name term cannot match in the extension part of a file name.
    ''' </summary>
    Public NoDotExtension As Integer = 0
    ''' <summary>
    ''' When nonzero, a name term matches only a whole folder component or a whole base file name.
    ''' </summary>
    Public NegateFilter As Integer = 0
    ''' <summary>
    ''' DataText saved when an extraction starts, because the extraction parses its own text into
    ''' DataText. Every exit path puts the saved text back.
    ''' </summary>
    Private SavedDataText As String
    ''' <summary>
    ''' When nonzero, PruneNodes keeps what did not match instead of what did.
    ''' </summary>
    Public InvertMatch As Integer = 0
    ''' <summary>
    ''' With 1, PruneNodes drops a folder that has no matches of its own, or reduces it to a path.
    ''' With 0 and IconFilterMode 1, its own record is kept as well.
    ''' </summary>
    Public KeepMatchesOnly As Integer = 1
    ''' <summary>
    ''' Which preset ApplyExtractMode marks: 0 described files, 1 described folders, 2 both, 3 all
    ''' files, 4 all files plus described folders.
    ''' </summary>
    Public ExtractMode As Integer = 0
    Public ExtractCount As Integer = 0
    Public ReplaceEnabled As Integer = 1
    Public LikeInput As String = ""
    ''' <summary>
    ''' 0 tests files and folders, 1 only files, 2 only folders. The value also becomes
    ''' IconFilterMode for the extraction run.
    ''' </summary>
    Public LikeKind As Integer = 0
    Public ChooseCount As Integer = 0
    Public OutputMode As Integer = 1
    ''' <summary>
    ''' Bit 1 makes Like matching case-sensitive; bit 2 keeps file extensions.
    ''' </summary>
    Public CompareFlags As Integer = 0
    ''' <summary>
    ''' With 1, the extraction result replaces the selected folder's subtree in the current data.
    ''' Any other value sends the result to a new window through shared memory.
    ''' </summary>
    Public RootPassMode As Integer = 1
    Public AddedCount As Integer = 0
    Public FoundTotal As Integer = 0
    Public ErrorCount As Integer = 0
    Public SkipCount As Integer = 0
    Public ViewKind As Integer = 3
    Public ColumnOffset As Integer = 0
    Public ItemBlockSize As Integer = 16
    Public ScrollPosition As Integer = 0
    Public PageSize As Integer = 16
    ''' <summary>
    ''' Jump command built by InsertNodeReference.
    ''' </summary>
    Public JumpCommandText As String = ""
    ''' <summary>
    ''' Icon group index of the last open command that was passed on to JumpToPath.
    ''' </summary>
    Public LastOpenIcon As Integer = 0
    ''' <summary>
    ''' Newest-first list of history entries, each ending in CRLF, in the four-field form made by
    ''' CurrentHistoryEntry.
    ''' </summary>
    Public NavigationHistory As String = ""
    ''' <summary>
    ''' Start of the entry GoBackInHistory will visit next; 0 while the top has not been left.
    ''' </summary>
    Public HistoryPosition As Integer = 0
    ''' <summary>
    ''' Start of the entry last reached by moving through the history. GoForwardInHistory moves to
    ''' the entry before it.
    ''' </summary>
    Public HistoryOffset As Integer = 0
    ''' <summary>
    ''' 0 means nothing to do; -1 and -2 name special targets; 1 or more means a launched window is
    ''' being looked for, and ActivateTargetWindow counts the value up while it waits.
    ''' </summary>
    Public PendingActivation As Integer = 0
    ''' <summary>
    ''' 0 only restores a minimized window; 1 to 8 place it in a half or a quarter of the primary
    ''' working area; 9 maximizes; 10 minimizes.
    ''' </summary>
    Public WindowCommand As Integer = 0
    ''' <summary>
    ''' For a positive PendingActivation this is an index into the list from
    ''' WindowApi.CollectWindows; for -2 it is a window handle.
    ''' </summary>
    Public TargetWindowHandle As Integer = 0
    ''' <summary>
    ''' Length of the window list before the launch, used to tell when a new window has appeared.
    ''' </summary>
    Public WindowListCount As Integer = 0
    ''' <summary>
    ''' Set by SaveCaretPosition, which first moves the old value to PreviousCaretPosition.
    ''' </summary>
    Public CaretPosition As Integer
    Public PreviousCaretPosition As Integer

    ''' <summary>
    ''' Searches description text and file descriptions forward from node. For each node it checks
    ''' the description, then the files, then the children, then moves to the next sibling, climbing
    ''' to parents when a level runs out. Each check selects its own hit and sets SearchFound.
    ''' return_node is used only for climbing; siblings share a parent, so it need not follow
    ''' sideways moves.
    ''' </summary>
    Public Sub SearchNextNode(ByVal node As TreeNode)

        Dim return_node As TreeNode

        return_node = node

        ' State 2 means node itself has already been handled, so the walk starts at its first
        ' child, or at its next sibling when it has no children.
        If (NavigationState = 2) Then

            If (node.FirstNode Is Nothing) Then

                node = node.NextNode
            Else

                node = node.FirstNode

                NavigationState = 1

                return_node = node
            End If
        End If

        ' With state 1 the node's own description is checked. With 0 it is skipped once, and only
        ' the node's files and children are searched.
        Do
            If NavigationState <> 2 Then

                If NavigationState = 1 Then

                    If (CheckNodeMatch(node) = 1) Then Exit Do
                End If

                ' A hit in a file description selects the list item through CheckNodeFilterMatch
                ' and ends the walk.
                If (CheckNodeFilterMatch(node) = 1) Then Exit Do

                If (node.FirstNode IsNot Nothing) Then

                    SearchChildrenForward(node.FirstNode)

                    If (SearchFound = 1) Then Exit Do
                End If

                node = node.NextNode
            End If

            ' After the first pass, every further node is checked in full.
            NavigationState = 1

            ' When a level runs out, climb until an ancestor has a next sibling. Leaving the root
            ' ends the walk without a hit.
            While node Is Nothing

                return_node = return_node.Parent

                If return_node Is Nothing Then Exit Do

                node = return_node.NextNode
            End While
        Loop
    End Sub

    ''' <summary>
    ''' Searches node and each later sibling in preorder, using the same per-node order as
    ''' SearchNextNode. The loop condition itself checks the description.
    ''' </summary>
    Private Sub SearchChildrenForward(ByVal node As TreeNode)

        Do While CheckNodeMatch(node) <> 1

            If CheckNodeFilterMatch(node) = 1 Then Exit Do

            If node.FirstNode IsNot Nothing Then

                SearchChildrenForward(node.FirstNode)

                If SearchFound = 1 Then Exit Do
            End If

            node = node.NextNode

            If node Is Nothing Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Mirror of SearchNextNode. It walks backward, so a node's children come first (deepest last
    ''' child first), then its files, then its own description, before the previous sibling. On
    ''' climbing, the parent's files and description are checked on the way up, because in this
    ''' reverse order they come after all of its children.
    ''' </summary>
    Public Sub SearchPreviousNode(ByVal node As TreeNode)

        Dim return_node As TreeNode

        return_node = node

        ' With state 2, the current node's description is the first thing checked.
        If NavigationState = 2 Then

            If CheckNodeMatch(node) = 1 Then Exit Sub
        End If

        Do
            If NavigationState = 1 Then

                SearchChildrenBackward(node)

                If SearchFound = 1 Then Exit Do
            End If

            NavigationState = 1

            node = node.PrevNode

            ' Climbing visits the parent itself, files first and then description, before moving
            ' to the parent's previous sibling.
            While node Is Nothing

                return_node = return_node.Parent

                If return_node Is Nothing Then Exit Do

                If (CheckNodeFilterMatch(return_node) = 1) Then Exit Do

                If (CheckNodeMatch(return_node) = 1) Then Exit Do

                node = return_node.PrevNode
            End While
        Loop
    End Sub

    ''' <summary>
    ''' For node and each earlier sibling: the subtree of its last child first, then its files, then
    ''' its description.
    ''' </summary>
    Private Sub SearchChildrenBackward(ByVal node As TreeNode)

        Do
            If node.LastNode IsNot Nothing Then

                SearchChildrenBackward(node.LastNode)

                If SearchFound = 1 Then Exit Do
            End If

            If CheckNodeFilterMatch(node) = 1 Then Exit Do

            If CheckNodeMatch(node) = 1 Then Exit Do

            node = node.PrevNode

            If node Is Nothing Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Forward search in the order description, children, files, so a node's files are checked only
    ''' after its whole subtree. That is why climbing checks the parent's files: they are the next
    ''' thing after its last child.
    ''' </summary>
    Public Sub SearchFollowingNodes(ByVal node As TreeNode)

        Dim return_node As TreeNode

        return_node = node

        ' State 2 moves to the next sibling. With no next sibling the state stays 2, so the first
        ' pass does no checks and the walk climbs at once.
        If NavigationState = 2 Then

            If (node.NextNode IsNot Nothing) Then

                node = node.NextNode
                NavigationState = 1
            End If
        End If

        Do
            If NavigationState <> 2 Then

                If NavigationState = 1 Then

                    If (CheckNodeMatch(node) = 1) Then Exit Do
                End If

                If node.FirstNode IsNot Nothing Then

                    SearchFollowingChildren(node.FirstNode)

                    If SearchFound = 1 Then Exit Do
                End If

                If (CheckNodeFilterMatch(node) = 1) Then Exit Do
            End If

            NavigationState = 1

            node = node.NextNode

            While node Is Nothing

                return_node = return_node.Parent

                If return_node Is Nothing Then Exit Do

                ' In this order, the parent's files come right after its last child.
                If CheckNodeFilterMatch(return_node) = 1 Then Exit Do

                node = return_node.NextNode
            End While
        Loop
    End Sub

    ''' <summary>
    ''' Searches node and each later sibling: description, then children, then files.
    ''' </summary>
    Private Sub SearchFollowingChildren(ByVal node As TreeNode)

        Dim end_node As TreeNode
        end_node = node

        Do
            If CheckNodeMatch(node) = 1 Then Exit Sub

            If node.GetNodeCount(False) > 0 Then

                SearchFollowingChildren(node.FirstNode)

                If SearchFound = 1 Then Exit Sub
            End If

            If CheckNodeFilterMatch(node) = 1 Then Exit Sub

            node = node.NextNode

            If node Is Nothing Then Exit Do

        Loop

        CheckNodeFilterMatch(end_node)

    End Sub

    ''' <summary>
    ''' Reverse of SearchFollowingNodes: for each node, its files come first, then its children from
    ''' last to first, then its description. On climbing, the parent's description is checked and
    ''' NavigationState is set to 0. That keeps the next pass from searching the parent's files and
    ''' children again before it moves to the parent's previous sibling.
    ''' </summary>
    Public Sub SearchPreviousNodes(ByVal node As TreeNode)

        Dim return_node As TreeNode
        return_node = node

        ' State 2 starts at node's last child. A node without children has only its own
        ' description left to check.
        If NavigationState = 2 Then

            If node.LastNode Is Nothing Then

                If CheckNodeMatch(node) = 1 Then Exit Sub
            Else

                node = node.LastNode
                NavigationState = 1
            End If
        End If

        Do

            ' return_node remembers the node whose parent is climbed to when the previous siblings
            ' run out.
            return_node = node

            If NavigationState = 1 Then

                SearchPreviousChildren(node)
                If SearchFound = 1 Then Exit Sub
            End If

            NavigationState = 1
            node = node.PrevNode

            If node Is Nothing Then

                node = return_node.Parent

                If node Is Nothing Then Exit Do

                If CheckNodeMatch(node) = 1 Then Exit Do

                ' The parent's subtree has been covered; state 0 skips it and moves on to the
                ' parent's previous sibling.
                NavigationState = 0

            End If
        Loop
    End Sub

    ''' <summary>
    ''' For node and each earlier sibling: files, then the last child's subtree, then the
    ''' description.
    ''' </summary>
    Private Sub SearchPreviousChildren(ByVal node As TreeNode)

        Do

            If CheckNodeFilterMatch(node) = 1 Then Exit Sub

            If node.LastNode IsNot Nothing Then

                SearchPreviousChildren(node.LastNode)

                If SearchFound = 1 Then Exit Sub
            End If

            If CheckNodeMatch(node) = 1 Then Exit Sub

            node = node.PrevNode

            If node Is Nothing Then Exit Do

        Loop
    End Sub

    ''' <summary>
    ''' Preorder walk that applies MatchAndShowNode, the name or icon test used by RunSearch, from
    ''' node to the end of the tree. The start node is tested only with state 1; otherwise it is
    ''' skipped and the state set to 1, which is how a forward search avoids matching the current
    ''' selection again. After node's subtree and later siblings, the walk climbs to the first
    ''' ancestor that has a next sibling and continues there; reaching the root's parent returns.
    ''' </summary>
    Public Sub SearchAllNodesForward(ByVal node As TreeNode)

        Dim end_node As TreeNode

        end_node = node

        Do
            ' end_node keeps this pass's node so that the climb starts from its parent.
            end_node = node

            If NavigationState = 1 Then

                If (MatchAndShowNode(node) = 1) Then Exit Do

            Else

                NavigationState = 1
            End If

            If node.GetNodeCount(False) > 0 Then

                SearchSubtreeForward(node.Nodes(0))

                If SearchFound = 1 Then Exit Do

            End If

            ' Later siblings are covered here with their whole subtrees. The Exit Do inside this
            ' While leaves the outer Do.
            node = node.NextNode
            While node IsNot Nothing

                SearchSubtreeForward(node)

                If SearchFound = 1 Then Exit Do

                node = node.NextNode
            End While

            ' Climb until an ancestor with a next sibling is found; that sibling becomes the next
            ' node the outer loop tests.
            Do
                node = end_node.Parent
                end_node = node
                If node Is Nothing Then Exit Sub

                node = node.NextNode

                If node IsNot Nothing Then Exit Do

            Loop
        Loop
    End Sub

    ''' <summary>
    ''' Tests node, then its subtree, then each later sibling with its subtree.
    ''' </summary>
    Private Sub SearchSubtreeForward(ByVal node As TreeNode)

        Do While MatchAndShowNode(node) <> 1

            If node.GetNodeCount(False) > 0 Then

                SearchSubtreeForward(node.FirstNode)

                If SearchFound = 1 Then Exit Do

            End If

            node = node.NextNode
            If node Is Nothing Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Reverse preorder with MatchAndShowNode. From node it tests the previous siblings' subtrees,
    ''' deepest and last first, then the parent, and so on up to the root. As in the forward walk,
    ''' the start node is skipped unless NavigationState is 1.
    ''' </summary>
    Public Sub SearchAllNodesBackward(ByVal node As TreeNode)

        Dim end_node As TreeNode

        end_node = node

        Do

            end_node = node

            If NavigationState = 1 Then

                If MatchAndShowNode(node) = 1 Then Exit Do
            Else

                NavigationState = 1
            End If

            ' SearchSubtreeBackward handles this sibling and every earlier one.
            node = node.PrevNode
            If node IsNot Nothing Then

                SearchSubtreeBackward(node)
                If SearchFound = 1 Then Exit Do
            End If

            ' After all earlier siblings, the parent is next in reverse preorder.
            node = end_node.Parent

            If node Is Nothing Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' For node and each earlier sibling: its children from the last one, then the node itself.
    ''' </summary>
    Private Sub SearchSubtreeBackward(ByVal node As TreeNode)

        Do

            Dim child_node_count As Integer
            child_node_count = node.GetNodeCount(False)

            If child_node_count > 0 Then

                SearchSubtreeBackward(node.LastNode)

                If SearchFound = 1 Then Exit Do
            End If

            If MatchAndShowNode(node) = 1 Then Exit Do

            node = node.PrevNode

            If node Is Nothing Then Exit Do

        Loop
    End Sub

    ''' <summary>
    ''' Tests one tree node against the search and shows it on a hit. For SearchTarget 0 it only
    ''' focuses the tree; for other targets it rebuilds ItemList with the node's child folders, then
    ''' its file records, and selects the matching items. Text and Like searches use MatchesNodeName
    ''' and MatchesPattern; icon searches compare record code characters with LowerFlagChars and
    ''' UpperFlagChars. Returns 1 and sets SearchFound and FoundNode on a hit, 0 otherwise.
    ''' </summary>
    Public Function MatchAndShowNode(ByVal n As TreeNode) As Integer

        Dim lview As ListView
        Dim n2 As TreeNode
        Dim lvi As ListViewItem
        Dim lvi2 As ListViewItem
        Dim img_idx, k, n2_idx, child_n_str_idx, no_flags_pos As Integer
        Dim s As String

        If (SearchMethod <> 1) Then

            ' Target 0 tests only this node's own name and leaves the list alone.
            If (SearchTarget = 0) Then

                If MatchesNodeName(n.Text) = 1 Then

                    SearchFound = 1
                    FoundNode = n

                    FolderTree.Select()

                    Return 1
                End If

                Return 0
            End If

            ' Targets 1 and 3 test child folder names, and FoundNode is the parent whose list will
            ' show them. Target 3 with no folder hit goes on to test files.
            If ((SearchTarget = 1) OrElse (SearchTarget = 3)) Then

                For Each n2 In n.Nodes

                    If MatchesNodeName(n2.Text) = 1 Then

                        SearchFound = 1
                        FoundNode = n
                        Exit For
                    End If
                Next

                ' The list is filled for the whole node, and its items are selected there by the
                ' same tests.
                If SearchFound = 1 Then GoTo Lbl_Get_Cur_Page_Edt_Info

                If (SearchTarget = 1) Then Return 0
            End If

            ' Reading starts at HitCount, the offset of the node's first file record; a value of 0
            ' or less means the node has no files.
            NorveRaFormat.CursorPos = CType(n.Tag, NodeTag).HitCount

            If NorveRaFormat.CursorPos <= 0 Then Return 0

            ' Extension search compares the end of each file name with UpperPattern, which starts
            ' with a dot. So 'a.TXT' matches the pattern 'txt' but 'atxt' does not.
            If SearchTarget = 4 Then

                Do
                    s = NorveRaFormat.ReadFieldToken()

                    ' Any read error counts as no match.
                    If NorveRaFormat.StatusCode <> 0 Then Return 0

                    If NorveRaFormat.ExtractNodeName(s).ToUpper().EndsWith(UpperPattern) Then

                        SearchFound = 1
                        FoundNode = n
                        Exit Do
                    End If

                    ' More file records follow only while the token starts with OpenStartChar or
                    ' OpenMarkerChar; any other start ends this node's files.
                    If (s.Chars(0) <> NorveRaFormat.OpenStartChar) AndAlso (s.Chars(0) <> NorveRaFormat.OpenMarkerChar) Then Return 0
                Loop
            Else

                Do
                    s = NorveRaFormat.ReadFieldToken()

                    If NorveRaFormat.StatusCode <> 0 Then Return 0

                    If (MatchesPattern(NorveRaFormat.ExtractNodeName(s), StripExtension) = 1) Then

                        SearchFound = 1
                        FoundNode = n
                        Exit Do
                    End If

                    If (s.Chars(0) <> NorveRaFormat.OpenStartChar) AndAlso (s.Chars(0) <> NorveRaFormat.OpenMarkerChar) Then Return 0
                Loop
            End If
        Else

            ' Without chosen icon digits nothing can match.
            If IconCodeChars.Length = 0 Then Return 0

            If (SearchTarget = 0) Then

                ' HasIconFlag mode 0 checks the node's own code character.
                If HasIconFlag(n, 0) Then

                    SearchFound = 1
                    FoundNode = n

                    FolderTree.Select()

                    Return 1
                End If

                Return 0
            End If

            If ((SearchTarget = 1) OrElse (SearchTarget = 3)) Then

                For Each n2 In n.Nodes

                    If HasIconFlag(n2, 0) Then

                        SearchFound = 1
                        FoundNode = n
                        Exit For
                    End If
                Next

                If SearchFound = 1 Then GoTo Lbl_Get_Cur_Page_Edt_Info

                If (SearchTarget = 1) Then Return 0
            End If

            ' Icon searches have no extension form.
            If SearchTarget = 4 Then Return 0

            ' Mode 1 looks through the node's file records.
            If HasIconFlag(n, 1) Then

                SearchFound = 1
                FoundNode = n
            Else

                Return 0
            End If
        End If

' Shared display path for every hit except SearchTarget 0.
Lbl_Get_Cur_Page_Edt_Info:

        Dim cur_page_edt_info As NodeTag = CType(n.Tag, NodeTag)

        Utilities.Workspace.ShowRecordDetails(cur_page_edt_info)

        ' FolderTree.Tag keeps the record offset of the node whose contents the list shows.
        FolderTree.Tag = cur_page_edt_info.Index

        lview = ItemList

        lview.Select()
        lview.BeginUpdate()
        lview.Items.Clear()
        ' ItemList.Tag holds the number of child-folder items, which are added first. Items at
        ' that index and beyond are file records, and RunSearch, OpenObjectOrRun and
        ' RunSelectedFile rely on this split.
        ItemList.Tag = n.GetNodeCount(False)

        For Each n2 In n.Nodes

            lvi = lview.Items.Add(n2.Text)

            n2_idx = CType(n2.Tag, NodeTag).Index

            lvi.Tag = n2_idx

            ' With extended ranges, the low bits of the code character pick an icon group; each
            ' group spans ImageStride images.
            If NorveRaFormat.UseExtendedRanges Then
                img_idx = (AscW(NorveRaFormat.DataText.Chars(n2_idx + 1)) And NorveRaFormat.LowNibbleMask)
            Else

                img_idx = 0
            End If

            ' The name starts right after the marker and code characters, so k is the character
            ' after the name: for a record at 100 named 'abc', k is 105. A separator there means
            ' the folder has no description; otherwise the description starts at k + 1.
            k = (n2_idx + 2 + n2.Text.Length)

            If NorveRaFormat.DataText.Chars(k) = NorveRaFormat.SeparatorChar Then

                ' Image offsets within a group: 0 folder, 4 described folder, 2 file, 6 described
                ' file.
                lvi.ImageIndex = 0 + (img_idx * NorveRaFormat.ImageStride)
                lvi.SubItems.Add("")

            Else

                lvi.ImageIndex = 4 + (img_idx * NorveRaFormat.ImageStride)
                s = Utilities.Workspace.ReadSummary(k + 1)

                ' A described record with an empty summary shows a fixed placeholder text instead.
                If s.Length > 0 Then

                    lvi.SubItems.Add(s)
                Else

                    lvi.SubItems.Add("概略なし")
                End If
            End If

            ' Child folders are selected only for the targets that test them.
            If (SearchTarget = 1) OrElse (SearchTarget = 3) Then

                If (SearchMethod <> 1) Then

                    lvi.Selected = (MatchesNodeName(n2.Text) = 1)
                Else

                    lvi.Selected = (LowerFlagChars.IndexOf(NorveRaFormat.DataText.Chars(n2_idx + 1)) >= 0)
                End If
            End If

        Next

        ' File records run from the node's HitCount.
        child_n_str_idx = CType(n.Tag, NodeTag).HitCount

        If child_n_str_idx > 0 Then

            Do

                ' k keeps this record's start for the tag, image and end checks, even if the read
                ' moves child_n_str_idx on.
                k = child_n_str_idx

                If NorveRaFormat.UseExtendedRanges Then
                    img_idx = (AscW(NorveRaFormat.DataText.Chars(child_n_str_idx + 1)) And NorveRaFormat.LowNibbleMask)
                Else

                    img_idx = 0
                End If

                s = NorveRaFormat.ReadNodeEntryNoTerm(child_n_str_idx)
                ' The text read holds the name and, after TerminatorChar, the description; it is
                ' cut at the terminator to leave the name.
                no_flags_pos = s.IndexOf(NorveRaFormat.TerminatorChar)

                If no_flags_pos <> -1 Then s = s.Substring(0, no_flags_pos)

                lvi2 = lview.Items.Add(s)

                lvi2.Tag = k

                If no_flags_pos = -1 Then

                    lvi2.ImageIndex = 2 + (img_idx * NorveRaFormat.ImageStride)
                    lvi2.SubItems.Add("")
                Else

                    lvi2.ImageIndex = 6 + (img_idx * NorveRaFormat.ImageStride)
                    ' The description starts after marker, code, name and terminator: a record at
                    ' 200 named 'x.txt' has its terminator at 207 and its description at 208.
                    s = Utilities.Workspace.ReadSummary(k + 3 + no_flags_pos)

                    If s.Length > 0 Then

                        lvi2.SubItems.Add(s)
                    Else

                        lvi2.SubItems.Add("概略なし")
                    End If
                End If

                ' Files are selected by the test of the current target; target 1 selects none.
                If SearchMethod <> 1 Then

                    If SearchTarget = 4 Then

                        lvi2.Selected = lvi2.Text.ToUpper().EndsWith(UpperPattern)
                    Else

                        If SearchTarget <> 1 Then

                            lvi2.Selected = (MatchesPattern(lvi2.Text, StripExtension) = 1)
                        End If
                    End If
                Else

                    If (SearchTarget = 2) OrElse (SearchTarget = 3) Then

                        lvi2.Selected = (UpperFlagChars.IndexOf(NorveRaFormat.DataText.Chars(k + 1)) >= 0)
                    End If
                End If

                ' CloseMarkerChar ends a run of several file records and DashMarkerChar marks a
                ' single record, so either one ends the node's files.
                If (NorveRaFormat.DataText.Chars(k) = NorveRaFormat.CloseMarkerChar) OrElse (NorveRaFormat.DataText.Chars(k) = NorveRaFormat.DashMarkerChar) Then

                    Exit Do
                End If

                If child_n_str_idx = 0 Then Exit Do

            Loop
        End If

        lview.EndUpdate()
        Utilities.FitListColumn(lview)

        If (lview.SelectedItems.Count > 0) Then

            EnsureItemVisible(lview.SelectedItems(0))
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Mode 0 tests the node's own folder code against LowerFlagChars. Any other mode walks the
    ''' node's file records from HitCount, testing each code against UpperFlagChars, and stops after
    ''' the record marked CloseMarkerChar or DashMarkerChar.
    ''' </summary>
    Private Function HasIconFlag(ByVal n As TreeNode, ByVal mode As Integer) As Boolean

        Dim n_idx As Integer

        If mode = 0 Then

            Return (LowerFlagChars.IndexOf(NorveRaFormat.DataText.Chars(CType(n.Tag, NodeTag).Index + 1)) >= 0)

        Else

            n_idx = CType(n.Tag, NodeTag).HitCount

            If n_idx <= 0 Then

                Return False
            End If

            Do

                If (UpperFlagChars.IndexOf(NorveRaFormat.DataText.Chars(n_idx + 1)) >= 0) Then

                    Return True

                ElseIf (NorveRaFormat.DataText.Chars(n_idx) = NorveRaFormat.CloseMarkerChar) OrElse (NorveRaFormat.DataText.Chars(n_idx) = NorveRaFormat.DashMarkerChar) Then

                    Return False

                Else

                    ' The next record starts right after the separator that ends this one. The
                    ' search starts at n_idx + 3 to skip this record's marker and code; a result
                    ' at or past DataLength means the data has run out.
                    n_idx = (NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, n_idx + 3) + 1)

                    If (n_idx <= 0) OrElse (n_idx >= NorveRaFormat.DataLength) Then Return False

                End If
            Loop

        End If

    End Function

    ''' <summary>
    ''' Turns typed icon digits into the three lookup strings used by icon searches. Each ASCII or
    ''' full-width hex digit is folded to its value j, duplicates are dropped, and the folder and
    ''' file code characters &amp;H60 + j and &amp;H40 + j are collected. IconCodeChars is then
    ''' rewritten in hex order. Example: 'b3ｂ' gives the digits B and 3, folder codes &amp;H6B and
    ''' &amp;H63, file codes &amp;H4B and &amp;H43, and IconCodeChars '3B'.
    ''' </summary>
    Public Sub ParseFilterIconCodes(ByVal codes As String)

        IconCodeChars = ""
        LowerFlagChars = ""
        UpperFlagChars = ""

        ' Empty input, or data without extended ranges, leaves all three strings empty, which
        ' disables icon searches.
        If (codes.Length <> 0) AndAlso NorveRaFormat.UseExtendedRanges Then
        Else

            Return
        End If

        ' Upper-casing lets lower-case digits, including full-width ones, match the table.
        codes = codes.ToUpper()

        Dim s_in As String = ""
        Dim i, j As Integer
        Dim ch As Char

        For i = 0 To codes.Length - 1

            ch = codes.Chars(i)
            j = HexDigitChars.IndexOf(ch)

            ' Full-width digits sit 16 places after their ASCII forms.
            If j >= 16 Then

                j = j - 16
                ch = HexDigitChars.Chars(j)
            End If

            ' Characters that are not hex digits are ignored.
            If (j >= 0) AndAlso (IconCodeChars.IndexOf(ch) = -1) Then

                IconCodeChars &= ch

                LowerFlagChars &= ChrW(&H60 + j)
                UpperFlagChars &= ChrW(&H40 + j)
            End If
        Next

        If IconCodeChars.Length = 0 Then Return

        ' Only IconCodeChars is reordered. The code strings keep input order, which does not
        ' matter because they are only searched with IndexOf.
        For i = 0 To 15

            If IconCodeChars.IndexOf(HexDigitChars.Chars(i)) >= 0 Then

                s_in &= HexDigitChars.Chars(i)
            End If
        Next

        IconCodeChars = s_in
    End Sub

    ''' <summary>
    ''' Compares one name with the search pattern according to SearchMethod: Like for 2, otherwise
    ''' equality when ExactMatch is 1 or containment when it is not. Each comparison is either
    ''' case-sensitive with SearchPattern or on upper-cased text with UpperPattern. down_token 1
    ''' removes the extension first. Returns 1 on a match, 0 otherwise.
    ''' </summary>
    Private Function MatchesPattern(ByVal name As String, ByVal down_token As Integer) As Integer

        Dim pos As Integer

        ' The extension is removed only if its dot is past the first character, so '.profile'
        ' stays whole and 'a.b.txt' becomes 'a.b'.
        If (down_token = 1) Then

            pos = name.LastIndexOf("."c)

            If pos > 0 Then name = name.Substring(0, pos)
        End If

        If (SearchMethod = 2) Then

            ' A pattern that Like rejects is treated as no match; RunSearch has already tested the
            ' pattern once.
            Try

                If (CaseSensitive = 1) Then

                    If (name Like SearchPattern) Then

                        Return 1
                    End If

                ElseIf (name.ToUpper Like UpperPattern) Then

                    Return 1
                End If
            Catch ex As Exception

                Return 0
            End Try


        ElseIf (ExactMatch = 1) Then

            If (CaseSensitive = 1) Then

                If (name = SearchPattern) Then

                    Return 1
                End If

            ElseIf (name.ToUpper = UpperPattern) Then

                Return 1
            End If

        Else

            ' Containment: when case is ignored, the pattern 'OR' matches 'Report.doc'.
            If (CaseSensitive = 1) Then

                If (name.IndexOf(SearchPattern) >= 0) Then

                    Return 1
                End If

            ElseIf (name.ToUpper.IndexOf(UpperPattern) >= 0) Then

                Return 1
            End If

        End If

        Return 0
    End Function

    ''' <summary>
    ''' Matches a tree node text by its last path component only, so 'C:\Work\Docs' is tested as
    ''' 'Docs'. Text without a directory separator, or ending with one as a drive root does, is
    ''' tested whole. Extensions are never stripped here.
    ''' </summary>
    Private Function MatchesNodeName(ByVal s As String) As Integer

        Dim pos2 As Integer
        Dim flag As Integer

        pos2 = s.LastIndexOf(NorveRaFormat.DirectorySeparator)

        If (pos2 < 0) OrElse (pos2 >= s.Length - 1) Then

            flag = 0
        Else

            flag = 1
        End If

        If flag <> 0 Then

            Return MatchesPattern(s.Substring(pos2 + 1), 0)
        Else

            Return MatchesPattern(s, 0)
        End If
    End Function

    ''' <summary>
    ''' Builds a not-found message from the search target, the method and f_idx. f_idx is 1 for
    ''' next, 2 for previous, 3 for from the top, and any other value for the current list; it also
    ''' picks the dialog caption.
    ''' </summary>
    Public Sub ShowNotFoundMessage(ByVal f_idx As Integer)

        Dim messageText As String = Nothing
        Dim dialogCaption As String
        Dim quotedPattern As String

        If (SearchTarget = 0) Then

            messageText = "ツリー側フォルダ"
        ElseIf (SearchTarget = 1) Then

            messageText = "フォルダ"
        ElseIf (SearchTarget = 2) Then

            messageText = "ファイル"
        End If

        If (SearchTarget = 3) Then

            messageText = "フォルダとファイル"
        ElseIf (SearchTarget = 4) Then

            messageText = "拡張子"
        End If

        ' Text searches quote SearchPattern and say whether it was contained or matched. Icon
        ' searches quote IconCodeChars. Any other method is a Like search.
        If SearchMethod = 0 Then

            quotedPattern = "'" & SearchPattern & "'"

            If (SearchTarget = 4) Then

                messageText = messageText & quotedPattern & "のファイル"
            ElseIf (ExactMatch = 0) Then

                messageText = quotedPattern & "を含む" & messageText
            Else

                messageText = quotedPattern & "と一致する" & messageText
            End If

        ElseIf (SearchMethod = 1) Then

            messageText = "'" & IconCodeChars & "'のアイコンを持つ" & messageText
        Else

            messageText = "'" & SearchPattern & "'を引数にしたLike演算が真になる" & messageText
        End If

        messageText &= "は" & ChrW(13) & ChrW(10)

        If (f_idx = 1) Then

            messageText &= "現在のノードより後のツリー"
            dialogCaption = "次を検索"
        ElseIf (f_idx = 2) Then

            messageText &= "現在のノードより前のツリー"
            dialogCaption = "前を検索"
        ElseIf (f_idx = 3) Then

            messageText &= "このページの全ツリー"
            dialogCaption = "先頭から検索"
        Else

            messageText &= "現在のリスト"
            dialogCaption = "現在のリストを検索"
        End If

        MsgBox(messageText & "内で検出されませんでした。", MsgBoxStyle.Information, dialogCaption)
    End Sub


    ''' <summary>
    ''' Entry point for a tree search. It validates the input of the chosen method, derives the
    ''' matching fields from SearchFlags, and runs one of four searches from the selected tree node
    ''' according to f_mode: 3 from the top, 1 next, 2 previous, any other value the current list
    ''' only. On a hit, the found node is made visible and selected. For targets other than 0, the
    ''' list built by MatchAndShowNode is kept and its first selected item brought into view.
    ''' </summary>
    Public Sub RunSearch(ByVal f_mode As Integer)

        Dim flag As Integer

        ' Missing input for the current method opens the options dialog instead of searching.
        If (SearchMethod = 0 AndAlso TextSearchInput.Length = 0) OrElse (SearchMethod = 1 AndAlso IconCodeChars.Length = 0) OrElse (SearchMethod = 2 AndAlso LikePatternInput.Length = 0) Then

            flag = 1
        Else

            flag = 0
        End If

        Dim find_flag As Boolean

        If flag <> 0 Then

            Utilities.Workspace.ShowOptionsClicked(Nothing, Nothing)
        Else

            If (SearchMethod = 2) Then

                Try

                    ' Like throws on a malformed pattern, and only that matters here; the result
                    ' of the test is not used.
                    find_flag = "abc" Like SearchPattern

                Catch ex As Exception

                    Utilities.ShowWarning("入力した文字列はLike演算の正しいパターンでありません。", "Like演算の引数")

                    Exit Sub
                End Try
            End If

            NorveRaFormat.StatusCode = 0
            PageIndexSnapshot = InitialPageIndex

            ' Extension searches set only UpperPattern; the case, exact and extension fields keep
            ' their previous values.
            If (SearchTarget = 4) Then

                UpperPattern = "." & SearchPattern.ToUpper()
            Else

                ' When CaseSensitive is 1, MatchesPattern compares with SearchPattern rather than
                ' UpperPattern.
                If ((SearchFlags And 1) = 0) Then

                    UpperPattern = SearchPattern.ToUpper
                    CaseSensitive = 0
                Else

                    CaseSensitive = 1
                End If

                If ((SearchFlags And 2) = 0) Then

                    ExactMatch = 0
                Else

                    ExactMatch = 1
                End If

                ' Bit 4 clear means extensions are removed before comparing.
                If ((SearchFlags And 4) = 0) Then

                    StripExtension = 1
                Else

                    StripExtension = 0
                End If

                ' Target 5 is handled entirely by Workspace.RunSearch once the flags are set.
                If (SearchTarget = 5) Then

                    Utilities.Workspace.RunSearch(f_mode)
                    Exit Sub
                End If
            End If

            ' Only tree pages with a selected node can be searched here.
            If (ActivePageIndex < 3) AndAlso (FolderTree.SelectedNode IsNot Nothing) Then
            Else

                Exit Sub
            End If

            FolderTree.Select()
            Utilities.Workspace.Cursor = Cursors.WaitCursor

            Dim tree_page As TreeView

            tree_page = FolderTree

            Dim n_start As TreeNode

            n_start = tree_page.SelectedNode

            If n_start IsNot Nothing Then

                ' Every search starts with no hit and with NavigationState 0, so next and previous
                ' searches skip the selected node.
                SearchFound = 0
                NavigationState = 0
                FoundNode = Nothing

                ' When searching from the top, state 1 makes the root itself eligible.
                If (f_mode = 3) Then

                    NavigationState = 1
                    SearchAllNodesForward(tree_page.Nodes(0))
                ElseIf (f_mode = 1) Then

                    SearchAllNodesForward(n_start)
                ElseIf (f_mode = 2) Then

                    SearchAllNodesBackward(n_start)
                Else

                    ' A list search is pointless for target 0, for an empty list, or for file and
                    ' extension targets when the list holds only folders (Items.Count equals the
                    ' folder count in Tag).
                    find_flag = (SearchTarget = 0) OrElse (ItemList.Items.Count = 0)

                    If find_flag OrElse ((SearchTarget = 2 OrElse SearchTarget = 4) AndAlso (ItemList.Items.Count = CInt(ItemList.Tag))) Then

                        find_flag = True
                    Else

                        find_flag = False
                    End If

                    If find_flag Then

                        SearchFound = 0
                    Else

                        ' Rebuilding the list for the selected node selects the matching items in
                        ' it.
                        SearchFound = MatchAndShowNode(n_start)
                    End If
                End If

                If SearchFound = 0 Then

                    ShowNotFoundMessage(f_mode)
                Else

                    ' BeginUpdate holds back tree repainting until the selection changes are done.
                    tree_page.BeginUpdate()
                    FoundNode.EnsureVisible()

                    If (SearchTarget <> 0) Then

                        ' For list targets the node is selected with SuppressSelectionEvents
                        ' raised, and the details and the list-selection handler are then called
                        ' directly.
                        SuppressSelectionEvents = 1
                        tree_page.SelectedNode = FoundNode
                        Utilities.Workspace.ShowRecordDetails(CType(FolderTree.SelectedNode.Tag, NodeTag))
                        Utilities.Workspace.OnListSelectionChanged(Nothing, Nothing)
                        SuppressSelectionEvents = 0

                        If (ItemList.SelectedItems.Count > 0) Then

                            EnsureItemVisible(ItemList.SelectedItems(0))
                            ItemList.SelectedItems(0).Focused = True
                        End If
                    Else

                        tree_page.SelectedNode = FoundNode
                    End If

                    If PageIndexSnapshot >= 1 Then Utilities.Workspace.RefreshTreeSelection(Nothing, Nothing)

                    tree_page.EndUpdate()

                End If
            End If

            Utilities.Workspace.Cursor = Cursors.Default
        End If
    End Sub


    ''' <summary>
    ''' Finds s_find in s starting from pos2. With word False this is a plain IndexOf. With word
    ''' True a hit counts only if it starts the string or follows whitespace, punctuation, a symbol
    ''' or TerminatorChar, and if it ends the string or is followed by whitespace, punctuation, a
    ''' symbol or SeparatorChar. Underscore counts as punctuation to Char but is treated here as
    ''' part of a word. Returns the hit position or -1.
    ''' </summary>
    Public Function FindWordMatch(ByRef s As String, ByRef s_find As String, ByVal pos2 As Integer, ByVal word As Boolean) As Integer

        Dim at_start As Boolean
        Dim at_end As Boolean
        Dim ch As Char
        Dim pos As Integer
        Dim next_pos As Integer

        If word Then

            Do
                pos = s.IndexOf(s_find, pos2)

                If (pos = -1) Then Return -1

                ' A rejected hit resumes the search at its end. In 'A_B B', searching for 'B'
                ' finds 2, which follows an underscore; the search resumes at 3 and returns 4.
                next_pos = pos + s_find.Length
                at_start = (pos = 0)
                at_end = (next_pos = s.Length)

                If Not at_start Then

                    ch = s.Chars(pos - 1)

                    ' TerminatorChar ends a record name and begins its description, so a word may
                    ' start right after it.
                    If Char.IsWhiteSpace(ch) OrElse Char.IsPunctuation(ch) OrElse Char.IsSymbol(ch) OrElse (ch = NorveRaFormat.TerminatorChar) Then

                        If ch = "_"c Then

                            pos2 = next_pos
                            Continue Do
                        End If

                        at_start = True
                    Else

                        pos2 = next_pos
                        Continue Do
                    End If
                End If

                If Not at_end Then

                    ch = s.Chars(next_pos)

                    ' SeparatorChar ends a record, so a word may end right before it.
                    If Char.IsWhiteSpace(ch) OrElse Char.IsPunctuation(ch) OrElse Char.IsSymbol(ch) OrElse (ch = NorveRaFormat.SeparatorChar) Then

                        If ch = "_"c Then

                            pos2 = next_pos
                            Continue Do
                        End If

                        at_end = True
                    Else

                        pos2 = next_pos
                        Continue Do
                    End If
                End If

                If at_start AndAlso at_end Then Return pos

                pos2 = next_pos
            Loop
        End If

        Return s.IndexOf(s_find, pos2)
    End Function

    ''' <summary>
    ''' Backward counterpart of FindWordMatch. It searches from pos2 toward the start with
    ''' LastIndexOf, applies the same word-boundary test, and resumes one character before a
    ''' rejected hit. A pos2 of -10 means searching from the end of s.
    ''' </summary>
    Public Function FindPreviousWordMatch(ByRef s As String, ByRef s_find As String, ByVal pos2 As Integer, ByVal word As Boolean) As Integer

        Dim at_start As Boolean
        Dim at_end As Boolean
        Dim ch As Char
        Dim pos As Integer
        Dim next_pos As Integer

        If (pos2 = -10) Then pos2 = s.Length - 1

        If word Then

            Do
                ' Once the search point has passed the start of the string, nothing is left to
                ' find.
                If pos2 < 0 Then Return -1

                pos = s.LastIndexOf(s_find, pos2)

                If pos = -1 Then Return -1

                next_pos = pos + s_find.Length
                at_start = (pos = 0)
                at_end = (next_pos = s.Length)

                If Not at_start Then

                    ch = s.Chars(pos - 1)

                    If Char.IsWhiteSpace(ch) OrElse Char.IsPunctuation(ch) OrElse Char.IsSymbol(ch) OrElse (ch = NorveRaFormat.TerminatorChar) Then

                        If ch = "_"c Then

                            pos2 = pos - 1
                            Continue Do
                        End If

                        at_start = True
                    Else

                        pos2 = pos - 1
                        Continue Do
                    End If
                End If

                If Not at_end Then

                    ch = s.Chars(next_pos)

                    If Char.IsWhiteSpace(ch) OrElse Char.IsPunctuation(ch) OrElse Char.IsSymbol(ch) OrElse (ch = NorveRaFormat.SeparatorChar) Then

                        If ch = "_"c Then

                            pos2 = pos - 1
                            Continue Do
                        End If

                        at_end = True
                    Else

                        pos2 = pos - 1
                        Continue Do
                    End If
                End If

                If at_start AndAlso at_end Then Return pos

                pos2 = pos - 1
            Loop
        End If

        Return s.LastIndexOf(s_find, pos2)
    End Function

    ''' <summary>
    ''' Finds the file record whose description contains UpperPattern within DataText from pos1 - 1
    ''' to pos2, searching forward when MatchKind is 1 and backward otherwise. Returns the record's
    ''' position among the records of that span, counted from 0, or -1. pos1 is a node's HitCount,
    ''' so the span starts with the separator before the node's first file record.
    ''' </summary>
    Public Function FindMatchOffset(ByVal pos1 As Integer, ByVal pos2 As Integer) As Integer

        Dim s_par As String
        Dim pos0, term_pos, next_pos, next_pos_1, find_len, i As Integer

        ' Stepping back one character includes the separator before the first record, so every
        ' record in the span begins after a separator.
        pos1 -= 1

        ' Without case sensitivity the span is upper-cased so it can be compared with
        ' UpperPattern.
        If CaseSensitive = 0 Then

            s_par = NorveRaFormat.DataText.Substring(pos1, pos2 - pos1).ToUpper
        Else

            s_par = NorveRaFormat.DataText.Substring(pos1, pos2 - pos1)
        End If

        If (MatchKind = 1) Then

            next_pos = 0
            find_len = UpperPattern.Length

            Do
                next_pos_1 = FindWordMatch(s_par, UpperPattern, next_pos, MatchWholeWord)

                If (next_pos_1 = -1) Then Return -1

                ' A hit lies inside a description when the last terminator before it comes after
                ' the last separator before it; hits in names are skipped.
                pos0 = s_par.LastIndexOf(NorveRaFormat.SeparatorChar, next_pos_1)
                term_pos = s_par.LastIndexOf(NorveRaFormat.TerminatorChar, next_pos_1)

                If (pos0 < term_pos) Then Exit Do

                next_pos = next_pos_1 + find_len
            Loop
        Else

            next_pos = s_par.Length - 1

            Do
                next_pos_1 = FindPreviousWordMatch(s_par, UpperPattern, next_pos, MatchWholeWord)

                If (next_pos_1 = -1) Then Return -1

                pos0 = s_par.LastIndexOf(NorveRaFormat.SeparatorChar, next_pos_1)
                term_pos = s_par.LastIndexOf(NorveRaFormat.TerminatorChar, next_pos_1)

                If (pos0 < term_pos) Then Exit Do

                next_pos = next_pos_1 - 1
            Loop
        End If

        ' Counting the separators before the hit record gives its index. A hit in the third record
        ' leaves pos0 at that record's separator, two more steps reach 0, and 2 is returned.
        i = 0

        Do
            If (pos0 = 0) Then Exit Do

            pos0 = s_par.LastIndexOf(NorveRaFormat.SeparatorChar, pos0 - 1)
            i += 1
        Loop

        Return i
    End Function

    ''' <summary>
    ''' Tests the description of the node's own record against UpperPattern and selects the node
    ''' through Workspace.SelectNode on a hit. The record spans from its Index to the next
    ''' separator, and it has a description when a terminator lies inside that span. MatchOffset
    ''' caches the terminator found: going forward, the next one at or after the record; going
    ''' backward, the last one before the record's end. It is recomputed only when it falls on the
    ''' wrong side of the current record, so a walk over undescribed nodes does not rescan. Returns
    ''' 1 on a hit, 0 if none, -1 when MatchOffset is -1.
    ''' </summary>
    Public Function CheckNodeMatch(ByVal node As TreeNode) As Integer

        Dim next_pos, next_end As Integer
        Dim s As String

        If TraversalPhase = 1 Then

            Return 0
        Else

            If (MatchOffset = -1) Then

                Return -1
            Else

                next_end = CType(node.Tag, NodeTag).Index
                If (MatchKind = 1) Then

                    ' Example going forward: with MatchOffset 500 and a record from 480 to 520,
                    ' the terminator is inside the record and the text from 500 to 520 is
                    ' searched. A record from 300 to 340 leaves 500 in place and is skipped.
                    If ((MatchOffset = 0) OrElse (MatchOffset < next_end)) Then

                        MatchOffset = NorveRaFormat.DataText.IndexOf(NorveRaFormat.TerminatorChar, next_end)

                        ' No terminator remains. MatchOffset is now -1, so later calls return -1
                        ' at once.
                        If (MatchOffset = -1) Then

                            Return 0
                        End If
                    End If

                    next_pos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, next_end)

                    If (next_pos > MatchOffset) Then

                        If (CaseSensitive = 0) Then

                            s = NorveRaFormat.DataText.Substring(MatchOffset, next_pos - MatchOffset).ToUpper
                        Else

                            s = NorveRaFormat.DataText.Substring(MatchOffset, next_pos - MatchOffset)
                        End If

                        If (FindWordMatch(s, UpperPattern, 0, MatchWholeWord) <> -1) Then

                            Utilities.Workspace.SelectNode(node, MatchKind)
                            SearchFound = 1

                            Return 1
                        End If

                    End If

                Else

                    next_pos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, next_end)

                    ' Going backward, the cache holds the last terminator before the record's end
                    ' and is renewed when the record ends before it.
                    If ((MatchOffset = 0) OrElse (next_pos < MatchOffset)) Then

                        MatchOffset = NorveRaFormat.DataText.LastIndexOf(NorveRaFormat.TerminatorChar, next_pos)

                        If MatchOffset = -1 Then

                            Return 0
                        End If
                    End If

                    ' The terminator belongs to this record only if it lies after the record's
                    ' start.
                    If (next_end < MatchOffset) Then

                        If (CaseSensitive = 0) Then

                            s = NorveRaFormat.DataText.Substring(MatchOffset, next_pos - MatchOffset).ToUpper
                        Else

                            s = NorveRaFormat.DataText.Substring(MatchOffset, next_pos - MatchOffset)
                        End If

                        If FindWordMatch(s, UpperPattern, 0, MatchWholeWord) <> -1 Then

                            Utilities.Workspace.SelectNode(node, MatchKind)
                            SearchFound = 1

                            Return 1
                        End If

                    End If

                End If
                Return 0

            End If
        End If

    End Function

    ''' <summary>
    ''' Searches the descriptions of the node's file records and, on a hit, selects the matching
    ''' list item through Workspace.SelectNodeItem. The run of records starts at HitCount and ends
    ''' where ComputeNodeOffset says, or at FallbackOffset when that call returns -1.
    ''' FindMatchOffset gives the record's index within the run. Returns 1 on a hit, 0 when there is
    ''' none or TraversalPhase is 2, and -1 when MatchOffset is -1.
    ''' </summary>
    Public Function CheckNodeFilterMatch(ByVal n As TreeNode) As Integer

        Dim next_pos As Integer
        Dim line_no1, i, line_no2 As Integer

        If TraversalPhase = 2 Then
            Return 0
        ElseIf MatchOffset = -1 Then
            Return -1
        End If

        line_no1 = CType(n.Tag, NodeTag).Index

        If (MatchKind = 1) Then

            line_no2 = CType(n.Tag, NodeTag).HitCount

            If line_no2 <= 0 Then
                Return 0
            Else

                i = NorveRaFormat.ComputeNodeOffset(n, line_no1, next_pos, -1)
                If (i = -1) Then i = FallbackOffset

                next_pos = FindMatchOffset(line_no2, i)

                If (next_pos = -1) Then
                    Return 0
                Else
                    ' The list shows child folders before files, so the item index is the file
                    ' index plus the child count: the second file of a node with three subfolders
                    ' is item 4.
                    Utilities.Workspace.SelectNodeItem(n, MatchKind, next_pos + n.GetNodeCount(False))
                    SearchFound = 1
                    Return 1
                End If
            End If
        Else

            If TraversalPhase <> 2 Then

                line_no2 = CType(n.Tag, NodeTag).HitCount

                If line_no2 > 0 Then

                    i = NorveRaFormat.ComputeNodeOffset(n, line_no1, next_pos, -1)
                    If i = -1 Then i = FallbackOffset
                    next_pos = FindMatchOffset(line_no2, i)

                    If (next_pos >= 0) Then

                        Utilities.Workspace.SelectNodeItem(n, MatchKind, next_pos + n.GetNodeCount(False))
                        SearchFound = 1
                        Return 1

                    End If

                End If
                Return 0
            End If
            Return 0

        End If

    End Function

    ''' <summary>
    ''' Decides, bottom-up, which nodes of a tree parsed from TreeExporter.OutputText survive an
    ''' extraction. It uses the node offsets as positions in TreeExporter.OutputBuilder to read and
    ''' adjust flag bits on record code characters. &amp;H100 on a code marks a matched record;
    ''' &amp;H200 on a folder's first file record means some of its files matched; &amp;H200 on a
    ''' folder code means its record is kept without files. Returns True for a node to remove. A
    ''' node kept only for its descendants gets a negated Index, which AppendNodeText writes as a
    ''' bare path. Children are pruned first, so their survival is known when the node is decided.
    ''' </summary>
    Public Function PruneNodes(ByVal n As TreeNode) As Boolean

        Dim del_cnt As Integer
        Dim i, j, s_idx, toggled As Integer
        Dim n0 As TreeNode
        Dim nodeInfo As NodeTag
        Dim is_marked, has_hit As Boolean
        Dim flag_ch, s_ch As Char

        j = n.GetNodeCount(False)

        If j > 0 Then

            ' The loop bound is read once, and del_cnt shifts the index back after each removal.
            ' With children A, B and C, and B removed, the third pass reads Nodes(1), which is C.
            For i = 0 To n.GetNodeCount(False) - 1

                n0 = n.Nodes(i - del_cnt)

                If PruneNodes(n0) Then

                    n0.Remove()

                    del_cnt += 1

                End If
            Next

            ' j becomes 0 only when no children remain; a negative j means some survived.
            j = -n.GetNodeCount(False)
        End If

        nodeInfo = CType(n.Tag, NodeTag)
        ' A folder code above 256 carries the &H100 match bit.
        is_marked = (AscW(TreeExporter.OutputBuilder.Chars(nodeInfo.Index + 1)) > 256)

        If InvertMatch = 0 Then

            ' The first file record carries &H200 when MarkMatchFlag matched one of the node's
            ' files.
            has_hit = (nodeInfo.HitCount > 0) AndAlso (AscW(TreeExporter.OutputBuilder.Chars(nodeInfo.HitCount + 1)) > 512)

            If Not has_hit Then

                If is_marked Then Return False

                ' In file-only mode with KeepMatchesOnly 0, a folder without matches is still kept
                ' with its own record, by adding &H200.
                If (IconFilterMode = 1) AndAlso (KeepMatchesOnly = 0) Then

                    TreeExporter.OutputBuilder.Chars(nodeInfo.Index + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(nodeInfo.Index + 1)) + &H200)
                    Return False
                End If

                ' Nothing under the node survived either, so it is removed.
                If j = 0 Then Return True

                ' The node is kept only because descendants survive; the negative Index makes it a
                ' path-only record.
                nodeInfo.Index = -nodeInfo.Index
                Return False
            End If
        Else

            ' Inverted folder mode keeps unmatched folders. A matched folder is dropped or reduced
            ' to a path; an unmatched one gets &H100 so that it is written.
            If (IconFilterMode = 2) Then

                If is_marked Then

                    If j = 0 Then Return True

                    nodeInfo.Index = -nodeInfo.Index
                    Return False
                End If

                TreeExporter.OutputBuilder.Chars(nodeInfo.Index + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(nodeInfo.Index + 1)) + &H100)

            ElseIf (IconFilterMode = 1) Then

                ' Inverted file mode flips which files are kept.
                If nodeInfo.HitCount > 0 Then

                    s_idx = nodeInfo.HitCount
                    flag_ch = TreeExporter.OutputBuilder.Chars(s_idx + 1)

                    ' Some files matched, so the &H100 bits of the run are toggled and the
                    ' unmatched files become the marked ones.
                    If AscW(TreeExporter.OutputBuilder.Chars(s_idx + 1)) > &H200 Then

                        s_ch = TreeExporter.OutputBuilder.Chars(s_idx)

                        ' Only a run of several records starts with OpenStartChar or
                        ' OpenMarkerChar; a single record is handled in the Else branch.
                        If (s_ch = NorveRaFormat.OpenStartChar) OrElse (s_ch = NorveRaFormat.OpenMarkerChar) Then

                            flag_ch = ChrW(AscW(flag_ch) - &H200)

                            TreeExporter.OutputBuilder.Chars(s_idx + 1) = flag_ch
                            toggled = 0

                            Do
                                flag_ch = TreeExporter.OutputBuilder.Chars(s_idx + 1)

                                ' Toggles one record; toggled notes whether any record ends up
                                ' marked.
                                If (AscW(flag_ch) > &H100) Then

                                    TreeExporter.OutputBuilder.Chars(s_idx + 1) = ChrW(AscW(flag_ch) - &H100)
                                Else

                                    TreeExporter.OutputBuilder.Chars(s_idx + 1) = ChrW(AscW(flag_ch) + &H100)
                                    toggled = 1
                                End If

                                ' The run ends at the record with CloseMarkerChar.
                                If TreeExporter.OutputBuilder.Chars(s_idx) = NorveRaFormat.CloseMarkerChar Then Exit Do

                                s_idx = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, s_idx + 3) + 1
                            Loop

                            ' At least one file was not matched, so the head gets &H200 again and
                            ' the folder is kept with those files.
                            If (toggled = 1) Then

                                TreeExporter.OutputBuilder.Chars(nodeInfo.HitCount + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(nodeInfo.HitCount + 1)) + &H200)
                                Return False

                            End If

                        Else

                            ' A single matched file has all its flag bits cleared, because it is
                            ' not to be kept.
                            TreeExporter.OutputBuilder.Chars(nodeInfo.HitCount + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(nodeInfo.HitCount + 1)) And &HFF)

                        End If
                    Else

                        ' No file matched, so all of them are kept; &H400 tells the writer to copy
                        ' the whole run.
                        TreeExporter.OutputBuilder.Chars(nodeInfo.HitCount + 1) = ChrW(AscW(flag_ch) + &H400)
                        Return False

                    End If

                End If

                ' This point is reached when no unmatched file remains or the folder has no files.
                ' With KeepMatchesOnly 1 the folder is dropped or becomes a path; with 0 its
                ' record is kept through &H200.
                If (KeepMatchesOnly = 1) Then

                    If j = 0 Then Return True

                    nodeInfo.Index = -nodeInfo.Index
                    Return False
                End If

                TreeExporter.OutputBuilder.Chars(nodeInfo.Index + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(nodeInfo.Index + 1)) + &H200)
                Return False
            Else

                ' Inversion in any other icon mode removes the node.
                Return True
            End If
        End If

        Return False
    End Function

    Public Function SplitFilterList(ByRef s() As String, ByVal s_in As String) As Integer

        Dim i, i_1 As Integer

        If (s_in.Length >= 3) AndAlso (s_in.Chars(0) = "="c) Then

            Dim ss As String = s_in.Substring(2)
            s = ss.Split(s_in.Chars(1))

            For i = 0 To s.Length - 1

                If s(i).Length <> 0 Then

                    If i_1 < i Then s(i_1) = s(i)
                    i_1 += 1

                End If
            Next
        Else

            s = s_in.Split(","c, "、"c)

            For i = 0 To s.Length - 1

                s(i) = s(i).Trim

                If s(i).Length <> 0 Then

                    If (i_1 < i) Then s(i_1) = s(i)
                    i_1 += 1

                End If
            Next
        End If
        If s.Length > i_1 Then

            ReDim Preserve s(i_1 - 1)

        End If

        Return i_1

    End Function

    Public Sub RunExtractionForEachTerm()

        Dim i, i_in As Integer
        Dim savedFilterSpec As String
        Dim savedOptions As Integer
        Dim terms() As String = Nothing

        savedFilterSpec = CurrentFilterSpec
        savedOptions = ExtractOptions

        If (IconFilterMode = 2) Then
            ExtractOptions = (ExtractOptions And 3)
        Else
            ExtractOptions = (ExtractOptions And 1)
        End If

        i_in = SplitFilterList(terms, CurrentFilterSpec)

        If i_in <= 0 Then

            NorveRaFormat.StatusCode = -1

        Else

            ExtractStage = -1
            i_in -= 1

            For i = 0 To i_in

                CurrentFilterSpec = terms(i)

                If (i = i_in) Then ExtractStage = -2

                ExtractMatchingLines()
                If (TreeExporter.OutputText.Length = 0) Then

                    If (ExtractStage = -3) Then

                        NorveRaFormat.StatusCode = -2
                    Else

                        NorveRaFormat.StatusCode = -3
                    End If

                    Exit For

                End If
            Next

        End If

        ExtractStage = 1

        CurrentFilterSpec = savedFilterSpec
        ExtractOptions = savedOptions

    End Sub

    Public Sub ExtractMatchingLines()

        Dim terms() As String = Nothing
        Dim term As String
        Dim pos, entry_pos, term_pos, hit_pos, end_pos, name_start, dot_pos, term_len, text_len As Integer
        Dim first_sep, node_mode, kind, kind_first, kind_last, hex_idx, saved_negate As Integer
        Dim is_branch As Boolean
        Dim search_text As String = ""
        Dim hex_chars As String
        Dim path_part, prefix As String
        Dim root As TreeNode

        If (ExtractStage = 0) OrElse (ExtractStage = 1) Then

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            NorveRaFormat.StatusCode = 0
            SavedDataText = NorveRaFormat.DataText

            If (Not NorveRaFormat.UseExtendedRanges) AndAlso (ExtractPhase = 3) Then GoTo Lbl_Set_Info_Of_No_Find_Str

        End If

        If ExtractStage = 1 Then

            If ((ExtractPhase = 0) OrElse (ExtractPhase = 2)) Then

                If (InvertMatch <> 0) Then

                    Utilities.ShowInformation("And抽出に対応するNot抽出はできません", "And抽出")
                    Exit Sub

                End If

                If ExtractPhase = 0 Then

                    saved_negate = NegateFilter
                    NegateFilter = 0

                    RunExtractionForEachTerm()

                    NegateFilter = saved_negate

                Else

                    RunExtractionForEachTerm()
                End If

                If (NorveRaFormat.StatusCode = 0) Then GoTo Lbl_Finish
                If (NorveRaFormat.StatusCode = -1) Then GoTo Lbl_Set_Info_Of_End_Str_Is_Bad
                If (NorveRaFormat.StatusCode = -2) Then GoTo Lbl_Set_Info_Of_No_Find_Str

                GoTo Lbl_End_Func4
            End If
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        first_sep = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar)

        If (ExtractStage <> 9) Then

            If ((ExtractOptions And &H1) = 0) OrElse (ExtractPhase = 1) Then

                search_text = TreeExporter.OutputText.ToUpper
            Else

                search_text = TreeExporter.OutputText
            End If

            If (ExtractStage >= 0) Then

                hit_pos = SplitFilterList(terms, CurrentFilterSpec)
                If hit_pos <= 0 Then GoTo Lbl_Set_Info_Of_End_Str_Is_Bad

            Else

                Dim ss0(0) As String
                ss0(0) = CurrentFilterSpec
                terms = ss0

            End If

            TreeExporter.ResetOutputBuilder()

            Select Case ExtractPhase

                Case 0

                    TreeExporter.OutputBuilder.Append(search_text)

                    pos = first_sep

                    text_len = search_text.Length

                    Do

                        pos = search_text.IndexOf(NorveRaFormat.SeparatorChar, pos)

                        If (pos = -1) OrElse (pos + 3 >= text_len) Then Exit Do

                        TreeExporter.OutputBuilder.Chars(pos + 1) = NorveRaFormat.SeparatorChar
                        TreeExporter.OutputBuilder.Chars(pos + 2) = NorveRaFormat.SeparatorChar

                        pos += 3
                    Loop

                    pos = first_sep

                    Do

                        pos = search_text.IndexOf(NorveRaFormat.TerminatorChar, pos)

                        If pos = -1 Then Exit Do

                        TreeExporter.OutputBuilder.Chars(pos) = NorveRaFormat.SeparatorChar
                        TreeExporter.OutputBuilder.Chars(pos + 1) = NorveRaFormat.TerminatorChar

                        pos += 2
                    Loop

                    search_text = TreeExporter.OutputBuilder.ToString & NorveRaFormat.SeparatorChar & NorveRaFormat.SeparatorChar & NorveRaFormat.SeparatorChar

                    TreeExporter.ResetOutputBuilder()
                    TreeExporter.OutputBuilder.Append(TreeExporter.OutputText)

                    For Each term In terms

                        term_len = term.Length

                        If term_len >= 1 Then

                            If (ExtractOptions And &H1) = 0 Then term = term.ToUpper
                            pos = first_sep + 3

                            Do

                                hit_pos = search_text.IndexOf(term, pos)

                                If (hit_pos = -1) Then Exit Do

                                entry_pos = search_text.LastIndexOf(NorveRaFormat.SeparatorChar, hit_pos) - 2

                                If search_text.Chars(entry_pos + 3) <> NorveRaFormat.TerminatorChar Then

                                    is_branch = NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(entry_pos + 2))

                                    If (IconFilterMode = 0) OrElse ((IconFilterMode = 1) AndAlso (Not is_branch)) OrElse ((IconFilterMode = 2) AndAlso is_branch) Then

                                        name_start = entry_pos + 3

                                        entry_pos += 1

                                        end_pos = search_text.IndexOf(NorveRaFormat.SeparatorChar, hit_pos + term_len)

                                        If is_branch Then

                                            If (search_text.Substring(hit_pos, end_pos - hit_pos).IndexOf(NorveRaFormat.DirectorySeparator) = -1) OrElse ((hit_pos <= 8) AndAlso (first_sep = 3)) Then

                                                If (NegateFilter = 0) OrElse ((search_text.Chars(hit_pos + term_len) = NorveRaFormat.SeparatorChar) AndAlso ((name_start = hit_pos) OrElse (search_text.Chars(hit_pos - 1) = NorveRaFormat.DirectorySeparator))) Then

                                                    TreeExporter.OutputBuilder.Chars(entry_pos + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(entry_pos + 1)) Or &H100)
                                                End If
                                            End If
                                        Else

                                            is_branch = True

                                            If (NoDotExtension = 0) Then

                                                dot_pos = search_text.Substring(name_start, end_pos - name_start).LastIndexOf("."c)

                                                If (dot_pos <> -1) Then

                                                    end_pos = name_start + dot_pos

                                                    is_branch = (end_pos >= (hit_pos + term_len))
                                                End If
                                            End If

                                            If is_branch Then

                                                If (NegateFilter = 0) OrElse ((name_start = hit_pos) AndAlso (end_pos = (hit_pos + term_len))) Then
                                                    MarkMatchFlag(TreeExporter.OutputBuilder, entry_pos)
                                                End If
                                            End If

                                        End If
                                    End If
                                End If

                                pos = search_text.IndexOf(NorveRaFormat.SeparatorChar, hit_pos + term_len)

                                If (search_text.Chars(pos + 1) = NorveRaFormat.TerminatorChar) Then

                                    pos = search_text.IndexOf(NorveRaFormat.SeparatorChar, pos)
                                End If
                            Loop
                        End If
                    Next


                Case 1

                    TreeExporter.OutputBuilder.Append(search_text & NorveRaFormat.SeparatorChar)

                    pos = first_sep
                    Do

                        pos = search_text.IndexOf(NorveRaFormat.TerminatorChar, pos)

                        If (pos = -1) Then Exit Do

                        TreeExporter.OutputBuilder.Chars(pos) = NorveRaFormat.SeparatorChar

                        pos = search_text.IndexOf(NorveRaFormat.SeparatorChar, pos + 1)

                        TreeExporter.OutputBuilder.Chars(pos) = NorveRaFormat.TerminatorChar

                        pos += 1

                    Loop

                    TreeExporter.OutputBuilder.Chars(TreeExporter.OutputBuilder.Length - 1) = NorveRaFormat.TerminatorChar
                    search_text = TreeExporter.OutputBuilder.ToString()

                    TreeExporter.OutputBuilder.Append(TreeExporter.OutputText)

                    For Each term In terms

                        If term.Length >= 1 Then

                            term = term.ToUpper

                            term = "." & term & NorveRaFormat.SeparatorChar
                            pos = first_sep
                            term_len = term.Length

                            Do

                                hit_pos = search_text.IndexOf(term, pos)

                                If hit_pos = -1 Then Exit Do

                                entry_pos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.SeparatorChar, hit_pos)

                                is_branch = NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(entry_pos + 2))

                                If (Not is_branch) AndAlso ((hit_pos - entry_pos) >= 4) Then

                                    entry_pos += 1
                                    MarkMatchFlag(TreeExporter.OutputBuilder, entry_pos)
                                End If

                                pos = hit_pos + term_len

                            Loop
                        End If
                    Next

                Case 2

                    TreeExporter.OutputBuilder.Append(TreeExporter.OutputText)

                    For Each term In terms

                        term_len = term.Length

                        If term_len >= 1 Then

                            If (ExtractOptions And &H1) = 0 Then term = term.ToUpper
                            pos = first_sep

                            Do

                                pos = search_text.IndexOf(NorveRaFormat.TerminatorChar, pos)
                                If pos = -1 Then Exit Do

                                hit_pos = search_text.IndexOf(term, pos)

                                If hit_pos = -1 Then Exit Do

                                entry_pos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.SeparatorChar, hit_pos)

                                term_pos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.TerminatorChar, hit_pos)

                                If entry_pos < term_pos Then

                                    is_branch = NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(entry_pos + 2))

                                    If (IconFilterMode = 0) OrElse ((IconFilterMode = 1) AndAlso (Not is_branch)) OrElse ((IconFilterMode = 2) AndAlso is_branch) Then

                                        entry_pos += 1

                                        If is_branch Then

                                            TreeExporter.OutputBuilder.Chars(entry_pos + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(entry_pos + 1)) Or &H100)
                                        Else
                                            MarkMatchFlag(TreeExporter.OutputBuilder, entry_pos)
                                        End If
                                    End If
                                End If

                                pos = hit_pos + term_len
                            Loop
                        End If
                    Next

                Case 3
                    search_text = TreeExporter.OutputText & NorveRaFormat.TerminatorChar & NorveRaFormat.TerminatorChar & NorveRaFormat.TerminatorChar & NorveRaFormat.TerminatorChar

                    TreeExporter.OutputBuilder.Append(search_text)

                    pos = first_sep

                    Do

                        pos = search_text.IndexOf(NorveRaFormat.SeparatorChar, pos)

                        If pos = -1 Then Exit Do

                        TreeExporter.OutputBuilder.Chars(pos) = NorveRaFormat.TerminatorChar
                        TreeExporter.OutputBuilder.Chars(pos + 1) = NorveRaFormat.SeparatorChar

                        pos += 4
                    Loop

                    search_text = TreeExporter.OutputBuilder.ToString()
                    TreeExporter.ResetOutputBuilder()
                    TreeExporter.OutputBuilder.Append(TreeExporter.OutputText)

                    hex_chars = HexDigitChars

                    If (IconFilterMode = 0) Then

                        kind_first = 0
                        kind_last = 1
                    ElseIf (IconFilterMode = 1) Then

                        kind_first = 1
                        kind_last = 1
                    Else

                        kind_first = 0
                        kind_last = 0
                    End If

                    For Each term In terms

                        If term.Length = 1 Then

                            term = term.ToUpper
                            hex_idx = hex_chars.IndexOf(term)
                        Else

                            hex_idx = -1
                        End If

                        If hex_idx <> -1 Then

                            If hex_idx >= 16 Then hex_idx -= 16

                            For kind = kind_first To kind_last

                                If kind = 0 Then

                                    term = NorveRaFormat.SeparatorChar & ChrW(&H60 + hex_idx)
                                Else

                                    term = NorveRaFormat.SeparatorChar & ChrW(&H40 + hex_idx)
                                End If

                                pos = first_sep

                                Do

                                    entry_pos = search_text.IndexOf(term, pos)

                                    If entry_pos = -1 Then Exit Do

                                    If kind = 0 Then

                                        TreeExporter.OutputBuilder.Chars(entry_pos + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(entry_pos + 1)) Or &H100)
                                    Else

                                        MarkMatchFlag(TreeExporter.OutputBuilder, entry_pos)
                                    End If

                                    pos = entry_pos + 3
                                Loop
                            Next
                        End If
                    Next

                Case Else
                    If (ExtractStage < 0) Then
                        TreeExporter.OutputText = ""
                        Exit Sub
                    End If
                    GoTo Lbl_End_Func4
            End Select
        End If

        root = New TreeNode

        NorveRaFormat.DataText = TreeExporter.OutputText
        NorveRaFormat.CursorPos = 0
        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1

        NorveRaFormat.StatusCode = 0
        NorveRaFormat.CreateDirectoryNode(root)

        If (NorveRaFormat.StatusCode <> 0) Then

            MsgBox("**" & NorveRaFormat.StatusCode.ToString())

            If (ExtractStage < 0) Then

                TreeExporter.OutputText = ""
                Exit Sub

            End If

            GoTo Lbl_End_Func4
        End If

        If PruneNodes(root) Then

            If (ExtractStage < 0) Then

                ExtractStage = -3
                TreeExporter.OutputText = ""
                Exit Sub

            End If

            GoTo Lbl_Set_Info_Of_No_Find_Str
        End If

        If RootPassMode = 1 Then

            pos = CType(root.Tag, NodeTag).Index

            If pos < 0 Then

                CType(root.Tag, NodeTag).Index = first_sep + 1
                CType(root.Tag, NodeTag).HitCount = 0
                ' Only a pruned root is marked to keep its record; a kept root goes through
                ' the file checks below like any other, so NOT and all-files results keep its
                ' files.
                TreeExporter.OutputBuilder.Chars(first_sep + 2) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(first_sep + 2)) Or &H100)
            End If
        End If

        TreeExporter.TargetText = TreeExporter.OutputBuilder.ToString()

        NorveRaFormat.ComputeRangeMarker()
        TreeExporter.ResetOutputBuilder()
        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(0, first_sep + 2))

        pos = CType(root.Tag, NodeTag).Index

        If (pos < 0) Then

            TreeExporter.OutputBuilder.Append(TreeExporter.WildcardChar & root.Text & NorveRaFormat.SeparatorChar)
            node_mode = 0
        Else

            hit_pos = CType(root.Tag, NodeTag).HitCount

            If (hit_pos > 0) Then

                If AscW(TreeExporter.TargetText.Chars(hit_pos + 1)) > &H200 Then

                    node_mode = 1
                Else

                    node_mode = -1
                End If
            Else

                node_mode = 0
            End If

            If AscW(TreeExporter.TargetText.Chars(pos + 1)) > &H200 Then

                node_mode = 0

                hit_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, pos + 3)

                TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(pos + 1, hit_pos - pos))

            ElseIf AscW(TreeExporter.TargetText.Chars(pos + 1)) > &H100 Then

                If ((ExtractOptions And &H2) = &H2) AndAlso (node_mode <> 0) Then

                    node_mode = 4
                End If

                hit_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, pos + 3)

                TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(pos + 1, hit_pos - pos))

            ElseIf (node_mode = 1) Then

                If (ExtractOptions >= 4) OrElse (AscW(TreeExporter.TargetText.Chars(hit_pos + 1)) > &H400) Then

                    node_mode = 4
                End If

                hit_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, pos + 3)

                TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(pos + 1, hit_pos - pos))

            Else

                TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Chars(pos + 1) & root.Text & NorveRaFormat.SeparatorChar)
            End If
        End If

        AppendNodeText(root, node_mode)

        If (ExtractStage = -1) Then

            TreeExporter.OutputText = TreeExporter.OutputBuilder.ToString()
            TreeExporter.TargetText = ""
            TreeExporter.ResetOutputBuilder()
            Exit Sub
        End If

        TreeExporter.OutputText = ""
        TreeExporter.TargetText = TreeExporter.OutputBuilder.ToString()
        TreeExporter.ResetOutputBuilder()

        root = New TreeNode

        NorveRaFormat.DataText = TreeExporter.TargetText
        NorveRaFormat.CursorPos = 0
        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1

        NorveRaFormat.CreateDirectoryNode(root)

        If NorveRaFormat.StatusCode <> 0 Then

            If (ExtractStage = -2) Then

                TreeExporter.OutputText = ""
                Exit Sub
            End If

            GoTo Lbl_End_Func4
        End If

        TreeExporter.SourceRoot = root

        pos = Utilities.Workspace.LinkSubfolders(root)

        If pos = -1 Then

            If (ExtractStage = -2) Then

                TreeExporter.OutputText = ""
                Exit Sub
            End If

            NorveRaFormat.StatusCode = 1
            GoTo Lbl_End_Func4
        End If

        If (pos = 1) Then TreeExporter.OutputText = TreeExporter.TargetText.Substring(first_sep)

        If RootPassMode = 1 Then

            TreeExporter.TargetText = ""

            If ExtractStage = -2 Then Exit Sub
        Else

            pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, 1)

            If (TreeExporter.OutputText.Chars(2) = TreeExporter.WildcardChar) AndAlso (TreeExporter.OutputText.LastIndexOf(NorveRaFormat.TerminatorChar, pos) = -1) AndAlso (pos + 2 < TreeExporter.OutputText.Length) AndAlso (TreeExporter.OutputText.Chars(pos + 1) = NorveRaFormat.DashMarkerChar) AndAlso NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(pos + 2)) Then

                hit_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, pos + 1)

                entry_pos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.TerminatorChar, hit_pos)

                If entry_pos <> -1 Then hit_pos = entry_pos

                path_part = TreeExporter.OutputText.Substring(pos + 3, hit_pos - (pos + 3))

                entry_pos = path_part.LastIndexOf(NorveRaFormat.DirectorySeparator)

                If TreeExporter.OutputText.Chars(pos - 1) <> NorveRaFormat.DirectorySeparator Then

                    prefix = NorveRaFormat.DirectorySeparator
                Else

                    prefix = ""
                End If

                TreeExporter.OutputText = prefix & path_part & TreeExporter.OutputText.Substring(pos, 3) & path_part.Substring(entry_pos + 1) & TreeExporter.OutputText.Substring(hit_pos)
            End If

            TreeExporter.OutputText = TreeExporter.TargetText.Substring(0, first_sep) & TreeExporter.OutputText
            TreeExporter.TargetText = ""

            If (ExtractStage = -2) Then Exit Sub
        End If

Lbl_Finish:
        If (RootPassMode = 1) Then

            NorveRaFormat.DataText = SavedDataText
            NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1

            If ReplaceSelectedSubtree() <> 0 Then GoTo Lbl_End_Func4

            TreeExporter.OutputText = ""

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            GoTo Lbl_End_Func5

        End If

        Utilities.Workspace.ToolButton9.Enabled = False
        TreeExporter.OutputText = "Dir31" & NorveRaFormat.HeaderBuffer.ToString().Substring(1, 10) & New String(" "c, 245) & TreeExporter.OutputText
        text_len = TreeExporter.OutputText.Length
        TreeExporter.OutputText = text_len.ToString("X8") & TreeExporter.OutputText

        Utilities.Workspace.WriteSharedMemory(TreeExporter.OutputText)

        pos = TreeExporter.OutputText.Length

        TreeExporter.OutputText = ""
        Utilities.Workspace.OpenInNewWindow("-" & pos.ToString("X8") & Utilities.Workspace.Handle.ToInt32().ToString("X8"))

Lbl_End_Func4:
        If (NorveRaFormat.StatusCode <> 0) Then

            Utilities.ShowInformation("申し訳ありません。" & ChrW(13) & ChrW(10) & "当プログラムのバグで抽出に失敗しました。", "抽出")
            NorveRaFormat.StatusCode = 0
        End If

        TreeExporter.OutputText = ""
        NorveRaFormat.DataText = SavedDataText

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

Lbl_End_Func5:
        SavedDataText = ""

        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
        TreeExporter.SourceRoot = Nothing

        TreeExporter.ResetOutputBuilder()
        TreeExporter.TargetText = ""

        Exit Sub

Lbl_Set_Info_Of_End_Str_Is_Bad:

        Utilities.ShowErrorTitled("抽出対象文字列が不正です。", "抽出")
        NorveRaFormat.StatusCode = 0

        GoTo Lbl_End_Func4

Lbl_Set_Info_Of_No_Find_Str:

        Utilities.ShowInformation("抽出データはありません。", "抽出")
        NorveRaFormat.StatusCode = 0

        GoTo Lbl_End_Func4
    End Sub

    Private Function ReplaceSelectedSubtree() As Integer

        Dim node_pos, term_pos, node_offset, start_pos, end_pos As Integer
        Dim n As TreeNode

        end_pos = Utilities.Workspace.GetMoveState(start_pos, end_pos)

        If end_pos >= 2 Then Return -1

        n = FolderTree.SelectedNode

        node_pos = CType(n.Tag, NodeTag).Index

        If (ActivePageIndex >= 1) Then n = Utilities.Workspace.FindNodeByOffset(node_pos)

        node_pos = CType(n.Tag, NodeTag).Index

        end_pos = NorveRaFormat.ComputeNodeOffset(n, node_pos, node_offset, -1)

        If (end_pos = -1) Then end_pos = NorveRaFormat.DataText.Length

        Utilities.Workspace.CaptureSelectionLabels()

        If (TreeExporter.LeafCount <> 1) Then Utilities.Workspace.CaptureSnapshot()

        start_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, 3)

        term_pos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.TerminatorChar, start_pos)

        If (term_pos >= 4) Then start_pos = term_pos

        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, node_pos + 2) & n.Text & TreeExporter.OutputText.Substring(start_pos) & NorveRaFormat.DataText.Substring(end_pos)

        end_pos = ActivePageIndex

        If Utilities.Workspace.ReplaceTreeNode(n, n.Text.Length + 2 + TreeExporter.OutputText.Length - start_pos, node_offset) = -1 Then Return -1

        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1

        Utilities.Workspace.MainTabs.SelectedIndex = end_pos
        FolderTree.Select()

        Return 0
    End Function

    Public Sub MarkMatchFlag(ByVal sb As System.Text.StringBuilder, ByVal entryPos As Integer)

        Dim prevEntryPos As Integer

        If (AscW(sb.Chars(entryPos + 1)) And &H100) = 0 Then
            sb.Chars(entryPos + 1) = ChrW(AscW(sb.Chars(entryPos + 1)) Or &H100)
            If (TreeExporter.OutputText.Chars(entryPos) = NorveRaFormat.DashMarkerChar) OrElse (TreeExporter.OutputText.Chars(entryPos) = NorveRaFormat.OpenMarkerChar) Then

                sb.Chars(entryPos + 1) = ChrW(AscW(sb.Chars(entryPos + 1)) Or &H200)

            Else
                Do

                    prevEntryPos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.SeparatorChar, entryPos - 2) + 1
                    If NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(prevEntryPos + 1)) Then Exit Do

                    If (TreeExporter.OutputText.Chars(prevEntryPos) = NorveRaFormat.DashMarkerChar) OrElse (TreeExporter.OutputText.Chars(prevEntryPos) = NorveRaFormat.CloseMarkerChar) Then Exit Do

                    entryPos = prevEntryPos

                    If (TreeExporter.OutputText.Chars(entryPos + 1) = NorveRaFormat.OpenMarkerChar) Then Exit Do

                    If (AscW(sb.Chars(entryPos + 1)) And &H100) <> 0 Then

                        entryPos = 0
                        Exit Do
                    End If

                Loop

                If entryPos > 0 Then sb.Chars(entryPos + 1) = ChrW(AscW(sb.Chars(entryPos + 1)) Or &H200)
            End If
        End If
    End Sub

    Public Sub AppendNodeText(ByVal n As TreeNode, ByVal nodeMode As Integer)

        Dim n0 As TreeNode
        Dim start_pos As Integer = TreeExporter.OutputBuilder.Length()
        Dim saved_pos1 As Integer = 0
        Dim line_no, n_line_no, n_line_no1 As Integer
        Dim n0_line_flag As Char
        Dim line_no_Poss0 As Integer
        Dim ch As Char

        For Each n0 In n.Nodes

            saved_pos1 = TreeExporter.OutputBuilder.Length()

            n_line_no = CType(n0.Tag, NodeTag).Index

            If (n_line_no < 0) Then

                TreeExporter.OutputBuilder.Append(NorveRaFormat.OpenStartChar & TreeExporter.WildcardChar & n0.Text & NorveRaFormat.SeparatorChar)

                line_no_Poss0 = 0
            Else

                n_line_no1 = CType(n0.Tag, NodeTag).HitCount

                ch = TreeExporter.TargetText.Chars(n_line_no + 1)

                n0_line_flag = ChrW(0)

                If (n_line_no1 > 0) Then

                    n0_line_flag = TreeExporter.TargetText.Chars(n_line_no1 + 1)

                    If AscW(n0_line_flag) > &H200 Then

                        line_no_Poss0 = 1
                    Else
                        line_no_Poss0 = -1
                    End If
                Else

                    line_no_Poss0 = 0
                End If

                If (AscW(ch) > &H200) Then

                    line_no_Poss0 = 0

                    n_line_no1 = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, n_line_no + 3)
                    TreeExporter.OutputBuilder.Append(NorveRaFormat.OpenStartChar & TreeExporter.OutputText.Substring(n_line_no + 1, n_line_no1 - n_line_no))
                ElseIf (AscW(ch) > &H100) Then

                    If (((ExtractOptions And &H2) = &H2) AndAlso (line_no_Poss0 <> 0)) OrElse ((ExtractOptions >= 4) AndAlso (line_no_Poss0 = 1)) Then
                        line_no_Poss0 = 4
                    End If

                    n_line_no1 = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, n_line_no + 3)
                    TreeExporter.OutputBuilder.Append(NorveRaFormat.OpenStartChar & TreeExporter.OutputText.Substring(n_line_no + 1, n_line_no1 - n_line_no))
                ElseIf (AscW(n0_line_flag) > &H200) Then

                    If (line_no_Poss0 = 1) Then

                        If ((InvertMatch = 0) AndAlso (ExtractOptions >= 4)) OrElse (AscW(n0_line_flag) > &H400) Then

                            line_no_Poss0 = 4
                        End If

                        n_line_no1 = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, n_line_no + 3)
                        TreeExporter.OutputBuilder.Append(NorveRaFormat.OpenStartChar & TreeExporter.OutputText.Substring(n_line_no + 1, n_line_no1 - n_line_no))
                    Else
                        TreeExporter.OutputBuilder.Append(NorveRaFormat.OpenStartChar & TreeExporter.OutputText.Chars(n_line_no + 1) & n0.Text & NorveRaFormat.SeparatorChar)
                    End If
                Else

                    MsgBox("ERR")
                    TreeExporter.OutputBuilder.Remove(0, TreeExporter.OutputBuilder.Length)
                    Exit Sub
                End If
            End If

            AppendNodeText(n0, line_no_Poss0)

            If (TreeExporter.OutputBuilder.Length() = 0) Then Exit Sub

        Next

        If nodeMode = 4 Then

            line_no = CType(n.Tag, NodeTag).HitCount
            saved_pos1 = TreeExporter.OutputBuilder.Length()

            ch = TreeExporter.OutputText.Chars(line_no)

            If (ch = NorveRaFormat.DashMarkerChar) OrElse (ch = NorveRaFormat.CloseMarkerChar) Then

                n_line_no1 = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, line_no + 3) + 1
                TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(line_no, n_line_no1 - line_no))
            Else

                line_no_Poss0 = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar & NorveRaFormat.CloseMarkerChar, line_no + 3) + 1
                n_line_no1 = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, line_no_Poss0 + 3) + 1
                TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(line_no, n_line_no1 - line_no))
                saved_pos1 = TreeExporter.OutputBuilder.Length() - (n_line_no1 - line_no_Poss0)
            End If
        ElseIf (nodeMode = 1) Then

            line_no = CType(n.Tag, NodeTag).HitCount

            Do

                n_line_no1 = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, line_no + 3) + 1

                If (AscW(TreeExporter.TargetText.Chars(line_no + 1)) And &H100) > 0 Then

                    saved_pos1 = TreeExporter.OutputBuilder.Length()
                    TreeExporter.OutputBuilder.Append(TreeExporter.OutputText.Substring(line_no, n_line_no1 - line_no))
                End If

                If (TreeExporter.OutputText.Chars(line_no) = NorveRaFormat.DashMarkerChar) OrElse (TreeExporter.OutputText.Chars(line_no) = NorveRaFormat.CloseMarkerChar) Then
                    Exit Do
                End If

                line_no = n_line_no1
            Loop
        End If

        If (saved_pos1 = 0) Then
        ElseIf (start_pos = saved_pos1) Then

            TreeExporter.OutputBuilder.Chars(start_pos) = NorveRaFormat.DashMarkerChar
        Else

            TreeExporter.OutputBuilder.Chars(start_pos) = NorveRaFormat.OpenMarkerChar
            TreeExporter.OutputBuilder.Chars(saved_pos1) = NorveRaFormat.CloseMarkerChar
        End If

    End Sub

    Public Sub ApplyExtractMode()

        Dim next_pos, line_no, next_pos_1 As Integer
        Dim markTarget As Integer

        System.Windows.Forms.Application.DoEvents()

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        NorveRaFormat.StatusCode = 0
        SavedDataText = NorveRaFormat.DataText

        next_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar)

        TreeExporter.ResetOutputBuilder()

        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText)

        line_no = next_pos + 1

        If ExtractMode = 3 Then

            Do
                line_no = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, line_no)

                If line_no >= TreeExporter.OutputText.Length - 1 Then Exit Do

                line_no += 1

                If Not NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(line_no + 1)) Then MarkMatchFlag(TreeExporter.OutputBuilder, line_no)

            Loop

            line_no = ExtractStage
            next_pos = ExtractPhase
            next_pos_1 = IconFilterMode
            ExtractStage = 9
            ExtractPhase = 0
            IconFilterMode = 1
            ExtractOptions = 0

            KeepMatchesOnly = 1
            InvertMatch = 0
            ExtractMatchingLines()
            ExtractStage = line_no
            ExtractPhase = next_pos
            IconFilterMode = next_pos_1

        ElseIf ExtractMode = 4 Then

            next_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, line_no)
            Do

                line_no = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, line_no)

                If line_no >= TreeExporter.OutputText.Length - 1 Then Exit Do

                line_no += 1

                ' next_pos is moved past every terminator before this record (those of the root,
                ' of files and of nested records), so a described folder is matched below.
                Do While next_pos > 0 AndAlso line_no > next_pos
                    next_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, next_pos + 1)
                Loop

                If NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(line_no + 1)) Then

                    If next_pos > 0 Then

                        If line_no = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.SeparatorChar, next_pos) + 1 Then

                            next_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, next_pos + 1)
                            TreeExporter.OutputBuilder.Chars(line_no + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(line_no + 1)) Or &H100)
                        End If

                    End If
                Else

                    MarkMatchFlag(TreeExporter.OutputBuilder, line_no)
                End If
            Loop
            line_no = ExtractStage
            next_pos = ExtractPhase
            next_pos_1 = IconFilterMode
            ExtractStage = 9
            ExtractPhase = 0
            IconFilterMode = 0
            ExtractOptions = 0
            KeepMatchesOnly = 1
            InvertMatch = 0
            ExtractMatchingLines()
            ExtractStage = line_no
            ExtractPhase = next_pos
            IconFilterMode = next_pos_1

        Else

            If ExtractMode = 0 Then
                markTarget = 1
            ElseIf ExtractMode = 1 Then
                markTarget = 2
            Else
                markTarget = 3
            End If


            Do
                line_no = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, line_no)

                If line_no = -1 Then Exit Do

                next_pos = TreeExporter.OutputText.LastIndexOf(NorveRaFormat.SeparatorChar, line_no) + 1

                If NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(next_pos + 1)) Then
                    If markTarget >= 2 Then TreeExporter.OutputBuilder.Chars(next_pos + 1) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(next_pos + 1)) Or &H100)
                Else
                    If (markTarget And 1) = 1 Then MarkMatchFlag(TreeExporter.OutputBuilder, next_pos)
                End If

                line_no += 1
            Loop

            line_no = ExtractStage
            next_pos = ExtractPhase
            next_pos_1 = IconFilterMode

            ExtractStage = 9
            ExtractPhase = 2

            If markTarget = 3 Then
                IconFilterMode = 0
            Else
                IconFilterMode = markTarget
            End If

            ExtractMatchingLines()
            ExtractStage = line_no
            ExtractPhase = next_pos
            IconFilterMode = next_pos_1
        End If
    End Sub

    Public Sub ExtractByLikePattern()

        Dim next_pos, lastIndex, nextTermPos, nextSepPos, name_end, j As Integer
        Dim saved_stage, saved_phase, saved_mode As Integer
        Dim pattern, entryName As String
        Dim case_sensitive, strip_ext As Boolean
        Dim match_files, match_folders As Boolean
        Dim isMatch As Boolean

        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        NorveRaFormat.StatusCode = 0
        SavedDataText = NorveRaFormat.DataText

        case_sensitive = ((CompareFlags And 1) = 1)
        strip_ext = ((CompareFlags And 2) <> 2)

        If ((LikeKind = 1) OrElse (LikeKind = 0)) Then match_files = True
        If ((LikeKind = 2) OrElse (LikeKind = 0)) Then match_folders = True

        If (case_sensitive) Then
            pattern = LikeInput
        Else
            pattern = LikeInput.ToUpper
        End If

        Try
            isMatch = "abc" Like pattern
        Catch ex As Exception

            Utilities.ShowWarning("入力した文字列はLike演算の正しいパターンでありません。", "Like演算の引数")
            Exit Sub
        End Try

        next_pos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar)
        TreeExporter.ResetOutputBuilder()
        TreeExporter.OutputBuilder.Append(TreeExporter.OutputText)
        NorveRaFormat.ComputeRangeMarker()

        lastIndex = TreeExporter.OutputText.Length - 1

        nextTermPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, next_pos + 1)
        If (nextTermPos = -1) Then nextTermPos = lastIndex + 1

        Do While next_pos < lastIndex

            nextSepPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.SeparatorChar, next_pos + 1)

            If nextTermPos < nextSepPos Then

                name_end = nextTermPos

                nextTermPos = TreeExporter.OutputText.IndexOf(NorveRaFormat.TerminatorChar, nextSepPos + 1)

                If nextTermPos = -1 Then nextTermPos = lastIndex + 1

            Else
                name_end = nextSepPos
            End If

            entryName = TreeExporter.OutputText.Substring(next_pos + 3, name_end - next_pos - 3)

            If NorveRaFormat.IsBranchCode(TreeExporter.OutputText.Chars(next_pos + 2)) Then

                If (match_folders) Then

                    j = entryName.LastIndexOf(NorveRaFormat.DirectorySeparator)

                    If (j >= 0) AndAlso (j < entryName.Length - 1) Then entryName = entryName.Substring(j + 1)

                    Try
                        If (case_sensitive) Then
                            isMatch = (entryName Like pattern)
                        Else
                            isMatch = (entryName.ToUpper Like pattern)
                        End If
                    Catch ex As Exception

                        isMatch = False
                    End Try

                    If (isMatch) Then

                        TreeExporter.OutputBuilder.Chars(next_pos + 2) = ChrW(AscW(TreeExporter.OutputBuilder.Chars(next_pos + 2)) Or &H100)
                    End If
                End If
            Else
                If (match_files) Then

                    If strip_ext Then

                        j = entryName.LastIndexOf("."c)
                        If j > 0 Then entryName = entryName.Substring(0, j)
                    End If

                    Try
                        If (case_sensitive) Then
                            isMatch = (entryName Like pattern)
                        Else
                            isMatch = (entryName.ToUpper Like pattern)
                        End If
                    Catch ex As Exception

                        isMatch = False
                    End Try

                    If (isMatch) Then MarkMatchFlag(TreeExporter.OutputBuilder, next_pos + 1)
                End If
            End If

            next_pos = nextSepPos
        Loop
        saved_stage = ExtractStage
        saved_phase = ExtractPhase
        saved_mode = IconFilterMode
        ExtractStage = 9
        ExtractPhase = 0
        IconFilterMode = LikeKind
        ExtractMatchingLines()
        ExtractStage = saved_stage
        ExtractPhase = saved_phase
        IconFilterMode = saved_mode
    End Sub

    Public Sub JumpToTarget(ByVal s As String, ByVal ctlOnFocus As TextBox, ByVal sel_pos As Integer, ByVal tbn_opt As Integer)

        Dim i_in As Integer
        Dim mode, i, str_len As Integer
        Dim s1 As String = ""
        Dim s_args As String
        Dim historyEntry As String = ""
        Dim jumpText As String = ""
        Dim ss() As String
        Dim commandKey As String
        Dim tbc As TabControl = Nothing
        Dim i_2, i_3 As Integer
        Dim flag As Boolean
        Dim key_name As String

        str_len = s.Length()

        If str_len <= 2 Then

            i_in = 1
        Else

            i_2 = s.IndexOf(">"c, 1)

            If (i_2 = -1) OrElse (i_2 = str_len - 1) Then

                i_in = 2
            Else

                commandKey = s.Substring(1, i_2 - 1).ToUpper
                s = s.Substring(i_2 + 1)
                str_len = s.Length

                If commandKey = "" Then commandKey = "T"

                flag = ((str_len >= 3) AndAlso (s.Chars(0) = "="c))

                If (flag) Then

                    ss = s.Substring(2).Split(s.Chars(1))
                Else

                    ss = s.Split(","c, "、"c)

                    For i = 0 To ss.Length - 1

                        ss(i) = ss(i).Trim()
                    Next
                End If

                str_len = ss.Length()

                If str_len >= 3 Then

                    i_in = 4
                Else

                    s1 = ss(0)
                    flag = (str_len = 2)
                    If flag Then

                        jumpText = ss(1)
                    Else

                        jumpText = ""
                    End If

                    flag = (s1.Length = 0)
                    If flag Then s1 = "?"

                    jumpText = jumpText.ToUpper()
                    str_len = jumpText.Length
                    historyEntry = ""

                    key_name = commandKey

                    If (key_name = "T") Then

                        i_3 = 0
                        s1 = s1.ToUpper
                        historyEntry = CurrentHistoryEntry()

                        tbc = Utilities.Workspace.MainTabs

                        flag = ((s1.Length >= 1) AndAlso (s1 <> "?") AndAlso (s1 <> "*"))

                        If flag Then

                            mode = 3
                            i_2 = -1

                            For i = mode To tbc.TabCount - 1

                                s_args = tbc.TabPages(i).Text

                                s_args = s_args.Substring(s_args.IndexOf(":") + 1).ToUpper
                                flag = (s_args = s1)

                                If (flag) Then

                                    i_2 = i

                                    Exit For
                                End If
                            Next

                            flag = (i_2 = -1)
                            If flag Then

                                ShowJumpMessage("指定したページはありません")
                                Exit Sub
                            End If

                            flag = (ActivePageIndex <> i_2)
                            If flag Then

                                ctlOnFocus = CType(tbc.TabPages(i_2).Controls.Item(0), TextBox)

                                i_3 = i_2
                                flag = (str_len = 0)
                                If flag Then

                                    tbc.SelectedIndex = i_2
                                    ctlOnFocus.Select()

                                    GoTo Lbl_next2
                                End If
                            Else

                                flag = (str_len = 0)
                                If flag Then

                                    Exit Sub
                                End If
                            End If
                        Else

                            flag = (str_len = 0)
                            If flag Then

                                i_in = 5

                                GoTo Lbl_Param_Set_Of_Txt_Keyword_Is_Bad
                            End If

                            flag = (s1 = "*")
                            If flag Then

                                mode = 3
                                i_2 = -1

                                For i_3 = mode To tbc.TabCount - 1

                                    ctlOnFocus = CType(tbc.TabPages(i_3).Controls.Item(0), TextBox)

                                    s_args = ctlOnFocus.Text.ToUpper()
                                    i_2 = FindLineStartMatch(s_args, jumpText)

                                    If i_2 <> -1 Then Exit For

                                Next

                                If (i_2 = -1) Then

                                    ShowJumpMessage("すべてのテキストページのテキストの中にジャンプ先のテキストはありません")
                                    Exit Sub
                                End If

                                tbc.SelectedIndex = i_3
                                ctlOnFocus.Select()

                                GoTo Lbl_Next

                            End If

                            s1 = ""
                        End If

                        s_args = ctlOnFocus.Text.ToUpper

                        i_2 = FindLineStartMatch(s_args, jumpText)

                        flag = (i_2 = -1)

                        If flag Then

                            flag = (s1.Length = 0)
                            If flag Then

                                ShowJumpMessage("現在のテキストボックスのテキストの中にジャンプ先のテキストはありません")
                                Exit Sub
                            End If

                            flag = (i_3 <> 0)
                            If flag Then

                                tbc.SelectedIndex = i_3
                                CType(tbc.TabPages(i_3).Controls.Item(0), TextBox).Select()

                            End If
                            ShowJumpMessage("指定したページはありますが、ジャンプ先のテキストはありません")

                            GoTo Lbl_next2
                        End If

                        flag = (i_3 <> 0)
                        If flag Then

                            tbc.SelectedIndex = i_3
                            ctlOnFocus.Select()

                        End If

                        tbc = Nothing
                        GoTo Lbl_Next
                    End If

                    If key_name = "P" Then

                        If tbn_opt = 6 Then GoTo Lbl_Param_Set_Of_Txt_Keyword_Is_Bad
                        If (tbn_opt <> 1) AndAlso (tbn_opt <> 2) Then tbn_opt = 0
                        mode = Utilities.Workspace.JumpToPath(tbn_opt, 1, s1)
                        If mode = 0 Then Exit Sub

                        If (mode = 2) Then

                            ctlOnFocus = DetailBox
                            If Not ctlOnFocus.Visible Then

                                If ViewState.ActiveSide = 0 Then
                                    Utilities.Workspace.OnToggleListPane(Nothing, Nothing)
                                Else

                                    Utilities.Workspace.OnToggleTreePane(Nothing, Nothing)
                                End If
                            End If
                        Else

                            ctlOnFocus = ContentBox

                            If (Not ctlOnFocus.Visible) Then

                                If (DetailBox.Visible) AndAlso (FolderTree.Nodes(0) IsNot FolderTree.SelectedNode) Then

                                    ctlOnFocus = DetailBox
                                    Utilities.Workspace.GoToParentFolder(Nothing, Nothing)
                                Else

                                    If (ViewState.ActiveSide = 0) Then
                                        Utilities.Workspace.OnToggleTreePane(Nothing, Nothing)
                                    Else

                                        Utilities.Workspace.OnToggleListPane(Nothing, Nothing)
                                    End If
                                End If
                            End If
                        End If

                        ctlOnFocus.Select()
                        flag = (str_len = 0)
                        If flag Then

                            Exit Sub
                        End If

                        s_args = ctlOnFocus.Text.ToUpper()
                        i_2 = FindLineStartMatch(s_args, jumpText)

                        flag = (i_2 = -1)

                        If flag Then

                            flag = (s1.Length = 0)
                            If flag Then

                                ShowJumpMessage("現在のテキストボックスのテキストの中にジャンプ先のテキストはありません")
                                Exit Sub
                            End If
                            ShowJumpMessage("指定したパスのオブジェクトはありますが、ジャンプ先のテキストはありません")

                            Exit Sub
                        End If

                        GoTo Lbl_Next
                    End If
                End If
            End If
        End If

Lbl_Param_Set_Of_Txt_Keyword_Is_Bad:

        s = "'>'文字で始まる行はテキストボックスの特定の場所にジャンプします。たとえば、" & ChrW(13) & ChrW(10)
        s = s & "特定のテキストページの特定のテキストのある場所にジャンプするには、次の書式を使います。" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10)
        s = s & ">T>特定のページ名,特定のテキスト" & ChrW(13) & ChrW(10) & "    または" & ChrW(13) & ChrW(10)
        s = s & ">T>=%特定のページ名%特定のテキスト" & ChrW(13) & ChrW(10) & "   （%は区切り記号として扱われ、%以外の任意の一文字も利用できます）"
        ShowJumpMessage(s)
        Exit Sub
Lbl_Next:
        SelectTextRange(ctlOnFocus, i_2, str_len)
Lbl_next2:
        If (historyEntry.Length >= 1) Then PushHistory(historyEntry)
        PushHistory(CurrentHistoryEntry())
    End Sub

    Public Sub SelectTextRange(ByVal ctlOnFocus As TextBox, ByVal sel_pos As Integer, ByVal rangeLength As Integer)

        Dim textLength As Integer = ctlOnFocus.Text.Length

        ctlOnFocus.SelectionLength = 0
        ctlOnFocus.SelectionStart = textLength
        ctlOnFocus.ScrollToCaret()

        If (textLength = 0) OrElse ((sel_pos + rangeLength) > textLength) Then

            sel_pos = 0
            rangeLength = 0
        End If

        ctlOnFocus.SelectionStart = sel_pos
        ctlOnFocus.SelectionLength = rangeLength
        ctlOnFocus.ScrollToCaret()

        ctlOnFocus.Select()

    End Sub

    Private Function FindLineStartMatch(ByRef s As String, ByRef s_find As String) As Integer

        If (s IsNot Nothing) AndAlso (s_find.Length <> 0) Then
        Else

            Return -1
        End If

        Dim textLength, findLength, cur_pos, next_pos As Integer
        Dim flag As Boolean

        textLength = s.Length
        findLength = s_find.Length

        cur_pos = 0
        next_pos = 0

        Do
            next_pos = s.IndexOf(s_find, next_pos)
            flag = (next_pos = -1)

            If flag Then

                Return -1

            Else

                cur_pos = 0
                flag = (next_pos >= 2)
                If flag Then

                    cur_pos = s.LastIndexOf(vbCrLf, next_pos - 1)
                    flag = (cur_pos = -1)

                    If flag Then

                        cur_pos = 0
                    Else

                        cur_pos += 2
                    End If
                End If

                flag = (s.Substring(cur_pos, next_pos - cur_pos).Trim.Length = 0)

                If flag Then

                    Return next_pos
                Else

                    next_pos += findLength
                    flag = (next_pos >= textLength)

                    If flag Then

                        Return -1
                    End If
                End If
            End If

        Loop
    End Function

    Public Sub OpenObjectOrRun(ByVal s_in As String, ByVal t_s As String, ByVal source_box As TextBox, ByVal txt_page_check_point As Integer)

        Dim i_in As Integer
        Dim commandChar As Char
        Dim i_1, line_no, sourceKind, ret As Integer
        Dim s, ss, ss2, dialogTitle, dashErrorText As String

        Dim flag As Boolean
        Dim flag1, flag2 As Boolean

        i_1 = s_in.Length()
        flag = (i_1 <= 2)
        If flag Then

            i_in = 1
        Else

            flag = Not (s_in.Chars(2) = "]"c)
            If flag Then

                i_in = 2
            Else

                commandChar = Char.ToUpper(s_in.Chars(1))
                s = s_in.Substring(3).Trim
                dialogTitle = "オブジェクトを開くまたは実行する"
                flag = (commandChar = "U"c)

                If flag Then

                    flag1 = (txt_page_check_point <> -1)

                    If (flag1) Then

                        Exit Sub
                    End If

                    flag2 = (s.Length <= 4)

                    If flag2 Then GoTo LblS_55

                    ss2 = s.Substring(0, 5).ToLower

                    flag1 = Not (ss2 = "http:" OrElse ss2 = "ms-he" OrElse ss2 = "mailt" OrElse ss2 = "https")

                    If flag1 Then GoTo LblS_55

                    PrepareWindowFocus(1)

                    line_no = WindowApi.StartProcess(s, "", "")
                    Utilities.Workspace.StartPolling()
                    If line_no <= 32 Then
                        PendingActivation = 0
                        Utilities.ShowErrorTitled(s & ChrW(13) & ChrW(10) & "を開くまたは実行することができませんでした。", dialogTitle)
                    End If

                    Exit Sub
                Else

                    flag1 = (Utilities.Workspace.ViewMode = 0)
                    If flag1 Then

                        flag2 = (ActivePageIndex >= 3)
                        If flag2 Then

                            sourceKind = 1
                        Else
                            sourceKind = 0
                        End If
                    Else

                        flag1 = (Utilities.Workspace.ViewMode = 1)
                        If flag1 Then

                            sourceKind = 2
                            line_no = FolderTree.SelectedNode.ImageIndex
                        Else

                            flag2 = (ItemList.SelectedIndices(0) < CInt(ItemList.Tag))

                            If flag2 Then
                                sourceKind = 2
                            Else
                                sourceKind = 3
                            End If

                            line_no = ItemList.SelectedItems(0).ImageIndex
                        End If
                    End If

                    i_1 = HexDigitChars.IndexOf(commandChar)

                    dashErrorText = "[-]の指定は実在しているオブジェクトの説明の中でのみ有効です。"
                    ss = ""

                    flag2 = (sourceKind = 0)

                    If (flag2) Then
                        ss = "*||指定による実行" & ChrW(13) & ChrW(10)
                    End If

                    flag1 = (i_1 >= 0)

                    If (flag1) Then

                        flag = (i_1 >= 16)
                        If flag Then i_1 -= 16
                    Else

                        flag1 = (i_1 = -1) OrElse (i_1 >= 16)

                        If (flag1) Then

                            flag = (commandChar = "-"c)
                            If (flag) Then

                                flag1 = (sourceKind = 0)
                                If (flag1) Then

                                    flag2 = (Utilities.Workspace.GetActiveControl() Is ItemList)

                                    If (flag2) Then
                                        i_1 = ItemList.SelectedItems(0).ImageIndex \ NorveRaFormat.ImageStride
                                    Else
                                        i_1 = FolderTree.SelectedNode.ImageIndex \ NorveRaFormat.ImageStride
                                    End If
                                Else

                                    flag2 = (sourceKind = 1)

                                    If (flag2) Then

                                        Utilities.ShowErrorTitled(dashErrorText, dialogTitle)
                                        Exit Sub
                                    Else

                                        i_1 = line_no \ NorveRaFormat.ImageStride
                                    End If
                                End If
                            Else

                                flag2 = (commandChar = ">"c)

                                If (flag2) Then

                                    i_1 = 16
                                Else

                                    flag2 = (commandChar = "/"c)

                                    If flag2 Then

                                        flag1 = (txt_page_check_point < 0) OrElse (txt_page_check_point > 2)

                                        If (flag1) Then

                                            Exit Sub
                                        End If
                                    Else
                                        i_in = 4
                                        GoTo LblS_55
                                    End If
                                End If
                            End If
                        End If
                    End If

                    flag2 = (s.Length = 0)
                    If (flag2) Then

                        ss2 = "[" & commandChar & "]の後に実在するオブジェクトへのパスの指定が必要です。"

                        flag2 = (sourceKind = 1)
                        If (flag2) Then

                            Utilities.ShowErrorTitled("テキストページでは" & ss2, dialogTitle)
                            Exit Sub
                        End If

                        Dim target As String

                        flag2 = (sourceKind = 0)

                        If (flag2) Then

                            flag1 = (t_s.Length = 0)
                            If (flag1) Then

                                Utilities.ShowErrorTitled(ss & "実在しないオブジェクトの説明では*||" & ss2, dialogTitle)
                                Exit Sub
                            End If

                            target = t_s
                        Else

                            target = GetCurrentPath(source_box)
                            flag2 = (target.Length <= 1)

                            If (flag2) Then GoTo LblS_55

                            flag2 = (txt_page_check_point <= -1)
                            If flag2 Then

                                target = Utilities.Workspace.ExpandDrivePath(target)
                            End If
                        End If

                        flag2 = (txt_page_check_point = -1)

                        If (flag2) Then

                            ret = Utilities.GetParentDirectory(target, s)

                            flag2 = (ret <= 0)

                            If (flag2) Then

                                flag1 = (sourceKind = 0)

                                If (flag1) Then

                                    Utilities.ShowErrorTitled(ss & "実在しないオブジェクトの説明では*||" & ss2, dialogTitle)
                                    Exit Sub
                                End If

                                Utilities.ShowErrorTitled("実在しないオブジェクトの説明では" & ss2, dialogTitle)
                                Exit Sub
                            End If

                            flag2 = (ret = 2)

                            If (flag2) Then

                                flag1 = (RunMappedCommand(target, i_1, s) <= -1)

                                If flag1 Then

                                    Exit Sub
                                End If

                                PrepareWindowFocus(ret)

                                line_no = WindowApi.StartProcess(target, "", s)
                                Utilities.Workspace.StartPolling()
                            Else

                                PrepareWindowFocus(ret)

                                line_no = WindowApi.StartProcess(target, "", "")
                                Utilities.Workspace.StartPolling()
                            End If

                            flag2 = (line_no <= 32)
                            If flag2 Then

                                PendingActivation = 0

                                Utilities.ShowErrorTitled(ss & target & ChrW(13) & ChrW(10) & "を開くまたは実行することができませんでした。", dialogTitle)
                                Exit Sub
                            End If
                        Else

                            flag2 = (txt_page_check_point = -2)
                            If flag2 Then

                                Utilities.Workspace.OpenPropertiesWindow(target)
                            Else
                                flag2 = (txt_page_check_point <= 2)
                                If flag2 Then

                                    line_no = Utilities.Workspace.JumpToPath(txt_page_check_point, 1, target)
                                End If
                            End If
                        End If

                        Exit Sub
                    End If

                    flag2 = (txt_page_check_point <= -1)

                    If (flag2) Then

                        LastOpenIcon = i_1
                        line_no = Utilities.Workspace.JumpToPath(txt_page_check_point, 2, s)
                    Else
                        flag2 = (txt_page_check_point <= 2)
                        If flag2 Then

                            line_no = Utilities.Workspace.JumpToPath(txt_page_check_point, 1, s)
                        End If
                    End If

                    Exit Sub
                End If
            End If

        End If

LblS_55:

        ss2 = "'['文字で始まる行は1からＦまでの文字で実行するプログラムを識別します。たとえば、" & ChrW(13) & ChrW(10)
        ss2 = ss2 & "識別子3のプログラムを使って特定のファイルを開くには、次の書式を使います。" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10)
        ss2 = ss2 & "[3]特定のファイルのフルパス" & ChrW(13) & ChrW(10) & ChrW(13) & ChrW(10) & "[U]http:ではじまるURL    [U]を指定したときはインターネットエクスプローラで開きます。"
        MsgBox(ss2, MsgBoxStyle.Information, "オブジェクトを開くまたは実行する")

    End Sub

    Private Sub ShowJumpMessage(ByVal s0 As String)

        MsgBox(s0, MsgBoxStyle.Information, "ジャンプ")
    End Sub


    Public Sub InsertNodeReference(ByVal box As TextBox, ByVal insert_mode As Integer)

        Dim txt_page_idx As String = GetCurrentPath(box)
        Dim s2 As String
        Dim combinedText As String
        Dim flag As Boolean
        Dim referenceKind, i, delimiterIndex As Integer
        Dim delimiters As System.Text.StringBuilder

        flag = (txt_page_idx.Length = 0)

        If (flag) Then

        Else

            flag = (txt_page_idx = "?")
            If flag Then
                referenceKind = 0
                txt_page_idx = Utilities.Workspace.MainTabs.TabPages(ActivePageIndex).Text
                txt_page_idx = txt_page_idx.Substring(txt_page_idx.IndexOf(":") + 1)
            Else
                referenceKind = 1
                ' "?" stands for the drive letter; a rooted path of a system without drive letters has none.
                If Not Utilities.IsRootedWithoutDrive(txt_page_idx) Then txt_page_idx = ("?"c & txt_page_idx.Substring(1))
            End If

            Dim tb As TextBox = box
            Dim pos1, pos2, pos3, cpos As Integer

            cpos = tb.SelectionStart
            pos2 = 0

            flag = (cpos >= 2)

            If (flag) Then

                pos2 = tb.Text.LastIndexOf(vbCrLf, cpos - 1)

                flag = (pos2 = -1)

                If flag Then
                    pos2 = 0
                Else

                    pos2 += 2
                End If
            End If

            flag = (insert_mode = 0)
            If flag Then

                pos1 = tb.Text.IndexOf(vbCrLf, cpos)

                flag = (pos1 = -1)
                If flag Then

                    pos1 = tb.TextLength
                End If

                pos1 -= pos2

                s2 = tb.Text.Substring(pos2, pos1)

                pos3 = s2.IndexOf("||")

                flag = (pos3 >= 0)
                If flag Then
                    s2 = s2.Substring(0, pos3)
                End If

                s2 = s2.Trim

            Else
                s2 = "【" & Date.Now.ToString("yyyy年MM月dd日HH時mm分ss秒") & "】"
                Utilities.Workspace.SendKeysSafely(box, "{Home}" & s2 & "~")

            End If

            tb = Nothing

            flag = ((s2.Length <> 0) OrElse (referenceKind = 0))

            If (flag) Then

                flag = (s2.Length > 80)
                If flag Then
                    s2 = s2.Substring(0, 80)
                End If

                combinedText = txt_page_idx & s2

                flag = (referenceKind = 0)
                If (flag) Then

                    delimiters = New System.Text.StringBuilder("""%!@&$/:;,~^+-_")

                    For i = 40 To 126

                        flag = Not ((i = &H2A) OrElse (i = &H3F))
                        If (flag) Then delimiters.Append(ChrW(i).ToString.ToUpper)

                    Next

                Else

                    delimiters = New System.Text.StringBuilder("""</*\")

                    For i = &H21 To 126

                        delimiters.Append(ChrW(i).ToString.ToUpper)

                    Next

                End If

                delimiterIndex = -1

                For i = 0 To delimiters.Length - 1

                    flag = (combinedText.IndexOf(delimiters.Chars(i)) = -1)

                    If (flag) Then

                        delimiterIndex = i
                        Exit For
                    End If
                Next

                flag = (delimiterIndex = -1)
                If (flag) Then

                    Return
                End If

                flag = (referenceKind = 0)

                If (flag) Then

                    flag = (s2.Length = 0)

                    If (flag) Then

                        txt_page_idx = ">T>=" & delimiters.Chars(delimiterIndex) & txt_page_idx & delimiters.Chars(delimiterIndex)
                    Else

                        txt_page_idx = ">T>=" & delimiters.Chars(delimiterIndex) & txt_page_idx & delimiters.Chars(delimiterIndex) & s2
                    End If

                Else

                    txt_page_idx = ">P>=" & delimiters.Chars(delimiterIndex) & txt_page_idx & delimiters.Chars(delimiterIndex) & s2
                End If

            Else

                txt_page_idx = ">P>=" & """" & txt_page_idx & """"
            End If

            JumpCommandText = txt_page_idx
        End If
    End Sub

    Public Function GetCurrentPath(ByVal ctlOnFocus As TextBox) As String

        Dim resultPath As String

        If (ctlOnFocus Is Nothing) Then

            Return ""
        End If

        If ActivePageIndex >= 3 Then
            Return "?"
        Else

            resultPath = Utilities.Workspace.GetCurrentPath()
            If (resultPath.Length = 0) Then

                Return ""
            Else
                If Utilities.Workspace.ViewMode = 2 Then

                    If resultPath.Chars(resultPath.Length - 1) <> NorveRaFormat.DirectorySeparator Then resultPath &= NorveRaFormat.DirectorySeparator

                    resultPath &= ItemList.SelectedItems(0).Text

                End If

                Return resultPath

            End If
        End If
    End Function

    Public Function RunSelectedFile(ByVal s As String) As Integer

        Dim flag As Boolean

        flag = (NorveRaFormat.UseExtendedRanges) AndAlso (ActivePageIndex < 3) AndAlso (ItemList Is Utilities.Workspace.GetActiveControl())

        If (flag) AndAlso (ItemList.SelectedItems.Count = 1) Then
        Else
            Return 0
        End If

        Dim lstvi As ListViewItem = ItemList.SelectedItems(0)

        If (lstvi.Index < CInt(ItemList.Tag)) Then
            Return 0
        End If

        Dim i As Integer = (lstvi.ImageIndex \ NorveRaFormat.ImageStride)

        Return OpenFileObject(s, i)

    End Function


    Public Function OpenFileObject(ByVal filePath As String, ByVal idx As Integer) As Integer

        Dim s_in As String = Nothing

        If (Utilities.GetParentDirectory(filePath, s_in) <> 2) Then

            Utilities.ShowErrorTitled(filePath & ChrW(13) & ChrW(10) & "上のファイルは実在していません。", "ファイルを実行する")
            Return -1
        End If

        Dim flag As Boolean

        flag = (Utilities.LoadState = 1) AndAlso (Utilities.DefaultNewPath.ToUpper = (filePath.ToUpper))

        If (flag) Then

            Utilities.ShowErrorTitled(filePath & ChrW(13) & ChrW(10) & "自分自身は開けません。", "オブジェクトを開くまたは実行する")
            Return -1
        End If

        Dim ret As Integer

        ret = RunMappedCommand(filePath, idx, s_in)

        If (ret <= -1) Then

            Return ret
        End If

        PrepareWindowFocus(2)

        ret = WindowApi.StartProcess(filePath, "", s_in)

        Utilities.Workspace.StartPolling()

        flag = (ret <= 32)

        If (flag) Then

            PendingActivation = 0

            Utilities.ShowErrorTitled(filePath & ChrW(13) & ChrW(10) & "を開くまたは実行することができませんでした。", "オブジェクトを開くまたは実行する")
            Return -1
        End If

        Return -10

    End Function

    Public Function RunMappedCommand(ByVal s_name As String, ByVal line_no As Integer, ByVal s_pgm As String) As Integer

        Dim s_name_def As String = Nothing
        Dim t_s As String = Nothing
        Dim upperExecText, tmp_s, tmp_s1, marker, base_dir, emsg As String
        Dim entry_text As String = Nothing
        Dim idx1 As Integer
        Dim file_safe_pos As Integer = 0
        Dim t_s_idx0, t_s_idx1, pos1, pos2, ret_flag As Integer
        Dim t_s2 As Char
        Dim tp As TabPage = Nothing
        Dim t_ctl As TextBox
        Dim flag As Boolean

        Try

            If (s_name.ToUpper.EndsWith(".LNK")) Then

                If (Utilities.Workspace.ResolveShortcutWithWorkingDir(s_name, s_name_def) = 0) Then

                    If (Utilities.DirectoryExists(s_name)) Then

                        PrepareWindowFocus(1)
                        ret_flag = WindowApi.StartProcess(s_name, "", "")
                        Utilities.Workspace.StartPolling()

                        If ret_flag <= 32 Then

                            PendingActivation = 0

                            Utilities.ShowErrorTitled(s_name & ChrW(13) & ChrW(10) & "を開くことができませんでした。", "フォルダを開く")
                            Return -1
                        End If

                        Return -10
                    End If

                    Utilities.ShowErrorTitled(s_name & ChrW(13) & ChrW(10) & "実行対象のパスを取得できませんでした。", "LNKファイルの実行")
                    Return -1
                End If

                If (Utilities.DirectoryExists(s_name_def)) Then s_pgm = s_name_def
            End If

            If line_no >= 16 Then Return 0
            If (ReadExecutionText(t_s) = 0) Then Return 0

            t_s_idx0 = t_s.Length

            If t_s_idx0 <= 0 Then Return 0

            tp = Utilities.Workspace.MainTabs.TabPages(3)
            upperExecText = t_s.ToUpper

            idx1 = s_name.LastIndexOf("."c)

            flag = (idx1 = -1) OrElse (idx1 = 0) OrElse (idx1 = s_name.Length - 1) OrElse (s_name.IndexOf("\"c, idx1) >= 0)

            If flag Then idx1 = s_name.Length - 1

            tmp_s1 = s_name.Substring(idx1 + 1)
            tmp_s = tmp_s1.ToUpper

            t_s_idx1 = 0

            If tmp_s1.Length = 0 Then
                tmp_s1 = "."
                tmp_s = "."
            End If

Label_Call_Next_Pos:
            Do

                If t_s_idx1 = 0 Then
                    marker = "<>"
                ElseIf t_s_idx1 = 1 Then
                    marker = "<" & HexDigitChars.Chars(line_no) & ">"
                ElseIf t_s_idx1 = 2 Then
                    marker = "<*>"
                Else
                    Return 0
                End If

                If (t_s_idx0 >= marker.Length) AndAlso (marker = upperExecText.Substring(0, marker.Length)) Then

                    idx1 = marker.Length
                Else

                    idx1 = upperExecText.IndexOf(vbCrLf & marker)

                    If (idx1 <> -1) Then idx1 += (marker.Length + 2)
                End If

                If idx1 = -1 Then

                    t_s_idx1 += 1
                Else

                    pos1 = 0
                    pos2 = 0

                    Do

                        If (pos2 = 0) Then

                            idx1 = t_s.IndexOf(vbCrLf, idx1)
                            pos2 = 1

                            If (idx1 = -1) OrElse (idx1 + 2 >= t_s_idx0) Then

                                t_s_idx1 += 1
                                GoTo Label_Call_Next_Pos

                            End If
                        End If

                        t_s2 = t_s.Chars(idx1 + 2)

                        If t_s2 = "*"c Then

                            idx1 += 3
                            pos2 = 0

                            If pos1 = 2 Then Exit Do

                        ElseIf t_s2 = "-"c Then

                            If pos1 = 2 Then GoTo Lbl_Err_Neg_Extr_Set

                            file_safe_pos = idx1 + 3

                            If file_safe_pos >= t_s_idx0 Then GoTo Lbl_Err_Neg_Extr_Set

                            t_s2 = t_s.Chars(file_safe_pos)

                            If t_s2 = "|"c Then

                                t_s_idx1 += 1
                                GoTo Label_Call_Next_Pos
                            End If

                            If t_s2 = ">"c Then Return 0

                            If t_s2 = "/"c Then GoTo Lbl_Next_Pos_Not_Found

                            idx1 = t_s.IndexOf(vbCrLf, file_safe_pos)

                            If (idx1 = -1) OrElse (idx1 + 2 >= t_s_idx0) Then

                                t_s_idx1 += 1
                                GoTo Label_Call_Next_Pos
                            End If

                            pos1 = 2

                            If (idx1 > file_safe_pos) Then

                                entry_text = upperExecText.Substring(file_safe_pos, idx1 - file_safe_pos).Trim

                                If (entry_text.Length >= 1) Then

                                    pos1 = 0

                                    For Each ext_item As String In entry_text.Split(","c)

                                        ext_item = ext_item.Trim

                                        If (ext_item.Length = 0) Then GoTo Lbl_Err_Chk_Extr_Info

                                        If tmp_s = ext_item Then pos1 = 2
                                    Next
                                End If
                            End If

                        ElseIf (t_s2 = "+"c) OrElse (t_s2 = "'"c) Then

                            idx1 += 3
                            pos2 = 0

                        Else

                            If pos1 = 2 Then GoTo Lbl_Err_Neg_Extr_Set

                            t_s_idx1 += 1
                            GoTo Label_Call_Next_Pos
                        End If
                    Loop

                    If (idx1 >= t_s_idx0) Then Return -1

                    file_safe_pos = t_s.IndexOf(vbCrLf, idx1)

                    If file_safe_pos = -1 Then file_safe_pos = t_s_idx0
                    If idx1 = file_safe_pos Then GoTo Lbl_Next_Pos_Not_Found

                    entry_text = t_s.Substring(idx1, file_safe_pos - idx1).Trim

                    If (entry_text.Length = 0) OrElse (entry_text = "/") Then GoTo Lbl_Next_Pos_Not_Found

                    If entry_text = ">" Then Return 0

                    If entry_text <> "|" Then Exit Do

                    t_s_idx1 += 1
                End If
            Loop

            t_s2 = entry_text.Chars(0)
            t_s_idx0 = entry_text.Length

            If (t_s2 = """"c) OrElse (t_s2 = "'"c) Then

                If Not ((t_s_idx0 > 2) AndAlso (entry_text.Chars(t_s_idx0 - 1) = t_s2)) Then GoTo Label_Err_Case_1

                entry_text = entry_text.Substring(1, t_s_idx0 - 2)
            End If

            tmp_s = entry_text

            If NorveRaFormat.DataText.Length > 0 Then

                base_dir = Utilities.Workspace.RootPath
            Else

                base_dir = Environment.CurrentDirectory
            End If

            t_s_idx0 = 0
            tmp_s = Environment.ExpandEnvironmentVariables(tmp_s)

            If tmp_s.Length = 1 OrElse tmp_s.Chars(1) <> ":"c Then

                If base_dir.Length >= 4 Then base_dir &= "\"

                If tmp_s.Chars(0) = "\"c Then
                    tmp_s = base_dir & tmp_s.Substring(1)
                    t_s_idx0 = 1
                Else

                    tmp_s = base_dir & tmp_s
                    t_s_idx0 = 1
                End If
            End If

            If t_s_idx0 = 0 Then

                If Not ((tmp_s.Substring(1, 2) = ":\") OrElse (tmp_s.Substring(1, 2) = ":/")) Then GoTo Label_Err_Case_1

                If tmp_s.Chars(0) = "?"c Then
                    tmp_s = base_dir.Chars(0) & tmp_s.Substring(1)
                End If

            End If

            Try

                entry_text = New FileInfo(tmp_s).FullName

            Catch ex0 As Exception

                t_s_idx0 = -1
            End Try

            If (t_s_idx0 <> -1) Then

                PrepareWindowFocus(2)

                file_safe_pos = WindowApi.StartProcess(entry_text, """" & s_name & """", s_pgm)

                Utilities.Workspace.StartPolling()

                If (file_safe_pos <= 32) Then

                    PendingActivation = 0

                    emsg = entry_text & "の実行ファイルを使って" & ChrW(13) & ChrW(10) & s_name & ChrW(13) & ChrW(10) & "を実行することができませんでした。"

                    GoTo Lbl_Set_Emsg
                End If

                Return -10
            End If

Label_Err_Case_1:
            emsg = entry_text & ChrW(13) & ChrW(10) & "実行ファイルのパスが正しく設定されていません。"

            GoTo Lbl_Set_Emsg

Lbl_Err_Chk_Extr_Info:

            emsg = entry_text & ChrW(13) & ChrW(10) & "拡張子が正しく設定されていません。"
            idx1 = file_safe_pos

            GoTo Lbl_Set_Emsg

Lbl_Err_Neg_Extr_Set:

            emsg = entry_text & ChrW(13) & ChrW(10) & "拡張子に対する実行指定がありません。"

            idx1 = file_safe_pos

Lbl_Set_Emsg:

            Utilities.Workspace.MainTabs.SelectedTab = tp

            t_ctl = CType(tp.Controls.Item(0), TextBox)

            t_ctl.Select()
            t_ctl.SelectionLength = 0
            t_ctl.SelectionStart = idx1
            t_ctl.ScrollToCaret()

            Utilities.ShowErrorTitled(emsg, "")
            Return -1

Lbl_Next_Pos_Not_Found:

            If t_s_idx1 = 0 Then

                emsg = "<>"
            ElseIf t_s_idx1 = 1 Then
                emsg = "<" & HexDigitChars.Chars(line_no) & ">"
            Else

                emsg = "<*>"
            End If

            emsg = "ページ '" & tp.Text & "' の" & emsg & "設定により"

            Utilities.ShowErrorTitled(emsg & ChrW(13) & ChrW(10) & "拡張子 '" & tmp_s1 & "' を持つファイル名の実行は禁じられています。", "ファイルを実行する")
            Return -1

        Catch ex As Exception

            MsgBox(ex.ToString())
            Return 0
        End Try
    End Function

    Public Function ReadExecutionText(ByRef s As String) As Integer

        Dim tp As TabPage
        Dim i As Integer

        If (Utilities.Workspace.MainTabs.TabPages.Count <= 3) Then
            Return 0
        End If

        tp = Utilities.Workspace.MainTabs.TabPages.Item(3)

        s = CType(tp.Controls.Item(0), TextBox).Text

        Dim flag As Boolean

        flag = (s.Length < "===".Length) OrElse (s.Substring(0, "===".Length) <> "===")

        If flag Then
        Else
            s = ""
        End If

        i = s.IndexOf(vbCrLf & "===")
        flag = (i >= 0)

        If (flag) Then s = s.Substring(0, i)

        Return 1
    End Function

    Public Sub PushHistory(ByVal s As String)

        Dim s0 As String

        If s.Length = 0 Then
        Else

            s0 = NavigationHistory.Substring(HistoryPosition)
            HistoryPosition = 0
            HistoryOffset = 0

            Dim flag As Boolean = (s0.Length >= 1) AndAlso (s0.Substring(0, s0.IndexOf(vbCrLf)) = s)

            If (flag) Then

                NavigationHistory = s0
            Else

                NavigationHistory = s & ChrW(13) & ChrW(10) & s0

            End If
        End If
    End Sub

    Public Function CurrentHistoryEntry() As String

        Dim s As String = ActivePageIndex.ToString & "|"
        Dim name As String
        Dim flag As Boolean

        If (ActivePageIndex < 3) Then

            name = Utilities.Workspace.GetCurrentPath()

            flag = (name.Length = 0)
            If flag Then

                Return s & "||"
            Else

                s &= name

                If (Utilities.Workspace.ViewMode = 2) Then

                    Return s & "|" & ItemList.SelectedItems(0).Text & "|" & DetailBox.SelectionStart.ToString
                Else

                    flag = (ItemList Is Utilities.Workspace.GetActiveControl()) AndAlso (ItemList.SelectedIndices.Count = 1)

                    If flag Then

                        Return s & "|" & ItemList.SelectedItems(0).Text & "|"
                    Else

                        flag = (Utilities.Workspace.ViewMode = 1)

                        If flag Then
                            Return s & "||" & ContentBox.SelectionStart.ToString
                        Else

                            flag = (FolderTree Is Utilities.Workspace.GetActiveControl()) AndAlso (FolderTree.SelectedNode IsNot Nothing)

                            If flag Then

                                Return s & "||"
                            Else

                                Return s & "||"
                            End If
                        End If
                    End If
                End If
            End If
        Else
            Return s & "||" & CommandBox.SelectionStart.ToString
        End If

    End Function


    Public Sub NavigateToHistory(ByVal s0 As String, ByVal v_idx As Integer)

        Dim s_arr() As String = s0.Split("|"c)
        Dim tab_idx, char_pos, found As Integer
        Dim name_s, s_line As String
        Dim flag As Boolean

        tab_idx = Integer.Parse(s_arr(0))

        If (s_arr(3).Length = 0) Then
            char_pos = -1
        Else
            char_pos = Integer.Parse(s_arr(3))
        End If

        If (tab_idx >= 3) Then

            flag = (Utilities.Workspace.MainTabs.TabPages.Count <= tab_idx)
            If (flag) Then

                MsgBox("ジャンプ先ページ=" & s_arr(0) & ChrW(13) & ChrW(10) & "削除されています。", MsgBoxStyle.Information, "スタックジャンプ")
                Exit Sub
            Else

                Utilities.Workspace.MainTabs.SelectedIndex = tab_idx

                flag = (char_pos >= 0)
                If flag Then SelectTextRange(CommandBox, char_pos, 0)
            End If
        Else

            name_s = s_arr(1)
            s_line = s_arr(2)

            flag = (name_s.Length = 0)
            If flag Then

                Utilities.Workspace.MainTabs.SelectedIndex = tab_idx

                Exit Sub
            Else

                Utilities.Workspace.DisplayMode = 1

                flag = (Utilities.Workspace.JumpToPath(tab_idx, 3, name_s) = 0)

                If (flag) Then

                    Utilities.Workspace.DisplayMode = 0

                    Exit Sub
                Else

                    Utilities.Workspace.DisplayMode = 0

                    flag = (s_line.Length = 0)

                    If (flag) Then

                        flag = (char_pos >= 0)
                        If (flag) Then SelectTextRange(ContentBox, char_pos, 0)
                        Exit Sub
                    Else

                        found = 0

                        Dim tmp_item As ListViewItem

                        For Each tmp_item In ItemList.Items

                            flag = tmp_item.Text.ToUpper = s_line.ToUpper
                            If flag Then

                                ItemList.Select()
                                ItemList.SelectedItems.Clear()

                                tmp_item.Selected = True

                                tmp_item.Focused = True
                                EnsureItemVisible(tmp_item)

                                found = 1
                                Exit For

                            End If
                        Next
                    End If

                    flag = (found = 0)

                    If (flag) Then

                        MsgBox("ジャンプ先はリスト項目=" & s_line & ChrW(13) & ChrW(10) & "見つかりませんでした。", MsgBoxStyle.Information, "スタックジャンプ")
                        Exit Sub
                    End If

                    flag = (char_pos >= 0)

                    If (flag) Then

                        DetailBox.SelectionStart = char_pos
                        DetailBox.SelectionLength = 0
                        DetailBox.ScrollToCaret()
                        DetailBox.Select()
                    End If

                    flag = (char_pos >= 0)

                    If flag Then SelectTextRange(DetailBox, char_pos, 0)

                End If
            End If
        End If
    End Sub

    Public Sub GoBackInHistory()

        Dim s_line, targetEntry, prev_entry As String
        Dim historyLength, next_pos As Integer
        Dim flag As Boolean

        historyLength = NavigationHistory.Length

        flag = (historyLength = 0)
        If flag Then

            Exit Sub
        End If

        flag = (HistoryPosition >= historyLength)

        If flag Then

            MsgBox("これより後に戻る位置はありません")
            Exit Sub
        End If

        next_pos = NavigationHistory.IndexOf(vbCrLf, HistoryPosition) + 2
        targetEntry = NavigationHistory.Substring(HistoryPosition, next_pos - HistoryPosition - 2)

        s_line = CurrentHistoryEntry()

        flag = (HistoryPosition = 0)

        If flag Then

            flag = (s_line <> targetEntry)

            If flag Then

                flag = (s_line.Length = 0)

                If flag Then

                    HistoryOffset = 0
                    HistoryPosition = next_pos
                Else

                    NavigationHistory = s_line & ChrW(13) & ChrW(10) & NavigationHistory.Substring(HistoryPosition)
                    HistoryOffset = s_line.Length + 2
                    HistoryPosition = next_pos + HistoryOffset
                End If
            Else

                HistoryPosition = next_pos

                GoBackInHistory()
                Exit Sub
            End If
        Else

            flag = (targetEntry = s_line)

            If flag Then

                HistoryOffset = HistoryPosition
                HistoryPosition = next_pos

            Else

                prev_entry = NavigationHistory.Substring(HistoryOffset, HistoryPosition - HistoryOffset - 2)

                flag = (s_line.Length >= 1) AndAlso (s_line <> prev_entry)

                If flag Then

                    NavigationHistory = NavigationHistory.Substring(0, HistoryPosition) & s_line & ChrW(13) & ChrW(10) & NavigationHistory.Substring(HistoryPosition)
                    HistoryOffset = HistoryPosition
                    HistoryPosition = next_pos + s_line.Length + 2
                Else
                    HistoryOffset = HistoryPosition
                    HistoryPosition = next_pos
                End If
            End If
        End If

        NavigateToHistory(targetEntry, 1)
    End Sub

    Public Sub GoForwardInHistory()

        Dim flag As Boolean
        Dim s_line, targetEntry, next_entry As String
        Dim historyLength, entryStart As Integer

        historyLength = NavigationHistory.Length

        flag = (historyLength = 0)
        If flag Then

            Exit Sub
        End If

        s_line = CurrentHistoryEntry()

        flag = (HistoryOffset = 0)
        If flag Then

            flag = (HistoryPosition = 0)

            If flag Then

                MsgBox("これより前に進む位置はありません")
                Exit Sub
            End If

            targetEntry = NavigationHistory.Substring(0, NavigationHistory.IndexOf(vbCrLf))

            flag = (targetEntry = s_line)

            If (flag) Then

                MsgBox("これより前に進む位置はありません")
            Else

                flag = (s_line.Length > 0)

                If flag Then

                    HistoryPosition = NavigationHistory.Length
                    NavigationHistory &= s_line & ChrW(13) & ChrW(10)

                Else
                    HistoryPosition = 0

                End If

                NavigateToHistory(targetEntry, 2)
            End If
        Else

            entryStart = NavigationHistory.LastIndexOf(vbCrLf, HistoryOffset - 3)

            flag = (entryStart = -1)

            If flag Then
                entryStart = 0
            Else
                entryStart += 2
            End If

            targetEntry = NavigationHistory.Substring(entryStart, HistoryOffset - entryStart - 2)

            flag = (targetEntry <> s_line)

            If flag Then

                next_entry = NavigationHistory.Substring(HistoryOffset, HistoryPosition - HistoryOffset - 2)

                flag = (s_line.Length >= 1) AndAlso (s_line <> next_entry)
                If flag Then

                    NavigationHistory = NavigationHistory.Substring(0, HistoryOffset) & s_line & ChrW(13) & ChrW(10) & NavigationHistory.Substring(HistoryOffset)
                End If
            End If
            HistoryPosition = HistoryOffset
            HistoryOffset = entryStart

            flag = (HistoryOffset = 0)
            If flag Then

                HistoryPosition = 0
            End If
            NavigateToHistory(targetEntry, 2)
        End If
    End Sub

    Public Sub RecordHistory()

        PushHistory(CurrentHistoryEntry())

    End Sub


    Public Sub ClearHistory()

        NavigationHistory = ""
        HistoryPosition = 0
        HistoryOffset = 0
    End Sub

    Public Sub ActivateTargetWindow()

        Dim opt_idx As Integer = PendingActivation
        Dim hwnd, win_state As Integer
        Dim left_pos, full_w, half_w, top_pos, full_h, half_h As Integer
        Dim x, y, w, h As Integer
        Dim al As ArrayList
        Dim scr As Rectangle

        PendingActivation = 0

        If opt_idx = 0 Then Exit Sub

        If opt_idx = -1 Then

            If WindowCommand = 9 Then

                Utilities.Workspace.WindowState = FormWindowState.Maximized

                Exit Sub
            End If

            If WindowCommand = 10 Then

                Utilities.Workspace.WindowState = FormWindowState.Minimized

                Exit Sub
            End If

            hwnd = Utilities.Workspace.Handle.ToInt32

            If Utilities.Workspace.WindowState = FormWindowState.Maximized Then
                win_state = 0
            Else
                win_state = 1
            End If
        ElseIf opt_idx = -2 Then

            hwnd = TargetWindowHandle

            al = New ArrayList
            WindowApi.BringToFront(hwnd)
            WindowApi.CollectWindows(al)

            If CInt(al.Item(2)) = -3 Then

                WindowApi.RestoreWindow(hwnd)

                hwnd = WindowApi.GetForegroundWindow()

                WindowApi.BringToFront(hwnd)
            End If

            TargetWindowHandle = hwnd

            If WindowCommand = 0 Then

                If WindowApi.IsIconic(hwnd) <> 0 Then WindowApi.RestoreWindow(hwnd)

                Exit Sub
            End If

            If WindowCommand = 9 Then

                WindowApi.BringToFront(hwnd)
                WindowApi.MaximizeWindow(hwnd)

                Exit Sub
            End If

            If WindowCommand = 10 Then
                WindowApi.MinimizeWindow(hwnd)

                Exit Sub
            End If

            WindowApi.BringToFront(hwnd)
            WindowApi.RestoreWindow(hwnd)
            WindowApi.RestoreWindow(hwnd)
            win_state = 1
        Else
            al = New ArrayList
            WindowApi.CollectWindows(al)

            If (TargetWindowHandle = 0) OrElse (al.Count <= (TargetWindowHandle + 1)) Then

                PendingActivation = 0

                Exit Sub
            End If

            If Utilities.Workspace.Handle.ToInt32 = CInt(al.Item(TargetWindowHandle)) Then

                If al.Count <= WindowListCount Then
                    PendingActivation = PendingActivation + 1

                    Application.DoEvents()
                    Exit Sub
                End If

                TargetWindowHandle = TargetWindowHandle + 3
            End If

            hwnd = CInt(al.Item(TargetWindowHandle))
            win_state = CInt(al.Item(TargetWindowHandle + 1))

            If WindowCommand = 0 Then

                If WindowApi.IsIconic(hwnd) <> 0 Then WindowApi.RestoreWindow(hwnd)

                Exit Sub
            End If

            If WindowCommand = 9 Then

                WindowApi.BringToFront(hwnd)
                WindowApi.MaximizeWindow(hwnd)

                Exit Sub
            End If

            If WindowCommand = 10 Then
                WindowApi.MinimizeWindow(hwnd)

                Exit Sub
            End If
        End If

        PendingActivation = 0

        WindowApi.BringToFront(hwnd)

        If win_state = 0 Then
            WindowApi.RestoreWindow(hwnd)
        End If

        If WindowCommand = 0 Then
            Exit Sub
        End If

        scr = Screen.PrimaryScreen.WorkingArea
        left_pos = scr.Left
        full_w = scr.Right - left_pos

        half_w = full_w \ 2
        top_pos = scr.Top
        full_h = scr.Bottom - top_pos

        half_h = full_h \ 2

        Select Case WindowCommand

            Case 1
                x = left_pos
                w = half_w
                y = top_pos
                h = full_h

            Case 2
                x = left_pos + half_w
                w = half_w
                y = top_pos
                h = full_h

            Case 3
                x = left_pos
                w = full_w
                y = top_pos
                h = half_h

            Case 4
                x = left_pos
                w = full_w
                y = top_pos + half_h
                h = half_h

            Case 5
                x = left_pos
                w = half_w
                y = top_pos
                h = half_h

            Case 6
                x = left_pos + half_w
                w = half_w
                y = top_pos
                h = half_h

            Case 7
                x = left_pos
                w = half_w
                y = top_pos + half_h
                h = half_h

            Case 8
                x = left_pos + half_w
                w = half_w
                y = top_pos + half_h
                h = half_h

            Case Else
                Exit Sub
        End Select

        WindowApi.MoveWindowTo(hwnd, x, y, w, h)
    End Sub

    Public Sub PrepareWindowFocus(ByVal opt_idx As Integer)

        Dim al As ArrayList
        Dim idx1, idx2 As Integer

        WindowCommand = 0
        PendingActivation = 0
        Utilities.Workspace.RefreshTimer.Enabled = False

        If Utilities.Workspace.ActiveItemIndex >= 0 Then
            WindowCommand = Utilities.Workspace.ActiveItemIndex
        ElseIf WindowApi.OpenedAsHtml = 1 Then
            WindowApi.OpenedAsHtml = 0
        ElseIf Utilities.Workspace.DropState = 1 Then
            Utilities.Workspace.DropState = 0
        Else
            WindowCommand = CInt(Utilities.Workspace.ActiveItem.Tag)
        End If

        al = New ArrayList

        idx1 = Utilities.Workspace.Handle.ToInt32

        WindowApi.CollectWindows(al)

        If al.Count <= 2 Then Exit Sub

        TargetWindowHandle = 0

        For idx2 = 1 To al.Count - 1 Step 3
            If CInt(al.Item(idx2)) = idx1 Then
                TargetWindowHandle = idx2

                Exit For
            End If
        Next

        If TargetWindowHandle = 0 Then Exit Sub

        WindowListCount = al.Count
        PendingActivation = 1

    End Sub

    Public Sub SaveCaretPosition(ByVal ctlOnFocus As TextBox)

        PreviousCaretPosition = CaretPosition
        CaretPosition = ctlOnFocus.SelectionStart

    End Sub

    Public Sub SelectWordAt(ByVal ctlOnFocus As TextBox, ByVal cpos As Integer)

        Dim s As String = ctlOnFocus.Text
        Dim t_rt, pos1, pos2, pos3, i, j, line_len As Integer
        Dim t_s As Char
        Dim flag As Boolean

        line_len = s.Length

        ctlOnFocus.SelectionStart = cpos
        ctlOnFocus.SelectionLength = 0

        flag = (line_len <= cpos)
        If Not flag Then

            t_s = s.Chars(cpos)

            flag = Char.IsWhiteSpace(t_s)

            If (flag) Then

                flag = (t_s = ControlChars.Cr)
                If Not flag Then

                    Exit Sub
                End If
            Else
                flag = (Char.IsPunctuation(t_s)) OrElse (Char.IsSymbol(t_s))

                If flag Then

                    flag = (t_s <> "_"c)
                    If flag Then

                        ctlOnFocus.SelectionLength = 1
                        Exit Sub
                    End If
                End If

                t_rt = 1
            End If
        End If

        pos1 = 0
        flag = (cpos >= 2)

        If (flag) Then

            pos1 = s.LastIndexOf(vbCrLf, cpos - 1)
            flag = (pos1 = -1)

            If flag Then

                pos1 = 0
            Else

                pos1 += 2
            End If
        End If

        pos2 = s.IndexOf(vbCrLf, cpos)
        flag = (pos2 = -1)

        If flag Then
            pos2 = line_len
        End If

        line_len = pos2 - pos1

        flag = (t_rt = 0)
        If flag Then

            ctlOnFocus.SelectionStart = pos1
            ctlOnFocus.SelectionLength = line_len
            Exit Sub
        End If

        flag = (Char.IsNumber(t_s))
        If (flag) Then

            pos3 = 1
        Else
            flag = Char.IsLower(t_s) OrElse Char.IsUpper(t_s) OrElse (t_s = "_"c)
            If flag Then
                pos3 = 2
            Else
                pos3 = 3
            End If
        End If

        Select Case pos3

            Case 1

                For i = cpos + 1 To pos2 - 1

                    t_s = s.Chars(i)

                    If Not Char.IsNumber(t_s) Then

                        flag = (t_s <> "."c) AndAlso (t_s <> "．"c)
                        If (flag) Then

                            ctlOnFocus.SelectionLength = 1
                            Exit For
                        End If
                    End If
                Next

                For j = cpos - 1 To pos1 Step -1

                    t_s = s.Chars(j)

                    flag = (Not Char.IsNumber(t_s))

                    If (flag) Then

                        flag = (t_s <> "."c) AndAlso (t_s <> "．"c)

                        If (flag) Then

                            ctlOnFocus.SelectionLength = 1
                            Exit For
                        End If
                    End If
                Next
            Case 2

                For i = cpos + 1 To pos2 - 1

                    t_s = s.Chars(i)

                    flag = (Char.IsPunctuation(t_s)) OrElse (Char.IsSymbol(t_s)) OrElse (Char.IsWhiteSpace(t_s))

                    If (flag) Then

                        flag = (t_s <> "_"c)
                        If (flag) Then

                            ctlOnFocus.SelectionLength = 1
                            Exit For
                        End If
                    Else
                        flag = Not (Char.IsLower(t_s)) AndAlso Not (Char.IsUpper(t_s)) AndAlso Not (Char.IsNumber(t_s))

                        If flag Then

                            Exit For
                        End If
                    End If
                Next

                For j = cpos - 1 To pos1 Step -1

                    t_s = s.Chars(j)

                    flag = (Char.IsPunctuation(t_s)) OrElse (Char.IsSymbol(t_s)) OrElse (Char.IsWhiteSpace(t_s))

                    If (flag) Then

                        flag = (t_s <> "_"c)

                        If (flag) Then

                            ctlOnFocus.SelectionLength = 1
                            Exit For
                        End If
                    Else
                        flag = (Not Char.IsLower(t_s)) AndAlso (Not Char.IsUpper(t_s)) AndAlso (Not Char.IsNumber(t_s))

                        If flag Then

                            Exit For
                        End If
                    End If
                Next
            Case 3

                For i = cpos + 1 To pos2 - 1

                    t_s = s.Chars(i)

                    flag = (Char.IsPunctuation(t_s)) OrElse (Char.IsSymbol(t_s)) OrElse (Char.IsWhiteSpace(t_s))

                    If (flag) Then
                        Exit For
                    End If

                    flag = Char.IsLower(t_s) OrElse Char.IsUpper(t_s) OrElse Char.IsNumber(t_s)

                    If flag Then
                        Exit For
                    End If
                Next

                For j = cpos - 1 To pos1 Step -1

                    t_s = s.Chars(j)

                    flag = (Char.IsPunctuation(t_s)) OrElse (Char.IsSymbol(t_s)) OrElse (Char.IsWhiteSpace(t_s))

                    If (flag) Then
                        Exit For
                    End If

                    flag = Char.IsLower(t_s) OrElse Char.IsUpper(t_s) OrElse Char.IsNumber(t_s)

                    If flag Then
                        Exit For
                    End If
                Next
            Case Else

                Exit Sub
        End Select

        ctlOnFocus.SelectionStart = j + 1

        ctlOnFocus.SelectionLength = i - cpos + cpos - (j + 1)

    End Sub
End Module
