' Adds and renames entries in NorveRaFormat.DataText, the flat text behind the folder tree and the
' item list. The add paths find the target node's body in DataText, running from just after its
' header's SeparatorChar to the end offset from ComputeNodeOffset. They rebuild or patch that
' slice with the new records, reset the record markers, splice the slice back and hand the new
' length to ReplaceTreeNode. List items carry their absolute DataText offsets in Tag, and
' ItemList.Tag holds how many leading items are folder-level, so every offset sum depends on both
' matching DataText. Each change calls CaptureSnapshot before DataText is rewritten, and
' AddNewEntry (unless fpri is 2 or more) and adbtn_Click finish by opening adeditbtn_Click on the
' new timestamped name.
Imports Microsoft.Win32
Imports System.Text
Imports IWshRuntimeLibrary


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "レジストリキー値と変数"

#End Region 'レジストリキー値と変数宣言

#Region "メニュー、ボタン＆ツールチップ＆アップダウンキー"


    ''' <summary>
    ''' Adds the names typed into AddItemForm, one per line, to the node in TreeExporter.SourceRoot
    ''' and selects them in the list. The dialog's Tag holds a result code: 'Z' ends without change,
    ''' 'D' places the new records right after the folder-level items, and any other code appends
    ''' them after all existing items.
    ''' </summary>
    Private Sub addfbtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SenaryMenuItem.Click
        If ToolButton24.Enabled = False Then Exit Sub
        Call RefreshSelection()
        Call TreeSearchEngine.FolderTree.Select()
        Dim cdir As String = ResolveSelectionText()
        If TreeExporter.ExportDepth <> 0 Then Exit Sub
        '出力データー文字列を入力（新規）
        Dim opstr As String = ""
        '現在の選択階層取得
        Dim ex As Integer = CInt(TreeSearchEngine.ItemList.Tag)
        ' Items below the ItemList.Tag count are folder-level, and for those only the text before
        ' the first DirectorySeparator is kept. A separator at index 0 keeps the whole text.
        For Each ch As ListViewItem In TreeSearchEngine.ItemList.Items
            If ch.Index < ex Then '階層
                Dim p As Integer = ch.Text.IndexOf(NorveRaFormat.DirectorySeparator)
                Dim sstr As String
                If p > 0 Then
                    sstr = ch.Text.Substring(0, p)
                Else
                    sstr = ch.Text
                End If
                opstr &= "/" & sstr
            Else
                opstr &= "/" & ch.Text
            End If
        Next
        ' Every item adds a leading "/", so the result starts with "//". Items "a\b"
        ' (folder-level) and "c.txt" give "//a/c.txt/", and an empty list gives "//".
        If opstr.Length > 0 Then
            opstr = "/" & opstr & "/"
        Else
            opstr = "//"
        End If
        Dim resultCode As Char
        Dim addForm As New AddItemForm
        With addForm
            .TopMost = Me.TopMost
            If Utilities.DirectoryExists(cdir) Then
                .ExistsLabel.Text = "このフォルダは実在しています"
                .ExistsLabel.ForeColor = System.Drawing.Color.Red
            Else
                .ExistsLabel.Text = "このフォルダは実在していません"
                .ExistsLabel.ForeColor = System.Drawing.Color.Blue
            End If
            .ItemHeadingLabel.ForeColor = .ExistsLabel.ForeColor
            ' The slash-joined list goes to the dialog. The existence label is red when cdir
            ' exists and blue otherwise, and the heading copies that color.
            ._existingItemList = opstr
            .ItemHeadingLabel.Text = Utilities.GetDirectoryName(TreeSearchEngine.FolderTree.SelectedNode.Text)
            .TitleTextBox.Text = "【" & System.DateTime.Now.ToString("yyyy年MM月dd日HH時mm分ss秒") & "】"
            .ShowDialog()
            resultCode = CChar(addForm.Tag)
            ' With any code other than 'C', the title box text replaces opstr and becomes the
            ' input that is split below.
            If resultCode <> "C"c Then opstr = .TitleTextBox.Text
            addForm.Dispose()
        End With

        If resultCode = "Z"c Then Exit Sub
        Dim ar() As String
        Dim adlim(0) As String
        adlim(0) = vbNewLine
        ' RemoveEmptyEntries drops blank lines, so n counts only real names and an all-blank input
        ' ends here.
        ar = opstr.Split(adlim, StringSplitOptions.RemoveEmptyEntries)
        Dim n As Integer = ar.Length
        If n = 0 Then Exit Sub
        opstr = ""
        Dim recordPrefix As String
        If resultCode = "D"c Then '置き換え
            recordPrefix = NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar
        Else
            recordPrefix = NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar
        End If
        ' bp ends as the offset within opstr of the last record. For lines "x" and "y" with a
        ' two-character prefix, "x" ends at 4, so bp is 4.
        Dim bp As Integer
        For Each s As String In ar
            bp = opstr.Length
            opstr &= recordPrefix & s & NorveRaFormat.SeparatorChar
        Next
        Dim st As Integer = CInt(TreeSearchEngine.ItemList.Tag)
        Dim nc As Integer = TreeSearchEngine.ItemList.Items.Count

        '追加開始位置を決定
        Dim sp As Integer = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
        Dim ep As Integer
        ' sp2 is the first character after the header's SeparatorChar. HitCount is used as an
        ' absolute end offset of the folder-level part and falls back to ep when zero; ep is the
        ' body end from ComputeNodeOffset, or the text end when that returns -1.
        Dim sp2 As Integer = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, sp) + 1
        Dim ep2 As Integer = CType(TreeExporter.SourceRoot.Tag, NodeTag).HitCount
        Dim rp As Integer

        '終了位置を決定
        ep = NorveRaFormat.ComputeNodeOffset(TreeExporter.SourceRoot, sp, rp, -1)
        If ep = -1 Then ep = NorveRaFormat.DataText.Length
        If ep2 = 0 Then ep2 = ep
        '追加部分文字列をコピー
        Dim absb As New System.Text.StringBuilder(NorveRaFormat.DataText.Substring(sp2, ep2 - sp2))

        '選択項目の下位項目最終位置を計算
        If st >= 1 Then
            ' Item Tags are absolute DataText offsets, so subtracting sp2 turns them into indices
            ' into absb. The last folder-level record is set to OpenStartChar, which clears its
            ' old marker before the markers are set again below.
            Dim chep As Integer = CInt(TreeSearchEngine.ItemList.Items(st - 1).Tag) - sp2
            absb(chep) = NorveRaFormat.OpenStartChar
        End If
        ' In 'D' mode the new records follow the folder-level part directly. The file-level
        ' records (Items(st).Tag to ep) are copied after them with their first and last markers
        ' reset, and bp moves to the last copied record, which is now the final one.
        If resultCode = "D"c Then
            bp += absb.Length '先頭
            absb.Append(opstr)
            '削除範囲最終が選択最終と異なった時は最後のタグを調整
            If nc > st Then
                Dim chep As Integer = absb.Length
                Dim chsp As Integer = CInt(TreeSearchEngine.ItemList.Items(st).Tag)
                absb.Append(NorveRaFormat.DataText.Substring(chsp, ep - chsp))
                absb(chep) = NorveRaFormat.OpenStartChar
                chep = CInt(TreeSearchEngine.ItemList.Items(nc - 1).Tag) - chsp + chep
                absb(chep) = NorveRaFormat.OpenStartChar
                bp = chep
            End If
        Else
            ' Otherwise the file-level records are copied first and the new records are appended
            ' at the end. st becomes nc, the list index the first new item will get.
            If nc > st Then
                Dim chep As Integer = absb.Length
                Dim chsp As Integer = CInt(TreeSearchEngine.ItemList.Items(st).Tag)
                absb.Append(NorveRaFormat.DataText.Substring(chsp, ep - chsp))
                absb(chep) = NorveRaFormat.OpenStartChar
                chep = CInt(TreeSearchEngine.ItemList.Items(nc - 1).Tag) - chsp + chep
                absb(chep) = NorveRaFormat.OpenStartChar
            End If
            bp += absb.Length '先頭
            absb.Append(opstr)
            st = nc
        End If
        ' Markers are rebuilt: a body with one record (bp zero) gets DashMarkerChar. Otherwise the
        ' first record gets OpenMarkerChar and the last gets CloseMarkerChar, and the records
        ' between stay at OpenStartChar.
        If bp = 0 Then
            absb(0) = NorveRaFormat.DashMarkerChar
        Else
            absb(0) = NorveRaFormat.OpenMarkerChar
            absb(bp) = NorveRaFormat.CloseMarkerChar
        End If
        ' Labels and the snapshot are captured before DataText changes, so the snapshot holds the
        ' text from before this add.
        Call CaptureSelectionLabels()
        Call CaptureSnapshot()
        ' The rebuilt slice replaces DataText from sp2 to ep and keeps the node header and
        ' everything after the body.
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, sp2) & absb.ToString & NorveRaFormat.DataText.Substring(ep)

        Dim pageIndex As Integer = TreeSearchEngine.ActivePageIndex
        ' ReplaceTreeNode receives the new body length. SourceRoot is cleared afterwards, and the
        ' saved page index is restored to MainTabs.
        Call ReplaceTreeNode(TreeExporter.SourceRoot, absb.Length, 1)
        TreeExporter.SourceRoot = Nothing

        '項目指定
        MainTabs.SelectedIndex = pageIndex

        'アイテム選択
        TreeSearchEngine.ItemList.SelectedItems.Clear()
        ' The new items take list indices st to st + n - 1. In 'D' mode st is still the
        ' folder-level count; otherwise it is the old item count.
        TreeSearchEngine.ItemList.FocusedItem = TreeSearchEngine.ItemList.Items(st)
        EnsureItemVisible(TreeSearchEngine.ItemList.Items(st))
        Dim enst As Integer = st + n - 1
        For i As Integer = st To enst
            TreeSearchEngine.ItemList.Items(i).Selected = True
        Next
        TreeSearchEngine.FolderTree.SelectedNode.Expand()
        TreeSearchEngine.ItemList.Select()

    End Sub

    ''' <summary>
    ''' Both menu items share this handler. A caption starting with "フォルダ" adds a folder-level entry
    ''' (mode 1), and anything else adds a file-level entry (mode 0).
    ''' </summary>
    Private Sub adfilebtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DenaryMenuItem.Click, NonaryMenuItem.Click
        Dim menuText As String = DirectCast(sender, ToolStripItem).Text
        Dim folderMode As Integer = 0
        If menuText.Substring(0, 4) = "フォルダ" Then folderMode = 1
        Call AddNewEntry(folderMode)
    End Sub

    ''' <summary>
    ''' Adds a folder next to the selected tree node. It needs the tree focused on a non-root node
    ''' on a page below 3, then moves to the parent and calls AddNewEntry(1, 1), which selects the
    ''' last child before renaming. ErrorCount is -1 before the call and 0 after it; AddNewEntry
    ''' sets 1 and then 0 around its own rename.
    ''' </summary>
    Private Sub adsbtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UndenaryMenuItem.Click
        If TreeSearchEngine.ActivePageIndex >= 3 Then Exit Sub
        If GetActiveControl() IsNot TreeSearchEngine.FolderTree OrElse TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then Exit Sub
        If TreeSearchEngine.FolderTree.SelectedNode.Parent Is Nothing Then Exit Sub
        Call CaptureSnapshot()
        TreeExporter.ErrorCount = -1
        Call NavigateToParent(Nothing, Nothing)
        Call AddNewEntry(1, 1)
        TreeExporter.ErrorCount = 0
    End Sub

    ''' <summary>
    ''' fmd picks folder-level (1) or file-level (0) and goes to both CheckNodePath and
    ''' InsertNewEntry. An fpri of 1 or more selects the last child of the selected tree node, and 2
    ''' or more also stops there with _nextLevelOffset set to 0. Otherwise the list gets focus, and
    ''' all other paths end in the rename dialog.
    ''' </summary>
    Private Sub AddNewEntry(ByVal fmd As Integer, Optional ByVal fpri As Integer = 0)

        If ToolButton24.Enabled = False Then Exit Sub
        Call RefreshSelection()
        TreeSearchEngine.FolderTree.Select()
        Dim activeNode As TreeNode = GetActiveNode()

        '出力データー文字列を入力（新規）
        Dim entryName As String = "【" & System.DateTime.Now.ToString("yyyy年MM月dd日HH時mm分ss秒") & "】"
        ' The name is the current time in brackets. While CheckNodePath reports a clash, suffixes
        ' (2), (3) and so on are tried until it returns 0.
        Dim i As Integer = 1
        Dim baseName As String = entryName

        ' baseName keeps the bare name so suffixes replace each other: "name", "name(2)", "name(3)",
        ' never "name(2)(3)".
        Do While CheckNodePath(activeNode, entryName, fmd) <> 0
            i += 1
            entryName = baseName & "(" & i.ToString & ")"
        Loop
        ' A nonzero result means ReplaceTreeNode failed inside InsertNewEntry, so nothing more is
        ' done.
        If InsertNewEntry(entryName, activeNode, fmd) <> 0 Then Exit Sub


        If fpri >= 1 Then
            TreeSearchEngine.FolderTree.Select()
            TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.SelectedNode.LastNode
            TreeSearchEngine.FolderTree.SelectedNode.EnsureVisible()
            If fpri >= 2 Then
                _nextLevelOffset = 0
                Exit Sub
            End If
        Else
            TreeSearchEngine.ItemList.Select()
        End If

        ' ErrorCount is 1 only while the rename dialog runs for the new entry.
        TreeExporter.ErrorCount = 1
        Call adeditbtn_Click(Nothing, Nothing)
        TreeExporter.ErrorCount = 0

    End Sub

    ''' <summary>
    ''' Inserts one record named ils into node's body and returns -1 when ReplaceTreeNode fails,
    ''' otherwise 0. The slicing matches addfbtn_Click: the body runs from sp2 to ep, and the
    ''' folder-level part ends at HitCount, or at ep when HitCount is zero.
    ''' </summary>
    Private Function InsertNewEntry(ByVal ils As String, ByVal node As TreeNode, ByVal cpos As Integer) As Integer
        Dim st, sp, sp2, ep, ep2, rp As Integer
        Dim ex As Integer = CInt(TreeSearchEngine.ItemList.Tag)
        Dim nc As Integer = TreeSearchEngine.ItemList.Items.Count
        '現在の選択ノードのテキストデーター範囲取得
        sp = CType(node.Tag, NodeTag).Index
        sp2 = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, sp) + 1
        ep2 = CType(node.Tag, NodeTag).HitCount
        ep = NorveRaFormat.ComputeNodeOffset(node, sp, rp, -1)
        '終了位置を決定
        If ep = -1 Then ep = NorveRaFormat.DataText.Length
        If ep2 = 0 Then ep2 = ep
        '追加部分文字列をコピー
        Dim absb As New System.Text.StringBuilder(NorveRaFormat.DataText.Substring(sp2, ep2 - sp2))


        st = 0
        ' Resets the last folder-level record's marker, using its absolute Tag offset made
        ' relative to sp2.
        If ex >= 1 Then
            st = CInt(TreeSearchEngine.ItemList.Items(ex - 1).Tag) - sp2
            absb(st) = NorveRaFormat.OpenStartChar
        End If

        ' cpos 1 puts a RangeEndChar record right after the folder-level records and then
        ' re-appends the file-level records with their edge markers reset. st ends on the last
        ' record: the copied last file record when any exist, otherwise the new record. ex keeps
        ' the folder count, which is the new item's list index.
        If cpos = 1 Then
            st = absb.Length
            absb.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & ils & NorveRaFormat.SeparatorChar)
            If nc > ex Then
                st = absb.Length
                Dim chsp As Integer = CInt(TreeSearchEngine.ItemList.Items(ex).Tag)
                absb.Append(NorveRaFormat.DataText.Substring(chsp, ep - chsp))
                absb(st) = NorveRaFormat.OpenStartChar
                st = CInt(TreeSearchEngine.ItemList.Items(nc - 1).Tag) - chsp + st
                absb(st) = NorveRaFormat.OpenStartChar
            End If
        Else
            ' Other cpos values copy the file-level records first and add a RangeStartChar record
            ' at the end. ex becomes nc, the new item's index.
            If nc > ex Then
                st = absb.Length
                Dim chsp As Integer = CInt(TreeSearchEngine.ItemList.Items(ex).Tag)
                absb.Append(NorveRaFormat.DataText.Substring(chsp, ep - chsp))
                absb(st) = NorveRaFormat.OpenStartChar
                st = CInt(TreeSearchEngine.ItemList.Items(nc - 1).Tag) - chsp + st
                absb(st) = NorveRaFormat.OpenStartChar
            End If
            st = absb.Length

            absb.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & ils & NorveRaFormat.SeparatorChar)
            ex = nc
        End If
        ' A lone record gets DashMarkerChar. Otherwise the first record gets OpenMarkerChar and
        ' the last one, at st, gets CloseMarkerChar.
        If st = 0 Then
            absb(0) = NorveRaFormat.DashMarkerChar
        Else
            absb(0) = NorveRaFormat.OpenMarkerChar
            absb(st) = NorveRaFormat.CloseMarkerChar

        End If

        Call CaptureSelectionLabels()
        Call CaptureSnapshot()
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, sp2) & absb.ToString & NorveRaFormat.DataText.Substring(ep)
        ' st is reused to hold the page index restored after the rebuild.
        st = TreeSearchEngine.ActivePageIndex
        If 0 <> ReplaceTreeNode(node, absb.Length, 1) Then
            Call RestoreSelection()
            ' On failure RestoreSelection is called and -1 returned. The success path leaves the
            ' function's default of 0.
            InsertNewEntry = -1
        Else
            '選択項目セット
            MainTabs.SelectedIndex = st
            TreeSearchEngine.ItemList.SelectedItems.Clear()
            TreeSearchEngine.ItemList.Items(ex).Selected = True
            TreeSearchEngine.ItemList.FocusedItem = TreeSearchEngine.ItemList.Items(ex)
            EnsureItemVisible(TreeSearchEngine.ItemList.Items(ex))
        End If

    End Function

    ''' <summary>
    ''' Inserts a new entry at the selected item's position, so it takes index sel and the old item
    ''' moves down one. From the tree, a non-root node is required: the snapshot is taken,
    ''' GoToParentFolder runs, and the list's selected index is used. From the list, exactly one
    ''' item must be selected.
    ''' </summary>
    Private Sub adbtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SeptenaryMenuItem.Click
        '選択項目の下に追加
        If TreeSearchEngine.ActivePageIndex >= 3 Then Exit Sub
        Dim amode As Integer
        If GetActiveControl() Is TreeSearchEngine.FolderTree AndAlso TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing Then
            If TreeSearchEngine.FolderTree.SelectedNode.Parent Is Nothing Then Exit Sub
            Call CaptureSelectionLabels()
            Call CaptureSnapshot()
            Call GoToParentFolder(Nothing, Nothing)
            amode = 1
        ElseIf GetActiveControl() Is TreeSearchEngine.ItemList AndAlso TreeSearchEngine.ItemList.SelectedIndices.Count = 1 Then
            amode = 0
        Else
            Exit Sub
        End If
        Dim sel As Integer = TreeSearchEngine.ItemList.SelectedIndices(0)
        Dim anode As TreeNode = GetActiveNode()
        Dim ex As Integer = CInt(TreeSearchEngine.ItemList.Tag)
        Dim nc As Integer = TreeSearchEngine.ItemList.Items.Count
        Dim ai As Integer = 0
        ' ai is 1 when the selected item is folder-level, so the new record is folder-level too
        ' (RangeEndChar prefix) and the name check uses that mode.
        If sel < ex Then ai = 1
        '出力データー文字列を入力（新規）
        Dim scom As String = "【" & System.DateTime.Now.ToString("yyyy年MM月dd日HH時mm分ss秒") & "】"
        Dim i As Integer = 1
        Dim bs As String = scom

        Do While CheckNodePath(anode, scom, ai) <> 0
            i += 1
            scom = bs & "(" & i.ToString & ")"
        Loop
        If ai = 1 Then
            scom = NorveRaFormat.RangeEndChar & scom & NorveRaFormat.SeparatorChar
        Else
            scom = NorveRaFormat.RangeStartChar & scom & NorveRaFormat.SeparatorChar
        End If
        nc = TreeSearchEngine.ItemList.Items.Count
        ' ComputeNodeOffset's return value is ignored here. ep comes from its by-reference third
        ' argument and later gives the length passed to ReplaceTreeNode.
        Dim x As Integer = CType(anode.Tag, NodeTag).Index
        Dim sp As Integer = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, x) + 1
        Dim alen As Integer = CType(anode.Tag, NodeTag).HitCount
        Dim ep As Integer
        Call NorveRaFormat.ComputeNodeOffset(anode, x, ep, -1)
        Dim chsp As Integer = CInt(TreeSearchEngine.ItemList.Items(sel).Tag)
        Dim chn As Integer = 0
        ' In tree mode the snapshot was already taken before moving to the parent.
        If amode = 0 Then
            Call CaptureSelectionLabels()
            Call CaptureSnapshot()
        End If
        ' Every branch splices scom in at chsp with one marker in front. This keeps the rule that
        ' the body's first record starts with OpenMarkerChar, its last with CloseMarkerChar, a
        ' lone record with DashMarkerChar and the rest with OpenStartChar. Substring(chsp + 1)
        ' replaces the old item's marker, while Substring(chsp) keeps it.
        If sel < ex Then
            ' For a folder-level item with nonzero HitCount, the displaced item's marker becomes
            ' OpenStartChar. At index 0 the new record takes OpenMarkerChar.
            If alen > 0 Then
                If sel = 0 Then
                    NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenMarkerChar & scom & NorveRaFormat.OpenStartChar & NorveRaFormat.DataText.Substring(chsp + 1)
                Else
                    NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenStartChar & scom & NorveRaFormat.OpenStartChar & NorveRaFormat.DataText.Substring(chsp + 1)
                End If
            Else
                ' With HitCount zero and index 0, a single item (nc = 1) changes from
                ' DashMarkerChar to CloseMarkerChar behind the new OpenMarkerChar record. With
                ' more items, the old first item becomes OpenStartChar. At a later index the new
                ' record takes OpenStartChar and the old item keeps its marker.
                If sel = 0 Then
                    If nc = 1 Then
                        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenMarkerChar & scom & NorveRaFormat.CloseMarkerChar & NorveRaFormat.DataText.Substring(chsp + 1)
                    Else
                        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenMarkerChar & scom & NorveRaFormat.OpenStartChar & NorveRaFormat.DataText.Substring(chsp + 1)
                    End If
                Else
                    NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenStartChar & scom & NorveRaFormat.DataText.Substring(chsp)
                End If
            End If
        Else
            ' For a file-level item with folder-level items present (ex > 0), the new record is
            ' never first, so it takes OpenStartChar and the old item keeps its marker. With none
            ' present, index 0 follows the cases above.
            If ex > 0 Then
                NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenStartChar & scom & NorveRaFormat.DataText.Substring(chsp)
            ElseIf sel = 0 Then
                If nc = 1 Then
                    NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenMarkerChar & scom & NorveRaFormat.CloseMarkerChar & NorveRaFormat.DataText.Substring(chsp + 1)
                Else
                    NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenMarkerChar & scom & NorveRaFormat.OpenStartChar & NorveRaFormat.DataText.Substring(chsp + 1)
                End If
            Else
                NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp) & NorveRaFormat.OpenStartChar & scom & NorveRaFormat.DataText.Substring(chsp)
            End If
        End If
        'データテーブル部/データーテーブル表示サイズ調整
        chn = TreeSearchEngine.ActivePageIndex
        ' The body grows by scom plus the one marker character before it, hence ep + scom.Length +
        ' 1.
        Call ReplaceTreeNode(anode, ep + scom.Length + 1, 0)
        MainTabs.SelectedIndex = chn
        If amode = 0 Then
            '選択項目セット
            TreeSearchEngine.ItemList.SelectedItems.Clear()
            TreeSearchEngine.ItemList.FocusedItem = TreeSearchEngine.ItemList.Items(sel)
            EnsureItemVisible(TreeSearchEngine.ItemList.Items(sel))
            TreeSearchEngine.ItemList.Items(sel).Selected = True

            TreeSearchEngine.FolderTree.SelectedNode.Expand()
            TreeSearchEngine.ItemList.Select()
        Else
            ' In tree mode the new node sits just before the one originally selected, so PrevNode
            ' selects it.
            TreeSearchEngine.FolderTree.Select()
            TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.SelectedNode.PrevNode

        End If
        '項目指定

        TreeExporter.ErrorCount = 1
        Call adeditbtn_Click(Nothing, Nothing)
        TreeExporter.ErrorCount = 0
    End Sub

    ''' <summary>
    ''' Renames the selected list item or tree node. Both paths leave apln as the parent node and ep
    ''' as the target's index under it. achan is -1 for a tree node, 1 for a folder-level item and 0
    ''' for a file-level item.
    ''' </summary>
    Private Sub adeditbtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OctonaryMenuItem.Click
        Dim chsp, sp, ep, chel, chan As Integer
        Dim oldName, aosg, newName As String
        Dim adrs As DialogResult
        If TreeSearchEngine.ActivePageIndex >= 3 Then Exit Sub
        Dim apln As TreeNode = Nothing
        Dim acmt As String = ""
        Dim adps As String = ""
        '名前変更
        Dim achan As Integer = 0
        If GetActiveControl() Is TreeSearchEngine.ItemList Then
            If TreeSearchEngine.ItemList.SelectedIndices.Count <> 1 Then Exit Sub
            '項目
            ep = TreeSearchEngine.ItemList.SelectedIndices(0)
            sp = CInt(TreeSearchEngine.ItemList.Tag)
            If ep < sp Then achan = 1
            oldName = TreeSearchEngine.ItemList.SelectedItems(0).SubItems(0).Text
            apln = TreeSearchEngine.FolderTree.SelectedNode
            ' On page 1 and above, the node is looked up again by its DataText offset through
            ' FindNodeByOffset.
            If TreeSearchEngine.ActivePageIndex >= 1 Then
                apln = FindNodeByOffset(CType(apln.Tag, NodeTag).Index)
            End If

        ElseIf GetActiveControl() Is TreeSearchEngine.FolderTree Then
            If TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then Exit Sub
            ' The root is recognised by sharing the Tag of FolderTree2's first node, and it cannot
            ' be renamed.
            If TreeSearchEngine.FolderTree.SelectedNode.Tag Is FolderTree2.Nodes(0).Tag Then
                Utilities.ShowInformation("ルートフォルダ名は変更できません", "オブジェクト名の変更")
                Exit Sub
            End If
            apln = TreeSearchEngine.FolderTree.SelectedNode
            If TreeSearchEngine.ActivePageIndex >= 1 Then
                apln = FindNodeByOffset(CType(apln.Tag, NodeTag).Index)
            End If

            oldName = apln.Text
            ep = apln.Index
            achan = -1
            apln = apln.Parent

        Else
            Exit Sub
        End If
        '連結フォルダーチェック
        If achan <> 0 Then
            ' Folder names that contain DirectorySeparator are refused.
            If oldName.IndexOf(NorveRaFormat.DirectorySeparator) <> -1 Then
                Utilities.ShowInformation("連結フォルダ名は変更できません", "オブジェクト名の変更")
                Exit Sub
            End If
        End If
        'ファイル名チェック
        Dim aos As Integer
        ' Builds the full disk path of the target: parent path "C:\data" plus "old" gives
        ' "C:\data\old". The backslash is added only when it is missing.
        adps = BuildNodePath(apln, False)

        If Not adps.EndsWith("\") Then
            adps &= "\"
        End If
        adps &= oldName

        If achan <> 0 Then
            If achan = -1 Then
                aosg = "ノード(フォルダ)"
            Else
                aosg = "項目(フォルダ)"
            End If

            ' aos 0 means the path exists, which is shown in red. Any other value is shown in
            ' blue.
            aos = Utilities.CheckDirectory(adps)
        Else
            aos = Utilities.CheckFile(adps)
            aosg = "項目(ファイル)"
        End If
        Dim adbsg As String = aosg & "='" & oldName & "'"
        If aos = 0 Then
            adbsg &= "(実在しています)"
        Else
            adbsg &= "(実在していません)"
        End If
        Dim abox As String = ""
        Dim atle As String = aosg & "名の変更"
        Dim wname As String = oldName
        ' abox accumulates. After a rejected name it holds one error line, and the prompt is
        ' appended to it for the next round.
        Do
            abox &= "新しい" & aosg & "名を入力してください"
            Dim adform As New RenameForm2
            With adform
                .TopMost = Me.TopMost
                .Text = atle
                .PromptLabel.Text = abox
                .InfoBox.Text = adps
                .FolderLabel.Text = adbsg

                If aos = 0 Then
                    .FolderLabel.ForeColor = Color.Red
                Else
                    .FolderLabel.ForeColor = Color.Blue
                End If
                .TitleBox.Text = wname
                adrs = .ShowDialog
                If adrs <> Windows.Forms.DialogResult.OK Then
                    adform.Dispose()
                    Exit Sub
                End If
                newName = .TitleBox.Text
                adform.Dispose()
            End With
            newName = newName.Trim()

            ' Cancel, an empty name or an unchanged name ends without any change.
            If newName.Length = 0 OrElse wname = newName Then
                Exit Sub
            End If

            ' 大文字小文字を無視して比較する
            If String.Compare(wname, newName, True) = 0 Then
                Exit Do
            End If


            ' CheckNodePath runs only when the new name differs by more than letter case. A
            ' case-only change has already been accepted above.
            chel = CheckNodePath(apln, newName, achan)
            If chel = 0 Then
                Exit Do
            End If

            ' Names of 179 characters or more override any CheckNodePath result with -4, and the
            ' message shows only their first 20 characters.
            If newName.Length >= 179 Then
                abox = "名前の文字数は178以下にします:" & newName.Substring(0, 20) & "..." & vbNewLine
                chel = -4
            End If
            If chel = -1 Then
                abox = "名前に不正文字が使用されています: " & newName & vbNewLine
            End If
            If chel = -2 Then
                abox = "同名の既存項目があります: " & newName & vbNewLine
            End If
            If chel = -3 Then
                If achan = 0 Then
                    abox = "同名フォルダが実在しています: " & newName & vbNewLine
                Else
                    abox = "同名ファイルの実在しています: " & newName & vbNewLine
                End If
            End If
        Loop

        ' The snapshot comes before all of the changes below.
        Call CaptureSnapshot()

        '更新
        If achan <> 0 Then
            '多階層フォルダー
            apln = apln.Nodes(ep)
            ' For folders apln is now the renamed node, taken as child ep of the parent; for a
            ' folder-level item, the list index serves as that child index. Tab titles cut names
            ' over 16 characters to 15 plus "...", so a 20-character name shows as 18 characters.
            If newName.Length > 16 Then
                aosg = newName.Substring(0, 15) & "..."
            Else
                aosg = newName
            End If
            If FolderTree.GetNodeCount(False) >= 1 AndAlso FolderTree.Nodes(0).Tag Is apln.Tag Then
                SecondTabPage.Text = "2:" & aosg
            End If
            If ItemTree.GetNodeCount(False) >= 1 AndAlso ItemTree.Nodes(0).Tag Is apln.Tag Then
                ThirdTabPage.Text = "3:" & aosg
            End If
        End If


        ' chsp is the entry's record start in DataText: the node's Index for a tree node,
        ' otherwise the item's Tag.
        If achan = -1 Then
            chsp = CType(apln.Tag, NodeTag).Index
        Else
            chsp = CInt(TreeSearchEngine.ItemList.Items(ep).Tag)
        End If
        Dim chen As Integer = chsp

        If NorveRaFormat.UseExtendedRanges Then
            ' chan becomes the image index. It is the low bits of the character after the marker
            ' (masked by LowNibbleMask, and 0 without UseExtendedRanges) times ImageStride, plus 4
            ' when the entry text holds a TerminatorChar, plus 2 for a file-level item. For
            ' example, bits 1 on a file with a terminator give 4 + ImageStride + 2.
            chan = AscW(NorveRaFormat.DataText.Chars(chen + 1)) And NorveRaFormat.LowNibbleMask
        Else
            chan = 0
        End If
        acmt = NorveRaFormat.ReadNodeEntryNoTerm(chen)
        Dim grcode As Integer = acmt.IndexOf(NorveRaFormat.TerminatorChar)
        If grcode = -1 Then
            chan = chan * NorveRaFormat.ImageStride
            acmt = ""
        Else
            chan = 4 + chan * NorveRaFormat.ImageStride
            ' The summary is read from chsp + 3 + grcode, and an empty summary becomes "概略なし".
            acmt = ReadSummary(chsp + 3 + grcode)
            If acmt.Length = 0 Then acmt = "概略なし"
        End If
        If achan = 0 Then
            chan += 2
        End If

        ' Counts change only when the length changes. A node or folder item is adjusted from
        ' itself to its next preorder node. A file item is adjusted from the parent of its
        ' containing node to NextSiblingOrUp of that node.
        Dim lengthDelta As Integer = newName.Length - oldName.Length
        If achan = -1 Then
            If lengthDelta <> 0 Then Call AdjustCountsUpward(apln, NorveRaFormat.GetNextPreorderNode(apln), lengthDelta)
        Else
            If lengthDelta <> 0 Then
                If achan = 1 Then
                    Call AdjustCountsUpward(apln, NorveRaFormat.GetNextPreorderNode(apln), lengthDelta)
                Else
                    '上位
                    Call AdjustCountsUpward(apln.Parent, NorveRaFormat.NextSiblingOrUp(apln), lengthDelta)
                End If
            End If
        End If

        If achan = 0 Then
            ' The fifth argument is 1 for a file-level item and 0 for folders.
            Call UpdateListItems(chsp, lengthDelta, chan, acmt, 1, newName)
        Else
            Call UpdateListItems(chsp, lengthDelta, chan, acmt, 0, newName)
        End If
        ' The name sits at chsp + 2, after the marker and the character following it. Exactly
        ' oldName.Length characters are replaced, so the rest of the text shifts by lengthDelta.
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, chsp + 2) & newName & NorveRaFormat.DataText.Substring(chsp + 2 + oldName.Length)
        ' DataLength stays one less than the text length, and PendingIndex is set to 1 after the
        ' rename.
        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
        Utilities.PendingIndex = 1
    End Sub

#End Region

End Class
