Partial Public Class MainForm
    Inherits Form

    '項目を登録する（ページ毎の20スロットのリングバッファ、FindEntryが読み出す）
    '   path:パス名
    '   selStart,selLength:3番目と4番目の整数（FindEntryの戻り値と添え字）
    '   page:ページ
    '   first,second:1番目と2番目の整数
    Private Sub InsertEntry(ByVal path As String, ByVal selStart As Integer, ByVal selLength As Integer, ByVal page As Integer, ByVal first As Integer, ByVal second As Integer)
        Dim stateIndex As Integer = page * 2
        Dim slot As Integer = -1
        Dim pos As Integer
        ' -2 marks a locked page: nothing is recorded.
        If _historyA(stateIndex) = -2 Then
            Return
        End If
        ' A path already recorded keeps its slot; the search runs newest first like FindEntry.
        If _historyA(stateIndex) >= 0 Then
            For ic As Integer = 0 To _historyA(stateIndex + 1) - 1
                pos = (_historyA(stateIndex) - ic + 20) Mod 20
                If _historyNames(page * 20 + pos) = path Then
                    slot = pos
                    Exit For
                End If
            Next
        End If
        ' Otherwise the slot after the newest one is taken (19 wraps to 0, -1 gives 0), and the
        ' count grows up to 20.
        If slot = -1 Then
            slot = (_historyA(stateIndex) + 1) Mod 20
            _historyA(stateIndex) = slot
            If _historyA(stateIndex + 1) < 20 Then
                _historyA(stateIndex + 1) += 1
            End If
            _historyNames(page * 20 + slot) = path
        End If
        _cellValues(page * 80 + slot * 4) = first
        _cellValues(page * 80 + slot * 4 + 1) = second
        _cellValues(page * 80 + slot * 4 + 2) = selStart
        _cellValues(page * 80 + slot * 4 + 3) = selLength
    End Sub

    'ノードを離れる時のリストの選択位置とカーソル種別を登録する
    '   path:パス名
    '   page:ページ
    '   listIndex:リストビューの選択位置（FillListViewが再選択する）
    '   cursorKind:カーソル種別 1,2:テキストボックス 4:リストビュー -1:なし
    Private Sub AddEntry(ByVal path As String, ByVal page As Integer, ByVal listIndex As Integer, ByVal cursorKind As Integer)
        InsertEntry(path, listIndex, cursorKind, page, -2, -1)
    End Sub

    '履歴の初期化
    '   mask:対象ページ 1:1ページ 2:2ページ 4:3ページ
    '   value:最新スロット（-1:空 -2:再現機能無効）
    '   flags:ページのクリック動作フラグ（_tabFlags）
    Private Sub SetSlotState(ByVal mask As Integer, ByVal value As Integer, ByVal flags As Integer)
        For page As Integer = 0 To 2
            If (mask And (1 << page)) <> 0 Then
                _historyA(page * 2) = value
                _historyA(page * 2 + 1) = 0
                For i As Integer = 0 To 19
                    _historyNames(page * 20 + i) = ""
                Next
                Array.Clear(_cellValues, page * 80, 80)
                _tabFlags(page) = flags
            End If
        Next
    End Sub

    'ウィンドウの位置と大きさを設定する
    '   location,size:保存された位置と大きさ（空または画面外なら既定のまま）
    '   mode:0:起動時 1:ファイルを開いた時
    Private Sub ApplyWindowBounds(ByVal location As Point, ByVal size As Size, ByVal mode As Integer)
        ' The maximized flag is read first: resizing a normal window resets DirtyCount to 0.
        Dim maximized As Boolean = (Utilities.DirtyCount = 1)
        WindowState = FormWindowState.Normal
        If size.Width > 0 AndAlso size.Height > 0 AndAlso Screen.AllScreens.Any(Function(s) s.WorkingArea.IntersectsWith(New Rectangle(location, size))) Then
            Bounds = New Rectangle(location, size)
        End If
        If maximized Then
            WindowState = FormWindowState.Maximized
        End If
    End Sub

    'ファイルのウィンドウの位置と大きさ、選択ページを読み込む（BuildPositionTextの逆）
    '   section3:"2" & "0006" & X,Y,幅,高さ,最大化,選択ページ（各16進8桁）
    Private Sub ValidateDisplayText(ByVal section3 As String)
        Dim values(5) As Integer
        If section3.Length < 53 OrElse Not section3.StartsWith("20006") Then
            Return
        End If
        For i As Integer = 0 To 5
            If Not Integer.TryParse(section3.Substring(5 + i * 8, 8), System.Globalization.NumberStyles.AllowHexSpecifier, Nothing, values(i)) Then
                Return
            End If
        Next
        Utilities.WindowLocation = New Point(values(0), values(1))
        Utilities.WindowSize = New Size(values(2), values(3))
        Utilities.DirtyCount = values(4)
        Utilities.ShowHidden = values(5)
        ApplyWindowBounds(Utilities.WindowLocation, Utilities.WindowSize, 1)
    End Sub

End Class
