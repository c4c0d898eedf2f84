Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents RefreshButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents FirstTabPage As System.Windows.Forms.TabPage
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents SecondTabPage As System.Windows.Forms.TabPage
    Friend WithEvents SecondTabPanel As System.Windows.Forms.Panel
    Friend WithEvents ThirdTabPanel As System.Windows.Forms.Panel
    Friend WithEvents ThirdTabPage As System.Windows.Forms.TabPage
    Friend WithEvents FourthTabPanel As System.Windows.Forms.Panel
    Friend WithEvents MainSplitter As System.Windows.Forms.Splitter
    Friend WithEvents SidePanel As System.Windows.Forms.Panel
    Friend WithEvents LeftSplitter As System.Windows.Forms.Splitter
    Friend WithEvents RightSplitter As System.Windows.Forms.Splitter
    Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SizeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CommentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TopSplitter As System.Windows.Forms.Splitter
    Friend WithEvents MiddleSplitter As System.Windows.Forms.Splitter
    Friend WithEvents BottomSplitter As System.Windows.Forms.Splitter
    Friend WithEvents InnerSplitter As System.Windows.Forms.Splitter
    Friend WithEvents OuterSplitter As System.Windows.Forms.Splitter
    Friend WithEvents EdgeSplitter As System.Windows.Forms.Splitter
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents FileListView As System.Windows.Forms.ListView
    Friend WithEvents NameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents SizeColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents FolderTree As System.Windows.Forms.TreeView
    Friend WithEvents ItemTree As System.Windows.Forms.TreeView
    Friend WithEvents DetailListView As System.Windows.Forms.ListView
    Friend WithEvents DateColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents TypeColumn As System.Windows.Forms.ColumnHeader
End Class
