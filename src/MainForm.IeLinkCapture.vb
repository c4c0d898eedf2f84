' Finds an Internet Explorer top-level window by the end of its title, walks its child windows
' recursively to read the URL from an Edit control, and passes "page title || URL" to
' InsertCommandText. The same recursive walker can instead dump every child's class, visibility,
' position and text into TreeExporter.OutputBuilder when _keyIndex is 1. _keyIndex and _copiedUrls
' are shared state: CopyIeUrl resets them, the walker adds 100 to _keyIndex once it has a URL, and
' each recursion level checks that flag to stop. The rest builds a tree-menu HTML header, parses
' helper text lines and wires menu items to tree rebuild, extraction and clipboard actions.
Imports System.Runtime.InteropServices

Partial Public Class MainForm
Inherits Form

'' -------- IEのリンク取得・HTML生成 ----------------

Private Function SplitTextLine(ByRef lineText As String, ByRef title As String, ByRef caption As String) As Integer
' Trace: for "Head" & vbCrLf & "Body", the first CrLf is at 4, so title is "Head" and bit 1 is
' set. The caption runs from 6 to the end and adds bit 2, so 3 is returned. Text that starts with
' CrLf leaves bit 1 clear.
Dim nSepli As Integer = 0   '' 1:title, 2:caption (ビットの組合せ)
title = "" : caption = ""
' Texts of zero or one character return 1 with the title equal to the text, even when it is empty.
If lineText.Length <= 1 Then title = lineText : Return 1 '' １行タイトルのみ

'' Title, Caption の行に分解
Dim nPos1 As Integer = lineText.IndexOf(vbCrLf)
If nPos1 = -1 Then  '１行のみ
    If lineText.Length > 128 Then title = lineText.Substring(0, 128) Else title = lineText
    Return 1    '単一コメント行のみ
Else
    If nPos1 >= 0 Then  '' Title 行を取り出す
        title = lineText.Substring(0, nPos1)
        ' If the only CrLf ends the text, there is no caption and the title alone gives 1.
        If nPos1 = lineText.Length - 2 Then Return 1
        If nPos1 <> 0 Then nSepli = 1
    End If
    Dim nPos2 As Integer = nPos1 + 2
    nPos1 = lineText.IndexOf(vbCrLf, nPos2)
    ' With no second CrLf, the caption runs to the end of the text.
    If nPos1 = -1 Then nPos1 = lineText.Length
    If nPos1 > nPos2 Then   '' Caption 行を取り出す
        caption = lineText.Substring(nPos2, nPos1 - nPos2)
        nSepli += 2
    End If
    If (nSepli And 1) = 1 AndAlso title.Length > 128 Then title = lineText.Substring(0, 128)
    If (nSepli And 2) = 2 Then
        caption = caption.Trim()
        If caption.Length = 0 Then nSepli -= 2
        ' The caption is trimmed before this check, so the cap applies to the trimmed text: 277
        ' characters plus "..." is exactly 280.
        If caption.Length > 280 Then caption = caption.Substring(0, 277) + "..."
    End If

    ' The result can be 0 when the title line is empty and the caption is blank.
    Return nSepli
End If
End Function

Private Function BuildTreeMenuHtml(ByVal nPadding As Integer, ByVal title As String) As String
' The treeMenu script toggles element 'a'+M and hides the open ones from M+1 to N-1. When N
' exceeds M+300 it becomes M+1, so no others are hidden. The title goes in unescaped, nPadding
' sets the padding of nested ul lists, and the output stops after the opening body tag.
Dim parts() As String = {"<HTML>" & vbCrLf & "<HEAD>" & vbCrLf & "<TITLE>", title, "</TITLE>" & vbCrLf & "<SCRIPT language=""JavaScript"">" & vbCrLf & "<!--" & vbCrLf & "function treeMenu(M, N) {" & vbCrLf & "  if(N > M + 300) N = M+1;" & vbCrLf & "  tMenu = document.all['a' + M].style;" & vbCrLf & "  if(tMenu.display == 'block') tMenu.display = 'none';" & vbCrLf & "  else{ if(M == 0)M++;" & vbCrLf & "    for(i=M+1;i<N;i++) if (document.all['a' + i].style.display == 'block') document.all['a' + i].style.display = 'none';" & vbCrLf & "    tMenu.display = 'block';" & vbCrLf & "  }" & vbCrLf & "}" & vbCrLf & "//-->" & vbCrLf & "</SCRIPT>" & vbCrLf & "</HEAD>" & vbCrLf & vbCrLf & "<style type='text/css'>" & vbCrLf & "<!--" & vbCrLf & "ul.a {" & vbCrLf & "padding-left: 0px;" & vbCrLf & "margin-left: 0px;" & vbCrLf & "}" & vbCrLf & "ul {" & vbCrLf & "padding-left: ", nPadding.ToString(), "px;" & vbCrLf & "margin-left: 0px;" & vbCrLf & "}" & vbCrLf & "span.a { font-weight:bold; }" & vbCrLf & "span.b { font-weight:normal; }" & vbCrLf & "a.a { color:green; font-weight:bold; }" & vbCrLf & "a.b { color:orange; font-weight:normal; }" & vbCrLf & "-->" & vbCrLf & "</style>" & vbCrLf & vbCrLf & "<body>" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "" & vbCrLf & ""}

