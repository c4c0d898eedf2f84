Imports System.IO
Imports System.Reflection

''' <summary>
''' Text pages, format, description boxes, split layout, bars, window manager and the tab-strip
''' menu, run through their menus.
''' </summary>
Public Class ViewJobsTests

    Private Const Fixed As String = "1:ページ|2:ページ|3:ページ|"

    Private Shared Function Titles(ByVal form As MainForm) As String
        Return String.Join("|", form.MainTabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
    End Function

    ''' <summary>Refreshes menu states as the idle handler does, opens the item's menus, clicks it.</summary>
    Private Shared Sub Run(ByVal item As ToolStripMenuItem)
        Dim chain As New List(Of ToolStripMenuItem)
        Dim owner As ToolStripItem = item.OwnerItem
        Do While TypeOf owner Is ToolStripMenuItem
            chain.Insert(0, CType(owner, ToolStripMenuItem)) : owner = owner.OwnerItem
        Loop
        Utilities.Workspace.UpdateToolbarState()
        chain.ForEach(Sub(m)
                          m.ShowDropDown() : Pump()
                      End Sub)
        item.PerformClick() : Pump()
        chain.ForEach(Sub(m) m.HideDropDown())
        Pump()
    End Sub

    ''' <summary>Answers the first dialog whose type name holds kind (Mono's MessageBoxForm).</summary>
    Private Shared Sub AnswerDialog(ByVal job As Action, ByVal act As Action(Of Form), Optional ByVal kind As String = "")
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If Not TypeOf f Is MainForm AndAlso f.Visible AndAlso f.GetType().Name.Contains(kind) Then
                        timer.Stop() : act(f) : Exit For
                    End If
                Next
            End Sub
        timer.Start() : job() : timer.Dispose() : Pump()
    End Sub

    Private Shared Sub Confirm(ByVal job As Action)
        AnswerDialog(job, Sub(f) f.DialogResult = DialogResult.OK, "MessageBox")
    End Sub

    Private Shared Sub Titled(ByVal job As Action, ByVal title As String)
        Answer(Of PageTitleForm)(job, Sub(d)
                                          d.TitleTextBox.Text = title : d.DialogResult = DialogResult.OK
                                      End Sub)
    End Sub

    ''' <summary>Picks a size in Mono's font dialog and presses OK.</summary>
    Private Shared Sub PickFontSize(ByVal job As Action, ByVal size As String)
        AnswerDialog(job, Sub(f)
                              f.Controls.OfType(Of ListBox)().First(Function(l) l.Items.Contains(size)).SelectedItem = size
                              f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                          End Sub)
    End Sub

    ''' <summary>Builds root{sub2, sub1{b.txt}, a.txt} through 閉じてツリーの新規作成 and selects the root.</summary>
    Private Shared Function MakeTree(ByVal form As MainForm) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "vj" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Path.Combine(root, "sub2"))
        Directory.CreateDirectory(Path.Combine(root, "sub1"))
        File.WriteAllText(Path.Combine(root, "a.txt"), "a")
        File.WriteAllText(Path.Combine(root, "sub1", "b.txt"), "b")
        Answer(Of NewTreeForm)(Sub() form.PrintPreviewItem.PerformClick(),
                               Sub(d)
                                   d.PathTextBox.Text = root : d.FolderAndFileOption.Checked = True
                                   Confirm(Sub() d.CreateButton.PerformClick())
                               End Sub)
        WaitForWorker()
        form.FolderTree2.Focus() : form.FolderTree2.SelectedNode = form.FolderTree2.Nodes(0) : Pump()
        Return root
    End Function

    Private Shared Sub SelectItem(ByVal form As MainForm, ByVal index As Integer)
        form.FileListView.Focus() : form.FileListView.SelectedItems.Clear()
        form.FileListView.Items(index).Selected = True : Pump()
    End Sub

    ''' <summary>Focuses the box, lets the idle handler serve pending focus requests, then types.</summary>
    Private Shared Sub TypeInto(ByVal box As TextBox, ByVal text As String)
        box.Focus() : Pump() : Utilities.Workspace.UpdateToolbarState() : Pump()
        box.Text = text : Pump()
    End Sub

    Private Shared Function PageBox(ByVal form As MainForm, ByVal index As Integer) As TextBox
        form.MainTabs.SelectedIndex = index : Pump()
        Return CType(form.MainTabs.SelectedTab.Controls(0), TextBox)
    End Function

    ''' <summary>Shows the tab-strip menu as F2 does; its field is private, so reflection reads it.</summary>
    Private Shared Function ShowTabMenu(ByVal form As MainForm) As ContextMenuStrip
        form.ViewListMenuItem.PerformClick() : Pump()
        Return CType(GetType(MainForm).GetField("_contextMenuA", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ContextMenuStrip)
    End Function

    ''' <summary>Starts at the size a fresh process has: each start takes the size the last window left.</summary>
    Private Shared Function Start() As MainForm
        Utilities.WindowSize = Drawing.Size.Empty
        Return StartProgram()
    End Function

    ''' <summary>Closes the program and restores the start state (no data, page 1 active).</summary>
    Private Shared Sub Close(ByVal form As MainForm, Optional ByVal root As String = Nothing)
        CloseProgram(form)
        NorveRaFormat.DataText = ""
        TreeSearchEngine.ActivePageIndex = 0
        Utilities.WindowSize = Drawing.Size.Empty
        If root IsNot Nothing AndAlso Directory.Exists(root) Then Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub TextPageMenuAddsRenamesMovesAndDeletesPages()
        Dim form As MainForm = Start()
        Dim ed As PageEditor = Utilities.Options
        Try
            Dim items = ed.PageMenuItem.DropDownItems.Cast(Of ToolStripItem)()
            Assert.Equal(22, items.Count())
            Assert.Equal("ページのタイトル変更(&R)...|新規ページを先頭に追加(&H)|すべてのページの削除(&A)|先頭へ移動(&T)|書式の貼り付け(&V)...",
                         String.Join("|", {0, 2, 8, 13, 21}.Select(Function(i) items(i).Text)))
            PageBox(form, 3)
            Titled(Sub() Run(ed.NewPageHeadMenuItem), "head")
            Titled(Sub() Run(ed.NewPageCurMenuItem), "cur")
            Titled(Sub() Run(ed.NewPageTailMenuItem), "#tail")
            Assert.Equal(Fixed & "4:head|5:cur|6:無題|7:無題|8:#tail", Titles(form))
            Assert.True(CType(form.MainTabs.SelectedTab.Controls(0), TextBox).ReadOnly)
            PageBox(form, 3)
            Titled(Sub() Run(ed.RenamePageMenuItem), "top")
            Run(ed.MoveNextMenuItem)
            Assert.Equal(Fixed & "4:cur|5:top|6:無題|7:無題|8:#tail", Titles(form))
            Run(ed.MoveToTailMenuItem)
            Run(ed.MovePrevMenuItem)
            Assert.Equal(Fixed & "4:cur|5:無題|6:無題|7:top|8:#tail", Titles(form))
            Run(ed.MoveToHeadMenuItem)
            Assert.Equal(Fixed & "4:top|5:cur|6:無題|7:無題|8:#tail", Titles(form))
            PageBox(form, 4)
            Confirm(Sub() Run(ed.DeletePageMenuItem))
            Assert.Equal(Fixed & "4:top|5:無題|6:無題|7:#tail", Titles(form))
            PageBox(form, 5)
            Confirm(Sub() Run(ed.DeleteToEndMenuItem))
            Assert.Equal(Fixed & "4:top|5:無題", Titles(form))
            Confirm(Sub() Run(ed.DeleteAllMenuItem))
            Assert.Equal(Fixed, Titles(form) & "|")
            Assert.Equal(1, ed.IsDirty)
        Finally
            Close(form)
        End Try
    End Sub

    ''' <summary>The moves assigned pages to TabPages(i), which under Mono drops the page there; numbers past 9 gain a digit.</summary>
    <Fact>
    Public Sub MovingPagesKeepsEveryPageAndItsNumberAcrossTen()
        Dim form As MainForm = Start()
        Dim ed As PageEditor = Utilities.Options
        Try
            For k As Integer = 1 To 6
                Titled(Sub() Run(ed.NewPageTailMenuItem), "p" & k)
            Next
            PageBox(form, 8)
            Run(ed.MoveNextMenuItem)
            Assert.Equal(Fixed & "4:無題|5:無題|6:p1|7:p2|8:p3|9:p5|10:p4|11:p6", Titles(form))
            Run(ed.MoveToHeadMenuItem)
            Assert.Equal(Fixed & "4:p4|5:無題|6:無題|7:p1|8:p2|9:p3|10:p5|11:p6", Titles(form))
            Run(ed.MoveToTailMenuItem)
            Assert.Equal(Fixed & "4:無題|5:無題|6:p1|7:p2|8:p3|9:p5|10:p6|11:p4", Titles(form))
            ' Only the selected page shows, and each page keeps its own box.
            Assert.Equal({10}, Enumerable.Range(0, 11).Where(Function(i) form.MainTabs.TabPages(i).Visible).ToArray())
            Assert.Equal(11, form.MainTabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Controls(0)).Distinct().Count())
        Finally
            Close(form)
        End Try
    End Sub

    ''' <summary>With an empty clipboard Mono's GetDataObject is Nothing, which made the menu's Opening throw.</summary>
    <Fact>
    Public Sub TextBoxContextMenuEditsThePageWithAnEmptyClipboard()
        Dim form As MainForm = Start()
        Dim ed As PageEditor = Utilities.Options
        Try
            Clipboard.Clear()
            Dim box As TextBox = PageBox(form, 3)
            ' Text outside ASCII already on the clipboard stays as it is when a selection is appended.
            TypeInto(box, "日本語 メモB")
            Dim menu As ContextMenuStrip = box.ContextMenuStrip
            Dim use As Action(Of ToolStripItem) = Sub(item)
                                                      ed.ShowContextMenuAt(box) : Pump() : item.PerformClick() : menu.Close() : Pump()
                                                  End Sub
            box.Select(0, 3) : use(ed.CopyAppendMenuItem)
            Assert.False(ed.PasteMenuItem.Enabled)
            Assert.Equal("日本語", Clipboard.GetText())
            box.Select(3, 4) : use(ed.CopyAppendMenuItem)
            Assert.Equal("日本語 メモB", Clipboard.GetText())
            box.Select(0, 0) : use(ed.PasteMenuItem)
            Assert.Equal("日本語 メモB日本語 メモB", box.Text)
            use(ed.SelectAllMenuItem) : use(ed.CutMenuItem)
            Assert.Equal("", box.Text)
            use(ed.UndoMenuItem)
            Assert.Equal("日本語 メモB日本語 メモB", box.Text)
            ' 新規ページ, the last item, appends a page.
            Titled(Sub() use(menu.Items(menu.Items.Count - 1)), "fromMenu")
            Assert.Equal(Fixed & "4:無題|5:無題|6:fromMenu", Titles(form))
        Finally
            Clipboard.Clear()
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub FormatMenuSetsCopiesPastesAndResetsFonts()
        Dim form As MainForm = Start()
        Dim ed As PageEditor = Utilities.Options
        Try
            Dim tabSize As Single = form.MainTabs.Font.Size
            Dim box As TextBox = PageBox(form, 3)
            box.Focus() : Pump()
            PickFontSize(Sub() Run(ed.BoxFontMenuItem), "20")
            Assert.Equal("現在のテキストボックス(&P)", ed.BoxMenuItem.Text)
            Assert.Equal(20.0F, box.Font.Size)
            Run(ed.BoxWordWrapMenuItem)
            Run(ed.BoxCopyFormatMenuItem)
            Assert.StartsWith("1" & vbTab & "00", CStr(Clipboard.GetData("clipFont001")))
            Dim box2 As TextBox = PageBox(form, 4)
            box2.Focus() : Pump()
            Answer(Of ResetOptionsForm)(Sub() Run(ed.BoxPasteFormatMenuItem), Sub(d) d.CurrentPageButton.PerformClick())
            Assert.Equal(20.0F, box2.Font.Size)
            Assert.False(box2.WordWrap)
            Answer(Of ResetOptionsForm)(Sub() Run(ed.ResetBoxMenuItem), Sub(d) d.CurrentPageButton.PerformClick())
            Assert.Same(form.MainTabs.Font, box2.Font)
            ' タブ全体: the tab font reaches every box that follows it, and its reset goes back.
            PickFontSize(Sub() Run(ed.ChooseFontMenuItem), "14")
            Assert.Equal({14.0F, 14.0F}, {form.SearchTextBox.Font.Size, box2.Font.Size})
            Run(ed.ResetFontMenuItem)
            Assert.Equal(tabSize, form.MainTabs.Font.Size)
            ' テキストページ > フォントの初期化 drops the page box's own font.
            PageBox(form, 3)
            Run(ed.ClearPageFontMenuItem)
            Assert.Same(form.MainTabs.Font, box.Font)
        Finally
            Clipboard.Clear()
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub DescriptionBoxesShowHideSwapAndEnlarge()
        Dim form As MainForm = Start()
        Dim root As String = Nothing
        Try
            root = MakeTree(form)
            TypeInto(form.SearchTextBox, "rootdesc") : Run(form.MenuItem312)
            SelectItem(form, 2)
            TypeInto(form.NameTextBox, "filedesc") : Run(form.MenuItem312)
            form.FolderTree2.Focus() : Pump()
            Dim pane As PaneLayout = form.FirstPaneSettings
            Run(form.MenuItem272)
            Assert.Equal(View.Details, form.FileListView.View)
            Assert.Equal("filedesc", form.FileListView.Items(2).SubItems(1).Text)
            Run(form.MenuItem272)
            Run(form.MenuItem282)
            Assert.False(form.SearchTextBox.Visible)
            Run(form.MenuItem282)
            Run(form.MenuItem292)
            Assert.Equal({True, False}, {form.SearchTextBox.Visible, form.NameTextBox.Visible})
            Run(form.MenuItem292)
            Run(form.MenuItem302)
            Assert.Equal(1, pane.ActiveSide)
            Assert.Equal({"filedesc", "rootdesc"}, {form.SearchTextBox.Text, form.NameTextBox.Text})
            Run(form.MenuItem302)
            Assert.Equal(0, pane.ActiveSide)
            Assert.Equal("rootdesc", form.SearchTextBox.Text)
            Dim width As Integer = pane.DetailPanel.Width
            form.FolderTree2.Focus() : Pump()
            Run(form.DuodenaryMenuItem)
            Assert.True(pane.DetailPanel.Width > width)
            form.FolderTree2.Focus() : Pump()
            Run(form.DuodenaryMenuItem)
            Assert.Equal(width, pane.DetailPanel.Width)
        Finally
            Close(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub DescriptionEditsAreWrittenIntoTheData()
        Dim form As MainForm = Start()
        Dim root As String = Nothing
        Try
            root = MakeTree(form)
            Dim name As String = form.FolderTree2.Nodes(0).Text
            TypeInto(form.SearchTextBox, "root note")
            Run(form.MenuItem312)
            Assert.Equal("ノードの説明を更新", form.MenuItem312.Text)
            Assert.Contains(name & NorveRaFormat.CodeTextStart & "root note" & NorveRaFormat.CodeStartHeader, NorveRaFormat.DataText, StringComparison.Ordinal)
            Assert.Equal(4, form.FolderTree2.Nodes(0).ImageIndex Mod NorveRaFormat.ImageStride)
            SelectItem(form, 2)
            TypeInto(form.NameTextBox, "file")
            form.NameTextBox.SelectionStart = 4 : Run(form.MenuItem332)
            Assert.Equal("file" & vbTab, form.NameTextBox.Text)
            Run(form.MenuItem312)
            Assert.EndsWith("a.txt" & NorveRaFormat.CodeTextStart & "file" & vbTab & NorveRaFormat.CodeStartHeader, NorveRaFormat.DataText, StringComparison.Ordinal)
            ' 次/前のノード, 次/前の項目
            form.FolderTree2.Focus() : Pump()
            Run(form.MenuItem263)
            Assert.Same(form.FolderTree2.Nodes(0).Nodes(0), form.FolderTree2.SelectedNode)
            Assert.Same(form.SearchTextBox, form.GetActiveControl())
            Run(form.MenuItem313)
            Assert.Same(form.FolderTree2.Nodes(0), form.FolderTree2.SelectedNode)
            SelectItem(form, 0)
            Run(form.MenuItem273)
            Assert.Equal({1}, form.FileListView.SelectedIndices.Cast(Of Integer).ToArray())
            Run(form.MenuItem323)
            Assert.Equal({0}, form.FileListView.SelectedIndices.Cast(Of Integer).ToArray())
            form.FolderTree2.Focus() : form.FolderTree2.SelectedNode = form.FolderTree2.Nodes(0) : Pump()
            Run(form.MenuItem322)
            Assert.DoesNotContain("root note", NorveRaFormat.DataText, StringComparison.Ordinal)
            Assert.Equal("", form.SearchTextBox.Text)
        Finally
            Close(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub SplitScreenMenuSetsEachLayout()
        Dim form As MainForm = Start()
        Dim root As String = Nothing
        Try
            root = MakeTree(form)
            Dim pane As PaneLayout = form.FirstPaneSettings
            Dim state As Func(Of Integer()) = Function() {pane.FirstPaneState, pane.SecondPaneState, pane.ActiveSide}
            Run(form.FirstMenuItem)
            Assert.Equal({0, 0, 0}, state())
            Run(form.MenuItem50)
            Assert.Equal({1, 1, 0}, state())
            Assert.Equal(0, pane.HitTestSplitter(0))
            ' Tree split: the tree's description moves into the box beside it.
            Run(form.SecondMenuItem)
            Assert.Equal({0, 1, 1}, state())
            Assert.Equal(pane.DetailPanel.Height - pane.BottomSplitter.Height, pane.SecondPaneHeight)
            Run(form.ThirdMenuItem)
            Assert.Equal({1, 0, 0}, state())
            Run(form.FourthMenuItem)
            Assert.Equal({1, 0, 1}, state())
            Assert.Equal(pane.DetailPanel.Height - pane.TopSplitter.Height, pane.FirstPaneHeight)
            Run(form.FifthMenuItem)
            Assert.Equal({0, 1, 0}, state())
            Assert.Equal(0, pane.DetailPanel.Width)
            Run(form.MenuItem50)
            Dim half As Integer = pane.DetailPanel.Width
            Run(form.MenuItem293)
            Assert.True(pane.DetailPanel.Width > half)
            Run(form.MenuItem303)
            Assert.True(pane.DetailPanel.Width < half)
        Finally
            Close(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub BarsMenuTogglesToolbarsStatusBarAndAlwaysOnTop()
        Dim form As MainForm = Start()
        Try
            Run(form.RecentFilesMenuItem)
            Run(form.WindowCascadeMenuItem)
            Run(form.MenuItem133)
            Run(form.WindowTileMenuItem)
            Assert.False(form.SecondToolStrip.Visible OrElse form.MainToolStrip.Visible OrElse form.MainToolStrip2.Visible OrElse form.StatusStrip.Visible)
            Run(form.WindowArrangeMenuItem)
            Assert.True(form.SecondToolStrip.Visible AndAlso form.MainToolStrip.Visible AndAlso form.MainToolStrip2.Visible AndAlso form.StatusStrip.Visible)
            ' After either layout each strip on top is one button high, and so is each row.
            Dim oneRow As Action(Of Integer) = Sub(rows)
                                                   Assert.All({form.SecondToolStrip, form.MainToolStrip}, Sub(t) Assert.InRange(t.Height, 20, 30))
                                                   Assert.InRange(form.ToolStripContainer.TopToolStripPanel.Height, 20, 30 * rows)
                                               End Sub
            Run(form.MenuItem253)
            Assert.Same(form.ToolStripContainer.TopToolStripPanel, form.MainToolStrip2.Parent)
            Assert.InRange(form.MainToolStrip2.Height, 20, 30)
            oneRow(3)
            Run(form.MenuItem243)
            Assert.Same(form.ToolStripContainer.LeftToolStripPanel, form.MainToolStrip2.Parent)
            oneRow(2)
            Dim tabItem As Action(Of Integer) = Sub(i)
                                                    Dim menu As ContextMenuStrip = ShowTabMenu(form)
                                                    menu.Items(i).PerformClick() : menu.Close() : Pump()
                                                End Sub
            tabItem(8)
            Assert.True(form.TopMost)
            Assert.True(CType(ShowTabMenu(form).Items(8), ToolStripMenuItem).Checked)
            tabItem(8)
            Assert.False(form.TopMost)
            tabItem(9)
            Assert.False(form.MainMenu.Visible OrElse form.SecondToolStrip.Visible)
            tabItem(10)
            Assert.True(form.MainMenu.Visible AndAlso form.SecondToolStrip.Visible AndAlso form.StatusStrip.Visible)
        Finally
            Close(form)
        End Try
        ' The same items through their shortcut keys and the menu, pressed on a program of its own
        ' (300 px high): no window inside it is taller than it, and no two in one parent overlap.
        FileJobsTests.WithChild(
            Sub(child, dir, root)
                ' Menu keys reach the menu after a click into the window (here its status bar).
                FileJobsTests.XDo("search --name ^start.drb mousemove --window %1 100 290 click 1")
                For Each keys As String In {"ctrl+F9", "ctrl+shift+F9", "alt+v b r", "alt+v b t"}
                    FileJobsTests.XDo("search --name ^start.drb windowfocus key " & keys)
                    Dim windows = FileJobsTests.WindowBounds("start.drb")
                    Assert.All(windows, Sub(w) Assert.InRange(w.Bounds.Height, 1, 300))
                    Assert.Empty(windows.SelectMany(Function(a, i) windows.Skip(i + 1).Where(Function(b) b.Parent = a.Parent AndAlso b.Bounds.IntersectsWith(a.Bounds))))
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub WindowManagementOpensOneArrangerWindow()
        Dim form As MainForm = Start()
        Try
            Run(form.SixthMenuItem)
            Dim arranger As WindowManagerForm = form.ArrangerWindow
            Assert.True(arranger.Visible)
            Assert.Equal(MainForm.CaptionText, arranger.Text)
            Assert.Same(form, arranger.Owner)
            arranger.Close() : Pump()
            Assert.False(arranger.Visible)
            Run(form.SixthMenuItem)
            Assert.Same(arranger, form.ArrangerWindow)
            Assert.True(arranger.Visible)
        Finally
            If form.ArrangerWindow IsNot Nothing Then form.ArrangerWindow.Dispose()
            Close(form)
        End Try
    End Sub

    <Fact>
    Public Sub TabStripMenuListsPagesSetsPlacementAndSearchSource()
        Dim form As MainForm = Start()
        Dim root As String = Nothing
        Try
            root = MakeTree(form)
            Dim menu As ContextMenuStrip = ShowTabMenu(form)
            Dim pages As ToolStripMenuItem = CType(menu.Items(0), ToolStripMenuItem)
            Assert.Equal(Titles(form), String.Join("|", pages.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text)))
            Assert.Equal("ノード名の検索(&S)", menu.Items(4).Text)
            Assert.False(menu.Items(1).Enabled)
            ' 現在のページの設定 (2): the check follows the page flag.
            Dim flag As ToolStripMenuItem = CType(CType(menu.Items(6), ToolStripMenuItem).DropDownItems(1), ToolStripMenuItem)
            flag.PerformClick() : menu.Close() : Pump()
            ShowTabMenu(form).Close()
            Assert.True(flag.Checked)
            flag.PerformClick() : Pump()
            SelectItem(form, 2)
            Assert.Equal("項目名の検索(&S)", ShowTabMenu(form).Items(4).Text)
            menu.Close() : Pump()
            TypeInto(form.NameTextBox, "word") : form.NameTextBox.SelectAll()
            ShowTabMenu(form)
            Assert.Equal("選択文字列の検索(&S)", menu.Items(4).Text)
            Assert.True(menu.Items(4).Enabled)
            pages.DropDownItems(3).PerformClick() : menu.Close() : Pump()
            Assert.Equal({3, 3}, {form.MainTabs.SelectedIndex, TreeSearchEngine.ActivePageIndex})
            ' Tbb_W: the placement chosen for launched programs becomes the button's icon and tag.
            ' Mono's PerformClick does not raise the strip's ItemClicked, which a mouse click does.
            Dim place As ToolStripItem = form.MainToolStrip.Items("Tbb_W")
            GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.MainToolStrip, {New ToolStripItemClickedEventArgs(place)}) : Pump()
            Dim placement As ToolStripMenuItem = CType(menu.Items(2), ToolStripMenuItem)
            placement.DropDownItems(2).PerformClick() : placement.DropDown.Close() : Pump()
            Assert.Equal(2, CInt(place.Tag))
            Assert.Same(placement.DropDownItems(2).Image, place.Image)
        Finally
            Close(form, root)
        End Try
    End Sub
End Class
