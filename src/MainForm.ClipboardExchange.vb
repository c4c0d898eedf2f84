Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Partial Public Class MainForm
	Inherits System.Windows.Forms.Form

	Private _rootPath As String

	'======================================================================
	'クリップボードからビュー リスト符号取り出し
	'       引  数:clipData:クリップボード内の文字列
	' 戻り値:データ配列
	'======================================================================
	Private Function ParseHeader(ByRef clipData As String) As Integer()
        ' Header layout: characters 4-7 hold the section count in hex, which must be 6. One
        ' 8-hex-digit length per section follows from character 8, and the sections then run back
        ' to back from character 8 + 6*8 = 56.
        Dim returnValue As Integer()
        Dim wBuff As String
		Dim wNum As Integer
		Dim wTop As Integer
		Dim wStp As Integer
		Dim wIdx As Integer
		Dim wInt As Integer
        Dim retData() As Integer
        Try
            If clipData.Length < 8 Then Exit Try
            wNum = Integer.Parse(clipData.Substring(4, 4), Globalization.NumberStyles.HexNumber)

            If wNum <> 6 Then
                wBuff = "Err1:"
                Exit Try
            End If
            wTop = 8 + wNum * 8

            If wTop >= clipData.Length Then
                wBuff = "Err2:"
                Exit Try
            End If
            ' The result holds the count at index 0, then section k's start at 2k-1 and its length
            ' at 2k, 13 entries in all. Example: lengths 40 and 50 for the first two sections give
            ' starts 56 and 96.
            ReDim retData(wNum * 2)
            retData(0) = wNum
            wStp = 8
            wIdx = 1
            For wInt = 1 To wNum
                retData(wIdx + 1) = Integer.Parse(clipData.Substring(wStp, 8), Globalization.NumberStyles.HexNumber)
                retData(wIdx) = wTop
                wTop = wTop + retData(wIdx + 1)
                wStp = wStp + 8
                wIdx = wIdx + 2

            Next
            ' The section lengths must add up to exactly the end of the string; any extra or
            ' missing characters mark the data invalid.
            If clipData.Length <> wTop Then
                retData(0) = -1
                wBuff = "Err3:"
                Exit Try
            End If

            returnValue = retData
        Catch ex As Exception
            wBuff = ex.Message
            If Not retData Is Nothing Then
                retData(0) = -1
            End If
        End Try

        ' When nothing was parsed (a string under 8 characters, a wrong count, or a failure before
        ' the array existed), callers still get one element, so index 0 can always be tested for
        ' -1.
        If retData Is Nothing Then
            retData = New Integer() {-1}
        End If
        ' Any negative index 0 shows its message here, before the caller shows its own.
        If retData(0) < 0 Then
            MsgBox(wBuff & vbCrLf & "データが不正です。読み込みを中止します。", MsgBoxStyle.Critical)
        End If
        returnValue = retData

        Return returnValue

    End Function
    '**********************************************************************
    '*  総称           : ビュー リストを開く
    '* メソッド名    : ビュー リストを開く
    '* 機能           : ビュー リスト ファイルを開く(1st引数で明示したファイルを開く）
    '* 戻り           :  戻り値：処理した文字数 ”-1”の場合は失敗
    '* 備考           : なし
    '*********************************************************************
	Public Function OpenDocument(ByRef clipData As String) As Integer
		
		OpenDocument = OpenDocumentAt(clipData, 0)
		
	End Function
	
	'**********************************************************************
	'*  総称           : ビュー リストを開く
	'* メソッド名    : ビュー リストを開く
	'* 機能           : ビュー リスト ファイルを開く(1st引数で明示したファイルを開く）
	' 引数           : (I/O)clipData:クリップボードの文字列
	'                  :(I/ )property:参照専用
	' 戻り           :  戻り値:処理した文字数 失敗の場合は"-1"が返る
	' 備考           :  なし
    '*********************************************************************
	Public Function OpenDocumentAt(ByRef clipData As String, ByVal [property] As Integer) As Integer
		
		Dim wBuff As String
		Dim wList() As Integer
		Dim layName(4) As String
		Dim wInt2 As Integer
		Dim readMode As Integer
		Dim bErr As Boolean
		' The first four characters must be "0000". A string shorter than four passes this check
		' and is turned away by ParseHeader's result instead.
		If clipData.Length < 4 OrElse clipData.Substring(0, 4).ToUpper = "0000".ToUpper Then
			bErr = False
		Else
			bErr = True
		End If
		If bErr = True Then
			wBuff = "Err21:"
			GoTo Err_Renamed
		End If
		wList = ParseHeader(clipData)
		
		If wList(0) <> 6 Then
			wBuff = "Err22:"
			GoTo Err_Renamed
		End If
		' Sections 1 and 2 each start with a 32-character padded name plus 8 more characters, so
		' both must be at least 40 long for the name checks and the Substring calls below.
		If wList(2) >= 40 AndAlso wList(4) >= 40 Then 
			bErr = False
		Else
			bErr = True
		End If
		If bErr = True Then
			wBuff = "Err23:"
			GoTo Err_Renamed
		End If
		' Section 1 must begin with "0" padded with spaces to 32 characters, and section 2 with
		' "DirBasic" padded the same way; case is ignored.
		If ((clipData.Substring(wList(1), 32).ToUpper) <> ("0".ToUpper() & New String(" ", 32 - "0".Length))) Then 
			wBuff = "Err24:"
			GoTo Err_Renamed
		End If
		If ((clipData.Substring(wList(3), 32).ToUpper) <> "DirBasic".ToUpper() & New String(" ", 32 - "DirBasic".Length)) Then
            wBuff = "Err25:"
            GoTo Err_Renamed
        End If
        ' A nonzero property only validates and returns the sixth section's start, without
        ' touching options, title or pending text.
        If [property] <> 0 Then
            OpenDocumentAt = wList(11)
            Exit Function
        End If
        '読み込み専用属性を調査
        Utilities.SaveState = 0
        If readMode = 1 Then
            Utilities.SaveState = 1
        Else
            Utilities.SaveState = 0
        End If

        ' ApplyDialogResult(1) runs only while _closeAction is 0; setting it to 2 keeps later
        ' opens from repeating it.
        If _closeAction = 0 Then ApplyDialogResult(1)
        _closeAction = 2
        '共通項目 読み込み
        For wInt2 = 2 To 4
            ' Sections 3, 4 and 5 become layName(2) to (4). Index 2*n+1 is the start and 2*n+2 the
            ' length of section n+1.
            layName(wInt2) = clipData.Substring(wList(wInt2 * 2 + 1), wList(wInt2 * 2 + 2))
        Next

        '表示文字列 確認
        If Utilities.SaveState = 0 Then
            Call ValidateDisplayText(layName(2))
        End If

        ' Every exit above returns before layout is suspended; ResumeLayout below must stay on
        ' this same path.
        Dim oldCtrl As TabControl = MainTabs
        oldCtrl.SuspendLayout()

        'タイトル文字列 書き込み
        Utilities.Options.RestoreTextPages(layName(4))

        'パス文字列 確認
        If readMode = 0 Then
            Call Utilities.Options.RestorePageProperties(layName(3))
        End If

        oldCtrl.ResumeLayout()
        oldCtrl = Nothing

        If Utilities.SaveState = 1 Then
            MsgBox("当プログラムと整合しないデータなので読み取り専用で開きました。", MsgBoxStyle.Information, "開く")
        End If

        ' Only text after each section's 40-character prefix is kept; for a 100-character section
        ' 1 that is 60 characters from its start + 40.
        NorveRaFormat.PendingTextA = clipData.Substring(wList(1) + 40, wList(2) - 40)
        NorveRaFormat.PendingTextB = clipData.Substring(wList(3) + 40, wList(4) - 40)
        ' The sixth section's start equals the number of characters before it, which callers
        ' receive as the processed count.
        OpenDocumentAt = wList(11)

        Exit Function
