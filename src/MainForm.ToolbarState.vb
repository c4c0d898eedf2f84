' Keeps the main form's tool buttons, menu items and status bar in step with the current page,
' focus and selection. It also turns a slow second click on a list item or tree node that is
' already selected into an edit. UpdateToolbarState does the main work in one pass and sets each
' control's Enabled from values computed earlier in the same pass. It then runs two small
' click-tracking state machines that share one stopwatch with the click, double-click and
' expand/collapse handlers below; those handlers only set counters and flags, and the next pass
' decides. The other members handle the style-mark split button, tool strip visibility, layout
' refresh on resize, the status label's click and overflow tooltip, and building outline text from
' the selected tree or list items.
Imports System.Runtime.InteropServices


Imports Microsoft.Win32
Imports IWshRuntimeLibrary


Partial Public Class MainForm
    Inherits Form

#Region "ツールボタン状態更新"
    ''' <summary>
    ''' タイマーに任せるボタン状態更新
    ''' </summary>
    Public Sub UpdateToolbarState()
        'コントロールの選択範囲状況（分類で呼び出される可能性があるので先行取得）
        Dim isListFocused As Boolean, isTreeActive As Boolean
        ' The sections run in a fixed order because later sections read Enabled values set earlier
        ' in the same pass. For example, ToolButton18 feeds available, which feeds ToolButton12,
        ' which in turn feeds the 12th-section menu items; moving a block above its source makes
        ' it read the previous pass's value.
        Dim itemCount As Integer, selectedIndex As Integer
        Dim available As Boolean, canOpen As Boolean, canSave As Boolean, isListActive As Boolean
        Dim canMoveUp As Boolean, canMoveDown As Boolean, isChildNode As Boolean
        Dim imeMode As Integer

        ' moveState is read only by the HTML button below, which is enabled when moveState is 6 or
        ' less and _layoutColumn is 0.
        Dim moveState As Integer = GetMoveState(itemCount, selectedIndex)

        '//////////////////////////////////////////////////////////////////////////////////////////
        '１．ツリー・リスト更新系　＝　フォルダツリー・リスト関連
        available = (TreeSearchEngine.ActivePageIndex < 3)

        ' Page indices 0 to 2 are tree/list pages and 3 and above are text pages, so these four
        ' buttons are off on any text page.
        ToolButton29.Enabled = available
        ToolButton30.Enabled = available
        ToolButton31.Enabled = available
        ToolButton32.Enabled = available
        If available = True Then
            ' Checked is refreshed only on tree/list pages; on a text page the button keeps
            ' whatever state it last had.
            ToolButton29.Checked = (TreeSearchEngine.ItemList.View = View.Details)         'リスト表示状況（詳細表示ならTrue）
        End If

        '２．Undo関連　＝　Undo・Redo
        ToolButton27.Enabled = (TreeExporter.NoteText.Length > 0)
        ' An empty NoteText disables the button. Otherwise NoteCount picks the label: 0 gives the
        ' undo wording with _backgroundImage, and any other count gives the redo wording with
        ' _overlayImage.
        If ToolButton27.Enabled = True Then
            If TreeExporter.NoteCount = 0 Then
                ToolButton27.ToolTipText = "ノードの変更を元に戻す"
                ToolButton27.Image = _backgroundImage
            Else
                ToolButton27.ToolTipText = "ノードの変更のやり直し"
                ToolButton27.Image = _overlayImage
            End If
        Else
            ToolButton27.ToolTipText = "ノードの変更を取り消す"
            ToolButton27.Image = _backgroundImage
        End If
        ' PasteItem copies the button's label, state and image, and adds the &Z mnemonic so the
        ' menu shows the same undo or redo choice.
        PasteItem.Text = ToolButton27.ToolTipText & "(&Z)"
        PasteItem.Enabled = ToolButton27.Enabled
        PasteItem.Image = ToolButton27.Image

        '３．フォルダツリー系　＝　フォルダノードと連係するもの（フォルダ移動系とフォルダ操作系）
        available = (TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.FolderTree.SelectedNode IsNot Nothing)

        ' All five need a tree/list page with a selected folder node. Sections 10 to 14 reuse
        ' ToolButton26, ToolButton28 and ToolButton24 as their sources, so this condition spreads
        ' to those menu items too.
        ToolButton28.Enabled = available        'フォルダ上へ
        ToolButton26.Enabled = available        'フォルダを下へ
        ToolButton25.Enabled = available        '新ノード作成
        ToolButton24.Enabled = available        'フォルダ作成
        ToolButton4.Enabled = available         'フォルダ名変更

        '４．ファイル変更・追加・移動関連　＝　フォルダ内ファイル
        canOpen = available
        ' canOpen starts from the folder-node condition above, and canSave covers text pages. The
        ' new-file button needs only one of the two.
        canSave = (TreeSearchEngine.ActivePageIndex >= 3)   'テキストページ用
        ToolButton1.Enabled = (canOpen OrElse canSave)     '新規ファイル作成

        If canOpen = True Then
            ' Open needs a non-empty input for the active SearchMethod. For example, method 1 with
            ' an empty IconCodeChars gives False, and any method other than 0, 1 or 2 always gives
            ' False.
            canOpen = ((TreeSearchEngine.SearchMethod = 0 AndAlso TreeSearchEngine.TextSearchInput.Length > 0) OrElse
                       (TreeSearchEngine.SearchMethod = 1 AndAlso TreeSearchEngine.IconCodeChars.Length > 0) OrElse
                       (TreeSearchEngine.SearchMethod = 2 AndAlso TreeSearchEngine.LikePatternInput.Length > 0))
        End If

        If canSave = True Then
            ' On a text page, opening is allowed only when SearchTarget is 5 and SearchPattern is
            ' non-empty.
            If TreeSearchEngine.SearchTarget <> 5 OrElse TreeSearchEngine.SearchPattern.Length = 0 Then
                canSave = False
            End If
        End If
        ToolButton2.Enabled = (canOpen OrElse canSave)  'ファイルを開く
        ' ToolButton3 deliberately mirrors the Open button, and section 13 mirrors both into menu
        ' items.
        ToolButton3.Enabled = ToolButton2.Enabled       '開く系統はすべて同じ

        '５．項目変更関連　＝　項目数更新（全般）
        ToolButton21.Enabled = True              '項目数更新

        '６．HTML変更関連　＝　HTML変更
        ToolButton9.Enabled = (moveState <= 6 AndAlso _layoutColumn = 0)  'HTML変更

        '７．Remove・Rename・Delete・Copy・Paste系（フォルダ内容変更系）
        ' フォルダ名 or リスト行（リスト変更系）
        If TreeSearchEngine.ActivePageIndex < 3 Then          'ノードとリストは一緒に扱わない
            ' On text pages both flags keep their default False, so the remove, rename, copy and
            ' paste controls that depend on them are disabled there.
            isTreeActive = (GetActiveControl() Is TreeSearchEngine.FolderTree)       'フォルダー側
            isListFocused = (GetActiveControl() Is TreeSearchEngine.ItemList)        'リストの方
        End If
        ' Having focus is not enough: the tree also needs a selected node, and the list needs at
        ' least one selected item.
        isTreeActive = (isTreeActive AndAlso Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode))      'フォルダー側ならノード
        isListActive = (isListFocused AndAlso TreeSearchEngine.ItemList.SelectedItems.Count > 0)  'リストの方ならリスト項目

        'フォルダ複写時のラベル表示切換判定用
        MenuItem383.Enabled = ToolButton26.Enabled                               '直接ファイル
        ' MenuItem383 follows the folder-move condition, while MenuItem393 needs a focused tree
        ' node or list selection.
        MenuItem393.Enabled = (isTreeActive OrElse isListActive)                 '相対ファイル

        'リスト項目確定色
        ToolButton7.Enabled = (isTreeActive OrElse isListActive)                 '元に戻す　（選択解除でも可）
        ' Delete, duplicate and multi-paste share the enable state of ToolButton7.
        ToolButton5.Enabled = ToolButton7.Enabled                               '削除
        ToolButton6.Enabled = ToolButton7.Enabled                               '複製
        ToolButton8.Enabled = ToolButton7.Enabled                               '複数貼り付け

        '文章形式データボックス判定用
        Dim activeTextBox As TextBox = GetActiveTextBox()

        'フォルダ系項目色　＝　フォルダのフォーカスもしくはイメージリスト１個選択の時
        available = (isTreeActive OrElse (isListFocused AndAlso TreeSearchEngine.ItemList.SelectedItems.Count = 1))
        ' From here, available means a focused tree node or exactly one selected list item; two
        ' selected items give False.
        OctonaryMenuItem.Enabled = available
        ' The root node (no Parent) cannot use these two commands. Each is set once per pass:
        ' under Mono, switching Enabled on and off again on every idle keeps the hidden menu in
        ' the paint queue, which spins the message loop and starves every timer.
        isChildNode = Not (isTreeActive = True AndAlso TreeSearchEngine.FolderTree.SelectedNode.Parent Is Nothing)
        SeptenaryMenuItem.Enabled = available AndAlso isChildNode
        UndenaryMenuItem.Enabled = isTreeActive AndAlso isChildNode              'フォルダを削除

        'クリップボード条件色　＝　クリップボードにファイル系がある場合
        QuaternaryMenuItem.Enabled = (isTreeActive AndAlso NorveRaFormat.HasClipboardFormat("clipD001") = True)    '貼り付け

        'ファイル名変更色　＝　フォルダノードが色表示している以上の条件
        ToolButton18.Enabled = (available OrElse (Not activeTextBox Is Nothing AndAlso activeTextBox.Text.Length > 0))  'フルパス
        ' ToolButton17 is enabled whenever any text box is active, even an empty one, whereas
        ' ToolButton18 needs the text box to contain text.
        ToolButton17.Enabled = (available OrElse Not activeTextBox Is Nothing)        '変更

        ' available is rebuilt: NorveRaFormat.DataText must be non-empty, and in addition either
        ' ToolButton18 is enabled or a text box is active on a tree/list page. Example: empty
        ' DataText disables all five buttons below, whatever the focus.
        available = ((ToolButton18.Enabled OrElse (activeTextBox IsNot Nothing AndAlso TreeSearchEngine.ActivePageIndex < 3)) AndAlso NorveRaFormat.DataText.Length > 0)

        'テキストボックスは行先を有効化
        ToolButton12.Enabled = available
        ' ToolButton12 to ToolButton14 and ToolButton10 to ToolButton11 share the same condition.
        ' ToolButton12 later feeds the section 12 menu items.
        ToolButton13.Enabled = available
        ToolButton14.Enabled = available

        ToolButton10.Enabled = available
        ToolButton11.Enabled = available

        'リスト変更色
        If ToolButton17.Enabled AndAlso isListFocused Then ToolButton17.Enabled = (TreeSearchEngine.ItemList.SelectedIndices.Count = 1)        'リスト系改名中

        '改名と同じ条件での色
        canOpen = (ToolButton17.Enabled AndAlso TreeSearchEngine.ActivePageIndex < 3)
        ' canOpen drops when the first selected list row is a file row. ItemList.Tag holds the
        ' number of folder rows at the top, so with Tag 3, index 4 is a file row. The result is
        ' kept in canAlternate until the root-node check near the end.
        If canOpen = True Then
            If (isListFocused OrElse Me.ViewMode = 2) AndAlso TreeSearchEngine.ItemList.SelectedIndices.Count > 0 AndAlso TreeSearchEngine.ItemList.SelectedIndices(0) >= DirectCast(TreeSearchEngine.ItemList.Tag, Integer) Then
                canOpen = False
            End If
        End If
        ' Held until the root check below, so the menu item is set only once per pass (see
        ' SeptenaryMenuItem).
        Dim canAlternate As Boolean = canOpen

        '８．処理状況読み込み　＝　フィルターとか検索情報
        If TenthMenuItem.Visible = False Then
            ' The status text is rebuilt only while TenthMenuItem is hidden; otherwise StatusLabel
            ' keeps its last text.
            Dim statusText As String = ""

            If TreeSearchEngine.ActivePageIndex < 3 Then
                ' When there is no current path, the page number is shown 1-based, so page index 0
                ' shows as 1.
                statusText = GetCurrentPath()
                If statusText.Length = 0 Then
                    statusText = (TreeSearchEngine.ActivePageIndex + 1).ToString & ":ページ"
                End If

                If Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode) Then
                    ' RefreshCount is updated only while ContentBox is visible; otherwise the last
                    ' stored count is shown. The format "#,##0" turns 12345 into 12,345.
                    If TreeSearchEngine.ContentBox.Visible = True Then Me.RefreshCount = TreeSearchEngine.ContentBox.Text.Length
                    statusText = statusText & "(" & RefreshCount.ToString("#,##0") & ")"
                End If

                StatusDetailLabel.Text = "選択数 " & TreeSearchEngine.ItemList.SelectedItems.Count.ToString & "/" & TreeSearchEngine.ItemList.Items.Count.ToString

                If TreeSearchEngine.ItemList.SelectedItems.Count = 1 Then
                    ' RefreshLimit works the same way, using DetailBox for a single selected list
                    ' item.
                    If TreeSearchEngine.DetailBox.Visible = True Then Me.RefreshLimit = TreeSearchEngine.DetailBox.Text.Length
                    statusText = statusText & " <" & TreeSearchEngine.ItemList.SelectedItems(0).Text & ">" & "(" & RefreshLimit.ToString("#,##0") & ")"
                End If
            Else
                ' A text page shows the tab caption and the length of CommandBox. The
                ' selection-count label is cleared.
                statusText = "テキストページ  " & MainTabs.SelectedTab.Text & "(" & TreeSearchEngine.CommandBox.Text.Length.ToString("#,##0") & ")"
                StatusDetailLabel.Text = ""
            End If
            StatusLabel.Text = statusText
        End If

        '履歴の前後色
        canOpen = (TreeSearchEngine.NavigationHistory.Length > 0)
        ' Back needs a history longer than HistoryPosition; for example, a length of 5 at position
        ' 5 disables it.
        ToolButton15.Enabled = (canOpen AndAlso TreeSearchEngine.NavigationHistory.Length > TreeSearchEngine.HistoryPosition)
        ' Forward (Tbb_JG) is enabled while either the history offset or the position is above 0.
        ToolButton16.Enabled = (canOpen AndAlso (TreeSearchEngine.HistoryOffset > 0 OrElse TreeSearchEngine.HistoryPosition > 0))

        '９．フォーカス復帰（ペインを開いた時）
        If _focusRequest = 1 OrElse _focusRequest = 2 Then
            ' A focus request of 1 or 2 is served according to _currentOffset (1 to 4). An offset
            ' of 0, or a tree with no nodes, does nothing. Offsets 2 and 4 fall back to the tree
            ' when the list is empty.
            If _currentOffset = 0 OrElse TreeSearchEngine.FolderTree.GetNodeCount(False) = 0 Then
                'スルー処理またはフォルダノードが一個も存在しない場合
            ElseIf _currentOffset = 1 Then
                'フォルダツリー・リスト関連
                If TreeSearchEngine.ContentBox.Visible = True AndAlso TreeSearchEngine.ContentBox.Enabled = True Then
                    TreeSearchEngine.ContentBox.Select()
                Else
                    TreeSearchEngine.FolderTree.Select()
                End If
            ElseIf _currentOffset = 2 Then
                If TreeSearchEngine.DetailBox.Visible = True AndAlso TreeSearchEngine.DetailBox.Enabled = True Then
                    TreeSearchEngine.DetailBox.Select()
                Else
                    If TreeSearchEngine.ItemList.Items.Count >= 1 Then TreeSearchEngine.ItemList.Select() Else TreeSearchEngine.FolderTree.Select()
                End If
            ElseIf _currentOffset = 3 Then
                TreeSearchEngine.FolderTree.Select()     'フォルダツリーの方にフォーカス
            ElseIf _currentOffset = 4 Then
                If TreeSearchEngine.ItemList.Items.Count >= 1 Then TreeSearchEngine.ItemList.Select() Else TreeSearchEngine.FolderTree.Select()
            End If
        ElseIf _focusRequest = 3 Then
            'テキストページ
            MainTabs.TabPages(TreeSearchEngine.ActivePageIndex).Controls(0).Select()
        End If
        ' Resetting both fields here makes each focus request one-shot: it is acted on in a single
        ' pass only.
        _focusRequest = 0
        _currentOffset = -1

        'フォーカス復帰記録
        _activeControlName = ToolStripContainer.ActiveControl.Name
        ' The active control's name is stored above, and the change flag is cleared after every
        ' pass.
        _changedFlag = 0

        'フォーカス復帰記録　（任意分割）
        Utilities.Options.cio()

        '１０．クリップボード転送用　＝　貼り付け系
        MenuItem24.Enabled = ToolButton18.Enabled       '複数リンク貼り付け
        MenuItem27.Enabled = MenuItem24.Enabled       '貼り付け
        ' "Paste with name" is also allowed when the list has at least one selected item, even if
        ' ToolButton18 is off.
        MenuItem25.Enabled = (MenuItem24.Enabled OrElse (isListFocused AndAlso TreeSearchEngine.ItemList.SelectedItems.Count >= 1))
        '名前を付けて貼り付け

        '１１．イメージリスト系　＝　バナー
        MenuItem132.Enabled = ToolButton17.Enabled       '鍵

        '１２．イメージリスト系　＝　リスト表示と連係するHTML処理
        available = ToolButton12.Enabled
        ' These four follow ToolButton12. DuodenaryMenuItem's value here is only provisional:
        ' section 25 reads it and then overwrites it.
        MenuItem072.Enabled = available
        MenuItem082.Enabled = available
        MenuItem092.Enabled = available
        DuodenaryMenuItem.Enabled = available               '名前を設定
        'フィルター色 = ツールバーと連動（フォーカスと連動するので）
        MenuItem052.Enabled = ToolButton28.Enabled       'フィルター

        '１３．ファイル開閉系
        MenuItem112.Enabled = ToolButton15.Enabled       '前のファイル
        ' The history and file menu items copy their tool buttons, so they must come after those
        ' buttons are set.
        MenuItem122.Enabled = ToolButton16.Enabled       '次のファイル
        MenuItem182.Enabled = ToolButton1.Enabled       '新規
        MenuItem212.Enabled = ToolButton2.Enabled       '開く
        MenuItem222.Enabled = ToolButton3.Enabled       '閉じる

        '１４．ファイルの更新系
        available = ToolButton24.Enabled
        ' These six menu items follow ToolButton24, which needs a tree/list page with a selected
        ' folder node.
        SettingsItem.Enabled = available               '更新
        OptionsItem.Enabled = available               '全て更新
        SearchItem.Enabled = available               '追加登録

        'フォルダー形状変更（ダイレクト・URL・フォルダのどれへ変更するか）が可能な場合
        SenaryMenuItem.Enabled = available               'ダイレクトリンク化
        NonaryMenuItem.Enabled = available               'ＵＲＬリンク化
        DenaryMenuItem.Enabled = available               'フォルダ化

        '２１．ツリー・リスト操作系
        MenuItem312.Enabled = (Me.EditState = 2)      'ソート

        '２２．項目移動系（上下）
        canMoveUp = False
        canMoveDown = False

        If TreeSearchEngine.ActivePageIndex < 3 AndAlso Not TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then
            ' In ViewMode 1, or with the tree focused, a folder node moves among its siblings. A
            ' first child has no PrevNode, so up is disabled for it.
            If (Me.ViewMode = 1 OrElse ToolStripContainer.ActiveControl Is TreeSearchEngine.FolderTree) = True Then
                'フォルダ項目
                MenuItem19.Text = "フォルダノードを上へ移動(&U)"
                MenuItem20.Text = "フォルダノードを下へ移動(&D)"

                'フォルダノードを上へ移動と下へ移動
                canMoveUp = (Not TreeSearchEngine.FolderTree.SelectedNode.PrevNode Is Nothing)
                canMoveDown = (Not TreeSearchEngine.FolderTree.SelectedNode.NextNode Is Nothing)
            ElseIf (Me.ViewMode = 2 OrElse ToolStripContainer.ActiveControl Is TreeSearchEngine.ItemList) = True Then
                Dim listCount As Integer = TreeSearchEngine.ItemList.Items.Count
                If listCount >= 2 AndAlso TreeSearchEngine.ItemList.SelectedIndices.Count = 1 Then
                    ' In the list, folder rows take indices 0 to Tag-1 and file rows follow, and a
                    ' row moves only within its own group. Example: with 5 rows and Tag 2, index 1
                    ' can move up but not down, and index 2 can move down but not up.
                    Dim folderCount As Integer = DirectCast(TreeSearchEngine.ItemList.Tag, Integer), currentIndex As Integer = TreeSearchEngine.ItemList.SelectedIndices(0)

                    If currentIndex < folderCount Then
                        If currentIndex >= 1 Then
                            'フォルダ内項目１行目以外は移動可能
                            canMoveUp = True
                            ' In the list branch a menu caption changes only when that direction
                            ' is allowed, so a disabled item keeps its previous caption.
                            MenuItem19.Text = "フォルダ項目を上へ移動(&U)"
                        End If
                        If currentIndex <= folderCount - 2 Then
                            canMoveDown = True
                            MenuItem20.Text = "フォルダ項目を下へ移動(&D)"
                        End If
                    Else
                        If currentIndex >= folderCount + 1 Then
                            canMoveUp = True
                            MenuItem19.Text = "ファイル項目を上へ移動(&U)"
                        End If
                        If currentIndex <= listCount - 2 Then
                            canMoveDown = True
                            MenuItem20.Text = "ファイル項目を下へ移動(&D)"
                        End If
                    End If
                End If
            End If
        Else
            'ノードとリストは一緒に扱わない
        End If
        MenuItem19.Enabled = canMoveUp         '項目上移動（左移動）
        MenuItem20.Enabled = canMoveDown       '項目下移動（右移動）

        '２３．HTML更新
        MenuItem263.Enabled = (TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.ContentBox.Visible = True AndAlso Not IsNothing(TreeSearchEngine.FolderTree.SelectedNode))
        ' MenuItem263 needs a visible ContentBox with a selected node. MenuItem273 needs a visible
        ' DetailBox and at least one list row.
        MenuItem273.Enabled = (TreeSearchEngine.ActivePageIndex < 3 AndAlso TreeSearchEngine.DetailBox.Visible = True AndAlso TreeSearchEngine.ItemList.Items.Count >= 1)

        MenuItem332.Enabled = Not (activeTextBox Is Nothing)      '折り返し

        '２４．IME切り替え
        If Utilities.PendingIndex = 1 OrElse Utilities.Options.IsDirty = 1 OrElse Me.EditState = 2 Then
            ' imeMode is 1 when any of the three flags is set. RefreshWindowTitle runs only when
            ' this differs from Utilities.SelectedIndex, so it is called on changes only and not
            ' on every pass.
            imeMode = 1
        Else
            imeMode = 0
        End If
        If Utilities.SelectedIndex <> imeMode Then
            'リスト系・テキスト系・その他入力できないもの　→　IME許可
            RefreshWindowTitle(imeMode)
        End If

        '２５．項目確定色
        canOpen = (DuodenaryMenuItem.Enabled AndAlso TreeSearchEngine.ActivePageIndex < 3)   '確定（項目）　色の無効パターンは上記
        ' The final confirm state starts from the provisional DuodenaryMenuItem value. It then
        ' follows ContentBox visibility when the tree is active, or DetailBox visibility when the
        ' list is focused; otherwise it is left unchanged.
        If canOpen = True Then
            If isTreeActive = True Then
                canOpen = TreeSearchEngine.ContentBox.Visible     'フォルダツリー
            ElseIf isListFocused = True Then
                canOpen = TreeSearchEngine.DetailBox.Visible     'イメージリスト
            End If
        End If
        DuodenaryMenuItem.Enabled = canOpen                '確定（項目）
        ToolbarButton1.Enabled = canOpen                   '名前変更
        ' ToolbarButton2 to ToolbarButton6 copy menu items that were set earlier in this pass.
        ToolbarButton2.Enabled = SenaryMenuItem.Enabled    'ダイレクト
        ToolbarButton3.Enabled = NonaryMenuItem.Enabled    'URL
        ToolbarButton4.Enabled = DenaryMenuItem.Enabled    'フォルダ
        ToolbarButton5.Enabled = SeptenaryMenuItem.Enabled '一覧表示
        ToolbarButton6.Enabled = UndenaryMenuItem.Enabled  '文章編集

        '上へ移動、下へ移動、リスト更新系（ディスク編集系＝アイコンつき）
        ' MoveMask is otherwise refreshed only when the page menu opens; the tool bar's move
        ' buttons read it for the page shown now.
        Utilities.Options.UpdateMoveItems()
        ' MoveMask bit 1 enables up and bit 2 enables down, in addition to the menu items.
        ' Example: a MoveMask of 2 enables down even while MenuItem20 is disabled.
        ToolbarButton7.Enabled = (MenuItem19.Enabled OrElse (Utilities.Options.MoveMask And 1) = 1)
        ToolbarButton8.Enabled = (MenuItem20.Enabled OrElse (Utilities.Options.MoveMask And 2) = 2)
        ToolbarButton9.Enabled = (OctonaryMenuItem.Enabled OrElse Me.ViewMode >= 1 OrElse TreeSearchEngine.ActivePageIndex >= 3)

        ' This root check differs from the earlier one: it also counts ViewMode 1, and it tests
        ' the active control directly instead of isTreeActive.
        isChildNode = True     'ルートノード操作中でなければ True
        If TreeSearchEngine.ActivePageIndex < 3 AndAlso Not TreeSearchEngine.FolderTree.SelectedNode Is Nothing AndAlso TreeSearchEngine.FolderTree.SelectedNode.Parent Is Nothing Then
            If GetActiveControl() Is TreeSearchEngine.FolderTree OrElse Me.ViewMode = 1 Then
                'ルートノードを操作している場合
                isChildNode = False
            End If
        End If

        canOpen = ToolbarButton9.Enabled
        If canOpen = True AndAlso isChildNode = False Then canOpen = False
        ' ToolbarButton10 copies ToolbarButton9 except while the root node is being worked on.
        ToolbarButton10.Enabled = canOpen

        canOpen = canAlternate
        If canOpen = True AndAlso isChildNode = False Then canOpen = False
        ' The canAlternate value from section 7, with the root excluded, drives both the button
        ' and TertiaryMenuItem.
        ToolbarButton11.Enabled = canOpen
        TertiaryMenuItem.Enabled = canOpen

        ' ToolButton30 is enabled only on tree/list pages, so all the editor and word-splitting
        ' items below are off on text pages.
        canOpen = ToolButton30.Enabled
        MenuItem293.Enabled = canOpen
        MenuItem303.Enabled = canOpen

        MenuItem50.Enabled = canOpen               '標準エディタ
        FirstMenuItem.Enabled = canOpen            '他のエディタ

        SecondMenuItem.Enabled = canOpen           '自動時短
        FourthMenuItem.Enabled = canOpen           '時短リンク生成
        ThirdMenuItem.Enabled = canOpen            '分かち書き
        FifthMenuItem.Enabled = canOpen            '分かち書き正常化

        MenuItem313.Enabled = MenuItem263.Enabled       'フォルダ操作
        MenuItem323.Enabled = MenuItem273.Enabled       'リスト操作

        MenuItem353.Enabled = ToolButton18.Enabled       'フルパスコピー

        ' Text paste needs a non-empty DataText and text-format data on the clipboard.
        MenuItem363.Enabled = (NorveRaFormat.DataText.Length > 0 AndAlso NorveRaFormat.HasClipboardFormat(DataFormats.Text) = True)  'テキスト貼り付け

        UpdateImeStatusColor()

        ' _hoverLevel is set to -1 before the handler is called, so the selection handler runs
        ' once and not on every pass.
        If Me._hoverLevel = 1 Then
            'ファイル開閉の後（リストのソート後）
            Me._hoverLevel = -1
            Me.OnListSelectionChanged(Nothing, Nothing)
        End If

        '１．リスト項目のダブルクリックフラグチェック
        While True
            ' A slow click on an already selected single list item triggers an edit. A click sets
            ' the count to 1, and the next pass raises it to 2 only if the same index was already
            ' current. Later passes call adeditbtn_Click once the stopwatch passes
            ' DoubleClickTime. A _listClickState of -1 skips all of this, and 1 cancels it.
            If isListFocused AndAlso TreeSearchEngine.ItemList.SelectedItems.Count = 1 Then
                '（項目が単一選択の時）
                If Me._listClickState = -1 Then
                    'スルー（クリック・確定待ち）
                    Exit While
                ElseIf Me._listClickState = 1 Then
                    '取り消し
                    Me._listClickCount = 0
                    ' The cancel path clears the count, so a double click does not also start the
                    ' delayed edit.
                    Me._listClickState = 0
                End If

                If Me._listClickCount >= 2 Then
                    '特殊状態があるクリック

                    Me._listClickCount += 1
                    ' While waiting, the count keeps rising each pass. Only elapsed time decides
                    ' when the edit fires, and the stopwatch is stopped and reset first so a new
                    ' click starts from zero.
                    If Me._listClickCount >= 2 AndAlso Me._clickTimer.ElapsedMilliseconds > Me._busyCount Then
                        Me._listClickCount = 0

                        '停止とリセット
                        Me._clickTimer.Stop()
                        Me._clickTimer.Reset()

                        'クリックイベント
                        Me.adeditbtn_Click(Nothing, Nothing)
                    End If
                End If

                ' A click on a different item from the stored index cancels the wait, so the first
                ' click on a new item only selects it.
                If Me._listClickCount = 1 Then
                    '１が設定された時（この後第２クリック待ち）

                    '同じ項目が選択されてれば第２クリック待ち（異なればキャンセル）
                    If Me._lastTreeIndex = TreeSearchEngine.ItemList.SelectedIndices(0) Then
                        Me._busyCount = SystemInformation.DoubleClickTime
                        Me._listClickCount = 2
                        Exit While
                    Else
                        Me._listClickCount = 0      '偶然の一致はキャンセル
                    End If
                End If

                ' With no pending click, the selected index becomes the current one, and the next
                ' click is compared against it.
                If Me._listClickCount = 0 Then
                    'スルー（クリック待ち状態でインデックス未設定）
                    '新しい項目をカレントにする（これと上のケースでカレントが設定される）
                    Me._lastTreeIndex = TreeSearchEngine.ItemList.SelectedIndices(0)
                End If
            Else
                ' Losing focus or single selection clears all three fields, including a -1 set by
                ' an Alt-click.
                Me._lastTreeIndex = -1
                Me._listClickCount = 0
                Me._listClickState = 0
            End If
            Exit While
        End While

        '２．フォルダノードのダブルクリックフラグチェック
        While True
            ' This loop mirrors the list loop for tree nodes. It compares the node's
            ' NodeTag.Index, and it also requires the node under the stored mouse-down point to be
            ' the selected node. A _pendingDropAction of 1 comes from a tree double-click and
            ' cancels. A _clickState of -2, set on expand or collapse, matches no branch, so no
            ' edit starts; within this method only the reset branch clears it.
            If isTreeActive AndAlso Not TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then
                '（項目が単一選択の時）
                If Me._pendingDropAction = -1 Then
                    'スルー（クリック・確定待ち）
                    Exit While
                ElseIf Me._pendingDropAction = 1 Then
                    '取り消し
                    Me._clickState = 0
                    Me._pendingDropAction = 0
                End If

                If Me._clickState >= 2 Then
                    '特殊状態があるクリック

                    Me._clickState += 1
                    If Me._clickState >= 2 AndAlso Me._clickTimer.ElapsedMilliseconds > Me._busyCount Then
                        Me._clickState = 0

                        '停止とリセット
                        Me._clickTimer.Stop()
                        Me._clickTimer.Reset()

                        'クリック地点とクリックの時のマウスの場所が同じ時に実行できる
                        If TreeSearchEngine.FolderTree.SelectedNode Is TreeSearchEngine.FolderTree.GetNodeAt(Me._mouseDownLocation.X, Me._mouseDownLocation.Y) Then
                            Me.adeditbtn_Click(Nothing, Nothing)
                        End If
                    End If
                End If

                If Me._clickState = 1 Then
                    '１が設定された時（この後第２クリック待ち）

                    '同じ項目が選択されてれば第２クリック待ち（異なればキャンセル）
                    If Me._lastTreeNodeTag = DirectCast(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index Then
                        Me._busyCount = SystemInformation.DoubleClickTime
                        Me._clickState = 2
                        Exit While
                    Else
                        Me._clickState = 0      '偶然の一致はキャンセル
                    End If
                End If

                If Me._clickState = 0 Then
                    'スルー（クリック待ち状態でインデックス未設定）
                    '新しい項目をカレントにする（これと上のケースでカレントが設定される）
                    Me._lastTreeNodeTag = DirectCast(TreeSearchEngine.FolderTree.SelectedNode.Tag, NodeTag).Index
                End If
            Else
                ' Inactive tree focus, or no selected node, clears the tree click state.
                Me._lastTreeNodeTag = -1
                Me._clickState = 0
                Me._pendingDropAction = 0
            End If
            Exit While
        End While
    End Sub
#End Region

    ''' <summary>
    ''' IMEの選択状況（開閉状況）
    ''' </summary>
    Public Sub UpdateImeStatusColor()
        ' The input context is released before its result is used. A closed IME makes the status
        ' strip pale yellow (255, 255, 128), and an open one makes it YellowGreen.
        Dim imeContext As IntPtr = ImmGetContext(SearchTextBox.Handle)
        Dim openStatus As Integer = ImmGetOpenStatus(imeContext)
        ImmReleaseContext(SearchTextBox.Handle, imeContext)
        If openStatus = 0 Then
            StatusStrip.BackColor = Color.FromArgb(255, 255, 128)
        Else
            StatusStrip.BackColor = Color.YellowGreen
        End If
    End Sub

