Imports System.IO
Imports System.Reflection

''' <summary>
''' Jobs 12, 18, 19, 22, 28 and 29: editing the tree and its lists (add, rename, delete, move,
''' undo, icon marks). Each test writes a small .drb and opens it through 閉じて開く. Dialogs are
''' answered from Application.Idle, which also runs inside a modal loop; the program's own idle
''' handler is detached and run by the tests between steps (Idle).
''' </summary>
<Collection("EditJobs"), CollectionDefinition("EditJobs", DisableParallelization:=True)>
Public Class EditJobsTests

    Private Shared ReadOnly Sep As Char = ChrW(1), Term As Char = ChrW(2)
    Private Shared _pending As Func(Of Form, Boolean)
    Private Shared _strays As New List(Of String)
    Private Shared _since As Date
    Private Shared _idle As EventHandler
    Private Shared _timer As Timer
    Private Shared _saved As List(Of Tuple(Of FieldInfo, Object))
    Private Shared _dir As String

    ''' <summary>The modules' plain fields (text, numbers, flags), which outlive a program start.</summary>
    Private Shared Function ModuleFields() As IEnumerable(Of FieldInfo)
        Return {GetType(NorveRaFormat), GetType(Utilities), GetType(TreeExporter), GetType(TreeSearchEngine)}.SelectMany(
            Function(t) t.GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)).Where(
            Function(f) Not f.IsLiteral AndAlso Not f.IsInitOnly AndAlso (f.FieldType.IsPrimitive OrElse f.FieldType Is GetType(String) OrElse f.FieldType.IsEnum))
    End Function

    ''' <summary>Starts the program with a tree rooted at a new temp folder; records are the root's group.</summary>
    Private Shared Function Start(ByVal records As String) As MainForm
        _saved = ModuleFields().Select(Function(f) Tuple.Create(f, f.GetValue(Nothing))).ToList()
        _dir = Path.Combine(Path.GetTempPath(), "ja" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(_dir)
        Dim form As MainForm = StartProgram()
        RemoveHandler Application.Idle, AddressOf Utilities.OnApplicationIdle
        form.Size = New System.Drawing.Size(1200, 950)   ' room for the lists: Mono's EnsureVisible fails when it must scroll
        _strays.Clear()
        _idle = Sub(sender, e) Dispatch(form)
        AddHandler Application.Idle, _idle
        _timer = New Timer With {.Interval = 200}
        AddHandler _timer.Tick, _idle
        _timer.Start()
        Dim file As String = Path.Combine(_dir, "t.drb")
        Dim header As String = "1" & Sep & Term & "0123@`  " & New String(" "c, 84) & "A" & String.Concat(Enumerable.Repeat("00000000", 20))
        Dim sections As String() = {"0".PadRight(32) & "00000000", "DirBasic".PadRight(32) & "00000000", "", "", "",
                                    "Dir3" & header & _dir & Sep & "1`" & Path.GetFileName(_dir) & Sep & records}
        System.IO.File.WriteAllText(file, "00000006" & String.Concat(sections.Select(Function(s) s.Length.ToString("X8"))) & String.Concat(sections), New System.Text.UTF8Encoding(True))
        Idle(form)
        Reply(Of Form)(Sub() form.SaveItem.PerformClick(),
            Sub(dlg)
                ' Mono's file dialog: the file-name box is the combo box left empty.
                Find(dlg, Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.Text = "").Text = file
                CType(Find(dlg, Function(c) TypeOf c Is Button AndAlso c.Text = "Open"), Button).PerformClick()
            End Sub)
        Idle(form)
        Return form
    End Function

    Private Shared Sub Finish(ByVal form As MainForm)
        _timer.Dispose()
        RemoveHandler Application.Idle, _idle
        CloseProgram(form)
        For Each f As Tuple(Of FieldInfo, Object) In _saved
            f.Item1.SetValue(Nothing, f.Item2)
        Next
        Directory.Delete(_dir, True)
        Assert.Empty(_strays)
    End Sub

    Private Shared Sub Dispatch(ByVal form As MainForm)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f Is form OrElse Not f.Visible Then Continue For
            Dim p As Func(Of Form, Boolean) = _pending
            If p IsNot Nothing AndAlso p(f) Then _since = Date.Now : Exit Sub
            If (Date.Now - _since).TotalSeconds > 5 Then
                ' A box nobody expected: note it and close it, so the test fails instead of hanging.
                Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                _strays.Add(f.GetType().Name & ":" & f.Text & If(text Is Nothing, "", ":" & CStr(text.GetValue(f))))
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>Runs action on the first dialog of type T that shows while job runs.</summary>
    Private Shared Sub Reply(Of T As Form)(ByVal job As Action, ByVal action As Action(Of T))
        Dim done As Boolean
        _since = Date.Now
        _pending = Function(f)
                       If done OrElse Not TypeOf f Is T Then Return False
                       done = True
                       action(DirectCast(f, T))
                       Return True
                   End Function
        Try
            job()
        Finally
            _pending = Nothing
        End Try
        Pump()
    End Sub

    Private Shared Sub Rename(ByVal job As Action, ByVal name As String)
        Reply(Of RenameForm2)(job, Sub(d)
                                       d.TitleBox.Text = name
                                       d.OkButton.PerformClick()
                                   End Sub)
    End Sub

    Private Shared Function Find(ByVal parent As Control, ByVal match As Func(Of Control, Boolean)) As Control
        For Each c As Control In parent.Controls
            If match(c) Then Return c
            Dim f As Control = Find(c, match)
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>What the program's message loop does when it falls idle.</summary>
    Private Shared Sub Idle(ByVal form As MainForm)
        Pump()
        form.UpdateToolbarState()
    End Sub

    ''' <summary>A mouse click on a tool bar button: Mono's PerformClick raises the button's Click only, not the bar's ItemClicked.</summary>
    Private Shared Sub ClickTool(ByVal item As ToolStripItem)
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(item.Owner, {New ToolStripItemClickedEventArgs(item)})
    End Sub

    ''' <summary>Selects a node of page 1 by its path below the root ("" is the root, "A>B" a grandchild).</summary>
    Private Shared Sub SelNode(ByVal form As MainForm, ByVal path As String)
        form.MainTabs.SelectedIndex = 0
        Dim n As TreeNode = form.FolderTree2.Nodes(0)
        For Each part As String In If(path = "", New String() {}, path.Split(">"c))
            n.Expand()
            n = n.Nodes.Cast(Of TreeNode).First(Function(c) c.Text = part)
        Next
        form.FolderTree2.Select()
        form.FolderTree2.SelectedNode = n
        Idle(form)
    End Sub

    Private Shared Sub SelItems(ByVal form As MainForm, ByVal ParamArray names As String())
        Dim lv As ListView = TreeSearchEngine.ItemList
        lv.Select()
        lv.SelectedItems.Clear()
        For Each it As ListViewItem In lv.Items
            it.Selected = names.Contains(it.Text)
        Next
        Idle(form)
    End Sub

    ''' <summary>DataText after the root record, separators shown as "|" and description marks as "~".</summary>
    Private Shared Function Data() As String
        Dim d As String = NorveRaFormat.DataText
        Return d.Substring(d.IndexOf(Sep, d.IndexOf(Sep) + 1) + 1).Replace(Sep, "|"c).Replace(Term, "~"c)
    End Function

    Private Shared Function Tree(ByVal n As TreeNodeCollection) As String
        Return String.Join(",", n.Cast(Of TreeNode).Select(Function(t) t.Text & If(t.Nodes.Count > 0, "(" & Tree(t.Nodes) & ")", "")))
    End Function

    Private Shared Function Items() As String
        Return String.Join(",", TreeSearchEngine.ItemList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
    End Function

    <Fact>
    Public Sub AddItemsFromTheSubmenuAndTheOutlinerBar()
        Dim form As MainForm = Start("2`A" & Sep & "1`A1" & Sep & "1@a.txt" & Sep & "0`B" & Sep & "3@f.txt" & Sep)
        Try
            SelNode(form, "")
            Reply(Of AddItemForm)(Sub() form.SenaryMenuItem.PerformClick(),
                Sub(d)
                    d.TitleTextBox.Text = "x" & vbCrLf & "B" & vbCrLf & "y"
                    d.DirButton.PerformClick()
                    Assert.Equal("既存項目名: B" & vbCrLf, d.RejectedTextBox.Text)
                    d.OkButton.PerformClick()
                End Sub)
            Assert.Equal("A,B,x,y,f.txt", Items())
            SelNode(form, "A")
            Rename(Sub() form.DenaryMenuItem.PerformClick(), "n.txt")
            SelNode(form, "A>A1")
            Rename(Sub() form.SeptenaryMenuItem.PerformClick(), "A0")
            SelNode(form, "B")
            Rename(Sub() form.UndenaryMenuItem.PerformClick(), "Z")
            SelNode(form, "A")
            Rename(Sub() ClickTool(form.MainToolStrip2.Items("Tbb_AppendFolder")), "N")
            Assert.Equal("2`A|2`A0|0`A1|1@a.txt|0`N|3@n.txt|0`B|0`x|0`y|0`Z|3@f.txt|", Data())
            Assert.Equal(Path.GetFileName(_dir) & "(A(A0,A1,N),B,x,y,Z)", Tree(form.FolderTree2.Nodes))
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub RenameTheSelectedNodeAndItem()
        Dim form As MainForm = Start("2`A" & Term & "note" & Sep & "1@a.txt" & Sep & "0`B" & Sep & "3@f.txt" & Sep)
        Try
            SelNode(form, "A")
            Rename(Sub() form.OctonaryMenuItem.PerformClick(), "Q")
            SelNode(form, "")
            SelItems(form, "f.txt")
            Rename(Sub() ClickTool(form.MainToolStrip2.Items("Tbb_Rename")), "g.txt")
            Assert.Equal("2`Q~note|1@a.txt|0`B|3@g.txt|", Data())
            Assert.Equal("Q,B,g.txt", Items())
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub RenameKeepsMarksAndRefusesRootJoinedAndTakenNames()
        Dim form As MainForm = Start("2`J" & NorveRaFormat.DirectorySeparator & "K" & Sep & "0`B" & Sep & "0`C" & Sep & "3@f.txt" & Sep)
        Try
            ' A chosen mark goes in front of the name, and opening the dialog again selects it.
            SelNode(form, "")
            SelItems(form, "f.txt")
            Reply(Of RenameForm2)(Sub() form.OctonaryMenuItem.PerformClick(), Sub(d)
                                                                                 d.SymbolButton4.PerformClick()
                                                                                 d.TitleBox.Text = "m.txt"
                                                                                 d.OkButton.PerformClick()
                                                                             End Sub)
            Assert.Equal("●_m.txt", Items().Split(","c).Last())
            SelItems(form, "●_m.txt")
            Reply(Of RenameForm2)(Sub() form.OctonaryMenuItem.PerformClick(), Sub(d)
                                                                                 Assert.Equal("m.txt", d.TitleBox.Text)
                                                                                 Assert.Equal(System.Drawing.Color.LightGreen, d.SymbolButton4.BackColor)
                                                                                 d.CancelButton.PerformClick()
                                                                             End Sub)
            ' A taken name asks again with the reason; cancelling leaves the data as it was.
            Dim before As String = Data()
            SelNode(form, "B")
            Dim prompts As New List(Of String)
            _pending = Function(f)
                           Dim d As RenameForm2 = TryCast(f, RenameForm2)
                           If d Is Nothing Then Return False
                           prompts.Add(d.PromptLabel.Text)
                           If prompts.Count = 1 Then d.TitleBox.Text = "c" : d.OkButton.PerformClick() Else d.CancelButton.PerformClick()
                           Return True
                       End Function
            form.OctonaryMenuItem.PerformClick()
            _pending = Nothing
            Assert.Equal(2, prompts.Count)
            Assert.StartsWith("同名の既存項目があります: c", prompts(1))
            ' The root and a joined folder ("J/K") are refused with a message box.
            For Each node As String In {"", "J" & NorveRaFormat.DirectorySeparator & "K"}
                SelNode(form, node)
                Dim title As String = Nothing
                Reply(Of Form)(Sub() form.OctonaryMenuItem.PerformClick(), Sub(box)
                                                                              title = box.GetType().Name & ":" & box.Text
                                                                              box.Close()
                                                                          End Sub)
                Assert.Equal("MessageBoxForm:オブジェクト名の変更", title)
            Next
            Assert.Equal(before, Data())
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub DeleteNodesAndItems()
        Dim form As MainForm = Start("2`A" & Sep & "1@a.txt" & Sep & "0`B" & Sep & "0`C" & Sep & "0@f.txt" & Sep & "0@g.txt" & Sep & "3@h.txt" & Sep)
        Try
            SelNode(form, "A")
            form.MenuItem18.PerformClick()
            Assert.Equal("2`B|0`C|0@f.txt|0@g.txt|3@h.txt|", Data())
            Assert.Equal("B", form.FolderTree2.SelectedNode.Text)
            SelNode(form, "")
            SelItems(form, "C", "g.txt")
            form.MenuItem21.PerformClick()
            Assert.Equal("2`B|0@f.txt|3@h.txt|", Data())
            SelItems(form, "h.txt")
            form.MenuItem23.PerformClick()
            Assert.Equal("1@h.txt|", Data())
            SelItems(form, "h.txt")
            ClickTool(form.MainToolStrip2.Items("Tbb_Delete"))
            Assert.Equal("", Data())
            Assert.Equal(0, form.FolderTree2.Nodes(0).Nodes.Count)
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub DeleteAllItemsTakesTheFoldersBelowToo()
        Dim form As MainForm = Start("2`A" & Sep & "1`A1" & Sep & "1@a.txt" & Sep & "3@f.txt" & Sep)
        Try
            SelNode(form, "")
            SelItems(form, "f.txt")
            form.MenuItem22.PerformClick()
            Assert.Equal("", Data())
            Assert.Equal("", Items())
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub MoveItemsAndNodesUpAndDown()
        Dim form As MainForm = Start("2`A" & Sep & "1@a.txt" & Sep & "0`B" & Sep & "0@f.txt" & Sep & "3@g.txt" & Sep)
        Try
            SelNode(form, "A")
            form.MenuItem20.PerformClick()
            Assert.Equal("2`B|0`A|1@a.txt|0@f.txt|3@g.txt|", Data())
            SelNode(form, "")
            SelItems(form, "g.txt")
            form.MenuItem19.PerformClick()
            Assert.Equal("B,A,g.txt,f.txt", Items())
            SelItems(form, "g.txt")
            ClickTool(form.MainToolStrip2.Items("Tbb_MoveDown"))
            Assert.Equal("2`B|0`A|1@a.txt|0@f.txt|3@g.txt|", Data())
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub MoveButtonsFollowThePageShownNow()
        Dim form As MainForm = Start("2@f.txt" & Sep & "3@g.txt" & Sep)
        Try
            ' Opening the page menu on a movable text page leaves "previous" allowed there.
            form.MainTabs.SelectedIndex = 4
            Idle(form)
            Utilities.Options.PageMenuItem.ShowDropDown()
            Pump()
            Utilities.Options.PageMenuItem.HideDropDown()
            SelNode(form, "")
            SelItems(form, "g.txt")
            ClickTool(form.MainToolStrip2.Items("Tbb_MoveUp"))
            Assert.Equal("g.txt,f.txt", Items())
            Assert.Equal("4:無題", form.MainTabs.TabPages(3).Text)
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub UndoSwapsWithTheLastChangeAndRedoes()
        Dim form As MainForm = Start("2`A" & Sep & "3@f.txt" & Sep)
        Try
            Assert.False(form.PasteItem.Enabled)
            SelNode(form, "A")
            Rename(Sub() form.OctonaryMenuItem.PerformClick(), "Q")
            Idle(form)
            Assert.Equal("ノードの変更を元に戻す(&Z)", form.PasteItem.Text)
            Dim undoImage As System.Drawing.Image = form.SecondToolStrip.Items("Tbb_UD").Image
            form.PasteItem.PerformClick()
            Idle(form)
            Assert.Equal("2`A|3@f.txt|", Data())
            Assert.Equal("A", form.FolderTree2.SelectedNode.Text)
            Assert.Equal("ノードの変更のやり直し(&Z)", form.PasteItem.Text)
            Assert.NotSame(undoImage, form.SecondToolStrip.Items("Tbb_UD").Image)
            ClickTool(form.SecondToolStrip.Items("Tbb_UD"))
            Idle(form)
            Assert.Equal("2`Q|3@f.txt|", Data())
            Assert.Equal(Path.GetFileName(_dir) & "(Q)", Tree(form.FolderTree2.Nodes))
        Finally
            Finish(form)
        End Try
    End Sub

    <Fact>
    Public Sub SetIconMarksOnNodesAndItems()
        Dim form As MainForm = Start("2`A" & Term & "note" & Sep & "0`B" & Sep & "3@f.txt" & Sep)
        Try
            SelNode(form, "A")
            Dim look As Integer = form.FolderTree2.SelectedNode.ImageIndex   ' the icon group is the image index over ImageStride
            form.FrenchItem.PerformClick()
            Assert.Equal(NorveRaFormat.ImageStride + look, form.FolderTree2.SelectedNode.ImageIndex)
            SelNode(form, "")
            SelItems(form, "B", "f.txt")
            form.SplitToolButton.DropDownItems("T5").PerformClick()
            Assert.Equal("2aA~note|0eB|3Ef.txt|", Data())
            Assert.Equal(5 * NorveRaFormat.ImageStride + 2, TreeSearchEngine.ItemList.Items(2).ImageIndex)
            ' The split button repeats the last mark.
            SelNode(form, "A")
            form.SplitToolButton.PerformButtonClick()
            Assert.Equal("2eA~note|0eB|3Ef.txt|", Data())
        Finally
            Finish(form)
        End Try
    End Sub
End Class