Return String.Concat(parts)
End Function

Private Function ParseDepthLine(ByVal line As String) As Integer   '２行目の数値を返す
Dim nPos1 As Integer = line.IndexOf(vbCrLf)
' No second line, or a first CrLf that ends the text, gives the default 1.
If nPos1 = -1 OrElse nPos1 + 2 = line.Length Then Return 1
Dim nPos2 As Integer = line.IndexOf(vbCrLf, nPos1 + 2) '' ２行目
If nPos2 = -1 Then line = line.Substring(nPos1 + 2) Else line = line.Substring(nPos1 + 2, nPos2 - nPos1 - 2)

Try
    nPos1 = Integer.Parse(line.Trim())
    ' Non-numeric or negative values give 1, but 0 is kept. Example: "x" & vbCrLf & " 3 " & vbCrLf
    ' & "y" returns 3.
    If nPos1 < 0 Then nPos1 = 1
Catch
    nPos1 = 1
End Try

Return nPos1
End Function

''' <summary>
''' r1 holds the parent's window info, used for relative positions. At depth 1 only the given window
''' is processed, while deeper levels also walk its siblings.
''' </summary>
Private Sub EnumerateChildWindows(ByVal nwinHdl As Integer, ByVal nDepth As Integer, ByRef r1 As WindowApi.WindowInfo)
Dim nwini As Integer
Dim cls As WindowApi.TextBuffer, stateText As String = Nothing
Dim txtAdd As String
' One dot per depth level marks nesting in the dump lines.
Dim indent As String = New String("."c, nDepth)

Dim txt As String
Dim textLength As Integer

''"Edit"のウインドウを元にタイトル文字を探す
Dim currentWindow As Integer = nwinHdl
nwini = nwinHdl

Dim PE As New WindowApi.WindowInfo

PE.Size = Marshal.SizeOf(PE)

