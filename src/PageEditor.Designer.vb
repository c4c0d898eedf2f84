Partial Public Class PageEditor

    ''' <summary>
    ''' textPageMenu and formatMenu become PageMenuItem and ConvertMenuItem, so their
    ''' DropDownOpening handlers run for the main menu's テキストページ and 書式 menus.
    ''' </summary>
    Public Sub New(ByVal tabs As TabControl, ByVal owner As MainForm, ByVal textPageMenu As ToolStripMenuItem, ByVal formatMenu As ToolStripMenuItem)
        tcTE = tabs : frmMain = owner
        frmFnt = New FontDialog : frmColr = New ColorDialog
        ' The designer colours of the fixed pages: odd positions LightYellow, even ones MintCream.
        OddPageColor = Color.LightYellow : EvenPageColor = Color.MintCream : TextPageColor = Color.White

        'テキストボックスの編集メニュー
        UndoMenuItem = New ToolStripMenuItem("元に戻す(&U)")
        SeparatorAfterUndo = New ToolStripSeparator
        CutMenuItem = New ToolStripMenuItem("切り取り(&T)")
        CopyMenuItem = New ToolStripMenuItem("コピー(&C)")
        CopyAppendMenuItem = New ToolStripMenuItem("追記コピー(&K)")
        PasteMenuItem = New ToolStripMenuItem("貼り付け(&P)")
        DeleteMenuItem = New ToolStripMenuItem("削除(&D)")
        SeparatorAfterDelete = New ToolStripSeparator
        SelectAllMenuItem = New ToolStripMenuItem("全てを選択(&A)")
        a_CM = New ContextMenuStrip
        a_CM.Items.AddRange(New ToolStripItem() {UndoMenuItem, SeparatorAfterUndo, CutMenuItem, CopyMenuItem, CopyAppendMenuItem,
                            PasteMenuItem, DeleteMenuItem, SeparatorAfterDelete, SelectAllMenuItem, New ToolStripSeparator})
        ' a_CM_Opening addresses the rest by offset from here (18 items, inTbM to inTbM + 17):
        ' open, parent folder, properties, separator, jumps 1-3, analysis jumps 1-3, text page
        ' jump, jump copy, label, link, then separator, format copy/paste and new page.
        inTbM = a_CM.Items.Count
        With frmMain
            a_CM.Items.Add(.MenuItem24.Text, .MenuItem24.Image, AddressOf .HandleNavigateBackClicked)
            a_CM.Items.Add(.MenuItem25.Text, Nothing, AddressOf .HandleNavigateHomeClicked)
            a_CM.Items.Add(.MenuItem27.Text, Nothing, AddressOf .HandleNavigateForwardClicked)
            a_CM.Items.Add(New ToolStripSeparator)
            ' OnTabMenuClick reads the page and jump kind from the caption, so the texts are copied.
            For Each mi As ToolStripMenuItem In New ToolStripMenuItem() {.MenuItem072, .MenuItem082, .MenuItem092, .ZoomInMenuItem, .ZoomOutMenuItem, .ZoomResetMenuItem}
                a_CM.Items.Add(mi.Text, mi.Image, AddressOf .OnTabMenuClick)
            Next
            a_CM.Items.Add(.MenuItem102.Text, Nothing, AddressOf .OnNavigateClick)
            a_CM.Items.Add(.MenuItem152.Text, Nothing, AddressOf .BuildJumpCommand)
            a_CM.Items.Add(.MenuItem162.Text, Nothing, AddressOf .RunTextAction)
            a_CM.Items.Add(.MenuItem172.Text, Nothing, AddressOf .InsertCommandText)
        End With
        a_CM.Items.Add(New ToolStripSeparator)
        a_CM.Items.Add("書式のコピー(&F)", Nothing, AddressOf OnCopyFormatClick)
        a_CM.Items.Add("書式の貼り付け(&G)...", Nothing, AddressOf OnPasteFormatClick)
        ' AddPage appends when the clicked item belongs to a_CM.
        a_CM.Items.Add("新規ページ(&N)", Nothing, AddressOf AddPage)

        'テキストページメニュー
        RenamePageMenuItem = New ToolStripMenuItem("ページのタイトル変更(&R)...")
        SeparatorAfterRename = New ToolStripSeparator
        NewPageHeadMenuItem = New ToolStripMenuItem("新規ページを先頭に追加(&H)")
        NewPageCurMenuItem = New ToolStripMenuItem("新規ページを現在のページの後に追加(&I)")
        NewPageTailMenuItem = New ToolStripMenuItem("新規ページを末尾に追加(&E)")
        ' AddPage takes the offset from NewPageHeadMenuItem's Tag: 0 head, 1 after current, 2 end.
        NewPageHeadMenuItem.Tag = 0 : NewPageCurMenuItem.Tag = 1 : NewPageTailMenuItem.Tag = 2
        SeparatorAfterNewPage = New ToolStripSeparator
        DeletePageMenuItem = New ToolStripMenuItem("ページの削除(&D)")
        DeleteToEndMenuItem = New ToolStripMenuItem("末尾ページまでを削除(&Z)")
        DeleteAllMenuItem = New ToolStripMenuItem("すべてのページの削除(&A)")
        SeparatorAfterDeleteAll = New ToolStripSeparator
        MoveNextMenuItem = New ToolStripMenuItem("次へ移動(&N)")
        MovePrevMenuItem = New ToolStripMenuItem("前へ移動(&P)")
        MoveToTailMenuItem = New ToolStripMenuItem("末尾へ移動(&L)")
        MoveToHeadMenuItem = New ToolStripMenuItem("先頭へ移動(&T)")
        SeparatorAfterMove = New ToolStripSeparator
        TextBoxFontMenuItem = New ToolStripMenuItem("フォントダイアログから設定(&O)...")
        WordWrapMenuItem = New ToolStripMenuItem("ワードラップ(&W)")
        PageFontMenuItem = New ToolStripMenuItem("フォントの変更(&F)...")
        ClearPageFontMenuItem = New ToolStripMenuItem("フォントの初期化(&K)")
        SeparatorAfterFont = New ToolStripSeparator
        CopyPageFormatMenuItem = New ToolStripMenuItem("書式のコピー(&C)")
        PastePageFormatMenuItem = New ToolStripMenuItem("書式の貼り付け(&V)...")
        PageMenuItem = textPageMenu
        PageMenuItem.DropDownItems.AddRange(New ToolStripItem() {RenamePageMenuItem, SeparatorAfterRename,
            NewPageHeadMenuItem, NewPageCurMenuItem, NewPageTailMenuItem, SeparatorAfterNewPage,
            DeletePageMenuItem, DeleteToEndMenuItem, DeleteAllMenuItem, SeparatorAfterDeleteAll,
            MoveNextMenuItem, MovePrevMenuItem, MoveToTailMenuItem, MoveToHeadMenuItem, SeparatorAfterMove,
            TextBoxFontMenuItem, WordWrapMenuItem, PageFontMenuItem, ClearPageFontMenuItem, SeparatorAfterFont,
            CopyPageFormatMenuItem, PastePageFormatMenuItem})

        '書式メニュー
        TabMenuItem = New ToolStripMenuItem("タブ全体(&T)")
        ChooseFontMenuItem = New ToolStripMenuItem("フォントの設定(&F)...")
        PasteFontMenuItem = New ToolStripMenuItem("書式の貼り付け(&V)")
        ResetFontMenuItem = New ToolStripMenuItem("フォントの初期化(&R)")
        TabMenuItem.DropDownItems.AddRange(New ToolStripItem() {ChooseFontMenuItem, PasteFontMenuItem, ResetFontMenuItem})
        UseMenuItem = New ToolStripMenuItem("一括設定(&U)")
        ' UseLevelMenuItem_Click resets with 3 - Tag: 3 all pages, 2 text pages, 1 fixed pages.
        UseLevel3MenuItem = New ToolStripMenuItem("すべてのページのフォントと文字色をリセット(&3)")
        UseLevel2MenuItem = New ToolStripMenuItem("テキストページのフォントと文字色をリセット(&2)")
        UseLevel1MenuItem = New ToolStripMenuItem("1～3ページのフォントと文字色をリセット(&1)")
        UseLevel3MenuItem.Tag = 0 : UseLevel2MenuItem.Tag = 1 : UseLevel1MenuItem.Tag = 2
        UseMenuItem.DropDownItems.AddRange(New ToolStripItem() {UseLevel3MenuItem, UseLevel2MenuItem, UseLevel1MenuItem})
        ' ConvertMenuItem_DropDownOpening replaces this caption with the focused control's kind.
        BoxMenuItem = New ToolStripMenuItem("現在のコントロール(&P)")
        BoxWordWrapMenuItem = New ToolStripMenuItem("ワードラップ(&W)")
        BoxFontMenuItem = New ToolStripMenuItem("フォントと文字色の設定(&F)...")
        BoxClearFontMenuItem = New ToolStripMenuItem("フォントの初期化(&I)")
        SeparatorAfterBoxClear = New ToolStripSeparator
        BoxCopyFormatMenuItem = New ToolStripMenuItem("書式のコピー(&C)")
        BoxPasteFormatMenuItem = New ToolStripMenuItem("書式の貼り付け(&V)...")
        SeparatorAfterBoxFormat = New ToolStripSeparator
        StyleBoxMenuItem = New ToolStripMenuItem("背景色の変更(&B)...")
        ResetBoxMenuItem = New ToolStripMenuItem("書式のリセット(&R)...")
        BoxMenuItem.DropDownItems.AddRange(New ToolStripItem() {BoxWordWrapMenuItem, BoxFontMenuItem, BoxClearFontMenuItem,
            SeparatorAfterBoxClear, BoxCopyFormatMenuItem, BoxPasteFormatMenuItem, SeparatorAfterBoxFormat, StyleBoxMenuItem, ResetBoxMenuItem})
        BoxStyleMenuItem = New ToolStripMenuItem("ページ書式の一括リセット(&R)...")
        ConvertMenuItem = formatMenu
        ConvertMenuItem.DropDownItems.AddRange(New ToolStripItem() {TabMenuItem, UseMenuItem, BoxMenuItem, BoxStyleMenuItem})
    End Sub

    ''' <summary>
    ''' position -1 appends, a position inside the fixed pages becomes the first movable slot, and
    ''' any other value is the index the page takes. head is the style flag followed by the title.
    ''' The new page is selected, so AddPage's rename acts on it.
    ''' </summary>
    Public Sub InsertPage(ByVal position As Integer, ByVal head As String, ByVal text As String, ByVal style As String)  'テキストページの挿入
        If position < 0 Then
            position = tcTE.TabCount
        ElseIf position < FixedPageCount Then
            position = FixedPageCount
        End If
        Dim txtP As New TextBox
        txtP.Multiline = True : txtP.ScrollBars = ScrollBars.Both : txtP.Dock = DockStyle.Fill
        txtP.HideSelection = False : txtP.MaxLength = 0 : txtP.BackColor = TextPageColor
        txtP.ContextMenuStrip = a_CM
        txtP.Text = text
        Dim tgTp As New TabPage((position + 1).ToString & ":" & head.Substring(1))
        ' The box is control 0 before the page joins the tab control, because selecting the page
        ' makes MainForm read Controls(0) as a TextBox.
        tgTp.Controls.Add(txtP)
        ApplyFontAndColorEntry(txtP, head.Chars(0), style)
        txtP.ReadOnly = head.Substring(1).StartsWith("#")
        ' Attached after the text is set, so restoring a page does not mark the document changed.
        AddHandler txtP.MouseDown, AddressOf lkTP_KeyDown
        AddHandler txtP.TextChanged, AddressOf txtPMDi
        AddHandler txtP.KeyDown, AddressOf KeyEventTP
        AddHandler txtP.KeyPress, AddressOf frmMain.OnBoxEnterPress
        AddHandler txtP.Enter, AddressOf OPEstxtP
        AddHandler txtP.DoubleClick, AddressOf mSmdXp
        tcTE.TabPages.Insert(position, tgTp)
        ' Following pages move back one place, so number j becomes j + 1.
        For j As Integer = position + 1 To tcTE.TabCount - 1
            tcTE.TabPages(j).Text = (j + 1).ToString & tcTE.TabPages(j).Text.Substring(j.ToString.Length)
        Next
        tcTE.SelectedIndex = position
    End Sub

    Public Sub cio()  'フォーカス復帰記録（任意分割）
        If tcTE.SelectedIndex >= FixedPageCount AndAlso TypeOf frmMain.GetActiveControl() Is TextBox Then txtFcs = CType(frmMain.GetActiveControl(), TextBox)
    End Sub

End Class
