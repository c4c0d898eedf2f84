' Reconciles the catalog entries under the selected tree node with the disk, for files in one
' handler and for subfolders in the other, and then rewrites that node's part of
' NorveRaFormat.DataText. Both handlers take the same path. They collect catalog and disk entries
' into parallel work arrays, match them by upper-cased name, and let FolderRebuildDialog decide
' which entries stay and in what order through wrkTree. They then rebuild the node's text in a
' StringBuilder and splice it back. NodeTag.Index, NodeTag.HitCount and item Tags act as offsets
' into DataText, so each splice is paired with shifting or rebuilding them. Both handlers then
' restore the item list's selection.
Partial Public Class MainForm
    Inherits Form

#Region "ReadFileTimesAndSize"
    ''' <summary>
    ''' Procedura is for getting the last write time, creation time and size
    ''' of file indicated in arguments.
    ''' </summary>
    Private Sub ReadFileTimesAndSize(ByVal inFInfo As IO.FileInfo, _
                                     ByVal D_FLT() As DateTime, _
                                     ByVal D_CrFLT() As DateTime, _
                                     ByVal D_Size() As Long, _
                                     ByVal nIndm As Integer)
        ' If either time cannot be read, both slots are set to Nothing, the default DateTime, so
        ' an entry never keeps one date without the other.
        Try
            D_FLT(nIndm) = inFInfo.LastWriteTime
            D_CrFLT(nIndm) = inFInfo.CreationTime
        Catch
            D_FLT(nIndm) = Nothing
            D_CrFLT(nIndm) = Nothing
        End Try
        ' Length is read in its own Try so a size failure does not discard times already read; -1
        ' marks an unreadable size, distinct from a real empty file of 0 bytes.
        Try
            D_Size(nIndm) = inFInfo.Length
        Catch
            D_Size(nIndm) = -1
        End Try
    End Sub
#End Region