Do
  WindowApi.GetClassName(currentWindow, cls, 300)
 If cls.Text.Length > 0 Then

  If _keyIndex = 1 Then
       If WindowApi.IsWindowVisible(currentWindow) Then stateText = " 可視" Else stateText = " 不可視"
       If WindowApi.GetWindowInfo(currentWindow, PE) <> 0 Then

        stateText &= " 位置(" & PE.WindowLeft.ToString & "," & PE.WindowTop.ToString & ")"
        stateText &= " 相対位置(" & (PE.WindowLeft - r1.ClientLeft).ToString & "," & (PE.WindowTop - r1.ClientTop).ToString & ")"
        stateText &= " サイズ(" & (PE.WindowRight - PE.WindowLeft).ToString & "," & (PE.WindowBottom - PE.WindowTop).ToString & ")"
       Else
        ' On failure the struct is reset so the previous sibling's coordinates are not reused, and
        ' this window prints as position 0.
        PE = New WindowApi.WindowInfo : PE.Size = Marshal.SizeOf(PE)
       End If
       If PE.WindowLeft < 0 Then PE.WindowLeft = 0
       If PE.WindowTop < 0 Then PE.WindowTop = 0

       ' Negatives are clamped first so that X3 stays three hex digits. Example: top 26, left 300
       ' gives "01A12C".
       TreeExporter.OutputBuilder.Append(vbCrLf & indent & PE.WindowTop.ToString("X3") & PE.WindowLeft.ToString("X3") & " " & cls.Text)

       cls.Text = ""
       WindowApi.GetWindowText(currentWindow, cls, 300)
       txt = ""
       txtAdd = ""

        textLength = cls.Text.Length
        ' Text of 1 to 40 characters is shown in brackets. Longer or empty text is read again with
        ' WM_GETTEXT into _childTextBuffer and put on the following lines.
        If textLength > 0 AndAlso textLength <= 40 Then
            txt = cls.Text   '' 1行目に全部書いている場合はそのまま表示
        Else
            _childTextBuffer.Remove(0, _childTextBuffer.Length)
            WindowApi.SendMessageXX(currentWindow, 13, 1000000, _childTextBuffer)   '' WM_GETTEXT

            If textLength > 0 OrElse _childTextBuffer.Length > 0 Then
                If _childTextBuffer.Length = 0 Then
                    txtAdd = vbCrLf & cls.Text
                Else
                    txtAdd = vbCrLf & _childTextBuffer.ToString
                End If
                ' Lines beginning with "." get a leading space, so no text line starts with the
                ' dot indentation used by the class lines.
                txtAdd = txtAdd.Replace(vbCrLf, vbLf).Replace(vbLf & ".", vbLf & " .").Replace(vbLf, vbCrLf)
                txt = "↓2行目に表示"
            Else
                txt = "×取得不可"
            End If
        End If

        If txt.Length > 0 Then
            txt = txt.Replace(vbCrLf, vbLf).Replace(vbLf & ".", vbLf & " .").Replace(vbLf, vbCrLf)
        End If

        ' stateText begins " 可視" or " 不可視", so the character at index 1 is "可" only for visible
        ' windows; visible ones get 【】 brackets and hidden ones ［］.
        If stateText.Chars(1) = "可"c Then
            TreeExporter.OutputBuilder.Append(vbCrLf & "【" & txt & "】" & stateText & txtAdd)
        Else
            TreeExporter.OutputBuilder.Append(vbCrLf & "［" & txt & "］" & stateText & txtAdd)
        End If

  Else
       If cls.Text = "Edit" Then
        WindowApi.SendMessageX(currentWindow, 13, 300, cls)   '' WM_GETTEXT
        If cls.Text.Length > 0 AndAlso cls.Text.IndexOf("://") >= 4 Then
            _copiedUrls = cls.Text

            ' Adding 100 tells every level of the recursion to stop, as checked after each child
            ' walk.
            _keyIndex += 100
            Exit Do
        End If
       End If
  End If
 End If
    ' The walk is depth-first: the first child (GW_CHILD) is walked before the next sibling, with
    ' this window's info as its parent data.
    If WindowApi.GetWindow(currentWindow, 5) <> 0 Then EnumerateChildWindows(WindowApi.GetWindow(currentWindow, 5), nDepth + 1, PE)   '' GW_CHILD
    If _keyIndex >= 100 Then Exit Do 'URLを取得済み
    If nDepth = 1 Then Exit Do

    currentWindow = WindowApi.GetWindow(currentWindow, 2)   '' GW_HWNDNEXT
    ' Stops at the end of the sibling chain or on wrapping back to the start window.
    If currentWindow = 0 OrElse currentWindow = nwini Then Exit Do 'nwini=指定以外も一周してしまう場合の対策
Loop
End Sub

'IEから現在のタイトルとURLを取得してコピー
Private Sub CopyIeUrl()
Dim nMax, nwini As Integer, windowTitle As String
Dim title As String = " - Windows Internet Explorer"
Dim pli As Integer, PE As WindowApi.WindowInfo
Dim windows As New ArrayList()
' The list is flat, with three entries per window: title, handle and a value that must be 0 to 4
' to be considered.
WindowApi.CollectWindows(windows)

' _keyIndex 0 selects URL search rather than the dump mode used when it is 1.
_copiedUrls = "" : _keyIndex = 0

''URLリンクの取得
For nMax = 0 To windows.Count \ 3 - 1
    pli = CInt(windows.Item(nMax * 3 + 2))
    If pli >= 0 AndAlso pli <= 4 Then
       nwini = CInt(windows.Item(nMax * 3 + 1))
       If nwini <> Me.Handle.ToInt32 Then '自分自身のウインドウは除く
          windowTitle = CStr(windows.Item(nMax * 3))

          If windowTitle.EndsWith(title) Then
             PE = New WindowApi.WindowInfo : PE.Size = Marshal.SizeOf(PE) 'Size にセットしないとぜんぶ０返し
             EnumerateChildWindows(nwini, 1, PE)
             ' The title suffix is removed: "Page - Windows Internet Explorer" plus a URL gives
             ' "Page || " followed by the URL.
             If _copiedUrls.Length > 0 Then _copiedUrls = windowTitle.Substring(0, windowTitle.Length - title.Length) & " || " & _copiedUrls
             ' Only the first window with a matching title is examined, whether or not a URL was
             ' found.
             Exit For
          End If
       End If
    End If
Next

If _copiedUrls.Length = 0 Then
    Utilities.ShowInformation("URLリンクのコピーに失敗しました。", "IEから現在のタイトルとURLをコピー")
    Return
End If

' JumpCommandText is swapped in so InsertCommandText inserts the copied text, then restored.
Dim savedJumpText As String = TreeSearchEngine.JumpCommandText
TreeSearchEngine.JumpCommandText = _copiedUrls

 InsertCommandText(Nothing, Nothing)

TreeSearchEngine.JumpCommandText = savedJumpText

