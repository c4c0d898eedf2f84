Partial Public Class MainForm
    Inherits Form

    'タブページのコンテキストメニューを開く前に、サブメニューとチェック状態を設定する
    Private Sub OnContextMenuOpening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim i, hwnd As Integer
        Dim item As ToolStripMenuItem
        Dim windows As New ArrayList
        Dim active As Control = GetActiveControl()
        Dim source As String = "項目名の検索(&S)"
        Dim page As Integer = TreeSearchEngine.ActivePageIndex

        'タブページ(&T)：Tag はタブの番号
        _arrangeMenu.Items.Clear()
        For i = 0 To MainTabs.TabPages.Count - 1
            item = New ToolStripMenuItem(MainTabs.TabPages(i).Text, Nothing, AddressOf SelectTabFromMenu)
            item.Tag = i
            item.Checked = (i = MainTabs.SelectedIndex)
            _arrangeMenu.Items.Add(item)
        Next

        'ウィンドウ(&W)：自分以外のウィンドウ。Tag はウィンドウハンドル
        _contextMenuC.Items.Clear()
        WindowApi.CollectWindows(windows)
        For i = 0 To windows.Count \ 3 - 1
            hwnd = CInt(windows(i * 3 + 1))
            If CInt(windows(i * 3 + 2)) >= 0 AndAlso CInt(windows(i * 3 + 2)) <= 4 AndAlso hwnd <> Me.Handle.ToInt32 Then
                item = New ToolStripMenuItem(CStr(windows(i * 3)), Nothing, AddressOf ShowTabContextMenu2)
                item.Tag = hwnd
                _contextMenuC.Items.Add(item)
            End If
        Next
        _contextMenuA.Items(1).Enabled = (_contextMenuC.Items.Count > 0)

        '選択文字列の検索：SearchWeb はキャプションの先頭文字 (選/ノ/項) で検索語の取得元を選ぶ
        _contextMenuA.Items(4).Enabled = (active Is TreeSearchEngine.ItemList AndAlso TreeSearchEngine.ItemList.SelectedItems.Count > 0)
        If TypeOf active Is TextBox Then
            source = "選択文字列の検索(&S)"
            _contextMenuA.Items(4).Enabled = (DirectCast(active, TextBox).SelectionLength > 0)
        ElseIf active Is TreeSearchEngine.FolderTree Then
            source = "ノード名の検索(&S)"
            _contextMenuA.Items(4).Enabled = (TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing)
        End If
        _contextMenuA.Items(4).Text = source
        _contextMenuF.Tag = source

        '現在のページの設定(&P)：リストページのみ
        _contextMenuA.Items(6).Enabled = (page < 3)
        If page < 3 Then
            DirectCast(_contextMenuE.Items(0), ToolStripMenuItem).Checked = (TreeSearchEngine.ViewState.SideSplitter.BackColor = Color.Blue)
            DirectCast(_contextMenuE.Items(1), ToolStripMenuItem).Checked = ((_tabFlags(page) And 1) = 1)
            DirectCast(_contextMenuE.Items(2), ToolStripMenuItem).Checked = ((_tabFlags(page) And 2) = 2)
        End If

        'バーの表示/非表示(&B) はメインメニューと同じチェック状態
        DirectCast(_contextMenuG.Items(0), ToolStripMenuItem).Checked = ((_viewMode And 1) = 1)
        DirectCast(_contextMenuG.Items(1), ToolStripMenuItem).Checked = ((_viewMode And 2) = 2)
        DirectCast(_contextMenuG.Items(2), ToolStripMenuItem).Checked = ((_viewMode And 4) = 4)
        DirectCast(_contextMenuG.Items(3), ToolStripMenuItem).Checked = ((_detailPaneFlag And 1) = 1)
        DirectCast(_contextMenuA.Items(8), ToolStripMenuItem).Checked = Me.TopMost
        DirectCast(_contextMenuA.Items(9), ToolStripMenuItem).Checked = Not MainMenu.Visible
    End Sub

End Class