#Region "SynchronizeFiles"
    ''' <summary>
    ''' Procedura is EventHandler that compares the files of the selected
    ''' catalog with the files on disk and rebuilds the list after the dialog.
    ''' </summary>
    Private Sub SynchronizeFiles(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles OptionsItem.Click
        Dim aprItms() As Integer
        Dim diskMatched() As Integer
        Dim objItms() As IO.FileInfo
        Dim rItm As Integer
        Dim nacLn As Integer

        Call RefreshSelection()
        TreeSearchEngine.FolderTree.Select()

        Dim wrkTree() As Integer
        Dim wrkDF() As DateTime
        Dim wrkAttr() As Integer
        Dim wrkInd() As Integer
        Dim wrkSize() As Long
        Dim wrkDCr() As DateTime
        Dim wrkName() As String
        Dim aw, nQfl As Integer
        Dim chNmbr As Char
        Dim objFInfo As IO.FileInfo
        Dim objDInfo As IO.DirectoryInfo
        Dim rebuildDialog As FolderRebuildDialog
        Dim nRitm, nSlct, nFls, nPx2, nPr, nxtSlsh, nW, nPrv, nCount, fUsr, nPos As Integer
        Dim nSlctItms, nItms As Integer
        Dim StrBuildNew As Text.StringBuilder
        Dim fcFindElm As String
        Dim fcStrt As String = ResolveSelectionText()
        fcStrt = ExpandDrivePath(fcStrt)

        ' The handler does nothing unless ExportDepth is zero; all offsets below are taken from
        ' TreeExporter.SourceRoot.
        If (TreeExporter.ExportDepth <> 0) Then Exit Sub

        ' ItemList.Tag counts the leading list items that come before the file items; only items
        ' after them are treated as catalog files, so list index rItm + nSlctItms pairs with work
        ' index rItm.
        nSlctItms = CInt(TreeSearchEngine.ItemList.Tag)
        nItms = TreeSearchEngine.ItemList.Items.Count - nSlctItms
        ' nFls = -1 marks a missing or unreadable folder; the ReDim upper bound nFls + nItms then
        ' gives exactly nItms slots, and BuildNodeLabel later receives False.
        Try
            objDInfo = New IO.DirectoryInfo(fcStrt)
            If Not objDInfo.Exists Then
                nFls = -1
            Else
                objItms = objDInfo.GetFiles
                nFls = objItms.Length
            End If
        Catch
            nFls = -1
        End Try
        ReDim wrkInd(nFls + nItms), wrkName(nFls + nItms), _
        wrkAttr(nFls + nItms), wrkDF(nFls + nItms), _
        wrkDCr(nFls + nItms)
        ReDim wrkSize(nFls + nItms)

        ' diskMatched marks disk files already matched, so two catalog entries with the same name never
        ' claim one file.
        If (nFls > 0) Then ReDim diskMatched(nFls - 1)
        ' Each catalog file is compared with the unclaimed disk files by upper-cased name. On a
        ' match, the disk spelling, times and size are taken and nFls counts down, so afterwards
        ' nFls holds the number of disk files that no catalog entry claimed.
        If (nItms > 0) Then
            For rItm = 0 To nItms - 1
                If (nFls > 0) Then
                    nRitm = 0
                    fcFindElm = TreeSearchEngine.ItemList.Items(rItm + nSlctItms).Text.ToUpper
                    For Each objFInfo In objItms
                        If (diskMatched(nRitm) = 0) Then
                            If (fcFindElm = objFInfo.Name.ToUpper) Then
                                wrkAttr(rItm) = 1
                                wrkName(rItm) = objFInfo.Name
                                Call ReadFileTimesAndSize(objFInfo, wrkDF, wrkDCr, wrkSize, rItm)
                                diskMatched(nRitm) = 1
                                nFls = nFls - 1
                                ' The jump ends the disk scan at the first match but still runs
                                ' the shared tail that sets the image index and selection bit.
                                GoTo Fnds
                            End If
                        End If
                        nRitm = nRitm + 1
                    Next
                End If
Fnds:
                ' wrkAttr bit 1 means found on disk and bit 2 means selected, so values run 0 to
                ' 3; an unmatched entry keeps its catalog text, empty dates and the zero size left
                ' by ReDim.
                If (wrkAttr(rItm) = 0) Then
                    wrkName(rItm) = TreeSearchEngine.ItemList.Items(rItm + nSlctItms).Text
                    wrkDF(rItm) = Nothing
                    wrkDCr(rItm) = Nothing
                End If
                wrkInd(rItm) = TreeSearchEngine.ItemList.Items(rItm + nSlctItms).ImageIndex
                If TreeSearchEngine.ItemList.Items(rItm + nSlctItms).Selected Then wrkAttr(rItm) += 2
            Next
        End If

        ' rItm equals nItms here because the For loop leaves its counter one past the end (it is 0
        ' when there were no catalog items), so unclaimed disk files are appended after the
        ' catalog entries with image 225 and the found bit set.
        If (nFls > 0) Then
            nRitm = 0
            For Each objFInfo In objItms
                If (diskMatched(nRitm) = 0) Then
                    wrkAttr(rItm) = 1
                    wrkName(rItm) = objFInfo.Name
                    wrkInd(rItm) = 225
                    ReadFileTimesAndSize(objFInfo, wrkDF, wrkDCr, wrkSize, rItm)
                    rItm += 1
                End If
                nRitm += 1
            Next
        End If

        ' aw is the real entry count and ReDim Preserve trims the spare slots; wrkTree is not
        ' written here, but after the dialog its first nQfl values are read as indices into these
        ' arrays, where values below nItms mean existing catalog items.
        aw = rItm
        ReDim Preserve wrkName(aw - 1), wrkInd(aw - 1), wrkAttr(aw - 1), wrkDF(aw - 1), wrkDCr(aw - 1), wrkSize(aw - 1)
        ReDim wrkTree(aw)

        rebuildDialog = New FolderRebuildDialog
        With rebuildDialog
            .TopMost = Me.TopMost
            .LoadItems(aw, nItms, wrkTree, wrkInd, wrkName, wrkAttr, wrkDF, wrkDCr, wrkSize, 0)
            ' nFls never drops below zero once the folder was read, so the flag is False only for
            ' a missing or failed folder.
            .HighlightLabel.Text = BuildNodeLabel(fcStrt, (nFls >= 0))
            .BasePath = fcStrt
            If (fcStrt(fcStrt.Length - 1) <> "\"c) Then .BasePath = .BasePath & "\"

            ' Cancel leaves DataText, tags and the list untouched; only after OK is
            ' RegisteredCount taken as the number of entries to write.
            If (rebuildDialog.ShowDialog = DialogResult.Cancel) Then
                .Dispose()
                Exit Sub
            End If
            nQfl = rebuildDialog.RegisteredCount
            .Dispose()
        End With
        Application.DoEvents()
        If (nQfl = nItms) Then
            For nRitm = 0 To nQfl - 1
                If wrkTree(nRitm) <> nRitm Then
                    nRitm = -1
                    Exit For
                End If
            Next
        End If

        ' nPr is the root's offset in DataText, and nxtSlsh is the position just after the first
        ' separator from there. A non-zero HitCount is where the file records start; when it is
        ' zero, the file section is taken to begin at the node's end nPos, and -1 from
        ' ComputeNodeOffset means the end of the text.
        nPr = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
        nxtSlsh = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, nPr) + 1
        fUsr = CType(TreeExporter.SourceRoot.Tag, NodeTag).HitCount
        nPos = NorveRaFormat.ComputeNodeOffset(TreeExporter.SourceRoot, nPr, nacLn, -1)

        If (nPos = -1) Then nPos = NorveRaFormat.DataText.Length
        nW = fUsr
        If (nW = 0) Then nW = nPos

        ' The builder starts with the root's text from after its separator up to the file section,
        ' which holds the leading items' records; a builder index equals a DataText offset minus
        ' nxtSlsh.
        StrBuildNew = New Text.StringBuilder(NorveRaFormat.DataText.Substring(nxtSlsh, nW - nxtSlsh))

        nPrv = 0
        nCount = -1

        ' The start of the last leading item's record is reset to OpenStartChar and its position
        ' is kept in nCount, so if no file entry follows, the marker pass treats it as the last
        ' record.
        If (nSlctItms >= 1) Then
            nCount = CInt(TreeSearchEngine.ItemList.Items(nSlctItms - 1).Tag) - nxtSlsh
            StrBuildNew(nCount) = NorveRaFormat.OpenStartChar
        End If
        ' Entries are appended in dialog order. An existing entry reuses its old record: the
        ' character after OpenStartChar is copied and the new name replaces the old one. The tail
        ' runs to the next catalog item's offset, or to nPos for the last item. A new disk entry
        ' gets a bare record of RangeStartChar, name and separator.
        For nRitm = 0 To nQfl - 1
            nCount = StrBuildNew.Length
            If (wrkTree(nRitm) < nItms) Then
                nPx2 = CInt(TreeSearchEngine.ItemList.Items(wrkTree(nRitm) + nSlctItms).Tag)

                chNmbr = NorveRaFormat.DataText.Chars(nPx2 + 1)
                ' The old name is skipped by the length of the work name, which matched it
                ' case-insensitively; for example, Tag 500 and name a.txt put the tail at 500 + 2
                ' + 5 = 507.
                nPx2 = nPx2 + (2 + wrkName(wrkTree(nRitm)).Length)
                If (wrkTree(nRitm) + 1 = nItms) Then
                    StrBuildNew.Append(NorveRaFormat.OpenStartChar & chNmbr & _
                      wrkName(wrkTree(nRitm)) & _
                                       NorveRaFormat.DataText.Substring(nPx2, nPos - nPx2))
                Else
                    StrBuildNew.Append(NorveRaFormat.OpenStartChar & chNmbr & _
                    wrkName(wrkTree(nRitm)) & _
                              NorveRaFormat.DataText.Substring(nPx2, CInt(TreeSearchEngine.ItemList.Items(wrkTree(nRitm) + nSlctItms + 1).Tag) - nPx2))
                End If
            Else
                StrBuildNew.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & _
                                   wrkName(wrkTree(nRitm)) & NorveRaFormat.SeparatorChar)
            End If
        Next
        ' nPrv is 0, the first record in the builder, and nCount is the start of the last record.
        ' A single record gets DashMarkerChar; otherwise the first gets OpenMarkerChar and the
        ' last gets CloseMarkerChar. With no records at all, nCount stays -1 and nothing is
        ' marked.
        If (nCount <> -1) Then
            If nPrv = nCount Then
                StrBuildNew(nPrv) = NorveRaFormat.DashMarkerChar
            Else
                StrBuildNew(nPrv) = NorveRaFormat.OpenMarkerChar
                StrBuildNew(nCount) = NorveRaFormat.CloseMarkerChar
            End If
        End If

        ' nFls is reused as the change in the root's span: the prefix up to the separator plus the
        ' new text, minus nacLn as left by ComputeNodeOffset; for example, nPr 100, nxtSlsh 110,
        ' builder 50 and nacLn 55 give +5.
        nFls = nxtSlsh - nPr + StrBuildNew.Length - nacLn
        ' With nothing kept, HitCount becomes 0, meaning the root has no file section; otherwise
        ' it stays at the section start computed above.
        If (nQfl = 0) Then nW = 0

        ' The snapshot is taken before any tag or text below is changed.
        CaptureSnapshot()

        ' Tags are shifted alongside the splice: PropagateCountDelta moves ancestors and the nodes
        ' after the root by the delta, and ShiftItemOffsets gets the old end nPos and the same
        ' delta.
        CType(TreeExporter.SourceRoot.Tag, NodeTag).HitCount = nW
        PropagateCountDelta(TreeExporter.SourceRoot, nFls)
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, nxtSlsh) & _
        StrBuildNew.ToString & NorveRaFormat.DataText.Substring(nPos)
        NorveRaFormat.DataLength = NorveRaFormat.DataText.Length - 1
        Utilities.PendingIndex = 1
        ShiftItemOffsets(nPos, nFls)
        ' Selection among the leading items is saved by index before RefreshEditorState runs and
        ' is reapplied afterwards.
        nFls = CInt(TreeSearchEngine.ItemList.Tag)
        nSlct = 0
        If (nFls > 0) Then
            ReDim aprItms(nFls - 1)
            For nRitm = 0 To nFls - 1
                If TreeSearchEngine.ItemList.Items(nRitm).Selected Then
                    aprItms(nSlct) = nRitm
                    nSlct = nSlct + 1
                End If
            Next
        End If
        RefreshEditorState()
        If (TreeSearchEngine.ItemList.Items.Count > 0) Then
            TreeSearchEngine.ItemList.Select()
            nFls = CInt(TreeSearchEngine.ItemList.Tag)
            ' Item 0 is deselected first so that only the saved leading items and the first file
            ' item, at index Tag, end up selected; with no file items left, focus goes to item 0
            ' or to the first saved index.
            If (nFls >= 1) Then TreeSearchEngine.ItemList.Items(0).Selected = False
            If (nSlct > 0) Then
                For nRitm = 0 To nSlct - 1
                    TreeSearchEngine.ItemList.Items.Item(aprItms(nRitm)).Selected = True
                Next
            End If
            If (TreeSearchEngine.ItemList.Items.Count > nFls) Then
                TreeSearchEngine.ItemList.Items.Item(nFls).Selected = True
            Else
                If (nSlct = 0) Then
                    TreeSearchEngine.ItemList.Items.Item(0).Selected = True
                    nFls = 0
                Else
                    nFls = aprItms(0)
                End If
            End If
            EnsureItemVisible(TreeSearchEngine.ItemList.Items(nFls))
            TreeSearchEngine.ItemList.Items.Item(nFls).Focused = True
        Else
            TreeSearchEngine.FolderTree.Select()
        End If
    End Sub