_copiedUrls = ""
End Sub

Private Sub OnCopyUrlClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    CopyIeUrl()
End Sub

Private Sub OnShowTreeClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
ShowImportDialog(1)
End Sub

Private Sub ConfigureControlVisibility()
' With i fixed at 1, the Case Else branch runs every time; Case 0 would read bits 1, 2 and 4 of k.
Dim i As Integer = 1
Dim k As Integer = 7


Select Case i

  Case 0
       RedoItem.Visible = (k And 1) = 1
       CutItem.Visible = (k And 2) = 2
       CopyItem.Visible = (k And 4) = 4
  Case Else
       SizeTextBox.ReadOnly = False
       PathTextBox.ReadOnly = False
       DateTextBox.ReadOnly = True
       CommentTextBox.ReadOnly = True
       RedoItem.Visible = False
       CutItem.Visible = False
       CopyItem.Visible = False
End Select

' The item is hidden in a 64-bit process.
If IntPtr.Size = 8 Then MenuItem27.Visible = False

End Sub

Private Sub OnRefreshClick2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RedoItem.Click
    OnShowTreeClick(Nothing, Nothing)
End Sub

Private Sub OnRebuildClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CutItem.Click
    RebuildTree()
End Sub

Private Sub OnModeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyItem.Click
    CopyTreeToClipboard(4)
End Sub

'' ツリーの再構築
Private Sub RebuildTree()
RefreshSelection()

TreeSearchEngine.FolderTree.Select()

LastRootPath = ResolveSelectionText()

  ' Nothing happens when ExportDepth is non-zero.
  If TreeExporter.ExportDepth <> 0 Then
  Else
    ''Content.IE5 以外では何もしない
    If String.Compare(TreeExporter.SourceRoot.Text, "Content.IE5", True) <> 0 Then Return
    MainTabs.SelectedIndex = 0

    TreeSearchEngine.FolderTree.Select()  '初選択
    TreeSearchEngine.FolderTree.SelectedNode = TreeExporter.SourceRoot


    TreeExporter.ShowUnmatched = 0
    TreeExporter.ShowMatched = 0
    TreeExporter.IndentLevel = 0

    Dim i As Integer = 4
    Dim os2 As Integer = 3

    TreeExporter.RootPath = LastRootPath

    TreeExporter.OmitFiles = 0
    TreeExporter.OmitDirectories = 0
    TreeExporter.SkipChildren = 0

    Dim statusText As String = BuildStatusMessage(i, os2)

    Utilities.MessageTitle = "ツリーの再構築"

    EnterBusyState()
    TreeExporter.MaxDepth = 0

    ' The thread is created before Command and LeafCount are set, but started only afterwards, so
    ' ExecuteCommand sees command 10.
    Utilities.WorkerThread = New System.Threading.Thread(AddressOf TreeExporter.ExecuteCommand)
    StatusLabel.Text = statusText
    TreeExporter.Command = 10
    TreeExporter.LeafCount = 1
    Utilities.WorkerThread.Start()
End If
End Sub

Private Sub RestoreAndExpandTree()
WindowApi.BringToFront(Me.Handle.ToInt32())
Me.Select()
Dim nKeep, nPhase As Integer
Dim spec As String
Dim state As FormWindowState

' Extraction runs only when BuildClipboardText returns a non-zero value.
If BuildClipboardText(0, 2) = 0 Then
Else
    ' Phase, filter spec and keep flag are saved and restored around the "flv" extraction, but
    ' RootPassMode and InvertMatch keep their new values.
    nPhase = TreeSearchEngine.ExtractPhase
    TreeSearchEngine.ExtractPhase = 1
    spec = TreeSearchEngine.CurrentFilterSpec
    TreeSearchEngine.CurrentFilterSpec = "flv"
    nKeep = TreeSearchEngine.KeepMatchesOnly
    TreeSearchEngine.KeepMatchesOnly = 1
    TreeSearchEngine.RootPassMode = 1
    TreeSearchEngine.InvertMatch = 0
    TreeSearchEngine.ExtractMatchingLines()
    TreeExporter.LeafCount = 0
    TreeSearchEngine.ExtractPhase = nPhase
    TreeSearchEngine.CurrentFilterSpec = spec
    TreeSearchEngine.KeepMatchesOnly = nKeep

    state = WindowState
    WindowState = FormWindowState.Minimized
    WindowState = state

    TreeSearchEngine.FolderTree.Select()
    ' With no selection, the first root node is selected before expanding.
    If TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then TreeSearchEngine.FolderTree.SelectedNode = TreeSearchEngine.FolderTree.Nodes(0)
    TreeSearchEngine.FolderTree.SelectedNode.Expand()
End If
End Sub

End Class
