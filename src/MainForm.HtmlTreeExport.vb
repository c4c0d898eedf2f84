' Exports the selected folder tree as text or HTML. Text is saved from TreeExporter.OutputText to
' a file chosen in a dialog. HTML is built into the shared TreeExporter.OutputBuilder by recursive
' writers and then copied to the clipboard. Each writer reads a folder's description with
' NorveRaFormat.ReadNodeName and walks its file entries with ReadNodeEntryNoTerm, emitting links
' whose paths are cut by a leading-character count. The builder must be reset before a walk and
' may only be appended to during it, because the collapsible writers go back and patch earlier
' text with the final menu index. A ByRef counter threads through the recursion so that each
' folder with content gets its own treeMenu index.
Imports System.IO
Imports System.Web

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns 0 when the file was written, -1 when the dialog was not confirmed, and -10 when
    ''' writing failed after showing the error. In between, the result also acts as a flag: it is
    ''' set to 1 only once the StreamWriter exists, so the Catch block knows there is a writer to
    ''' close.
    ''' </summary>
    Private Function SaveTextFile() As Integer

        Dim path As String = ""
        Dim sw As StreamWriter = Nothing
        SaveTextFile = 0
        ' The dialog is created once and kept in _saveDialog, so the filter, the default extension
        ' and the My Documents start folder are set only on first use. Later calls clear
        ' InitialDirectory and FileName so the dialog opens with no preselected name.
        If _saveDialog Is Nothing Then
            _saveDialog = New SaveFileDialog()
            _saveDialog.Filter = "テキストファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*"
            _saveDialog.FilterIndex = 1

            _saveDialog.DefaultExt = "txt"

            _saveDialog.InitialDirectory = _
            Environment.GetFolderPath(Environment.SpecialFolder.Personal)  ''初期表示ディレクトリをマイドキュメントにする
        Else
            path = _saveDialog.FileName
            _saveDialog.InitialDirectory = ""
            _saveDialog.FileName = ""
        End If
        ' Any result other than OK, such as Cancel or closing the dialog, returns -1 before the
        ' cursor or any file is touched.
        If _saveDialog.ShowDialog() <> DialogResult.OK Then
            SaveTextFile = -1
            Exit Function
        End If
        path = _saveDialog.FileName
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim enc As System.Text.Encoding
            ' encType starts at 0 and nothing changes it before the checks, so the Else branch
            ' runs and GetEncoding is then called with 0. The other branches hold the code pages
            ' for UTF-16 little endian, UTF-16 big endian and UTF-8. An exception from GetEncoding
            ' falls back to Encoding.Default.
            Dim encType As Integer = 0
            Try
                If encType = 1 Then
                    encType = 1200   'Unicodeの場合
                ElseIf encType = 2 Then
                    encType = 1201   'UnicodeBigEndianの場合
                ElseIf encType = 3 Then
                    encType = 65001  'UTF8の場合
                Else
                    enc = System.Text.Encoding.Default 'Shift JISの場合
                End If
                enc = System.Text.Encoding.GetEncoding(encType)
            Catch
                enc = System.Text.Encoding.Default
            End Try

            ' False as the second argument overwrites an existing file instead of appending to it.
            sw = New StreamWriter(path, False, enc)
            SaveTextFile = 1
            ' The first two characters of OutputText are skipped. A text shorter than two
            ' characters makes Substring throw, which ends in the Catch block with -10.
            sw.Write(TreeExporter.OutputText.Substring(2))
            sw.Flush()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            'エラーメッセージの表示
            Utilities.ShowException(ex)
            If SaveTextFile = 1 Then
                sw.Close()
            End If
            SaveTextFile = -10
            Exit Function
        End Try
        Me.Cursor = Cursors.Default
        If sw IsNot Nothing Then
            sw.Close()
        End If
        SaveTextFile = 0
    End Function

    ''' <summary>
    ''' ftype chooses how link paths are written. 1 keeps full paths, 2 drops the first two
    ''' characters (such as "C:"), and 3 makes paths relative to the chosen folder. Any other value
    ''' turns folder and file links off. Nothing is copied when the page index is 3 or higher or no
    ''' folder is selected.
    ''' </summary>
    Private Sub CopyTreeToClipboard(ByVal ftype As Integer)

        Dim basePath As String = ""
        Dim lvl As Integer
        Dim nod As TreeNode
        Dim firstIndex As Integer
        Dim headerComment As String
        Dim buf As String()

        If TreeSearchEngine.ActivePageIndex >= 3 OrElse TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then
            Exit Sub
        End If


        TreeSearchEngine.FolderTree.Select()
        ' The start index parsed from the content box becomes the first treeMenu number. It also
        ' decides below whether a full page or only a block is produced.
        firstIndex = ParseDepthLine(TreeSearchEngine.ContentBox.Text)


        headerComment = "<!-- "

        ' On page 0 the selected tree node is exported as it is. On other pages, the selected
        ' node's NodeTag.Index is used to look up the matching folder node.
        If TreeSearchEngine.ActivePageIndex = 0 Then
            nod = TreeSearchEngine.FolderTree.SelectedNode
        Else
            nod = FindNodeByOffset(CType(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index)
        End If
        basePath = BuildNodePath(nod, False)

        If ftype = 1 Then
            lvl = 0
            headerComment = headerComment & "絶対パスでオブジェクトを参照しています。このファイルはどこに配置してもかまいません。 -->"

        ElseIf ftype = 2 Then
            lvl = 2
            headerComment = headerComment & "ドライブを除く絶対パスでオブジェクトを参照しています。このファイルはオブジェクトの存在するドライブのどこに配置してもかまいません。 -->"

        ElseIf ftype = 3 Then
            ' For relative links, the cut is the chosen folder's own path length, plus one when
            ' that is 4 or more so the separator after it is dropped too. Example: "C:\Docs" has
            ' length 7, so lvl is 8 and "C:\Docs\Sub" becomes "Sub", while the chosen folder
            ' itself is not longer than 8 and becomes ".". A root like "C:\" (length 3) needs no
            ' extra character.
            lvl = BuildNodePath(nod, False).Length
            If lvl >= 4 Then
                lvl = lvl + 1
            End If
            headerComment = headerComment & "相対パスでオブジェクトを参照しています。このファイルはルートに対応した " & BuildNodePath(nod, False)
            headerComment = headerComment & " フォルダ内に配置します。 -->"
        Else
            ' -1 tells WriteAnchoredTree to write no links, except where a description names an
            ' external target.
            lvl = -1
            headerComment = headerComment & "フォルダとファイルは無効にします。 -->"
        End If


        ' All writers share one builder, so it is cleared before the walk and again after its text
        ' is taken out, leaving nothing behind for the next export.
        TreeExporter.ResetOutputBuilder()

        Dim titleIndex As Integer
        ' titleIndex is passed ByRef and comes back one past the last treeMenu index given out
        ' during the walk.
        titleIndex = firstIndex
        WriteAnchoredTree(nod, lvl, titleIndex, 0)

        ' Records the first menu index this export used and the last one; after the walk
        ' titleIndex is one past the last. Example: starting at 1 with four folders that
        ' have content gives "used_num: 1 - 4".
        Dim title_idx As String = "<!-- used_num: " & _
            (firstIndex).ToString & " - " & (titleIndex - 1).ToString & " -->"
        ' A start index of 1 produces a whole page: the header from BuildTreeMenuHtml before the
        ' list and the closing body and html tags after it. Any other start index produces only
        ' the header comment and the list framed by the used_num comments, with no page header or
        ' closing tags.
        If firstIndex = 1 Then
            buf = New String(9) {}
            buf(0) = BuildTreeMenuHtml(18, nod.Text)
            buf(1) = vbCrLf
            buf(2) = headerComment
            buf(3) = vbCrLf
            buf(4) = title_idx
            buf(5) = vbCrLf + "<ul class=a>" + vbCrLf
            buf(6) = TreeExporter.OutputBuilder.ToString
            buf(7) = "</ul>" & vbCrLf
            buf(8) = title_idx
            buf(9) = vbCrLf + "<br><br><br>" + "</body></html>" + vbCrLf
            ' title_idx is reused to hold the finished text that goes to the clipboard.
            title_idx = String.Concat(buf)
        Else

            buf = New String(7) {}
            buf(0) = headerComment
            buf(1) = vbCrLf
            buf(2) = title_idx
            buf(3) = vbCrLf + "<ul class=a>" + vbCrLf
            buf(4) = TreeExporter.OutputBuilder.ToString
            buf(5) = "</ul>" & vbCrLf
            buf(6) = title_idx
            buf(7) = vbCrLf
            title_idx = String.Concat(buf)

        End If

        TreeExporter.ResetOutputBuilder()

        Clipboard.SetDataObject(title_idx)

    End Sub

    ''' <summary>
    ''' Appends one folder as a li item, then a nested ul holding its file entries and, by
    ''' recursion, its subfolders. lvl is the number of leading path characters cut from each link,
    ''' as in CopyTreeToClipboard; -1 gets no special handling here.
    ''' </summary>
    Private Sub WriteTreeList(ByVal nod As TreeNode, ByVal lvl As Integer, ByVal depth As Integer)

        Dim p As String = ""
        ' With a cut of 3 or more, a path not longer than the cut, such as the chosen folder in a
        ' relative export, becomes ".". Smaller cuts take Substring directly, so every path must
        ' be at least that long.
        If lvl >= 3 Then
            p = BuildNodePath(nod, False)
            If p.Length <= lvl Then
                p = "."
            Else
                p = p.Substring(lvl)
            End If
        Else
            p = BuildNodePath(nod, False).Substring(lvl)
        End If

        Dim hfpath As String = p
        Dim mark As String = """>□【"
        ' The stored name text carries a description after the terminator character. A terminator
        ' at position 0, or none at all, means no description.
        Dim wk As String = NorveRaFormat.ReadNodeName(CType(nod.Tag, NodeTag).Index)
        Dim sdx As Integer = wk.IndexOf(NorveRaFormat.TerminatorChar)
        Dim hfile As String
        Dim is_url As Integer = 0
        If sdx > 0 Then
            hfile = wk.Substring(sdx + 1)
            ' A "*||" marker gives an explicit link target, read up to the next CRLF and trimmed.
            ' A target of three or more characters that starts with "[" loses its first three
            ' characters, and a "U" or "u" second character marks it as a URL. Example: "*||[U]
            ' abc" gives the target "abc" with is_url set.
            Dim sdx_a As Integer = hfile.IndexOf("*||")
            If sdx_a <> -1 Then
                Dim ti As Integer = hfile.IndexOf(vbCrLf, sdx_a)
                If ti = -1 Then
                    hfpath = hfile.Substring(sdx_a + 3).Trim()
                Else
                    hfpath = (hfile.Substring(sdx_a + 3, ti - sdx_a - 3)).Trim()
                End If
                If hfpath.Length >= 3 AndAlso hfpath(0) = "["c Then
                    is_url = 0
                    If hfpath(1).ToString().ToUpper() = "U" Then
                        is_url = 1
                    End If
                    hfpath = hfpath.Substring(3).Trim()
                End If
                ' An empty target falls back to the folder path. The filled square marks a URL or
                ' a target whose first colon is at index 3 or later. So "D:\x" (colon at 1) keeps
                ' the hollow square, while a target starting "http:" gets the filled one.
                If hfpath.Length = 0 Then
                    hfpath = p
                ElseIf is_url = 1 OrElse hfpath.IndexOf(":"c) >= 3 Then
                    mark = """>■【"
                End If
            End If
            ' Only the description's first line is shown. A longer line is cut to 77 characters
            ' plus "...", so the visible text never exceeds 80 characters.
            sdx = hfile.IndexOf(vbCr)
            If sdx >= 0 Then
                hfile = hfile.Substring(0, sdx)
            End If
            If hfile.Length > 80 Then
                hfile = hfile.Substring(0, 77) & "..."
            End If

            ' Spaces become &nbsp; after encoding so runs of spaces survive in HTML.
            hfile = "<P>" & HttpUtility.HtmlEncode(hfile).Replace(" ", "&nbsp;") & "</P>"
        Else
            hfile = ""
        End If

        ' Label and href are both HTML-encoded, but only the label has its spaces turned into
        ' &nbsp;.
        hfile = mark + HttpUtility.HtmlEncode(nod.Text).Replace(" ", "&nbsp;") + "】</a>" + hfile
        wk = "<li><a href=""" & HttpUtility.HtmlEncode(hfpath) & hfile + "</li>"
        TreeExporter.OutputBuilder.Append(wk + vbCrLf)

        ' A trailing separator is added once here, so entry names can be appended to p directly.
        If p.EndsWith(NorveRaFormat.DirectorySeparator.ToString) = False Then
            p = p & NorveRaFormat.DirectorySeparator
        End If

        ' HitCount is the first position handed to ReadNodeEntryNoTerm. A value of 0 skips the
        ' entry loop.
        Dim dnum As Integer = CType(nod.Tag, NodeTag).HitCount
        Dim found As Integer = 0
        If dnum > 0 Then
            TreeExporter.OutputBuilder.Append("<ul>" + vbCrLf)
            ' found records that a ul is open, so entries and subfolders share one list and get
            ' exactly one closing tag.
            found = 1
            Do
                ' No other line in the loop changes dnum, so the loop ends only if this call moves
                ' dnum along and leaves it at 0 after the last entry.
                wk = NorveRaFormat.ReadNodeEntryNoTerm(dnum)
                sdx = wk.IndexOf(NorveRaFormat.TerminatorChar)
                mark = """>▽【"
                Dim dsp As String
                ' Entry text before the terminator is the file name and text after it is the
                ' description. The default link is the folder path plus the name.
                If sdx > 0 Then
                    dsp = wk.Substring(0, sdx)
                    hfile = wk.Substring(sdx + 1)
                    hfpath = p & dsp
                    Dim sdx_a As Integer = hfile.IndexOf("*||")
                    If sdx_a <> -1 Then
                        Dim ti As Integer = hfile.IndexOf(vbCrLf, sdx_a)
                        If ti = -1 Then
                            hfpath = hfile.Substring(sdx_a + 3).Trim()
                        Else
                            hfpath = (hfile.Substring(sdx_a + 3, ti - sdx_a - 3)).Trim()
                        End If
                        Dim chk As Integer

                        ' Unlike folders, entries do not check for "U". The bracket prefix is only
                        ' stripped, and the filled triangle depends solely on a colon at index 3
                        ' or later.
                        If hfpath.Length >= 3 AndAlso hfpath(0) = "["c Then
                            chk = 1
                        Else
                            chk = 0
                        End If

                        If chk = 1 Then
                            hfpath = hfpath.Substring(3).Trim()
                        End If
                        If hfpath.Length = 0 Then
                            hfpath = p & dsp
                        ElseIf hfpath.IndexOf(":"c) >= 3 Then
                            mark = """>▼【"
                        End If
                    End If
                    sdx = hfile.IndexOf(vbCr)
                    If sdx >= 0 Then
                        hfile = hfile.Substring(0, sdx)
                    End If
                    If hfile.Length > 80 Then
                        hfile = hfile.Substring(0, 77) & "..."
                    End If

                    hfile = "<P>" & HttpUtility.HtmlEncode(hfile).Replace(" ", "&nbsp;") + "</P>"

                Else
                    dsp = wk
                    hfpath = p & wk
                    hfile = ""
                End If

                dsp = mark + HttpUtility.HtmlEncode(dsp).Replace(" ", "&nbsp;") + "】</a>" + hfile
                wk = "<li><a href=""" & HttpUtility.HtmlEncode(hfpath) & dsp + "</li>"
                TreeExporter.OutputBuilder.Append(wk + vbCrLf)

                If dnum = 0 Then
                    Exit Do
                End If
            Loop
        End If

        ' Subfolders are written after all entries, so within a folder's list its files come
        ' first.
        Dim subfolderCount As Integer = nod.GetNodeCount(False)
        If subfolderCount > 0 Then
            ' A folder with subfolders but no entries opens its ul here instead.
            If found = 0 Then
                TreeExporter.OutputBuilder.Append("<ul>" + vbCrLf)
                found = 1
            End If
            Dim ix As Integer

            For ix = 0 To subfolderCount - 1
                WriteTreeList(nod.Nodes(ix), lvl, depth + 1)
            Next
        End If
        If found = 1 Then
            TreeExporter.OutputBuilder.Append("</ul>" + vbCrLf)
        End If

    End Sub

    ''' <summary>
    ''' Writes one folder as a link plus an open/close toggle calling treeMenu, followed by a ul
    ''' whose id is "a" plus the folder's menu index. title_index is shared ByRef through the
    ''' recursion and grows by one for each folder that has entries or subfolders. Folders with
    ''' neither get a plain link and use no index.
    ''' </summary>
    Private Sub WriteCollapsibleTree(ByVal nod As TreeNode, ByVal lvl As Integer, _
        ByRef title_index As Integer)

        Dim is_url As Integer = 0
        Dim p As String = ""
        If lvl >= 3 Then
            p = BuildNodePath(nod, False)
            If p.Length <= lvl Then
                p = "."
            Else
                p = p.Substring(lvl)
            End If
        Else
            p = BuildNodePath(nod, False).Substring(lvl)
        End If

        Dim hfpath As String = p
        Dim hclass As String = "□"
        Dim hfile, hdesc As String
        Dim wk As String = NorveRaFormat.ReadNodeName(CType(nod.Tag, NodeTag).Index)
        Dim sdx As Integer = wk.IndexOf(NorveRaFormat.TerminatorChar)
        If sdx > 0 Then
            hfile = wk.Substring(sdx + 1)
            Dim sdx_a As Integer = hfile.IndexOf("*||")
            If sdx_a <> -1 Then
                Dim ti As Integer = hfile.IndexOf(vbCrLf, sdx_a)
                If ti = -1 Then
                    hfpath = hfile.Substring(sdx_a + 3).Trim()
                Else
                    hfpath = (hfile.Substring(sdx_a + 3, ti - sdx_a - 3)).Trim()
                End If
                If hfpath.Length >= 3 AndAlso hfpath(0) = "["c Then
                    is_url = 0
                    If hfpath(1).ToString().ToUpper() = "U" Then
                        is_url = 1
                    End If
                    hfpath = hfpath.Substring(3).Trim()
                End If
                If hfpath.Length = 0 Then
                    hfpath = p
                ElseIf is_url = 1 OrElse hfpath.IndexOf(":"c) >= 3 Then
                    hclass = "■"
                End If
            End If
            sdx = hfile.IndexOf(vbCr)
            If sdx >= 0 Then
                hfile = hfile.Substring(0, sdx)
            End If
            If hfile.Length > 80 Then
                hfile = hfile.Substring(0, 77) & "..."
            End If
            ' An empty first line gives two line breaks in place of the description paragraph.
            If hfile.Length = 0 Then
                hdesc = "<br><br>"
            Else
                hdesc = vbCrLf + "<P>" + HttpUtility.HtmlEncode(hfile).Replace(" ", "&nbsp;") + "</P>"
            End If
        Else
            hdesc = "<br><br>"
        End If
        hfile = hclass + "【" + HttpUtility.HtmlEncode(nod.Text).Replace(" ", "&nbsp;") + "】</a>"
        hfile = "<a href=""" + HttpUtility.HtmlEncode(hfpath) + """>" + hfile

        If p.EndsWith(NorveRaFormat.DirectorySeparator.ToString) = False Then
            p = p & NorveRaFormat.DirectorySeparator
        End If

        Dim dnum As Integer = CType(nod.Tag, NodeTag).HitCount
        Dim subfolderCount As Integer = nod.GetNodeCount(False)
        Dim fill_pos As Integer
        If (dnum > 0) OrElse (subfolderCount > 0) Then
            TreeExporter.OutputBuilder.Append(hfile + " <a href=""javaScript:treeMenu(" + title_index.ToString)
            ' After "treeMenu(" and the index are appended, Length points at the comma about to be
            ' written, so fill_pos is the first of the nine spaces after it. Once the subtree is
            ' written, those spaces are overwritten with the final title_index. Example: a folder
            ' given 5 whose two subfolders take 6 and 7 ends with title_index 8, giving
            ' "treeMenu(5,8        )".
            fill_pos = TreeExporter.OutputBuilder.Length + 1
            hdesc = " 開閉</a>" + hdesc
            TreeExporter.OutputBuilder.Append(",         )"">" + hdesc)
            TreeExporter.OutputBuilder.Append(vbCrLf + "<ul id=""a" + title_index.ToString + """ style=""display:block"">" + vbCrLf)
            ' The index is advanced before the children are written, so every folder below gets a
            ' higher number than its parent.
            title_index = title_index + 1
        Else
            TreeExporter.OutputBuilder.Append(hfile + hdesc + vbCrLf)
            Exit Sub
        End If

        If dnum > 0 Then
            ' prev_dnum holds the value dnum had before the current read, which the
            ' extended-ranges check below looks at.
            Dim prev_dnum As Integer = dnum
            Do
                wk = NorveRaFormat.ReadNodeEntryNoTerm(dnum)
                sdx = wk.IndexOf(NorveRaFormat.TerminatorChar)
                hclass = "▽"
                Dim dsp As String
                If sdx > 0 Then
                    dsp = wk.Substring(0, sdx)
                    hfile = wk.Substring(sdx + 1)
                    hfpath = p & dsp
                    Dim sdx_a As Integer = hfile.IndexOf("*||")
                    If sdx_a <> -1 Then
                        Dim ti As Integer = hfile.IndexOf(vbCrLf, sdx_a)
                        If ti = -1 Then
                            hfpath = hfile.Substring(sdx_a + 3).Trim()
                        Else
                            hfpath = (hfile.Substring(sdx_a + 3, ti - sdx_a - 3)).Trim()
                        End If
                        ' Here the bracket prefix is stripped with no URL check. Only a colon at
                        ' index 3 or later switches to the filled triangle.
                        If hfpath.Length >= 3 AndAlso hfpath(0) = "["c Then
                            hfpath = hfpath.Substring(3).Trim()
                        End If
                        If hfpath.Length = 0 Then
                            hfpath = p & dsp
                        ElseIf hfpath.IndexOf(":"c) >= 3 Then
                            hclass = "▼"
                        End If
                    End If
                    sdx = hfile.IndexOf(vbCr)
                    If sdx >= 0 Then
                        hfile = hfile.Substring(0, sdx)
                    End If
                    If hfile.Length > 80 Then
                        hfile = hfile.Substring(0, 77) & "..."
                    End If
                    If hfile.Length = 0 Then
                        hfile = "<br><br>"
                    Else
                        hfile = vbCrLf + "<P>" + HttpUtility.HtmlEncode(hfile).Replace(" ", "&nbsp;") + "</P>"
                    End If
                Else
                    dsp = wk
                    hfpath = p & wk
                    hfile = "<br><br>"
                End If
                ' With extended ranges on, when the DataText character at prev_dnum masked with
                ' LowNibbleMask equals 4, the entry is written as encoded text plus description,
                ' with no link or marker.
                If NorveRaFormat.UseExtendedRanges AndAlso (AscW(NorveRaFormat.DataText(prev_dnum)) And NorveRaFormat.LowNibbleMask) = 4 Then
                    wk = HttpUtility.HtmlEncode(dsp).Replace(" ", "&nbsp;") + hfile
                Else
                    dsp = hclass + "【" + HttpUtility.HtmlEncode(dsp).Replace(" ", "&nbsp;") + "】</a>" + hfile
                    wk = "<a href=""" + HttpUtility.HtmlEncode(hfpath) + """>" + dsp
                End If
                TreeExporter.OutputBuilder.Append(wk + vbCrLf)
                prev_dnum = dnum
                If dnum = 0 Then
                    Exit Do
                End If
            Loop
        End If

        If subfolderCount > 0 Then
            Dim ix As Integer
            For ix = 0 To subfolderCount - 1
                WriteCollapsibleTree(nod.Nodes(ix), lvl, title_index)
            Next
        End If
        TreeExporter.OutputBuilder.Append("</ul>" + vbCrLf)
        ' Patching in place works because the builder is only appended to during the walk, so
        ' fill_pos still points at the nine spaces. Up to nine digits fit, and unused spaces stay
        ' before the ")".
        wk = title_index.ToString()
        Dim ixe As Integer
        For ixe = 0 To wk.Length - 1
            TreeExporter.OutputBuilder(fill_pos + ixe) = wk(ixe)
        Next

    End Sub

    ''' <summary>
    ''' Writes one folder for the anchored menu page. A folder with entries or subfolders gets a
    ''' named anchor "P" plus its menu index, a treeMenu toggle and a ul with id "a" plus that
    ''' index. Items inside it can jump back to their parent's anchor. parent_idx carries the
    ''' parent's menu index, 0 at the top; its sign decides whether a folder without content shows a
    ''' back-link.
    ''' </summary>
    Private Sub WriteAnchoredTree(ByVal nod As TreeNode, ByVal lvl As Integer, _
        ByRef title_index As Integer, ByVal parent_idx As Integer)

        ' lvl -1 means no links. It becomes a cut of 0 for this node, while lvl_org keeps -1 for
        ' the subfolders so the whole subtree stays unlinked.
        Dim lvl_org As Integer = lvl
        Dim no_link As Integer = 0
        If lvl = -1 Then
            no_link = 1
            lvl = 0
        End If

        Dim p As String = ""
        If lvl >= 3 Then
            p = BuildNodePath(nod, False)
            If p.Length <= lvl Then
                p = "."
            Else
                p = p.Substring(lvl)
            End If
        Else
            p = BuildNodePath(nod, False).Substring(lvl)
        End If

        Dim linkTarget As String = p
        Dim hclass As String = "□"
        Dim swPath_is_url As Integer = 0
        Dim hfname As String = ""
        Dim hfile, hfpath As String
        Dim wk As String = NorveRaFormat.ReadNodeName(CType(nod.Tag, NodeTag).Index)
        Dim sdx As Integer = wk.IndexOf(NorveRaFormat.TerminatorChar)
        Dim fclass As String = ""
        Dim anchor As String = ""
        If sdx > 0 Then
            hfile = wk.Substring(sdx + 1)
            SplitTextLine(hfile, fclass, anchor)
            ' hfname keeps the full description so the "<" spacing marker can be checked after
            ' hfile is reduced to one line.
            hfname = hfile
            Dim sdx_a As Integer = hfile.IndexOf("*||")
            If sdx_a <> -1 Then
                Dim ti As Integer
                ti = hfile.IndexOf(vbCrLf, sdx_a)
                If ti = -1 Then
                    linkTarget = hfile.Substring(sdx_a + 3).Trim()
                Else
                    linkTarget = (hfile.Substring(sdx_a + 3, ti - sdx_a - 3)).Trim()
                End If
                ' Here any bracket prefix marks the target as external, whatever letter follows
                ' "[". Otherwise a non-empty target counts as external unless its first colon is
                ' at index 1. So "D:\a" is local, while "docs\a" (no colon) is external. An empty
                ' target is never external, and external targets get the filled square.
                If linkTarget.Length >= 3 AndAlso _
                    linkTarget(0) = "["c Then
                    swPath_is_url = 1
                    linkTarget = linkTarget.Substring(3).Trim()
                End If
                If linkTarget.Length = 0 Then
                    swPath_is_url = 0    ''普通終端dir
                Else
                    If swPath_is_url = 0 AndAlso linkTarget.IndexOf(":"c) <> 1 Then
                        swPath_is_url = 1
                    End If
                End If
                If swPath_is_url = 1 Then
                    hclass = "■"
                End If
            End If
            sdx = hfile.IndexOf(vbCr)
            If sdx >= 0 Then
                hfile = hfile.Substring(0, sdx)
            End If
            ' Descriptions may be longer here: a first line over 280 characters becomes 277
            ' characters plus "...".
            If hfile.Length > 280 Then
                hfile = hfile.Substring(0, 277) & "..."
            End If
            If hfile.Trim.Length = 0 Then
                hfpath = "<br>"
            Else
                hfpath = vbCrLf + "<br><span class=b>" + _
                HttpUtility.HtmlEncode(hfile).Replace(" ", "&nbsp;") + _
                "</span><br>"
            End If
        Else
            hfpath = "<br>"
        End If
        hfile = hclass + "<span class=a>" + "【" + HttpUtility.HtmlEncode(nod.Text).Replace(" ", "&nbsp;") + "】</span>"
        ' In no-link mode a folder is still linked when its description names an external target.
        If no_link = 0 OrElse swPath_is_url = 1 Then
            hfile = "<a href=""" + HttpUtility.HtmlEncode(linkTarget) + """>" + hfile + "</a> "
        Else
            hfile = hfile & " "
        End If

        If p.EndsWith(NorveRaFormat.DirectorySeparator.ToString) = False Then
            p = p & NorveRaFormat.DirectorySeparator
        End If

        Dim i_udirs As Integer = CType(nod.Tag, NodeTag).HitCount
        Dim subfolderCount As Integer = nod.GetNodeCount(False)
        Dim markChar As Char
        ' A description starting with "<" drops the description text. When the next character is
        ' "0", one <br> is written before the folder for each consecutive "0" from index 1,
        ' checking at most to index 100. Example: "<000x" gives three breaks.
        If hfname.Length >= 2 AndAlso _
            hfname(0) = "<"c Then
            markChar = hfname(1)
            If markChar = "0"c Then

                Dim lastIndex As Integer = hfname.Length - 1
                If lastIndex > 100 Then
                    lastIndex = 100
                End If
                Dim ix As Integer
                For ix = 1 To lastIndex
                    If hfname(ix) = "0"c Then
                        TreeExporter.OutputBuilder.Append("<br>")
                    Else
                        Exit For
                    End If
                Next
                TreeExporter.OutputBuilder.Append(vbCrLf)
            End If
            hfpath = "<br>"
        End If
        If (i_udirs > 0) OrElse (subfolderCount > 0) Then
            Dim folderMenuIndex As Integer = title_index
            TreeExporter.OutputBuilder.Append("<a name=""P" + title_index.ToString + """/>" + hfile + _
                "<a class=a href=""javaScript:treeMenu(" + title_index.ToString)
            ' The same nine-space gap as in the collapsible writer is filled with the final
            ' title_index once this folder's subtree is written.
            Dim fill_pos As Integer = TreeExporter.OutputBuilder.Length + 1

            hclass = "●開閉</a>"
            ' A negative parent index is made positive, so a folder with content always links back
            ' to its parent's anchor unless it is the top folder with parent_idx 0.
            If parent_idx < 0 Then
                parent_idx = -parent_idx
            End If
            If parent_idx >= 1 Then
                hfpath = " <a class=b href=""#P" + parent_idx.ToString + """>◆親へ</a>" + hfpath
            End If
            TreeExporter.OutputBuilder.Append(",         )"">" + hclass + hfpath)
            TreeExporter.OutputBuilder.Append(vbCrLf + "<ul id=""a" + title_index.ToString + """ style=""display:block"">" + vbCrLf)

            title_index = title_index + 1

            ' sisters counts this folder's entries and subfolders together. Every fifth item gets
            ' a back-link to this folder's anchor.
            Dim sisters As Integer = 0
            Dim indentSpaces As String = ""
            Dim dnum As Integer = i_udirs

            If i_udirs > 0 Then
                Dim prev_dnum As Integer = dnum
                Dim entryDescription As String = ""
                Do

                    wk = NorveRaFormat.ReadNodeEntryNoTerm(dnum)
                    sdx = wk.IndexOf(NorveRaFormat.TerminatorChar)
                    hclass = "▽"
                    ' The external flag is reset for each entry so one entry's target type does
                    ' not carry over to the next.
                    swPath_is_url = 0

                    Dim key As String = ""
                    Dim storr As String = ""
                    If sdx > 0 Then
                        hfname = wk.Substring(0, sdx)
                        hfile = wk.Substring(sdx + 1)
                        hfpath = p & hfname
                        wk = hfname

                        ' entryDescription keeps the full description for the marker checks below,
                        ' while hfile is cut down to its first line.
                        SplitTextLine(hfile, key, storr)
                        entryDescription = hfile
                        Dim sdx_a As Integer = hfile.IndexOf("*||")
                        If sdx_a <> -1 Then
                            Dim ti As Integer = hfile.IndexOf(vbCrLf, sdx_a)
                            If ti = -1 Then
                                hfpath = hfile.Substring(sdx_a + 3).Trim()
                            Else
                                hfpath = (hfile.Substring(sdx_a + 3, ti - sdx_a - 3)).Trim()
                            End If
                            If hfpath.Length >= 3 AndAlso hfpath(0) = "["c Then
                                swPath_is_url = 1
                                hfpath = hfpath.Substring(3).Trim()
                            End If
                            If hfpath.Length = 0 Then
                                swPath_is_url = 0
                            Else
                                If swPath_is_url = 0 AndAlso hfpath.IndexOf(":"c) <> 1 Then
                                    swPath_is_url = 1
                                End If
                            End If
                            If swPath_is_url = 1 Then
                                hclass = "▼"
                            End If
                        End If

                        sdx = hfile.IndexOf(vbCr)
                        If sdx >= 0 Then
                            hfile = hfile.Substring(0, sdx)
                        End If
                        If hfile.Length > 280 Then
                            hfile = hfile.Substring(0, 277) & "..."
                        End If
                        If hfile.Trim.Length = 0 Then
                            hfile = "<br>"
                        Else
                            hfile = vbCrLf + "<br><span class=b>" + _
                            HttpUtility.HtmlEncode(hfile).Replace(" ", "&nbsp;") + _
                            "</span><br>"
                        End If
                    Else
                        hfname = wk
                        hfpath = p & wk
                        hfile = "<br>"
                    End If
                    hfname = hclass + "<span>" + "【" + HttpUtility.HtmlEncode(hfname).Replace(" ", "&nbsp;") + "】</span>"
                    If no_link = 0 OrElse swPath_is_url = 1 Then
                        hfname = "<a href=""" + HttpUtility.HtmlEncode(hfpath) + """>" + hfname + "</a>"
                    End If


                    sisters = sisters + 1
                    indentSpaces = ""
                    ' An entry text of "<=" followed by a character c and a run of c gives one
                    ' &nbsp; per repeat after the first c, and the entry's description is dropped.
                    ' Example: "<=---x" gives two &nbsp;. A control character is not taken as c.
                    ' The indent only appears when the entry is written as plain text below.
                    If entryDescription.Length >= 4 AndAlso _
                        entryDescription.Substring(0, 2) = "<=" Then
                        markChar = entryDescription(2)
                        If Char.IsControl(markChar) = False Then
                            Dim lastIndex As Integer = entryDescription.Length - 1
                            Dim ix As Integer
                            For ix = 3 To lastIndex
                                If markChar = entryDescription(ix) Then
                                    indentSpaces = indentSpaces + "&nbsp;"
                                Else
                                    Exit For
                                End If
                            Next
                            entryDescription = ""
                            hfile = "<br>"
                        End If
                    End If
                    ' A description starting with "<0" replaces the entry with line breaks: one
                    ' <br> line per consecutive "0" from index 1, up to index 100. The entry's own
                    ' link is not written.
                    If entryDescription.Length >= 2 AndAlso _
                        entryDescription(0) = "<"c AndAlso entryDescription(1) = "0"c Then
                        Dim lastIndex As Integer = entryDescription.Length - 1
                        If lastIndex > 100 Then
                            lastIndex = 100
                        End If
                        Dim ix As Integer
                        For ix = 1 To lastIndex
                            If entryDescription(ix) = "0"c Then
                                TreeExporter.OutputBuilder.Append("<br>" + vbCrLf)
                            Else
                                Exit For
                            End If
                        Next
                    Else
                        ' This extended-ranges check reads the DataText character one after
                        ' prev_dnum. A match writes the entry as plain text in a span with its
                        ' indent, with no link and no back-link.
                        If NorveRaFormat.UseExtendedRanges _
                        AndAlso (AscW(NorveRaFormat.DataText(prev_dnum + 1)) And NorveRaFormat.LowNibbleMask) = 4 Then
                            hfname = "<span>" + indentSpaces +
                                HttpUtility.HtmlEncode(wk).Replace(" ", "&nbsp;") + "</span>"
                        ElseIf sisters Mod 5 = 0 Then
                            hfname = hfname + " <a class=b href=""#P" + folderMenuIndex.ToString + """>◆親へ</a>"
                        End If
                        TreeExporter.OutputBuilder.Append(hfname + hfile + vbCrLf)
                    End If

                    ' entryDescription is cleared so an entry without a terminator does not reuse
                    ' the previous entry's markers.
                    prev_dnum = dnum
                    entryDescription = ""
                    If dnum = 0 Then
                        Exit Do
                    End If
                Loop
            End If


            If subfolderCount > 0 Then
                Dim ix As Integer
                For ix = 0 To subfolderCount - 1
                    ' sisters keeps counting after the entries. Example: a folder with three
                    ' entries gives its second subfolder sisters = 5, so that subfolder receives
                    ' the positive index and, if it has no content, shows a back-link.
                    sisters = sisters + 1
                    If (sisters Mod 5) = 0 Then
                        dnum = folderMenuIndex
                    Else
                        dnum = -folderMenuIndex
                    End If


                    ' lvl_org is passed instead of lvl so a -1 no-link request reaches every
                    ' level.
                    WriteAnchoredTree(nod.Nodes(ix), lvl_org, title_index, dnum)
                Next
            End If
            ' Closing the list and then patching the toggle keeps the treeMenu call's second
            ' number one past the last index used inside this folder.
            TreeExporter.OutputBuilder.Append("</ul>" + vbCrLf)
            wk = title_index.ToString()
            Dim ixe As Integer
            For ixe = 0 To wk.Length - 1
                TreeExporter.OutputBuilder(fill_pos + ixe) = wk(ixe)
            Next
            Exit Sub

        Else
            ' A folder without content shows a back-link only when parent_idx is positive, which
            ' happens for every fifth item of its parent.
            If parent_idx > 0 Then
                hfpath = " <a class=b href=""#P" + parent_idx.ToString + """>◆親へ</a>" + hfpath
            End If


        End If
        ' A folder with no entries and no subfolders gets its label, an optional back-link and its
        ' description, and uses no menu index.
        TreeExporter.OutputBuilder.Append(hfile + hfpath + vbCrLf)

    End Sub

End Class