#End Region

#Region "RestoreSelection2"
    ''' <summary>
    ''' Procedura is for restoring the selection in the items list
    ''' </summary>
    Public Sub RestoreSelection2()
        ' Selects and focuses only the first item after the leading ones counted in ItemList.Tag,
        ' falling back to item 0 when the list holds no more than that count; an empty list sends
        ' focus to the folder tree.
        Dim nCount As Integer = TreeSearchEngine.ItemList.Items.Count
        Dim nFnd As Integer
        If nCount > 0 Then
            nFnd = CInt(TreeSearchEngine.ItemList.Tag)
            If (nCount <= nFnd) Then nFnd = 0
            TreeSearchEngine.ItemList.SelectedItems.Clear()
            TreeSearchEngine.ItemList.Items(nFnd).Selected = True
            TreeSearchEngine.ItemList.Items(nFnd).Focused = True
            TreeSearchEngine.ItemList.Select()
            EnsureItemVisible(TreeSearchEngine.ItemList.Items(nFnd))
        Else
            TreeSearchEngine.FolderTree.Select()
        End If
    End Sub
#End Region

#Region "PropagateCountDelta"
    ''' <summary>
    ''' Procedura is for shifting the stored positions of the parent nodes
    ''' and of the nodes that follow the given node
    ''' </summary>
    Private Sub PropagateCountDelta(ByVal fcSrcDir As TreeNode, ByVal nAddNum As Integer)
        Dim fcSearchNode As TreeNode
        ' A zero delta changes no offset, so the method returns at once.
        If (nAddNum = 0) Then Exit Sub

        ' Only HitCount moves for ancestors, because their Index lies before the edited node while
        ' their file section does not; a HitCount of 0 means no section and must stay 0.
        fcSearchNode = fcSrcDir.Parent
        While fcSearchNode IsNot Nothing
            Dim xtstr As NodeTag = CType(fcSearchNode.Tag, NodeTag)
            If (xtstr.HitCount > 0) Then xtstr.HitCount += nAddNum
            xtstr = Nothing
            fcSearchNode = fcSearchNode.Parent
        End While

        ' Every node after fcSrcDir in preorder, starting from its next sibling or an ancestor's,
        ' gets both offsets shifted; for example, a delta of +5 turns Index 300 into 305.
        fcSearchNode = NorveRaFormat.NextSiblingOrUp(fcSrcDir)
        While (fcSearchNode IsNot Nothing)
            Dim xtstr As NodeTag = CType(fcSearchNode.Tag, NodeTag)
            xtstr.Index += nAddNum
            If (xtstr.HitCount > 0) Then
                xtstr.HitCount += nAddNum
            End If
            xtstr = Nothing
            fcSearchNode = NorveRaFormat.GetNextPreorderNode(fcSearchNode)
        End While
    End Sub
#End Region

#Region "ReadDirectoryTimes"
    ''' <summary>
    ''' Procedura is for getting the last write time and creation time of
    ''' directory indicated in arguments.
    ''' </summary>
    Private Function ReadDirectoryTimes(ByVal inFInfo As IO.DirectoryInfo, _
                                        ByVal D_FLT() As DateTime, _
                                        ByVal D_CrFLT() As DateTime, _
                                        ByVal nIndm As Integer) As DateTime
        ' Folders have no size slot, so only the two times are filled, and both are left at
        ' Nothing when either read fails.
        Try
            D_FLT(nIndm) = inFInfo.LastWriteTime
            D_CrFLT(nIndm) = inFInfo.CreationTime
        Catch
            D_FLT(nIndm) = Nothing
            D_CrFLT(nIndm) = Nothing
        End Try
    End Function
#End Region

#Region "SynchronizeDirectories"
    ''' <summary>
    ''' Procedura is EventHandler that compares the subcatalogs of the selected
    ''' catalog with the directories on disk and rebuilds the tree after the dialog.
    ''' </summary>
    Private Sub SynchronizeDirectories(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) Handles SettingsItem.Click
        Dim aprItms() As Integer
        Dim diskMatched() As Integer
        Dim objItms() As IO.DirectoryInfo
        Dim rItm As Integer
        Dim nacLn As Integer
        Dim sRecord As String

        Call RefreshSelection()
        TreeSearchEngine.FolderTree.Select()

        Dim wrkTree() As Integer
        Dim D_FLT() As DateTime
        Dim wrkAttr() As Integer
        Dim wrkImage() As Integer
        Dim D_CrFLT() As DateTime
        Dim wrkName() As String
        Dim aw, nQfl As Integer
        Dim chNmbr As Char
        Dim objFlItms, objDInfo2, objDInfo As IO.DirectoryInfo
        Dim rebuildDialog As FolderRebuildDialog
        Dim nFls2, nRitm, nSod, nFls, nW, nPx2, nLen, nFnd, chAdj, nPrv, nCount, nHitCnt, nEnd As Integer
        Dim nsClm As TreeNode
        Dim nItms As Integer
        Dim StrBuildNew As Text.StringBuilder
        Dim fcFindElm As String
        Dim sCheckRoot As String = ResolveSelectionText()

        ' LastRootPath keeps the path before ExpandDrivePath; that form is what the dialog label
        ' shows.
        LastRootPath = sCheckRoot

        sCheckRoot = ExpandDrivePath(sCheckRoot)

        If (TreeExporter.ExportDepth <> 0) Then
            Exit Sub
        Else
            ' Only direct children of SourceRoot are compared, and the list's first nItms items
            ' are read as standing for them, index for index.
            nItms = TreeExporter.SourceRoot.GetNodeCount(False)
            Try
                objDInfo = New IO.DirectoryInfo(sCheckRoot)
                If Not objDInfo.Exists Then
                    nFls = -1
                Else
                    objItms = objDInfo.GetDirectories
                    nFls = objItms.Length
                End If
            Catch
                nFls = -1
            End Try
            ReDim wrkImage(nFls + nItms), wrkName(nFls + nItms), wrkAttr(nFls + nItms), _
             D_FLT(nFls + nItms), D_CrFLT(nFls + nItms)
            ' The trailing separator lets a child's multi-level text be appended directly to form
            ' a full path.
            If sCheckRoot(sCheckRoot.Length - 1) <> NorveRaFormat.DirectorySeparator Then sCheckRoot = sCheckRoot & NorveRaFormat.DirectorySeparator

            If (nFls > 0) Then ReDim diskMatched(nFls - 1)

            If nItms > 0 Then
                For Each nsClm In TreeExporter.SourceRoot.Nodes
                    nRitm = 0
                    nFls2 = 0
                    fcFindElm = nsClm.Text.ToUpper
                    ' A child text with DirectorySeparator after its first character is a
                    ' multi-level path, and only its first part is compared with disk folder
                    ' names; for example, ABC\DEF is matched on ABC.
                    nSod = fcFindElm.IndexOf(NorveRaFormat.DirectorySeparator)

                    If nSod >= 1 Then fcFindElm = fcFindElm.Substring(0, nSod)
                    If (nFls > 0) Then
                        For Each objFlItms In objItms
                            If (diskMatched(nRitm) = 0) Then
                                If (fcFindElm = objFlItms.Name.ToUpper) Then
                                    diskMatched(nRitm) = 1
                                    nFls = nFls - 1
                                    ' nFls2 records the outcome: 0 means not matched, -1 means
                                    ' present on disk, and -2 means the first part matched but the
                                    ' full path is missing or unreadable. A plain name takes the
                                    ' disk spelling, while a multi-level text is kept whole.
                                    If (nSod <= 0) Then
                                        fcFindElm = objFlItms.Name
                                        nFls2 = -1
                                    Else
                                        fcFindElm = nsClm.Text
                                        Try
                                            objDInfo2 = New IO.DirectoryInfo(sCheckRoot & fcFindElm)
                                            If objDInfo2.Exists Then
                                                nFls2 = -1
                                            Else
                                                nFls2 = -2
                                            End If
                                        Catch
                                            nFls2 = -2
                                        End Try
                                    End If
                                    ' Times come from the matched top-level disk folder, and only
                                    ' when the whole path exists.
                                    If (nFls2 = -1) Then
                                        ReadDirectoryTimes(objFlItms, D_FLT, D_CrFLT, rItm)
                                    Else
                                        D_FLT(rItm) = Nothing
                                        D_CrFLT(rItm) = Nothing
                                    End If
                                    GoTo Fnds
                                End If
                            End If
                            nRitm += 1
                        Next
                    End If
Fnds:
                    If (nFls2 = 0) Then
                        wrkName(rItm) = nsClm.Text
                    Else
                        wrkName(rItm) = fcFindElm
                    End If
                    ' The image index is split into a multiple of ImageStride and a remainder; a
                    ' remainder of 10 becomes 0 and 11 becomes 4, others stay, so base + 11
                    ' becomes base + 4.
                    nFnd = nsClm.ImageIndex
                    chAdj = nFnd Mod NorveRaFormat.ImageStride
                    nFnd = nFnd - chAdj
                    If (chAdj = 10) Then
                        chAdj = 0
                    ElseIf (chAdj = 11) Then
                        chAdj = 4
                    End If
                    wrkImage(rItm) = nFnd + chAdj
                    ' Only outcome -1 sets the found bit, so a multi-level entry whose full path
                    ' is missing is treated like an unmatched one.
                    If (nFls2 = -1) Then
                        wrkAttr(rItm) = 1
                    Else
                        wrkAttr(rItm) = 0
                    End If
                    If TreeSearchEngine.ItemList.Items(rItm).Selected Then wrkAttr(rItm) += 2
                    rItm = rItm + 1
                Next
            End If
            ' Disk folders no child claimed are appended after the children with image 224 and the
            ' found bit set.
            If (nFls > 0) Then
                nRitm = 0
                For Each objFlItms In objItms
                    If (diskMatched(nRitm) = 0) Then
                        wrkAttr(rItm) = 1
                        wrkName(rItm) = objFlItms.Name
                        wrkImage(rItm) = 224
                        ReadDirectoryTimes(objFlItms, D_FLT, D_CrFLT, rItm)
                        rItm = rItm + 1
                    End If
                    nRitm += 1
                Next
            End If

            aw = rItm
            ReDim Preserve wrkName(aw - 1), wrkImage(aw - 1), wrkAttr(aw - 1), _
            D_FLT(aw - 1), D_CrFLT(aw - 1)
            ReDim wrkTree(aw)

            rebuildDialog = New FolderRebuildDialog
            With rebuildDialog
                .TopMost = Me.TopMost
                ' This call passes Nothing for sizes and 1 as the last argument, where the file
                ' handler passes sizes and 0.
                .LoadItems(aw, nItms, wrkTree, wrkImage, wrkName, wrkAttr, D_FLT, D_CrFLT, Nothing, 1)
                .HighlightLabel.Text = BuildNodeLabel(LastRootPath, (nFls >= 0))
                If (rebuildDialog.ShowDialog = DialogResult.Cancel) Then
                    .Dispose()
                    Exit Sub
                End If
                nQfl = rebuildDialog.RegisteredCount
                .Dispose()
            End With
            Application.DoEvents()
            If (nQfl = nItms) Then
                For nRitm = 0 To nQfl - 1
                    If wrkTree(nRitm) <> nRitm Then
                        nRitm = -1
                        Exit For
                    End If
                Next
            End If

            ' nHitCnt is the root's file-section offset (0 when there is none) and nEnd the end of
            ' its span. An existing child reuses its record from its own Index up to the next
            ' child's Index. For the last child, the record runs to the file section or to the
            ' end.
            nHitCnt = CType(TreeExporter.SourceRoot.Tag, NodeTag).HitCount
            nW = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
            nEnd = NorveRaFormat.ComputeNodeOffset(TreeExporter.SourceRoot, nW, nacLn, -1)
            If (nEnd = -1) Then nEnd = NorveRaFormat.DataText.Length
            StrBuildNew = New Text.StringBuilder()

            nPrv = StrBuildNew.Length
            nCount = -1

            For nRitm = 0 To nQfl - 1
                nCount = StrBuildNew.Length
                If (wrkTree(nRitm) < nItms) Then
                    nPx2 = CType(TreeExporter.SourceRoot.Nodes.Item(wrkTree(nRitm)).Tag, NodeTag).Index
                    chNmbr = NorveRaFormat.DataText.Chars(nPx2 + 1)
                    nPx2 = nPx2 + (2 + wrkName(wrkTree(nRitm)).Length)
                    If (wrkTree(nRitm) + 1 = nItms) Then
                        If (nHitCnt > 0) Then
                            StrBuildNew.Append(NorveRaFormat.OpenStartChar & chNmbr & wrkName(wrkTree(nRitm)) & _
                            NorveRaFormat.DataText.Substring(nPx2, nHitCnt - nPx2))
                        Else
                            StrBuildNew.Append(NorveRaFormat.OpenStartChar & chNmbr & wrkName(wrkTree(nRitm)) & _
                            NorveRaFormat.DataText.Substring(nPx2, nEnd - nPx2))
                        End If
                    Else
                        nLen = CType(TreeExporter.SourceRoot.Nodes.Item(wrkTree(nRitm) + 1).Tag, NodeTag).Index - nPx2
                        StrBuildNew.Append(NorveRaFormat.OpenStartChar & chNmbr & wrkName(wrkTree(nRitm)) & _
                                           NorveRaFormat.DataText.Substring(nPx2, nLen))
                    End If
                Else
                    ' A new folder record differs from a new file record only by RangeEndChar in
                    ' place of RangeStartChar.
                    StrBuildNew.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & _
                                       wrkName(wrkTree(nRitm)) & NorveRaFormat.SeparatorChar)
                End If
            Next
            ' The file section is copied after the children through ReadNodeRecord, and its first
            ' character is reset to OpenStartChar. nCount comes back relative to sRecord and is
            ' moved by the builder length so the marker pass addresses the builder.
            If (nHitCnt > 0) Then
                NorveRaFormat.ReadNodeRecord(nHitCnt, sRecord, nCount)
                nacLn = StrBuildNew.Length
                nCount = nCount + nacLn
                StrBuildNew.Append(sRecord)
                StrBuildNew(nacLn) = NorveRaFormat.OpenStartChar
            End If
            If (nCount <> -1) Then
                If nPrv = nCount Then
                    StrBuildNew(nPrv) = NorveRaFormat.DashMarkerChar
                Else
                    StrBuildNew(nPrv) = NorveRaFormat.OpenMarkerChar
                    StrBuildNew(nCount) = NorveRaFormat.CloseMarkerChar
                End If
            End If

            ' nW becomes the offset just past the root's first separator; for example, Index 100
            ' and a separator at 108 give 109. Text before nW and from nEnd is kept, and the
            ' builder replaces the rest.
            nW = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
            nW = nW + (NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, nW) - nW + 1)
            ' Selected file items, which follow the nItms folder items, are saved relative to the
            ' first file so they can be reapplied after ReplaceTreeNode changes how many folders
            ' precede them.
            Dim nxtSlsh As Integer = TreeSearchEngine.ItemList.Items.Count - nItms
            Dim nPos As Integer = 0
            If (nxtSlsh > 0) Then
                ReDim aprItms(nxtSlsh - 1)
                For nRitm = 0 To nxtSlsh - 1
                    If TreeSearchEngine.ItemList.Items.Item(nRitm + nItms).Selected Then
                        aprItms(nPos) = nRitm
                        nPos = nPos + 1
                    End If
                Next
            End If

            CaptureSelectionLabels()
            CaptureSnapshot()
            NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, nW) & StrBuildNew.ToString & NorveRaFormat.DataText.Substring(nEnd)
            ' The active page index is read before ReplaceTreeNode and written back to MainTabs
            ' afterwards.
            Dim nPtY As Integer = TreeSearchEngine.ActivePageIndex
            ReplaceTreeNode(TreeExporter.SourceRoot, StrBuildNew.Length, 1)
            MainTabs.SelectedIndex = nPtY
            If (TreeSearchEngine.ItemList.Items.Count > 0) Then
                TreeSearchEngine.ItemList.Select()
                Dim nExtr As Integer = CInt(TreeSearchEngine.ItemList.Tag)
                ' A lone selection on any item other than item 0 is moved to item 0.
                If (TreeSearchEngine.ItemList.SelectedItems.Count = 1) AndAlso _
                  (Not TreeSearchEngine.ItemList.Items.Item(0).Selected) Then
                    TreeSearchEngine.ItemList.SelectedItems(0).Selected = False
                    TreeSearchEngine.ItemList.Items.Item(0).Selected = True
                    TreeSearchEngine.ItemList.Items.Item(0).Focused = True
                End If
                ' Saved file selections are reapplied, offset by the new folder count in
                ' ItemList.Tag, after the item at that index is deselected.
                If (nPos > 0) Then
                    TreeSearchEngine.ItemList.Items(nExtr).Selected = False
                    For nRitm = 0 To nPos - 1
                        TreeSearchEngine.ItemList.Items.Item(aprItms(nRitm) + nExtr).Selected = True
                    Next
                End If
                ' With no folder items, focus goes to the first saved file, or item 0 is selected
                ' when none was saved.
                If (nExtr = 0) Then
                    If (nxtSlsh >= 1) Then
                        If (nPos > 0) Then
                            TreeSearchEngine.ItemList.Items.Item(aprItms(0) + nExtr).Focused = True
                        Else
                            TreeSearchEngine.ItemList.Items.Item(0).Selected = True
                        End If
                    End If
                End If
            Else
                TreeSearchEngine.FolderTree.Select()
            End If
        End If
    End Sub

#End Region

End Class
