Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusDetailLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.MainMenu = New System.Windows.Forms.MenuStrip
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.NewItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SecondaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FirstSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.SaveAsItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.PrintItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintPreviewItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FourthSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem383 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem393 = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.UndoItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewLargeIconsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewDetailsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewListMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExpandAllMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CollapseAllMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewFolderMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RenameMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MoveMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PropertiesMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RefreshTreeMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CheckUpdatesMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowHiddenMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowStatusBarMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrimaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RedoItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CutItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SelectionMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomInItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomOutItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolbarItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentsItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IndexItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.SearchItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingsItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsItem = New System.Windows.Forms.ToolStripMenuItem
        Me.QuinaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SenaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NonaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DenaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SeptenaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UndenaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OctonaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsSeparator = New System.Windows.Forms.ToolStripMenuItem
        Me.FontItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ColorItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LineItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FormatSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.BoldItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ItalicItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UnderlineItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InsertSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ImageItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TableItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LinkItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CommentItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.TabItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PageItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.RecentItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HistoryItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ThemeItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ThemeSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.LanguageItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EnglishItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FrenchItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GermanItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SpanishItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ItalianItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PortugueseItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem01 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem02 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem03 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem04 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem05 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem06 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem07 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem08 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem09 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem10 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem11 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem12 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeparator01 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem14 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem13 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem15 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem16 = New System.Windows.Forms.ToolStripMenuItem
        Me.QuaternaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem17 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem18 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeparator02 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuSeparator03 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem21 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem22 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem23 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem19 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem20 = New System.Windows.Forms.ToolStripMenuItem
        Me.DropDownMenuItem01 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem24 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem25 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem26 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem27 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeparator04 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem28 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem29 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem30 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeparator05 = New System.Windows.Forms.ToolStripSeparator
        Me.DropDownMenuItem02 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem31 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem32 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem33 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem34 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem35 = New System.Windows.Forms.ToolStripMenuItem
        Me.DropDownMenuItem03 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem36 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem37 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem38 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem39 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem40 = New System.Windows.Forms.ToolStripMenuItem
        Me.DropDownMenuItem04 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem41 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem42 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem43 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem44 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeparator06 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem45 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem46 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem47 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem48 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator01 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem012 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem022 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem032 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem042 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator02 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem052 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem062 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem072 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem082 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem092 = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomInMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomOutMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomResetMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem102 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator03 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem112 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem122 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem132 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem142 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator04 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem152 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem162 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem172 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator05 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem182 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem192 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem202 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem212 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem222 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator06 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem232 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem242 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem252 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem262 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem272 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem282 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem292 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem302 = New System.Windows.Forms.ToolStripMenuItem
        Me.DuodenaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator07 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem312 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem322 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator08 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem332 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem263 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem273 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem313 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem323 = New System.Windows.Forms.ToolStripMenuItem
        Me.ThirdSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem353 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem363 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem342 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem352 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem362 = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowListMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LanguageMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SortByNameMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SortBySizeMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SortByDateMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SortDescendingMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem372 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem382 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator09 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem392 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem402 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem412 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem422 = New System.Windows.Forms.ToolStripMenuItem
        Me.TertiaryMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator10 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem432 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem442 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem452 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem462 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem472 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem482 = New System.Windows.Forms.ToolStripMenuItem
        Me.Separator11 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem49 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem50 = New System.Windows.Forms.ToolStripMenuItem
        Me.FirstMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.SecondMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ThirdMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.FourthMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FifthMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SecondSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuItem293 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem303 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsSettingsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RecentFilesMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowCascadeMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem133 = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowTileMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowArrangeMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem243 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuItem253 = New System.Windows.Forms.ToolStripMenuItem
        Me.ThirdSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.SixthMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SeventhMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EighthMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NinthMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TenthMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.ToolStripContainer = New System.Windows.Forms.ToolStripContainer
        Me.MainTabs = New System.Windows.Forms.TabControl
        Me.FirstTabPage = New System.Windows.Forms.TabPage
        Me.HeaderPanel = New System.Windows.Forms.Panel
        Me.FileListView = New System.Windows.Forms.ListView
        Me.NameColumn = New System.Windows.Forms.ColumnHeader
        Me.SizeColumn = New System.Windows.Forms.ColumnHeader
        Me.IconList = New System.Windows.Forms.ImageList(Me._components)
        Me.InnerSplitter = New System.Windows.Forms.Splitter
        Me.NameTextBox = New System.Windows.Forms.TextBox
        Me.LeftSplitter = New System.Windows.Forms.Splitter
        Me.FooterPanel = New System.Windows.Forms.Panel
        Me.FolderTree2 = New System.Windows.Forms.TreeView
        Me.TopSplitter = New System.Windows.Forms.Splitter
        Me.SearchTextBox = New System.Windows.Forms.TextBox
        Me.SecondTabPage = New System.Windows.Forms.TabPage
        Me.SecondTabPanel = New System.Windows.Forms.Panel
        Me.DetailListView = New System.Windows.Forms.ListView
        Me.DateColumn = New System.Windows.Forms.ColumnHeader
        Me.TypeColumn = New System.Windows.Forms.ColumnHeader
        Me.OuterSplitter = New System.Windows.Forms.Splitter
        Me.PathTextBox = New System.Windows.Forms.TextBox
        Me.RightSplitter = New System.Windows.Forms.Splitter
        Me.ThirdTabPanel = New System.Windows.Forms.Panel
        Me.FolderTree = New System.Windows.Forms.TreeView
        Me.MiddleSplitter = New System.Windows.Forms.Splitter
        Me.SizeTextBox = New System.Windows.Forms.TextBox
        Me.ThirdTabPage = New System.Windows.Forms.TabPage
        Me.FourthTabPanel = New System.Windows.Forms.Panel
        Me.ItemsList = New System.Windows.Forms.ListView
        Me.NameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.SizeColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.EdgeSplitter = New System.Windows.Forms.Splitter
        Me.CommentTextBox = New System.Windows.Forms.TextBox
        Me.MainSplitter = New System.Windows.Forms.Splitter
        Me.SidePanel = New System.Windows.Forms.Panel
        Me.ItemTree = New System.Windows.Forms.TreeView
        Me.BottomSplitter = New System.Windows.Forms.Splitter
        Me.DateTextBox = New System.Windows.Forms.TextBox
        Me.MainToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.ToolbarButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton2 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton3 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton4 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton5 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton6 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton7 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton8 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton9 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton10 = New System.Windows.Forms.ToolStripButton
        Me.SecondToolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolButton19 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton20 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton21 = New System.Windows.Forms.ToolStripButton
        Me.FourthSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ToolButton22 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton23 = New System.Windows.Forms.ToolStripButton
        Me.ToolbarButton11 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton24 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton25 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton26 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton27 = New System.Windows.Forms.ToolStripButton
        Me.SplitToolButton = New System.Windows.Forms.ToolStripSplitButton
        Me.ToolMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem4 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem5 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem6 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem7 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem8 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem9 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem10 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem11 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem12 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem13 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem14 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem15 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMenuItem16 = New System.Windows.Forms.ToolStripMenuItem
        Me.FifthSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ToolButton28 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton29 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton30 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton31 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton32 = New System.Windows.Forms.ToolStripButton
        Me.RefreshButton = New System.Windows.Forms.ToolStripButton
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton2 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton3 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton4 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton5 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton6 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton7 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton8 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton9 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton10 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton11 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton12 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton13 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton14 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton15 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton16 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton17 = New System.Windows.Forms.ToolStripButton
        Me.ToolButton18 = New System.Windows.Forms.ToolStripButton
        Me.ImportFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.ExportFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.ListContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.FileNewMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileOpenMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileSaveMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileCloseMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditUndoMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditCopyMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditPasteMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditDeleteMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewRefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpAboutMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsOptionsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChooseFontDialog = New System.Windows.Forms.FontDialog
        Me.OutputSaveDialog = New System.Windows.Forms.SaveFileDialog
        Me.TreeContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.ItemContextMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.StatusStrip.SuspendLayout()
        Me.MainMenu.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.ToolStripContainer.ContentPanel.SuspendLayout()
        Me.ToolStripContainer.LeftToolStripPanel.SuspendLayout()
        Me.ToolStripContainer.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer.SuspendLayout()
        Me.MainTabs.SuspendLayout()
        Me.FirstTabPage.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        Me.FooterPanel.SuspendLayout()
        Me.SecondTabPage.SuspendLayout()
        Me.SecondTabPanel.SuspendLayout()
        Me.ThirdTabPanel.SuspendLayout()
        Me.ThirdTabPage.SuspendLayout()
        Me.FourthTabPanel.SuspendLayout()
        Me.SidePanel.SuspendLayout()
        Me.MainToolStrip2.SuspendLayout()
        Me.SecondToolStrip.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.ListContextMenu.SuspendLayout()
        Me.SuspendLayout()
        'StatusStrip
        Me.StatusStrip.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusDetailLabel, Me.StatusLabel2})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 259)
        Me.StatusStrip.Name = "StatusStrip1"
        Me.StatusStrip.Size = New System.Drawing.Size(668, 22)
        Me.StatusStrip.TabIndex = 1
        Me.StatusStrip.Text = "StatusStrip1"
        'StatusLabel
        Me.StatusLabel.AutoToolTip = True
        Me.StatusLabel.Name = "StatusLabel1"
        Me.StatusLabel.Size = New System.Drawing.Size(533, 17)
        Me.StatusLabel.Spring = True
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusLabel.ToolTipText = "aaaaaaaaaaaaaaaaa"
        'StatusDetailLabel
        Me.StatusDetailLabel.AutoSize = False
        Me.StatusDetailLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.StatusDetailLabel.Name = "StatusLabel2"
        Me.StatusDetailLabel.Size = New System.Drawing.Size(120, 17)
        'StatusLabel2
        Me.StatusLabel2.Name = "ToolStripStatusLabel1"
        Me.StatusLabel2.Size = New System.Drawing.Size(0, 17)
        'MainMenu
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.SelectionMenu, Me.DropDownMenuItem01, Me.MenuItem262, Me.MenuItem342, Me.MenuItem352, Me.MenuItem362, Me.SeventhMenuItem, Me.TenthMenuItem})
        Me.MainMenu.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MenuStrip1"
        Me.MainMenu.Size = New System.Drawing.Size(668, 48)
        Me.MainMenu.TabIndex = 0
        Me.MainMenu.Text = "MenuStrip1"
        'FileMenu
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewItem, Me.OpenItem, Me.SaveItem, Me.SecondaryMenuItem, Me.FirstSeparator2, Me.SaveAsItem, Me.CloseItem, Me.FileSeparator, Me.PrintItem, Me.PrintPreviewItem, Me.ExitItem, Me.FourthSeparator2, Me.MenuItem383, Me.MenuItem393, Me.ExitSeparator, Me.UndoItem, Me.ViewLargeIconsMenuItem, Me.RedoItem, Me.CutItem, Me.CopyItem})
        Me.FileMenu.Name = "mnuFile"
        Me.FileMenu.Size = New System.Drawing.Size(85, 22)
        Me.FileMenu.Text = "ファイル(&F)"
        'NewItem
        Me.NewItem.Name = "mnuNewW"
        Me.NewItem.Size = New System.Drawing.Size(271, 22)
        Me.NewItem.Text = "別ウィンドウで新規作成(&N)"
        'OpenItem
        Me.OpenItem.Name = "mnuOpenW"
        Me.OpenItem.Size = New System.Drawing.Size(271, 22)
        Me.OpenItem.Text = "別ウィンドウで開く(&O)..."
        'SaveItem
        Me.SaveItem.Name = "mnuOpen"
        Me.SaveItem.Size = New System.Drawing.Size(271, 22)
        Me.SaveItem.Text = "閉じて開く(&P)..."
        'SecondaryMenuItem
        Me.SecondaryMenuItem.Name = "mnuRecent"
        Me.SecondaryMenuItem.Size = New System.Drawing.Size(271, 22)
        Me.SecondaryMenuItem.Text = "最近使用したファイル(&F)"
        'FirstSeparator2
        Me.FirstSeparator2.Name = "ToolStripSeparator18"
        Me.FirstSeparator2.Size = New System.Drawing.Size(268, 6)
        'SaveAsItem
        Me.SaveAsItem.Name = "mnuSave"
        Me.SaveAsItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveAsItem.Size = New System.Drawing.Size(271, 22)
        Me.SaveAsItem.Text = "上書き保存(&S)"
        'CloseItem
        Me.CloseItem.Name = "mnuSaveAs"
        Me.CloseItem.Size = New System.Drawing.Size(271, 22)
        Me.CloseItem.Text = "名前を付けて保存(&A)..."
        'FileSeparator
        Me.FileSeparator.Name = "ToolStripSeparator2"
        Me.FileSeparator.Size = New System.Drawing.Size(268, 6)
        'PrintItem
        Me.PrintItem.Name = "mnuReset"
        Me.PrintItem.Size = New System.Drawing.Size(271, 22)
        Me.PrintItem.Text = "閉じて初期化(&R)..."
        'PrintPreviewItem
        Me.PrintPreviewItem.Name = "mnuNew"
        Me.PrintPreviewItem.Size = New System.Drawing.Size(271, 22)
        Me.PrintPreviewItem.Text = "閉じてツリーの新規作成(&T)..."
        'ExitItem
        Me.ExitItem.Name = "mnuNewTree"
        Me.ExitItem.Size = New System.Drawing.Size(271, 22)
        Me.ExitItem.Text = "新規ツリーの上書き作成(&U)..."
        'FourthSeparator2
        Me.FourthSeparator2.Name = "ToolStripSeparator31"
        Me.FourthSeparator2.Size = New System.Drawing.Size(268, 6)
        'MenuItem383
        Me.MenuItem383.Name = "mnuImport"
        Me.MenuItem383.Size = New System.Drawing.Size(271, 22)
        Me.MenuItem383.Text = "選択ノードの配下にインポート(&I)..."
        'MenuItem393
        Me.MenuItem393.Name = "mnuExport"
        Me.MenuItem393.Size = New System.Drawing.Size(271, 22)
        Me.MenuItem393.Text = "選択フォルダのエクスポート(&E)..."
        'ExitSeparator
        Me.ExitSeparator.Name = "ToolStripSeparator3"
        Me.ExitSeparator.Size = New System.Drawing.Size(268, 6)
        'UndoItem
        Me.UndoItem.Name = "mnuQuit"
        Me.UndoItem.Size = New System.Drawing.Size(271, 22)
        Me.UndoItem.Text = "終了(&X)"
        'ViewLargeIconsMenuItem
        Me.ViewLargeIconsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewDetailsMenuItem, Me.ViewListMenuItem, Me.ExpandAllMenuItem, Me.CollapseAllMenuItem, Me.NewFolderMenuItem, Me.RenameMenuItem, Me.MoveMenuItem, Me.CopyToMenuItem, Me.PropertiesMenuItem, Me.RefreshTreeMenuItem, Me.CheckUpdatesMenuItem, Me.ShowHiddenMenuItem, Me.ShowStatusBarMenuItem, Me.PrimaryMenuItem, Me.PrintMenuItem})
        Me.ViewLargeIconsMenuItem.Name = "mnuOff"
        Me.ViewLargeIconsMenuItem.Size = New System.Drawing.Size(271, 22)
        Me.ViewLargeIconsMenuItem.Text = "コンテキスト"
        Me.ViewLargeIconsMenuItem.Visible = False
        'ViewDetailsMenuItem
        Me.ViewDetailsMenuItem.Name = "mnuCmTvLv"
        Me.ViewDetailsMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.ViewDetailsMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.ViewDetailsMenuItem.Text = "アウトラインコンテキスト"
        Me.ViewDetailsMenuItem.Visible = False
        'ViewListMenuItem
        Me.ViewListMenuItem.Name = "mnuCmPg"
        Me.ViewListMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.ViewListMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.ViewListMenuItem.Text = "ページコンテキスト"
        Me.ViewListMenuItem.Visible = False
        'ExpandAllMenuItem
        Me.ExpandAllMenuItem.Name = "mnuW1"
        Me.ExpandAllMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Control) _
                    Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.ExpandAllMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.ExpandAllMenuItem.Text = "ウィンドウ管理1"
        Me.ExpandAllMenuItem.Visible = False
        'CollapseAllMenuItem
        Me.CollapseAllMenuItem.Name = "mnuW2"
        Me.CollapseAllMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Control) _
                    Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.CollapseAllMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.CollapseAllMenuItem.Text = "ウィンドウ管理2"
        Me.CollapseAllMenuItem.Visible = False
        'NewFolderMenuItem
        Me.NewFolderMenuItem.Name = "mnuG1"
        Me.NewFolderMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D1), System.Windows.Forms.Keys)
        Me.NewFolderMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.NewFolderMenuItem.Text = "1"
        'RenameMenuItem
        Me.RenameMenuItem.Name = "mnuG2"
        Me.RenameMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D2), System.Windows.Forms.Keys)
        Me.RenameMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.RenameMenuItem.Text = "2"
        'MoveMenuItem
        Me.MoveMenuItem.Name = "mnuG3"
        Me.MoveMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D3), System.Windows.Forms.Keys)
        Me.MoveMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.MoveMenuItem.Text = "3"
        'CopyToMenuItem
        Me.CopyToMenuItem.Name = "mnuG4"
        Me.CopyToMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D4), System.Windows.Forms.Keys)
        Me.CopyToMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.CopyToMenuItem.Text = "4"
        'PropertiesMenuItem
        Me.PropertiesMenuItem.Name = "mnuG5"
        Me.PropertiesMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D5), System.Windows.Forms.Keys)
        Me.PropertiesMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.PropertiesMenuItem.Text = "5"
        'RefreshTreeMenuItem
        Me.RefreshTreeMenuItem.Name = "mnuG6"
        Me.RefreshTreeMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D6), System.Windows.Forms.Keys)
        Me.RefreshTreeMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.RefreshTreeMenuItem.Text = "6"
        'CheckUpdatesMenuItem
        Me.CheckUpdatesMenuItem.Name = "mnuG7"
        Me.CheckUpdatesMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D7), System.Windows.Forms.Keys)
        Me.CheckUpdatesMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.CheckUpdatesMenuItem.Text = "7"
        'ShowHiddenMenuItem
        Me.ShowHiddenMenuItem.Name = "mnuG8"
        Me.ShowHiddenMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D8), System.Windows.Forms.Keys)
        Me.ShowHiddenMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.ShowHiddenMenuItem.Text = "8"
        'ShowStatusBarMenuItem
        Me.ShowStatusBarMenuItem.Name = "mnuG9"
        Me.ShowStatusBarMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D9), System.Windows.Forms.Keys)
        Me.ShowStatusBarMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.ShowStatusBarMenuItem.Text = "9"
        'PrimaryMenuItem
        Me.PrimaryMenuItem.Name = "mnuG0"
        Me.PrimaryMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D0), System.Windows.Forms.Keys)
        Me.PrimaryMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.PrimaryMenuItem.Text = "0"
        'PrintMenuItem
        Me.PrintMenuItem.Name = "mnuF"
        Me.PrintMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F3), System.Windows.Forms.Keys)
        Me.PrintMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.PrintMenuItem.Text = "F"
        'RedoItem
        Me.RedoItem.Name = "mnuTest"
        Me.RedoItem.Size = New System.Drawing.Size(271, 22)
        Me.RedoItem.Text = "テスト (&T)"
        'CutItem
        Me.CutItem.Name = "mnuTest2"
        Me.CutItem.Size = New System.Drawing.Size(271, 22)
        Me.CutItem.Text = "テスト2 (&2)"
        'CopyItem
        Me.CopyItem.Name = "mnuTest3"
        Me.CopyItem.Size = New System.Drawing.Size(271, 22)
        Me.CopyItem.Text = "テスト3 (&3)"
        'SelectionMenu
        Me.SelectionMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PasteItem, Me.ViewMenu, Me.ContentsItem, Me.IndexItem, Me.HelpSeparator, Me.SearchItem, Me.SettingsItem, Me.OptionsItem, Me.QuinaryMenuItem, Me.ToolsSeparator, Me.WindowMenu, Me.ThemeSeparator, Me.LanguageItem, Me.MenuItem11, Me.MenuItem12, Me.MenuSeparator01, Me.MenuItem14, Me.MenuItem13, Me.MenuItem15, Me.MenuItem16, Me.QuaternaryMenuItem, Me.MenuItem17, Me.MenuItem18, Me.MenuSeparator02, Me.MenuSeparator03, Me.MenuItem19, Me.MenuItem20})
        Me.SelectionMenu.Name = "mnu_Edit"
        Me.SelectionMenu.Size = New System.Drawing.Size(61, 22)
        Me.SelectionMenu.Text = "編集(&E)"
        'PasteItem
        Me.PasteItem.Name = "mnuUndo"
        Me.PasteItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F2), System.Windows.Forms.Keys)
        Me.PasteItem.Size = New System.Drawing.Size(310, 22)
        Me.PasteItem.Text = "ノードの変更を取り消す(&Z)"
        'ViewMenu
        Me.ViewMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomInItem, Me.ZoomOutItem, Me.ToolbarItem, Me.AboutItem})
        Me.ViewMenu.Name = "mnuMente"
        Me.ViewMenu.Size = New System.Drawing.Size(310, 22)
        Me.ViewMenu.Text = "ルートノードのメンテナンス(&K)"
        'ZoomInItem
        Me.ZoomInItem.Name = "mnuRootOpen"
        Me.ZoomInItem.Size = New System.Drawing.Size(298, 22)
        Me.ZoomInItem.Text = "オープン時のルートパスの設定(&O)..."
        'ZoomOutItem
        Me.ZoomOutItem.Name = "mnuRootM"
        Me.ZoomOutItem.Size = New System.Drawing.Size(298, 22)
        Me.ZoomOutItem.Text = "ルートノードのパスを変更する(&P)..."
        'ToolbarItem
        Me.ToolbarItem.Name = "mnuRoot"
        Me.ToolbarItem.Size = New System.Drawing.Size(298, 22)
        Me.ToolbarItem.Text = "選択したノードをルートノードにする(&R)"
        'AboutItem
        Me.AboutItem.Name = "mnuNewTree1"
        Me.AboutItem.Size = New System.Drawing.Size(298, 22)
        Me.AboutItem.Text = "新規ツリーの上書き作成(&T)..."
        'ContentsItem
        Me.ContentsItem.Name = "mnuSplit"
        Me.ContentsItem.Size = New System.Drawing.Size(310, 22)
        Me.ContentsItem.Text = "区切りコードの変更(&S)..."
        'IndexItem
        Me.IndexItem.Name = "mnuWinTitle"
        Me.IndexItem.Size = New System.Drawing.Size(310, 22)
        Me.IndexItem.Text = "ウィンドウのタイトルを変更する(&B)..."
        'HelpSeparator
        Me.HelpSeparator.Name = "ToolStripSeparator4"
        Me.HelpSeparator.Size = New System.Drawing.Size(307, 6)
        'SearchItem
        Me.SearchItem.Name = "mnuRenewal"
        Me.SearchItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.SearchItem.Size = New System.Drawing.Size(310, 22)
        Me.SearchItem.Text = "ツリーの再構築(&Q)..."
        'SettingsItem
        Me.SettingsItem.Name = "mnuComposition"
        Me.SettingsItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.SettingsItem.Size = New System.Drawing.Size(310, 22)
        Me.SettingsItem.Text = "リストのフォルダの再構築(&W)..."
        'OptionsItem
        Me.OptionsItem.Name = "mnuCompositionF"
        Me.OptionsItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.OptionsItem.Size = New System.Drawing.Size(310, 22)
        Me.OptionsItem.Text = "リストのファイルの再構築(&E)..."
        'QuinaryMenuItem
        Me.QuinaryMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SenaryMenuItem, Me.NonaryMenuItem, Me.DenaryMenuItem, Me.SeptenaryMenuItem, Me.UndenaryMenuItem, Me.OctonaryMenuItem})
        Me.QuinaryMenuItem.Name = "mnuInsert"
        Me.QuinaryMenuItem.Size = New System.Drawing.Size(310, 22)
        Me.QuinaryMenuItem.Text = "挿入/追加/名前変更(&0)"
        'SenaryMenuItem
        Me.SenaryMenuItem.Name = "mnuAddIm"
        Me.SenaryMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.SenaryMenuItem.Size = New System.Drawing.Size(373, 22)
        Me.SenaryMenuItem.Text = "フォルダ/ファイル項目の複数追加(&M)..."
        'NonaryMenuItem
        Me.NonaryMenuItem.Name = "mnuAddD"
        Me.NonaryMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Insert), System.Windows.Forms.Keys)
        Me.NonaryMenuItem.Size = New System.Drawing.Size(373, 22)
        Me.NonaryMenuItem.Text = "フォルダ項目を末尾に追加(&D)..."
        'DenaryMenuItem
        Me.DenaryMenuItem.Name = "mnuAddF"
        Me.DenaryMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Insert), System.Windows.Forms.Keys)
        Me.DenaryMenuItem.Size = New System.Drawing.Size(373, 22)
        Me.DenaryMenuItem.Text = "ファイル項目を末尾に追加(&F)..."
        'SeptenaryMenuItem
        Me.SeptenaryMenuItem.Name = "mnuInsertI"
        Me.SeptenaryMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.SeptenaryMenuItem.Size = New System.Drawing.Size(373, 22)
        Me.SeptenaryMenuItem.Text = "兄弟ノード/フォルダ/ファイル項目の挿入(&I)..."
        'UndenaryMenuItem
        Me.UndenaryMenuItem.Name = "mnuAppendNode"
        Me.UndenaryMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.UndenaryMenuItem.Size = New System.Drawing.Size(373, 22)
        Me.UndenaryMenuItem.Text = "兄弟ノードを末尾に追加(&K)"
        'OctonaryMenuItem
        Me.OctonaryMenuItem.Name = "mnuRename"
        Me.OctonaryMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.OctonaryMenuItem.Size = New System.Drawing.Size(373, 22)
        Me.OctonaryMenuItem.Text = "選択オブジェクト名の変更(&N)..."
        'ToolsSeparator
        Me.ToolsSeparator.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FontItem, Me.ColorItem, Me.LineItem, Me.FormatSeparator, Me.BoldItem, Me.ItalicItem, Me.UnderlineItem, Me.InsertSeparator, Me.ImageItem, Me.TableItem, Me.LinkItem, Me.CommentItem})
        Me.ToolsSeparator.Name = "mnuSrt"
        Me.ToolsSeparator.Size = New System.Drawing.Size(310, 22)
        Me.ToolsSeparator.Text = "フォルダとファイルの整列(&1)"
        'FontItem
        Me.FontItem.Name = "mnuSrtNDF"
        Me.FontItem.Size = New System.Drawing.Size(281, 22)
        Me.FontItem.Tag = "0"
        Me.FontItem.Text = "フォルダとファイル  名前昇順(&1)"
        'ColorItem
        Me.ColorItem.Name = "mnuSrtIDF"
        Me.ColorItem.Size = New System.Drawing.Size(281, 22)
        Me.ColorItem.Tag = "1"
        Me.ColorItem.Text = "フォルダとファイル  アイコン昇順(&2)"
        'LineItem
        Me.LineItem.Name = "mnuSrtIDF0"
        Me.LineItem.Size = New System.Drawing.Size(281, 22)
        Me.LineItem.Tag = "2"
        Me.LineItem.Text = "フォルダとファイル  アイコン降順(&3)"
        'FormatSeparator
        Me.FormatSeparator.Name = "ToolStripSeparator6"
        Me.FormatSeparator.Size = New System.Drawing.Size(278, 6)
        'BoldItem
        Me.BoldItem.Name = "mnuSrtND"
        Me.BoldItem.Size = New System.Drawing.Size(281, 22)
        Me.BoldItem.Tag = "3"
        Me.BoldItem.Text = "フォルダ  名前昇順(&4)"
        'ItalicItem
        Me.ItalicItem.Name = "mnuSrtID"
        Me.ItalicItem.Size = New System.Drawing.Size(281, 22)
        Me.ItalicItem.Tag = "4"
        Me.ItalicItem.Text = "フォルダ  アイコン昇順(&5)"
        'UnderlineItem
        Me.UnderlineItem.Name = "mnuSrtID0"
        Me.UnderlineItem.Size = New System.Drawing.Size(281, 22)
        Me.UnderlineItem.Tag = "5"
        Me.UnderlineItem.Text = "フォルダ  アイコン降順(&6)"
        'InsertSeparator
        Me.InsertSeparator.Name = "ToolStripSeparator7"
        Me.InsertSeparator.Size = New System.Drawing.Size(278, 6)
        'ImageItem
        Me.ImageItem.Name = "mnuSrtNF"
        Me.ImageItem.Size = New System.Drawing.Size(281, 22)
        Me.ImageItem.Tag = "6"
        Me.ImageItem.Text = "ファイル  名前昇順(&7)"
        'TableItem
        Me.TableItem.Name = "mnuSrtIF"
        Me.TableItem.Size = New System.Drawing.Size(281, 22)
        Me.TableItem.Tag = "7"
        Me.TableItem.Text = "ファイル  アイコン昇順(&8)"
        'LinkItem
        Me.LinkItem.Name = "mnuSrtIF0"
        Me.LinkItem.Size = New System.Drawing.Size(281, 22)
        Me.LinkItem.Tag = "8"
        Me.LinkItem.Text = "ファイル  アイコン降順(&9)"
        'CommentItem
        Me.CommentItem.Name = "mnuSrtExt"
        Me.CommentItem.Size = New System.Drawing.Size(281, 22)
        Me.CommentItem.Tag = "9"
        Me.CommentItem.Text = "ファイル  拡張子昇順(&0)"
        'WindowMenu
        Me.WindowMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TabItem, Me.PageItem, Me.WindowSeparator, Me.RecentItem, Me.HistoryItem, Me.ThemeItem})
        Me.WindowMenu.Name = "mnuConnect"
        Me.WindowMenu.Size = New System.Drawing.Size(310, 22)
        Me.WindowMenu.Text = "選択ノードの連結と解除(&2)"
        'TabItem
        Me.TabItem.Name = "mnuSCon"
        Me.TabItem.Size = New System.Drawing.Size(225, 22)
        Me.TabItem.Text = "下層フォルダの連結(&1)"
        'PageItem
        Me.PageItem.Name = "mnuSUnCon"
        Me.PageItem.Size = New System.Drawing.Size(225, 22)
        Me.PageItem.Text = "下層フォルダの連結解除(&2)"
        'WindowSeparator
        Me.WindowSeparator.Name = "ToolStripSeparator8"
        Me.WindowSeparator.Size = New System.Drawing.Size(222, 6)
        'RecentItem
        Me.RecentItem.Name = "mnuConnectP"
        Me.RecentItem.Size = New System.Drawing.Size(225, 22)
        Me.RecentItem.Text = "親ノードと連結(&3)"
        'HistoryItem
        Me.HistoryItem.Name = "mnuConnectA"
        Me.HistoryItem.Size = New System.Drawing.Size(225, 22)
        Me.HistoryItem.Text = "自動連結(&4)"
        'ThemeItem
        Me.ThemeItem.Name = "mnuUnConnect"
        Me.ThemeItem.Size = New System.Drawing.Size(225, 22)
        Me.ThemeItem.Text = "連結の解除(&5)"
        'ThemeSeparator
        Me.ThemeSeparator.Name = "ToolStripSeparator5"
        Me.ThemeSeparator.Size = New System.Drawing.Size(307, 6)
        'LanguageItem
        Me.LanguageItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnglishItem, Me.FrenchItem, Me.GermanItem, Me.SpanishItem, Me.ItalianItem, Me.PortugueseItem, Me.MenuItem01, Me.MenuItem02, Me.MenuItem03, Me.MenuItem04, Me.MenuItem05, Me.MenuItem06, Me.MenuItem07, Me.MenuItem08, Me.MenuItem09, Me.MenuItem10})
        Me.LanguageItem.Name = "mnuStage"
        Me.LanguageItem.Size = New System.Drawing.Size(310, 22)
        Me.LanguageItem.Text = "アイコンの変更(&3)"
        'EnglishItem
        Me.EnglishItem.Name = "mnuS0"
        Me.EnglishItem.Size = New System.Drawing.Size(177, 22)
        Me.EnglishItem.Tag = "0"
        Me.EnglishItem.Text = "アイコン &0"
        'FrenchItem
        Me.FrenchItem.Name = "mnuS1"
        Me.FrenchItem.Size = New System.Drawing.Size(177, 22)
        Me.FrenchItem.Tag = "1"
        Me.FrenchItem.Text = "アイコン &1"
        'GermanItem
        Me.GermanItem.Name = "mnuS2"
        Me.GermanItem.Size = New System.Drawing.Size(177, 22)
        Me.GermanItem.Tag = "2"
        Me.GermanItem.Text = "アイコン &2"
        'SpanishItem
        Me.SpanishItem.Name = "mnuS3"
        Me.SpanishItem.Size = New System.Drawing.Size(177, 22)
        Me.SpanishItem.Tag = "3"
        Me.SpanishItem.Text = "アイコン &3"
        'ItalianItem
        Me.ItalianItem.Name = "mnuS4"
        Me.ItalianItem.Size = New System.Drawing.Size(177, 22)
        Me.ItalianItem.Tag = "4"
        Me.ItalianItem.Text = "アイコン &4"
        'PortugueseItem
        Me.PortugueseItem.Name = "mnuS5"
        Me.PortugueseItem.Size = New System.Drawing.Size(177, 22)
        Me.PortugueseItem.Tag = "5"
        Me.PortugueseItem.Text = "アイコン &5"
        'MenuItem01
        Me.MenuItem01.Name = "mnuS6"
        Me.MenuItem01.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem01.Tag = "6"
        Me.MenuItem01.Text = "アイコン &6"
        'MenuItem02
        Me.MenuItem02.Name = "mnuS7"
        Me.MenuItem02.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem02.Tag = "7"
        Me.MenuItem02.Text = "アイコン &7"
        'MenuItem03
        Me.MenuItem03.Name = "mnuS8"
        Me.MenuItem03.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem03.Tag = "8"
        Me.MenuItem03.Text = "アイコン &8"
        'MenuItem04
        Me.MenuItem04.Name = "mnuS9"
        Me.MenuItem04.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem04.Tag = "9"
        Me.MenuItem04.Text = "アイコン &9"
        'MenuItem05
        Me.MenuItem05.Name = "mnuSA"
        Me.MenuItem05.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem05.Tag = "10"
        Me.MenuItem05.Text = "アイコン &A"
        'MenuItem06
        Me.MenuItem06.Name = "mnuSB"
        Me.MenuItem06.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem06.Tag = "11"
        Me.MenuItem06.Text = "アイコン &B"
        'MenuItem07
        Me.MenuItem07.Name = "mnuSC"
        Me.MenuItem07.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem07.Tag = "12"
        Me.MenuItem07.Text = "アイコン &C"
        'MenuItem08
        Me.MenuItem08.Name = "mnuSD"
        Me.MenuItem08.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem08.Tag = "13"
        Me.MenuItem08.Text = "アイコン &D"
        'MenuItem09
        Me.MenuItem09.Name = "mnuSE"
        Me.MenuItem09.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem09.Tag = "14"
        Me.MenuItem09.Text = "1階層スキップ(&E)"
        'MenuItem10
        Me.MenuItem10.Name = "mnuSF"
        Me.MenuItem10.Size = New System.Drawing.Size(177, 22)
        Me.MenuItem10.Tag = "15"
        Me.MenuItem10.Text = "全階層スキップ(&F)"
        'MenuItem11
        Me.MenuItem11.Name = "mnuSetIc"
        Me.MenuItem11.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem11.Text = "ツリー内のアイコンの変更(&Y)..."
        'MenuItem12
        Me.MenuItem12.Name = "mnuResetIE"
        Me.MenuItem12.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem12.Text = "ツリー内のアイコンと説明のリセット(&R)..."
        'MenuSeparator01
        Me.MenuSeparator01.Name = "ToolStripSeparator9"
        Me.MenuSeparator01.Size = New System.Drawing.Size(307, 6)
        'MenuItem14
        Me.MenuItem14.Name = "mnuCopyWnd"
        Me.MenuItem14.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem14.Text = "ツリーを新規ウィンドウにコピー(&C)"
        'MenuItem13
        Me.MenuItem13.Name = "mnuFllCpy"
        Me.MenuItem13.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem13.Text = "ツリーのコピー(&T)"
        'MenuItem15
        Me.MenuItem15.Name = "mnuSmpCpy"
        Me.MenuItem15.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem15.Text = "選択オブジェクトのコピー(&O)"
        'MenuItem16
        Me.MenuItem16.Name = "mnuPaste"
        Me.MenuItem16.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem16.Text = "貼り付け(&V)..."
        'QuaternaryMenuItem
        Me.QuaternaryMenuItem.Name = "mnuCPaste"
        Me.QuaternaryMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.QuaternaryMenuItem.Size = New System.Drawing.Size(310, 22)
        Me.QuaternaryMenuItem.Text = "選択ノードの位置に貼り付け(&K)..."
        'MenuItem17
        Me.MenuItem17.Name = "mnuAppend"
        Me.MenuItem17.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem17.Text = "フォルダを追加する(&A)..."
        'MenuItem18
        Me.MenuItem18.Name = "mnuDelFolda"
        Me.MenuItem18.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem18.Text = "選択ノード=フォルダの削除(&L)"
        'MenuSeparator02
        Me.MenuSeparator02.Name = "ToolStripSeparator10"
        Me.MenuSeparator02.Size = New System.Drawing.Size(307, 6)
        'MenuSeparator03
        Me.MenuSeparator03.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem21, Me.MenuItem22, Me.MenuItem23})
        Me.MenuSeparator03.Name = "mnuDelFile"
        Me.MenuSeparator03.Size = New System.Drawing.Size(310, 22)
        Me.MenuSeparator03.Text = "選択項目=フォルダとファイルの削除(&4)"
        'MenuItem21
        Me.MenuItem21.Name = "mnuDelFiles"
        Me.MenuItem21.Size = New System.Drawing.Size(202, 22)
        Me.MenuItem21.Text = "選択項目の削除(&E)"
        'MenuItem22
        Me.MenuItem22.Name = "mnuDelAllFiles"
        Me.MenuItem22.Size = New System.Drawing.Size(202, 22)
        Me.MenuItem22.Text = "すべての項目の削除(&A)"
        'MenuItem23
        Me.MenuItem23.Name = "mnuDelNonSelect"
        Me.MenuItem23.Size = New System.Drawing.Size(202, 22)
        Me.MenuItem23.Text = "非選択項目を削除(&B)"
        'MenuItem19
        Me.MenuItem19.Name = "mnuFileUp"
        Me.MenuItem19.ShortcutKeys = System.Windows.Forms.Keys.F11
        Me.MenuItem19.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem19.Text = "ファイルを上に移動(&U)"
        'MenuItem20
        Me.MenuItem20.Name = "mnuFileDown"
        Me.MenuItem20.ShortcutKeys = System.Windows.Forms.Keys.F12
        Me.MenuItem20.Size = New System.Drawing.Size(310, 22)
        Me.MenuItem20.Text = "ファイルを下に移動(&D)"
        'DropDownMenuItem01
        Me.DropDownMenuItem01.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem24, Me.MenuItem25, Me.MenuItem26, Me.MenuItem27, Me.MenuSeparator04, Me.MenuItem28, Me.MenuItem29, Me.MenuItem30, Me.MenuSeparator05, Me.DropDownMenuItem02, Me.DropDownMenuItem03, Me.DropDownMenuItem04, Me.Separator02, Me.MenuItem052, Me.MenuItem062, Me.Separator05, Me.MenuItem182, Me.MenuItem192, Me.MenuItem202, Me.MenuItem212, Me.MenuItem222, Me.Separator06, Me.MenuItem232, Me.MenuItem242, Me.MenuItem252})
        Me.DropDownMenuItem01.Name = "mnu_Search"
        Me.DropDownMenuItem01.Size = New System.Drawing.Size(62, 22)
        Me.DropDownMenuItem01.Text = "検索(&S)"
        'MenuItem24
        Me.MenuItem24.Name = "mnuExe"
        Me.MenuItem24.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.MenuItem24.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem24.Text = "オブジェクトを開く/実行(&R)"
        'MenuItem25
        Me.MenuItem25.Name = "mnuParentOpen"
        Me.MenuItem25.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem25.Text = "オブジェクトの親フォルダを開く(&A)"
        'MenuItem26
        Me.MenuItem26.Name = "mnuNoteOpen"
        Me.MenuItem26.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem26.Text = "ファイルをメモ帳で開く(&M)"
        'MenuItem27
        Me.MenuItem27.Name = "mnuProp"
        Me.MenuItem27.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem27.Text = "オブジェクトのプロパティ(&B)..."
        'MenuSeparator04
        Me.MenuSeparator04.Name = "ToolStripSeparator11"
        Me.MenuSeparator04.Size = New System.Drawing.Size(271, 6)
        'MenuItem28
        Me.MenuItem28.Name = "mnuFoldaExist"
        Me.MenuItem28.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem28.Text = "サブフォルダの実在の確認(&1)"
        'MenuItem29
        Me.MenuItem29.Name = "mnuResetExist"
        Me.MenuItem29.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem29.Text = "フォルダの実在の確認を解除(&2)"
        'MenuItem30
        Me.MenuItem30.Name = "mnuFileExist"
        Me.MenuItem30.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem30.Text = "実在しないファイルの確認(&3)"
        'MenuSeparator05
        Me.MenuSeparator05.Name = "ToolStripSeparator12"
        Me.MenuSeparator05.Size = New System.Drawing.Size(271, 6)
        'DropDownMenuItem02
        Me.DropDownMenuItem02.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem31, Me.MenuItem32, Me.MenuItem33, Me.MenuItem34, Me.MenuItem35})
        Me.DropDownMenuItem02.Name = "mnuPathOver"
        Me.DropDownMenuItem02.Size = New System.Drawing.Size(274, 22)
        Me.DropDownMenuItem02.Text = "パスの上書きコピー(&7)"
        'MenuItem31
        Me.MenuItem31.Name = "mnuGetFull"
        Me.MenuItem31.Size = New System.Drawing.Size(275, 22)
        Me.MenuItem31.Text = "リスト項目のフルパスをコピー(&A)"
        'MenuItem32
        Me.MenuItem32.Name = "mnuGetPath"
        Me.MenuItem32.Size = New System.Drawing.Size(275, 22)
        Me.MenuItem32.Text = "リスト項目名をコピー(&S)"
        'MenuItem33
        Me.MenuItem33.Name = "mnuNGetFull"
        Me.MenuItem33.Size = New System.Drawing.Size(275, 22)
        Me.MenuItem33.Text = "ノードのフルパスをコピー(&D)"
        'MenuItem34
        Me.MenuItem34.Name = "mnuNGetPath"
        Me.MenuItem34.Size = New System.Drawing.Size(275, 22)
        Me.MenuItem34.Text = "ノードの名前をコピー(&F)"
        'MenuItem35
        Me.MenuItem35.Name = "mnuOGetFull"
        Me.MenuItem35.Size = New System.Drawing.Size(275, 22)
        Me.MenuItem35.Text = "オブジェクトのフルパスをコピー(&G)"
        'DropDownMenuItem03
        Me.DropDownMenuItem03.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem36, Me.MenuItem37, Me.MenuItem38, Me.MenuItem39, Me.MenuItem40})
        Me.DropDownMenuItem03.Name = "mnuPathAppend"
        Me.DropDownMenuItem03.Size = New System.Drawing.Size(274, 22)
        Me.DropDownMenuItem03.Text = "パスの追加コピー(&8)"
        'MenuItem36
        Me.MenuItem36.Name = "mnuGetFullA"
        Me.MenuItem36.Size = New System.Drawing.Size(263, 22)
        Me.MenuItem36.Text = "リスト項目のフルパスを追加(&A)"
        'MenuItem37
        Me.MenuItem37.Name = "mnuGetPathA"
        Me.MenuItem37.Size = New System.Drawing.Size(263, 22)
        Me.MenuItem37.Text = "リスト項目名を追加(S)"
        'MenuItem38
        Me.MenuItem38.Name = "mnuNGetFullA"
        Me.MenuItem38.Size = New System.Drawing.Size(263, 22)
        Me.MenuItem38.Text = "ノードのフルパスを追加(&D)"
        'MenuItem39
        Me.MenuItem39.Name = "mnuNGetPathA"
        Me.MenuItem39.Size = New System.Drawing.Size(263, 22)
        Me.MenuItem39.Text = "ノードの名前を追加(&F)"
        'MenuItem40
        Me.MenuItem40.Name = "mnuOGetFullA"
        Me.MenuItem40.Size = New System.Drawing.Size(263, 22)
        Me.MenuItem40.Text = "オブジェクトのフルパスを追加(&G)"
        'DropDownMenuItem04
        Me.DropDownMenuItem04.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem41, Me.MenuItem42, Me.MenuItem43, Me.MenuItem44, Me.MenuSeparator06, Me.MenuItem45, Me.MenuItem46, Me.MenuItem47, Me.MenuItem48, Me.Separator01, Me.MenuItem012, Me.MenuItem022, Me.MenuItem032, Me.MenuItem042})
        Me.DropDownMenuItem04.Name = "mnuPathOpt"
        Me.DropDownMenuItem04.Size = New System.Drawing.Size(274, 22)
        Me.DropDownMenuItem04.Text = "コピー オプション(&9)"
        'MenuItem41
        Me.MenuItem41.Name = "mnuNoneCrLf"
        Me.MenuItem41.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem41.Tag = "0"
        Me.MenuItem41.Text = "囲み:なし   挿入:改行(&1)"
        'MenuItem42
        Me.MenuItem42.Name = "mnuNoneCm"
        Me.MenuItem42.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem42.Tag = "1"
        Me.MenuItem42.Text = "囲み:なし   挿入:コンマ(&2)"
        'MenuItem43
        Me.MenuItem43.Name = "mnuNoneSp"
        Me.MenuItem43.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem43.Tag = "2"
        Me.MenuItem43.Text = "囲み:なし   挿入:空白(&3)"
        'MenuItem44
        Me.MenuItem44.Name = "mnuNoneTb"
        Me.MenuItem44.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem44.Tag = "3"
        Me.MenuItem44.Text = "囲み:なし   挿入:タブ(&4)"
        'MenuSeparator06
        Me.MenuSeparator06.Name = "ToolStripSeparator15"
        Me.MenuSeparator06.Size = New System.Drawing.Size(245, 6)
        'MenuItem45
        Me.MenuItem45.Name = "mnuDblCrLf"
        Me.MenuItem45.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem45.Tag = "5"
        Me.MenuItem45.Text = "囲み:ダブル   挿入:改行(&5)"
        'MenuItem46
        Me.MenuItem46.Name = "mnuDblCm"
        Me.MenuItem46.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem46.Tag = "6"
        Me.MenuItem46.Text = "囲み:ダブル   挿入:コンマ(&6)"
        'MenuItem47
        Me.MenuItem47.Name = "mnuDblSp"
        Me.MenuItem47.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem47.Tag = "7"
        Me.MenuItem47.Text = "囲み:ダブル   挿入:空白(&7)"
        'MenuItem48
        Me.MenuItem48.Name = "mnuDblTb"
        Me.MenuItem48.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem48.Tag = "8"
        Me.MenuItem48.Text = "囲み:ダブル   挿入:タブ(&8)"
        'Separator01
        Me.Separator01.Name = "ToolStripSeparator16"
        Me.Separator01.Size = New System.Drawing.Size(245, 6)
        'MenuItem012
        Me.MenuItem012.Name = "mnuSngCrLf"
        Me.MenuItem012.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem012.Tag = "10"
        Me.MenuItem012.Text = "囲み:シングル   挿入:改行(&A)"
        'MenuItem022
        Me.MenuItem022.Name = "mnuSngCm"
        Me.MenuItem022.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem022.Tag = "11"
        Me.MenuItem022.Text = "囲み:シングル   挿入:コンマ(&S)"
        'MenuItem032
        Me.MenuItem032.Name = "mnuSngSp"
        Me.MenuItem032.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem032.Tag = "12"
        Me.MenuItem032.Text = "囲み:シングル   挿入:空白(&D)"
        'MenuItem042
        Me.MenuItem042.Name = "mnuSngTb"
        Me.MenuItem042.Size = New System.Drawing.Size(248, 22)
        Me.MenuItem042.Tag = "13"
        Me.MenuItem042.Text = "囲み:シングル   挿入:タブ(&F)"
        'Separator02
        Me.Separator02.Name = "ToolStripSeparator13"
        Me.Separator02.Size = New System.Drawing.Size(271, 6)
        'MenuItem052
        Me.MenuItem052.Name = "mnuParentFolda"
        Me.MenuItem052.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.MenuItem052.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem052.Text = "親ノードへ(&C)"
        'MenuItem062
        Me.MenuItem062.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem072, Me.MenuItem082, Me.MenuItem092, Me.ZoomInMenuItem, Me.ZoomOutMenuItem, Me.ZoomResetMenuItem, Me.MenuItem102, Me.Separator03, Me.MenuItem112, Me.MenuItem122, Me.MenuItem132, Me.MenuItem142, Me.Separator04, Me.MenuItem152, Me.MenuItem162, Me.MenuItem172})
        Me.MenuItem062.Name = "mnuJmp"
        Me.MenuItem062.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem062.Text = "ジャンプ(&J)"
        'MenuItem072
        Me.MenuItem072.Name = "mnuJ1"
        Me.MenuItem072.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D1), System.Windows.Forms.Keys)
        Me.MenuItem072.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem072.Text = "1ページへジャンプ(&1)"
        'MenuItem082
        Me.MenuItem082.Name = "mnuJ2"
        Me.MenuItem082.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D2), System.Windows.Forms.Keys)
        Me.MenuItem082.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem082.Text = "2ページへジャンプ(&2)"
        'MenuItem092
        Me.MenuItem092.Name = "mnuJ3"
        Me.MenuItem092.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D3), System.Windows.Forms.Keys)
        Me.MenuItem092.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem092.Text = "3ページへジャンプ(&3)"
        'ZoomInMenuItem
        Me.ZoomInMenuItem.Name = "mnuP1"
        Me.ZoomInMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D4), System.Windows.Forms.Keys)
        Me.ZoomInMenuItem.Size = New System.Drawing.Size(261, 22)
        Me.ZoomInMenuItem.Text = "1ページへ解析ジャンプ(&4)"
        'ZoomOutMenuItem
        Me.ZoomOutMenuItem.Name = "mnuP2"
        Me.ZoomOutMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D5), System.Windows.Forms.Keys)
        Me.ZoomOutMenuItem.Size = New System.Drawing.Size(261, 22)
        Me.ZoomOutMenuItem.Text = "2ページへ解析ジャンプ(&5)"
        'ZoomResetMenuItem
        Me.ZoomResetMenuItem.Name = "mnuP3"
        Me.ZoomResetMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D6), System.Windows.Forms.Keys)
        Me.ZoomResetMenuItem.Size = New System.Drawing.Size(261, 22)
        Me.ZoomResetMenuItem.Text = "3ページへ解析ジャンプ(&6)"
        'MenuItem102
        Me.MenuItem102.Name = "mnuJT"
        Me.MenuItem102.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem102.Text = "テキストページへジャンプ(&T)"
        'Separator03
        Me.Separator03.Name = "tsp18"
        Me.Separator03.Size = New System.Drawing.Size(258, 6)
        'MenuItem112
        Me.MenuItem112.Name = "mnuJRet"
        Me.MenuItem112.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.MenuItem112.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem112.Text = "戻る(&B)"
        'MenuItem122
        Me.MenuItem122.Name = "mnuJGo"
        Me.MenuItem122.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
        Me.MenuItem122.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem122.Text = "進む(&G)"
        'MenuItem132
        Me.MenuItem132.Name = "mnuJPush"
        Me.MenuItem132.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D0), System.Windows.Forms.Keys)
        Me.MenuItem132.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem132.Text = "現在位置をプッシュ(&P)"
        'MenuItem142
        Me.MenuItem142.Name = "mnuJReset"
        Me.MenuItem142.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem142.Text = "ジャンプスタックをリセット(&R)"
        'Separator04
        Me.Separator04.Name = "ToolStripSeparator19"
        Me.Separator04.Size = New System.Drawing.Size(258, 6)
        'MenuItem152
        Me.MenuItem152.Name = "mnuJcpy"
        Me.MenuItem152.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem152.Text = "ここをジャンプ先としてコピー(&J)"
        'MenuItem162
        Me.MenuItem162.Name = "mnuJlbl"
        Me.MenuItem162.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem162.Text = "ジャンプ先ラベルの挿入(&L)"
        'MenuItem172
        Me.MenuItem172.Name = "mnuJset"
        Me.MenuItem172.Size = New System.Drawing.Size(261, 22)
        Me.MenuItem172.Text = "ジャンプ先リンクの挿入(&V)"
        'Separator05
        Me.Separator05.Name = "ToolStripSeparator14"
        Me.Separator05.Size = New System.Drawing.Size(271, 6)
        'MenuItem182
        Me.MenuItem182.Name = "mnuSearch"
        Me.MenuItem182.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.MenuItem182.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem182.Text = "検索(&F)..."
        'MenuItem192
        Me.MenuItem192.Name = "mnuSearchList"
        Me.MenuItem192.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem192.Text = "現在のリストを検索(&L)"
        'MenuItem202
        Me.MenuItem202.Name = "mnuSearchTop"
        Me.MenuItem202.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem202.Text = "先頭から検索(&T)"
        'MenuItem212
        Me.MenuItem212.Name = "mnuSearchNext"
        Me.MenuItem212.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.MenuItem212.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem212.Text = "次を検索(&N)"
        'MenuItem222
        Me.MenuItem222.Name = "mnuSearchPrev"
        Me.MenuItem222.ShortcutKeys = CType((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.F3), System.Windows.Forms.Keys)
        Me.MenuItem222.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem222.Text = "前を検索(&P)"
        'Separator06
        Me.Separator06.Name = "ToolStripSeparator17"
        Me.Separator06.Size = New System.Drawing.Size(271, 6)
        'MenuItem232
        Me.MenuItem232.Name = "mnuExtract"
        Me.MenuItem232.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem232.Text = "ファイルとフォルダを抽出(&E)..."
        'MenuItem242
        Me.MenuItem242.Name = "mnuExtractS"
        Me.MenuItem242.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem242.Text = "特別な抽出(&S)..."
        'MenuItem252
        Me.MenuItem252.Name = "mnuExtractL"
        Me.MenuItem252.Size = New System.Drawing.Size(274, 22)
        Me.MenuItem252.Text = "Like演算子による抽出(&D)..."
        'MenuItem262
        Me.MenuItem262.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem272, Me.MenuItem282, Me.MenuItem292, Me.MenuItem302, Me.DuodenaryMenuItem, Me.Separator07, Me.MenuItem312, Me.MenuItem322, Me.Separator08, Me.MenuItem332, Me.MenuItem263, Me.MenuItem273, Me.MenuItem313, Me.MenuItem323, Me.ThirdSeparator2, Me.MenuItem353, Me.MenuItem363})
        Me.MenuItem262.Name = "mnuExp"
        Me.MenuItem262.Size = New System.Drawing.Size(61, 22)
        Me.MenuItem262.Text = "説明(&P)"
        'MenuItem272
        Me.MenuItem272.Name = "mnuDetail"
        Me.MenuItem272.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem272.Text = "説明の概略の表示(&D)"
        'MenuItem282
        Me.MenuItem282.Name = "menuSetTB1"
        Me.MenuItem282.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem282.Text = "左説明ボックスの表示 (&L)"
        'MenuItem292
        Me.MenuItem292.Name = "menuSetTB2"
        Me.MenuItem292.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem292.Text = "右説明ボックスの表示 (&R)"
        'MenuItem302
        Me.MenuItem302.Name = "mnuBoxExchange"
        Me.MenuItem302.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem302.Text = "説明ボックスの交換(&X)"
        'DuodenaryMenuItem
        Me.DuodenaryMenuItem.Name = "mnuExpMax"
        Me.DuodenaryMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.DuodenaryMenuItem.Size = New System.Drawing.Size(315, 22)
        Me.DuodenaryMenuItem.Text = "説明ボックスの拡大と復元(&M)"
        'Separator07
        Me.Separator07.Name = "ToolStripSeparator20"
        Me.Separator07.Size = New System.Drawing.Size(312, 6)
        'MenuItem312
        Me.MenuItem312.Name = "mnuResistFF"
        Me.MenuItem312.ShortcutKeys = System.Windows.Forms.Keys.Insert
        Me.MenuItem312.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem312.Text = "左説明の更新(&1)"
        'MenuItem322
        Me.MenuItem322.Name = "mnuDelExp"
        Me.MenuItem322.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem322.Text = "選択オブジェクトの説明を削除(&E)"
        'Separator08
        Me.Separator08.Name = "ToolStripSeparator21"
        Me.Separator08.Size = New System.Drawing.Size(312, 6)
        'MenuItem332
        Me.MenuItem332.Name = "mnuInputTab"
        Me.MenuItem332.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.MenuItem332.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem332.Text = "タブコードの入力(&T)"
        'MenuItem263
        Me.MenuItem263.Name = "mnuNextNExp"
        Me.MenuItem263.ShortcutKeys = CType((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.F7), System.Windows.Forms.Keys)
        Me.MenuItem263.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem263.Text = "次のノードの説明に移る(&6)"
        'MenuItem273
        Me.MenuItem273.Name = "mnuNextIExp"
        Me.MenuItem273.ShortcutKeys = CType((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.F8), System.Windows.Forms.Keys)
        Me.MenuItem273.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem273.Text = "次の項目の説明に移る(&7)"
        'MenuItem313
        Me.MenuItem313.Name = "mnuPrevNExp"
        Me.MenuItem313.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.F7), System.Windows.Forms.Keys)
        Me.MenuItem313.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem313.Text = "前のノードの説明に移る(&8)"
        'MenuItem323
        Me.MenuItem323.Name = "mnuPrevIExp"
        Me.MenuItem323.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.F8), System.Windows.Forms.Keys)
        Me.MenuItem323.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem323.Text = "前の項目の説明に移る(&9)"
        'ThirdSeparator2
        Me.ThirdSeparator2.Name = "ToolStripSeparator30"
        Me.ThirdSeparator2.Size = New System.Drawing.Size(312, 6)
        'MenuItem353
        Me.MenuItem353.Name = "mnuCopyExp"
        Me.MenuItem353.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem353.Text = "クリップボードに説明をコピー(&C)"
        'MenuItem363
        Me.MenuItem363.Name = "mnuSaveExp"
        Me.MenuItem363.Size = New System.Drawing.Size(315, 22)
        Me.MenuItem363.Text = "クリップボードの説明を上書き(&W)"
        'MenuItem342
        Me.MenuItem342.Name = "mnuTP"
        Me.MenuItem342.Size = New System.Drawing.Size(122, 22)
        Me.MenuItem342.Text = "テキストページ(&T)"
        'MenuItem352
        Me.MenuItem352.Name = "mnu1"
        Me.MenuItem352.Size = New System.Drawing.Size(63, 22)
        Me.MenuItem352.Text = "書式(&O)"
        'MenuItem362
        Me.MenuItem362.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WindowListMenuItem, Me.SortByDateMenuItem, Me.SortDescendingMenuItem, Me.MenuSeparator, Me.MenuItem372, Me.MenuItem382, Me.Separator09, Me.MenuItem392, Me.MenuItem402, Me.MenuItem412, Me.MenuItem422, Me.TertiaryMenuItem, Me.Separator10, Me.MenuItem432, Me.MenuItem442, Me.MenuItem452, Me.MenuItem462, Me.MenuItem472, Me.MenuItem482, Me.Separator11, Me.MenuItem49, Me.ToolsSettingsMenuItem, Me.ThirdSeparator, Me.SixthMenuItem})
        Me.MenuItem362.Name = "menuSetManual"
        Me.MenuItem362.Size = New System.Drawing.Size(62, 22)
        Me.MenuItem362.Text = "表示(&V)"
        'WindowListMenuItem
        Me.WindowListMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LanguageMenuItem, Me.SortByNameMenuItem, Me.SortBySizeMenuItem})
        Me.WindowListMenuItem.Name = "mnuClick"
        Me.WindowListMenuItem.Size = New System.Drawing.Size(332, 22)
        Me.WindowListMenuItem.Text = "1ページ内のクリック動作(&C)"
        'LanguageMenuItem
        Me.LanguageMenuItem.Name = "mnuAll"
        Me.LanguageMenuItem.Size = New System.Drawing.Size(309, 22)
        Me.LanguageMenuItem.Text = "クリック時の再現機能を無効にする(&0)"
        'SortByNameMenuItem
        Me.SortByNameMenuItem.Name = "mnuNClick"
        Me.SortByNameMenuItem.Size = New System.Drawing.Size(309, 22)
        Me.SortByNameMenuItem.Text = "ノードのクリック時に直前の選択を再現(&1)"
        'SortBySizeMenuItem
        Me.SortBySizeMenuItem.Name = "mnuIClick"
        Me.SortBySizeMenuItem.Size = New System.Drawing.Size(309, 22)
        Me.SortBySizeMenuItem.Text = "項目のクリック時に説明ボックスを選択(&2)"
        'SortByDateMenuItem
        Me.SortByDateMenuItem.Name = "mnuTClick"
        Me.SortByDateMenuItem.Size = New System.Drawing.Size(332, 22)
        Me.SortByDateMenuItem.Text = "タブのクリック時に直前の選択を再現(&T)"
        'SortDescendingMenuItem
        Me.SortDescendingMenuItem.Name = "mnuCReset"
        Me.SortDescendingMenuItem.Size = New System.Drawing.Size(332, 22)
        Me.SortDescendingMenuItem.Text = "すべてのクリック動作を既定に戻す(&S)"
        'MenuSeparator
        Me.MenuSeparator.Name = "ToolStripSeparator28"
        Me.MenuSeparator.Size = New System.Drawing.Size(329, 6)
        'MenuItem372
        Me.MenuItem372.Name = "mnuReShow"
        Me.MenuItem372.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem372.Text = "再表示(&R)"
        'MenuItem382
        Me.MenuItem382.Name = "mnuArrangeNode"
        Me.MenuItem382.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem382.Text = "ノードの整理(&H)"
        'Separator09
        Me.Separator09.Name = "ToolStripSeparator22"
        Me.Separator09.Size = New System.Drawing.Size(329, 6)
        'MenuItem392
        Me.MenuItem392.Name = "mnuNextPage"
        Me.MenuItem392.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F8), System.Windows.Forms.Keys)
        Me.MenuItem392.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem392.Text = "次ページへ(&N)"
        'MenuItem402
        Me.MenuItem402.Name = "mnuPrevPage"
        Me.MenuItem402.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F7), System.Windows.Forms.Keys)
        Me.MenuItem402.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem402.Text = "前ページへ(&P)"
        'MenuItem412
        Me.MenuItem412.Name = "mnu2Node"
        Me.MenuItem412.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.MenuItem412.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem412.Text = "ツリーを選択(&8)"
        'MenuItem422
        Me.MenuItem422.Name = "mnu2Item"
        Me.MenuItem422.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.MenuItem422.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem422.Text = "リストを選択(&9)"
        'TertiaryMenuItem
        Me.TertiaryMenuItem.Name = "mnuXTL"
        Me.TertiaryMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.TertiaryMenuItem.Size = New System.Drawing.Size(332, 22)
        Me.TertiaryMenuItem.Text = "同一フォルダを左右のビューで交互表示(&A)"
        'Separator10
        Me.Separator10.Name = "ToolStripSeparator23"
        Me.Separator10.Size = New System.Drawing.Size(329, 6)
        'MenuItem432
        Me.MenuItem432.Name = "mnuCopyTV2"
        Me.MenuItem432.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem432.Text = "2ページにノードを展開する(&0)"
        'MenuItem442
        Me.MenuItem442.Name = "mnuCopyTV3"
        Me.MenuItem442.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem442.Text = "3ページにノードを展開する(&1)"
        'MenuItem452
        Me.MenuItem452.Name = "mnuLink2"
        Me.MenuItem452.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem452.Text = "2ページを1ページに連動させる(&2)"
        'MenuItem462
        Me.MenuItem462.Name = "mnuLink3"
        Me.MenuItem462.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem462.Text = "3ページを2ページに連動させる(&3)"
        'MenuItem472
        Me.MenuItem472.Name = "mnu2pReset"
        Me.MenuItem472.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem472.Text = "2ページをリセットする(&4)"
        'MenuItem482
        Me.MenuItem482.Name = "mnu3pReset"
        Me.MenuItem482.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem482.Text = "3ページをリセットする(&5)"
        'Separator11
        Me.Separator11.Name = "ToolStripSeparator24"
        Me.Separator11.Size = New System.Drawing.Size(329, 6)
        'MenuItem49
        Me.MenuItem49.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem50, Me.FirstMenuItem, Me.FirstSeparator, Me.SecondMenuItem, Me.ThirdMenuItem, Me.SecondSeparator, Me.FourthMenuItem, Me.FifthMenuItem, Me.SecondSeparator2, Me.MenuItem293, Me.MenuItem303})
        Me.MenuItem49.Name = "mnuPart"
        Me.MenuItem49.Size = New System.Drawing.Size(332, 22)
        Me.MenuItem49.Text = "画面分割(&G)"
        'MenuItem50
        Me.MenuItem50.Name = "mnuPart4"
        Me.MenuItem50.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.D9), System.Windows.Forms.Keys)
        Me.MenuItem50.Size = New System.Drawing.Size(284, 22)
        Me.MenuItem50.Text = "画面の四分割 (&1)"
        'FirstMenuItem
        Me.FirstMenuItem.Name = "mnuPartVBoth"
        Me.FirstMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.D2), System.Windows.Forms.Keys)
        Me.FirstMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.FirstMenuItem.Text = "画面の二分割 (&2)"
        'FirstSeparator
        Me.FirstSeparator.Name = "ToolStripSeparator26"
        Me.FirstSeparator.Size = New System.Drawing.Size(281, 6)
        'SecondMenuItem
        Me.SecondMenuItem.Name = "mnuPartVFolda"
        Me.SecondMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.D3), System.Windows.Forms.Keys)
        Me.SecondMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.SecondMenuItem.Text = "ツリーの垂直分割  (&3)"
        'ThirdMenuItem
        Me.ThirdMenuItem.Name = "mnuPartHFolda"
        Me.ThirdMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.D4), System.Windows.Forms.Keys)
        Me.ThirdMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.ThirdMenuItem.Text = "ツリーの水平分割 (&4)"
        'SecondSeparator
        Me.SecondSeparator.Name = "ToolStripSeparator27"
        Me.SecondSeparator.Size = New System.Drawing.Size(281, 6)
        'FourthMenuItem
        Me.FourthMenuItem.Name = "mnuPartVFile"
        Me.FourthMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.D5), System.Windows.Forms.Keys)
        Me.FourthMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.FourthMenuItem.Text = "リストの垂直分割 (&5)"
        'FifthMenuItem
        Me.FifthMenuItem.Name = "mnuPartHFile"
        Me.FifthMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.D6), System.Windows.Forms.Keys)
        Me.FifthMenuItem.Size = New System.Drawing.Size(284, 22)
        Me.FifthMenuItem.Text = "リストの水平分割 (&6)"
        'SecondSeparator2
        Me.SecondSeparator2.Name = "ToolStripSeparator29"
        Me.SecondSeparator2.Size = New System.Drawing.Size(281, 6)
        'MenuItem293
        Me.MenuItem293.Name = "mnuPartTV"
        Me.MenuItem293.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.D7), System.Windows.Forms.Keys)
        Me.MenuItem293.Size = New System.Drawing.Size(284, 22)
        Me.MenuItem293.Text = "ツリービューの拡大(&7)"
        'MenuItem303
        Me.MenuItem303.Name = "mnuPartLV"
        Me.MenuItem303.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.D8), System.Windows.Forms.Keys)
        Me.MenuItem303.Size = New System.Drawing.Size(284, 22)
        Me.MenuItem303.Text = "リストビューの拡大(&8)"
        'ToolsSettingsMenuItem
        Me.ToolsSettingsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RecentFilesMenuItem, Me.WindowCascadeMenuItem, Me.MenuItem133, Me.WindowTileMenuItem, Me.WindowArrangeMenuItem, Me.MenuItem243, Me.MenuItem253})
        Me.ToolsSettingsMenuItem.Name = "mnuBar"
        Me.ToolsSettingsMenuItem.Size = New System.Drawing.Size(332, 22)
        Me.ToolsSettingsMenuItem.Text = "バーの表示/非表示(&B)"
        'RecentFilesMenuItem
        Me.RecentFilesMenuItem.Name = "menuSetB1"
        Me.RecentFilesMenuItem.Size = New System.Drawing.Size(352, 22)
        Me.RecentFilesMenuItem.Text = "メイン ツールバー (&A)"
        'WindowCascadeMenuItem
        Me.WindowCascadeMenuItem.Name = "menuSetB2"
        Me.WindowCascadeMenuItem.Size = New System.Drawing.Size(352, 22)
        Me.WindowCascadeMenuItem.Text = "検索 ツールバー (&B)"
        'MenuItem133
        Me.MenuItem133.Name = "menuSetB3"
        Me.MenuItem133.Size = New System.Drawing.Size(352, 22)
        Me.MenuItem133.Text = "アウトライナー ツールバー (&L)"
        'WindowTileMenuItem
        Me.WindowTileMenuItem.Name = "menuSetS"
        Me.WindowTileMenuItem.Size = New System.Drawing.Size(352, 22)
        Me.WindowTileMenuItem.Text = "ステータスバー (&S)"
        'WindowArrangeMenuItem
        Me.WindowArrangeMenuItem.Name = "mnuMax"
        Me.WindowArrangeMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.F9), System.Windows.Forms.Keys)
        Me.WindowArrangeMenuItem.Size = New System.Drawing.Size(352, 22)
        Me.WindowArrangeMenuItem.Text = "すべてのバーの非表示(&V)"
        'MenuItem243
        Me.MenuItem243.Name = "mnuBReset"
        Me.MenuItem243.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F9), System.Windows.Forms.Keys)
        Me.MenuItem243.Size = New System.Drawing.Size(352, 22)
        Me.MenuItem243.Text = "ツールバーの配置をリセット(&R)"
        'MenuItem253
        Me.MenuItem253.Name = "mnuBTop"
        Me.MenuItem253.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.F9), System.Windows.Forms.Keys)
        Me.MenuItem253.Size = New System.Drawing.Size(352, 22)
        Me.MenuItem253.Text = "ツールバーを上部横一列に配置(&T)"
        'ThirdSeparator
        Me.ThirdSeparator.Name = "ToolStripSeparator25"
        Me.ThirdSeparator.Size = New System.Drawing.Size(329, 6)
        'SixthMenuItem
        Me.SixthMenuItem.Name = "mnuWinMan"
        Me.SixthMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F10
        Me.SixthMenuItem.Size = New System.Drawing.Size(332, 22)
        Me.SixthMenuItem.Text = "ウィンドウ管理(&W)..."
        'SeventhMenuItem
        Me.SeventhMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EighthMenuItem, Me.NinthMenuItem})
        Me.SeventhMenuItem.Name = "mnu_Help"
        Me.SeventhMenuItem.Size = New System.Drawing.Size(75, 22)
        Me.SeventhMenuItem.Text = "ヘルプ(&H)"
        'EighthMenuItem
        Me.EighthMenuItem.Enabled = False
        Me.EighthMenuItem.Name = "mnuHelp"
        Me.EighthMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.EighthMenuItem.Text = "ヘルプ(&H)"
        'NinthMenuItem
        Me.NinthMenuItem.Name = "mnu_Version"
        Me.NinthMenuItem.Size = New System.Drawing.Size(178, 22)
        Me.NinthMenuItem.Text = "バージョン情報(A)"
        'TenthMenuItem
        Me.TenthMenuItem.Name = "mnu_TCancel"
        Me.TenthMenuItem.Size = New System.Drawing.Size(98, 22)
        Me.TenthMenuItem.Text = "処理の中断(&A)"
        Me.TenthMenuItem.Visible = False
        'ContentPanel
        Me.ContentPanel.Controls.Add(Me.ToolStripContainer)
        Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentPanel.Location = New System.Drawing.Point(0, 48)
        Me.ContentPanel.Name = "Panel"
        Me.ContentPanel.Size = New System.Drawing.Size(668, 211)
        Me.ContentPanel.TabIndex = 4
        'ToolStripContainer
        Me.ToolStripContainer.BottomToolStripPanelVisible = False
        'ToolStripContainer.ContentPanel
        Me.ToolStripContainer.ContentPanel.Controls.Add(Me.MainTabs)
        Me.ToolStripContainer.ContentPanel.Size = New System.Drawing.Size(643, 161)
        Me.ToolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill
        'ToolStripContainer.LeftToolStripPanel
        Me.ToolStripContainer.LeftToolStripPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripContainer.LeftToolStripPanel.Controls.Add(Me.MainToolStrip2)
        Me.ToolStripContainer.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer.Name = "ToolStripContainer1"
        Me.ToolStripContainer.RightToolStripPanelVisible = False
        Me.ToolStripContainer.Size = New System.Drawing.Size(668, 211)
        Me.ToolStripContainer.TabIndex = 0
        Me.ToolStripContainer.Text = "ToolStripContainer1"
        'ToolStripContainer.TopToolStripPanel
        Me.ToolStripContainer.TopToolStripPanel.Controls.Add(Me.SecondToolStrip)
        Me.ToolStripContainer.TopToolStripPanel.Controls.Add(Me.MainToolStrip)
        'MainTabs
        Me.MainTabs.Controls.Add(Me.FirstTabPage)
        Me.MainTabs.Controls.Add(Me.SecondTabPage)
        Me.MainTabs.Controls.Add(Me.ThirdTabPage)
        Me.MainTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTabs.Location = New System.Drawing.Point(0, 0)
        Me.MainTabs.Name = "TabControl_1"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(643, 161)
        Me.MainTabs.TabIndex = 0
        'FirstTabPage
        Me.FirstTabPage.Controls.Add(Me.HeaderPanel)
        Me.FirstTabPage.Location = New System.Drawing.Point(4, 22)
        Me.FirstTabPage.Name = "TabPage_1"
        Me.FirstTabPage.Size = New System.Drawing.Size(635, 135)
        Me.FirstTabPage.TabIndex = 0
        Me.FirstTabPage.Text = "ページ1"
        Me.FirstTabPage.UseVisualStyleBackColor = True
        'HeaderPanel
        Me.HeaderPanel.Controls.Add(Me.FileListView)
        Me.HeaderPanel.Controls.Add(Me.InnerSplitter)
        Me.HeaderPanel.Controls.Add(Me.NameTextBox)
        Me.HeaderPanel.Controls.Add(Me.LeftSplitter)
        Me.HeaderPanel.Controls.Add(Me.FooterPanel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Pan1"
        Me.HeaderPanel.Size = New System.Drawing.Size(635, 135)
        Me.HeaderPanel.TabIndex = 0
        'FileListView
        Me.FileListView.BackColor = System.Drawing.Color.MintCream
        Me.FileListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumn, Me.SizeColumn})
        Me.FileListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileListView.FullRowSelect = True
        Me.FileListView.GridLines = True
        Me.FileListView.HideSelection = False
        Me.FileListView.Location = New System.Drawing.Point(204, 0)
        Me.FileListView.Name = "ListView_1"
        Me.FileListView.Size = New System.Drawing.Size(431, 112)
        Me.FileListView.SmallImageList = Me.IconList
        Me.FileListView.TabIndex = 2
        Me.FileListView.UseCompatibleStateImageBehavior = False
        Me.FileListView.View = System.Windows.Forms.View.List
        'NameColumn
        Me.NameColumn.Text = "名前"
        Me.NameColumn.Width = -1
        'SizeColumn
        Me.SizeColumn.Text = "説明の概略"
        Me.SizeColumn.Width = 700
        'IconList
        Me.IconList.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconList.TransparentColor = System.Drawing.Color.Magenta
        Me.IconList.Images.SetKeyName(0, "")
        Me.IconList.Images.SetKeyName(1, "")
        Me.IconList.Images.SetKeyName(2, "")
        Me.IconList.Images.SetKeyName(3, "")
        Me.IconList.Images.SetKeyName(4, "")
        Me.IconList.Images.SetKeyName(5, "")
        Me.IconList.Images.SetKeyName(6, "")
        Me.IconList.Images.SetKeyName(7, "")
        Me.IconList.Images.SetKeyName(8, "")
        Me.IconList.Images.SetKeyName(9, "")
        Me.IconList.Images.SetKeyName(10, "")
        Me.IconList.Images.SetKeyName(11, "")
        Me.IconList.Images.SetKeyName(12, "")
        Me.IconList.Images.SetKeyName(13, "")
        Me.IconList.Images.SetKeyName(14, "")
        Me.IconList.Images.SetKeyName(15, "")
        Me.IconList.Images.SetKeyName(16, "")
        Me.IconList.Images.SetKeyName(17, "")
        Me.IconList.Images.SetKeyName(18, "")
        Me.IconList.Images.SetKeyName(19, "")
        Me.IconList.Images.SetKeyName(20, "ICON_106.BMP")
        Me.IconList.Images.SetKeyName(21, "")
        Me.IconList.Images.SetKeyName(22, "")
        Me.IconList.Images.SetKeyName(23, "")
        Me.IconList.Images.SetKeyName(24, "")
        Me.IconList.Images.SetKeyName(25, "")
        Me.IconList.Images.SetKeyName(26, "")
        Me.IconList.Images.SetKeyName(27, "")
        Me.IconList.Images.SetKeyName(28, "")
        Me.IconList.Images.SetKeyName(29, "")
        Me.IconList.Images.SetKeyName(30, "")
        Me.IconList.Images.SetKeyName(31, "")
        Me.IconList.Images.SetKeyName(32, "")
        Me.IconList.Images.SetKeyName(33, "")
        Me.IconList.Images.SetKeyName(34, "")
        Me.IconList.Images.SetKeyName(35, "")
        Me.IconList.Images.SetKeyName(36, "")
        Me.IconList.Images.SetKeyName(37, "")
        Me.IconList.Images.SetKeyName(38, "")
        Me.IconList.Images.SetKeyName(39, "")
        Me.IconList.Images.SetKeyName(40, "")
        Me.IconList.Images.SetKeyName(41, "")
        Me.IconList.Images.SetKeyName(42, "")
        Me.IconList.Images.SetKeyName(43, "")
        Me.IconList.Images.SetKeyName(44, "")
        Me.IconList.Images.SetKeyName(45, "")
        Me.IconList.Images.SetKeyName(46, "")
        Me.IconList.Images.SetKeyName(47, "")
        Me.IconList.Images.SetKeyName(48, "")
        Me.IconList.Images.SetKeyName(49, "")
        Me.IconList.Images.SetKeyName(50, "")
        Me.IconList.Images.SetKeyName(51, "")
        Me.IconList.Images.SetKeyName(52, "")
        Me.IconList.Images.SetKeyName(53, "")
        Me.IconList.Images.SetKeyName(54, "")
        Me.IconList.Images.SetKeyName(55, "")
        Me.IconList.Images.SetKeyName(56, "")
        Me.IconList.Images.SetKeyName(57, "")
        Me.IconList.Images.SetKeyName(58, "")
        Me.IconList.Images.SetKeyName(59, "")
        Me.IconList.Images.SetKeyName(60, "")
        Me.IconList.Images.SetKeyName(61, "")
        Me.IconList.Images.SetKeyName(62, "")
        Me.IconList.Images.SetKeyName(63, "")
        Me.IconList.Images.SetKeyName(64, "")
        Me.IconList.Images.SetKeyName(65, "")
        Me.IconList.Images.SetKeyName(66, "")
        Me.IconList.Images.SetKeyName(67, "")
        Me.IconList.Images.SetKeyName(68, "")
        Me.IconList.Images.SetKeyName(69, "")
        Me.IconList.Images.SetKeyName(70, "")
        Me.IconList.Images.SetKeyName(71, "")
        Me.IconList.Images.SetKeyName(72, "")
        Me.IconList.Images.SetKeyName(73, "")
        Me.IconList.Images.SetKeyName(74, "")
        Me.IconList.Images.SetKeyName(75, "")
        Me.IconList.Images.SetKeyName(76, "")
        Me.IconList.Images.SetKeyName(77, "")
        Me.IconList.Images.SetKeyName(78, "")
        Me.IconList.Images.SetKeyName(79, "")
        Me.IconList.Images.SetKeyName(80, "")
        Me.IconList.Images.SetKeyName(81, "")
        Me.IconList.Images.SetKeyName(82, "")
        Me.IconList.Images.SetKeyName(83, "")
        Me.IconList.Images.SetKeyName(84, "")
        Me.IconList.Images.SetKeyName(85, "")
        Me.IconList.Images.SetKeyName(86, "")
        Me.IconList.Images.SetKeyName(87, "")
        Me.IconList.Images.SetKeyName(88, "")
        Me.IconList.Images.SetKeyName(89, "")
        Me.IconList.Images.SetKeyName(90, "")
        Me.IconList.Images.SetKeyName(91, "")
        Me.IconList.Images.SetKeyName(92, "")
        Me.IconList.Images.SetKeyName(93, "")
        Me.IconList.Images.SetKeyName(94, "")
        Me.IconList.Images.SetKeyName(95, "")
        Me.IconList.Images.SetKeyName(96, "")
        Me.IconList.Images.SetKeyName(97, "")
        Me.IconList.Images.SetKeyName(98, "")
        Me.IconList.Images.SetKeyName(99, "")
        Me.IconList.Images.SetKeyName(100, "")
        Me.IconList.Images.SetKeyName(101, "")
        Me.IconList.Images.SetKeyName(102, "")
        Me.IconList.Images.SetKeyName(103, "")
        Me.IconList.Images.SetKeyName(104, "")
        Me.IconList.Images.SetKeyName(105, "")
        Me.IconList.Images.SetKeyName(106, "")
        Me.IconList.Images.SetKeyName(107, "")
        Me.IconList.Images.SetKeyName(108, "")
        Me.IconList.Images.SetKeyName(109, "")
        Me.IconList.Images.SetKeyName(110, "")
        Me.IconList.Images.SetKeyName(111, "")
        Me.IconList.Images.SetKeyName(112, "")
        Me.IconList.Images.SetKeyName(113, "")
        Me.IconList.Images.SetKeyName(114, "")
        Me.IconList.Images.SetKeyName(115, "")
        Me.IconList.Images.SetKeyName(116, "")
        Me.IconList.Images.SetKeyName(117, "")
        Me.IconList.Images.SetKeyName(118, "")
        Me.IconList.Images.SetKeyName(119, "")
        Me.IconList.Images.SetKeyName(120, "")
        Me.IconList.Images.SetKeyName(121, "")
        Me.IconList.Images.SetKeyName(122, "")
        Me.IconList.Images.SetKeyName(123, "")
        Me.IconList.Images.SetKeyName(124, "")
        Me.IconList.Images.SetKeyName(125, "")
        Me.IconList.Images.SetKeyName(126, "")
        Me.IconList.Images.SetKeyName(127, "")
        Me.IconList.Images.SetKeyName(128, "")
        Me.IconList.Images.SetKeyName(129, "")
        Me.IconList.Images.SetKeyName(130, "")
        Me.IconList.Images.SetKeyName(131, "")
        Me.IconList.Images.SetKeyName(132, "")
        Me.IconList.Images.SetKeyName(133, "")
        Me.IconList.Images.SetKeyName(134, "")
        Me.IconList.Images.SetKeyName(135, "")
        Me.IconList.Images.SetKeyName(136, "")
        Me.IconList.Images.SetKeyName(137, "")
        Me.IconList.Images.SetKeyName(138, "")
        Me.IconList.Images.SetKeyName(139, "")
        Me.IconList.Images.SetKeyName(140, "")
        Me.IconList.Images.SetKeyName(141, "")
        Me.IconList.Images.SetKeyName(142, "")
        Me.IconList.Images.SetKeyName(143, "")
        Me.IconList.Images.SetKeyName(144, "ICON_A04.BMP")
        Me.IconList.Images.SetKeyName(145, "")
        Me.IconList.Images.SetKeyName(146, "")
        Me.IconList.Images.SetKeyName(147, "")
        Me.IconList.Images.SetKeyName(148, "")
        Me.IconList.Images.SetKeyName(149, "")
        Me.IconList.Images.SetKeyName(150, "")
        Me.IconList.Images.SetKeyName(151, "")
        Me.IconList.Images.SetKeyName(152, "")
        Me.IconList.Images.SetKeyName(153, "")
        Me.IconList.Images.SetKeyName(154, "")
        Me.IconList.Images.SetKeyName(155, "")
        Me.IconList.Images.SetKeyName(156, "")
        Me.IconList.Images.SetKeyName(157, "")
        Me.IconList.Images.SetKeyName(158, "")
        Me.IconList.Images.SetKeyName(159, "")
        Me.IconList.Images.SetKeyName(160, "")
        Me.IconList.Images.SetKeyName(161, "")
        Me.IconList.Images.SetKeyName(162, "")
        Me.IconList.Images.SetKeyName(163, "")
        Me.IconList.Images.SetKeyName(164, "")
        Me.IconList.Images.SetKeyName(165, "")
        Me.IconList.Images.SetKeyName(166, "")
        Me.IconList.Images.SetKeyName(167, "")
        Me.IconList.Images.SetKeyName(168, "")
        Me.IconList.Images.SetKeyName(169, "")
        Me.IconList.Images.SetKeyName(170, "")
        Me.IconList.Images.SetKeyName(171, "")
        Me.IconList.Images.SetKeyName(172, "")
        Me.IconList.Images.SetKeyName(173, "")
        Me.IconList.Images.SetKeyName(174, "")
        Me.IconList.Images.SetKeyName(175, "")
        Me.IconList.Images.SetKeyName(176, "")
        Me.IconList.Images.SetKeyName(177, "")
        Me.IconList.Images.SetKeyName(178, "")
        Me.IconList.Images.SetKeyName(179, "")
        Me.IconList.Images.SetKeyName(180, "")
        Me.IconList.Images.SetKeyName(181, "")
        Me.IconList.Images.SetKeyName(182, "")
        Me.IconList.Images.SetKeyName(183, "")
        Me.IconList.Images.SetKeyName(184, "")
        Me.IconList.Images.SetKeyName(185, "")
        Me.IconList.Images.SetKeyName(186, "")
        Me.IconList.Images.SetKeyName(187, "")
        Me.IconList.Images.SetKeyName(188, "")
        Me.IconList.Images.SetKeyName(189, "")
        Me.IconList.Images.SetKeyName(190, "")
        Me.IconList.Images.SetKeyName(191, "")
        Me.IconList.Images.SetKeyName(192, "")
        Me.IconList.Images.SetKeyName(193, "")
        Me.IconList.Images.SetKeyName(194, "")
        Me.IconList.Images.SetKeyName(195, "")
        Me.IconList.Images.SetKeyName(196, "")
        Me.IconList.Images.SetKeyName(197, "")
        Me.IconList.Images.SetKeyName(198, "")
        Me.IconList.Images.SetKeyName(199, "")
        Me.IconList.Images.SetKeyName(200, "")
        Me.IconList.Images.SetKeyName(201, "")
        Me.IconList.Images.SetKeyName(202, "")
        Me.IconList.Images.SetKeyName(203, "")
        Me.IconList.Images.SetKeyName(204, "")
        Me.IconList.Images.SetKeyName(205, "")
        Me.IconList.Images.SetKeyName(206, "")
        Me.IconList.Images.SetKeyName(207, "")
        Me.IconList.Images.SetKeyName(208, "")
        Me.IconList.Images.SetKeyName(209, "")
        Me.IconList.Images.SetKeyName(210, "")
        Me.IconList.Images.SetKeyName(211, "")
        Me.IconList.Images.SetKeyName(212, "")
        Me.IconList.Images.SetKeyName(213, "")
        Me.IconList.Images.SetKeyName(214, "")
        Me.IconList.Images.SetKeyName(215, "")
        Me.IconList.Images.SetKeyName(216, "")
        Me.IconList.Images.SetKeyName(217, "")
        Me.IconList.Images.SetKeyName(218, "")
        Me.IconList.Images.SetKeyName(219, "")
        Me.IconList.Images.SetKeyName(220, "")
        Me.IconList.Images.SetKeyName(221, "")
        Me.IconList.Images.SetKeyName(222, "")
        Me.IconList.Images.SetKeyName(223, "")
        Me.IconList.Images.SetKeyName(224, "")
        Me.IconList.Images.SetKeyName(225, "")
        'InnerSplitter
        Me.InnerSplitter.BackColor = System.Drawing.Color.Yellow
        Me.InnerSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.InnerSplitter.Location = New System.Drawing.Point(204, 112)
        Me.InnerSplitter.MinExtra = 0
        Me.InnerSplitter.MinSize = 0
        Me.InnerSplitter.Name = "Spn_1_2"
        Me.InnerSplitter.Size = New System.Drawing.Size(431, 4)
        Me.InnerSplitter.TabIndex = 1
        Me.InnerSplitter.TabStop = False
        'NameTextBox
        Me.NameTextBox.BackColor = System.Drawing.Color.MintCream
        Me.NameTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.NameTextBox.HideSelection = False
        Me.NameTextBox.Location = New System.Drawing.Point(204, 116)
        Me.NameTextBox.MaxLength = 0
        Me.NameTextBox.Multiline = True
        Me.NameTextBox.Name = "TBox_1_2"
        Me.NameTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.NameTextBox.Size = New System.Drawing.Size(431, 19)
        Me.NameTextBox.TabIndex = 3
        'LeftSplitter
        Me.LeftSplitter.BackColor = System.Drawing.Color.Red
        Me.LeftSplitter.Location = New System.Drawing.Point(200, 0)
        Me.LeftSplitter.MinExtra = 0
        Me.LeftSplitter.MinSize = 0
        Me.LeftSplitter.Name = "Splitter_1"
        Me.LeftSplitter.Size = New System.Drawing.Size(4, 135)
        Me.LeftSplitter.TabIndex = 4
        Me.LeftSplitter.TabStop = False
        'FooterPanel
        Me.FooterPanel.Controls.Add(Me.FolderTree2)
        Me.FooterPanel.Controls.Add(Me.TopSplitter)
        Me.FooterPanel.Controls.Add(Me.SearchTextBox)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.FooterPanel.Location = New System.Drawing.Point(0, 0)
        Me.FooterPanel.Name = "Panel_1"
        Me.FooterPanel.Size = New System.Drawing.Size(200, 135)
        Me.FooterPanel.TabIndex = 0
        'FolderTree2
        Me.FolderTree2.BackColor = System.Drawing.Color.LightYellow
        Me.FolderTree2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderTree2.HideSelection = False
        Me.FolderTree2.ImageIndex = 0
        Me.FolderTree2.ImageList = Me.IconList
        Me.FolderTree2.Location = New System.Drawing.Point(0, 0)
        Me.FolderTree2.Name = "TreeView_1"
        Me.FolderTree2.SelectedImageIndex = 8
        Me.FolderTree2.Size = New System.Drawing.Size(200, 112)
        Me.FolderTree2.TabIndex = 0
        'TopSplitter
        Me.TopSplitter.BackColor = System.Drawing.Color.Gold
        Me.TopSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TopSplitter.Location = New System.Drawing.Point(0, 112)
        Me.TopSplitter.MinExtra = 0
        Me.TopSplitter.MinSize = 0
        Me.TopSplitter.Name = "Spn_1_1"
        Me.TopSplitter.Size = New System.Drawing.Size(200, 4)
        Me.TopSplitter.TabIndex = 1
        Me.TopSplitter.TabStop = False
        'SearchTextBox
        Me.SearchTextBox.BackColor = System.Drawing.Color.LightYellow
        Me.SearchTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SearchTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SearchTextBox.HideSelection = False
        Me.SearchTextBox.Location = New System.Drawing.Point(0, 116)
        Me.SearchTextBox.MaxLength = 0
        Me.SearchTextBox.Multiline = True
        Me.SearchTextBox.Name = "TBox_1_1"
        Me.SearchTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.SearchTextBox.Size = New System.Drawing.Size(200, 19)
        Me.SearchTextBox.TabIndex = 1
        'SecondTabPage
        Me.SecondTabPage.Controls.Add(Me.SecondTabPanel)
        Me.SecondTabPage.Location = New System.Drawing.Point(4, 22)
        Me.SecondTabPage.Name = "TabPage_2"
        Me.SecondTabPage.Size = New System.Drawing.Size(635, 135)
        Me.SecondTabPage.TabIndex = 1
        Me.SecondTabPage.Text = "ページ2"
        Me.SecondTabPage.UseVisualStyleBackColor = True
        'SecondTabPanel
        Me.SecondTabPanel.Controls.Add(Me.DetailListView)
        Me.SecondTabPanel.Controls.Add(Me.OuterSplitter)
        Me.SecondTabPanel.Controls.Add(Me.PathTextBox)
        Me.SecondTabPanel.Controls.Add(Me.RightSplitter)
        Me.SecondTabPanel.Controls.Add(Me.ThirdTabPanel)
        Me.SecondTabPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecondTabPanel.Location = New System.Drawing.Point(0, 0)
        Me.SecondTabPanel.Name = "Pan2"
        Me.SecondTabPanel.Size = New System.Drawing.Size(635, 135)
        Me.SecondTabPanel.TabIndex = 1
        'DetailListView
        Me.DetailListView.BackColor = System.Drawing.Color.MintCream
        Me.DetailListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DateColumn, Me.TypeColumn})
        Me.DetailListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailListView.FullRowSelect = True
        Me.DetailListView.GridLines = True
        Me.DetailListView.HideSelection = False
        Me.DetailListView.Location = New System.Drawing.Point(204, 0)
        Me.DetailListView.Name = "ListView_2"
        Me.DetailListView.Size = New System.Drawing.Size(431, 112)
        Me.DetailListView.SmallImageList = Me.IconList
        Me.DetailListView.TabIndex = 2
        Me.DetailListView.UseCompatibleStateImageBehavior = False
        Me.DetailListView.View = System.Windows.Forms.View.List
        'DateColumn
        Me.DateColumn.Text = "名前"
        Me.DateColumn.Width = -1
        'TypeColumn
        Me.TypeColumn.Text = "説明の概略"
        Me.TypeColumn.Width = 700
        'OuterSplitter
        Me.OuterSplitter.BackColor = System.Drawing.Color.Yellow
        Me.OuterSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.OuterSplitter.Location = New System.Drawing.Point(204, 112)
        Me.OuterSplitter.MinExtra = 0
        Me.OuterSplitter.MinSize = 0
        Me.OuterSplitter.Name = "Spn_2_2"
        Me.OuterSplitter.Size = New System.Drawing.Size(431, 4)
        Me.OuterSplitter.TabIndex = 1
        Me.OuterSplitter.TabStop = False
        'PathTextBox
        Me.PathTextBox.BackColor = System.Drawing.Color.MintCream
        Me.PathTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PathTextBox.HideSelection = False
        Me.PathTextBox.Location = New System.Drawing.Point(204, 116)
        Me.PathTextBox.MaxLength = 0
        Me.PathTextBox.Multiline = True
        Me.PathTextBox.Name = "TBox_2_2"
        Me.PathTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.PathTextBox.Size = New System.Drawing.Size(431, 19)
        Me.PathTextBox.TabIndex = 3
        'RightSplitter
        Me.RightSplitter.BackColor = System.Drawing.Color.Red
        Me.RightSplitter.Location = New System.Drawing.Point(200, 0)
        Me.RightSplitter.MinExtra = 0
        Me.RightSplitter.MinSize = 0
        Me.RightSplitter.Name = "Splitter_2"
        Me.RightSplitter.Size = New System.Drawing.Size(4, 135)
        Me.RightSplitter.TabIndex = 3
        Me.RightSplitter.TabStop = False
        'ThirdTabPanel
        Me.ThirdTabPanel.Controls.Add(Me.FolderTree)
        Me.ThirdTabPanel.Controls.Add(Me.MiddleSplitter)
        Me.ThirdTabPanel.Controls.Add(Me.SizeTextBox)
        Me.ThirdTabPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.ThirdTabPanel.Location = New System.Drawing.Point(0, 0)
        Me.ThirdTabPanel.Name = "Panel_2"
        Me.ThirdTabPanel.Size = New System.Drawing.Size(200, 135)
        Me.ThirdTabPanel.TabIndex = 1
        'FolderTree
        Me.FolderTree.BackColor = System.Drawing.Color.LightYellow
        Me.FolderTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FolderTree.HideSelection = False
        Me.FolderTree.ImageIndex = 0
        Me.FolderTree.ImageList = Me.IconList
        Me.FolderTree.Location = New System.Drawing.Point(0, 0)
        Me.FolderTree.Name = "TreeView_2"
        Me.FolderTree.SelectedImageIndex = 8
        Me.FolderTree.Size = New System.Drawing.Size(200, 112)
        Me.FolderTree.TabIndex = 0
        'MiddleSplitter
        Me.MiddleSplitter.BackColor = System.Drawing.Color.Gold
        Me.MiddleSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MiddleSplitter.Location = New System.Drawing.Point(0, 112)
        Me.MiddleSplitter.MinExtra = 0
        Me.MiddleSplitter.MinSize = 0
        Me.MiddleSplitter.Name = "Spn_2_1"
        Me.MiddleSplitter.Size = New System.Drawing.Size(200, 4)
        Me.MiddleSplitter.TabIndex = 1
        Me.MiddleSplitter.TabStop = False
        'SizeTextBox
        Me.SizeTextBox.BackColor = System.Drawing.Color.LightYellow
        Me.SizeTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SizeTextBox.HideSelection = False
        Me.SizeTextBox.Location = New System.Drawing.Point(0, 116)
        Me.SizeTextBox.MaxLength = 0
        Me.SizeTextBox.Multiline = True
        Me.SizeTextBox.Name = "TBox_2_1"
        Me.SizeTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.SizeTextBox.Size = New System.Drawing.Size(200, 19)
        Me.SizeTextBox.TabIndex = 1
        'ThirdTabPage
        Me.ThirdTabPage.Controls.Add(Me.FourthTabPanel)
        Me.ThirdTabPage.Location = New System.Drawing.Point(4, 22)
        Me.ThirdTabPage.Name = "TabPage_3"
        Me.ThirdTabPage.Size = New System.Drawing.Size(635, 135)
        Me.ThirdTabPage.TabIndex = 2
        Me.ThirdTabPage.Text = "ページ3"
        Me.ThirdTabPage.UseVisualStyleBackColor = True
        'FourthTabPanel
        Me.FourthTabPanel.Controls.Add(Me.ItemsList)
        Me.FourthTabPanel.Controls.Add(Me.EdgeSplitter)
        Me.FourthTabPanel.Controls.Add(Me.CommentTextBox)
        Me.FourthTabPanel.Controls.Add(Me.MainSplitter)
        Me.FourthTabPanel.Controls.Add(Me.SidePanel)
        Me.FourthTabPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FourthTabPanel.Location = New System.Drawing.Point(0, 0)
        Me.FourthTabPanel.Name = "Pan3"
        Me.FourthTabPanel.Size = New System.Drawing.Size(635, 135)
        Me.FourthTabPanel.TabIndex = 1
        'ItemsList
        Me.ItemsList.BackColor = System.Drawing.Color.MintCream
        Me.ItemsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.SizeColumnHeader})
        Me.ItemsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemsList.FullRowSelect = True
        Me.ItemsList.GridLines = True
        Me.ItemsList.HideSelection = False
        Me.ItemsList.Location = New System.Drawing.Point(204, 0)
        Me.ItemsList.Name = "ListView_3"
        Me.ItemsList.Size = New System.Drawing.Size(431, 112)
        Me.ItemsList.SmallImageList = Me.IconList
        Me.ItemsList.TabIndex = 2
        Me.ItemsList.UseCompatibleStateImageBehavior = False
        Me.ItemsList.View = System.Windows.Forms.View.List
        'NameColumnHeader
        Me.NameColumnHeader.Text = "名前"
        Me.NameColumnHeader.Width = -1
        'SizeColumnHeader
        Me.SizeColumnHeader.Text = "説明の概略"
        Me.SizeColumnHeader.Width = 700
        'EdgeSplitter
        Me.EdgeSplitter.BackColor = System.Drawing.Color.Yellow
        Me.EdgeSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EdgeSplitter.Location = New System.Drawing.Point(204, 112)
        Me.EdgeSplitter.MinExtra = 0
        Me.EdgeSplitter.MinSize = 0
        Me.EdgeSplitter.Name = "Spn_3_2"
        Me.EdgeSplitter.Size = New System.Drawing.Size(431, 4)
        Me.EdgeSplitter.TabIndex = 1
        Me.EdgeSplitter.TabStop = False
        'CommentTextBox
        Me.CommentTextBox.BackColor = System.Drawing.Color.MintCream
        Me.CommentTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommentTextBox.HideSelection = False
        Me.CommentTextBox.Location = New System.Drawing.Point(204, 116)
        Me.CommentTextBox.MaxLength = 0
        Me.CommentTextBox.Multiline = True
        Me.CommentTextBox.Name = "TBox_3_2"
        Me.CommentTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.CommentTextBox.Size = New System.Drawing.Size(431, 19)
        Me.CommentTextBox.TabIndex = 3
        'MainSplitter
        Me.MainSplitter.BackColor = System.Drawing.Color.Red
        Me.MainSplitter.Location = New System.Drawing.Point(200, 0)
        Me.MainSplitter.MinExtra = 0
        Me.MainSplitter.MinSize = 0
        Me.MainSplitter.Name = "Splitter_3"
        Me.MainSplitter.Size = New System.Drawing.Size(4, 135)
        Me.MainSplitter.TabIndex = 2
        Me.MainSplitter.TabStop = False
        'SidePanel
        Me.SidePanel.Controls.Add(Me.ItemTree)
        Me.SidePanel.Controls.Add(Me.BottomSplitter)
        Me.SidePanel.Controls.Add(Me.DateTextBox)
        Me.SidePanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePanel.Location = New System.Drawing.Point(0, 0)
        Me.SidePanel.Name = "Panel_3"
        Me.SidePanel.Size = New System.Drawing.Size(200, 135)
        Me.SidePanel.TabIndex = 1
        'ItemTree
        Me.ItemTree.BackColor = System.Drawing.Color.LightYellow
        Me.ItemTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemTree.HideSelection = False
        Me.ItemTree.ImageIndex = 0
        Me.ItemTree.ImageList = Me.IconList
        Me.ItemTree.Location = New System.Drawing.Point(0, 0)
        Me.ItemTree.Name = "TreeView_3"
        Me.ItemTree.SelectedImageIndex = 8
        Me.ItemTree.Size = New System.Drawing.Size(200, 112)
        Me.ItemTree.TabIndex = 0
        'BottomSplitter
        Me.BottomSplitter.BackColor = System.Drawing.Color.Gold
        Me.BottomSplitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomSplitter.Location = New System.Drawing.Point(0, 112)
        Me.BottomSplitter.MinExtra = 0
        Me.BottomSplitter.MinSize = 0
        Me.BottomSplitter.Name = "Spn_3_1"
        Me.BottomSplitter.Size = New System.Drawing.Size(200, 4)
        Me.BottomSplitter.TabIndex = 1
        Me.BottomSplitter.TabStop = False
        'DateTextBox
        Me.DateTextBox.BackColor = System.Drawing.Color.LightYellow
        Me.DateTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DateTextBox.HideSelection = False
        Me.DateTextBox.Location = New System.Drawing.Point(0, 116)
        Me.DateTextBox.MaxLength = 0
        Me.DateTextBox.Multiline = True
        Me.DateTextBox.Name = "TBox_3_1"
        Me.DateTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.DateTextBox.Size = New System.Drawing.Size(200, 19)
        Me.DateTextBox.TabIndex = 1
        'MainToolStrip2
        Me.MainToolStrip2.BackColor = System.Drawing.SystemColors.Control
        Me.MainToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.MainToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolbarButton1, Me.ToolbarButton2, Me.ToolbarButton3, Me.ToolbarButton4, Me.ToolbarButton5, Me.ToolbarButton6, Me.ToolbarButton7, Me.ToolbarButton8, Me.ToolbarButton9, Me.ToolbarButton10})
        Me.MainToolStrip2.Location = New System.Drawing.Point(0, 3)
        Me.MainToolStrip2.Name = "ToolStrip3"
        Me.MainToolStrip2.Size = New System.Drawing.Size(25, 158)
        Me.MainToolStrip2.TabIndex = 2
        'ToolbarButton1
        Me.ToolbarButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton1.Image = CType(resources.GetObject("Tbb_Expand.Image"), System.Drawing.Image)
        Me.ToolbarButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton1.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton1.Name = "Tbb_Expand"
        Me.ToolbarButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolbarButton1.Text = "説明ボックスの拡大と復元"
        'ToolbarButton2
        Me.ToolbarButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton2.Image = CType(resources.GetObject("Tbb_Append.Image"), System.Drawing.Image)
        Me.ToolbarButton2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton2.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton2.Name = "Tbb_Append"
        Me.ToolbarButton2.Size = New System.Drawing.Size(23, 22)
        Me.ToolbarButton2.Text = "フォルダ/ファイル項目の複数追加"
        'ToolbarButton3
        Me.ToolbarButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton3.Image = CType(resources.GetObject("Tbb_AppendFolder.Image"), System.Drawing.Image)
        Me.ToolbarButton3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton3.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton3.Name = "Tbb_AppendFolder"
        Me.ToolbarButton3.Size = New System.Drawing.Size(23, 22)
        Me.ToolbarButton3.Text = "フォルダ項目を末尾に追加"
        'ToolbarButton4
        Me.ToolbarButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton4.Image = CType(resources.GetObject("Tbb_AppendFile.Image"), System.Drawing.Image)
        Me.ToolbarButton4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton4.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton4.Name = "Tbb_AppendFile"
        Me.ToolbarButton4.Size = New System.Drawing.Size(23, 22)
        Me.ToolbarButton4.Text = "ファイル項目を末尾に追加"
        'ToolbarButton5
        Me.ToolbarButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton5.Image = CType(resources.GetObject("Tbb_Insert.Image"), System.Drawing.Image)
        Me.ToolbarButton5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton5.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton5.Name = "Tbb_Insert"
        Me.ToolbarButton5.Size = New System.Drawing.Size(23, 22)
        Me.ToolbarButton5.Text = "兄弟ノード/フォルダ/ファイル項目の挿入"
        'ToolbarButton6
        Me.ToolbarButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton6.Image = CType(resources.GetObject("Tbb_AppendNode.Image"), System.Drawing.Image)
        Me.ToolbarButton6.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton6.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton6.Name = "Tbb_AppendNode"
        Me.ToolbarButton6.Size = New System.Drawing.Size(23, 22)
        Me.ToolbarButton6.Text = "兄弟ノードを末尾に追加"
        'ToolbarButton7
        Me.ToolbarButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton7.Image = CType(resources.GetObject("Tbb_MoveUp.Image"), System.Drawing.Image)
        Me.ToolbarButton7.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton7.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton7.Name = "Tbb_MoveUp"
        Me.ToolbarButton7.Size = New System.Drawing.Size(23, 22)
        Me.ToolbarButton7.Text = "選択オブジェクトを前方に移動"
        'ToolbarButton8
        Me.ToolbarButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton8.Image = CType(resources.GetObject("Tbb_MoveDown.Image"), System.Drawing.Image)
        Me.ToolbarButton8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton8.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton8.Name = "Tbb_MoveDown"
        Me.ToolbarButton8.Size = New System.Drawing.Size(24, 22)
        Me.ToolbarButton8.Text = "選択オブジェクトを後方に移動"
        'ToolbarButton9
        Me.ToolbarButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton9.Image = CType(resources.GetObject("Tbb_Rename.Image"), System.Drawing.Image)
        Me.ToolbarButton9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton9.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton9.Name = "Tbb_Rename"
        Me.ToolbarButton9.Size = New System.Drawing.Size(24, 22)
        Me.ToolbarButton9.Text = "選択オブジェクト名の変更"
        'ToolbarButton10
        Me.ToolbarButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton10.Image = CType(resources.GetObject("Tbb_Delete.Image"), System.Drawing.Image)
        Me.ToolbarButton10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton10.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton10.Name = "Tbb_Delete"
        Me.ToolbarButton10.Size = New System.Drawing.Size(24, 22)
        Me.ToolbarButton10.Text = "選択オブジェクトの削除"
        'SecondToolStrip
        Me.SecondToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.SecondToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolButton19, Me.ToolButton20, Me.ToolButton21, Me.FourthSeparator, Me.ToolButton22, Me.ToolButton23, Me.ToolbarButton11, Me.ToolButton24, Me.ToolButton25, Me.ToolButton26, Me.ToolButton27, Me.SplitToolButton, Me.FifthSeparator, Me.ToolButton28, Me.ToolButton29, Me.ToolButton30, Me.ToolButton31, Me.ToolButton32, Me.RefreshButton})
        Me.SecondToolStrip.Location = New System.Drawing.Point(3, 0)
        Me.SecondToolStrip.Name = "ToolStrip1"
        Me.SecondToolStrip.Size = New System.Drawing.Size(444, 25)
        Me.SecondToolStrip.TabIndex = 0
        'ToolButton19
        Me.ToolButton19.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton19.Image = CType(resources.GetObject("Tbb_New.Image"), System.Drawing.Image)
        Me.ToolButton19.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton19.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton19.Name = "Tbb_New"
        Me.ToolButton19.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton19.Tag = "1"
        Me.ToolButton19.Text = "別ウィンドウで新規作成"
        'ToolButton20
        Me.ToolButton20.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton20.Image = CType(resources.GetObject("Tbb_Open.Image"), System.Drawing.Image)
        Me.ToolButton20.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton20.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton20.Name = "Tbb_Open"
        Me.ToolButton20.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton20.Tag = "2"
        Me.ToolButton20.Text = "別ウィンドウで開く"
        'ToolButton21
        Me.ToolButton21.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton21.Image = CType(resources.GetObject("Tbb_Save.Image"), System.Drawing.Image)
        Me.ToolButton21.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton21.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton21.Name = "Tbb_Save"
        Me.ToolButton21.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton21.Tag = "3"
        Me.ToolButton21.Text = "上書き保存"
        'FourthSeparator
        Me.FourthSeparator.Name = "Sep1"
        Me.FourthSeparator.Size = New System.Drawing.Size(6, 25)
        'ToolButton22
        Me.ToolButton22.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton22.Image = CType(resources.GetObject("Tbb_Dir.Image"), System.Drawing.Image)
        Me.ToolButton22.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton22.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton22.Name = "Tbb_Dir"
        Me.ToolButton22.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton22.Tag = "4"
        Me.ToolButton22.Text = "ツリーを選択"
        'ToolButton23
        Me.ToolButton23.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton23.Image = CType(resources.GetObject("Tbb_Fil.Image"), System.Drawing.Image)
        Me.ToolButton23.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton23.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton23.Name = "Tbb_Fil"
        Me.ToolButton23.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton23.Tag = "5"
        Me.ToolButton23.Text = "リストを選択"
        'ToolbarButton11
        Me.ToolbarButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolbarButton11.Image = CType(resources.GetObject("Tbb_XTL1.Image"), System.Drawing.Image)
        Me.ToolbarButton11.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolbarButton11.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolbarButton11.Name = "Tbb_XTL1"
        Me.ToolbarButton11.Size = New System.Drawing.Size(24, 22)
        Me.ToolbarButton11.Text = "同一フォルダを左右のビューで交互表示"
        'ToolButton24
        Me.ToolButton24.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton24.Image = CType(resources.GetObject("Tbb_TR.Image"), System.Drawing.Image)
        Me.ToolButton24.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton24.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton24.Name = "Tbb_TR"
        Me.ToolButton24.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton24.Tag = "6"
        Me.ToolButton24.Text = "ツリーの再構築"
        'ToolButton25
        Me.ToolButton25.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton25.Image = CType(resources.GetObject("Tbb_Folders.Image"), System.Drawing.Image)
        Me.ToolButton25.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton25.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton25.Name = "Tbb_Folders"
        Me.ToolButton25.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton25.Tag = "7"
        Me.ToolButton25.Text = "リストのフォルダの再構築"
        'ToolButton26
        Me.ToolButton26.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton26.Image = CType(resources.GetObject("Tbb_Files.Image"), System.Drawing.Image)
        Me.ToolButton26.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton26.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton26.Name = "Tbb_Files"
        Me.ToolButton26.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton26.Tag = "8"
        Me.ToolButton26.Text = "リストのファイルの再構築"
        'ToolButton27
        Me.ToolButton27.AutoSize = False
        Me.ToolButton27.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton27.Image = CType(resources.GetObject("Tbb_UD.Image"), System.Drawing.Image)
        Me.ToolButton27.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton27.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton27.Name = "Tbb_UD"
        Me.ToolButton27.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton27.Tag = "9"
        Me.ToolButton27.Text = "ノードの変更を取り消す"
        'SplitToolButton
        Me.SplitToolButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SplitToolButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolMenuItem1, Me.ToolMenuItem2, Me.ToolMenuItem3, Me.ToolMenuItem4, Me.ToolMenuItem5, Me.ToolMenuItem6, Me.ToolMenuItem7, Me.ToolMenuItem8, Me.ToolMenuItem9, Me.ToolMenuItem10, Me.ToolMenuItem11, Me.ToolMenuItem12, Me.ToolMenuItem13, Me.ToolMenuItem14, Me.ToolMenuItem15, Me.ToolMenuItem16})
        Me.SplitToolButton.Image = CType(resources.GetObject("Tbb_Sg.Image"), System.Drawing.Image)
        Me.SplitToolButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.SplitToolButton.ImageTransparentColor = System.Drawing.Color.Lime
        Me.SplitToolButton.Name = "Tbb_Sg"
        Me.SplitToolButton.Size = New System.Drawing.Size(36, 22)
        Me.SplitToolButton.Tag = "0"
        Me.SplitToolButton.Text = "ToolStripSplitButton1"
        Me.SplitToolButton.ToolTipText = "アイコンの変更"
        'ToolMenuItem1
        Me.ToolMenuItem1.Image = CType(resources.GetObject("T0.Image"), System.Drawing.Image)
        Me.ToolMenuItem1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem1.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem1.Name = "T0"
        Me.ToolMenuItem1.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem1.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem1.Tag = "0"
        Me.ToolMenuItem1.Text = "アイコン &0"
        'ToolMenuItem2
        Me.ToolMenuItem2.Image = CType(resources.GetObject("T1.Image"), System.Drawing.Image)
        Me.ToolMenuItem2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem2.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem2.Name = "T1"
        Me.ToolMenuItem2.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem2.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem2.Tag = "1"
        Me.ToolMenuItem2.Text = "アイコン &1"
        'ToolMenuItem3
        Me.ToolMenuItem3.Image = CType(resources.GetObject("T2.Image"), System.Drawing.Image)
        Me.ToolMenuItem3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem3.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem3.Name = "T2"
        Me.ToolMenuItem3.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem3.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem3.Tag = "2"
        Me.ToolMenuItem3.Text = "アイコン &2"
        'ToolMenuItem4
        Me.ToolMenuItem4.Image = CType(resources.GetObject("T3.Image"), System.Drawing.Image)
        Me.ToolMenuItem4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem4.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem4.Name = "T3"
        Me.ToolMenuItem4.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem4.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem4.Tag = "3"
        Me.ToolMenuItem4.Text = "アイコン &3"
        'ToolMenuItem5
        Me.ToolMenuItem5.Image = CType(resources.GetObject("T4.Image"), System.Drawing.Image)
        Me.ToolMenuItem5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem5.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem5.Name = "T4"
        Me.ToolMenuItem5.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem5.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem5.Tag = "4"
        Me.ToolMenuItem5.Text = "アイコン &4"
        'ToolMenuItem6
        Me.ToolMenuItem6.Image = CType(resources.GetObject("T5.Image"), System.Drawing.Image)
        Me.ToolMenuItem6.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem6.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem6.Name = "T5"
        Me.ToolMenuItem6.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem6.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem6.Tag = "5"
        Me.ToolMenuItem6.Text = "アイコン &5"
        'ToolMenuItem7
        Me.ToolMenuItem7.Image = CType(resources.GetObject("T6.Image"), System.Drawing.Image)
        Me.ToolMenuItem7.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem7.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem7.Name = "T6"
        Me.ToolMenuItem7.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem7.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem7.Tag = "6"
        Me.ToolMenuItem7.Text = "アイコン &6"
        'ToolMenuItem8
        Me.ToolMenuItem8.Image = CType(resources.GetObject("T7.Image"), System.Drawing.Image)
        Me.ToolMenuItem8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem8.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem8.Name = "T7"
        Me.ToolMenuItem8.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem8.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem8.Tag = "7"
        Me.ToolMenuItem8.Text = "アイコン &7"
        'ToolMenuItem9
        Me.ToolMenuItem9.Image = CType(resources.GetObject("T8.Image"), System.Drawing.Image)
        Me.ToolMenuItem9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem9.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem9.Name = "T8"
        Me.ToolMenuItem9.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem9.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem9.Tag = "8"
        Me.ToolMenuItem9.Text = "アイコン &8"
        'ToolMenuItem10
        Me.ToolMenuItem10.Image = CType(resources.GetObject("T9.Image"), System.Drawing.Image)
        Me.ToolMenuItem10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem10.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem10.Name = "T9"
        Me.ToolMenuItem10.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem10.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem10.Tag = "9"
        Me.ToolMenuItem10.Text = "アイコン &9"
        'ToolMenuItem11
        Me.ToolMenuItem11.Image = CType(resources.GetObject("TA.Image"), System.Drawing.Image)
        Me.ToolMenuItem11.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem11.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem11.Name = "TA"
        Me.ToolMenuItem11.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem11.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem11.Tag = "10"
        Me.ToolMenuItem11.Text = "アイコン &A"
        'ToolMenuItem12
        Me.ToolMenuItem12.Image = CType(resources.GetObject("TB.Image"), System.Drawing.Image)
        Me.ToolMenuItem12.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem12.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem12.Name = "TB"
        Me.ToolMenuItem12.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem12.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem12.Tag = "11"
        Me.ToolMenuItem12.Text = "アイコン &B"
        'ToolMenuItem13
        Me.ToolMenuItem13.Image = CType(resources.GetObject("TC.Image"), System.Drawing.Image)
        Me.ToolMenuItem13.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem13.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem13.Name = "TC"
        Me.ToolMenuItem13.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem13.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem13.Tag = "12"
        Me.ToolMenuItem13.Text = "アイコン &C"
        'ToolMenuItem14
        Me.ToolMenuItem14.Image = CType(resources.GetObject("TD.Image"), System.Drawing.Image)
        Me.ToolMenuItem14.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem14.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem14.Name = "TD"
        Me.ToolMenuItem14.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem14.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem14.Tag = "13"
        Me.ToolMenuItem14.Text = "アイコン &D"
        'ToolMenuItem15
        Me.ToolMenuItem15.Image = CType(resources.GetObject("TE.Image"), System.Drawing.Image)
        Me.ToolMenuItem15.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem15.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem15.Name = "TE"
        Me.ToolMenuItem15.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem15.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem15.Tag = "14"
        Me.ToolMenuItem15.Text = "1階層スキップ(&E)"
        'ToolMenuItem16
        Me.ToolMenuItem16.Image = CType(resources.GetObject("TF.Image"), System.Drawing.Image)
        Me.ToolMenuItem16.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolMenuItem16.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolMenuItem16.Name = "TF"
        Me.ToolMenuItem16.Padding = New System.Windows.Forms.Padding(0)
        Me.ToolMenuItem16.Size = New System.Drawing.Size(181, 22)
        Me.ToolMenuItem16.Tag = "15"
        Me.ToolMenuItem16.Text = "全階層スキップ(&F)"
        'FifthSeparator
        Me.FifthSeparator.Name = "ToolStripSeparator1"
        Me.FifthSeparator.Size = New System.Drawing.Size(6, 25)
        'ToolButton28
        Me.ToolButton28.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton28.Image = CType(resources.GetObject("Tbb_Pr.Image"), System.Drawing.Image)
        Me.ToolButton28.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton28.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton28.Name = "Tbb_Pr"
        Me.ToolButton28.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton28.Tag = "11"
        Me.ToolButton28.Text = "親ノードへ"
        'ToolButton29
        Me.ToolButton29.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton29.Image = CType(resources.GetObject("Tbb_Dtl.Image"), System.Drawing.Image)
        Me.ToolButton29.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton29.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton29.Name = "Tbb_Dtl"
        Me.ToolButton29.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton29.Tag = "12"
        Me.ToolButton29.Text = "説明の概略の表示/非表示"
        'ToolButton30
        Me.ToolButton30.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton30.Image = CType(resources.GetObject("Tbb_4Sp.Image"), System.Drawing.Image)
        Me.ToolButton30.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton30.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton30.Name = "Tbb_4Sp"
        Me.ToolButton30.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton30.Tag = "13"
        Me.ToolButton30.Text = "画面を4分割/2分割"
        'ToolButton31
        Me.ToolButton31.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton31.Image = CType(resources.GetObject("Tbb_2DSp.Image"), System.Drawing.Image)
        Me.ToolButton31.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton31.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton31.Name = "Tbb_2DSp"
        Me.ToolButton31.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton31.Tag = "14"
        Me.ToolButton31.Text = "ツリーの垂直分割/水平分割"
        'ToolButton32
        Me.ToolButton32.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton32.Image = CType(resources.GetObject("Tbb_2FSp.Image"), System.Drawing.Image)
        Me.ToolButton32.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton32.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton32.Name = "Tbb_2FSp"
        Me.ToolButton32.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton32.Tag = "15"
        Me.ToolButton32.Text = "リストの垂直分割/水平分割"
        'RefreshButton
        Me.RefreshButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RefreshButton.Image = CType(resources.GetObject("Tbb_WMn.Image"), System.Drawing.Image)
        Me.RefreshButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RefreshButton.ImageTransparentColor = System.Drawing.Color.Lime
        Me.RefreshButton.Name = "Tbb_WMn"
        Me.RefreshButton.Size = New System.Drawing.Size(24, 22)
        Me.RefreshButton.Tag = "16"
        Me.RefreshButton.Text = "ウィンドウ管理"
        'MainToolStrip
        Me.MainToolStrip.BackColor = System.Drawing.SystemColors.Control
        Me.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolButton1, Me.ToolButton2, Me.ToolButton3, Me.ToolButton4, Me.ToolButton5, Me.ToolButton6, Me.ToolButton7, Me.ToolButton8, Me.ToolButton9, Me.ToolButton10, Me.ToolButton11, Me.ToolButton12, Me.ToolButton13, Me.ToolButton14, Me.ToolButton15, Me.ToolButton16, Me.ToolButton17, Me.ToolButton18})
        Me.MainToolStrip.Location = New System.Drawing.Point(3, 25)
        Me.MainToolStrip.Name = "ToolStrip2"
        Me.MainToolStrip.Size = New System.Drawing.Size(445, 25)
        Me.MainToolStrip.TabIndex = 1
        'ToolButton1
        Me.ToolButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton1.Image = CType(resources.GetObject("Tbb_Src.Image"), System.Drawing.Image)
        Me.ToolButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton1.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton1.Margin = New System.Windows.Forms.Padding(0, 1, 1, 2)
        Me.ToolButton1.Name = "Tbb_Src"
        Me.ToolButton1.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton1.Tag = "31"
        Me.ToolButton1.Text = "検索"
        'ToolButton2
        Me.ToolButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton2.Image = CType(resources.GetObject("Tbb_SrcNext.Image"), System.Drawing.Image)
        Me.ToolButton2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton2.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton2.Name = "Tbb_SrcNext"
        Me.ToolButton2.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton2.Tag = "32"
        Me.ToolButton2.Text = "次を検索"
        'ToolButton3
        Me.ToolButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton3.Image = CType(resources.GetObject("Tbb_SrcPrev.Image"), System.Drawing.Image)
        Me.ToolButton3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton3.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton3.Name = "Tbb_SrcPrev"
        Me.ToolButton3.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton3.Tag = "33"
        Me.ToolButton3.Text = "前を検索"
        'ToolButton4
        Me.ToolButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton4.Image = CType(resources.GetObject("Tbb_AR.Image"), System.Drawing.Image)
        Me.ToolButton4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton4.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton4.Name = "Tbb_AR"
        Me.ToolButton4.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton4.Tag = "34"
        Me.ToolButton4.Text = "ノードの整理"
        'ToolButton5
        Me.ToolButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton5.Image = CType(resources.GetObject("Tbb_FP.Image"), System.Drawing.Image)
        Me.ToolButton5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton5.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton5.Name = "Tbb_FP"
        Me.ToolButton5.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton5.Tag = "35"
        Me.ToolButton5.Text = "フルパスのコピー"
        'ToolButton6
        Me.ToolButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton6.Image = CType(resources.GetObject("Tbb_FP2.Image"), System.Drawing.Image)
        Me.ToolButton6.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton6.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton6.Name = "Tbb_FP2"
        Me.ToolButton6.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton6.Tag = "36"
        Me.ToolButton6.Text = "フルパスの追加コピー"
        'ToolButton7
        Me.ToolButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton7.Image = CType(resources.GetObject("Tbb_P.Image"), System.Drawing.Image)
        Me.ToolButton7.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton7.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton7.Name = "Tbb_P"
        Me.ToolButton7.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton7.Tag = "37"
        Me.ToolButton7.Text = "名前のコピー"
        'ToolButton8
        Me.ToolButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton8.Image = CType(resources.GetObject("Tbb_P2.Image"), System.Drawing.Image)
        Me.ToolButton8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton8.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton8.Name = "Tbb_P2"
        Me.ToolButton8.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton8.Tag = "38"
        Me.ToolButton8.Text = "名前の追加コピー"
        'ToolButton9
        Me.ToolButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton9.Image = CType(resources.GetObject("Tbb_WPy.Image"), System.Drawing.Image)
        Me.ToolButton9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton9.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton9.Name = "Tbb_WPy"
        Me.ToolButton9.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton9.Tag = "39"
        Me.ToolButton9.Text = "ツリーを新規ウィンドウにコピー"
        'ToolButton10
        Me.ToolButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton10.Image = CType(resources.GetObject("Tbb_2Py.Image"), System.Drawing.Image)
        Me.ToolButton10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton10.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton10.Name = "Tbb_2Py"
        Me.ToolButton10.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton10.Tag = "40"
        Me.ToolButton10.Text = "2ページにノードを展開する"
        'ToolButton11
        Me.ToolButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton11.Image = CType(resources.GetObject("Tbb_3Py.Image"), System.Drawing.Image)
        Me.ToolButton11.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton11.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton11.Name = "Tbb_3Py"
        Me.ToolButton11.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton11.Tag = "41"
        Me.ToolButton11.Text = "3ページにノードを展開する"
        'ToolButton12
        Me.ToolButton12.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton12.Image = CType(resources.GetObject("Tbb_1Jp.Image"), System.Drawing.Image)
        Me.ToolButton12.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton12.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton12.Name = "Tbb_1Jp"
        Me.ToolButton12.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton12.Tag = "42"
        Me.ToolButton12.Text = "1ページへジャンプ"
        'ToolButton13
        Me.ToolButton13.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton13.Image = CType(resources.GetObject("Tbb_2Jp.Image"), System.Drawing.Image)
        Me.ToolButton13.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton13.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton13.Name = "Tbb_2Jp"
        Me.ToolButton13.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton13.Tag = "43"
        Me.ToolButton13.Text = "2ページへジャンプ"
        'ToolButton14
        Me.ToolButton14.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton14.Image = CType(resources.GetObject("Tbb_3Jp.Image"), System.Drawing.Image)
        Me.ToolButton14.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton14.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton14.Name = "Tbb_3Jp"
        Me.ToolButton14.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton14.Tag = "44"
        Me.ToolButton14.Text = "3ページへジャンプ"
        'ToolButton15
        Me.ToolButton15.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton15.Image = CType(resources.GetObject("Tbb_JB.Image"), System.Drawing.Image)
        Me.ToolButton15.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton15.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton15.Name = "Tbb_JB"
        Me.ToolButton15.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton15.Tag = "45"
        Me.ToolButton15.Text = "戻る"
        'ToolButton16
        Me.ToolButton16.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton16.Image = CType(resources.GetObject("Tbb_JG.Image"), System.Drawing.Image)
        Me.ToolButton16.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton16.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton16.Name = "Tbb_JG"
        Me.ToolButton16.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton16.Tag = "46"
        Me.ToolButton16.Text = "進む"
        'ToolButton17
        Me.ToolButton17.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton17.Image = CType(resources.GetObject("Tbb_JP.Image"), System.Drawing.Image)
        Me.ToolButton17.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton17.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton17.Name = "Tbb_JP"
        Me.ToolButton17.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton17.Tag = "47"
        Me.ToolButton17.Text = "現在位置をプッシュ"
        'ToolButton18
        Me.ToolButton18.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolButton18.Image = CType(resources.GetObject("Tbb_Exe.Image"), System.Drawing.Image)
        Me.ToolButton18.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolButton18.ImageTransparentColor = System.Drawing.Color.Lime
        Me.ToolButton18.Name = "Tbb_Exe"
        Me.ToolButton18.Size = New System.Drawing.Size(24, 22)
        Me.ToolButton18.Tag = "48"
        Me.ToolButton18.Text = "オブジェクトを開く/実行"
        'ImportFileDialog
        Me.ImportFileDialog.FileName = "OpenFileDialog1"
        'ExportFileDialog
        Me.ExportFileDialog.FileName = "OpenFileDialog2"
        'ListContextMenu
        Me.ListContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileNewMenuItem, Me.FileOpenMenuItem, Me.FileSaveMenuItem, Me.FileCloseMenuItem, Me.EditUndoMenuItem, Me.EditCopyMenuItem, Me.EditPasteMenuItem, Me.EditDeleteMenuItem, Me.ViewRefreshMenuItem, Me.HelpAboutMenuItem, Me.ToolsOptionsMenuItem})
        Me.ListContextMenu.Name = "ContextMenuStrip1"
        Me.ListContextMenu.Size = New System.Drawing.Size(349, 246)
        'FileNewMenuItem
        Me.FileNewMenuItem.Name = "mnuDropFF"
        Me.FileNewMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.FileNewMenuItem.Text = "フォルダとファイルを追加する(&A)"
        'FileOpenMenuItem
        Me.FileOpenMenuItem.Name = "mnuDropFolda"
        Me.FileOpenMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.FileOpenMenuItem.Text = "フォルダを追加する(&P)"
        'FileSaveMenuItem
        Me.FileSaveMenuItem.Name = "mnuDropFile"
        Me.FileSaveMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.FileSaveMenuItem.Text = "ファイルを追加する(&F)"
        'FileCloseMenuItem
        Me.FileCloseMenuItem.Name = "mnuDropFFB"
        Me.FileCloseMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.FileCloseMenuItem.Text = "フォルダとファイルからなる新規ツリーの作成(&B)"
        'EditUndoMenuItem
        Me.EditUndoMenuItem.Name = "mnuDropFoldaB"
        Me.EditUndoMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.EditUndoMenuItem.Text = "フォルダからなる新規ツリーの作成(&D)"
        'EditCopyMenuItem
        Me.EditCopyMenuItem.Name = "mnuDropFileB"
        Me.EditCopyMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.EditCopyMenuItem.Text = "ファイルからなる新規ツリーの作成(&G)"
        'EditPasteMenuItem
        Me.EditPasteMenuItem.Name = "mnuDropOpen"
        Me.EditPasteMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.EditPasteMenuItem.Text = "現在のファイルを閉じてファイルを開く(&O)"
        'EditDeleteMenuItem
        Me.EditDeleteMenuItem.Name = "mnuDropNew"
        Me.EditDeleteMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.EditDeleteMenuItem.Text = "現在のファイルを閉じて新規作成(&N)..."
        'ViewRefreshMenuItem
        Me.ViewRefreshMenuItem.Name = "mnuDropMerge"
        Me.ViewRefreshMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.ViewRefreshMenuItem.Text = "ファイルを開いて現在のツリーとマージする(&M)..."
        'HelpAboutMenuItem
        Me.HelpAboutMenuItem.Name = "mnuDropCopy"
        Me.HelpAboutMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.HelpAboutMenuItem.Text = "フルパスをテキストにしてコピーする(&T)"
        'ToolsOptionsMenuItem
        Me.ToolsOptionsMenuItem.Name = "mnuCancel"
        Me.ToolsOptionsMenuItem.Size = New System.Drawing.Size(348, 22)
        Me.ToolsOptionsMenuItem.Text = "キャンセル(&C)"
        'TreeContextMenu
        Me.TreeContextMenu.Name = "ctmTree"
        Me.TreeContextMenu.Size = New System.Drawing.Size(61, 4)
        'ItemContextMenu
        Me.ItemContextMenu.Name = "ctmList"
        Me.ItemContextMenu.Size = New System.Drawing.Size(61, 4)
        'MainForm
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(668, 281)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMainForm"
        Me.Text = "NorveRa"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer.LeftToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer.LeftToolStripPanel.PerformLayout()
        Me.ToolStripContainer.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer.ResumeLayout(False)
        Me.ToolStripContainer.PerformLayout()
        Me.MainTabs.ResumeLayout(False)
        Me.FirstTabPage.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        Me.HeaderPanel.PerformLayout()
        Me.FooterPanel.ResumeLayout(False)
        Me.FooterPanel.PerformLayout()
        Me.SecondTabPage.ResumeLayout(False)
        Me.SecondTabPanel.ResumeLayout(False)
        Me.SecondTabPanel.PerformLayout()
        Me.ThirdTabPanel.ResumeLayout(False)
        Me.ThirdTabPanel.PerformLayout()
        Me.ThirdTabPage.ResumeLayout(False)
        Me.FourthTabPanel.ResumeLayout(False)
        Me.FourthTabPanel.PerformLayout()
        Me.SidePanel.ResumeLayout(False)
        Me.SidePanel.PerformLayout()
        Me.MainToolStrip2.ResumeLayout(False)
        Me.MainToolStrip2.PerformLayout()
        Me.SecondToolStrip.ResumeLayout(False)
        Me.SecondToolStrip.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ListContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
