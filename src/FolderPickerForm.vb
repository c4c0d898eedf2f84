' Lists the logical drives, the current directory when it can be read, and each special folder
' that resolves to a non-empty path in one combo box, and records a two-character code per item in
' folderCodes in the same order. FillFolderList builds the items and codes together at load, and
' Button_Click and FolderComboBox_SelectedIndexChanged both turn the selected index back into a
' path or a drive letter using that shared layout. Indices below driveCount are drives or the
' current directory; higher indices are special folders whose two-digit code is parsed back into
' Environment.SpecialFolder. Closing leaves Me.Tag as the clicked button's Tag and sets
' SelectedFolder whenever an item is selected.
Partial Public Class FolderPickerForm
    '追加/終了ステータスコードの設定
    '  1 フォルダの追加が行われた
    '  2 エクスプローラでフォルダを選択、戻す
    '  3 ダイアログがキャンセルされた
    Public DefaultDrive As String = "C"         'Systemディレクトリ確認用のドライブ文字
    Public SelectedFolder As String = ""        'データソース設定先のフォルダ名称 
    Private folderCodes As String = ""          '場所パスデータリスト
    ''' <summary>
    ''' After loading, this is also the index of the first special folder item, because the current
    ''' directory item adds one to it.
    ''' </summary>
    Private driveCount As Integer = 0           '論理ドライブとカレントディレクトリの項目数
    Private currentDirectory As String = ""     'カレントディレクトリのパス

    'フォームが閉じれられた時の設定を述べる
    '[Me.Tag=3]
    '   キャンセルボタン
    '   空のコンボボックス
    'Me.Tag<>3
    '   追加ボタンによって、アクティブ・フォルダー名称が定まる
    Private Sub FolderPickerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starting at 3 means a close without any button click reads as a cancel.
        Me.Tag = 3
        Me.AddButton.Tag = 1
        Me.ExplorerButton.Tag = 2
        Me.DismissButton.Tag = 3
        ' This must run before SelectedIndex is set below, because that assignment raises
        ' SelectedIndexChanged, which reads folderCodes and driveCount.
        Call FillFolderList()

        If Me.FolderComboBox.Items.Count = 0 Then
            Me.AddButton.Enabled = False
            Me.ExplorerButton.Enabled = False
            Me.DismissButton.Select()
        Else
            Me.FolderComboBox.SelectedIndex = 0
            Me.FolderComboBox.Select()
            Me.FolderComboBox.DroppedDown = True
        End If
    End Sub
    '追加・エクスプローラ・キャンセル
    '[追加]
    '   選択値によりデータソース設定先またはアクティブなフォルダが定まる。
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click, _
         ExplorerButton.Click, DismissButton.Click
        Dim i As Integer = Me.FolderComboBox.SelectedIndex

        ' With nothing selected, any of the three buttons closes as a cancel.
        If i = -1 Then
            Me.Tag = Me.DismissButton.Tag
            Me.Close()
        ElseIf i < driveCount Then
            ' The current directory item exists only when the path was non-empty, and it is always
            ' the last index of the driveCount block.
            If currentDirectory.Length >= 1 AndAlso i = driveCount - 1 Then
                SelectedFolder = currentDirectory
            Else
                ' A drive entry returns its root as listed, such as "C:\" or "/".
                SelectedFolder = Environment.GetLogicalDrives()(i)
            End If
            Me.Tag = CType(sender, Button).Tag
            Me.Close()
        Else
            ' For example, with three drives plus the current directory, driveCount is 4. Index 4
            ' reads folderCodes.Substring(8, 2), giving "05" when the first special folder
            ' resolved.
            i = Integer.Parse(folderCodes.Substring(i * 2, 2))
            SelectedFolder = Environment.GetFolderPath(CType(i, Environment.SpecialFolder))

            Me.Tag = CType(sender, Button).Tag
            Me.Close()
        End If
    End Sub
    '配列の数と種類を確定する
    Private Sub FillFolderList()
        Dim s() As String
        Dim i As Integer, k As Integer, str As String, item As String
        ' Each entry starts with exactly two digits for the SpecialFolder value, because the code
        ' below reads only Substring(0, 2).
        Dim specialFolders() As String = New String(17) {}
        specialFolders(0) = "05[ ユーザー名\マイドキュメント ]"
        specialFolders(1) = "16[ ユーザー名\デスクトップ ]"
        specialFolders(2) = "02[ ユーザー名\スタート メニュー\プログラム ]"
        specialFolders(3) = "06[ ユーザー名\お気に入り ]"
        specialFolders(4) = "07[ ユーザー名\スタート メニュー\スタート アップ ]"
        specialFolders(5) = "08[ ユーザー名\最近使用したファイル ]"
        specialFolders(6) = "09[ ユーザー名\送る ]"
        specialFolders(7) = "11[ ユーザー名\スタート メニュー ]"
        specialFolders(8) = "21[ ユーザー名\テンプレート ]"
        specialFolders(9) = "26[ ユーザー名\Application Data ]"
        specialFolders(10) = "28[ ユーザー名\Local Settings\Application Data ]"
        specialFolders(11) = "32[ ユーザー名\Local Settings\Temporary Internet Files(一時インターネット ファイル) ]"
        specialFolders(12) = "33[ ユーザー名\Cookies ]"
        specialFolders(13) = "34[ ユーザー名\Local Settings\History(インターネットの履歴) ]"
        specialFolders(14) = "35[ すべてのユーザー\Application Data ]"
        specialFolders(15) = "37[ System ディレクトリ ]"
        specialFolders(16) = "38[ プログラム ファイル ディレクトリ ]"
        specialFolders(17) = "43[ プログラム ファイル ディレクトリ\Common Files ]"

        With Me.FolderComboBox
            .Items.Clear()
            '論理ドライブ
            s = Environment.GetLogicalDrives()
            For Each str In s
                .Items.Add("[ " & str & "]")
                ' Every listed item appends exactly two characters, so item i's code is
                ' folderCodes.Substring(i * 2, 2); drive "C:\" stores "C:" and the root "/"
                ' stores "/ ".
                Me.folderCodes &= str.PadRight(2).Substring(0, 2)
            Next
            driveCount = s.Length
            'カレントディレクトリ
            Try
                currentDirectory = Environment.CurrentDirectory
            Catch ex As Exception
                currentDirectory = ""
            End Try
            If currentDirectory.Length >= 1 Then
                .Items.Add("[ カレントディレクトリ ]")
                ' Only the first character of this code is used, as the drive letter in
                ' SelectedIndexChanged.
                folderCodes &= currentDirectory.PadRight(2).Substring(0, 2)
                driveCount += 1
            End If
            '特殊フォルダー
            For i = 0 To specialFolders.Length - 1
                item = specialFolders(i)
                k = Integer.Parse(item.Substring(0, 2))
                str = Environment.GetFolderPath(CType(k, Environment.SpecialFolder))
                ' Unresolved folders are skipped for both the item and its code, which keeps the
                ' two lists in step.
                If str.Length > 0 Then
                    .Items.Add(item.Substring(2))
                    Me.folderCodes &= item.Substring(0, 2)
                End If
            Next
        End With
    End Sub
    '追加ボタンの有効/無効設定
    Private Sub FolderComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderComboBox.SelectedIndexChanged
        Dim i As Integer
        Dim str As String = "C"

        i = Me.FolderComboBox.SelectedIndex
        '空のリストまたはフォルダが選択されていない時(不定)
        If Me.folderCodes.Length = 0 OrElse i = -1 Then
            Me.AddButton.Enabled = False
            Me.ExplorerButton.Enabled = False
            Exit Sub
        End If
        'Systemディレクトリ確認用データがない時
        If Me.DefaultDrive.Length = 0 Then
            Me.AddButton.Enabled = True
            Me.ExplorerButton.Enabled = True
            Exit Sub
        End If

        If i < driveCount Then
            ' For a drive stored as "C:", or a current directory such as "D:\work", this gives "C"
            ' or "D".
            str = folderCodes.Substring(i * 2, 1).ToUpper
        Else
            i = Integer.Parse(folderCodes.Substring(i * 2, 2))
            ' The path's first character stands for its drive letter. For example,
            ' "C:\Windows\System32" gives "C".
            str = CStr(Environment.GetFolderPath(CType(i, Environment.SpecialFolder))(0))
            str = str.ToUpper
        End If
        ' The letter is upper-cased, so only an upper-case DefaultDrive can match. Explorer stays
        ' enabled on any drive.
        Me.AddButton.Enabled = (Me.DefaultDrive = str)
        Me.ExplorerButton.Enabled = True
    End Sub

End Class
