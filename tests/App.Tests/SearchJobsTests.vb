Imports System.IO
Imports System.Reflection

''' <summary>
''' Search, extract, navigation, jumps, click behaviour and pages 2/3 (jobs 35-39, 44, 46) on a small
''' tree opened from a .drb file through 閉じて開く.
''' </summary>
Public Class SearchJobsTests

    Private Shared ReadOnly S As String = ChrW(1), T As String = ChrW(2)

    ' tree ─ alpha "alpha desc" ─ deep ─ d1.txt
    '      │                    └ a1.txt "file a1 note"
    '      ├ beta (icon 3) "beta NOTE" ─ b1.log (icon 3)
    '      └ top.txt "top note here"
    Private Shared ReadOnly Data As String = "1`tree" & S & "2`alpha" & T & "alpha desc" & S & "2`deep" & S & "1@d1.txt" & S &
        "3@a1.txt" & T & "file a1 note" & S & "0cbeta" & T & "beta NOTE" & S & "1Cb1.log" & S & "3@top.txt" & T & "top note here" & S

    Private _folder As String
    Private _messages As New List(Of String)
    Private _saved As New Dictionary(Of FieldInfo, Object)

    ' ---------------------------------------------------------------- helpers

    ''' <summary>Starts the program on the tree; Finish puts the modules' value fields back.</summary>
    Private Function Start(ByVal tree As String, Optional ByVal pages As String = "") As MainForm
        For Each m As Type In {GetType(TreeSearchEngine), GetType(NorveRaFormat), GetType(TreeExporter), GetType(Utilities)}
            For Each f As FieldInfo In m.GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                If Not f.IsLiteral AndAlso Not f.IsInitOnly AndAlso (f.FieldType.IsValueType OrElse f.FieldType Is GetType(String)) Then _saved(f) = f.GetValue(Nothing)
            Next
        Next
        ' Each start in this process takes the size the last window left, grown by Mono's font
        ' scaling; a fresh process starts with none.
        Utilities.WindowSize = Drawing.Size.Empty
        Dim form As MainForm = StartProgram()
        _folder = Path.Combine(Path.GetTempPath(), "SearchJobs" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_folder)
        Try
            Load(form, tree, pages)
        Catch
            Finish(form)
            Throw
        End Try
        Return form
    End Function

    Private Sub Finish(ByVal form As MainForm)
        CloseProgram(form)
        For Each kv In _saved : kv.Key.SetValue(Nothing, kv.Value) : Next
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>Writes a .drb rooted at folder/tree and opens it.</summary>
    Private Sub Load(ByVal form As MainForm, ByVal tree As String, ByVal pages As String)
        Dim header As String = "1" & S & T & "0123@`  " & New String(" "c, 82) & "  A" & New String("0"c, 160)
        Dim sections() As String = {"0".PadRight(32) & "00000000", "DirBasic".PadRight(32) & "00000000", "", "", pages,
                                    "Dir3" & header & Path.Combine(_folder, "tree") & S & tree}
        Dim file As String = Path.Combine(_folder, "t.drb")
        IO.File.WriteAllText(file, "00000006" & String.Concat(sections.Select(Function(x) x.Length.ToString("X8"))) & String.Concat(sections), New Text.UTF8Encoding(True))
        Drive(Sub() form.SaveItem.PerformClick(), Function(f)
            If Not f.GetType().FullName.Contains("CommonDialog") Then Return False
            f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
            f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
            Return True
        End Function)
        Assert.Equal("tree", form.FolderTree2.Nodes(0).Text)
    End Sub

    ''' <summary>
    ''' Runs job, answering modal forms: handler first, then message boxes with "No" or OK (texts go
    ''' to _messages). A thread posts the check: the harness timer stops when a second dialog opens.
    ''' </summary>
    Private Sub Drive(ByVal job As Action, Optional ByVal handler As Func(Of Form, Boolean) = Nothing)
        Dim running As Boolean = True
        Dim check As Action = Sub()
            If Not running Then Return
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If f Is Utilities.Workspace OrElse Not f.Visible Then Continue For
                If handler IsNot Nothing AndAlso handler(f) Then Return
                If f.GetType().Name <> "MessageBoxForm" Then Continue For
                _messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                Dim buttons = f.Controls.OfType(Of Button)()
                If buttons.Any(Function(b) b.Text = "No") Then buttons.First(Function(b) b.Text = "No").PerformClick() Else buttons.First().PerformClick()
                Return
            Next
        End Sub
        Idle()
        Dim target As MainForm = Utilities.Workspace
        Dim watcher As New Threading.Thread(Sub()
            Do While running
                Threading.Thread.Sleep(100)
                If running Then target.BeginInvoke(check)
            Loop
        End Sub) With {.IsBackground = True}
        watcher.Start()
        Try
            job()
        Finally
            running = False
            watcher.Join()
        End Try
        Idle()
    End Sub

    ''' <summary>The idle pass the message loop gives the program between two user actions.</summary>
    Private Shared Sub Idle()
        Pump()
        Utilities.OnApplicationIdle(Nothing, Nothing)
        Pump()
    End Sub

    Private Sub Click(ByVal item As ToolStripItem)
        Drive(Sub() item.PerformClick())
    End Sub

    ''' <summary>A toolbar click: Mono's PerformClick does not raise the strip's ItemClicked.</summary>
    Private Sub ClickToolbar(ByVal item As ToolStripItem)
        Drive(Sub() GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(item.Owner, {New ToolStripItemClickedEventArgs(item)}))
    End Sub

    ''' <summary>Clicks item and fills in the dialog of type D that it opens.</summary>
    Private Sub Dialog(Of D As Form)(ByVal item As ToolStripItem, ByVal setup As Action(Of D))
        Drive(Sub() item.PerformClick(), Function(f)
            If Not TypeOf f Is D Then Return False
            setup(DirectCast(f, D))
            Return True
        End Function)
    End Sub

    Private Shared Function Tree(ByVal tv As TreeView) As String
        Dim walk As Func(Of TreeNodeCollection, String) = Nothing
        walk = Function(nc) String.Join(" ", nc.Cast(Of TreeNode).Select(Function(n) n.Text & If(n.Nodes.Count > 0, "(" & walk(n.Nodes) & ")", "")))
        Return walk(tv.Nodes)
    End Function

    ''' <summary>The list's items, the selected ones marked with *.</summary>
    Private Shared Function Items(ByVal lv As ListView) As String
        Return String.Join(",", lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & If(i.Selected, "*", "")))
    End Function

    ''' <summary>Which of the names the data text holds.</summary>
    Private Shared Function Holds(ParamArray names() As String) As String()
        Return names.Where(Function(n) NorveRaFormat.DataText.Contains(n)).ToArray()
    End Function

    ''' <summary>Files name10.txt to name59.txt, as the items of one folder.</summary>
    Private Shared Function FolderFiles(ByVal name As String) As String
        Return "2@" & String.Join(S & "0@", Enumerable.Range(10, 49).Select(Function(k) name & k & ".txt")) & S & "3@" & name & "59.txt" & S
    End Function

    Private Shared Sub SelectItem(ByVal lv As ListView, ByVal index As Integer)
        lv.Select()
        lv.SelectedItems.Clear()
        lv.Items(index).Selected = True
        Idle()
    End Sub

    Private Shared Sub SelectNode(ByVal tv As TreeView, ByVal node As TreeNode)
        tv.Select()
        tv.SelectedNode = node
        Idle()
    End Sub

    ' ---------------------------------------------------------------- search

    <Fact>
    Public Sub SearchDialogF3AndToolbarFindNamesAndDescriptions()
        Dim form As MainForm = Start(Data)
        Try
            Dialog(Of SearchForm)(form.MenuItem182, Sub(sf)
                sf.FileRadio.Checked = True
                sf.SearchTextBox.Text = "a1"
                sf.NextButton.PerformClick()
            End Sub)
            Assert.Equal("deep,a1.txt*", Items(form.FileListView))

            ' Descriptions go node by node: its own text, its files, then its subfolders.
            Dialog(Of SearchForm)(form.MenuItem182, Sub(sf)
                sf.DescriptionRadio.Checked = True
                sf.SearchTextBox.Text = "note"
                sf.SearchTopButton.PerformClick()
            End Sub)
            Assert.Equal("alpha,beta,top.txt*", Items(form.FileListView))
            Assert.Equal({4, 4}, {form.NameTextBox.SelectionStart, form.NameTextBox.SelectionLength})
            Click(form.MenuItem212)
            Assert.Equal("deep,a1.txt*", Items(form.FileListView))
            Click(form.MenuItem212)
            Assert.Equal("alpha,beta*,top.txt", Items(form.FileListView))
            Assert.Equal("NOTE", form.NameTextBox.SelectedText)
            Click(form.MenuItem212)
            Assert.Contains("これより後に検出データはありません", _messages.Last())
            ClickToolbar(form.ToolButton3)
            Assert.Equal("file a1 note", form.NameTextBox.Text)

            SelectNode(form.FolderTree2, form.FolderTree2.Nodes(0))
            Click(form.MenuItem192)
            Assert.Equal("alpha,beta*,top.txt*", Items(form.FileListView))
        Finally
            Finish(form)
        End Try
    End Sub

    ''' <summary>Mono took the first column's width of -1 as the step between the item columns of List view.</summary>
    <Fact>
    Public Sub LongListsStandInColumnsAndSearchScrollsToAFileRightOfTheView()
        Dim form As MainForm = Start("1`tree" & S & "2`sub" & S & FolderFiles("f").Replace("f58.txt", "f58.txt" & T & "far note") & "3`sub2" & S & FolderFiles("longname"))
        Dim list As ListView = form.FileListView
        ' The item beside the first one stands right of it, and the selected one is in the view.
        Dim check As Action(Of String) =
            Sub(selected)
                Dim first As Drawing.Rectangle = list.Items(0).Bounds
                Assert.InRange(list.Items.Cast(Of ListViewItem).First(Function(i) i.Index > 0 AndAlso i.Bounds.Y = first.Y).Bounds.X, first.Right, Integer.MaxValue)
                Assert.Equal(selected, list.SelectedItems(0).Text)
                Assert.True(list.ClientRectangle.Contains(list.SelectedItems(0).Bounds), list.SelectedItems(0).Bounds.ToString())
            End Sub
        Try
            SelectNode(form.FolderTree2, form.FolderTree2.Nodes(0).Nodes(0))
            check("f10.txt")
            ' A name search lists the next folder with its matches selected, the first one scrolled in.
            Dialog(Of SearchForm)(form.MenuItem182, Sub(sf)
                sf.FileRadio.Checked = True
                sf.SearchTextBox.Text = "name5"
                sf.NextButton.PerformClick()
            End Sub)
            check("longname50.txt")
            ' A file description found from the top selects its file.
            Dialog(Of SearchForm)(form.MenuItem182, Sub(sf)
                sf.DescriptionRadio.Checked = True
                sf.SearchTextBox.Text = "far"
                sf.SearchTopButton.PerformClick()
            End Sub)
            check("f58.txt")
        Finally
            Finish(form)
        End Try
    End Sub

    ''' <summary>Mono's EnsureVisible throws for a Details-view list with less room than one row.</summary>
    <Fact>
    Public Sub DetailsListShorterThanOneRowKeepsItsRememberedLastItem()
        Dim form As MainForm = Start("1`tree" & S & "2`sub" & S & FolderFiles("f") & "3`sub2" & S & "1@x.txt" & S)
        Dim tv As TreeView = form.FolderTree2, list As ListView = form.FileListView
        Try
            SelectNode(tv, tv.Nodes(0).Nodes(0))
            Click(form.MenuItem272)
            SelectItem(list, 49)
            SelectNode(tv, tv.Nodes(0).Nodes(1))
            form.Size = New Drawing.Size(450, 200) : Idle()
            Assert.InRange(list.ClientSize.Height, 0, list.Items(0).Bounds.Height * 2)
            SelectNode(tv, tv.Nodes(0).Nodes(0))
            Assert.Equal("f59.txt", list.SelectedItems(0).Text)
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub SearchDialogKeepsOneTextPerModeAndChecksLikePatterns()
        Dim form As MainForm = Start(Data)
        Try
            Dim texts As New List(Of String)
            Dialog(Of SearchForm)(form.MenuItem182, Sub(sf)
                sf.FileRadio.Checked = True
                sf.SearchTextBox.Text = "abc"
                sf.MultiIconRadio.Checked = True
                texts.Add(sf.SearchTextBox.Text)
                sf.SearchTextBox.Text = "3"
                sf.LikeRadio.Checked = True
                texts.Add(sf.SearchTextBox.Text)
                sf.SearchTextBox.Text = "[a"
                sf.NextButton.PerformClick()
                texts.Add(sf.Visible.ToString())
                sf.SearchTextBox.Text = "?1"
                For Each r As RadioButton In {sf.PartialMatchRadio, sf.MultiIconRadio, sf.LikeRadio}
                    r.Checked = True
                    texts.Add(sf.SearchTextBox.Text)
                Next
                sf.SearchTopButton.PerformClick()
            End Sub)
            ' A malformed Like pattern is refused with a warning and the dialog stays open.
            Assert.Equal({"", "", "True", "abc", "3", "?1"}, texts.ToArray())
            Assert.Contains("Like演算の正しいパターンでありません", _messages(0))
            ' Like compares the name without its extension: "a1.txt" is "a1".
            Assert.Equal("deep,a1.txt*", Items(form.FileListView))

            ' The dialog reopens in the last mode.
            Dialog(Of SearchForm)(form.MenuItem182, Sub(sf)
                texts.Add(sf.LikeRadio.Checked & sf.SearchTextBox.Text)
                sf.CloseButton.PerformClick()
            End Sub)
            Assert.Equal("True?1", texts.Last())
            ' Closing by the title bar after a refused pattern is no search request.
            SelectItem(form.FileListView, 0)
            Dialog(Of SearchForm)(form.MenuItem182, Sub(sf)
                sf.SearchTextBox.Text = "[a"
                sf.NextButton.PerformClick()
                sf.Close()
            End Sub)
            Assert.Equal(2, _messages.Count)
            Assert.Equal("deep*,a1.txt", Items(form.FileListView))
        Finally
            Finish(form)
        End Try
    End Sub

    ' ---------------------------------------------------------------- extract

    ''' <summary>Extracts from the root into the tree itself (the new-window hand-off is not run).</summary>
    Private Sub Extract(Of D As Form)(ByVal form As MainForm, ByVal item As ToolStripItem, ByVal setup As Action(Of D))
        SelectNode(form.FolderTree2, form.FolderTree2.Nodes(0))
        Dialog(Of D)(item, Sub(f)
            CType(f.Controls.Find("chkOver", True)(0), CheckBox).Checked = True
            setup(f)
        End Sub)
    End Sub

    <Fact>
    Public Sub ExtractRewritesTheSelectedFolderWithTheMatches()
        Dim form As MainForm = Start(Data)
        Try
            Extract(Of ExtractForm)(form, form.MenuItem232, Sub(ef)
                ef.FileRadio.Checked = True
                ef.TargetTextBox.Text = "a1"
                ef.ExecuteButton.PerformClick()
            End Sub)
            Assert.Equal("tree(alpha)", Tree(form.FolderTree2))
            Assert.Equal(Path.Combine(_folder, "tree") & S & "1`tree" & S & "1`alpha" & T & "alpha desc" & S & "1@a1.txt" & T & "file a1 note" & S, NorveRaFormat.DataText)

            Load(form, Data, "")
            Extract(Of ExtractLikeForm)(form, form.MenuItem252, Sub(lf)
                lf.FileRadio.Checked = True
                lf.TargetTextBox.Text = "?1"
                lf.ExecuteButton.PerformClick()
            End Sub)
            Assert.Equal("tree(alpha(deep) beta)", Tree(form.FolderTree2))
            Assert.Equal({"a1.txt", "b1.log", "d1.txt"}, Holds("a1.txt", "b1.log", "d1.txt", "top.txt"))
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub ExtractInPlaceKeepsTheSelectedFoldersOwnFilesAndDescribedFolders()
        ' Root files top.txt and zz.txt; a described folder gamma without files after b1.log.
        Dim data2 As String = Data.Replace("1Cb1.log" & S, "1Cb1.log" & S & "0`gamma" & T & "gamma desc" & S) _
                                  .Replace("3@top.txt" & T & "top note here" & S, "0@top.txt" & T & "top note here" & S & "3@zz.txt" & S)
        Dim form As MainForm = Start(data2)
        Try
            ' NOT extraction of files named a1 keeps every other file, the root's included.
            Extract(Of ExtractForm)(form, form.MenuItem232, Sub(ef)
                ef.FileRadio.Checked = True
                ef.TargetTextBox.Text = "a1"
                ef.NotExtractButton.PerformClick()
            End Sub)
            Assert.Equal({"b1.log", "d1.txt", "top.txt", "zz.txt"}, Holds("a1.txt", "b1.log", "d1.txt", "top.txt", "zz.txt"))

            ' "All files of a folder with a hit" applies to the selected folder too.
            Load(form, data2, "")
            Extract(Of ExtractForm)(form, form.MenuItem232, Sub(ef)
                ef.FileRadio.Checked = True
                ef.AllFilesInFileModeCheckBox.Checked = True
                ef.TargetTextBox.Text = "top"
                ef.ExecuteButton.PerformClick()
            End Sub)
            Assert.Equal(Path.Combine(_folder, "tree") & S & "1`tree" & S & "2@top.txt" & T & "top note here" & S & "3@zz.txt" & S, NorveRaFormat.DataText)

            ' Special extraction 5 drops folders with neither description nor files: not gamma.
            Load(form, data2, "")
            Extract(Of SpecialExtractDialog)(form, form.MenuItem242, Sub(sd)
                sd.RemoveEmptyFolderRadio.Checked = True
                sd.ExtractButton.PerformClick()
            End Sub)
            Assert.Equal("tree(alpha(deep) beta gamma)", Tree(form.FolderTree2))
        Finally
            Finish(form)
        End Try
    End Sub

    ' ---------------------------------------------------------------- navigation

    <Fact>
    Public Sub NavigationMovesSelectionPagesAndFocus()
        Dim form As MainForm = Start(Data)
        Dim tv As TreeView = form.FolderTree2, focused = Function() form.ToolStripContainer.ActiveControl
        Try
            SelectNode(tv, tv.Nodes(0).Nodes(0).Nodes(0))
            Click(form.MenuItem052)
            Assert.Equal("alpha", tv.SelectedNode.Text)
            Assert.Equal("deep*,a1.txt", Items(form.FileListView))
            Assert.Same(form.FileListView, focused())

            Click(form.MenuItem402)
            Assert.Equal(4, form.MainTabs.SelectedIndex)
            Click(form.MenuItem392)

            ' F7/F8 go to the tree/list, and once there on to their description box.
            Dim order As New List(Of Control)
            For Each item As ToolStripItem In {form.MenuItem412, form.MenuItem412, form.MenuItem422, form.MenuItem422}
                Click(item)
                order.Add(focused())
            Next
            Assert.Equal(New Control() {tv, form.SearchTextBox, form.FileListView, form.NameTextBox}, order.ToArray())

            ' F6 opens a folder item in the tree, and from the tree shows it in its parent's list.
            SelectNode(tv, tv.Nodes(0))
            SelectItem(form.FileListView, 1)
            Click(form.TertiaryMenuItem)
            Assert.Equal("beta", tv.SelectedNode.Text)
            Click(form.TertiaryMenuItem)
            Assert.Equal("alpha,beta*,top.txt", Items(form.FileListView))

            ' Next and previous node go through the tree in order, into the description box.
            Click(form.MenuItem263)
            Assert.Equal("alpha desc", form.SearchTextBox.Text)
            Assert.Same(form.SearchTextBox, focused())
            Click(form.MenuItem313)
            Assert.Equal("tree", tv.SelectedNode.Text)
        Finally
            Finish(form)
        End Try
    End Sub

    ' ---------------------------------------------------------------- jumps and history

    <Fact>
    Public Sub JumpsShowTheSelectionOnAnotherPageAndTheHistoryGoesBack()
        Dim form As MainForm = Start(Data)
        Try
            SelectNode(form.FolderTree2, form.FolderTree2.Nodes(0).Nodes(0))
            Click(form.MenuItem082)
            Assert.Equal({"1", "alpha"}, {form.MainTabs.SelectedIndex.ToString(), form.FolderTree.SelectedNode.Text})
            Click(form.MenuItem402)
            SelectItem(form.FileListView, 1)
            Click(form.MenuItem092)
            Assert.Equal({"2", "deep,a1.txt*"}, {form.MainTabs.SelectedIndex.ToString(), Items(form.ItemsList)})
            Click(form.MenuItem142)
            Assert.Equal("", TreeSearchEngine.NavigationHistory)

            ' Positions on text pages: push two, then go back and forward.
            Dim p4 As TextBox = CType(form.MainTabs.TabPages(3).Controls(0), TextBox), p5 As TextBox = CType(form.MainTabs.TabPages(4).Controls(0), TextBox)
            p4.Text = "0123456789" : p5.Text = "abcdefghij"
            form.MainTabs.SelectedIndex = 3 : p4.Select() : p4.Select(5, 0)
            Click(form.MenuItem132)
            form.MainTabs.SelectedIndex = 4 : p5.Select() : p5.Select(2, 0)
            Click(form.MenuItem132)
            p5.Select(7, 0)
            Click(form.MenuItem112)
            Click(form.MenuItem112)
            Assert.Equal({3, 5}, {form.MainTabs.SelectedIndex, p4.SelectionStart})
            Assert.False(form.MenuItem112.Enabled)
            ClickToolbar(form.ToolButton16)
            Assert.Equal({4, 2}, {form.MainTabs.SelectedIndex, p5.SelectionStart})
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub ComingBackToANodeRestoresItsListSelectionAndDescriptionCaret()
        Dim form As MainForm = Start(Data)
        Dim tv As TreeView = form.FolderTree2, root As TreeNode = tv.Nodes(0)
        Try
            ' (The list selection is checked in ClickBehaviourOptionsSwitchTheRestoreOffAndOn.)
            SelectNode(tv, root.Nodes(0))
            form.SearchTextBox.Select() : form.SearchTextBox.Select(3, 2) : Idle()
            SelectNode(tv, root.Nodes(1))
            SelectNode(tv, root.Nodes(0))
            Assert.Equal({3, 2}, {form.SearchTextBox.SelectionStart, form.SearchTextBox.SelectionLength})

            SelectNode(tv, root)
            SelectItem(form.FileListView, 2)
            form.NameTextBox.Select() : form.NameTextBox.Select(4, 4) : Idle()
            SelectItem(form.FileListView, 0)
            SelectItem(form.FileListView, 2)
            Assert.Equal({4, 4}, {form.NameTextBox.SelectionStart, form.NameTextBox.SelectionLength})
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub FullPathOnADescriptionLineJumpsOrOpensAndTheHistoryReturns()
        Dim form As MainForm = Start(Data.Replace("1Cb1.log", "2Cb1.log" & S & String.Concat(Enumerable.Range(10, 39).Select(Function(k) "0@z" & k & ".txt" & S)) & "3@z49.txt"))
        Dim tv As TreeView = form.FolderTree2, box As TextBox = form.SearchTextBox
        Try
            ' Lines that end in LF alone are read too; only the caret's line is read.
            SelectNode(tv, tv.Nodes(0).Nodes(0))
            box.Text = "see" & vbLf & Path.Combine(_folder, "tree", "beta") & vbLf & Path.Combine(_folder, "tree", "gone.txt")
            box.Select() : box.Select(box.TextLength, 0) : Idle()
            Click(form.MenuItem24)
            Assert.Equal(Path.Combine(_folder, "tree", "gone.txt") & vbCrLf & "上記のオブジェクトは実在していません。", _messages.Single())

            box.Select(5, 0) : Idle()
            Click(form.ZoomInMenuItem)
            Assert.Equal("beta", tv.SelectedNode.Text)
            Click(form.MenuItem112)
            Assert.Equal("alpha", tv.SelectedNode.Text)
            Click(form.MenuItem122)
            Assert.Equal("beta", tv.SelectedNode.Text)
            Assert.Single(_messages)

            ' A file far down beta's list is selected and scrolled into view.
            SelectNode(tv, tv.Nodes(0).Nodes(0))
            box.Text = Path.Combine(_folder, "tree", "beta", "z49.txt") : box.Select() : Idle()
            Click(form.ZoomInMenuItem)
            Dim list As ListView = form.FileListView
            Assert.Equal({"beta", "z49.txt"}, {tv.SelectedNode.Text, list.SelectedItems(0).Text})
            Assert.True(list.ClientRectangle.Contains(list.SelectedItems(0).Bounds), list.SelectedItems(0).Bounds.ToString())
        Finally
            Finish(form)
        End Try
    End Sub

    ''' <summary>Types text into the focused box as the keyboard does: one WM_CHAR per character, CR for Enter.</summary>
    Private Shared Sub TypeKeys(ByVal box As TextBox, ByVal text As String)
        Dim wndProc As MethodInfo = GetType(TextBox).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each c As Char In text
            wndProc.Invoke(box, {Message.Create(box.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
        Next
        Idle()
    End Sub

    <Fact>
    Public Sub TypedLinesAreFoundByDescriptionCopyAndLinkSearchText()
        Dim form As MainForm = Start(Data)
        Dim tv As TreeView = form.FolderTree2, box As TextBox = form.SearchTextBox, beta As String = Path.Combine(_folder, "tree", "beta")
        Try
            SelectNode(tv, tv.Nodes(0).Nodes(1))
            box.Select() : box.Select(box.TextLength, 0) : TypeKeys(box, vbCr & "target line")
            SelectNode(tv, tv.Nodes(0).Nodes(0))
            box.Select() : box.Select(box.TextLength, 0) : TypeKeys(box, vbCr & "see || " & beta & vbCr & "last line")
            ' The caret on the typed line 2 names beta, whose description is copied.
            box.Select(14, 0) : Idle()
            Click(form.MenuItem353)
            Assert.Equal("<!-- )|| " & beta & " |-->" & vbCrLf & "beta NOTE" & vbCrLf & "target line", Clipboard.GetText())

            ' A link with a search text selects beta and the typed line that starts with it.
            box.Select(box.TextLength, 0) : TypeKeys(box, vbCr & ">P>=""" & beta & """target")
            Click(form.ZoomInMenuItem)
            Assert.Equal({"beta", "target"}, {tv.SelectedNode.Text, TreeSearchEngine.ContentBox.SelectedText})
            Assert.Empty(_messages)
        Finally
            Finish(form)
        End Try
    End Sub

    ' ---------------------------------------------------------------- jump labels

    <Fact>
    Public Sub CopiedJumpTargetLeadsBackToTheLabelLine()
        Dim e1 As String = "0memo" & vbTab, t1 As String = "top" & vbCrLf & "== label here ||rest" & vbCrLf & "end"
        Dim e2 As String = "0links" & vbTab, t2 As String = "first" & vbCrLf
        Dim form As MainForm = Start(Data, "0002" & e1.Length.ToString("X4") & t1.Length.ToString("X8") & e2.Length.ToString("X4") & t2.Length.ToString("X8") & e1 & t1 & e2 & t2)
        Try
            Dim memo As TextBox = CType(form.MainTabs.TabPages(3).Controls(0), TextBox), links As TextBox = CType(form.MainTabs.TabPages(4).Controls(0), TextBox)
            form.MainTabs.SelectedIndex = 3 : memo.Select() : memo.Select(10, 0) : Idle()
            Click(form.MenuItem152)
            ' The label is the caret's line up to "||".
            Assert.Equal(">T>=""memo""== label here", TreeSearchEngine.JumpCommandText)

            form.MainTabs.SelectedIndex = 4
            links.Text = "first" & vbCrLf & TreeSearchEngine.JumpCommandText
            links.Select() : links.Select(8, 0) : Idle()
            Click(form.MenuItem102)
            Assert.Equal({"3", "== label here"}, {form.MainTabs.SelectedIndex.ToString(), memo.SelectedText})

            ' Copied from a node, the target is the node's full path, and a page 1 jump to it selects the node.
            form.MainTabs.SelectedIndex = 0
            SelectNode(form.FolderTree2, form.FolderTree2.Nodes(0).Nodes(0).Nodes(0))
            Click(form.MenuItem152)
            Assert.Equal(">P>=""" & Path.Combine(_folder, "tree", "alpha", "deep") & """", TreeSearchEngine.JumpCommandText)
            SelectNode(form.FolderTree2, form.FolderTree2.Nodes(0))
            form.MainTabs.SelectedIndex = 4
            links.Text = TreeSearchEngine.JumpCommandText
            links.Select() : links.Select(0, 0) : Idle()
            Click(form.MenuItem072)
            Assert.Equal({"0", "deep"}, {form.MainTabs.SelectedIndex.ToString(), form.FolderTree2.SelectedNode.Text})
        Finally
            Finish(form)
        End Try
    End Sub

    ' ---------------------------------------------------------------- click behaviour

    <Fact>
    Public Sub ClickBehaviourOptionsSwitchTheRestoreOffAndOn()
        Dim form As MainForm = Start(Data)
        Dim tv As TreeView = form.FolderTree2
        Dim leaveAndComeBack = Function() As String
            SelectItem(form.FileListView, 2)
            SelectNode(tv, tv.Nodes(0).Nodes(0))
            SelectNode(tv, tv.Nodes(0))
            Return Items(form.FileListView)
        End Function
        Dim tabAwayAndBack = Function() As Control
            form.FileListView.Select() : Idle()
            Click(form.MenuItem392)
            Click(form.MenuItem402)
            Return form.ToolStripContainer.ActiveControl
        End Function
        Try
            ' With replay disabled nothing is recorded, so the first item is selected again.
            Click(form.LanguageMenuItem)
            Assert.Equal("alpha*,beta,top.txt", leaveAndComeBack())
            Click(form.SortDescendingMenuItem)
            Assert.Equal("alpha,beta,top.txt*", leaveAndComeBack())

            ' A tab click gives the focus back to the control that had it on that page.
            Assert.Same(form.FileListView, tabAwayAndBack())
            Click(form.SortByDateMenuItem)
            Assert.NotSame(form.FileListView, tabAwayAndBack())
        Finally
            Finish(form)
        End Try
    End Sub

    ' ---------------------------------------------------------------- pages 2 and 3

    <Fact>
    Public Sub PagesTwoAndThreeShowLinkAndReset()
        Dim form As MainForm = Start(Data)
        Dim tv As TreeView = form.FolderTree2
        Try
            SelectNode(tv, tv.Nodes(0).Nodes(0))
            Click(form.MenuItem432)
            Assert.Equal({"1", "alpha(deep)", "2:alpha"}, {form.MainTabs.SelectedIndex.ToString(), Tree(form.FolderTree), form.SecondTabPage.Text})

            ' Linked, page 2 follows the node selected on page 1.
            Click(form.MenuItem402)
            Click(form.MenuItem452)
            SelectNode(tv, tv.Nodes(0).Nodes(1))
            Assert.Equal("beta", Tree(form.FolderTree))
            Click(form.MenuItem392)
            Assert.Equal("b1.log*", Items(form.DetailListView))

            Click(form.MenuItem402)
            SelectNode(tv, tv.Nodes(0).Nodes(0))
            Click(form.MenuItem442)
            Assert.Equal({"2", "alpha(deep)"}, {form.MainTabs.SelectedIndex.ToString(), Tree(form.ItemTree)})

            Click(form.MenuItem472)
            Click(form.MenuItem482)
            Assert.Equal("", Tree(form.FolderTree) & Tree(form.ItemTree))
            Assert.Equal({"2:ページ", "3:ページ"}, {form.SecondTabPage.Text, form.MainTabs.TabPages(2).Text})
        Finally
            Finish(form)
        End Try
    End Sub

End Class