Err_Renamed:
		MsgBox(wBuff & vbCrLf & "データが不正でファイルを開けませんでした。", MsgBoxStyle.Critical, "開く")
		OpenDocumentAt = -1
		
    End Function
#Region "DirBasicへの応答"
    '**********************************************************************
    '*  総称           : DirBasicへの応答
    '*  メソッド名    : DirBasicへの応答
    '　機能           : メッセージ処理
    '  戻り値：           なし
    '*  備考           :
    '*********************************************************************
    <System.Security.Permissions.PermissionSet( _
        System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'メッセージの種類別

        Dim hMap As Integer
        Dim bufPtr As IntPtr
        Dim rtn As Integer
        Dim setData As WindowApi.TextBuffer
        Dim tmp As IntPtr

        ' WParam 100 answers a data request through the mapping "mappF001". WParam 200 releases
        ' the mapping made by WriteSharedMemory. Other WParam values go to the base handler.
        If m.Msg = &H9000 Then

            tmp = m.WParam
            If tmp.ToInt32 = 100 Then
                '送信要求
                If _dropTargetIndex <> 1 Then
                    Exit Sub
                End If
                '参照情報を設定
                setData.Text = "mappF001"
                hMap = WindowApi.OpenFileMapping( _
                            6, _
                            0, _
                            setData)
                If hMap = 0 Then
                    Exit Sub
                End If
                '参照用ポインタ取得
                bufPtr = WindowApi.MapViewOfFile( _
                            hMap, _
                            6, _
                            0, _
                            0, _
                            600)
                If bufPtr.ToInt32 = 0 Then
                    Exit Sub
                End If
                'データ設定
                If Utilities.LoadState = 1 Then
                    setData.Text = Utilities.DefaultNewPath
                Else
                    setData.Text = "?"
                End If

                Marshal.StructureToPtr(setData, bufPtr, False)
                'ポインタ開放
                rtn = WindowApi.UnmapViewOfFile(bufPtr)
                'ハンドル開放
                rtn = WindowApi.CloseHandle(hMap)
                ' The sender reads the result as the text length; "?" gives 1 when no default path
                ' is loaded.
                m.Result = New IntPtr(setData.Text.Length)
                Exit Sub

            ElseIf tmp.ToInt32 = 200 Then
                '送信要求終了
                If _layoutColumn = 0 Then
                    Exit Sub
                End If
                'ハンドル開放
                rtn = WindowApi.CloseHandle(_layoutColumn)
                _layoutColumn = 0
                m.Result = New IntPtr(rtn)
                Exit Sub
            End If
        End If
        '基本の処理
        MyBase.WndProc(m)
    End Sub
#End Region

    Private Sub OnSendClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        ToolButton9.Enabled = False
        Dim ret As Integer
        ' Mode 0 with send mode 1 writes the branch with its children to shared memory. A result
        ' of 0 means nothing was written, so no window is opened.
        ret = BuildClipboardText(0, 1)
        If ret = 0 Then
            Exit Sub
        End If
        ' The argument is "-", the written length as 8 hex digits, then this window's handle as 8
        ' hex digits. Example: 300 characters gives "-0000012C" followed by the handle.
        OpenInNewWindow("-" & ret.ToString("X8") & Me.Handle.ToInt32.ToString("X8"))
    End Sub

    Private Sub OnTreeToggleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem13.Click, MenuItem15.Click
        ' Items whose text starts with "ツリーの" copy with child levels (mode 0); the other copies
        ' only the selected entries.
        If CType(sender, ToolStripMenuItem).Text.IndexOf("ツリーの") = 0 Then
            Call BuildClipboardText(0, 0)
        Else
            Call BuildClipboardText(1, 0)
        End If
    End Sub

    Private Sub OnPasteMenuClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        ' -1 marks a paste from the menu; the directory paste sets the active page index instead
        ' before calling the same routine.
        TreeExporter.LastExitCode = -1
        PasteClipboardData()
    End Sub
    '**********************************************************************
    '*  総称           : ビューリストの貼付
    '*  メソッド名    : ビューリストの貼付
    '*  機能           : クリップボードに用意されたDirBasicのビューリスト
    '　　　　　　        を貼り付ける
    '*  戻り           :   なし
    '*  備考           :   なし
    '*********************************************************************
    Private Sub PasteClipboardData()
        Dim wData As String
        ' When data is already loaded, the clipboard is merged into it rather than replacing it.
        If NorveRaFormat.DataText.Length > 0 Then
            Call RunMerge(1)
            Exit Sub
        End If
        '形式を確認
        If NorveRaFormat.ReadClipboardData(wData, "clipD001") < 0 Then
            Utilities.ShowError("貼り付けるデータが不正です。")
            Exit Sub
        End If

        '基本クリップボードの再生成
        Call NorveRaFormat.SaveTemplateToBackup(2, True)
        NorveRaFormat.DataText = wData
        wData = ""
        RebuildTrees()
        ' When SpareFlagA is set, the dialog result path runs instead, and the pending index, note
        ' and dirty state are left as they were.
        If NorveRaFormat.SpareFlagA <> 0 Then
            Call ApplyDialogResult(2)
            Exit Sub
        End If
        Utilities.PendingIndex = 1
        TreeExporter.NoteText = ""
        Utilities.Options.IsDirty = 0
        Call SetDirtyState(False)
    End Sub
    '**********************************************************************
    '  総称           : ビューリストのエクスポート
    '* メソッド名    : ビューリストのエクスポート
    '* 機能           : ビューリストのエクス ポートを実施する
    '  引数           :  なし
    '* 戻り値         :   なし
    '**********************************************************************
    Private Sub OnCopyDirectoryClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles QuaternaryMenuItem.Click
        Dim dirInfo As IO.DirectoryInfo
        Dim iofiles() As IO.FileInfo
        Dim wInt As Integer
        Dim wNumFiles As Integer
        Dim clipData As String
        Dim iiv As IO.FileInfo
        Dim wStr1 As String
        Dim wStr2 As String
        Dim wDir As String
        Dim curDir1 As String = "C:\Users\dalnolor\Documents"
        Dim curDir2 As String
        Dim postStd As Integer

        If Not NorveRaFormat.HasClipboardFormat("clipD001") Then Exit Sub
        If NorveRaFormat.ReadClipboardData(clipData, "clipD001") < 0 Then Exit Sub
        Dim selNode As TreeNode = GetActiveNode()
        If selNode Is Nothing Then Exit Sub


        '編集先ディレクトリを求める
        curDir1 = BuildNodePath(selNode, False)
        '他方のディレクトリ
        curDir2 = "C:\"
        ' Expected layout: a drive path, HeaderBuffer(11), a segment, then a second
        ' HeaderBuffer(11). Within the segment, HeaderBuffer(12) marks where the remaining data
        ' starts. The first marker must sit after index 2 and must not be the last character.
        wInt = clipData.IndexOf(NorveRaFormat.HeaderBuffer(11))
        If Not (wInt > 2 AndAlso wInt + 1 <> clipData.Length) Then
            GoTo ProcEnd
        End If
        postStd = clipData.IndexOf(NorveRaFormat.HeaderBuffer(11), wInt + 1)
        ' The segment must be longer than three characters, because its first three are kept as
        ' wStr2.
        If postStd <= wInt + 3 Then GoTo ProcEnd
        wStr2 = clipData.Substring(wInt, postStd - wInt)
        postStd = wStr2.IndexOf(NorveRaFormat.HeaderBuffer(12))
        If postStd = -1 Then postStd = wStr2.Length
        If postStd <= 2 Then GoTo ProcEnd

        curDir2 = NormalizeDirectory(clipData.Substring(0, wInt))
        If curDir2.Length = 0 Then GoTo ProcEnd
        postStd = postStd + wInt
        ' clipData now starts at HeaderBuffer(12) inside the segment, or at the second marker when
        ' the segment has none.
        clipData = clipData.Substring(postStd)
        wStr2 = wStr2.Substring(0, 3)
        ' -2 means the listing threw, -1 that the folder does not exist; otherwise it is the file
        ' count.
        wNumFiles = -2
        wStr1 = ""

        Dim D101ext As String = ""

        Try
            dirInfo = New IO.DirectoryInfo(curDir1)
            If Not dirInfo.Exists Then
                wNumFiles = -1
            Else
                iofiles = dirInfo.GetFiles()
                wNumFiles = iofiles.Length

            End If
        Catch
        End Try

        ' Names are joined with "/" and the list is wrapped in "/", so each name appears as
        ' "/name/".
        If wNumFiles >= 1 Then
            For Each iiv In iofiles
                D101ext = D101ext + "/" + iiv.Name

            Next iiv
        End If


        D101ext += BuildNodePath(selNode, 0)

        D101ext = "/" + D101ext + "/"

        ' Skipped for a bare drive root such as "C:\" (3 characters) and when the first listing
        ' threw.
        If wNumFiles >= -1 AndAlso curDir1.Length >= 4 Then

            wDir = dirInfo.Parent.FullName

            wNumFiles = -1
            Try
                dirInfo = New IO.DirectoryInfo(curDir1)
                If Not dirInfo.Exists Then
                    wNumFiles = -1
                Else
                    iofiles = dirInfo.GetFiles()
                    wNumFiles = iofiles.Length
                End If
            Catch
            End Try
            If wNumFiles >= 1 Then

                For Each iiv In iofiles
                    wStr1 = wStr1 + "/" + iiv.Name

                Next iiv
            End If

        End If
        wStr1 += BuildNodePath(selNode, 1)

        wStr1 = "/" + wStr1 + "/"

        Dim wPath As New NodePasteForm()
        With wPath
            .TopMost = Me.TopMost
            .CurrentPath = curDir1
            .ClipboardRootPath = curDir2
            .SiblingNameList = wStr1
            .ChildNameList = D101ext
            .ShowDialog()
            wNumFiles = .ClickedButtonIndex
            ' Button 2 cancels. Button 0 also pastes at once; other buttons only put the rebuilt
            ' data on the clipboard.
            If wNumFiles = 2 Then
                wDir = ""
            Else
                wDir = .CurrentPath
            End If
            .Dispose()
        End With
        'キャンセルなら行先なしで終了
        If wNumFiles = 2 Then Exit Sub
        ' A drive root such as "D:\" is used whole; otherwise only the last folder name is used,
        ' so "D:\work\src" gives "src".
        If wDir.Length = 3 Then
            clipData = wDir + wStr2 + wDir + clipData
        Else
            wInt = wDir.LastIndexOf(NorveRaFormat.DirectorySeparator)
            clipData = wDir + wStr2 + wDir.Substring(wInt + 1) + clipData
        End If
        ' The header is "Dir31", 10 characters of HeaderBuffer and 245 spaces. Then comes an
        ' 8-hex-digit length of the string it precedes, so 300 characters give "0000012C".
        clipData = "Dir31" & NorveRaFormat.HeaderBuffer.ToString.Substring(11, 10) & New String(" ", 245) & clipData
        wInt = clipData.Length
        clipData = wInt.ToString("X8") & clipData

        Try
            Dim oData As New DataObject("clipD001", clipData)
            Clipboard.SetDataObject(oData, True)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        If wNumFiles = 0 Then
            TreeExporter.LastExitCode = TreeSearchEngine.ActivePageIndex
            PasteClipboardData()
        End If

        Exit Sub

ProcEnd:
        Utilities.ShowError("貼り付けるデータが不正です。")

    End Sub

    Private Function NormalizeDirectory(ByVal chipInfo As String) As String
        ' Returns "" unless the text starts with a drive letter, colon and backslash, or is a
        ' rooted path of a system without drive letters, and FileInfo accepts it; otherwise
        ' returns the full path.
        If chipInfo.Length > 2 AndAlso chipInfo.Substring(1, 2) = ":\" OrElse Utilities.IsRootedWithoutDrive(chipInfo) Then
        Else
            Return ""
        End If
        Dim dirInfo As IO.FileInfo
        Dim fcnt As Integer = 0
        Try
            dirInfo = New IO.FileInfo(chipInfo)
        Catch
            fcnt = -1

        End Try
        If fcnt = -1 Then
            Return ""

        End If
        Return dirInfo.FullName

    End Function

    '**********************************************************************
    '*  総称           : ビューリスト符号の作成
    '*  メソッド名    : ビューリスト符号の作成
    '　機能           : 選択項目からビューリスト符号を作り、出力先へ渡す
    '　引数           :(I/ )mode:0=子階層を含む
    '                  :(I/ )sendMode:0=クリップボード 1=共有メモリ 2=内部保持
    '*  戻り           :   出力した文字数 0は失敗
    '*********************************************************************
    Public Function BuildClipboardText(ByVal mode As Integer, ByVal sendMode As Integer) As Integer
        Dim selCount As Integer
        Dim firstCount As Integer
        Dim wLen As Integer
        Dim moveState As Integer = GetMoveState(selCount, firstCount)
        Dim retLen As Integer
        Dim wPos As Integer
        Dim wRet As Integer
        Dim oData As DataObject
        Dim wOffset As Integer
        Dim wText As String
        Dim wPath As String
        Dim wNode As TreeNode
        Dim wIdx As Integer
        Dim wStart As Integer
        Dim wLast As Integer
        Dim sb As System.Text.StringBuilder
        Dim wTotal As Integer

        ' A move state of 7 or more copies nothing and returns 0.
        If moveState >= 7 Then
            retLen = 0
        Else
            ' State 2 takes the offset from the first selected list item; the other states take it
            ' from the selected tree node.
            If moveState = 2 Then
                wOffset = DirectCast(TreeSearchEngine.ItemList.SelectedItems(0).Tag, Integer)
            Else
                wOffset = DirectCast(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index
            End If
            wNode = FindNodeByOffset(wOffset)
            wPath = BuildNodePath(wNode, False)
            wPos = 0
            ' For nodes other than the root, the name is copied from after its last directory
            ' separator.
            If wNode IsNot FolderTree2.Nodes(0) Then
                If wNode.Text.IndexOf(NorveRaFormat.DirectorySeparator) <> -1 Then
                    wPos = wNode.Text.LastIndexOf(NorveRaFormat.DirectorySeparator) + 1
                End If
            End If
            wText = wPath & NorveRaFormat.SeparatorChar & NorveRaFormat.DashMarkerChar
            If moveState <= 2 Then
                '単一項目
                If mode = 0 Then
                    ' Mode 0 measures the entry with all its children. Mode 1 takes only the
                    ' entry, up to and including the next separator after offset + 3.
                    wRet = NorveRaFormat.ComputeNodeOffset(wNode, wOffset, wLen, -1)
                Else
                    wLen = NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, wOffset + 3) - wOffset + 1
                End If
                ' Example: offset 100 with the separator at 120 gives a length of 21. With wPos 0
                ' this takes the character at 101, then 19 characters from 102 to 120.
                wText = wText & NorveRaFormat.DataText.Substring(wOffset + 1, 1) & NorveRaFormat.DataText.Substring(wOffset + 2 + wPos, wLen - 2 - wPos)
            Else
                '複数項目
                NorveRaFormat.ComputeRangeMarker()
                wText = wText & TreeExporter.WildcardChar & wNode.Text.Substring(wPos) & NorveRaFormat.SeparatorChar
                sb = New System.Text.StringBuilder()
                wStart = 0
                wLast = -1
                With TreeSearchEngine.ItemList
                    For wIdx = 0 To selCount - 1
                        wPos = .SelectedIndices(wIdx)
                        ' wLast is the start of the entry about to be appended, so after the loop
                        ' it points at the last entry's first character.
                        wLast = sb.Length
                        wOffset = DirectCast(.Items(wPos).Tag, Integer)
                        ' In mode 0, only items before firstCount take their children; later items
                        ' are copied as single entries.
                        If wPos < firstCount AndAlso mode = 0 Then
                            wNode = FindNodeByOffset(wOffset)
                            wRet = NorveRaFormat.ComputeNodeOffset(wNode, wOffset, wLen, -1)
                            sb.Append(NorveRaFormat.DataText.Substring(wOffset, wLen))
                        Else
                            sb.Append(NorveRaFormat.DataText.Substring(wOffset, NorveRaFormat.DataText.IndexOf(NorveRaFormat.SeparatorChar, wOffset + 3) - wOffset + 1))
                        End If
                    Next
                    ' A single entry gets the dash marker. Otherwise the first and last entries'
                    ' leading characters become the open and close markers.
                    If wStart = wLast Then
                        sb(wStart) = NorveRaFormat.DashMarkerChar
                    Else
                        sb(wStart) = NorveRaFormat.OpenMarkerChar
                        sb(wLast) = NorveRaFormat.CloseMarkerChar
                    End If
                    wText &= sb.ToString()
                End With
            End If
            ' Send mode 2 keeps the bare text, with no header or length prefix.
            If sendMode = 2 Then
                TreeExporter.OutputText = wText
                retLen = wText.Length
            Else
                'ビューリスト貼付可能なデータ作成
                wText = "Dir31" & NorveRaFormat.HeaderBuffer.ToString.Substring(1, 10) & New String(" ", 245) & wText
                wTotal = wText.Length
                wText = wTotal.ToString("X8") & wText
                If sendMode = 1 Then
                    retLen = WriteSharedMemory(wText)
                Else
                    Try
                        oData = New DataObject("clipD001", wText)
                        Clipboard.SetDataObject(oData, True)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                        Return 0
                    End Try
                    retLen = wText.Length
                End If
            End If
        End If
        Return retLen
    End Function

    '**********************************************************************
    '*  総称           : 共有メモリへの書き込み
    '*  メソッド名    : 共有メモリへの書き込み
    '　機能           : 文字列を共有メモリに書き込む
    '　引数           :(I/ )sendStr:書き込む文字列
    '*  戻り           :   書き込んだ文字数 0は失敗
    '*********************************************************************
    Public Function WriteSharedMemory(ByRef sendStr As String) As Integer
        Dim wChars() As Char
        Dim bufPtr As IntPtr
        Dim mapName As WindowApi.TextBuffer
        mapName.Text = "mappD001"
        ' Only one mapping is kept at a time; a nonzero handle means the reader has not yet sent
        ' WParam 200 to release it.
        If _layoutColumn <> 0 Then
            Return 0
        End If
        ' The size is a 4-byte length plus two bytes per character. Example: 300 characters need
        ' 604 bytes, with 600 stored in the prefix.
        _layoutColumn = WindowApi.CreateFileMapping(-1, 0, 4, 0, sendStr.Length * 2 + 4, mapName)
        If _layoutColumn = 0 Then
            Return 0
        End If
        '既に存在する場合
        If WindowApi.GetLastError() = 183 Then
            WindowApi.CloseHandle(_layoutColumn)
            _layoutColumn = 0
            Return 0
        End If
        bufPtr = WindowApi.MapViewOfFile(_layoutColumn, 6, 0, 0, 0)
        If bufPtr.ToInt32 = 0 Then
            WindowApi.CloseHandle(_layoutColumn)
            _layoutColumn = 0
            Return 0
        End If
        wChars = sendStr.ToCharArray()
        _layoutDepth = wChars.Length * 2
        Marshal.WriteInt32(bufPtr, _layoutDepth)
        Marshal.Copy(wChars, 0, New IntPtr(bufPtr.ToInt32 + 4), wChars.Length)
        ' Only the view is unmapped; the handle stays in _layoutColumn so the mapping lives on
        ' until the release message.
        WindowApi.UnmapViewOfFile(bufPtr)
        Return sendStr.Length
    End Function

    Private Sub OnRefreshClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewRefreshMenuItem.Click
        ' The dropped .drb file is the one opened and merged into the tree.
        _selectedPath = _dropFilePath
        BeginBusy(0)
    End Sub

    '並び替えの切り換え
    Private Sub OnSortMenuClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FontItem.Click, ColorItem.Click, LineItem.Click, BoldItem.Click, ItalicItem.Click, UnderlineItem.Click, ImageItem.Click, TableItem.Click, LinkItem.Click, CommentItem.Click
        Dim wInt As Integer
        Dim wstr As String

        ' The Tag must be a numeric string, or Integer.Parse throws.
        wstr = DirectCast(CType(sender, ToolStripMenuItem).Tag, String)
        wInt = Integer.Parse(wstr)
        ' Both keys are cleared before the Select, so an unknown tag leaves them at 0 and no
        ' rebuild runs.
        TreeExporter.NameKeyMode = 0
        TreeExporter.SortKeyMode = 0
        ' Tags 0-2 set the name and sort keys together to 1-3. Tags 3-5 set only the name key, 6-8
        ' only the sort key, and 9 sets sort key 4.
        Select Case wInt
            Case 0
                TreeExporter.NameKeyMode = 1
                TreeExporter.SortKeyMode = 1
            Case 1
                TreeExporter.NameKeyMode = 2
                TreeExporter.SortKeyMode = 2
            Case 2
                TreeExporter.NameKeyMode = 3
                TreeExporter.SortKeyMode = 3

            Case 3
                TreeExporter.NameKeyMode = 1
            Case 4
                TreeExporter.NameKeyMode = 2
            Case 5
                TreeExporter.NameKeyMode = 3

            Case 6
                TreeExporter.SortKeyMode = 1
            Case 7
                TreeExporter.SortKeyMode = 2
            Case 8
                TreeExporter.SortKeyMode = 3

            Case 9
                TreeExporter.SortKeyMode = 4

            Case Else
                Exit Sub
        End Select
        ' Merge and sort modes are cleared so only the key modes steer the rebuild.
        TreeExporter.MergeMode = 0
        TreeExporter.SortMode = 0
        TreeExporter.SourceOrder = 0
        TreeExporter.LastExitCode = TreeSearchEngine.ActivePageIndex
        Call BeginBusy(2)

    End Sub

    '**********************************************************************
    '*  総称           : ユーザー定義書式の設定結果を返してやる
    '* メソッド名    : ユーザー定義書式の設定結果を返してやる
    '* 機能           : 引数で渡されたものを(I/O)
    　'                : 　他方は更新する
    '* 備考           : 戻り値 0:キャンセル
    '*********************************************************************
    Private Function ShowEditDialog(ByRef iName As String, ByVal titleName As String,
                                    ByVal initPath As String, ByVal initTit As String,
                                    ByVal initNam As String, ByRef vliMode As Integer,
                                    ByRef dgStat As Integer, ByRef pNameChg As Integer,
                                    ByRef sMsg As String) As Integer

        'ダイアログ設定
        Dim dlg As New MergeDialog()

        With dlg

            .TopMost = Me.TopMost
            pNameChg = 0
            '-----------共通項目-----------
            'ダイアログ第一引数
            If dgStat <> 0 Then
                '変更用ダイアログ

                .LimitToFolderCheck.Text = sMsg

                ' A dgStat below 0 locks the first check box, and -2 also ticks it. A dgStat of 0
                ' hides both check boxes.
                If dgStat <= -1 Then
                    '第一項目は編集不可
                    .LimitToFolderCheck.Enabled = False
                    If dgStat = -2 Then
                        .LimitToFolderCheck.Checked = True
                    End If

                End If
            Else
                .LimitToFolderCheck.Visible = False
                .SwapAndAddCheck.Visible = False
            End If
            ._mergeMode = vliMode

            ' TextMode is reset on every call, so the combo always opens on index 0.
            TreeExporter.TextMode = 0

            .DescriptionMergeCombo.SelectedIndex = TreeExporter.TextMode

            .HeaderLabel.Text = iName
            .SecondInfoLabel.Text = titleName
            .DescriptionInfoLabel.Text = initPath
            .FirstDataTextBox.Text = initTit
            .FirstDataTextBox.SelectionStart = initTit.Length
            .SecondDataTextBox.Text = initNam
            .SecondDataTextBox.SelectionStart = initNam.Length

            .NewPrefixTextBox.Text = TreeExporter.PendingText
            .AddedPrefixTextBox.Text = TreeExporter.DescriptionJoiner
            .SeparatorTextBox.Text = TreeExporter.AddLabel

            'ダイアログ起動
            .ShowDialog()


            '結果返却
            ShowEditDialog = CInt(.Tag)


            ' The dialog leaves its button number in Tag, and an unset Tag gives 0 through CInt,
            ' which counts as cancel. Texts and check boxes are read back only for results above
            ' 0.
            If ShowEditDialog > 0 Then

                TreeExporter.PendingText = .NewPrefixTextBox.Text.Trim
                TreeExporter.DescriptionJoiner = .AddedPrefixTextBox.Text.Trim
                TreeExporter.AddLabel = .SeparatorTextBox.Text.Trim

                ' A dgStat of 1 drops to 0 when the box was unticked; other values are returned
                ' unchanged.
                If (dgStat = 1 AndAlso .LimitToFolderCheck.Checked = False) Then
                    dgStat = 0
                End If

                If .SwapAndAddCheck.Checked = True Then
                    pNameChg = 1
                End If


                TreeExporter.TextMode = .DescriptionMergeCombo.SelectedIndex


            End If

            .Dispose()

        End With

        Application.DoEvents()

        'キャンセルボタンの場合
        If ShowEditDialog = 0 Then
            Return 0
        End If


        ' Result 1 only sets vliMode and keeps the current merge and sort modes. Result 8 also
        ' replaces the TextMode chosen in the combo with 3.
        Select Case ShowEditDialog
            Case 1
                vliMode = 1
            Case 2
                TreeExporter.MergeMode = 0
                TreeExporter.SortMode = 0
            Case 3
                TreeExporter.MergeMode = 1
                TreeExporter.SortMode = 1
            Case 4
                TreeExporter.MergeMode = 2
                TreeExporter.SortMode = 1

            Case 5
                TreeExporter.MergeMode = 2
                TreeExporter.SortMode = 2
            Case 6
                TreeExporter.MergeMode = 3
                TreeExporter.SortMode = 3
            Case 7
                TreeExporter.MergeMode = 2
                TreeExporter.SortMode = 3
            Case 8
                TreeExporter.MergeMode = 2
                TreeExporter.SortMode = 4
                TreeExporter.TextMode = 3
            Case Else
                Return 0


        End Select

        TreeExporter.NameKeyMode = 0
        TreeExporter.SortKeyMode = 0
        TreeExporter.SourceOrder = 0

        ' An empty text gives the bare terminator; otherwise the prefix is terminator, text and
        ' CRLF. These prefixes are rebuilt for every accepted result, including 1.
        If TreeExporter.PendingText.Length = 0 Then
            TreeExporter.ItemPrefix = CStr(NorveRaFormat.TerminatorChar)
        Else
            TreeExporter.ItemPrefix = NorveRaFormat.TerminatorChar & TreeExporter.PendingText & vbCrLf
        End If

        If TreeExporter.DescriptionJoiner.Length = 0 Then
            TreeExporter.BranchPrefix = CStr(NorveRaFormat.TerminatorChar)
        Else
            TreeExporter.BranchPrefix = NorveRaFormat.TerminatorChar & TreeExporter.DescriptionJoiner & vbCrLf
        End If

        If TreeExporter.AddLabel.Length = 0 Then
            TreeExporter.BranchSuffix = ""
        Else
            TreeExporter.BranchSuffix = vbCrLf & TreeExporter.AddLabel & vbCrLf
        End If


    End Function
    Private Sub BeginBusy(ByVal mode As Integer)

        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        RunMerge(mode)


    End Sub

End Class
