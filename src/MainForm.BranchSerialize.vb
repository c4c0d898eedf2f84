' Turns tree nodes and the current folder and file selection into the delimited record text kept
' in NorveRaFormat.DataText. It also handles the menu commands that rebuild, reload, copy or merge
' that tree. Entries built here follow one layout: an entry marker character, a kind marker, the
' name, then SeparatorChar. Within a run, the first entry gets OpenMarkerChar, the last gets
' CloseMarkerChar, the middle ones get OpenStartChar, and a run of one entry gets DashMarkerChar.
' IsFolderSelected and IsFileSelected serve as counts over _folderNames and _fileNames, and
' IsBuildingNode enables the wildcard kind marker for a single selected folder. SerializeBranch
' and SerializeNode report a failed record read by setting SpareFlagB to 2, which
' RefreshSelectedNode checks after SyncTree.
Imports System.IO
Imports System.Text

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private _documentName As String

#Region " Private methods "
    ''' <summary>
    ''' Builds the entries for the selected folders and files that sit beside line, and rewrites
    ''' line in place so it can lead the run. The part of line before the first DirectorySeparator
    ''' is matched case-insensitively. matchState comes back 1 when that part names a selected
    ''' folder, 2 when it does not but other folder entries were added, and 0 otherwise. Example:
    ''' folders A and B, line "a" DirectorySeparator "x". A matches, so the builder holds only B's
    ''' entry, line gets OpenMarkerChar in front, and B's first character becomes CloseMarkerChar.
    ''' </summary>
    Private Function FormatPathLine(ByRef line As String, ByVal marker As Char, ByRef matchState As Integer) As String
        Dim matchIndex As Integer, sepPos As Integer, head As String, lastPos As Integer

        Dim builder As New StringBuilder()
        Dim useWildcard As Boolean
        ' The wildcard kind marker is used only while a node is being built (IsBuildingNode = 1)
        ' for exactly one selected folder and no files.
        If IsFolderSelected = 1 AndAlso IsFileSelected = 0 AndAlso IsBuildingNode = 1 Then
            useWildcard = True
        End If
        ' lastPos tracks the start of the most recently appended entry; it stays -1 when nothing
        ' is appended, and that decides the markers at the end.
        lastPos = -1
        matchState = 0
        If IsFolderSelected > 0 Then
            matchIndex = -1
            sepPos = line.IndexOf(NorveRaFormat.DirectorySeparator)
            If sepPos = -1 Then
                head = line.ToUpper()
            Else
                head = line.Substring(0, sepPos).ToUpper()
            End If

            For i As Integer = 0 To IsFolderSelected - 1
                ' Only the first matching folder is taken, and that folder is left out of the
                ' entries appended below.
                If head = _folderNames(i).ToUpper() Then
                    matchIndex = i
                    matchState = 1
                    Exit For
                End If
            Next

            If matchIndex <> -1 AndAlso sepPos <> -1 Then
                ' A matched line with a deeper part is split into a head entry and a nested entry
                ' that carries the caller's marker. The marker for the head then becomes the
                ' wildcard or RangeEndChar, and this changed marker is the one prefixed at the
                ' end.
                line = line.Substring(0, sepPos) & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & marker & line.Substring(sepPos + 1)
                If useWildcard Then
                    marker = TreeExporter.WildcardChar
                Else
                    marker = NorveRaFormat.RangeEndChar
                End If
            End If
            For i As Integer = 0 To IsFolderSelected - 1
                If i <> matchIndex Then
                    lastPos = builder.Length
                    builder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & _folderNames(i) & NorveRaFormat.SeparatorChar)
                End If
            Next
            ' Only folder entries count here, because the file entries are appended after this
            ' check.
            If matchState = 0 AndAlso lastPos <> -1 Then
                matchState = 2
            End If
        End If

        ' Files are appended with RangeStartChar as their kind, so whenever files are selected
        ' lastPos ends on the last file entry.
        For i As Integer = 0 To IsFileSelected - 1
            lastPos = builder.Length
            builder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & _fileNames(i) & NorveRaFormat.SeparatorChar)
        Next

        ' With no sibling entries, line is a lone entry. Otherwise line opens the run, and the
        ' last appended entry's first character, written as OpenStartChar, is replaced with
        ' CloseMarkerChar.
        If lastPos = -1 Then
            line = NorveRaFormat.DashMarkerChar & marker & line
        Else
            line = NorveRaFormat.OpenMarkerChar & marker & line
            builder.Chars(lastPos) = NorveRaFormat.CloseMarkerChar
        End If
        Return builder.ToString()

    End Function
    ''' <summary>
    ''' Returns the DataText segment that starts at the node's Index, up to and including the next
    ''' SeparatorChar; a SeparatorChar must follow Index.
    ''' </summary>
    Private Function GetNodeSegment(ByVal node As TreeNode) As String
        Dim endPos As Integer
        endPos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, CType(node.Tag, NodeTag).Index) + 1
        Return NorveRaFormat.DataText.Substring(CType(node.Tag, NodeTag).Index, endPos - CType(node.Tag, NodeTag).Index)
    End Function
    ''' <summary>
    ''' Serializes a node's children, merges the selected folders and files into them, and returns
    ''' one marked run. Each selected folder is matched at most once, case-insensitively, against
    ''' the head of a child's text. matchPos returns the 1-based position of the first matching
    ''' child. If no child matches, it returns the position just past the children where the first
    ''' added folder goes, and 0 when no folder is involved. A failed record read sets SpareFlagB to
    ''' 2 and returns an empty string.
    ''' </summary>
    Private Function SerializeBranch(ByVal node As TreeNode, ByRef matchPos As Integer) As String
        Dim marks() As Integer, childCount As Integer
        Dim builder As New StringBuilder()
        Dim sepPos As Integer, i As Integer
        Dim childData As String, childText As String, headText As String

        Dim useWildcard As Boolean
        If IsFolderSelected = 1 AndAlso IsFileSelected = 0 AndAlso IsBuildingNode = 1 Then
            useWildcard = True
        End If

        Dim child As TreeNode
        Dim lastPos As Integer = -1
        matchPos = 0

        ' remaining counts the selected folders not yet matched. marks(i) = 1 flags folder i as
        ' used, so a later child with the same head is appended unchanged.
        Dim remaining As Integer = IsFolderSelected
        If remaining > 0 Then
            ReDim marks(remaining - 1)
        End If

        For Each child In node.Nodes
            childText = child.Text
            ' The rebuilds below read childData as two marker characters, then child.Text, then
            ' the rest of the entry.
            childData = NorveRaFormat.GetNodeText(child)
            lastPos = builder.Length
            If remaining > 0 Then
                sepPos = childText.IndexOf(NorveRaFormat.DirectorySeparator)
                If sepPos = -1 Then
                    headText = childText.ToUpper()
                Else
                    headText = childText.Substring(0, sepPos).ToUpper()
                End If

                For i = 0 To IsFolderSelected - 1
                    If marks(i) = 0 AndAlso _folderNames(i).ToUpper() = headText Then
                        marks(i) = 1
                        remaining -= 1
                        If matchPos = 0 Then
                            matchPos = childCount + 1
                        End If
                        If sepPos = -1 Then
                            If useWildcard Then
                                builder.Append(childData)
                                useWildcard = False
                            Else
                                ' A child with no deeper path keeps its data, except that a
                                ' wildcard kind is turned into RangeEndChar once the wildcard is
                                ' used up or not allowed, so at most one entry carries it.
                                If childData(1) = TreeExporter.WildcardChar Then
                                    builder.Append(childData(0) & NorveRaFormat.RangeEndChar & childData.Substring(2))
                                Else
                                    builder.Append(childData)
                                End If
                            End If
                        Else
                            If useWildcard Then
                                ' A child whose text has a deeper part is split as in
                                ' FormatPathLine. The head becomes its own entry (wildcard once,
                                ' else RangeEndChar), and the remainder becomes a nested entry
                                ' with DashMarkerChar and the child's original kind marker.
                                builder.Append(childData(0) & TreeExporter.WildcardChar & childText.Substring(0, sepPos) & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & childData(1) & childText.Substring(sepPos + 1) & childData.Substring(childText.Length + 2))
                                useWildcard = False
                            Else
                                builder.Append(childData(0) & NorveRaFormat.RangeEndChar & childText.Substring(0, sepPos) & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar & childData(1) & childText.Substring(sepPos + 1) & childData.Substring(childText.Length + 2))
                            End If
                        End If
                        Exit For
                    End If
                Next

                ' i equals IsFolderSelected only when the loop finished without Exit For, meaning
                ' this child matched no selected folder.
                If i = IsFolderSelected Then
                    builder.Append(childData)
                End If
            Else
                builder.Append(childData)
            End If

            ' Every child entry is written with OpenStartChar first; the first and last entries
            ' are re-marked at the end.
            builder.Chars(lastPos) = NorveRaFormat.OpenStartChar
            childCount += 1
        Next
        ' Selected folders that matched no child are appended after the children, and the first of
        ' them takes the wildcard if it is still unused. An empty first folder name skips this
        ' step.
        If remaining > 0 AndAlso _folderNames(0).Length > 0 Then
            For i = 0 To IsFolderSelected - 1
                If marks(i) = 0 Then
                    If matchPos = 0 Then
                        matchPos = childCount + 1
                    End If
                    lastPos = builder.Length
                    If useWildcard Then
                        builder.Append(NorveRaFormat.OpenStartChar & TreeExporter.WildcardChar & _folderNames(i) & NorveRaFormat.SeparatorChar)
                        useWildcard = False
                    Else
                        builder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeEndChar & _folderNames(i) & NorveRaFormat.SeparatorChar)
                    End If
                    remaining -= 1
                    If remaining = 0 Then
                        Exit For
                    End If
                End If
            Next
        End If
        ' From here remaining is reused as the node's record id (HitCount); 0 means the node has
        ' no stored record.
        remaining = CType(node.Tag, NodeTag).HitCount

        If remaining > 0 Then
            ' headText receives the record text, and childCount receives the offset within it
            ' where a second entry starts. Both starts are set to OpenStartChar, and lastPos ends
            ' on the second one.
            If NorveRaFormat.ReadNodeRecord(remaining, headText, childCount) = 0 Then
                NorveRaFormat.SpareFlagB = 2
                Return ""
            End If
            lastPos = builder.Length
            builder.Append(headText)
            builder.Chars(lastPos) = NorveRaFormat.OpenStartChar
            lastPos += childCount
            builder.Chars(lastPos) = NorveRaFormat.OpenStartChar
        End If

        ' Without a record, every selected file is added. With a record, files whose upper-cased
        ' name already appears in it are skipped; NormalizeMarkers prepares the record so a name
        ' is found as SeparatorChar twice, the name, then SeparatorChar.
        If IsFileSelected > 0 Then
            If remaining = 0 Then
                For i = 0 To IsFileSelected - 1
                    childData = _fileNames(i)
                    lastPos = builder.Length
                    builder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & childData & NorveRaFormat.SeparatorChar)
                Next
            Else
                headText = NormalizeMarkers(headText)
                For i = 0 To IsFileSelected - 1
                    childData = _fileNames(i)
                    If headText.IndexOf(NorveRaFormat.SeparatorChar & NorveRaFormat.SeparatorChar & childData.ToUpper() & NorveRaFormat.SeparatorChar) = -1 Then
                        lastPos = builder.Length
                        builder.Append(NorveRaFormat.OpenStartChar & NorveRaFormat.RangeStartChar & childData & NorveRaFormat.SeparatorChar)
                    End If
                Next
            End If
        End If

        ' lastPos 0 means the run holds one entry; above 0, the first entry opens the run and the
        ' last closes it; -1 leaves the empty result as it is.
        If lastPos = 0 Then
            builder.Chars(0) = NorveRaFormat.DashMarkerChar
        ElseIf lastPos > 0 Then
            builder.Chars(0) = NorveRaFormat.OpenMarkerChar
            builder.Chars(lastPos) = NorveRaFormat.CloseMarkerChar
        End If

        Return builder.ToString()
    End Function
    ''' <summary>
    ''' Serializes a node's children as they stand, then suffix, then the node's stored record if
    ''' HitCount is above 0, and marks the run as SerializeBranch does. pos ends at the start of the
    ''' last entry: the record's second entry when a record exists, otherwise the start of suffix,
    ''' whose first character is replaced by a marker. The built text must not be empty, because its
    ''' first character is always re-marked. A failed record read sets SpareFlagB to 2 and returns
    ''' an empty string.
    ''' </summary>
    Private Function SerializeNode(ByVal node As TreeNode, ByRef suffix As String) As String
        Dim recordId As Integer

        Dim recordLength As Integer, pos As Integer, recordText As String

        Dim builder As New StringBuilder()
        Dim child As TreeNode
        Dim childData As String
        For Each child In node.Nodes
            childData = NorveRaFormat.GetNodeText(child)
            pos = builder.Length
            builder.Append(childData)
            builder.Chars(pos) = NorveRaFormat.OpenStartChar
        Next

        pos = builder.Length
        builder.Append(suffix)
        recordId = CType(node.Tag, NodeTag).HitCount

        If recordId > 0 Then

            If NorveRaFormat.ReadNodeRecord(recordId, recordText, recordLength) = 0 Then
                NorveRaFormat.SpareFlagB = 2
                Return ""
            Else
                pos = builder.Length
                builder.Append(recordText)
                builder.Chars(pos) = NorveRaFormat.OpenStartChar
                pos += recordLength
                builder.Chars(pos) = NorveRaFormat.OpenStartChar
            End If
        End If
        If pos = 0 Then
            builder.Chars(pos) = NorveRaFormat.DashMarkerChar
        Else
            builder.Chars(0) = NorveRaFormat.OpenMarkerChar
            builder.Chars(pos) = NorveRaFormat.CloseMarkerChar
        End If
        Return builder.ToString()
    End Function
    ''' <summary>
    ''' Upper-cases text behind an added leading SeparatorChar. It overwrites the two characters
    ''' after each SeparatorChar the scan reaches with SeparatorChar, and turns TerminatorChar into
    ''' SeparatorChar. Example, with S for SeparatorChar: "xyabSpqcdS" becomes "SSSABSSSCDS".
    ''' </summary>
    Private Function NormalizeMarkers(ByVal text As String) As String
        Dim pos As Integer

        Dim builder As New StringBuilder(NorveRaFormat.SeparatorChar & text.ToUpper())
        Dim lastIndex As Integer = builder.Length - 1
        For pos = 0 To lastIndex - 4
            If builder.Chars(pos) = NorveRaFormat.SeparatorChar Then
                builder.Chars(pos + 1) = NorveRaFormat.SeparatorChar
                builder.Chars(pos + 2) = NorveRaFormat.SeparatorChar
                ' Skips the two overwritten characters and the first name character; with the loop
                ' step, the next check is four places on.
                pos += 3
            ElseIf builder.Chars(pos) = NorveRaFormat.TerminatorChar Then
                builder.Chars(pos) = NorveRaFormat.SeparatorChar
            End If
        Next

        ' The first loop stops four characters short of the end. This pass converts any
        ' TerminatorChar left in that tail, starting from where the first loop left pos.
        For pos = pos To lastIndex
            If builder.Chars(pos) = NorveRaFormat.TerminatorChar Then
                builder.Chars(pos) = NorveRaFormat.SeparatorChar
            End If
        Next

        Return builder.ToString()
    End Function
    ''' <summary>
    ''' Keeps only the folder part of a mixed selection and resynchronises the tree; does nothing
    ''' when no folders are selected.
    ''' </summary>
    Private Sub HandleFolderToggle(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileOpenMenuItem.Click
        If IsFolderSelected = 0 Then
            Return
        End If
        IsFileSelected = 0
        SyncTree(sender, e)
    End Sub
    ''' <summary>
    ''' Counterpart of HandleFolderToggle that keeps only the selected files.
    ''' </summary>
    Private Sub HandleFileToggle(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSaveMenuItem.Click
        If IsFileSelected = 0 Then
            Return
        End If
        IsFolderSelected = 0
        SyncTree(sender, e)
    End Sub


    ''' <summary>
    ''' Rebuilds DataText from scratch for the current selection and reloads the tree on the first
    ''' tab.
    ''' </summary>
    Private Sub LoadDirectory(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileCloseMenuItem.Click

        Dim driveResult As Integer, folderPath As String, rootNode As TreeNode
        Dim rootInfo, parentInfo As IO.DirectoryInfo, parts() As String

        If TreeSearchEngine.ActivePageIndex <> 0 Then
            MainTabs.SelectedIndex = 0
        End If
        TreeSearchEngine.FolderTree.Select()
        ' A value of -1 in IsFolderSelected makes the load fall back to the Documents folder as
        ' the single selected folder.
        If IsFolderSelected = -1 Then
            IsFileSelected = 0
            IsFolderSelected = 1
            _selectedPath = Utilities.DocumentsFolder
            _clipboardIndex = 0
        End If

        ' ConfirmDriveSelection gets the path's first character. A result of 0 cancels the load,
        ' and any other value is passed on to ApplyViewMode.
        driveResult = ConfirmDriveSelection(_selectedPath(0))
        If driveResult = 0 Then
            Return
        End If

        Try
            If IsFileSelected = 0 AndAlso IsFolderSelected = 1 Then
                folderPath = _selectedPath
                rootInfo = New IO.DirectoryInfo(_selectedPath)
                ' The text starts with the full path and SeparatorChar, followed by one lone entry
                ' made of DashMarkerChar, RangeEndChar, the folder name and SeparatorChar.
                parts = {rootInfo.FullName, NorveRaFormat.SeparatorChar, NorveRaFormat.DashMarkerChar, NorveRaFormat.RangeEndChar, rootInfo.Name, NorveRaFormat.SeparatorChar}
                TreeExporter.OutputText = String.Concat(parts)
            Else
                ' A two-character parent path gets a trailing DirectorySeparator before
                ' DirectoryInfo reads it.
                If ParentFolderPath.Length = 2 Then
                    ParentFolderPath &= NorveRaFormat.DirectorySeparator
                End If
                folderPath = ParentFolderPath
                parentInfo = New IO.DirectoryInfo(ParentFolderPath)
                parts = {parentInfo.FullName, NorveRaFormat.SeparatorChar, NorveRaFormat.DashMarkerChar, NorveRaFormat.RangeEndChar, parentInfo.Name, NorveRaFormat.SeparatorChar}
                TreeExporter.OutputText = BuildPathText(String.Concat(parts))
            End If
        Catch
            Return
        End Try

        ' CaptureSnapshot runs while DataText still holds the previous text. The new text is then
        ' moved from OutputText into DataText, and OutputText is cleared.
        CaptureSnapshot()
        NorveRaFormat.DataText = TreeExporter.OutputText
        TreeExporter.OutputText = ""
        If ApplyViewMode(driveResult, 0) < 0 Then
            Return
        End If

        TreeExporter.HeaderText = ""
        rootNode = TreeSearchEngine.FolderTree.Nodes(0)
        TreeSearchEngine.FolderTree.SelectedNode = rootNode

        rootNode.EnsureVisible()
        ' A single selected folder is already the root entry. Larger selections, or any selected
        ' files, are applied to the tree, and the root is expanded when folders are among them.
        If IsFolderSelected >= 2 OrElse IsFileSelected >= 1 Then
            ApplySelection(IsFolderSelected, IsFileSelected)
            If IsFolderSelected >= 1 Then
                rootNode.Expand()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads with only the selected folders after clearing the file count; nothing happens
    ''' without a folder selection.
    ''' </summary>
    Private Sub HandleFolderReload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditUndoMenuItem.Click
        If IsFolderSelected = 0 Then
            Return
        End If
        IsFileSelected = 0
        LoadDirectory(sender, e)
    End Sub
    ''' <summary>
    ''' Counterpart of HandleFolderReload that reloads with only the selected files.
    ''' </summary>
    Private Sub HandleFileReload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditCopyMenuItem.Click
        If IsFileSelected = 0 Then
            Return
        End If
        IsFolderSelected = 0
        LoadDirectory(sender, e)
    End Sub
    ''' <summary>
    ''' Brings the first tab and the folder tree into focus before opening the dialog.
    ''' </summary>
    Private Sub HandleViewModeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditDeleteMenuItem.Click
        If TreeSearchEngine.ActivePageIndex <> 0 Then
            MainTabs.SelectedIndex = 0
        End If
        TreeSearchEngine.FolderTree.Select()
        ShowNewTreeDialog(2)
    End Sub

    Private Sub HandleSearchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditPasteMenuItem.Click
        If TreeSearchEngine.ActivePageIndex <> 0 Then
            MainTabs.SelectedIndex = 0
        End If
        TreeSearchEngine.FolderTree.Select()
        OpenDocumentDialog(0, _dropFilePath)
    End Sub
    ''' <summary>
    ''' Resynchronises the tree with IsBuildingNode set to 1 for the duration of SyncTree, then
    ''' returns the selected node. It returns Nothing when SpareFlagB is nonzero, and SpareFlagB is
    ''' not cleared here, so a value left from an earlier failure also yields Nothing.
    ''' </summary>
    Private Function RefreshSelectedNode() As TreeNode
        CaptureSelectionLabels()
        CaptureSnapshot()
        IsBuildingNode = 1
        SyncTree(Nothing, Nothing)
        IsBuildingNode = 0
        If NorveRaFormat.SpareFlagB <> 0 Then
            Return Nothing
        End If
        Return TreeSearchEngine.FolderTree.SelectedNode
    End Function

    ''' <summary>
    ''' Copies the full paths of the selected folders, then the selected files, each wrapped in
    ''' quote and joined by separator. Both delimiters come from GetCopyDelimiters for _copyDepth,
    ''' and with nothing selected an empty string is copied.
    ''' </summary>
    Private Sub CopyNamesToClipboard(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpAboutMenuItem.Click

        Dim started As Integer, quote As String, separator As String
        GetCopyDelimiters(_copyDepth, quote, separator)

        Dim text As StringBuilder, index As Integer, fullName As String = ""
        text = New StringBuilder()
        ' Adds a DirectorySeparator to ParentFolderPath only when it does not already end with
        ' one.
        Dim basePath As String = If(ParentFolderPath.EndsWith(NorveRaFormat.DirectorySeparator), ParentFolderPath, ParentFolderPath & NorveRaFormat.DirectorySeparator)

        For index = 0 To IsFolderSelected - 1
            fullName = basePath & _folderNames(index)
            If started = 0 Then
                text.Append(quote & fullName & quote)
                started = 1
            Else
                text.Append(separator & quote & fullName & quote)
            End If
        Next

        For index = 0 To IsFileSelected - 1
            fullName = basePath & _fileNames(index)
            If started = 0 Then
                text.Append(quote & fullName & quote)
                started = 1
            Else
                text.Append(separator & quote & fullName & quote)
            End If
        Next

        ' Passing True keeps the text on the clipboard after the application exits.
        Clipboard.SetDataObject(text.ToString(), True)

    End Sub
    Private Sub HandleMenuOpening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ListContextMenu.Opening

    End Sub
    ''' <summary>
    ''' Removes case-insensitive duplicates in place and returns the new count. Each duplicate is
    ''' overwritten by the current last name, so order is not kept and slots from the returned count
    ''' on are stale. Example: for {"a","B","A","b"}, "A" is replaced by "b" (count 3), then "b"
    ''' duplicates "B" (count 2), so 2 is returned with "a" and "B" in front.
    ''' </summary>
    Private Function RemoveDuplicateNames(ByVal names() As String) As Integer
        Dim i As Integer, j As Integer
        Dim count As Integer = names.Length

        Dim upperName As String
        For i = 0 To count - 2
            upperName = names(i).ToUpper()
            j = i + 1
            ' After a removal, j stays put so the name moved into slot j is compared too; the loop
            ' ends once the inner For runs past count.
            Do
                For j = j To count - 1
                    If upperName = names(j).ToUpper() Then
                        If j < count - 1 Then
                            names(j) = names(count - 1)
                        End If
                        count -= 1
                        Exit For
                    End If
                Next
            Loop While j <= count - 1

            ' The For bound was fixed from the starting count, so the loop is left once i reaches
            ' the shrunken end.
            If i > count - 2 Then
                Exit For
            End If
        Next

        Return count
    End Function
    ''' <summary>
    ''' Merges TreeExporter.SourceRoot into its parent. The parent's text becomes the parent text,
    ''' DirectorySeparator and the child text, and the parent takes the child's image, record id and
    ''' children. DataText from the parent's segment to the end of the child's segment is rewritten
    ''' as one segment.
    ''' </summary>
    Private Sub RenameSelectedNode(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecentItem.Click

        Dim termPos As Integer, endPos As Integer, padding As Integer
        Dim nodeIndex As Integer = CType(TreeExporter.SourceRoot.Tag, NodeTag).Index
        Dim parentIndex As Integer = CType(TreeExporter.SourceRoot.Parent.Tag, NodeTag).Index


        endPos = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, nodeIndex)

        ' The child's segment needs more than its two marker characters before its SeparatorChar;
        ' otherwise nothing is changed.
        If endPos <= nodeIndex + 2 Then
            Return
        End If

        CaptureSelectionLabels()
        CaptureSnapshot()
        Utilities.PendingIndex = 1

        Dim segment As String = NorveRaFormat.DataText.Substring(nodeIndex, endPos - nodeIndex)
        termPos = segment.IndexOf(NorveRaFormat.TerminatorChar)
        ' The new segment keeps the parent's entry marker and the child's kind marker, and carries
        ' over whatever followed the child's first TerminatorChar.
        Dim newLine As String = NorveRaFormat.DataText(parentIndex) & segment(1) & TreeExporter.SourceRoot.Parent.Text & NorveRaFormat.DirectorySeparator & TreeExporter.SourceRoot.Text

        If termPos <> -1 Then
            segment = segment.Substring(termPos + 1)
        Else
            segment = ""
        End If
        newLine &= NorveRaFormat.TerminatorChar & segment
        ' Spaces pad the new segment to the exact length of the span it replaces, so text after
        ' endPos keeps its positions.
        padding = endPos - parentIndex - newLine.Length
        newLine &= Space(padding)
        NorveRaFormat.DataText = NorveRaFormat.DataText.Substring(0, parentIndex) & newLine & NorveRaFormat.DataText.Substring(endPos)

        Dim childIndex As Integer, savedPage As Integer

        savedPage = TreeSearchEngine.ActivePageIndex
        MainTabs.SelectedIndex = 0
        TreeSearchEngine.FolderTree.Select()
        TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.SourceRoot
        ClearTabs(3)


        Dim oldNode As TreeNode = TreeExporter.SourceRoot
        TreeExporter.SourceRoot = TreeExporter.SourceRoot.Parent
        TreeSearchEngine.FolderTree.BeginUpdate()
        With TreeExporter.SourceRoot
            .ImageIndex = oldNode.ImageIndex
            .SelectedImageIndex = oldNode.SelectedImageIndex
            .Text &= NorveRaFormat.DirectorySeparator & oldNode.Text
            ' oldNode is detached from the tree before its children are moved.
            oldNode.Remove()
            CType(.Tag, NodeTag).HitCount = CType(oldNode.Tag, NodeTag).HitCount
            If oldNode.GetNodeCount(False) > 0 Then
                Dim movedNode As TreeNode
                ' The child count is read once, and taking Nodes(0) on each pass moves every child
                ' in its original order.
                For childIndex = 0 To oldNode.GetNodeCount(False) - 1
                    movedNode = oldNode.Nodes(0)
                    movedNode.Remove()
                    .Nodes.Add(movedNode)
                Next
            End If
        End With
        ' Clearing SelectedNode before reselecting the parent makes the selection change again,
        ' with the tree's Tag set to -1 in between.
        TreeSearchEngine.FolderTree.SelectedNode = Nothing
        TreeSearchEngine.FolderTree.Tag = -1
        TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.SourceRoot
        TreeSearchEngine.FolderTree.EndUpdate()
        TreeSearchEngine.ContentBox.Select()
        ' The text that followed the child's TerminatorChar goes into ContentBox.
        TreeSearchEngine.ContentBox.Text = segment
        EditState = 2
        TreeSearchEngine.FolderTree.Select()
        RestoreSelection()
        ' Returns to the tab that was active before and expands the merged node.
        If savedPage <> 0 Then
            MainTabs.SelectedIndex = savedPage
            TreeSearchEngine.FolderTree.Select()
            TreeSearchEngine.FolderTree.SelectedNode.Expand()
        End If

    End Sub

#End Region

End Class