#Region "ボタン動作"
    Private Sub OnPageDropDownItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolMenuItem1.Click, ToolMenuItem2.Click, ToolMenuItem3.Click, ToolMenuItem4.Click, ToolMenuItem5.Click, ToolMenuItem6.Click, ToolMenuItem7.Click, ToolMenuItem8.Click, ToolMenuItem9.Click, ToolMenuItem10.Click, ToolMenuItem11.Click, ToolMenuItem12.Click, ToolMenuItem13.Click, ToolMenuItem14.Click, ToolMenuItem15.Click, ToolMenuItem16.Click
        ' The clicked item's Tag is converted to an Integer mark and also stored on the split
        ' button, so a later plain click on the button repeats the last chosen mark.
        Dim mark As Integer = CType(sender, ToolStripMenuItem).Tag
        SplitToolButton.Tag = CType(sender, ToolStripMenuItem).Tag
        SplitToolButton.Image = CType(sender, ToolStripMenuItem).Image
        ApplyStyleMark(mark)
    End Sub

    Private Sub OnSplitButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitToolButton.ButtonClick
        Dim mark As Integer = CType(sender, ToolStripSplitButton).Tag
        ApplyStyleMark(mark)
    End Sub

    Private Sub ToggleDropDownNumbering(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitToolButton.DropDownOpening
        If GetActiveTextBox() IsNot Nothing Then
            ' The " -" suffix in the first item marks labels that are already added, so opening
            ' the menu again does not append them twice.
            If ToolMenuItem1.Text.IndexOf(" -") >= 0 Then Exit Sub
            Dim markList As String = " ■/ ●/ ▲/ ▼/ ◆/ ★/【日付】/【日付と時刻】/ #0/ #1/ ||/ *||/ 改行/ []/ 未設定/ 未設定"

            Dim index As Integer = 0
            ' The list splits into 16 labels, matched to the drop-down items by position.
            Dim marks() As String = markList.Split("/"c)
            For Each item As ToolStripItem In SplitToolButton.DropDownItems
                item.Text = item.Text & " -" & marks(index)

                index += 1
            Next
        Else
            ' With no active text box, everything from " -" onward is removed from each item. The
            ' check on the first item skips this when the labels are already plain.
            If ToolMenuItem1.Text.IndexOf(" -") = -1 Then Exit Sub
            For Each item As ToolStripItem In SplitToolButton.DropDownItems
                item.Text = item.Text.Substring(0, item.Text.IndexOf(" -"))
            Next
        End If

    End Sub

#End Region

    ''' <summary>
    ''' 処理中状況のメニューバーの有無バージョン
    ''' </summary>
    Private Sub UpdateToolStripPanelVisibility()
        ' A _viewMode of 0 hides the whole top panel. Values 1 to 7 act as bits: 1 is
        ' SecondToolStrip, 2 is MainToolStrip and 4 is MainToolStrip2, so 5 shows SecondToolStrip
        ' and MainToolStrip2. Other values show the panel but leave the strips as they were.
        If Me._viewMode = 0 Then
            ToolStripContainer.TopToolStripPanel.Visible = False
            SecondToolStrip.Visible = False
            MainToolStrip.Visible = False
            MainToolStrip2.Visible = False
        Else
            ToolStripContainer.TopToolStripPanel.Visible = True
            Select Case Me._viewMode
                Case 1          '処理中
                    MainToolStrip2.Visible = False
                    MainToolStrip.Visible = False
                    SecondToolStrip.Visible = True
                Case 2          'メニューのみ
                    MainToolStrip2.Visible = False
                    SecondToolStrip.Visible = False
                    MainToolStrip.Visible = True
                Case 3          'ツールのみ
                    MainToolStrip2.Visible = False
                    SecondToolStrip.Visible = True
                    MainToolStrip.Visible = True
                Case 4          '状態バーのみ
                    SecondToolStrip.Visible = False
                    MainToolStrip.Visible = False
                    MainToolStrip2.Visible = True
                Case 5          'メニューと処理中
                    MainToolStrip.Visible = False
                    SecondToolStrip.Visible = True
                    MainToolStrip2.Visible = True
                Case 6          'メニューとツール
                    SecondToolStrip.Visible = False
                    MainToolStrip.Visible = True
                    MainToolStrip2.Visible = True
                Case 7          '3つ全て
                    SecondToolStrip.Visible = True
                    MainToolStrip.Visible = True
                    MainToolStrip2.Visible = True
            End Select
        End If
    End Sub

#Region "フォーカスが当たるコントロールの決定"
    ''' <summary>
    ''' カレントコントロール
    ''' </summary>
    Public Function GetActiveControl() As Control
        ' Other methods compare this result to FolderTree and ItemList to tell which pane has
        ' focus.
        Return ToolStripContainer.ActiveControl
    End Function

    Private Sub OnSpareEventOne(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripContainer.Resize

    End Sub

    Private Sub OnSpareEventTwo(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripContainer.Resize

    End Sub

    Private Sub OnIdleRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainTabs.Resize
        ' Tab resizes refresh the window state only while ClosingStage is 0. ResizeBegin sets it
        ' to 1, so resizes during a drag skip the call, and ResizeEnd makes the call itself.
        If Utilities.ClosingStage = 0 Then OnWindowStateChanged(Nothing, Nothing)
    End Sub

    Private Sub OnSuspendLayoutBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeBegin
        Utilities.ClosingStage = 1

        ' Layout is suspended for the whole drag so that intermediate sizes do not re-layout the
        ' form.
        Me.SuspendLayout()
    End Sub

    Private Sub OnResumeLayoutEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        Utilities.ClosingStage = 2
        OnWindowStateChanged(Nothing, Nothing)
    End Sub

#End Region
#Region "フォーカス"

#Region "イベント"
    Private Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileListView.Click, DetailListView.Click, ItemsList.Click
        Dim isFirstClick As Boolean = (Me._listClickCount = 0)
        ' Only a click with no pending count starts the stopwatch. UpdateToolbarState then decides
        ' whether this click becomes a slow-click edit.
        If isFirstClick = True Then
            Me._listClickCount = 1
            Me._clickTimer.Reset()
            Me._clickTimer.Start()
        End If

        ' The high bit 0x8000 is tested for virtual keys 0x10 (Shift) and 0x11 (Control). Alt
        ' (0x12) acts only when both are up and exactly one item is selected.
        Dim noModifier As Boolean = ((WindowApi.GetKeyStateValue(&H10) And &H8000) = 0 AndAlso (WindowApi.GetKeyStateValue(&H11) And &H8000) = 0)
        If noModifier = True Then
            If (WindowApi.GetKeyStateValue(&H12) And &H8000) <> 0 AndAlso TreeSearchEngine.ItemList.SelectedItems.Count = 1 Then
                'ALT押し下げ
                If Me._insertMode = 0 Then
                    JumpToPath(-1, 0, "")           '種別更新上書き
                Else
                    JumpToPath(-1, -1, "")          '種別更新上書き
                End If
                ' -1 makes the next UpdateToolbarState pass skip slow-click tracking, so an
                ' Alt-click jumps without also starting an edit.
                Me._listClickState = -1
            End If
        End If
    End Sub

    Private Sub OnTreeMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles FolderTree.DoubleClick, ItemTree.DoubleClick, FolderTree2.DoubleClick
        ' A double click on any of the three trees sets this flag, and the next pass uses it to
        ' cancel a pending slow-click edit.
        Me._pendingDropAction = 1
    End Sub

    Private Sub OnTreeBeforeSelectCancel(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles FolderTree.BeforeExpand, FolderTree.BeforeCollapse, ItemTree.BeforeExpand, ItemTree.BeforeCollapse, FolderTree2.BeforeExpand, FolderTree2.BeforeCollapse
        ' Expanding or collapsing a node sets -2, a value the tree loop does not act on, so the
        ' toggle click does not count toward an edit.
        Me._clickState = -2
    End Sub

    '下バー専用コマンド
    Private Sub OnTextSelectionRestore(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusLabel.Click
        ' Alt held while clicking the status label switches the window's topmost state and does
        ' nothing else.
        If WindowApi.IsKeyDown(&H12) <= -1 Then
            ToggleTopMost()
            Exit Sub
        End If

        Dim box As TextBox = GetActiveTextBox()
        If IsNothing(box) Then
            ' Without an active text box, the target is picked by page and focus. On a text page,
            ' the tab's first control is cast to TextBox. A focused tree uses ContentBox and a
            ' focused list uses DetailBox; any other focus exits.
            Dim matched As Boolean = (TreeSearchEngine.ActivePageIndex >= 3)
            If matched = True Then
                'テキストページ
                box = DirectCast(MainTabs.SelectedTab.Controls(0), TextBox)
                box.Select()
            Else
                matched = (GetActiveControl() Is TreeSearchEngine.FolderTree)           'ツリーにフォーカスがある
                If matched = True Then
                    'ツリーへのフォーカス
                    If TreeSearchEngine.FolderTree.SelectedNode Is Nothing Then Exit Sub
                    '選択ノードあり

                    If TreeSearchEngine.ViewState.ActiveSide = 0 Then
                        If TreeSearchEngine.ViewState.FirstPaneState = 0 Then SyncScrollLeft(1)
                    Else
                        If TreeSearchEngine.ViewState.SecondPaneState = 0 Then SyncScrollRight(1)
                    End If

                    box = TreeSearchEngine.ContentBox
                    box.Select()
                Else
                    matched = (GetActiveControl() Is TreeSearchEngine.ItemList)           'リストにフォーカスがある
                    If matched = True Then
                        ' The list branch syncs the left pane when ActiveSide is 1, the opposite
                        ' of the tree branch above.
                        If TreeSearchEngine.ViewState.ActiveSide = 1 Then
                            If TreeSearchEngine.ViewState.FirstPaneState = 0 Then SyncScrollLeft(1)
                        Else
                            If TreeSearchEngine.ViewState.SecondPaneState = 0 Then SyncScrollRight(1)
                        End If

                        box = TreeSearchEngine.DetailBox
                        ' A disabled DetailBox ends the method without moving the caret.
                        If box.Enabled = True Then box.Select() Else Exit Sub
                    Else
                        Exit Sub
                    End If
                End If
            End If
        End If

        'テキスト変更系
        Dim content As String = box.Text
        ' The caret goes to the start of the first blank line after the last text, found by
        ' stepping back two characters at a time over trailing CrLf pairs. Example: for "abc" +
        ' CrLf + CrLf (length 7), position goes 7, 5, 3; "bc" stops the loop, and position becomes
        ' 5. For "abc", position + 2 exceeds 3, so the caret goes to the end.
        Dim length As Integer = content.Length

        Dim found As Boolean = (length = 1)
        Dim startPosition As Integer
        If found = True Then startPosition = 1 Else startPosition = 0
        Dim position As Integer = length
        While position >= 2
            found = (content.Substring(position - 2, 2) <> ControlChars.CrLf)
            If found = True Then
                '改行以外が来たらそこで終了
                If position + 2 <= length Then position = position + 2
                startPosition = position
                Exit While
            End If
            position = position - 2
        End While
        ' An odd length that stops at 1, as in "a" + CrLf + CrLf, places the caret at 3, just
        ' after the first line break.
        If position = 1 AndAlso length >= 3 Then startPosition = 3

        ' The caret is first moved to the end and scrolled, then moved back, so the view ends with
        ' the target line near the bottom.
        box.SelectionLength = 0

        '行末へ
        box.SelectionStart = length
        box.ScrollToCaret()

        '行頭へ
        box.SelectionStart = startPosition
        box.ScrollToCaret()
    End Sub

    Private Sub OnToolTipDismiss(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusLabel.MouseLeave
        ' _tipIndex 1 means an overflow tooltip is set. Leaving the label clears it, so the next
        ' mouse move measures again.
        If Me._tipIndex = 1 Then
            Me._tipIndex = 0
            Me._overflowToolTip.RemoveAll()
        End If
    End Sub

    Private Sub OnStatusLabelMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles StatusLabel.MouseMove
        ' The text is measured only while no tooltip is set. When it is wider than the label, the
        ' full text becomes the status strip's tooltip, and later moves skip measuring.
        If Me._tipIndex = 0 Then
            Dim g As Graphics = Graphics.FromHwnd(StatusStrip.Handle)
            Dim textSize As SizeF = g.MeasureString(StatusLabel.Text, StatusLabel.Font)
            If textSize.Width > StatusLabel.Width Then
                Me._overflowToolTip.SetToolTip(StatusStrip, StatusLabel.Text)
                Me._tipIndex = 1
            Else
                Me._tipIndex = 0
                Me._overflowToolTip.RemoveAll()
            End If
            g.Dispose()
        End If
    End Sub

#End Region

#End Region

#Region "イメージリストクリック検出（ダブルクリック＝時短リンク化用）"

    ''' <summary>
    ''' OutputText is built from the selected tree node, so a selected node is required. Mode 2 uses
    ''' only the selected list rows; any other mode writes the node's whole subtree.
    ''' </summary>
    Private Sub BuildOutlineText(ByVal mode As Integer)
        Dim node As System.Windows.Forms.TreeNode
        node = TreeSearchEngine.FolderTree.SelectedNode
        Dim depth As Integer = 1
        Dim folderCount As Integer      'リスト内のフォルダ項目数
        Dim index As Integer            '対象インデックス
        Dim lastIndex As Integer
        Dim i As Integer

        ' Without extended ranges, the numbering style is forced back to 0 before any output is
        ' built.
        If NorveRaFormat.UseExtendedRanges = False Then Me._numberingStyle = 0

        TreeExporter.OutputText = ""

        If mode = 2 Then
            '一部の場合
            folderCount = DirectCast(TreeSearchEngine.ItemList.Tag, Integer)
            lastIndex = TreeSearchEngine.ItemList.SelectedIndices.Count - 1
            For i = 0 To lastIndex
                index = TreeSearchEngine.ItemList.SelectedIndices(i)

                If index < folderCount Then
                    ' The builder is cleared before each subtree, so each appended block holds
                    ' only that folder's output.
                    TreeExporter.ResetOutputBuilder()         '旧データ配列を初期化
                    AppendNodeTree(node.Nodes(index), 0, depth)
                    TreeExporter.OutputText = TreeExporter.OutputText & TreeExporter.OutputBuilder.ToString
                Else
                    ' mode is switched to 0 at the first file row met, so the ".(((---)))"
                    ' separator is written once, between the folder and file output.
                    If mode = 2 Then
                        mode = 0
                        TreeExporter.OutputText = TreeExporter.OutputText & ControlChars.CrLf & ".(((---)))"
                    End If

                    'リスト内容記録
                    TreeExporter.OutputText = TreeExporter.OutputText & ControlChars.CrLf & "." & Me.FormatNodeLine(DirectCast(TreeSearchEngine.ItemList.Items(index).Tag, Integer))
                End If
            Next
        Else
            '全体処理
            TreeExporter.ResetOutputBuilder()
            AppendNodeTree(node, 0, depth)
            TreeExporter.OutputText = TreeExporter.OutputText & TreeExporter.OutputBuilder.ToString
        End If

        ' The shared builder is cleared again on exit, so no text is carried into the next call.
        TreeExporter.ResetOutputBuilder()     '作業用配列を初期化
    End Sub

#End Region

End Class
