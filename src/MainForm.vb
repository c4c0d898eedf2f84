Imports System.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainForm
  Inherits System.Windows.Forms.Form

#Region "フィールド"

  ''' <summary>
  ''' Friend WithEvents lets Handles clauses bind to these fields. Assigning a new control to a
  ''' field detaches the handlers from the old control and attaches them to the new one. A control
  ''' created without going through the field raises no handled events.
  ''' </summary>
  Friend WithEvents _statusStrip1 As System.Windows.Forms.StatusStrip
  ''' <summary>
  ''' Setting a status label's Text inside a long-running handler on the UI thread changes the value
  ''' at once, but the label repaints only when the message loop runs again. A series of updates
  ''' made within one handler therefore shows just the last one.
  ''' </summary>
  Friend WithEvents _statusLabel1 As System.Windows.Forms.ToolStripStatusLabel

  ''' <summary>
  ''' Which entry sits under which menu, and in what order, is set by adding each item to its
  ''' parent's DropDownItems collection. The order of these declarations decides neither the nesting
  ''' nor the order shown.
  ''' </summary>
  Friend WithEvents _menuStrip1 As System.Windows.Forms.MenuStrip
  Friend WithEvents _menuFile As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNewWindow As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuOpenWindow As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuOpen As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSave As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSaveAs As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' Separators are items too: each takes an index in its owner's Items or DropDownItems
  ''' collection, so code that picks menu entries by position must count them. For example, with an
  ''' item, a separator and another item, the second item sits at index 2, not 1.
  ''' </summary>
  Friend WithEvents _separator2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuReset As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNew As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNewTree As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator3 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuQuit As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuTest As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuTest2 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuTest3 As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' An item with sub-items raises DropDownOpening before its list appears. That is the point where
  ''' each child's Enabled or Checked state can be brought up to date with the current data, before
  ''' the user sees the list.
  ''' </summary>
  Friend WithEvents _menuEdit As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuUndo As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuMente As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuRootOpen As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuRootMove As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuRoot As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNewTree1 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSplit As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuWindowTitle As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator4 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuRenewal As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuComposition As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuCompositionF As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSort As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSortNdf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSortIdf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSortIdf0 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator6 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuSortNd As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSortId As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSortId0 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator7 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuSortNf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSortIf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSortIf0 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSortExt As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuConnect As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSCon As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSUnCon As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator8 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuConnectP As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuConnectA As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuUnConnect As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator5 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuStage As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' Sixteen items, suffixed 0 to 9 and then A to F, declared in that order from _menuS0 to
  ''' _menuSF. Nothing in the type ties them together; any link between an item and its suffix has
  ''' to be made by the code that uses them.
  ''' </summary>
  Friend WithEvents _menuS0 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS1 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS2 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS3 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS4 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS5 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS6 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS7 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS8 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuS9 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSA As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSB As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSC As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSD As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSE As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSF As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSetIcon As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuResetIe As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator9 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuFullCopy As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuCopyWindow As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSimpleCopy As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuPaste As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuAppend As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDeleteFolder As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuFileUp As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuFileDown As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDeleteFile As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDeleteFiles As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDeleteAllFiles As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDeleteNonSelected As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' A ToolStripMenuItem whose Enabled is False raises no Click when the user picks it, so its
  ''' handler is not reached while the item is disabled.
  ''' </summary>
  Friend WithEvents _menuSearchRoot As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuExecute As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuParentOpen As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNoteOpen As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuProperties As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuFolderExists As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuResetExists As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _fileExistMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator12 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuPathOverwrite As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuGetFullPath As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuGetPath As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNotGetFullPath As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNotGetPath As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuOtherGetFullPath As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuPathAppend As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuGetFullPathA As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuGetPathA As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNotGetFullPathA As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNotGetPathA As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuOtherGetFullPathA As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuPathOptional As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' These twelve items are declared as three sets of four that share the suffixes CrLf, Comma,
  ''' Space and Tab. ToolStripMenuItem has no built-in radio grouping: CheckOnClick toggles only the
  ''' item clicked. If one choice per set is wanted, clearing the other three items is work for the
  ''' Click handlers.
  ''' </summary>
  Friend WithEvents _menuNoneCrLf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNoneComma As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNoneSpace As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuNoneTab As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator15 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuDoubleCrLf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDoubleComma As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDoubleSpace As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDoubleTab As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator16 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuSingleCrLf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSingleComma As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSingleSpace As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSingleTab As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator13 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuParentFolder As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJump As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJ1 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJ2 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJ3 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJumpT As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separatorTsp18 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuJumpReturn As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJumpGo As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJumpPush As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJumpReset As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator19 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuJumpCopy As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJumpLabel As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuJumpSet As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator14 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuSearch As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSearchList As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSearchTop As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSearchNext As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSearchPrev As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator17 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuExtract As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuExtractShort As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuExtractLong As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuExpand As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDetail As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSetTextBox1 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSetTextBox2 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuBoxExchange As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator20 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents _menuResistFf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDeleteExpand As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator21 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents _menuInputTab As System.Windows.Forms.ToolStripMenuItem ' タブ
  Friend WithEvents _menuTp As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuOne As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents _menuSetManual As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuReShow As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuArrangeNode As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator22 As System.Windows.Forms.ToolStripSeparator

  Friend WithEvents _menuNextPage As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuPrevPage As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents _menuTwoNode As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuTwoItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator23 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuCopyTreeView2 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuCopyTreeView3 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuLink2 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuLink3 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuTwoPaneReset As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuThreePaneReset As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator24 As System.Windows.Forms.ToolStripSeparator

  ' 分割機能
  Friend WithEvents _menuPart As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuPart4 As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuPartVerticalBoth As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator26 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuPartVerticalFolder As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuPartHorizontalFolder As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator27 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuPartVerticalFile As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuPartHorizontalFile As System.Windows.Forms.ToolStripMenuItem

  ' ウィンドウマネジメント メニュー
  Friend WithEvents _menuWindowManage As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator25 As System.Windows.Forms.ToolStripSeparator
  ' Help選択
  Friend WithEvents _menuHelpRoot As System.Windows.Forms.ToolStripMenuItem '「Help」ToolStripMenu
  Friend WithEvents _menuHelp As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuVersion As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuTCancel As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _panel As System.Windows.Forms.Panel
  ''' <summary>
  ''' A ToolStripContainer holds tool strips in its Top, Bottom, Left and Right panels around a
  ''' ContentPanel. A strip in an edge panel can be dragged to another row or another edge at run
  ''' time, so its Location and row are not fixed once the form is shown.
  ''' </summary>
  Friend WithEvents _toolStripContainer1 As System.Windows.Forms.ToolStripContainer

  ''' <summary>
  ''' With the default CanOverflow and Overflow settings, buttons that do not fit the strip's width
  ''' move to an overflow drop-down. Such a button can still be reached and clicked, but it is not
  ''' visible on the bar itself.
  ''' </summary>
  Friend WithEvents _toolStrip2 As ToolStrip
  Friend WithEvents _buttonSrc As ToolStripButton  '検索
  Friend WithEvents _buttonSrcNext As ToolStripButton  '次を検索
  Friend WithEvents _buttonSrcPrev As ToolStripButton  '前を検索
  Friend WithEvents _buttonAr As ToolStripButton
  Friend WithEvents _buttonFp As ToolStripButton
  Friend WithEvents _buttonFp2 As ToolStripButton
  Friend WithEvents _buttonP As ToolStripButton
  Friend WithEvents _buttonP2 As ToolStripButton
  Friend WithEvents _buttonWPy As ToolStripButton
  Friend WithEvents _button2Py As ToolStripButton
  Friend WithEvents _button3Py As ToolStripButton
  Friend WithEvents _button1Jp As ToolStripButton
  Friend WithEvents _button2Jp As ToolStripButton
  Friend WithEvents _button3Jp As ToolStripButton
  Friend WithEvents _buttonJb As ToolStripButton
  Friend WithEvents _buttonJg As ToolStripButton
  Friend WithEvents _buttonJp As ToolStripButton
  Friend WithEvents _buttonExe As ToolStripButton

  Friend WithEvents _toolStrip1 As ToolStrip 'メインツールバー
  ''' <summary>
  ''' When a ToolStripButton has CheckOnClick set, it flips Checked before raising Click. A handler
  ''' that reads Checked therefore sees the state after the toggle, not the state before.
  ''' </summary>
  Friend WithEvents _buttonNew As ToolStripButton
  Friend WithEvents _buttonOpen As ToolStripButton
  Friend WithEvents _buttonSave As ToolStripButton
  Friend WithEvents _separatorA As ToolStripSeparator

  Friend WithEvents _buttonDir As ToolStripButton
  Friend WithEvents _buttonFile As ToolStripButton
  Friend WithEvents _buttonTr As ToolStripButton
  Friend WithEvents _buttonFolders As ToolStripButton
  Friend WithEvents _buttonFiles As ToolStripButton
  Friend WithEvents _buttonUpDown As ToolStripButton
  ''' <summary>
  ''' A split button raises ButtonClick for its button part and opens its drop-down from the arrow.
  ''' Logic meant only for the button part belongs in a ButtonClick handler.
  ''' </summary>
  Friend WithEvents _splitButtonSg As ToolStripSplitButton

  ''' <summary>
  ''' Another sixteen items with the same 0 to F suffixes as the _menuS set. The two sets are
  ''' separate objects, so checking or disabling an item in one set leaves the item with the same
  ''' suffix in the other set unchanged.
  ''' </summary>
  Friend WithEvents _menuT0 As ToolStripMenuItem
  Friend WithEvents _menuT1 As ToolStripMenuItem
  Friend WithEvents _menuT2 As ToolStripMenuItem
  Friend WithEvents _menuT3 As ToolStripMenuItem
  Friend WithEvents _menuT4 As ToolStripMenuItem
  Friend WithEvents _menuT5 As ToolStripMenuItem
  Friend WithEvents _menuT6 As ToolStripMenuItem
  Friend WithEvents _menuT7 As ToolStripMenuItem
  Friend WithEvents _menuT8 As ToolStripMenuItem
  Friend WithEvents _menuT9 As ToolStripMenuItem
  Friend WithEvents _menuTA As ToolStripMenuItem
  Friend WithEvents _menuTB As ToolStripMenuItem
  Friend WithEvents _menuTC As ToolStripMenuItem
  Friend WithEvents _menuTD As ToolStripMenuItem
  Friend WithEvents _menuTE As ToolStripMenuItem
  Friend WithEvents _menuTF As ToolStripMenuItem

  Friend WithEvents _separator1 As ToolStripSeparator

  Friend WithEvents _buttonPr As ToolStripButton ' Property
  Friend WithEvents _buttonDetail As ToolStripButton 'Smpl/Detail

  Friend WithEvents _button4Sp As ToolStripButton '4分割
  Friend WithEvents _button2DSp As ToolStripButton '2段分割
  Friend WithEvents _button2FSp As ToolStripButton '2分割（フォルダ・ファイル)
  Friend WithEvents _buttonWMn As ToolStripButton ' Window Management

  ''' <summary>
  ''' Controls on a TabPage that has never been shown may not have window handles yet, and reading
  ''' Handle forces their creation.
  ''' </summary>
  Friend WithEvents _tabControl1 As System.Windows.Forms.TabControl
  ''' <summary>
  ''' Controls on a TabPage are hidden, not removed, while another page is selected. Their text,
  ''' selection and scroll position stay as they were when the user switches back.
  ''' </summary>
  Friend WithEvents _tabPage1 As System.Windows.Forms.TabPage
  Friend WithEvents _pan1 As System.Windows.Forms.Panel
  Friend WithEvents _panel1 As System.Windows.Forms.Panel

  Friend WithEvents _tabPage2 As System.Windows.Forms.TabPage
  Friend WithEvents _pan2 As System.Windows.Forms.Panel
  Friend WithEvents _panel2 As System.Windows.Forms.Panel

  Friend WithEvents _tabPage3 As System.Windows.Forms.TabPage
  Friend WithEvents _pan3 As System.Windows.Forms.Panel
  Friend WithEvents _splitter3 As System.Windows.Forms.Splitter
  Friend WithEvents _panel3 As System.Windows.Forms.Panel

  ''' <summary>
  ''' A Splitter resizes the control docked just before it in z-order, so the order in which each
  ''' splitter and its pane are added to their container decides which pane it moves.
  ''' </summary>
  Friend WithEvents _splitter1 As System.Windows.Forms.Splitter
  Friend WithEvents _splitter2 As System.Windows.Forms.Splitter

  ''' <summary>
  ''' A TextBox raises TextChanged on every change to Text, including assignments made from code.
  ''' Handlers written for user edits therefore also run when the program fills or clears the box,
  ''' unless they check some flag first.
  ''' </summary>
  Friend WithEvents _textBox12 As System.Windows.Forms.TextBox
  Friend WithEvents _textBox22 As System.Windows.Forms.TextBox
  Friend WithEvents _textBox21 As System.Windows.Forms.TextBox
  Friend WithEvents _textBox31 As System.Windows.Forms.TextBox
  Friend WithEvents _textBox32 As System.Windows.Forms.TextBox

  ''' <summary>
  ''' The same z-order rule holds for these six. A splitter's Dock side has to match the pane it
  ''' sits against, or dragging it resizes the wrong neighbour.
  ''' </summary>
  Friend WithEvents _splitter11 As Splitter
  Friend WithEvents _splitter21 As Splitter
  Friend WithEvents _splitter31 As Splitter
  Friend WithEvents _splitter12 As Splitter
  Friend WithEvents _splitter22 As Splitter
  Friend WithEvents _splitter32 As Splitter

  ''' <summary>
  ''' Tree and list items pick their images from an ImageList by index or key, so inserting or
  ''' removing an image shifts every later index.
  ''' </summary>
  Friend WithEvents _imageList1 As System.Windows.Forms.ImageList
  ''' <summary>
  ''' ColumnHeader objects show only when the ListView's View is Details. The first column shows
  ''' each item's Text, and every later column shows the SubItem at the same position. For example,
  ''' the second header displays SubItems(1).
  ''' </summary>
  Friend WithEvents _listView1 As System.Windows.Forms.ListView
  Friend WithEvents _columnHeader11 As System.Windows.Forms.ColumnHeader
  Friend WithEvents _columnHeader12 As System.Windows.Forms.ColumnHeader

  ''' <summary>
  ''' Setting SelectedNode from code raises BeforeSelect and AfterSelect just as a click does. In
  ''' that case the event's Action is TreeViewAction.Unknown rather than ByMouse or ByKeyboard,
  ''' which is how a handler can tell the two apart.
  ''' </summary>
  Friend WithEvents _treeView2 As System.Windows.Forms.TreeView
  Friend WithEvents _treeView3 As System.Windows.Forms.TreeView
  Friend WithEvents _listView2 As System.Windows.Forms.ListView
  Friend WithEvents _columnHeader21 As System.Windows.Forms.ColumnHeader
  Friend WithEvents _columnHeader22 As System.Windows.Forms.ColumnHeader

  Friend WithEvents _listView3 As System.Windows.Forms.ListView
  Friend WithEvents _columnHeader31 As System.Windows.Forms.ColumnHeader
  Friend WithEvents _columnHeader32 As System.Windows.Forms.ColumnHeader

  ''' <summary>
  ''' ShowDialog returns DialogResult.OK only when the user confirms a choice; Cancel leaves
  ''' FileName as it was. FileName and InitialDirectory keep their values between showings of the
  ''' same dialog object, so a second showing starts from the previous choice.
  ''' </summary>
  Friend WithEvents _openFileDialog1 As System.Windows.Forms.OpenFileDialog
  Friend WithEvents _openFileDialog2 As System.Windows.Forms.OpenFileDialog

  ''' <summary>
  ''' A ContextMenuStrip opened with Show returns at once, without waiting for the user. The chosen
  ''' item's Click runs later, so code placed after the Show call cannot read which entry was
  ''' picked.
  ''' </summary>
  Friend WithEvents _contextMenuStrip1 As ContextMenuStrip 'Drop用
  Friend WithEvents _menuDropFf As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDropFolder As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDropFile As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents _menuDropFfB As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDropFolderB As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDropFileB As System.Windows.Forms.ToolStripMenuItem
  ' Drop：その他
  Friend WithEvents _menuDropOpen As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDropNew As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDropMerge As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuDropCopy As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuCancel As System.Windows.Forms.ToolStripMenuItem ' キャンセル
  ''' <summary>
  ''' FontDialog.Font hands back a Font object, and a Font's size and style cannot be changed after
  ''' it is created. Applying different settings to a control means assigning it a new Font.
  ''' </summary>
  Friend WithEvents _fontDialog1 As FontDialog

  ''' <summary>
  ''' By default SaveFileDialog asks before overwriting an existing file (OverwritePrompt). On OK,
  ''' FileName holds the full path the user accepted, whether or not that file exists yet.
  ''' </summary>
  Friend WithEvents _saveFileDialog1 As SaveFileDialog
  Friend WithEvents _contextMenuTree As ContextMenuStrip 'Tree右Click ContextMenu
  Friend WithEvents _contextMenuList As ContextMenuStrip ' List右Click ContextMenu
  Friend WithEvents _treeView1 As System.Windows.Forms.TreeView
  Friend WithEvents _textBox11 As System.Windows.Forms.TextBox
  Friend WithEvents _menuBar As ToolStripMenuItem
  Friend WithEvents _menuSetBar1 As ToolStripMenuItem
  Friend WithEvents _menuSetBar2 As ToolStripMenuItem
  Friend WithEvents _menuSetSort As ToolStripMenuItem

  Friend WithEvents _menuMax As ToolStripMenuItem
  Friend WithEvents _menuClick As ToolStripMenuItem
  Friend WithEvents _menuAll As ToolStripMenuItem
  Friend WithEvents _menuNClick As ToolStripMenuItem ' 通常Click
  Friend WithEvents _menuIClick As ToolStripMenuItem
  Friend WithEvents _menuTClick As ToolStripMenuItem
  Friend WithEvents _menuCReset As ToolStripMenuItem
  Friend WithEvents _separator28 As ToolStripSeparator

  Friend WithEvents _statusLabelOne As ToolStripStatusLabel
  Friend WithEvents _menuOff As ToolStripMenuItem
  Friend WithEvents _menuCommandTreeListView As ToolStripMenuItem ' Treeview優先
  Friend WithEvents _menuCommandPage As ToolStripMenuItem ' Page優先

  Friend WithEvents _menuW1 As ToolStripMenuItem
  Friend WithEvents _menuW2 As ToolStripMenuItem
  Friend WithEvents _menuG1 As ToolStripMenuItem
  Friend WithEvents _menuG2 As ToolStripMenuItem
  Friend WithEvents _menuG3 As ToolStripMenuItem
  Friend WithEvents _menuG4 As ToolStripMenuItem
  Friend WithEvents _menuP1 As ToolStripMenuItem
  Friend WithEvents _menuP2 As ToolStripMenuItem
  Friend WithEvents _menuP3 As ToolStripMenuItem
  Friend WithEvents _menuF As ToolStripMenuItem
  ''' <summary>
  ''' The G items are declared out of order: G1 to G4 come first, then the P and F items, then G5 to
  ''' G9, and G0 last. Only the order in which they are added to their parent's collection decides
  ''' how they appear on screen.
  ''' </summary>
  Friend WithEvents _menuG5 As ToolStripMenuItem
  Friend WithEvents _menuG6 As ToolStripMenuItem
  Friend WithEvents _menuG7 As ToolStripMenuItem
  Friend WithEvents _menuG8 As ToolStripMenuItem
  Friend WithEvents _menuG9 As ToolStripMenuItem
  Friend WithEvents _menuG0 As ToolStripMenuItem

  Friend WithEvents _menuRecent As ToolStripMenuItem
  Friend WithEvents _separator18 As ToolStripSeparator
  Friend WithEvents _menuXtl As ToolStripMenuItem
  Friend WithEvents _menuCopyPaste As ToolStripMenuItem

  ' 遷移：TreeList　編集
  Friend WithEvents _menuInsert As ToolStripMenuItem ' 挿入
  Friend WithEvents _menuAddImage As ToolStripMenuItem

  Friend WithEvents _menuInsertImage As ToolStripMenuItem

  Friend WithEvents _menuRename As ToolStripMenuItem
  Friend WithEvents _menuAddDirectory As ToolStripMenuItem
  Friend WithEvents _menuAddFile As ToolStripMenuItem

  Friend WithEvents _menuAppendNode As ToolStripMenuItem
  Friend WithEvents _menuExpandMax As ToolStripMenuItem

  Friend WithEvents _toolStrip3 As ToolStrip
  Friend WithEvents _buttonExpand As ToolStripButton

  Friend WithEvents _menuSetBar3 As ToolStripMenuItem

  Friend WithEvents _buttonAppend As ToolStripButton
  Friend WithEvents _buttonAppendFolder As ToolStripButton
  Friend WithEvents _buttonAppendFile As ToolStripButton
  Friend WithEvents _buttonInsert As ToolStripButton
  Friend WithEvents _buttonAppendNode As ToolStripButton
  Friend WithEvents _buttonMoveUp As ToolStripButton
  Friend WithEvents _buttonMoveDown As ToolStripButton
  Friend WithEvents _buttonRename As ToolStripButton
  Friend WithEvents _buttonDelete As ToolStripButton

  Friend WithEvents _menuBReset As ToolStripMenuItem
  Friend WithEvents _menuBTop As ToolStripMenuItem
  Friend WithEvents _menuNextNExpand As ToolStripMenuItem
  Friend WithEvents _menuNextIExpand As ToolStripMenuItem
  Friend WithEvents _separator29 As ToolStripSeparator
  Friend WithEvents _menuPartTreeView As ToolStripMenuItem
  Friend WithEvents _menuPartListView As ToolStripMenuItem
  Friend WithEvents _menuPrevNExpand As ToolStripMenuItem
  Friend WithEvents _menuPrevIExpand As ToolStripMenuItem
  ''' <summary>
  ''' System.Windows.Forms.ToolStripButton and the unqualified ToolStripButton used above name the
  ''' same type. Spelling it out in full changes nothing about the field.
  ''' </summary>
  Friend WithEvents _buttonXtl1 As System.Windows.Forms.ToolStripButton
  Friend WithEvents _separator30 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuCopyExpand As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _menuSaveExpand As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents _separator31 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents _menuImport As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents _menuExport As System.Windows.Forms.ToolStripMenuItem

  ' マルチウィンドウ用
  Public Const CaptionText As String = "WinSelectArranger" 'WindowClassName( 必ず初期化時のNameに合わせる)

  ''' <summary>
  ''' Field initializers such as these two run while the form is being constructed, before any
  ''' constructor statement that follows the base-class call. Both images are therefore already
  ''' assigned when the constructor body continues.
  ''' </summary>
  Private _backgroundImage As Image = Global.Resources.ImageResources.UnDo
  Private _overlayImage As Image = Global.Resources.ImageResources.UnDoX
  Public ReloadFlag As Integer
  ''' <summary>
  ''' Size is a value type, so both fields start at Width 0 and Height 0, never Nothing. Like the
  ''' zero Point fields, a zero size cannot by itself mark "not measured yet".
  ''' </summary>
  Private _expandedSize As Size
  Private _collapsedSize As Size

  ''' <summary>
  ''' Six items, numbered 403 to 453 in steps of 10.
  ''' </summary>
  Friend WithEvents MenuItem403 As ToolStripMenuItem
  Friend WithEvents MenuItem413 As ToolStripMenuItem
  Friend WithEvents MenuItem423 As ToolStripMenuItem
  Friend WithEvents MenuItem433 As ToolStripMenuItem
  Friend WithEvents MenuItem443 As ToolStripMenuItem
  Friend WithEvents MenuItem453 As ToolStripMenuItem

  ''' <summary>
  ''' Integer state fields start at 0 until assigned, so 0 is the starting value of every flag, mode
  ''' and counter below.
  ''' </summary>
  Private _pendingIndexA As Integer
  ''' <summary>
  ''' An Integer counter that starts at 0 and is stepped by 1 reaches Integer.MaxValue, 2147483647,
  ''' after that many steps. One more addition raises OverflowException unless integer overflow
  ''' checks are turned off for the project.
  ''' </summary>
  Private _logSequence As Integer
  Private _pane0Mode As Integer
  Private _pane1Mode As Integer
  Private _pane2Mode As Integer

  ' Drag & Dropフィールド
  Private Const DragClipKey As String = "clipDgDp001" ' DragDrop

  Private _dragActive As Integer
  Private _dragStartY As Integer
  Private _dropTargetIndex As Integer
  Private _currentPage As Integer
  ''' <summary>
  ''' String fields start as Nothing. Len() and comparison with "" treat Nothing as empty, but
  ''' .Length or any other member call on it throws.
  ''' </summary>
  Private _commandLineData As String
  ''' <summary>
  ''' This Integer is a separate field from the string above. Nothing ties it to
  ''' Len(_commandLineData), so the two agree only if every assignment to one also updates the
  ''' other.
  ''' </summary>
  Private _commandLineDataSize As Integer
  Private _sourceLevel As Integer
  Private _selectedPath As String
  Private ParentFolderPath As String
  ''' <summary>
  ''' Arrays declared without bounds stay Nothing until ReDim or assignment. UBound or Length on
  ''' them throws before then, so check for Nothing before first use.
  ''' </summary>
  Private _folderNames() As String
  Private _fileNames() As String
  ''' <summary>
  ''' These flags are Integer, not Boolean. Converting True to Integer gives -1, not 1. A flag
  ''' filled from a Boolean holds -1, so testing it with "= 1" fails where a test for nonzero
  ''' succeeds.
  ''' </summary>
  Private IsFileSelected As Integer
  Private IsFolderSelected As Integer
  Private IsBuildingNode As Integer
  Private _matchDepth As Integer
  Private _matchIndex As Integer
  Private MergeMode As Integer
  ''' <summary>
  ''' Point is a value type, so this starts at 0,0 rather than Nothing. Because 0,0 is also a real
  ''' position, it cannot mark "no position yet".
  ''' </summary>
  Private _lastCursorPosition As Point
  ''' <summary>
  ''' The Nothing rule for arrays without bounds holds here too. The count and index are separate
  ''' Integers, and ReDim takes an upper bound: ReDim _clipboardLines(4) makes five entries, so a
  ''' count of entries and UBound differ by one.
  ''' </summary>
  Private _clipboardLines() As String
  Private _clipboardCount As Integer
  Private _clipboardIndex As Integer
  ''' <summary>
  ''' _displayMode and DisplayMode are two different fields, and so are _viewMode and ViewMode. VB
  ''' names ignore case, but the leading underscore makes them different identifiers, so writing one
  ''' never changes the other.
  ''' </summary>
  Private _displayMode As Integer
  Private _selectedNodeIndex As Integer
  Private _closeAction As Integer
  Private _viewMode As Integer
  Private _detailPaneFlag As Integer
  ''' <summary>
  ''' As New creates each object when the form is constructed, so these three fields hold an
  ''' instance from the start rather than Nothing. Each form gets its own instances.
  ''' </summary>
  Public FirstPaneSettings As New PaneLayout
  Public ListSplit As New PaneLayout
  Public TextSplit As New PaneLayout
  ''' <summary>
  ''' Declared without New, so this field stays Nothing until something assigns a form to it. A form
  ''' shown with Show and then closed is disposed, but this field still refers to it. A non-Nothing
  ''' value does not prove the window is open; IsDisposed tells.
  ''' </summary>
  Public ArrangerWindow As WindowManagerForm
  Private _mapFileCount As Integer
  Private _expandFlags As Integer
  Public RootPath As String
  Private LastRootPath As String
  Public ViewMode As Integer
  Public EditState As Integer
  Public DisplayMode As Integer
  Private _originalText As String
  ''' <summary>
  ''' The (2) is an upper bound, so this array and each array declared below with (2) holds three
  ''' elements, indexed 0 to 2, all starting at 0.
  ''' </summary>
  Private _currentOffsets(2) As Integer
  Private _dirMapIndices(2) As Integer
  Public LayoutMode As Integer
  Private PendingItemIndex As Integer
  Private _layoutRow As Integer
  Private _layoutColumn As Integer
  Private _layoutDepth As Integer

  ''' <summary>
  ''' Const values are fixed when the code is compiled. Each of the three keys is a distinct
  ''' literal, so code looking up one key can never match an entry stored under another.
  ''' </summary>
  Private Const FileMapKey As String = "mappF001"
  Private Const DirMapKey As String = "mappD001"
  Private Const ClipKey As String = "clipD001"

  ''' <summary>
  ''' DefaultOffset is 0, the same value every Integer field starts with. A field still at its
  ''' starting value cannot be told apart from one set to this default.
  ''' </summary>
  Private Const DefaultDepthLimit As Integer = 3
  Private Const DefaultRowLimit As Integer = 20
  Private Const DefaultColumnLimit As Integer = 10
  Private Const DefaultPadding As Integer = 4
  Private Const DefaultOffset As Integer = 0

  ''' <summary>
  ''' The per-page history and index arrays: three pages, two history entries per page, and 20
  ''' slots of a name and four integers for each page.
  ''' </summary>
  Private _historyA(5) As Integer
  ''' <summary>
  ''' Upper bound 239 gives 240 elements, indexed 0 to 239: 3 pages × 20 slots × 4 integers.
  ''' </summary>
  Private _cellValues(239) As Integer
  ''' <summary>
  ''' Upper bound 59 gives 60 names: 3 pages × 20 slots, one name per slot.
  ''' </summary>
  Private _historyNames(59) As String
  ''' <summary>
  ''' Three elements each, indexed 0 to 2, like the other arrays declared with (2).
  ''' </summary>
  Private _confirmedIndexes(2) As Integer
  Private _currentIndexes(2) As Integer
  Private _bookmarkIndices(2) As Integer
  Private _tabFlags(2) As Integer
  Private _activeControlName As String
  Private _currentOffset As Integer
  Private _globalFlags As Integer
  Private _pathName As String
  Private _itemCounts(2) As Integer
  Private _internalUpdate As Integer
  Private _focusRequest As Integer
  Private _confirmState As Integer
  Private _deferredTab As Integer
  Private _changedFlag As Integer
  ''' <summary>
  ''' Upper bound 5 gives six elements, the same count as _historyA.
  ''' </summary>
  Private _pathFlags(5) As Integer

  ''' <summary>
  ''' These seven menus are Private and declared without WithEvents. Handles clauses cannot bind to
  ''' them, so any event wiring must be done with AddHandler. Each field also stays Nothing until a
  ''' ContextMenuStrip is created and assigned to it.
  ''' </summary>
  Private _contextMenuA As ContextMenuStrip
  Private _arrangeMenu As ContextMenuStrip
  Private _contextMenuC As ContextMenuStrip
  Private _contextMenuD As ContextMenuStrip
  Private _contextMenuE As ContextMenuStrip
  Private _contextMenuF As ContextMenuStrip
  Private _contextMenuG As ContextMenuStrip

  Private _contextPointX As Integer
  Private _contextPointY As Integer
  Private _clickKind As Integer
  Private _pendingAction As Integer
  ''' <summary>
  ''' A reference field with no initializer, so it is Nothing until an item is assigned. Member
  ''' access on it before then throws.
  ''' </summary>
  Public ActiveItem As System.Windows.Forms.ToolStripItem
  ''' <summary>
  ''' Unlike the Integer fields that start at 0, this one starts at -1, a value no zero-based
  ''' collection index can take. So it can stand for "no item" without clashing with the first item
  ''' at index 0.
  ''' </summary>
  Public ActiveItemIndex As Integer = -1
  Private SubstitutionEnabled As Integer
  Private _hoverLevel As Integer
  Public DragState As Integer
  Public DropState As Integer
  Private _lastTreeIndex As Integer
  Private _listClickState As Integer
  Private _listClickCount As Integer
  Private _insertMode As Integer
  Private _lastTreeNodeTag As Integer
  Private _pendingDropAction As Integer
  Private _clickState As Integer
  Private _dragMode As Integer
  ''' <summary>
  ''' Also a value type starting at 0,0, with the same limit as the cursor position above.
  ''' </summary>
  Private _mouseDownLocation As System.Drawing.Point

  ' 計測用：clock
  Private _clickTimer As New System.Diagnostics.Stopwatch

  ''' <summary>
  ''' Both start at 0, so a comparison such as _busyCount &lt; _busyLimit is False until _busyLimit
  ''' is given a positive value, and _busyCount &gt;= _busyLimit is True from the start.
  ''' </summary>
  Private _busyCount As Integer
  Private _busyLimit As Integer

  ''' <summary>
  ''' One ToolTip object can hold a separate tip text for each control through SetToolTip. Setting a
  ''' control's tip again replaces its earlier text rather than adding a second tip.
  ''' </summary>
  Private _overflowToolTip As New ToolTip
  Private _tipIndex As Integer
  Private _currentLine As String
  Private _currentBody As String
  ''' <summary>
  ''' VB's Mid counts from 1, while String.Substring counts from 0. This field starts at 0, which
  ''' Substring accepts as the first character, but Mid(text, 0) throws ArgumentException.
  ''' </summary>
  Private _readPosition As Integer
  Private _nextLevelOffset As Integer
  Private _parseState As Integer
  Private _lastError As String
  Private _hasImageCode As Integer
  Private _imageCode As Integer
  Private _importSource As Integer
  ''' <summary>
  ''' The doubled quote inside a VB string literal stands for one quote character. The string
  ''' therefore holds nine characters, not ten.
  ''' </summary>
  Private _configName As String = "\/:*?""<>|"
  ''' <summary>
  ''' Five characters, then the ChrW value, then three more, for nine in all. That is the same
  ''' length as the string above, with the ChrW value at index 5, where the quote sits in that
  ''' string. So an index found in one string is also a valid index into the other.
  ''' </summary>
  Private _configPath As String = "￥／：＊？" & ChrW(&HFF02) & "＜＞｜"

  ''' <summary>
  ''' Enumerable.Range(0, 32) yields 0 through 31, so the array starts with 32 characters made by
  ''' ChrW from those codes. Concat then appends the nine characters of the string literal, since a
  ''' String enumerates as Char values, for 41 characters in all. The Char array can be passed
  ''' straight to String.IndexOfAny.
  ''' </summary>
  Private _invalidChars() As Char = Enumerable.Range(0, 32).Select(Function(c) ChrW(c)).Concat("\/:*?""<>|").ToArray()
  ''' <summary>
  ''' The same 32 characters, codes 0 through 31, without the nine appended above.
  ''' </summary>
  Private _illegalChars() As Char = Enumerable.Range(0, 32).Select(Function(c) ChrW(c)).ToArray()
  ' ExtractTitle stops renaming duplicate titles at a level once more unique titles than this
  ' have been read in a row; 0 stopped it after the first one.
  Private _duplicateCheckLimit As Integer = Integer.MaxValue

  ''' <summary>
  ''' Like the context menus above, these dialog fields are Private and lack WithEvents, so Handles
  ''' cannot bind to them. They are also Nothing until a dialog is created and assigned.
  ''' </summary>
  Private _fileDialog As OpenFileDialog
  Private _numberingStyle As Integer
  Private _saveDialog As SaveFileDialog

  ''' <summary>
  ''' VB strings do not treat backslash as an escape, so each \ here is one separator in a subkey
  ''' path. That path is relative to whichever root key opens it.
  ''' </summary>
  Private Const RegistryKeyPath As String = "SOFTWARE\MyProject\?"
  Private _copyDepth As Integer
  ''' <summary>
  ''' Forms.Timer raises Tick on the UI thread through the message loop, so Tick handlers may touch
  ''' controls directly, but a long handler freezes the window. Interval must be positive; setting
  ''' it to 0 throws.
  ''' </summary>
  Public RefreshTimer As System.Windows.Forms.Timer

  ''' <summary>
  ''' Both start at 0 and are separate from RefreshTimer's Interval. A limit left at 0 gives a count
  ''' starting at 0 nothing to count up to.
  ''' </summary>
  Public RefreshCount As Integer
  Public RefreshLimit As Integer

  ''' <summary>
  ''' Until assigned, this field is Nothing. The &amp; operator treats Nothing as an empty string,
  ''' so _copiedUrls &amp; "x" gives "x". A member call such as _copiedUrls.Split on Nothing throws.
  ''' </summary>
  Private _copiedUrls As String
  Private _keyIndex As Integer
  ''' <summary>
  ''' StringBuilder resolves through the System.Text import at the top of the file.
  ''' </summary>
  Private _childTextBuffer As StringBuilder

#End Region

#Region "ImeModeOff"
  ' ImeOff
  Private Declare Function ImmGetContext Lib "imm32.dll" (ByVal hWnd As IntPtr) As IntPtr
  ''' <summary>
  ''' ImmGetContext returns zero when the window has no input context, and the calls below need a
  ''' nonzero hIMC. ImmGetOpenStatus returns nonzero while the IME is open.
  ''' </summary>
  Private Declare Function ImmGetOpenStatus Lib "imm32.dll" (ByVal hIMC As IntPtr) As Integer
  ''' <summary>
  ''' Every context that ImmGetContext returns is given back here.
  ''' </summary>
  Private Declare Function ImmReleaseContext Lib "imm32.dll" (ByVal hWnd As IntPtr, ByVal hIMC As IntPtr) As Integer
  ''' <summary>
  ''' Passing fOpen = 0 closes the IME; the return value is nonzero on success. DLL names are
  ''' matched case-insensitively, so "imm32.dll" and "Imm32.dll" load the same module.
  ''' </summary>
  Private Declare Function ImmSetOpenStatus Lib "Imm32.dll" (ByVal hIMC As IntPtr, ByVal fOpen As Integer) As Integer
#End Region

End Class
