' Lets the user choose a new root folder in one of two ways: on the first tab by picking an
' ancestor of the current path and optionally another drive letter, or on the second tab by typing
' or browsing to an absolute path. LoadPath must be called before the form is shown, because it
' fills both combo boxes and the text box and records SelectedPath and LastDriveIndex.
' OkButton_Click reports the outcome through SelectedPath, ResultIndex and LastDriveIndex.
' ResetButton_Click rebuilds the form from SelectedPath.
Imports System.IO
''' <summary>
''' [変更するフォルダ]ダイアログの処理
''' </summary>
''' <remarks></remarks>
Public Class RootPathDialog
    ''' <summary>保持するパス</summary>
    Public SelectedPath As String
    ''' <summary>現在設定されているルートノードパス タブインデックス</summary>
    Public ResultIndex As Integer
    ''' <summary>現在設定されているルートノードドライブ コンボボックスインデックス</summary>
    Public LastDriveIndex As Integer
    ''' <summary>
    ''' ダイアログを開く際の初期処理
    ''' </summary>
    ''' <param name="sPath">現在設定されているルートノードパス</param>
    Public Sub LoadPath(ByVal sPath As String)
        Dim sPathw As String
        SelectedPath = sPath
        'パスからコンボボックスの情報を作る
        ' The items start at the first separator: after "C:" on Windows, at once for a Unix root.
        Dim s_a As String = sPath.Substring(sPath.IndexOf(NorveRaFormat.DirectorySeparator))
        sPathw = s_a
        With Me.FolderCombo
            .Items.Clear()
            ' Item 0 is the full path and each later item is one level shallower, e.g. "C:\a\b"
            ' gives "\a\b", "\a", "\". Cutting "\a" at its last separator leaves "", which becomes
            ' the root item before the loop ends.
            Do While sPathw.Length > 0
                .Items.Add(sPathw)
                If sPathw = NorveRaFormat.DirectorySeparator Then
                    'ルートに達するまで項目に追加する
                    Exit Do
                End If
                sPathw = sPathw.Substring(0, sPathw.LastIndexOf(NorveRaFormat.DirectorySeparator))
                If sPathw.Length = 0 Then
                    sPathw = NorveRaFormat.DirectorySeparator
                End If
            Loop
            .SelectedIndex = 0
        End With
        'ドライブのコンボボックスを初期化する
        With Me.DriveCombo
            .Items.Clear()
            Dim ds As String() = Environment.GetLogicalDrives
            Dim driveIndex As Integer = -1
            Dim k As Integer
            ' Adds 26 items, A to Z, each three characters with the letter in the middle: "<X>"
            ' for a present drive and " X " otherwise. OkButton_Click relies on this layout.
            For k = Asc("A") To Asc("A") + 25
                Dim s As String = ChrW(k)
                Dim st As String = " " & s & " "
                Dim sw As String
                For Each sw In ds
                    If sw.Chars(0) = s Then
                        st = "<" & s & ">"
                        Exit For
                    End If
                Next
                .Items.Add(st)
                ' Only an upper-case drive letter matches an item. Otherwise driveIndex stays -1
                ' and no drive is selected.
                If driveIndex = -1 AndAlso s = sPath.Chars(0) Then
                    ' The item index is the letter's offset from A, e.g. "D:\x" gives 3.
                    driveIndex = k - Asc("A")
                End If
            Next
            .SelectedIndex = driveIndex
            LastDriveIndex = driveIndex
        End With
        Me.PathTextBox.Text = SelectedPath
        Me.PathTextBox.Select()
        Me.PathTextBox.SelectionStart = Me.PathTextBox.TextLength
        Me.PathTextBox.SelectionLength = 0
    End Sub
    Private Sub ResetButton_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles ResetButton.Click
        'もとに戻す
        Me.LoadPath(SelectedPath)
        If Me.TabControl.SelectedIndex = 0 Then
            Me.FolderCombo.Select()
        Else
            Me.PathTextBox.Select()
        End If
    End Sub
    Private Sub FolderCombo_SelectedIndexChanged(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles FolderCombo.SelectedIndexChanged
        'ツールチップの変更
        Me.ToolTip.SetToolTip(Me.FolderCombo, Me.FolderCombo.Items(Me.FolderCombo.SelectedIndex).ToString)
    End Sub
    Private Sub OkButton_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles OkButton.Click
        ' Tab 1 accepts a path rooted without a drive, or letter, colon and separator, e.g.
        ' "C:\x". "C:" and "C:x" are rejected.
        If Me.TabControl.SelectedIndex = 1 Then
            '1対1の変更である
            Dim st As String = Me.PathTextBox.Text
            'パスを検証する
            If Not Utilities.IsRootedWithoutDrive(st) AndAlso (st.Length <= 2 _
                OrElse Not Char.IsLetter(st.Chars(0)) _
                OrElse st.Chars(1) <> ":" _
                OrElse (st.Chars(2) <> NorveRaFormat.DirectorySeparator AndAlso st.Chars(2) <> Path.AltDirectorySeparatorChar)) _
                Then
                'パスが絶対パスでない、またはフォルダが指定されていない
                MsgBox("フォルダのパスは絶対パスを使用してください")
                Me.PathTextBox.Select()
                Exit Sub
            End If
            Dim di As DirectoryInfo
            ' The DirectoryInfo constructor throws on a malformed path, and that is reported here.
            Try
                di = New DirectoryInfo(st)
            Catch
                '不正なフォルダ
                MsgBox("フォルダのパスを構成する文字に不正があります")
                Me.PathTextBox.Select()
                Exit Sub
            End Try
            st = di.FullName
            Me.PathTextBox.Text = st
            ' FullName is cut to drop a trailing separator, e.g. "C:\a\" becomes "C:\a". A drive
            ' root such as "C:\" has only three characters, so it keeps its separator.
            If st.Chars(st.Length - 1) = NorveRaFormat.DirectorySeparator Then
                If st.Length >= 4 Then
                    st = st.Substring(0, st.Length - 1)
                    Me.PathTextBox.Text = st
                End If
            End If
            Me.DialogResult = DialogResult.OK
            ' A ResultIndex of -1 marks a directly entered path rather than a combo selection.
            Me.ResultIndex = -1
            Me.SelectedPath = st
            Me.Close()
        Else
            'ドライブは変更されたか?
            If Me.LastDriveIndex <> Me.DriveCombo.SelectedIndex Then
                ' From here on LastDriveIndex is a flag: 1 if the drive changed, 0 if not.
                Me.LastDriveIndex = 1
                ' Character 1 of the item is the drive letter, so "<D>" with "C:\a" gives "D:\a".
                Me.SelectedPath = Me.DriveCombo.Text.Chars(1) & Me.SelectedPath.Substring(1)
            Else
                Me.LastDriveIndex = 0
            End If
            ' The index is the chosen depth, where 0 keeps the full path.
            Me.ResultIndex = Me.FolderCombo.SelectedIndex
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
    Private Sub BrowseButton_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles BrowseButton.Click
        '参照...ボタン
        Dim s1 As String = Me.PathTextBox.Text
        Dim s2 As String = WindowApi.BrowseForFolder(Me.Handle, s1)
        ' An empty result leaves the typed path unchanged.
        If s2.Length > 0 Then
            Me.PathTextBox.Text = s2
        End If
        Me.PathTextBox.Select()
    End Sub
    Private Sub OnLoadEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The form opens on the path entry tab.
        Me.TabControl.SelectedIndex = 1
    End Sub

End Class
