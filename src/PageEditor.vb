' Manages the pages of a tab control used as a notebook. The first FixedPageCount pages are fixed
' and can't be deleted or moved, while the pages after them each hold one text box and can be
' added, renamed, deleted, reordered and restyled through menus. The menu opening handlers decide
' which items are enabled and record the target in txtFcs and inFIni, and the click handlers then
' act on that target, so they rely on the opening handlers having run first. AppendFontEntry
' writes fonts, colors and word wrap into a tab-separated entry format, and ApplyFontAndColorEntry
' reads it back; this format serves the clipboard format copy and paste, the fixed-control
' property string and the text-page save string. Edits set IsDirty to 1, and ReindexPages clears
' it.
Partial Public Class PageEditor

#Region "変数"
    Private Shared arTabPtr As New ArrayList
    ''' <summary>
    ''' Pages with an index below this count are fixed. ReindexPages sets it to the page count at
    ''' that moment, and the delete, move and restore code only touches indices from it upward.
    ''' </summary>
    Public FixedPageCount As Integer = 0                                '不動ページ数
    Private inTPg As Integer
    Public IsDirty As Integer                                           '更新フラグ
    Private tcTE As TabControl                                          'タブコントロール本体
    Private frmMain As MainForm                                         'メインフォーム
    ''' <summary>
    ''' Set by the menu opening handlers; the edit, word-wrap and format handlers act on whatever
    ''' text box it last held.
    ''' </summary>
    Private txtFcs As TextBox                                           '編集対象テキストボックス
    ''' <summary>
    ''' Chosen when the format menu opens. The Box handlers use txtFcs when it is 1 and the form's
    ''' active control otherwise.
    ''' </summary>
    Private inFIni As Integer                                           '対象コントロール種別：1=テキストボックス 2=ツリービュー 3=リストビュー
    Private WithEvents a_CM As ContextMenuStrip                         'コンテキストメニュー：テキストボックス
    ''' <summary>
    ''' Offset into a_CM.Items from which the opening handler addresses entries by position, so
    ''' adding or removing items before that position shifts the indexed entries.
    ''' </summary>
    Private inTbM As Integer                                            'メニュー項目の開始位置
    ''' <summary>
    ''' Shared by the tab-wide and per-control font commands; each of them sets ShowColor before
    ''' showing the dialog.
    ''' </summary>
    Private frmFnt As FontDialog                                        'フォントダイアログ
    Private frmColr As ColorDialog                                      '色指定用ダイアログ
    ''' <summary>
    ''' Element 0 is a TabControl, which SetPageControls enforces. ApplyColorsToPages addresses
    ''' elements 1 to 12 as three groups of four, and the odd and even indices get OddPageColor and
    ''' EvenPageColor.
    ''' </summary>
    Private atrObjs As Control()                                        '全てのコントロール
    ''' <summary>
    ''' When this is 1, atrUse falls back to the tab control alone and BuildClipboardData asks
    ''' before overwriting.
    ''' </summary>
    Private bnfUseD As Integer                                          '利用コントロールセット：0=有効 1=不定
    Public OddPageColor As Color                                        '基本色１
    Public EvenPageColor As Color                                       '基本色２
    Public TextPageColor As Color                                       'テキストページ色
    ''' <summary>
    ''' ApplyFontAndColorEntry reads this value and resets it to 0 at the end of each call, so
    ''' callers set it again before every call.
    ''' </summary>
    Public PasteMode As Integer                                         '書式貼り付けモード：1=背景色を除く
    Private Const key1 As String = "clipFont001"                        'クリップボード用：書式処理用文字列
    ''' <summary>
    ''' Bit 1 means the selected page can move toward the head, and bit 2 means it can move toward
    ''' the tail. UpdateMoveItems rebuilds it.
    ''' </summary>
    Public MoveMask As Integer                                          '移動可能方向
    Friend WithEvents UndoMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterUndo As ToolStripSeparator
    Friend WithEvents CutMenuItem As ToolStripMenuItem
    Friend WithEvents CopyMenuItem As ToolStripMenuItem
    Friend WithEvents CopyAppendMenuItem As ToolStripMenuItem
    Friend WithEvents PasteMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterDelete As ToolStripSeparator
    Friend WithEvents SelectAllMenuItem As ToolStripMenuItem
    Friend WithEvents PageMenuItem As ToolStripMenuItem
    Friend WithEvents RenamePageMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterRename As ToolStripSeparator
    Friend WithEvents NewPageHeadMenuItem As ToolStripMenuItem
    Friend WithEvents NewPageCurMenuItem As ToolStripMenuItem
    Friend WithEvents NewPageTailMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterNewPage As ToolStripSeparator
    Friend WithEvents DeletePageMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteToEndMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteAllMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterDeleteAll As ToolStripSeparator
    Friend WithEvents MoveNextMenuItem As ToolStripMenuItem
    Friend WithEvents MovePrevMenuItem As ToolStripMenuItem
    Friend WithEvents MoveToTailMenuItem As ToolStripMenuItem
    Friend WithEvents MoveToHeadMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterMove As ToolStripSeparator
    Friend WithEvents TextBoxFontMenuItem As ToolStripMenuItem
    Friend WithEvents WordWrapMenuItem As ToolStripMenuItem
    Friend WithEvents PageFontMenuItem As ToolStripMenuItem
    Friend WithEvents ClearPageFontMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterFont As ToolStripSeparator
    Friend WithEvents CopyPageFormatMenuItem As ToolStripMenuItem
    Friend WithEvents PastePageFormatMenuItem As ToolStripMenuItem
    Friend WithEvents ConvertMenuItem As ToolStripMenuItem
    Friend WithEvents TabMenuItem As ToolStripMenuItem
    Friend WithEvents UseMenuItem As ToolStripMenuItem
    Friend WithEvents BoxMenuItem As ToolStripMenuItem
    Friend WithEvents BoxStyleMenuItem As ToolStripMenuItem
    Friend WithEvents ChooseFontMenuItem As ToolStripMenuItem
    Friend WithEvents PasteFontMenuItem As ToolStripMenuItem
    Friend WithEvents ResetFontMenuItem As ToolStripMenuItem
    Friend WithEvents UseLevel3MenuItem As ToolStripMenuItem
    Friend WithEvents UseLevel2MenuItem As ToolStripMenuItem
    Friend WithEvents UseLevel1MenuItem As ToolStripMenuItem
    Friend WithEvents BoxWordWrapMenuItem As ToolStripMenuItem
    Friend WithEvents BoxFontMenuItem As ToolStripMenuItem
    Friend WithEvents BoxClearFontMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterBoxClear As ToolStripSeparator
    Friend WithEvents BoxCopyFormatMenuItem As ToolStripMenuItem
    Friend WithEvents BoxPasteFormatMenuItem As ToolStripMenuItem
    Friend WithEvents SeparatorAfterBoxFormat As ToolStripSeparator
    Friend WithEvents StyleBoxMenuItem As ToolStripMenuItem
    Friend WithEvents ResetBoxMenuItem As ToolStripMenuItem
#End Region

    ''' <summary>
    ''' Returns a one-element array holding just the tab control when no control set was given or
    ''' the set is flagged unusable, so serialization then covers only the tab control's font.
    ''' </summary>
    Private Function atrUse() As Control()
        If atrObjs Is Nothing OrElse bnfUseD = 1 Then Return New Control() {tcTE}
        Return atrObjs
    End Function

    ''' <summary>
    ''' Accepts the array only when its first element is a TabControl; otherwise the set is dropped.
    ''' ReindexPages runs either way, and its ResetPageStyles call puts bnfUseD back to 0, so after
    ''' a rejected array the fallback comes from atrObjs being Nothing.
    ''' </summary>
    Public Sub SetPageControls(ByVal as0() As Control)  'フォームの全てのコントロールをセット
        atrObjs = as0
        If as0 IsNot Nothing Then
            If as0.Length <> 0 AndAlso TypeOf as0(0) Is TabControl Then
                bnfUseD = 0
            Else : atrObjs = Nothing : bnfUseD = 1
            End If
        Else : bnfUseD = 1
        End If
        ReindexPages()
    End Sub

    ''' <summary>
    ''' Treats every page present right now as fixed, calls Select on each page from last to first,
    ''' then restores default styles and clears the dirty flag. Call it once the fixed pages exist
    ''' and before any text page is added, or those text pages become fixed too.
    ''' </summary>
    Public Sub ReindexPages()  'ウインドウの状態・関連オブジェクト初期化
        Dim of5 As TabControl = tcTE
        of5.Select()
        FixedPageCount = of5.TabCount        '全ページセット
        For j As Integer = FixedPageCount - 1 To 0 Step -1  '全ページを順に選択
            of5.TabPages(j).Select()
        Next j
        of5 = Nothing
        ResetPageStyles()
        IsDirty = 0
    End Sub

    ''' <summary>
    ''' Runs before the text-box context menu shows. If the focused control is not a TextBox, it
    ''' disables every item and leaves; otherwise it captures that text box in txtFcs for the click
    ''' handlers.
    ''' </summary>
    Private Sub a_CM_Opening(ByVal wb1 As Object, ByVal wb2 As System.ComponentModel.CancelEventArgs) Handles a_CM.Opening
        '編集メニューの処理
        If TypeOf frmMain.GetActiveControl() Is TextBox Then
            txtFcs = CType(frmMain.GetActiveControl(), TextBox)
        Else
            For Each kobj As ToolStripItem In a_CM.Items
                kobj.Enabled = False
            Next
            Exit Sub
        End If
        With a_CM
            'Undo
            UndoMenuItem.Enabled = txtFcs.CanUndo : .Items(1).Enabled = UndoMenuItem.Enabled
            ' bm1 is reused below for several different conditions, and each reassignment starts a
            ' new group of items.
            Dim bm1 As Boolean = (txtFcs.SelectionLength <> 0)
            CutMenuItem.Enabled = bm1 : CopyMenuItem.Enabled = bm1 : CopyAppendMenuItem.Enabled = bm1 : DeleteMenuItem.Enabled = bm1
            ' ContainsData also answers an empty clipboard, for which Mono's GetDataObject is Nothing.
            PasteMenuItem.Enabled = Clipboard.ContainsData(DataFormats.Text)
            ' Entry 7 stays enabled when either a selection or pastable text exists.
            .Items(7).Enabled = (bm1 OrElse PasteMenuItem.Enabled)
            bm1 = (txtFcs.Text.Length > 0) '内容があれば
            SelectAllMenuItem.Enabled = bm1 : .Items(9).Enabled = bm1
            ' These entries are addressed by position relative to inTbM and require the text box
            ' to have content.
            .Items(inTbM).Enabled = bm1 : .Items(inTbM + 1).Enabled = bm1
            .Items(inTbM + 2).Enabled = bm1
            If IntPtr.Size = 8 Then .Items(inTbM + 2).Enabled = False  'x64ならメニューを無効化
            '書式処理 ページ全般
            bm1 = (bm1 AndAlso NorveRaFormat.DataText.Length > 0)  'データがある
            .Items(inTbM + 7).Enabled = bm1 : .Items(inTbM + 8).Enabled = bm1
            .Items(inTbM + 9).Enabled = bm1 : .Items(13).Enabled = bm1
            ' These three entries are offered only while ActivePageIndex is below 3, which the
            ' format code below treats as the first three pages.
            bm1 = (TreeSearchEngine.ActivePageIndex < 3)
            .Items(inTbM + 4).Enabled = bm1 : .Items(inTbM + 5).Enabled = bm1
            .Items(inTbM + 6).Enabled = bm1
            '書式処理 テキストページ
            Dim lpi As Integer = (inTbM + 3)
            .Items(lpi + 7).Enabled = (txtFcs.Text.Length > 0 AndAlso frmMain.MainTabs.TabPages.Count > 3)
            .Items(lpi + 8).Enabled = True : .Items(lpi + 9).Enabled = True
            .Items(lpi + 10).Enabled = (TreeSearchEngine.JumpCommandText.Length > 0)
            .Items(lpi + 11).Enabled = True
            .Items(lpi + 12).Enabled = True
            .Items(lpi + 13).Enabled = True
            .Items(lpi + 14).Enabled = (TreeSearchEngine.ActivePageIndex >= 3)
            ' Disabled items are hidden rather than greyed, and the first enabled item gets
            ' keyboard selection. The nested single-line If runs both ipC = 1 and Select only for
            ' that first item.
            Dim ipC As Integer = 0  'Visible切替
            For Each kobj As ToolStripItem In .Items
                kobj.Visible = kobj.Enabled
                If kobj.Enabled = True Then If ipC = 0 Then ipC = 1 : kobj.Select()
            Next
        End With
    End Sub

    Public Sub ShowContextMenuAt(ByVal txtC As TextBox)            '編集メニュー
        If TypeOf txtC Is TextBox Then
            ' The / operator gives a Double that VB rounds to even on conversion, so a width of
            ' 101 gives 50 and a width of 103 gives 52.
            Dim centerX As Integer = txtC.Width / 2, centerY As Integer = txtC.Height / 2
            a_CM.Show(txtC, New Point(centerX, centerY))
        End If
    End Sub

    Private Sub UndoMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles UndoMenuItem.Click  '元に戻す
        txtFcs.Undo()
    End Sub

    Private Sub CutMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles CutMenuItem.Click      '切り取り
        txtFcs.Cut()
    End Sub

    Private Sub CopyMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles CopyMenuItem.Click    'コピー
        txtFcs.Copy()
    End Sub

    ''' <summary>
    ''' Prepends any Unicode text already on the clipboard, so clipboard 'ab' plus selection 'cd'
    ''' becomes 'abcd'. With nothing selected the clipboard is left unchanged, and True keeps the
    ''' data after the application exits.
    ''' </summary>
    Private Sub CopyAppendMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles CopyAppendMenuItem.Click  '追記コピー
        Dim clipText As String = txtFcs.SelectedText
        If clipText.Length = 0 Then Exit Sub
        Dim data As IDataObject = Clipboard.GetDataObject()
        If data IsNot Nothing AndAlso data.GetDataPresent(DataFormats.UnicodeText) Then clipText = CStr(data.GetData(DataFormats.UnicodeText)) & clipText
        Clipboard.SetDataObject(clipText, True)
    End Sub

    Private Sub PasteMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles PasteMenuItem.Click   '貼り付け
        txtFcs.Paste()
    End Sub

    Private Sub DeleteMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles DeleteMenuItem.Click '削除
        ' Sends a Delete keystroke instead of editing txtFcs directly, so it acts on the control
        ' that has focus when the keystroke is processed.
        SendKeys.Send("{DEL}")
    End Sub

    Private Sub SelectAllMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles SelectAllMenuItem.Click '全てを選択
        txtFcs.SelectAll()
    End Sub

    ''' <summary>
    ''' Page commands are enabled only when UpdateMoveItems returns 0, meaning movable pages exist
    ''' and a movable page is selected; Delete All only needs movable pages to exist. The handler
    ''' also picks the text box the page commands will act on: the focused text box, or else the
    ''' selected page's first control.
    ''' </summary>
    Private Sub PageMenuItem_DropDownOpening(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles PageMenuItem.DropDownOpening  'ページメニュー
        Dim tcTEt As TabControl = tcTE, bmf As Boolean = (UpdateMoveItems() = 0)
        DeletePageMenuItem.Enabled = bmf : DeleteToEndMenuItem.Enabled = bmf
        DeleteAllMenuItem.Enabled = (tcTEt.TabCount > FixedPageCount) : RenamePageMenuItem.Enabled = bmf
        WordWrapMenuItem.Enabled = bmf : PageFontMenuItem.Enabled = bmf
        ClearPageFontMenuItem.Enabled = bmf : CopyPageFormatMenuItem.Enabled = bmf
        PastePageFormatMenuItem.Enabled = (bmf AndAlso bnClb("clipFont001"))
        NewPageCurMenuItem.Enabled = bmf
        If bmf = True Then
            If TypeOf frmMain.GetActiveControl() Is TextBox = False Then
                txtFcs = CType(tcTEt.SelectedTab.Controls(0), TextBox)
            Else : txtFcs = CType(frmMain.GetActiveControl(), TextBox)
            End If
            ' Compares font objects by reference, so the item is checked only while the text box
            ' still shares the tab control's Font instance, not merely an equal font.
            ClearPageFontMenuItem.Checked = (txtFcs.Font Is tcTEt.Font)
            WordWrapMenuItem.Checked = txtFcs.WordWrap
        End If
        tcTEt = Nothing
    End Sub

    ''' <summary>
    ''' Returns 0 when moves are possible, otherwise a bit set: 1 when no movable page exists, 2
    ''' when the selected page is fixed. With FixedPageCount 3 and six pages, selecting index 3
    ''' gives MoveMask 2 (next only), and index 5 gives 1 (previous only).
    ''' </summary>
    Public Function UpdateMoveItems() As Integer  'ページ不足・不動ページ の判定値を返す
        Dim lpCF As Integer = 0 : MoveMask = 0
        Dim lpa As Integer = tcTE.TabCount '現在のページ数
        Dim lpc As Integer = tcTE.SelectedIndex             '操作するページ
        If lpa <= FixedPageCount Then lpCF = 1                '可動ページなし
        If lpc < FixedPageCount Then lpCF = lpCF + 2      '不動ページ上
        If lpCF <> 0 Then
            MovePrevMenuItem.Enabled = False : MoveToHeadMenuItem.Enabled = False
            MoveNextMenuItem.Enabled = False : MoveToTailMenuItem.Enabled = False
            Return lpCF
        End If
        MovePrevMenuItem.Enabled = (FixedPageCount < lpc) : MoveToHeadMenuItem.Enabled = MovePrevMenuItem.Enabled
        MoveNextMenuItem.Enabled = (lpc < lpa - 1) : MoveToTailMenuItem.Enabled = MoveNextMenuItem.Enabled
        If MovePrevMenuItem.Enabled = True Then MoveMask += 1
        If MoveNextMenuItem.Enabled = True Then MoveMask += 2
        Return lpCF
    End Function

    Public Sub RenamePage(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles RenamePageMenuItem.Click  'ページのタイトル変更
        Dim titleForm As New PageTitleForm
        titleForm.TopMost = frmMain.TopMost
        Dim lps As String
        Dim tgTp As TabPage = tcTE.SelectedTab
        Dim result As DialogResult
        Dim titleBox As TextBox = titleForm.TitleTextBox
        titleForm.Text = "ページのタイトル変更"
        ' Tab titles have the form 'N:title', with N the 1-based index. The digits of N and the
        ' colon are cut off for editing and put back on save, so index 9 skips three characters of
        ' '10:abc' and edits 'abc'.
        lps = tgTp.Text.Substring((tcTE.SelectedIndex + 1).ToString.Length + 1)
        titleBox.Text = lps
        result = titleForm.ShowDialog()
        If result <> DialogResult.OK Then
            titleForm.Dispose()
        Else
            If titleBox.Text <> lps Then
                lps = titleBox.Text
                tgTp.Text = (tcTE.SelectedIndex + 1).ToString & ":" & lps
                IsDirty = 1
            End If
            titleForm.Dispose()
            ' A title starting with '#' makes the page's text box read-only, and any other title
            ' makes it editable. This runs on every OK, even when the title did not change.
            CType(tgTp.Controls(0), TextBox).ReadOnly = (lps.Length >= 1 AndAlso lps.Chars(0) = "#"c)
            titleBox = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Maps the clicked item to the position passed to InsertPage by its Tag difference from
    ''' NewPageHeadMenuItem: 1 gives the slot after the selected page, 2 and any call from the
    ''' context menu give -1, and anything else gives 0. The new page is then offered for renaming
    ''' through RenamePage, which works on the selected tab.
    ''' </summary>
    Public Sub AddPage(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles NewPageHeadMenuItem.Click, NewPageCurMenuItem.Click, NewPageTailMenuItem.Click  '新規ページ
        Dim lpo As Integer
        If CType(wb1, ToolStripMenuItem).GetCurrentParent() Is a_CM Then
            lpo = -1
        Else
            lpo = DirectCast(CType(wb1, ToolStripMenuItem).Tag, Integer) - DirectCast(NewPageHeadMenuItem.Tag, Integer)
            If lpo = 1 Then
                lpo = tcTE.SelectedIndex + 1
            ElseIf lpo = 2 Then
                lpo = -1
            Else
                lpo = 0
            End If
        End If
        ' The leading '0' matches the head layout that RestoreTextPages passes to InsertPage,
        ' where the first character is the format flag.
        InsertPage(lpo, "0無題", "", "")
        IsDirty = 1
        RenamePage(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Removes the selected movable page after confirmation and ignores fixed pages. Later pages
    ''' are renumbered down by one before the removal, so deleting index 3 of six pages turns '5:x'
    ''' at index 4 into '4:x'. The selection then stays at the same index, or moves back one when
    ''' the last page was deleted.
    ''' </summary>
    Public Sub DeletePage(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles DeletePageMenuItem.Click  'ページの削除（選択中ページ）
        Dim lpo As Integer, lpa As Integer, lpz As Integer, lpy As Integer
        Dim tgTp() As TabPage
        Dim tcTEt As TabControl = tcTE
        lpo = tcTEt.SelectedIndex
        lpa = tcTEt.TabCount
        If lpo < FixedPageCount Then Exit Sub
        Dim ipC As Integer = haTAk("ページ '" & tcTEt.TabPages(lpo).Text & "' を削除します。", "現在のページの削除")
        If ipC = 0 Then Exit Sub
        tcTEt.Select()
        ' lpz is the last index into the array of following pages. It is -1 when the last page is
        ' deleted, so the array stays unallocated and both loops are skipped.
        lpz = lpa - 1 - (lpo + 1)
        If lpz >= 0 Then ReDim tgTp(lpz)
        lpy = lpo + 1
        For j As Integer = 0 To lpz
            tgTp(j) = tcTEt.TabPages(lpy) : lpy += 1
        Next
        tcTEt.SuspendLayout()
        lpy = lpo + 1
        For j As Integer = 0 To lpz
            ' The old number at index lpy is lpy + 1, so that number's digit count is cut before
            ' the new number lpy is prefixed. This handles '10:' becoming '9:'.
            tgTp(j).Text = lpy.ToString & tgTp(j).Text.Substring((lpy + 1).ToString.Length)
            lpy += 1
        Next
        Dim tgTpA As TabPage = tcTEt.TabPages(lpo)
        tcTEt.TabPages.Remove(tgTpA)
        tgTpA.Dispose()
        If lpo = lpa - 1 Then lpo -= 1
        If lpo >= 0 Then tcTEt.SelectedIndex = lpo
        tcTEt.ResumeLayout()
        IsDirty = 1
        tcTEt = Nothing
    End Sub

    ''' <summary>
    ''' Removes pages from the last one down to the selected one, going backwards so the indices
    ''' still to be removed stay valid. Each page's first control is disposed before the page
    ''' itself.
    ''' </summary>
    Private Sub DeleteToEndMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles DeleteToEndMenuItem.Click    '末尾ページまでを削除
        Dim lpa As Integer, lpz As Integer, lpo As Integer
        Dim tcTEt As TabControl = tcTE
        lpa = tcTEt.TabCount - 1
        lpo = tcTEt.SelectedIndex
        If lpo < FixedPageCount Then Exit Sub
        Dim ipC As Integer = haTAk("ページ '" & tcTEt.TabPages(lpo).Text & "' から末尾のページまでを削除します。", "現在のページから末尾まで削除")
        If ipC = 0 Then Exit Sub
        tcTEt.SuspendLayout()
        For lpz = lpa To lpo Step -1
            tcTEt.Select() : Dim tgTp As TabPage = tcTEt.TabPages(lpz)
            tcTEt.TabPages.Remove(tgTp)
            If tgTp.Controls.Count >= 1 Then tgTp.Controls(0).Dispose()
            tgTp.Dispose()
        Next
        ' Selection goes to the page before the removed range, or to index 0 when that page is
        ' fixed. With FixedPageCount 3, deleting from index 5 selects 4, and deleting from index 3
        ' selects 0. With no fixed pages the selection is left to the tab control.
        lpo -= 1
        If FixedPageCount >= 1 Then
            If lpo < FixedPageCount Then lpo = 0
            tcTEt.SelectedIndex = lpo
        End If
        tcTEt.ResumeLayout()
        tcTEt = Nothing
        IsDirty = 1
    End Sub

    Private Sub DeleteAllMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles DeleteAllMenuItem.Click      'すべてのページの削除
        Dim ipC As Integer = haTAk("すべてのページを削除します。", "すべてのページの削除")
        If ipC = 0 Then Exit Sub
        ClearAllPages()
        IsDirty = 1
    End Sub

    ''' <summary>
    ''' Appends a warning that deletion can't be undone and returns the result of
    ''' Utilities.ConfirmOkCancel; callers treat 0 as cancel.
    ''' </summary>
    Private Function haTAk(ByVal str1 As String, ByVal str2 As String) As Integer  'メッセージ作成
        str1 &= vbCrLf & "ページは完全に削除されます。後から取り消すことはできません。"
        Return Utilities.ConfirmOkCancel(str1, str2)
    End Function

    ''' <summary>
    ''' Removes each movable page from the last down to FixedPageCount, returning at once when there
    ''' are none. When fixed pages exist, the selection is kept if it was on a fixed page and set to
    ''' 0 otherwise.
    ''' </summary>
    Public Sub ClearAllPages()  '不動ページを除いた全てを削除
        Dim tcTEt As TabControl = tcTE
        Dim lpY As Integer = tcTEt.TabCount - 1 '全ページ数
        If FixedPageCount > lpY Then Exit Sub
        Dim lpo As Integer = tcTEt.SelectedIndex
        If lpo >= FixedPageCount Then lpo = 0
        tcTEt.SuspendLayout()
        For lpz As Integer = lpY To FixedPageCount Step -1
            tcTEt.Select() : Dim tgTp As TabPage = tcTEt.TabPages(lpz)
            tcTEt.TabPages.Remove(tgTp)
            If tgTp.Controls.Count >= 1 Then tgTp.Controls(0).Dispose()
            tgTp.Dispose()
        Next
        If FixedPageCount >= 1 Then tcTEt.SelectedIndex = lpo
        tcTEt.ResumeLayout()
        tcTEt = Nothing
    End Sub

    ''' <summary>
    ''' Swaps the selected page with the next one by removing the next page and reinserting it at
    ''' the selected index, after swapping the numbers in both titles. At index 8, '9:a' becomes
    ''' '10:a' and '10:b' becomes '9:b', because each Substring cuts the old number's own digit
    ''' count.
    ''' </summary>
    Public Sub MovePageNext(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles MoveNextMenuItem.Click  '次へ移動
        Dim lpo As Integer, lpa As Integer
        Dim tcTEt As TabControl = tcTE
        lpo = tcTEt.SelectedIndex : lpa = tcTEt.TabCount - 1
        ' Stops when there are no movable pages, the selection is fixed, or it is already last.
        If lpa <= FixedPageCount OrElse lpo < FixedPageCount OrElse lpo = lpa Then Exit Sub
        tcTEt.Select()
        Dim tgTpA As TabPage = tcTEt.TabPages(lpo), tgTpB As TabPage = tcTEt.TabPages(lpo + 1)
        tgTpA.Text = (lpo + 2).ToString & tgTpA.Text.Substring((lpo + 1).ToString.Length)
        tgTpB.Text = (lpo + 1).ToString & tgTpB.Text.Substring((lpo + 2).ToString.Length)
        tcTEt.SuspendLayout()
        ' Remove and Insert move a page the same way under .NET and Mono; assigning a page that
        ' is already in the collection to TabPages(i) drops the page at i under Mono.
        tcTEt.TabPages.Remove(tgTpB) : tcTEt.TabPages.Insert(lpo, tgTpB)
        tcTEt.SelectedIndex = lpo + 1
        tcTEt.ResumeLayout() : IsDirty = 1 : tcTEt = Nothing
    End Sub

    ''' <summary>
    ''' The guard uses &lt;= so the first movable page, at FixedPageCount, can't move into the fixed
    ''' pages. Removing the previous page shifts the selected one down by one, so inserting at lpo
    ''' puts the previous page right after it.
    ''' </summary>
    Public Sub MovePagePrevious(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles MovePrevMenuItem.Click  '前へ移動
        Dim lpo As Integer, lpa As Integer
        Dim tcTEt As TabControl = tcTE
        lpo = tcTEt.SelectedIndex : lpa = tcTEt.TabCount - 1
        If lpa <= FixedPageCount OrElse lpo <= FixedPageCount Then Exit Sub
        tcTEt.Select()
        Dim tgTpA As TabPage = tcTEt.TabPages(lpo), tgTpB As TabPage = tcTEt.TabPages(lpo - 1)
        tgTpA.Text = lpo.ToString & tgTpA.Text.Substring((lpo + 1).ToString.Length)
        tgTpB.Text = (lpo + 1).ToString & tgTpB.Text.Substring(lpo.ToString.Length)
        tcTEt.SuspendLayout()
        tcTEt.TabPages.Remove(tgTpB) : tcTEt.TabPages.Insert(lpo, tgTpB)
        tcTEt.SelectedIndex = lpo - 1
        tcTEt.ResumeLayout() : IsDirty = 1 : tcTEt = Nothing
    End Sub

    ''' <summary>
    ''' Moves the selected page to the end. Each page after it is renumbered down by one, and the
    ''' moved page takes number lpa + 1, the page count. The later pages are then removed and
    ''' inserted one by one starting at the old index, which places them ahead of the moved page in
    ''' their original order.
    ''' </summary>
    Private Sub MoveToTailMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles MoveToTailMenuItem.Click  '末尾へ移動
        Dim lpo As Integer, lpa As Integer, lpz As Integer, lpy As Integer
        Dim tcTEt As TabControl = tcTE
        lpo = tcTEt.SelectedIndex : lpa = tcTEt.TabCount - 1
        ' lpz is the index of the last element in the array of following pages; a negative value
        ' means the selection is already last.
        lpz = lpa - lpo - 1
        If lpa <= FixedPageCount OrElse lpo < FixedPageCount OrElse lpz < 0 Then Exit Sub
        tcTEt.Select()
        Dim tgTp(lpz), tgTpA As TabPage
        lpy = lpo + 1
        For j As Integer = 0 To lpz
            tgTp(j) = tcTEt.TabPages(lpy) : lpy += 1
        Next
        lpy = lpo + 1
        For j As Integer = 0 To lpz
            tgTp(j).Text = lpy.ToString & tgTp(j).Text.Substring((lpy + 1).ToString.Length)
            lpy += 1
        Next
        tgTpA = tcTEt.TabPages(lpo)
        tgTpA.Text = (lpa + 1).ToString & tgTpA.Text.Substring((lpo + 1).ToString.Length)
        tcTEt.SuspendLayout()
        lpy = lpo
        For j As Integer = 0 To lpz
            tcTEt.TabPages.Remove(tgTp(j)) : tcTEt.TabPages.Insert(lpy, tgTp(j)) : lpy += 1
        Next
        tcTEt.SelectedIndex = lpa
        tcTEt.ResumeLayout() : IsDirty = 1 : tcTEt = Nothing
    End Sub

    ''' <summary>
    ''' Moves the selected page to FixedPageCount. The pages in between get numbers raised by one,
    ''' and the moved page gets FixedPageCount + 1. lpz &lt; 0 means the selection is at or before
    ''' the first movable slot, which also covers fixed pages.
    ''' </summary>
    Private Sub MoveToHeadMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles MoveToHeadMenuItem.Click  '先頭へ移動
        Dim lpo As Integer, lpa As Integer, lpz As Integer, lpy As Integer
        Dim tcTEt As TabControl = tcTE
        lpo = tcTEt.SelectedIndex : lpa = tcTEt.TabCount - 1 : lpz = lpo - FixedPageCount - 1
        If lpa <= FixedPageCount OrElse lpz < 0 Then Exit Sub
        tcTEt.Select()
        Dim tgTp(lpz), ttgTp As TabPage
        lpy = FixedPageCount
        For j As Integer = 0 To lpz
            tgTp(j) = tcTEt.TabPages(lpy) : lpy += 1
        Next
        ' lpy starts at FixedPageCount + 1, the current 1-based number of the first page in the
        ' array, and each page's new number is one more.
        lpy = FixedPageCount + 1
        For j As Integer = 0 To lpz
            tgTp(j).Text = (lpy + 1).ToString & tgTp(j).Text.Substring(lpy.ToString.Length)
            lpy += 1
        Next
        ttgTp = tcTEt.TabPages(lpo)
        ttgTp.Text = (FixedPageCount + 1).ToString & ttgTp.Text.Substring((lpo + 1).ToString.Length)
        tcTEt.SuspendLayout()
        ' Each page before the moved one goes behind it in turn, which leaves it first.
        For j As Integer = 0 To lpz
            tcTEt.TabPages.Remove(tgTp(j)) : tcTEt.TabPages.Insert(lpo, tgTp(j))
        Next
        tcTEt.SelectedIndex = FixedPageCount
        tcTEt.ResumeLayout() : IsDirty = 1 : tcTEt = Nothing
    End Sub

    Private Sub TextBoxFontMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles TextBoxFontMenuItem.Click    'フォントダイアログから設定
        ' Forwards to the tab-wide font dialog, so this item changes the font of the whole tab
        ' control rather than one text box.
        ChooseFontMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub WordWrapMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles WordWrapMenuItem.Click 'ワードラップ切替
        txtFcs.WordWrap = Not txtFcs.WordWrap
        IsDirty = 1
    End Sub

    Private Sub PageFontMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles PageFontMenuItem.Click     'フォントの変更
        ' The page-level font, clear, copy and paste items set inFIni to 1 and reuse the
        ' per-control handlers, so they act on txtFcs as chosen by the page menu's opening
        ' handler.
        inFIni = 1 : BoxFontMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub ClearPageFontMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles ClearPageFontMenuItem.Click     'フォントの初期化
        inFIni = 1 : BoxClearFontMenuItem_Click(Nothing, Nothing)
    End Sub

    Public Sub OnCopyFormatClick(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles CopyPageFormatMenuItem.Click '書式のコピー
        inFIni = 1 : BoxCopyFormatMenuItem_Click(Nothing, Nothing)
    End Sub

    Public Sub OnPasteFormatClick(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles PastePageFormatMenuItem.Click '書式の貼り付け
        inFIni = 1 : BoxPasteFormatMenuItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the per-control submenu when a movable page is selected or the focused control's Name
    ''' matches one in the fixed control set. It records in inFIni whether that control is a text
    ''' box, tree view or list view; other control types hide the submenu.
    ''' </summary>
    Private Sub ConvertMenuItem_DropDownOpening(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles ConvertMenuItem.DropDownOpening '書式メニュー
        Dim showBoxMenu As Integer = 0
        UseMenuItem.Enabled = (tcTE.TabCount > 0)
        Dim frm As MainForm = frmMain
        If tcTE.SelectedIndex >= FixedPageCount Then
            showBoxMenu = 1
        Else
            Dim lpN As String = frm.GetActiveControl().Name
            For Each ctl As Control In atrUse()
                If ctl.Name = lpN Then showBoxMenu = 1 : Exit For
            Next
        End If
        If showBoxMenu = 1 Then
            If TypeOf frm.GetActiveControl() Is TextBox Then
                BoxMenuItem.Text = "現在のテキストボックス(&P)"
                inFIni = 1
                txtFcs = CType(frm.GetActiveControl(), TextBox)
            ElseIf TypeOf frm.GetActiveControl() Is TreeView Then
                BoxMenuItem.Text = "現在のツリービュー(&P)"
                inFIni = 2
            ElseIf TypeOf frm.GetActiveControl() Is ListView Then
                BoxMenuItem.Text = "現在のリストビュー(&P)"
                inFIni = 3
            Else
                showBoxMenu = 0
            End If
        End If
        BoxMenuItem.Visible = (showBoxMenu = 1)
        frm = Nothing
    End Sub

    Private Sub TabMenuItem_DropDownOpening(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles TabMenuItem.DropDownOpening  'タブ全体メニュー
        PasteFontMenuItem.Enabled = bnClb("clipFont001")
        ' Reset is enabled only while the tab control holds a Font object other than its parent's;
        ' setting it to Nothing makes it share its parent's font again.
        ResetFontMenuItem.Enabled = Not (tcTE.Font Is tcTE.Parent.Font)
    End Sub

    Private Sub ChooseFontMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles ChooseFontMenuItem.Click 'タブ全体のフォントダイアログ
        Dim frmFont As FontDialog = frmFnt
        ' ShowColor is off because only the tab control's font is changed here.
        frmFont.Color = tcTE.ForeColor : frmFont.ShowColor = False : frmFont.Font = tcTE.Font
        If frmFont.ShowDialog = DialogResult.OK Then Cursor.Current = Cursors.WaitCursor : tcTE.Font = frmFont.Font : IsDirty = 1 : Cursor.Current = Cursors.Default
        frmFont = Nothing
    End Sub

    Private Sub PasteFontMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles PasteFontMenuItem.Click '書式のペースト
        Dim lpS As String = ""
        If bnClb(lpS, "clipFont001") < 0 Then MsgBox("貼り付けるデータが不正です。") : Exit Sub
        If lpS.Length <= 1 Then Exit Sub
        ' The clipboard body starts with a one-character flag and a tab, because fnFHCopy writes
        ' it with an empty extra field. Chars(0) is therefore the flag, and Substring(2) is the
        ' tab-separated fields.
        ApplyFontAndColorEntry(tcTE, lpS.Chars(0), lpS.Substring(2)) : IsDirty = 1
    End Sub

    Private Sub ResetFontMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles ResetFontMenuItem.Click   'タブ全体のフォント初期化
        If tcTE.Font Is tcTE.Parent.Font Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        ' Setting Font to Nothing lets the tab control inherit its parent's font, which is what
        ' the guard above compares against by reference.
        tcTE.Font = Nothing : IsDirty = 1
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub UseMenuItem_DropDownOpening(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles UseMenuItem.DropDownOpening    '一括設定メニュー
        If FixedPageCount < 0 Then Exit Sub
        ' Level 2 needs movable pages, and level 3 needs fixed pages.
        UseLevel2MenuItem.Enabled = (tcTE.TabCount > FixedPageCount)
        UseLevel3MenuItem.Enabled = (FixedPageCount > 0)
    End Sub

    Private Sub UseLevelMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles UseLevel3MenuItem.Click, UseLevel2MenuItem.Click, UseLevel1MenuItem.Click  '一括リセット
        ' 3 - Tag gives a bit set for ApplyStyleToPages: Tag 0 resets both fixed controls and text
        ' pages, Tag 1 only text pages (bit 2), Tag 2 only fixed controls (bit 1), and Tag 3 or
        ' more does nothing.
        Dim level As Integer = 3 - DirectCast(CType(wb1, ToolStripMenuItem).Tag, Integer)
        If level > 0 Then
            ApplyStyleToPages(level)
            IsDirty = 1
        End If
    End Sub

    Private Sub BoxMenuItem_DropDownOpening(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles BoxMenuItem.DropDownOpening  '現在のコントロールメニュー
        ' Relies on inFIni set by the format menu's opening handler; when it is neither 1 nor 2,
        ' the active control is cast to ListView.
        If inFIni = 1 Then
            BoxClearFontMenuItem.Checked = (txtFcs.Font Is tcTE.Font)
            BoxWordWrapMenuItem.Checked = txtFcs.WordWrap
            BoxWordWrapMenuItem.Visible = True
        ElseIf inFIni = 2 Then
            BoxWordWrapMenuItem.Visible = False
            BoxClearFontMenuItem.Checked = (CType(frmMain.GetActiveControl(), TreeView).Font Is tcTE.Font)
        Else
            BoxWordWrapMenuItem.Visible = False
            BoxClearFontMenuItem.Checked = (CType(frmMain.GetActiveControl(), ListView).Font Is tcTE.Font)
        End If
        BoxClearFontMenuItem.Enabled = True
        BoxPasteFormatMenuItem.Enabled = bnClb("clipFont001")
    End Sub

    Private Sub BoxWordWrapMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles BoxWordWrapMenuItem.Click  'ワードラップ切替
        txtFcs.WordWrap = Not txtFcs.WordWrap
        IsDirty = 1
    End Sub

    Private Sub BoxFontMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles BoxFontMenuItem.Click  'フォントと文字色の設定
        Dim ctlT As Control
        If inFIni = 1 Then ctlT = txtFcs Else ctlT = frmMain.GetActiveControl()
        Dim frmFont As FontDialog = frmFnt
        frmFont.ShowColor = True
        frmFont.Color = ctlT.ForeColor
        frmFont.Font = ctlT.Font
        If frmFont.ShowDialog() = DialogResult.OK Then
            Cursor.Current = Cursors.WaitCursor
            ctlT.Font = frmFont.Font : ctlT.ForeColor = frmFont.Color
            IsDirty = 1
            Cursor.Current = Cursors.Default
        End If
        frmFont = Nothing
    End Sub

    Private Sub BoxClearFontMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles BoxClearFontMenuItem.Click  'フォントの初期化
        Dim ctlT As Control
        If inFIni = 1 Then ctlT = txtFcs Else ctlT = frmMain.GetActiveControl()
        IsDirty = 1
        ' Toggles the font. A control sharing the tab control's Font instance gets its own clone,
        ' which looks the same but no longer follows later changes to the tab font. Any other
        ' control has its font cleared so it inherits, and its text color set to the default.
        If ctlT.Font Is tcTE.Font Then
            ctlT.Font = CType(tcTE.Font.Clone(), Font)
        Else
            ctlT.Font = Nothing : ctlT.ForeColor = Control.DefaultForeColor
        End If
    End Sub

    Private Sub BoxCopyFormatMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles BoxCopyFormatMenuItem.Click '書式のコピー
        fnFHCopy(1)
    End Sub

    ''' <summary>
    ''' Writes one format entry for the target to the clipboard under the custom 'clipFont001'
    ''' format. The font is a clone compared against Nothing, so the entry always carries the full
    ''' font fields with flag '1'. vl2 = 0 leaves out the background color, and word wrap is
    ''' recorded only for text boxes.
    ''' </summary>
    Private Sub fnFHCopy(ByVal vl2 As Integer)
        Dim txtOng As Control
        If inFIni = 1 Then txtOng = txtFcs Else txtOng = frmMain.GetActiveControl()
        Dim lpSt As New System.Text.StringBuilder, lpSc As New System.Text.StringBuilder, lpF As Font
        lpF = CType(txtOng.Font.Clone(), Font)
        If inFIni = 1 Then
            AppendFontEntry(lpSt, lpSc, "", lpF, Nothing, IIf(vl2 = 0, Nothing, txtOng.BackColor), txtOng.ForeColor, txtFcs.WordWrap)
        Else : AppendFontEntry(lpSt, lpSc, "", lpF, Nothing, IIf(vl2 = 0, Nothing, txtOng.BackColor), txtOng.ForeColor, Nothing)
        End If
        lpF.Dispose()
        Try
            ' Only the entry body in lpSc goes to the clipboard, and True keeps it after the
            ' application exits; a failure is shown to the user.
            Dim sdt As New DataObject("clipFont001", lpSc.ToString) : Clipboard.SetDataObject(sdt, True)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub StyleBoxMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles StyleBoxMenuItem.Click  '背景色の変更
        Dim ctlT As Control
        If inFIni = 1 Then ctlT = txtFcs Else ctlT = frmMain.GetActiveControl()
        Dim frmC As ColorDialog = frmColr
        frmC.Color = ctlT.BackColor
        ' The dialog is configured once: SolidColorOnly is False only until this block sets it, so
        ' later calls keep the dialog's custom colors.
        If Not frmC.SolidColorOnly Then
            frmC.AllowFullOpen = True
            frmC.FullOpen = False
            frmC.AnyColor = True
            frmC.SolidColorOnly = True
            frmC.ShowHelp = True
            frmC.CustomColors = New Integer() {14745599, 16449525, 16777215, 0}
        End If
        If frmC.ShowDialog() = DialogResult.OK Then
            ' The background changes, and the dirty flag is set, only when the ARGB value differs.
            If ctlT.BackColor.ToArgb <> frmC.Color.ToArgb Then
                ctlT.BackColor = frmC.Color
                IsDirty = 1
            End If
        End If
        frmC = Nothing
        tcTE.Refresh()
    End Sub

    ''' <summary>
    ''' Resets the target according to ResetOptionsForm. Button 5 cancels. Mode bit 1 clears a font
    ''' that differs from the parent's, and any mode other than exactly 1 goes on to reset the
    ''' background. The background color follows ActivePageIndex and the main form's ViewMode: text
    ''' pages use TextPageColor, ViewMode 1 and 2 use OddPageColor and EvenPageColor, and otherwise
    ''' FolderTree gets OddPageColor and other controls get EvenPageColor.
    ''' </summary>
    Private Sub ResetBoxMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles ResetBoxMenuItem.Click  '現在のコントロールの書式リセット
        Dim lpiB As Integer = 5
        Dim lpiM As Integer = 3
        Dim frmR As New ResetOptionsForm
        With frmR
            .TopMost = frmMain.TopMost
            ._operationMode = 1
            .ShowDialog()
            lpiB = ._chosenButton
            lpiM = ._selectedMode
            .Dispose()
        End With
        frmR = Nothing
        Dim lpF As Color
        If lpiB = 5 Then Exit Sub  '閉じるボタン＝キャンセル
        Dim ctlT As Control
        If inFIni = 1 Then ctlT = txtFcs Else ctlT = frmMain.GetActiveControl()
        If (lpiM And 1) = 1 Then
            If bnfCFo(ctlT) Then
                ' lpF is never assigned, so it holds the default Color, Color.Empty, which
                ' WinForms treats as inheriting the parent's text color.
                ctlT.Font = Nothing : ctlT.ForeColor = lpF
                IsDirty = 1
            End If
            If lpiM = 1 Then Exit Sub
        End If
        Dim lpC As Color
        If TreeSearchEngine.ActivePageIndex >= 3 Then
            lpC = TextPageColor
        ElseIf frmMain.ViewMode = 1 Then
            lpC = OddPageColor
        ElseIf frmMain.ViewMode = 2 Then
            lpC = EvenPageColor
        ElseIf ctlT Is TreeSearchEngine.FolderTree Then
            lpC = OddPageColor
        Else
            lpC = EvenPageColor
        End If
        If bnfCFo(lpC, ctlT.BackColor) Then ctlT.BackColor = lpC
    End Sub

    ''' <summary>
    ''' Button 1 works on the current page. For ActivePageIndex 0 to 2 it passes 2 raised to that
    ''' index (1, 2 or 4) as the group mask; for a text page it resets that page's text box
    ''' directly. Buttons 2 and 3 map to masks 15 (all groups and text pages) and 8 (text pages
    ''' only), and any other button maps to 7 (the three fixed groups).
    ''' </summary>
    Private Sub BoxStyleMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles BoxStyleMenuItem.Click  'ページ書式の一括リセット
        Dim lpiM As Integer
        Dim lpiB As Integer = 5
        lpiM = 3
        Dim frmR As New ResetOptionsForm
        With frmR
            .TopMost = frmMain.TopMost
            ._operationMode = 0
            .ShowDialog()
            lpiB = ._chosenButton
            lpiM = ._selectedMode
            .Dispose()
        End With
        frmR = Nothing
        Dim ctlT As Control
        Dim lpF As Color
        If lpiB = 5 Then Exit Sub  '閉じるボタン＝キャンセル
        If lpiB = 1 Then
            lpiB = TreeSearchEngine.ActivePageIndex
            If lpiB < 3 Then
                lpiB = CInt(Math.Pow(2, lpiB))
                Utilities.Options.ApplyColorsToPages(lpiB, lpiM)
            Else
                ' Here lpiB holds ActivePageIndex and is used as the tab index of the current text
                ' page.
                ctlT = tcTE.TabPages(lpiB).Controls(0)
                If (lpiM And 1) = 1 AndAlso bnfCFo(tcTE.TabPages(lpiB).Controls(0)) Then
                    ctlT.Font = Nothing : ctlT.ForeColor = lpF
                End If
                If (lpiM And 2) = 2 AndAlso bnfCFo(ctlT.BackColor, TextPageColor) Then ctlT.BackColor = TextPageColor
                ctlT = Nothing
            End If
        Else
            If lpiB = 2 Then
                lpiB = 15
            ElseIf lpiB = 3 Then
                lpiB = 8
            Else
                lpiB = 7
            End If
            Utilities.Options.ApplyColorsToPages(lpiB, lpiM)
        End If
    End Sub

    ''' <summary>
    ''' Both overloads set IsDirty when they return True, so callers that act on the result don't
    ''' set it themselves. This one compares Font objects by reference with the parent's.
    ''' </summary>
    Private Function bnfCFo(ByVal txtI As Control) As Boolean   'フォントが親と異なるかどうか
        If txtI.Font IsNot txtI.Parent.Font Then IsDirty = 1 : Return True
        Return False
    End Function

    Private Function bnfCFo(ByVal col1 As Color, ByVal col2 As Color) As Boolean   '色が異なるかどうか
        If col1.ToArgb <> col2.ToArgb Then IsDirty = 1 : Return True
        Return False
    End Function

    ''' <summary>
    ''' Pastes a copied format entry. lpiK tells ResetOptionsForm the context: 10 for ContentBox or
    ''' FolderTree on the first three pages, 20 for other controls there, and 30 on text pages. The
    ''' dialog returns the target in lpiMd (5 cancel, 1 this control, 2 the page's pair or each text
    ''' page, 3 or 4 the panes) and the content in lpiC (1 format without background, 2 background
    ''' only, 3 both).
    ''' </summary>
    Private Sub BoxPasteFormatMenuItem_Click(ByVal wb1 As Object, ByVal wb2 As System.EventArgs) Handles BoxPasteFormatMenuItem.Click '書式の貼り付け
        Dim lpS As String = ""
        Dim lpForeC As Color
        Dim aoTxtFc, aoTxtFc2 As Control
        If bnClb(lpS, "clipFont001") < 0 Then Utilities.ShowInformation("貼り付けるデータが不正です。", "書式の貼り付け") : Exit Sub
        If lpS.Length <= 1 Then Exit Sub

        If inFIni = 1 Then aoTxtFc = txtFcs Else aoTxtFc = frmMain.GetActiveControl()

        Dim lpiMd As Integer = 5 '貼り付け先
        Dim lpiC As Integer = 3  '貼り付け内容　1=書式 2=背景色
        Dim lpiK As Integer = 30
        If TreeSearchEngine.ActivePageIndex < 3 Then
            If TreeSearchEngine.ContentBox Is aoTxtFc OrElse TreeSearchEngine.FolderTree Is aoTxtFc Then
                lpiK = 10
            Else : lpiK = 20
            End If
        Else : lpiK = 30
        End If

        Dim frmPst As New ResetOptionsForm
        With frmPst
            .TopMost = frmMain.TopMost
            ._operationMode = lpiK
            ._targetPageName = BoxMenuItem.Text
            .ShowDialog()
            lpiMd = ._chosenButton
            lpiC = ._selectedMode
            .Dispose()
        End With
        If lpiMd = 5 Then Exit Sub  '閉じるボタン＝キャンセル

        If lpiC = 2 Then    '背景色だけの場合
            ' The background field follows a tab as '10' plus eight hex digits, so the digits
            ' start three characters past the tab: in '...\t10FF336699\t' they are 'FF336699'. Any
            ' parse failure ends the paste.
            Dim lpiPrt As Integer = lpS.IndexOf(vbTab & "10")
            If lpiC < 0 Then Exit Sub
            Try
                lpForeC = Color.FromArgb(Integer.Parse(lpS.Substring(lpiPrt + 3, 8), System.Globalization.NumberStyles.HexNumber))
            Catch
                Exit Sub
            End Try
        End If

        If lpiMd >= 3 Then  'ペインを指定した場合
            ' lpN selects which of each pane's two controls get the paste: bit 1 the tree or file
            ' list, bit 2 the path or name box. Choice 3 gives both, and choice 4 gives only the
            ' first, or only the second when ViewMode is 1 or more.
            Dim lpN As Integer = 3
            If lpiMd = 4 Then
                lpN = 1
                If frmMain.ViewMode >= 1 Then lpN = 2
            End If
            Dim aoCtls As PaneLayout = frmMain.FirstPaneSettings
            Dim inRei As Integer = 0
            ' PasteMode 1 makes ApplyFontAndColorEntry skip the background field. It must be set
            ' before each call because that method resets it.
            If (lpiC And 2) = 0 Then inRei = 1
            ' The first pass uses FirstPaneSettings and the second uses ListSplit. The third and
            ' fourth both use TextSplit, since aoCtls changes only after the first two passes.
            For ij As Integer = 0 To 3
                If lpiK = 10 Then
                    aoTxtFc = aoCtls.Tree
                    If aoCtls.ActiveSide = 0 Then aoTxtFc2 = aoCtls.PathBox Else aoTxtFc2 = aoCtls.NameBox
                Else
                    aoTxtFc = aoCtls.FileList
                    If aoCtls.ActiveSide = 0 Then aoTxtFc2 = aoCtls.NameBox Else aoTxtFc2 = aoCtls.PathBox
                End If
                If lpiC <> 2 Then
                    If (lpN And 1) = 1 Then PasteMode = inRei : ApplyFontAndColorEntry(aoTxtFc, lpS.Chars(0), lpS.Substring(2))
                    If (lpN And 2) = 2 Then PasteMode = inRei : ApplyFontAndColorEntry(aoTxtFc2, lpS.Chars(0), lpS.Substring(2))
                Else
                    If (lpN And 1) = 1 Then aoTxtFc.BackColor = lpForeC  '背景色
                    If (lpN And 2) = 2 Then aoTxtFc2.BackColor = lpForeC  '背景色
                End If
                If ij = 0 Then aoCtls = frmMain.ListSplit
                If ij = 1 Then aoCtls = frmMain.TextSplit
            Next
            IsDirty = 1
        Else
            If lpiC = 2 Then  '背景色貼り付け
                IsDirty = 1
                If lpiMd = 1 Then
                    aoTxtFc.BackColor = lpForeC
                ElseIf lpiMd = 2 Then
                    If lpiK = 10 Then
                        TreeSearchEngine.ContentBox.BackColor = lpForeC
                        TreeSearchEngine.FolderTree.BackColor = lpForeC
                    ElseIf lpiK = 20 Then
                        TreeSearchEngine.DetailBox.BackColor = lpForeC
                        TreeSearchEngine.ItemList.BackColor = lpForeC
                    Else  '全ページへ背景貼り付け
                        Dim lpx As Integer = tcTE.TabCount - 1
                        ' Only movable pages get the background, and bnfCFo marks the document
                        ' dirty only where the color actually changes.
                        For ij As Integer = FixedPageCount To lpx
                            aoTxtFc = tcTE.TabPages(ij).Controls(0)
                            If bnfCFo(aoTxtFc.BackColor, lpForeC) Then aoTxtFc.BackColor = lpForeC
                        Next ij
                    End If
                End If
            Else '書式貼り付け
                IsDirty = 1
                If lpiMd = 1 Then
                    If lpiC = 1 Then PasteMode = 1
                    ApplyFontAndColorEntry(aoTxtFc, lpS.Chars(0), lpS.Substring(2))
                Else
                    Dim lpiRE As Integer = 0
                    ' lpiRE 1 keeps the copied background off the targets when the background bit
                    ' of lpiC is not chosen.
                    If (lpiC And 2) = 0 Then lpiRE = 1
                    If lpiK <= 20 Then
                        If lpiK = 10 Then
                            aoTxtFc = TreeSearchEngine.ContentBox
                            aoTxtFc2 = TreeSearchEngine.FolderTree
                        Else
                            aoTxtFc = TreeSearchEngine.DetailBox
                            aoTxtFc2 = TreeSearchEngine.ItemList
                        End If
                        PasteMode = lpiRE : ApplyFontAndColorEntry(aoTxtFc, lpS.Chars(0), lpS.Substring(2))
                        PasteMode = lpiRE : ApplyFontAndColorEntry(aoTxtFc2, lpS.Chars(0), lpS.Substring(2))
                    Else
                        Dim lpEnd As Integer = tcTE.TabCount - 1
                        For ij As Integer = FixedPageCount To lpEnd
                            aoTxtFc = tcTE.TabPages(ij).Controls(0)
                            PasteMode = lpiRE
                            ApplyFontAndColorEntry(aoTxtFc, lpS.Chars(0), lpS.Substring(2))
                        Next ij
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any exception, including one raised when the data object is Nothing, counts as the format
    ''' not being present.
    ''' </summary>
    Private Function bnClb(ByVal formatName As String) As Boolean  'クリップボード調査
        Dim isPresent As Boolean
        Try
            isPresent = Clipboard.GetDataObject.GetDataPresent(formatName)
        Catch
            isPresent = False
        End Try
        Return isPresent
    End Function

    ''' <summary>
    ''' Returns 0 with the data in stR, -1 when the data has one character or less, -2 when the
    ''' format is absent, and -3 on any exception; callers only test for a negative result.
    ''' </summary>
    Private Function bnClb(ByRef stR As String, ByVal atS As String) As Integer  'クリップボード調査
        stR = ""
        Try
            Dim data As IDataObject = Clipboard.GetDataObject
            If data.GetDataPresent(atS) Then
                stR = CStr(data.GetData(atS))
                If stR.Length <= 1 Then Return -1
            Else : Return -2
            End If
        Catch
            Return -3
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Takes MouseEventArgs despite its name. The sender must be a TextBox, which gets focus before
    ''' its caret position is saved.
    ''' </summary>
    Private Sub lkTP_KeyDown(ByVal atC As Object, ByVal aoK As MouseEventArgs)
        CType(atC, TextBox).Select()
        TreeSearchEngine.SaveCaretPosition(CType(atC, TextBox))
    End Sub

    ''' <summary>
    ''' Any event wired here just marks the document dirty.
    ''' </summary>
    Private Sub txtPMDi(ByVal atC As Object, ByVal aoE As EventArgs)
        IsDirty = 1
    End Sub

    Private Sub KeyEventTP(ByVal atC As Object, ByVal aoK As KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Makes the text box read-only when the selected tab's title, after its first colon, starts
    ''' with '#', as in '4:#memo'; it never clears ReadOnly. The length check ensures a character
    ''' follows the colon.
    ''' </summary>
    Private Sub OPEstxtP(ByVal argv1 As Object, ByVal argv2 As EventArgs)
        Dim txtO As TextBox = CType(argv1, TextBox)
        Dim lps As String = tcTE.SelectedTab.Text
        Dim lpo As Integer = lps.IndexOf(":"c)
        If lps.Length >= lpo + 2 AndAlso lps.Chars(lpo + 1) = "#"c Then txtO.ReadOnly = True
    End Sub

    Private Sub mSmdXp(ByVal atC As Object, ByVal aoK As EventArgs)
        TreeSearchEngine.SelectWordAt(CType(atC, TextBox), TreeSearchEngine.PreviousCaretPosition)
    End Sub

    ''' <summary>
    ''' Reads one entry body. Flag '0' resets font and text color so they are inherited, and honours
    ''' only background ('10') and word wrap ('21'). Flag '1' starts from the tab control's font,
    ''' overrides name, size, bold, italic and charset from fields 00 to 04, applies background,
    ''' text color ('20') and wrap, then builds a point-size Font. Pieces shorter than three
    ''' characters, such as the empty one after the final tab, are skipped.
    ''' </summary>
    Public Sub ApplyFontAndColorEntry(ByVal ctlT As Control, ByVal chK As Char, ByVal strD As String)  '書式データをコントロールへ反映
        Dim fnN As String = Nothing, fnS As String = Nothing, fnB As String = Nothing, fnI As String = Nothing, fnC As String = Nothing
        Dim lpF As Color
        Try
            Dim lpM As Integer
            With ctlT
                If chK = "0"c Then
                    .Font = Nothing : .ForeColor = lpF
                    lpM = -1
                    ' An empty body under flag '0' ends here, after PasteMode is reset, because
                    ' Exit Sub skips the reset at the end.
                    If strD.Length = 0 Then PasteMode = 0 : Exit Sub
                Else
                    lpM = 1
                    Dim ns As Font = tcTE.Font
                    fnN = ns.Name
                    fnS = ns.Size.ToString("0.00")
                    fnB = CStr(IIf(ns.Bold, "1", "0"))
                    fnI = CStr(IIf(ns.Italic, "1", "0"))
                    fnC = ns.GdiCharSet.ToString("X2")
                    ns = Nothing
                End If
                For Each lpT As String In strD.Split(ControlChars.Tab)
                    If lpM = 1 Then
                        If lpT.Length >= 3 Then
                            Select Case lpT.Substring(0, 2)
                                Case "00" : fnN = lpT.Substring(2)
                                Case "01" : fnS = lpT.Substring(2)
                                Case "02" : fnB = lpT.Substring(2)
                                Case "03" : fnI = lpT.Substring(2)
                                Case "04" : fnC = lpT.Substring(2)
                                Case "10"
                                    ' The background is skipped while PasteMode is 1.
                                    If PasteMode <> 1 Then .BackColor = Color.FromArgb(Integer.Parse(lpT.Substring(2, 8), System.Globalization.NumberStyles.HexNumber))
                                Case "20"
                                    .ForeColor = Color.FromArgb(Integer.Parse(lpT.Substring(2, 8), System.Globalization.NumberStyles.HexNumber))
                                Case "21"
                                    If TypeOf ctlT Is TextBox Then CType(ctlT, TextBox).WordWrap = CBool(IIf(CStr(lpT.Chars(2)) = "0", False, True))
                            End Select
                        End If
                    Else
                        If lpT.Length >= 3 Then
                            Select Case lpT.Substring(0, 2)
                                Case "10"
                                    .BackColor = Color.FromArgb(Integer.Parse(lpT.Substring(2, 8), System.Globalization.NumberStyles.HexNumber))
                                Case "21"
                                    If TypeOf ctlT Is TextBox Then CType(ctlT, TextBox).WordWrap = CBool(IIf(CStr(lpT.Chars(2)) = "0", False, True))
                            End Select
                        End If
                    End If
                Next
                If lpM = 1 Then
                    Dim fsT As FontStyle = CType(IIf(fnB = "0", FontStyle.Regular, FontStyle.Bold), FontStyle)
                    If fnI = "1" Then fsT = fsT Or FontStyle.Italic
                    ' For example, the body '00Arial\t0110.50\t021\t' over a regular tab font
                    ' yields Arial 10.5 pt bold, with italic and charset taken from the tab
                    ' control's font.
                    ctlT.Font = New Font(fnN, Single.Parse(fnS), fsT, GraphicsUnit.Point, Byte.Parse(fnC, System.Globalization.NumberStyles.HexNumber))
                End If
            End With
        Catch ex As Exception
        End Try
        ' Exceptions above are swallowed, so fields applied before a bad one stay applied.
        ' PasteMode returns to 0 whether or not parsing failed.
        PasteMode = 0
    End Sub

#Region "現在のDatastring（テキストボックスの構造）を返す"    'テキストボックスのAppearance再現用
    ''' <summary>
    ''' Serializes the tab control and the fixed control set: four hex digits give the entry count,
    ''' then comes one four-digit length per entry, then the entry bodies. Entry 0 compares the tab
    ''' control's font with its parent's, and the rest compare each control's font with the tab
    ''' font. When bnfUseD is 1, the user must confirm first, and a refusal returns an empty string.
    ''' </summary>
    Public Function BuildClipboardData(ByVal hp As Integer, ByVal tp As Integer, ByVal lp As Integer) As String
        Dim ns As Font = tcTE.Font
        Dim sts As New System.Text.StringBuilder, scs As New System.Text.StringBuilder
        If bnfUseD = 1 Then
            If Utilities.ConfirmYesNoDefault("元のファイルの不動ページのプロパティ復元データが現在のデータにより新しく設定し直されます。", "注意！") = 0 Then Return ""
            bnfUseD = 0
        End If
        Dim aoCtrls() As Control = atrUse()
        sts.Append(aoCtrls.Length.ToString("X4"))
        AppendFontEntry(sts, scs, "", ns, tcTE.Parent.Font, Nothing, Nothing, Nothing)
        For j As Integer = 1 To aoCtrls.Length - 1
            If TypeOf aoCtrls(j) Is TextBox Then
                Dim lpoL As Integer = j
                ' Within each group of four, a nonzero hp, tp or lp swaps positions 3 and 4, 7 and
                ' 8, or 11 and 12, so slot 3 then records control 4's state and slot 4 records
                ' control 3's.
                If (j = 3 OrElse j = 4) AndAlso hp <> 0 Then
                    lpoL = If(j = 3, 4, 3)
                ElseIf (j = 7 OrElse j = 8) AndAlso tp <> 0 Then
                    lpoL = If(j = 7, 8, 7)
                ElseIf (j = 11 OrElse j = 12) AndAlso lp <> 0 Then
                    lpoL = If(j = 11, 12, 11)
                End If
                AppendFontEntry(sts, scs, "", aoCtrls(lpoL).Font, ns, aoCtrls(lpoL).BackColor, aoCtrls(lpoL).ForeColor, CType(aoCtrls(lpoL), TextBox).WordWrap)
            Else : AppendFontEntry(sts, scs, "", aoCtrls(j).Font, ns, aoCtrls(j).BackColor, aoCtrls(j).ForeColor, Nothing)
            End If
        Next
        Return sts.ToString() + scs.ToString()
    End Function

    ''' <summary>
    ''' Appends one entry body to scT and its length as four hex digits to stT. The body starts with
    ''' '0' when nowF is the very object chgF, and then only wrap and background follow. Otherwise
    ''' it starts with '1', followed by fields 00 name, 01 size, 02 bold, 03 italic, 04 charset and
    ''' optionally 20 text color. strE sits right after the flag, and each piece ends with a tab, so
    ''' '0' with an empty strE is two characters and adds '0002' to stT.
    ''' </summary>
    Public Sub AppendFontEntry(ByVal stT As System.Text.StringBuilder, ByVal scT As System.Text.StringBuilder, ByVal strE As String, ByVal nowF As Font, ByVal chgF As Font, ByVal bakC As Object, ByVal forC As Object, ByVal warp As Object)  '現在のFont状態を返す
        Dim oldL As Integer = scT.Length
        If nowF Is chgF Then            '変更なし
            scT.Append("0" & strE & ChrW(9))
        Else
            Dim sc As Font = nowF
            scT.Append("1" & strE & ChrW(9))
            scT.Append("00" & sc.Name & ChrW(9))
            scT.Append("01" & sc.Size.ToString("0.00") & ChrW(9))
            scT.Append("02" & CStr(IIf(sc.Bold, "1", "0")) & ChrW(9))
            scT.Append("03" & CStr(IIf(sc.Italic, "1", "0")) & ChrW(9))
            scT.Append("04" & sc.GdiCharSet.ToString("X2") & ChrW(9))
            ' The text color is written only with a full font entry, which matches the reader,
            ' since it ignores '20' under flag '0'.
            If forC IsNot Nothing Then scT.Append("20" & CType(forC, Color).ToArgb.ToString("X8") & ChrW(9))
            sc = Nothing
        End If
        If warp IsNot Nothing Then scT.Append("21" & CStr(IIf(CBool(warp), "1", "0")) & ChrW(9))
        If bakC IsNot Nothing Then scT.Append("10" & CType(bakC, Color).ToArgb.ToString("X8") & ChrW(9))
        stT.Append((scT.Length - oldL).ToString("X4"))
    End Sub

#End Region

    ''' <summary>
    ''' Reverses BuildClipboardData and applies each entry to the control at the same index in
    ''' atrUse. It checks that the count is nonzero, that the length table fits, and that the
    ''' lengths add up exactly to the rest of the string; '0001' + '0002' + '0' + tab is ten
    ''' characters and passes. When the count differs from the number of controls, only the tab
    ''' control's entry is applied, bnfUseD becomes 1 and the error message is shown.
    ''' </summary>
    Public Sub RestorePageProperties(ByVal stT As String)  '不動ページのプロパティ復元
        If stT.Length = 0 Then Exit Sub  'データがない場合
        bnfUseD = 0 : Dim ctls() As Control = atrUse()
        ' ResetPageStyles also clears the contents of the fixed text boxes, trees and lists before
        ' the entries are applied.
        ResetPageStyles()
        Try
            Dim lps As Integer = Integer.Parse(stT.Substring(0, 4), System.Globalization.NumberStyles.HexNumber)
            If lps = 0 OrElse lps * 4 + 4 > stT.Length Then Throw New Exception
            Dim iv As Integer = lps - 1, ary(iv) As Integer, ptr As Integer = 4, pts As Integer = 0, lpr As Integer = 4
            For ij As Integer = 0 To iv  'ページデータの数分だけ長さを読込
                ary(ij) = Integer.Parse(stT.Substring(ptr, lpr), System.Globalization.NumberStyles.HexNumber)
                ptr += lpr : pts += ary(ij)
            Next
            If ptr + pts <> stT.Length Then Throw New Exception
            If lps <> ctls.Length Then iv = 0 : bnfUseD = 1
            Dim st1 As String, ip1 As Integer, icr As String
            For ij As Integer = 0 To iv
                st1 = stT.Substring(ptr, ary(ij))
                ' The head before the first tab is the flag alone here, because these entries are
                ' written with an empty extra field.
                ip1 = st1.IndexOf(vbTab) : icr = st1.Substring(0, ip1)
                st1 = st1.Substring(ip1 + 1)
                ApplyFontAndColorEntry(ctls(ij), icr.Chars(0), st1)
                ptr += ary(ij)
            Next
            If bnfUseD = 1 Then Throw New Exception
        Catch ex As Exception
            bnfUseD = 1
            MsgBox(stT & ControlChars.NewLine & ex.ToString() & ControlChars.NewLine & ex.Message & ControlChars.NewLine _
                       & "不動ページのプロパティ復元データが不正です")
        End Try
    End Sub

#Region "テキストページのデータ復元生成"
    ''' <summary>
    ''' Serializes the movable pages: the count in four hex digits, then per page a four-digit entry
    ''' length and an eight-digit text length, then each page's entry followed by its text. The
    ''' title without its 'N:' prefix goes into the entry's extra field, so the head reads flag plus
    ''' title. With no movable pages the result is '0000'.
    ''' </summary>
    Public Function BuildPageProperties() As String 'テキストページのファイル保存用データ作成
        Dim TC As TabControl = tcTE
        Dim stx As Font = tcTE.Font
        Dim lpa As Integer = TC.TabCount
        Dim lpaT As Integer = lpa - FixedPageCount
        If lpaT <= 0 Then Return 0.ToString("X4")
        Dim aTnt As New System.Text.StringBuilder(lpaT.ToString("X4")), sSnt As New System.Text.StringBuilder
        Dim sTb As String
        For ci As Integer = FixedPageCount To lpa - 1
            sTb = TC.TabPages(ci).Text.Substring((ci + 1).ToString.Length + 1)
            With CType(TC.TabPages(ci).Controls(0), TextBox)
                AppendFontEntry(aTnt, sSnt, sTb, .Font, stx, .BackColor, .ForeColor, .WordWrap)
                aTnt.Append(.Text.Length.ToString("X8"))
                sSnt.Append(.Text)
            End With
        Next
        Return aTnt.ToString() + sSnt.ToString()
    End Function

    ''' <summary>
    ''' Reads the BuildPageProperties format. Lengths alternate between four and eight hex digits,
    ''' at least twelve digits per page must be present, and the lengths must add up to the
    ''' remaining string before any page is touched. Only then are the movable pages removed and
    ''' rebuilt in order through InsertPage, using the head, the text and the format fields.
    ''' </summary>
    Public Sub RestoreTextPages(ByVal atR As String)
        If atR.Length = 0 Then Exit Sub  'データがない場合
        Dim ipC As Integer = 0
        Try
            Dim lpS As Integer = Integer.Parse(atR.Substring(0, 4), System.Globalization.NumberStyles.HexNumber)
            ' ipC marks that the count was read; only a failure before this point clears the pages
            ' in the handler.
            ipC = 1
            If lpS = 0 Then    'ページなし
                If atR.Length = 4 Then Exit Sub Else Throw New Exception
            End If
            If lpS * 12 + 4 > atR.Length Then Throw New Exception
            Dim iv As Integer = lpS * 2 - 1
            Dim skt(iv) As Integer, prt As Integer = 4, pts As Integer = 0, lpr As Integer = 4
            For ij As Integer = 0 To iv  'ページデータの数分だけ長さを読込
                skt(ij) = Integer.Parse(atR.Substring(prt, lpr), System.Globalization.NumberStyles.HexNumber)
                prt += lpr : pts += skt(ij)
                If lpr = 4 Then lpr = 8 Else lpr = 4
            Next
            If prt + pts <> atR.Length Then Throw New Exception  'データ整合性
            ClearAllPages()
            Dim st1 As String, stT As String, ip1 As Integer
            For ci As Integer = 0 To iv Step 2
                st1 = atR.Substring(prt, skt(ci))
                ip1 = st1.IndexOf(vbTab) : stT = st1.Substring(0, ip1)  'ヘッド
                st1 = st1.Substring(ip1 + 1)  '書式
                InsertPage(-1, stT, atR.Substring(prt + skt(ci), skt(ci + 1)), st1) : prt += skt(ci) + skt(ci + 1)
            Next
        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.NewLine & "テキストページの復元データが不正です")
            If ipC = 0 Then ClearAllPages()
        End Try
    End Sub
#End Region

#Region "全体のフォントの再設定"
    ''' <summary>
    ''' Resets the fixed control set to defaults. Fonts and text colors are inherited; backgrounds
    ''' alternate OddPageColor for odd indices and EvenPageColor for even ones, with index 0 left
    ''' alone; word wrap is turned on; and contents of text boxes, trees and lists are cleared. It
    ''' always sets bnfUseD to 0.
    ''' </summary>
    Public Sub ResetPageStyles()
        Dim lpF As Color
        bnfUseD = 0
        If atrObjs Is Nothing Then
            tcTE.Font = Nothing : tcTE.ForeColor = lpF
        Else
            Dim ic As Integer = 0
            For Each ctls As Control In atrObjs
                Dim ct As Control = ctls
                ct.Font = Nothing : ct.ForeColor = lpF
                If ic = 0 Then
                ElseIf ic Mod 2 = 1 Then
                    ct.BackColor = OddPageColor
                Else
                    ct.BackColor = EvenPageColor
                End If
                ic += 1
                If TypeOf ctls Is TextBox Then
                    CType(ctls, TextBox).WordWrap = True : CType(ctls, TextBox).Clear()
                ElseIf TypeOf ctls Is TreeView Then
                    CType(ctls, TreeView).Nodes.Clear()
                ElseIf TypeOf ctls Is ListView Then
                    CType(ctls, ListView).Items.Clear()
                End If
                ct = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works like ResetPageStyles for fonts, text colors and word wrap only; contents and
    ''' backgrounds stay as they are.
    ''' </summary>
    Public Sub ClearPageFonts()
        Dim lpF As Color
        If atrObjs Is Nothing Then
            tcTE.Font = Nothing : tcTE.ForeColor = lpF
        Else
            For Each ctls As Control In atrObjs
                Dim ct As Control = ctls
                ct.Font = Nothing : ct.ForeColor = lpF
                If TypeOf ctls Is TextBox Then CType(ctls, TextBox).WordWrap = True
                ct = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' Bit 1 clears fonts and text colors of the fixed controls after index 0, and bit 2 clears
    ''' those of each movable page's text box; both need atrObjs to be set.
    ''' </summary>
    Public Sub ApplyStyleToPages(ByVal vl0 As Integer)   'フォント文字色のリセット
        Dim lpF As Color
        If (vl0 And 1) = 1 Then
            If atrObjs IsNot Nothing Then
                For j As Integer = 1 To atrObjs.Length - 1
                    With atrObjs(j)
                        .Font = Nothing : .ForeColor = lpF
                    End With
                Next
            End If
        End If
        If (vl0 And 2) = 2 Then
            If atrObjs IsNot Nothing Then
                For j As Integer = FixedPageCount To tcTE.TabCount - 1
                    With tcTE.TabPages(j).Controls(0)
                        .Font = Nothing : .ForeColor = lpF
                    End With
                Next
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' vl0 selects the targets and vl1 what to reset (bit 1 font and text color, bit 2 background).
    ''' Bits 1, 2 and 4 stand for the control groups at indices 1 to 4, 5 to 8 and 9 to 12, and bit
    ''' 8 for the movable pages, so vl0 = 5 resets the first and third groups. Backgrounds follow
    ''' the same odd and even rule as ResetPageStyles, and text pages get TextPageColor.
    ''' </summary>
    Public Sub ApplyColorsToPages(ByVal vl0 As Integer, ByVal vl1 As Integer) 'フォント文字色背景色のリセット
        Dim lpF As Color
        Dim ij As Integer = 1, fC As Integer = 1
        Dim lpa As Integer, Obj As Control
        Do
            If ij >= 10 Then Exit Do
            ' The group bits index atrObjs without checking it, so it must hold at least thirteen
            ' controls whenever one of them is set.
            If (vl0 And fC) = fC Then
                lpa = ij + 3
                For lpo As Integer = ij To lpa
                    Obj = atrObjs(lpo)
                    If (vl1 And 1) = 1 AndAlso bnfCFo(atrObjs(lpo)) Then
                        Obj.Font = Nothing : Obj.ForeColor = lpF
                    End If
                    If (vl1 And 2) = 2 Then
                        If lpo Mod 2 = 1 Then
                            If bnfCFo(Obj.BackColor, OddPageColor) Then Obj.BackColor = OddPageColor
                        Else
                            If bnfCFo(Obj.BackColor, EvenPageColor) Then Obj.BackColor = EvenPageColor
                        End If
                    End If
                    Obj = Nothing
                Next lpo
            End If
            ij = ij + 4
            ' fC doubles per group, and the loop ends once it reaches 8, after the third group.
            fC = fC * 2 : If fC = 8 Then Exit Do
        Loop
        If (vl0 And 8) = 8 Then  'テキストページ
            If atrObjs IsNot Nothing Then
                Dim ipEnd As Integer = tcTE.TabCount - 1
                For ip As Integer = FixedPageCount To ipEnd
                    Dim aoTxtBx As Control = tcTE.TabPages(ip).Controls(0)
                    If (vl1 And 1) = 1 AndAlso bnfCFo(tcTE.TabPages(ip).Controls(0)) Then
                        aoTxtBx.Font = Nothing : aoTxtBx.ForeColor = lpF
                    End If
                    If (vl1 And 2) = 2 AndAlso bnfCFo(aoTxtBx.BackColor, TextPageColor) Then aoTxtBx.BackColor = TextPageColor
                    aoTxtBx = Nothing
                Next ip
            End If
        End If
        tcTE.Refresh()
    End Sub

End Class
