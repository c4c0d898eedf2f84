' Restructures the folder tree and the flat text NorveRaFormat.DataText together: merging a
' one-child chain into one node, splitting a node whose name holds DirectorySeparator into a
' chain, linking or unlinking whole subtrees, and changing an entry's mark character, plus help
' and about menu handlers. Each node's NodeTag.Index is the offset of its entry, which holds a
' lead character, a mark character at Index + 1, the name from Index + 2, optionally
' TerminatorChar and suffix text, and ends at SeparatorChar. Merge, split and mark edits rewrite
' DataText in place; link and unlink build text in TreeExporter.OutputBuilder and hand it to
' CommitPathEdit.
Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Merges the chain around SourceRoot in which each node except the lowest has exactly one
    ''' child and a HitCount of zero or less. The top node of the chain keeps its place and takes
    ''' the joined names plus the lowest node's images, HitCount and children; the merged entry
    ''' replaces the chain's entries in DataText, and the suffixes of all chain levels go into
    ''' ContentBox as headed blocks.
    ''' </summary>
    Private Sub MergeWithParentClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HistoryItem.Click

        ' 一本道の下層ノードを一つのノードに結合する処理

        ' [対象判定]
        Dim chainLength As Integer = 0
        If TreeExporter.SourceRoot.Parent Is Nothing Then Exit Sub
        Dim t_up1 As TreeNode = TreeExporter.SourceRoot
        Dim t_up2 As TreeNode
        ' Walks upward while the parent has exactly one child, a HitCount of zero or less, and a
        ' parent of its own, so a top-level node never joins the chain; each step adds one to
        ' chainLength.
        Do
            t_up2 = t_up1.Parent
            If t_up2.Parent Is Nothing Then Exit Do
            If t_up2.GetNodeCount(False) = 1 AndAlso CType(t_up2.Tag, NodeTag).HitCount <= 0 Then
            Else
                Exit Do
            End If
            t_up1 = t_up1.Parent : chainLength += 1 : t_up2 = Nothing
        Loop
        ' t_upTarget is now the highest chain node; it is SourceRoot itself when the first parent
        ' fails the test.
        Dim t_upTarget As TreeNode = t_up1

        t_up1 = TreeExporter.SourceRoot
        ' Walk down the same way. A parent, SourceRoot and one child give chainLength = 2, and the
        ' +1 below makes 3 nodes.
        Do
            t_up2 = t_up1
            If t_up2.GetNodeCount(False) = 1 AndAlso CType(t_up2.Tag, NodeTag).HitCount <= 0 Then
            Else
                Exit Do
            End If
            ' Only FirstNode is followed, which is the sole child because the test above required
            ' a child count of one.
            t_up1 = t_up2.FirstNode : chainLength += 1 : t_up2 = Nothing
        Loop
        ' Zero means neither walk moved, so SourceRoot has no mergeable neighbour and nothing
        ' changes.
        If chainLength = 0 Then Exit Sub
        ' Adds the lowest node, where the downward walk stopped without counting it.
        chainLength += 1

        ' [文字列作成]
        Dim suffixBlocks As String = ""
        Dim t_upWork As TreeNode = t_upTarget
        Dim chainPath As String = BuildNodePath(t_upWork, False)
        ' This is where the target's own name starts in its full path. Substring(nameStart) later
        ' leaves only the joined chain names, e.g. "a/b/c".
        Dim nameStart As Integer = chainPath.Length - t_upWork.Text.Length
        ' Each suffix block gets a header line such as "<2/3> " followed by that level's path; the
        ' top node is level 1.
        Dim headerTail As String = "/" & chainLength.ToString & "> "
        Dim levelSuffix As String
        ' Moves t_upWork down one level per pass through FirstNode and grows chainPath by one
        ' name, so each header shows the path down to that level; levels with an empty suffix add
        ' no block, and blocks are joined by CR LF.
        For level As Integer = 1 To chainLength
            t_up2 = t_upWork
            levelSuffix = GetNodeSuffix(t_upWork)
            If levelSuffix.Length > 0 Then
                If suffixBlocks.Length > 0 Then suffixBlocks &= Chr(13) & Chr(10)
                suffixBlocks = suffixBlocks & "<" & level.ToString & headerTail & chainPath & Chr(13) & Chr(10) & levelSuffix
            End If
            ' Stopping here leaves t_upWork on the lowest chain node, which the steps below use as
            ' the source of index, images and children.
            If level = chainLength Then Exit For
            t_upWork = t_up2.FirstNode : chainPath &= NorveRaFormat.DirectorySeparator & t_upWork.Text : t_up2 = Nothing
        Next
        chainPath = chainPath.Substring(nameStart)

        ' [名称行・文字列の登録]
        Dim bottomIndex As Integer = CType(t_upWork.Tag, NodeTag).Index
        Dim topIndex As Integer = CType(t_upTarget.Tag, NodeTag).Index
        ' Finds the end of the lowest entry; the merged text replaces everything from the top
        ' entry up to this separator.
        Dim separatorPos As Integer = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, bottomIndex)
        ' An entry reaching SeparatorChar within two characters has no name, so the merge is
        ' dropped before any state is touched.
        If separatorPos <= bottomIndex + 2 Then Exit Sub

        ' The same sequence runs before the split, link and mark edits: labels and snapshot
        ' captured, PendingIndex set to 1, tab 0 shown with SourceRoot selected, and ClearTabs(3)
        ' called before DataText changes.
        CaptureSelectionLabels()
        CaptureSnapshot()
        Utilities.PendingIndex = 1
        Dim oldNavi As Integer = TreeSearchEngine.ActivePageIndex

        MainTabs.SelectedIndex = 0               '前へ
        TreeSearchEngine.FolderTree.Select()
        TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.SourceRoot
        ClearTabs(3)

        ' The merged entry takes the top entry's lead character, the lowest entry's mark character
        ' and the joined names.
        Dim outLine As String = NorveRaFormat.DataText(topIndex) & NorveRaFormat.DataText(bottomIndex + 1) & chainPath
        Dim spanLength As Integer = separatorPos - topIndex
        ' Reads the lowest entry's own suffix, the text after its first TerminatorChar; without a
        ' terminator it is empty.
        Dim bottomSuffix As String = NorveRaFormat.DataText.Substring(bottomIndex, separatorPos - bottomIndex)
        Dim terminatorPos As Integer = bottomSuffix.IndexOf(NorveRaFormat.TerminatorChar)
        If terminatorPos <> -1 Then
            bottomSuffix = bottomSuffix.Substring(terminatorPos + 1)
        Else
            bottomSuffix = ""
        End If
        ' TerminatorChar is written even when the lowest entry had none, so the merged entry
        ' always has one.
        outLine &= NorveRaFormat.TerminatorChar & bottomSuffix
        ' Worked case with one-character separators: entries a at 100, b at 104 and c at 108 with
        ' its separator at 111 give spanLength 11; outLine is 2 + 5 for "a/b/c" plus the
        ' terminator, 8 characters, so 3 spaces are added.
        Dim padLength As Integer = spanLength - outLine.Length
        outLine &= Space(padLength)
        ' DataText keeps its length. outLine is padded up to spanLength, the span from the chain's
        ' first entry to the bottom entry's separator, so Index offsets held by other nodes stay
        ' valid. The upper entries' suffixes are dropped here and live on only in suffixBlocks.
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, topIndex) & outLine & NorveRaFormat.DataText.Substring(separatorPos)

        ' [ノードの操作]
        TreeSearchEngine.FolderTree.BeginUpdate()
        ' The top node takes over the lowest node's images, name and HitCount; removing its only
        ' child drops the rest of the chain from the tree.
        With t_upTarget
            .ImageIndex = t_upWork.ImageIndex
            .SelectedImageIndex = t_upWork.SelectedImageIndex
            .Text = chainPath
            '-----
            .FirstNode.Remove()
            CType(.Tag, NodeTag).HitCount = CType(t_upWork.Tag, NodeTag).HitCount
            If t_upWork.GetNodeCount(False) > 0 Then
                Dim t_upp5 As TreeNode
                For upp1 As Integer = 0 To t_upWork.GetNodeCount(False) - 1
                    ' Nodes(0) is taken on each pass because removing a node shifts the others
                    ' down; the count is read once when the For starts, so every child moves to
                    ' the top node in order.
                    t_upp5 = t_upWork.Nodes(0) : t_upp5.Remove()
                    .Nodes.Add(t_upp5)
                Next
            End If
        End With
        ' SelectedNode is cleared and the tree's Tag set to -1 before t_upTarget is selected, so
        ' the selection moves from nothing to the merged node.
        TreeSearchEngine.FolderTree.SelectedNode = Nothing
        TreeSearchEngine.FolderTree.Tag = -1
        TreeSearchEngine.FolderTree.SelectedNode = t_upTarget
        TreeSearchEngine.FolderTree.EndUpdate()
        TreeSearchEngine.ContentBox.Select()
        ' The suffix blocks, the lowest entry's included, are placed in ContentBox while it has
        ' focus, and EditState is then set to 2.
        TreeSearchEngine.ContentBox.Text = suffixBlocks
        EditState = 2

        ' [表示の復元]
        TreeSearchEngine.FolderTree.Select()
        RestoreSelection()
        ' A nonzero page from before the edit is shown again and its selected node expanded.
        If oldNavi <> 0 Then
            MainTabs.SelectedIndex = oldNavi
            TreeSearchEngine.FolderTree.Select()
            TreeSearchEngine.FolderTree.SelectedNode.Expand()
        End If
    End Sub

    ''' <summary>
    ''' Returns the suffix of a node's entry, the text between the first TerminatorChar and
    ''' SeparatorChar. It is empty when the entry has no name (separator within two characters of
    ''' Index) or no terminator; for lead, mark, "ab", terminator, "xy", separator it returns "xy".
    ''' </summary>
    Private Function GetNodeSuffix(ByVal t As TreeNode) As String

        ' [対象節の名称決定文を返す]

        Dim p As Integer = CType(t.Tag, NodeTag).Index
        Dim separatorPos As Integer = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, p)
        If separatorPos <= p + 2 Then Return ""
        Dim entryText As String = NorveRaFormat.DataText.Substring(p, separatorPos - p)
        Dim terminatorPos As Integer = entryText.IndexOf(NorveRaFormat.TerminatorChar)
        If terminatorPos = -1 Then Return ""
        Return entryText.Substring(terminatorPos + 1)
    End Function

    ''' <summary>
    ''' Splits SourceRoot, whose name holds DirectorySeparator, into a chain: one new node per piece
    ''' except the last, with SourceRoot kept as the last node along with its children. DataText
    ''' gets one entry per piece in place of the old entry, and ContentBox is padded by the same
    ''' length change.
    ''' </summary>
    Private Sub SplitNodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThemeItem.Click

        ' 区切り文字を含むノードを下層のノードに分割する処理

        ' [設定の取得]
        Dim markChar As Char = ChrW(AscW(NorveRaFormat.RangeEndChar) + If(NorveRaFormat.UseExtendedRanges, NorveRaFormat.LowNibbleMask - 1, 0))
        Dim newImageIndex As Integer = 0 + If(NorveRaFormat.UseExtendedRanges, NorveRaFormat.LowNibbleMask - 1, 0) * NorveRaFormat.ImageStride
        Dim newSelectedImageIndex As Integer = 8 + If(NorveRaFormat.UseExtendedRanges, NorveRaFormat.LowNibbleMask - 1, 0) * NorveRaFormat.ImageStride

        ' [現行の文字列の情報]
        Dim entryIndex As Integer = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
        Dim separatorPos As Integer = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, entryIndex)
        ' The entry needs more than four characters before its separator; shorter entries are left
        ' alone.
        If separatorPos <= entryIndex + 4 Then Exit Sub
        Dim entryLength As Integer = separatorPos - entryIndex
        Dim oldSuffix As String = NorveRaFormat.DataText.Substring(entryIndex, entryLength)
        ' The mark at Index + 1 goes onto the last piece, which stays SourceRoot.
        Dim oldMark As Char = oldSuffix(1)
        Dim terminatorPos As Integer = oldSuffix.IndexOf(NorveRaFormat.TerminatorChar)
        ' Unlike GetNodeSuffix, this keeps TerminatorChar at the start of oldSuffix so it can be
        ' appended as is.
        If terminatorPos <> -1 Then oldSuffix = oldSuffix.Substring(terminatorPos) Else oldSuffix = ""
        Dim nodeText As String = TreeExporter.SourceRoot.Text

        ' [文字列の組み立て]
        Dim segments() As String = (nodeText).Split(NorveRaFormat.DirectorySeparator)
        ' Splitting "a/b/c" gives 3 segments; a name with no separator gives 1 and stops the
        ' split.
        Dim segmentCount As Integer = segments.Length
        If segmentCount <= 1 Then Exit Sub
        ' Holds the whole chain; the last slot is filled with SourceRoot after the tree edit.
        Dim chainNodes(segmentCount - 1) As TreeNode


        Dim segmentIndex As Integer
        Dim newText As String

        For segmentIndex = 0 To segmentCount - 2
            chainNodes(segmentIndex) = New TreeNode(segments(segmentIndex))
            chainNodes(segmentIndex).ImageIndex = newImageIndex
            chainNodes(segmentIndex).SelectedImageIndex = newSelectedImageIndex
        Next
        ' The first new node takes over SourceRoot's old offset, since its entry starts where the
        ' old one did.
        chainNodes(0).Tag = New NodeTag(entryIndex)
        ' The first entry keeps the old lead character and the later ones start with
        ' DashMarkerChar. All but the last use the markChar mark and end in SeparatorChar.
        newText = NorveRaFormat.DataText.Substring(entryIndex, 1) & markChar & segments(0) & NorveRaFormat.SeparatorChar
        For segmentIndex = 1 To segmentCount - 2
            ' Each middle node's offset is where its entry starts, taken from newText's length
            ' before its own text is added.
            chainNodes(segmentIndex).Tag = New NodeTag(entryIndex + newText.Length)
            newText &= NorveRaFormat.DashMarkerChar & markChar & segments(segmentIndex) & NorveRaFormat.SeparatorChar
        Next
        ' Offset of the last piece's entry, which SourceRoot takes below.
        Dim lastEntryIndex As Integer = entryIndex + newText.Length
        ' After the loop above, segmentIndex equals segmentCount - 1 even when the body never ran, so
        ' this is the last piece. It keeps the old mark oldMark and the old suffix oldSuffix, which
        ' starts at the terminator.
        newText &= NorveRaFormat.DashMarkerChar & oldMark & segments(segmentIndex) & oldSuffix
        ' Worked case for "a/b" with no terminator or padding: the old entry is lead, mark, "a/b"
        ' (5 characters) and the new text is lead, mark, "a", separator, dash, mark, "b" (7), so
        ' lengthDelta is 2. DataText keeps its total length, because after newText it resumes
        ' lengthDelta characters past the old separator.
        Dim lengthDelta As Integer = newText.Length - entryLength
        Dim spaceAdjust As Integer
        ' Without a terminator the content box gets one space fewer, and a split whose text grows
        ' by exactly one character in that case is dropped before any state changes.
        If oldSuffix.Length = 0 Then
            spaceAdjust = -1
            If lengthDelta = 1 Then Exit Sub
        Else
            spaceAdjust = 0
        End If

        ' [操作の開始]
        CaptureSelectionLabels()
        ' Same pre-edit sequence as the merge; SourceRoot's images are saved below so it can get
        ' them back after it moves.
        CaptureSnapshot()
        Utilities.PendingIndex = 1
        Dim oldNavi As Integer = TreeSearchEngine.ActivePageIndex
        MainTabs.SelectedIndex = 0               '前へ
        TreeSearchEngine.FolderTree.Select()
        TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.SourceRoot
        ClearTabs(3)
        Dim p_OldImage As Integer = TreeExporter.SourceRoot.ImageIndex
        Dim p_OldSelectImage As Integer = TreeExporter.SourceRoot.SelectedImageIndex

        TreeSearchEngine.ContentBox.Select()
        With TreeSearchEngine.ContentBox
            ' The content box grows by the same lengthDelta spaces, or one fewer when the entry has
            ' no terminator. This runs while SourceRoot is still selected and before DataText is
            ' rewritten.
            .Text = .Text & Space(lengthDelta + spaceAdjust)
        End With
        EditState = 2
        TreeSearchEngine.FolderTree.Select()

        '文字列の反映
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, entryIndex) & newText & NorveRaFormat.DataText.Substring(separatorPos + lengthDelta)

        '行選択の反映
        TreeSearchEngine.FolderTree.BeginUpdate()
        ' SourceRoot's position and parent are read before removal so the chain head can be
        ' inserted in the same place.
        Dim oldIndex As Integer = TreeExporter.SourceRoot.Index
        Dim parentNode As TreeNode = TreeExporter.SourceRoot.Parent
        TreeExporter.SourceRoot.Remove()
        ' SourceRoot becomes the last node of the new chain and moves to lastEntryIndex, the last
        ' entry's offset, so its children and NodeTag stay with it.
        CType(TreeExporter.SourceRoot.Tag, NodeTag).Index = lastEntryIndex
        ' SourceRoot fills the last slot and takes the last piece as its name.
        chainNodes(segmentCount - 1) = TreeExporter.SourceRoot
        TreeExporter.SourceRoot.Text = segments(segmentCount - 1)
        ' Links from the bottom up, each node under the one before it, so chainNodes(0) ends up
        ' holding the whole chain.
        For segmentIndex = segmentCount - 1 To 1 Step -1
            chainNodes(segmentIndex - 1).Nodes.Add(chainNodes(segmentIndex))
        Next
        parentNode.Nodes.Insert(oldIndex, chainNodes(0))
        ' The new nodes use newImageIndex, but SourceRoot gets back the images saved before the
        ' edit.
        TreeExporter.SourceRoot.ImageIndex = p_OldImage
        TreeExporter.SourceRoot.SelectedImageIndex = p_OldSelectImage
        TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.SourceRoot
        TreeSearchEngine.FolderTree.EndUpdate()
        TreeExporter.SourceRoot.EnsureVisible()

        RestoreSelection()           '表示の復帰

        If oldNavi <> 0 Then
            MainTabs.SelectedIndex = oldNavi
            TreeSearchEngine.FolderTree.Select()
            TreeSearchEngine.FolderTree.SelectedNode.Expand()
        End If
    End Sub

    ''' <summary>
    ''' Handles every style menu item: the clicked item's Tag, a number as text, picks the first
    ''' matching item in SplitToolButton's drop-down, whose image and Tag the button takes;
    ''' Integer.Parse throws if the Tag is not a number.
    ''' </summary>
    Private Sub SelectDropDownItem(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles _
            EnglishItem.Click, FrenchItem.Click, GermanItem.Click, _
            SpanishItem.Click, ItalianItem.Click, PortugueseItem.Click, _
            MenuItem01.Click, MenuItem02.Click, MenuItem03.Click, _
            MenuItem04.Click, MenuItem05.Click, MenuItem06.Click, _
            MenuItem07.Click, MenuItem08.Click, MenuItem09.Click, _
            MenuItem10.Click


        ' スタイルメニューを選択した時の処理

        ' [データの保持]
        Dim str_m1 As String = CStr(CType(sender, ToolStripMenuItem).Tag)
        For Each tis As ToolStripItem In SplitToolButton.DropDownItems
            If CStr(tis.Tag) = str_m1 Then
                SplitToolButton.Image = tis.Image
                SplitToolButton.Tag = tis.Tag
                Exit For
            End If
        Next

        ' [行選択文字変更処理へ]
        ApplyStyleMark(Integer.Parse(str_m1))
    End Sub

    ''' <summary>
    ''' Applies style num_i1 either as typed text in the active text box or, under UseExtendedRanges
    ''' and pages below 3, as the mark character of the selected tree node or list rows in DataText,
    ''' with their images updated to match.
    ''' </summary>
    Private Sub ApplyStyleMark(ByVal num_i1 As Integer)

        ' 行選択文字変更処理

        _currentPage = num_i1

        ' [編集ボックスのアクティブ時]
        Dim t_hEd As TextBox = GetActiveTextBox()
        ' With a text box active, the GetMarkText string is sent to it as keystrokes and DataText
        ' is not edited.
        If Not t_hEd Is Nothing Then
            SendKeysSafely(t_hEd, GetMarkText(num_i1))
            Exit Sub
        End If

        ' [文字列変換処理]
        If TreeSearchEngine.ActivePageIndex >= 3 Then Exit Sub
        If NorveRaFormat.UseExtendedRanges = False Then Exit Sub

        ' Values above LowNibbleMask are capped to it before the mark code and image block are
        ' computed.
        If num_i1 > NorveRaFormat.LowNibbleMask Then num_i1 = NorveRaFormat.LowNibbleMask
        If TreeSearchEngine.FolderTree Is GetActiveControl() Then            ' 名称行操作の場合

            ' [操作の開始]
            Dim t_hTree As TreeNode = TreeSearchEngine.FolderTree.SelectedNode
            If t_hTree Is Nothing Then Exit Sub
            Dim t_iP1 As Integer = CType(t_hTree.Tag, NodeTag).Index
            '-----
            Dim num_i3 As Integer = 96 + num_i1
            ' The tree mark is character code 96 + num_i1, 99 for num_i1 3; an entry that already
            ' has it is left unchanged.
            If NorveRaFormat.DataText(t_iP1 + 1) = ChrW(num_i3) Then Exit Sub

            ' [対象節の確定]
            If TreeSearchEngine.ActivePageIndex Then t_hTree = FindNodeByOffset(t_iP1)
            ' On a nonzero page t_hTree has just been replaced by the node FindNodeByOffset
            ' returns for the entry offset, and parent and index are read from that node.
            Dim t_iPt As TreeNode = t_hTree.Parent
            Dim t_iPP As Integer
            Dim t_iIC As Integer
            ' A top-level node has no parent entry, so -100 and -1 are passed; t_iSt = t_iIC + 1
            ' keeps the row index below ps_Old, so UpdateItemImages always goes on to the tree
            ' nodes.
            If t_iPt Is Nothing Then
                t_iPP = -100 : t_iIC = -1
            Else
                t_iPP = CType(t_iPt.Tag, NodeTag).Index
                t_iIC = t_hTree.Index
            End If
            ' Keeps the image's position within its block and moves it to block num_i1: with an
            ' ImageStride of 16, ImageIndex 35 and num_i1 4 give 3 + 64 = 67.
            Dim t_iOld As Integer = t_hTree.ImageIndex Mod NorveRaFormat.ImageStride
            Dim t_iSt As Integer = t_iIC + 1

            ' [操作実行]
            UpdateItemImages(t_iPP, t_iIC, t_iSt, t_iP1, t_iOld + num_i1 * NorveRaFormat.ImageStride)
            CaptureSnapshot()
            ' Only the single mark character is replaced, so DataText's length and every stored
            ' offset stay the same.
            NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, t_iP1 + 1) & ChrW(num_i3) & NorveRaFormat.DataText.Substring(t_iP1 + 2)
            Utilities.PendingIndex = 1
        ElseIf TreeSearchEngine.ItemList Is GetActiveControl() Then        ' 組節操作の場合

            ' [対象一覧]
            If TreeSearchEngine.ItemList.SelectedItems.Count = 0 Then Exit Sub
            ' ItemList.Tag splits the rows: rows before it get code 96 + num_i1, the rest 64 +
            ' num_i1, and as ps_Old it limits tree-node image updates to the earlier rows.
            Dim num_i4 As Integer = CInt(TreeSearchEngine.ItemList.Tag)
            '-----
            Dim num_i5 As Integer = 0
            ' DataText is copied into OutputBuilder and changed there one character at a time;
            ' num_i5 counts real changes, so an unchanged selection leaves DataText and the
            ' snapshot alone.
            TreeExporter.OutputBuilder.Append(NorveRaFormat.DataText)
            For Each itm As ListViewItem In TreeSearchEngine.ItemList.SelectedItems
                With itm
                    Dim num_s2 As Integer
                    If .Index < num_i4 Then
                        num_s2 = 96 + num_i1
                    Else
                        num_s2 = 64 + num_i1
                    End If
                    Dim t_hPos As Integer = CInt(itm.Tag)
                    Dim str_h1 As Char = ChrW(num_s2)
                    ' Each row's Tag is its entry offset, and the mark sits one past it.
                    If TreeExporter.OutputBuilder(t_hPos + 1) <> str_h1 Then
                        TreeExporter.OutputBuilder(t_hPos + 1) = str_h1
                        num_i5 += 1
                        Dim t_hOld As Integer = .ImageIndex Mod NorveRaFormat.ImageStride
                        UpdateItemImages(CInt(TreeSearchEngine.FolderTree.Tag), .Index, num_i4, t_hPos, t_hOld + num_i1 * NorveRaFormat.ImageStride)
                    End If
                End With
            Next

            ' [操作実行]
            If num_i5 > 0 Then
                CaptureSnapshot()
                NorveRaFormat.DataText = TreeExporter.OutputBuilder.ToString
                Utilities.PendingIndex = 1
            End If
            ' The builder is emptied whether or not anything changed, so its next use starts from
            ' nothing.
            TreeExporter.ResetOutputBuilder()
        End If
    End Sub

    ''' <summary>
    ''' Returns the text inserted for style i1: 0 to 5 give one symbol each from the six-character
    ''' list, 6 and 7 a bracketed current date or date and time, 8 to 13 fixed snippets, and 14 or
    ''' more an empty string. Snippets with {Home} or {Left} are written in SendKeys key notation.
    ''' </summary>
    Public Function GetMarkText(ByVal i1 As Integer) As String

        ' 対象節の選択文字の指定

        If i1 <= 5 Then Return ("■●▲▼◆★".Substring(i1, 1))

        If i1 = 6 Then Return ("【" + Date.Now.ToString("yyyy年MM月dd日") + "】")
        If i1 = 7 Then Return ("【" + Date.Now.ToString("yyyy年MM月dd日HH時mm分ss秒") + "】")
        If i1 = 8 Then Return "{Home}#0 "
        If i1 = 9 Then Return "{Home}#1 "
        If i1 = 10 Then Return " || "
        If i1 = 11 Then Return " *|| "
        If i1 = 12 Then Return "{Home}~"
        If i1 = 13 Then Return "[]{Left}"
        If i1 = 14 Then Return ""
        If i1 = 15 Then Return ""

        Return ""
    End Function

    ''' <summary>
    ''' Sets image old_NewImage on row t_MD of whichever list view belongs to the tree whose Tag
    ''' equals t_map, then on the node at entry offset t_Posi in each of the three trees.
    ''' </summary>
    Private Sub UpdateItemImages(ByVal t_map As Integer, ByVal t_MD As Integer, ByVal ps_Old As Integer, ByVal t_Posi As Integer, ByVal old_NewImage As Integer)

        ' 行選択文字変更処理の補助

        ' [表示履歴への登録]
        If t_map = CInt(FolderTree2.Tag) Then FileListView.Items(t_MD).ImageIndex = old_NewImage
        If t_map = CInt(FolderTree.Tag) Then DetailListView.Items(t_MD).ImageIndex = old_NewImage
        If t_map = CInt(ItemTree.Tag) Then ItemsList.Items(t_MD).ImageIndex = old_NewImage

        ' [ノードへの記入]
        If t_MD >= ps_Old Then Exit Sub
        ' Rows at or past ps_Old have returned above with only their list image changed; each tree
        ' is searched separately and one without a node at that offset is skipped.
        Dim t_hTree As TreeNode = FindNodeInView(FolderTree2, t_Posi)
        If Not t_hTree Is Nothing Then ApplyNodeImage(t_hTree, old_NewImage)
        t_hTree = FindNodeInView(FolderTree, t_Posi)
        If Not t_hTree Is Nothing Then ApplyNodeImage(t_hTree, old_NewImage)
        t_hTree = FindNodeInView(ItemTree, t_Posi)
        If Not t_hTree Is Nothing Then ApplyNodeImage(t_hTree, old_NewImage)
    End Sub

    ''' <summary>
    ''' Opens the help file from the program folder; when it is missing a warning appears instead,
    ''' and any error from Help.ShowHelp is shown in full in a message box.
    ''' </summary>
    Private Sub ShowHelpClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EighthMenuItem.Click

        ' HTMLヘルプファイル に関する処理（メニュー用）

        Dim str_h As String = FindHelpFilePath()
        If str_h.Length = 0 Then
            Utilities.ShowWarning("ヘルプ ファイル 'NorveRaHelp.html' がありません。", "ヘルプ")
        Else
            Try
                Help.ShowHelp(Me, str_h)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds startup folder + DirectorySeparator + help file name, adding the separator only when
    ''' missing, and returns that path if the file exists; a missing file or any exception gives an
    ''' empty string.
    ''' </summary>
    Private Function FindHelpFilePath() As String

        ' HTMLヘルプファイル の有無＆パスの取得に関する処理
        Try
            Dim str_i1 As String = Application.StartupPath
            If str_i1.EndsWith(NorveRaFormat.DirectorySeparator) = False Then str_i1 &= NorveRaFormat.DirectorySeparator
            str_i1 &= "NorveRaHelp.html"

            Return If(Utilities.FileExists(str_i1), str_i1, "")

        Catch

        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Shows AboutDialog modally with the form's TopMost setting, then disposes it.
    ''' </summary>
    Private Sub ShowSettingsDialog(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NinthMenuItem.Click

        ' バージョン情報を表示するサブルーチン

        Dim vrf As New AboutDialog
        vrf.TopMost = Me.TopMost
        vrf.ShowDialog()
        vrf.Dispose()
    End Sub

    ''' <summary>
    ''' Runs LinkSubfolders on SourceRoot: code 1 reports that nothing was linked, -1 ends silently,
    ''' and 0 applies OutputText through CommitPathEdit with ErrorCount set to 1 and HeaderText
    ''' saved and restored around the call.
    ''' </summary>
    Private Sub LinkSubfoldersClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabItem.Click

        ' 下層のすべてのノードを連結する処理
        Dim c As Integer = LinkSubfolders(TreeExporter.SourceRoot)
        If c = 1 Then
            MsgBox("連結の対象になるノードがありませんでした", MsgBoxStyle.Information, "下層フォルダの連結")
        ElseIf c = 0 Then                               '作成成功の場合
            Dim p_se3 As Integer = TreeSearchEngine.ActivePageIndex
            CaptureSelectionLabels()
            CaptureSnapshot()
            TreeExporter.ErrorCount = 1
            Dim tex As String = TreeExporter.HeaderText
            c = CommitPathEdit()
            TreeExporter.HeaderText = tex
            TreeExporter.ErrorCount = 0
            ' A nonzero CommitPathEdit result leaves without restoring the selection or page.
            If c <> 0 Then Exit Sub                         '何か過誤が発生した場合
            RestoreSelection()
            MainTabs.SelectedIndex = p_se3
            TreeSearchEngine.FolderTree.Select()
        End If
    End Sub

    ''' <summary>
    ''' Builds linked text for t's subtree into OutputText. p_top1 starts at t's offset SpanMarker
    ''' and BuildLinkedPath moves it: still negative means the walk ended inside a chain (-1),
    ''' unchanged means no chain was found (1), otherwise the rest of GetNodeText(t) from p_top1 -
    ''' SpanMarker is appended (0).
    ''' </summary>
    Public Function LinkSubfolders(ByVal t As TreeNode) As Integer
        '   戻り値は、起動・記憶、処理のためのコード。
        '       0 : 初期成功, 1 : 初期不成功, -1 : 処理不成功
        TreeExporter.SpanMarker = CType(t.Tag, NodeTag).Index      '再利用のためこの代入が必要。
        TreeExporter.SpanStart = 1                         '「コロンのコード」使用・記録
        TreeExporter.SpanEnd = 0                         '「普通に左に詰める」
        NorveRaFormat.ComputeRangeMarker()
        Dim p_top1 As Integer = TreeExporter.SpanMarker
        BuildLinkedPath(t, p_top1)
        ' OutputText starts with SeparatorChar followed by the copied and merged text, and the
        ' builder is emptied right after.
        TreeExporter.OutputText = CStr(NorveRaFormat.SeparatorChar) & TreeExporter.OutputBuilder.ToString
        TreeExporter.ResetOutputBuilder()
        If p_top1 < 0 Then
            TreeExporter.OutputText = "" : Return -1
        ElseIf p_top1 = TreeExporter.SpanMarker Then
            TreeExporter.OutputText = "" : Return 1
        Else
            TreeExporter.OutputText &= NorveRaFormat.GetNodeText(t).Substring(p_top1 - TreeExporter.SpanMarker)
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Walks t's subtree depth first. A non-negative i_hist1 is the DataText offset up to which
    ''' text has been copied; a negative one is minus the offset of the top entry of a chain being
    ''' collected, and t is then a chain node.
    ''' </summary>
    Private Sub BuildLinkedPath(ByVal t As TreeNode, ByRef i_hist1 As Integer)

        ' 下層のすべてのノードを連結する処理の内部

        ' [現行の項目についての操作]
        If i_hist1 < 0 Then
            ' In chain mode t has exactly one child, because sp_th5 = 1 requires fg_th5 False and
            ' therefore a child count of one.
            Dim t_p3 As TreeNode = t.Nodes(0)
            Dim num_th1 As Integer = t_p3.GetNodeCount(False)
            Dim p_th2 As Integer = CType(t_p3.Tag, NodeTag).Index
            Dim sp_th5 As Integer = 0
            Dim fg_th5 As Boolean
            ' fg_th5 False means the node can merge with its child: one child, HitCount 0, and,
            ' when SpanStart is 1, no TerminatorChar right after its name at Index + 2 + name
            ' length.
            If num_th1 = 1 AndAlso _
                    CType(t_p3.Tag, NodeTag).HitCount = 0 AndAlso _
                    (TreeExporter.SpanStart <> 1 OrElse NorveRaFormat.DataText(p_th2 + 2 + t_p3.Text.Length) <> NorveRaFormat.TerminatorChar) Then
                fg_th5 = False
            Else
                fg_th5 = True
            End If

            ' The Do loop runs once and Exit Do serves as a jump. sp_th5 ends as 1 to continue the
            ' chain, 0 to end it here, or -1 when SpanEnd is 1 under UseExtendedRanges and the
            ' mark is above WildcardChar, which also blocks recursion. Without extended ranges
            ' only fg_th5 counts; with SpanEnd 0 the mark must also equal WildcardChar.
            Do
                If NorveRaFormat.UseExtendedRanges Then
                    If TreeExporter.SpanEnd = 1 Then
                        If NorveRaFormat.DataText(p_th2 + 1) > TreeExporter.WildcardChar Then
                            sp_th5 = -1 : Exit Do
                        ElseIf Not fg_th5 AndAlso NorveRaFormat.DataText(p_th2 + 1) <> TreeExporter.WildcardChar Then
                        Else
                            Exit Do
                        End If
                    Else
                        If Not fg_th5 AndAlso NorveRaFormat.DataText(p_th2 + 1) = TreeExporter.WildcardChar Then
                        Else
                            Exit Do
                        End If
                    End If
                Else
                    If fg_th5 Then Exit Do
                End If
                sp_th5 = 1 : Exit Do
            Loop

            If sp_th5 = 1 Then                      '再帰呼出をかける場合
                BuildLinkedPath(t_p3, i_hist1)
            Else                                    'ここで処理する場合
                Dim t_th3 As TreeNode : Dim str_th4 As String
                ' Ends the chain at t_p3: the chain top's offset is made positive again and the
                ' path is built by climbing parents up to the node whose Index equals it.
                i_hist1 = -i_hist1
                t_th3 = t_p3
                str_th4 = t_th3.Text
                Do
                    t_th3 = t_th3.Parent
                    str_th4 = t_th3.Text & NorveRaFormat.DirectorySeparator & str_th4
                    If CType(t_th3.Tag, NodeTag).Index = i_hist1 Then Exit Do
                Loop

                '-----文字列作成
                TreeExporter.OutputBuilder.Append(NorveRaFormat.DataText(i_hist1) & NorveRaFormat.DataText(p_th2 + 1) & str_th4)
                ' After the top entry's lead character, t_p3's mark and the joined path are
                ' appended, copying resumes just past t_p3's name, so its terminator and suffix
                ' follow unchanged; for a, b, c the entry reads lead of a, mark of c, "a/b/c".
                i_hist1 = p_th2 + 2 + t_p3.Text.Length

                '-----再帰呼出
                If num_th1 >= 1 AndAlso sp_th5 >= 0 Then
                    BuildLinkedPath(t_p3, i_hist1)
                End If
            End If
        Else
            ' Normal mode tests each child in order with the same rules as chain mode.
            For Each t_1i As TreeNode In t.Nodes
                Dim num_th1 As Integer = t_1i.GetNodeCount(False)
                Dim p_th2 As Integer = CType(t_1i.Tag, NodeTag).Index
                Dim sp_th5 As Integer = 0
                Dim fg_th5 As Boolean
                If num_th1 = 1 AndAlso _
                        CType(t_1i.Tag, NodeTag).HitCount = 0 AndAlso _
                        (TreeExporter.SpanStart <> 1 OrElse NorveRaFormat.DataText(p_th2 + 2 + t_1i.Text.Length) <> NorveRaFormat.TerminatorChar) Then
                    fg_th5 = False
                Else
                    fg_th5 = True
                End If

                Do
                    If NorveRaFormat.UseExtendedRanges Then
                        If TreeExporter.SpanEnd = 1 Then
                            If NorveRaFormat.DataText(p_th2 + 1) > TreeExporter.WildcardChar Then
                                sp_th5 = -1 : Exit Do
                            ElseIf Not fg_th5 AndAlso NorveRaFormat.DataText(p_th2 + 1) <> TreeExporter.WildcardChar Then
                            Else
                                Exit Do
                            End If
                        Else
                            If Not fg_th5 AndAlso NorveRaFormat.DataText(p_th2 + 1) = TreeExporter.WildcardChar Then
                            Else
                                Exit Do
                            End If
                        End If
                    Else
                        If fg_th5 Then Exit Do
                    End If
                    sp_th5 = 1 : Exit Do
                Loop

                If sp_th5 = 1 Then                      '再帰呼出をかける場合
                    '-----文字列作成
                    TreeExporter.OutputBuilder.Append(NorveRaFormat.DataText.Substring(i_hist1, p_th2 - i_hist1))
                    ' The text from i_hist1 up to this child's entry has just been copied; i_hist1
                    ' becomes minus the child's offset, which puts the recursive call into chain
                    ' mode.
                    i_hist1 = -p_th2

                    '-----再帰呼出
                    BuildLinkedPath(t_1i, i_hist1)

                ElseIf num_th1 >= 1 AndAlso sp_th5 >= 0 Then
                    ' A child that starts no chain is still searched below, unless it has no
                    ' children or sp_th5 is -1.
                    BuildLinkedPath(t_1i, i_hist1)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same flow as LinkSubfoldersClick, with UnlinkSubfolders preparing OutputText.
    ''' </summary>
    Private Sub UnlinkSubfoldersClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageItem.Click

        ' 下層のすべてのノードの連結を解除する処理

        Dim c As Integer = UnlinkSubfolders(TreeExporter.SourceRoot)
        If c = 1 Then
            MsgBox("連結解除の対象になるノードがありませんでした", MsgBoxStyle.Information, "下層フォルダの連結解除")
        ElseIf c = 0 Then                               '作成成功の場合
            Dim p_se3 As Integer = TreeSearchEngine.ActivePageIndex
            CaptureSelectionLabels()
            CaptureSnapshot()
            TreeExporter.ErrorCount = 1
            Dim tex As String = TreeExporter.HeaderText
            c = CommitPathEdit()
            TreeExporter.HeaderText = tex
            TreeExporter.ErrorCount = 0
            If c <> 0 Then Exit Sub                         '何か過誤が発生した場合
            RestoreSelection()
            MainTabs.SelectedIndex = p_se3
            TreeSearchEngine.FolderTree.Select()
        End If
    End Sub

    ''' <summary>
    ''' Builds unlinked text for t's subtree with the same return codes and OutputText layout as
    ''' LinkSubfolders; SpanEnd is set to 0, so p_aFg equals UseExtendedRanges.
    ''' </summary>
    Private Function UnlinkSubfolders(ByVal t As TreeNode) As Integer
        '   戻り値は、起動・記憶、処理のためのコード。
        '       0 : 初期成功, 1 : 初期不成功, -1 : 処理不成功
        TreeExporter.SpanMarker = CType(t.Tag, NodeTag).Index      '再利用のためこの代入が必要。
        TreeExporter.SpanEnd = 0                         '「普通に左に詰める」
        Dim p_aFg As Boolean = (TreeExporter.SpanEnd = 0 AndAlso NorveRaFormat.UseExtendedRanges)
        If p_aFg Then
            ' This mark goes on every new upper entry, the same value SplitNodeClick uses as
            ' markChar.
            TreeExporter.WildcardChar = ChrW(AscW(NorveRaFormat.RangeEndChar) + (NorveRaFormat.LowNibbleMask - 1))
        Else
            TreeExporter.WildcardChar = NorveRaFormat.RangeEndChar
        End If
        Dim p_top1 As Integer = TreeExporter.SpanMarker
        BuildUnlinkedPath(t, p_top1)
        TreeExporter.OutputText = CStr(NorveRaFormat.SeparatorChar) & TreeExporter.OutputBuilder.ToString
        TreeExporter.ResetOutputBuilder()
        If p_top1 < 0 Then
            TreeExporter.OutputText = "" : Return -1
        ElseIf p_top1 = TreeExporter.SpanMarker Then
            TreeExporter.OutputText = "" : Return 1
        Else
            TreeExporter.OutputText &= NorveRaFormat.GetNodeText(t).Substring(p_top1 - TreeExporter.SpanMarker)
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Walks t's subtree depth first and splits each node whose name has DirectorySeparator after
    ''' its first character, copying DataText from i_hist1 up to that entry and then one entry per
    ''' piece in the layout SplitNodeClick writes.
    ''' </summary>
    Private Sub BuildUnlinkedPath(ByVal t As TreeNode, ByRef i_hist1 As Integer)

        ' 下層のすべてのノードの連結を解除する処理の内部

        For Each t_1i As TreeNode In t.Nodes
            Dim num_th1 As Integer = 0
            Dim p_thx As Integer
            ' One-pass Do: num_th1 ends as 1 to split, 0 to leave the name, or -1 when SpanEnd is
            ' 1 under extended ranges and the mark's low bits equal LowNibbleMask, which also
            ' skips the subtree; in that mode a mark whose low bits are LowNibbleMask - 1 is left
            ' unsplit.
            Do
                If TreeExporter.SpanEnd = 1 AndAlso NorveRaFormat.UseExtendedRanges Then
                    p_thx = CType(t_1i.Tag, NodeTag).Index
                    Dim cs_th3 As Integer = AscW(NorveRaFormat.DataText(p_thx + 1)) And NorveRaFormat.LowNibbleMask
                    If cs_th3 = NorveRaFormat.LowNibbleMask Then num_th1 = -1 : Exit Do
                    If Not (t_1i.Text.IndexOf(NorveRaFormat.DirectorySeparator) > 0 AndAlso cs_th3 <> NorveRaFormat.LowNibbleMask - 1) Then Exit Do
                Else
                    ' IndexOf <= 0 rejects names with no separator and names that start with one.
                    If t_1i.Text.IndexOf(NorveRaFormat.DirectorySeparator) <= 0 Then Exit Do
                    p_thx = CType(t_1i.Tag, NodeTag).Index
                End If
                num_th1 = 1 : Exit Do
            Loop

            If num_th1 = 1 Then                      '再帰呼出をかける場合

                '-----文字列作成
                Dim t_th3 As String = t_1i.Text
                Dim lst_th2() As String = t_th3.Split(NorveRaFormat.DirectorySeparator)
                Dim tex_th1 As String = ""
                Dim str_th3 As String
                ' After this loop str_th3 still holds the last piece, which the next line uses.
                For Each str_th3 In lst_th2
                    tex_th1 &= NorveRaFormat.DashMarkerChar & TreeExporter.WildcardChar & str_th3 & NorveRaFormat.SeparatorChar
                Next

                ' Drops the leading dash and the last piece's WildcardChar, name and separator,
                ' then adds the old mark and last piece. For "a/b" the pieces dash, W, "a", sep,
                ' dash, W, "b", sep become lead, W, "a", sep, dash, old mark, "b".
                tex_th1 = NorveRaFormat.DataText(p_thx) & tex_th1.Substring(1, tex_th1.Length - str_th3.Length - 3) & NorveRaFormat.DataText(p_thx + 1) & str_th3

                TreeExporter.OutputBuilder.Append(NorveRaFormat.DataText.Substring(i_hist1, p_thx - i_hist1) & tex_th1)
                tex_th1 = ""

                ' Copying resumes just past the old name, so the entry's terminator and suffix
                ' follow the last piece.
                i_hist1 = p_thx + 2 + t_1i.Text.Length
            End If
            ' Children are searched whether or not this node was split, except when num_th1 is -1.
            If num_th1 >= 0 Then
                BuildUnlinkedPath(t_1i, i_hist1)      '再帰呼出
            End If
        Next
    End Sub

End Class
