Imports System.IO
Imports System.Reflection

''' <summary>Tree maintenance jobs: sort, join/split, delimiters, rebuild, list rebuild, icons, root, existence, adding a folder.</summary>
Public Class TreeJobsTests
    Private Const Sep As Char = ChrW(1)
    Private Const Term As Char = ChrW(2)
    Private Shared ReadOnly Messages As New List(Of String)
    Private Shared ReadOnly Plain() As String = {"2`B", "0`A", "1@a1.txt", "0`C", "1`D", "1@d1.txt", "0@f2.txt", "3Bf1.txt"}

    ''' <summary>Folder ...\R with A\a1.txt, B, C\D\d1.txt, f1.txt, f2.txt, and beside it R.drb holding records.</summary>
    Private Shared Function MakeTree(ByVal records() As String) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "jbt" & Guid.NewGuid().ToString("N"), "R")
        For Each d As String In {"A", "B", Path.Combine("C", "D")}
            Directory.CreateDirectory(Path.Combine(root, d))
        Next
        For Each f As String In {Path.Combine("A", "a1.txt"), Path.Combine("C", "D", "d1.txt"), "f1.txt", "f2.txt"}
            File.WriteAllText(Path.Combine(root, f), "x")
        Next
        Dim header As String = "1" & Sep & Term & "0123@`  " & New String(" "c, 82) & "  A" & New String("0"c, 160)
        Dim s() As String = {"0".PadRight(32) & "00000000", "DirBasic".PadRight(32) & "00000000", "", "", "0000",
                "Dir3" & header & root & Sep & "1`R" & Sep & String.Join(Sep, records) & Sep}
        File.WriteAllText(root & ".drb", "00000006" & String.Concat(s.Select(Function(x) x.Length.ToString("X8"))) & String.Concat(s), New Text.UTF8Encoding(True))
        Return root
    End Function

    ''' <summary>Starts the program and opens drb through 閉じて開く, typing the path into the file dialog.</summary>
    Private Shared Function Open(ByVal drb As String) As MainForm
        Messages.Clear()
        Dim form As MainForm = StartProgram()
        ' A larger window keeps Mono's ListView.EnsureVisible from failing in a tiny list.
        form.Size = New Drawing.Size(1000, 700)
        ' What the message loop's first idle does before a user can click.
        Utilities.OnApplicationIdle(Nothing, EventArgs.Empty)
        Dim dlg As FileDialog = form.ImportFileDialog
        Run(Sub() form.SaveItem.PerformClick(),
            Function(f)
                If f.GetType().Name <> "DialogForm" Then Return False
                Dim field = Function(n As String) GetType(FileDialog).GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg)
                DirectCast(field("fileNameComboBox"), ComboBox).Text = drb
                Click(DirectCast(field("openSaveButton"), Button))
                Return True
            End Function)
        Return form
    End Function

    ''' <summary>Closes the program, puts back the module state the jobs change and deletes the temp folder of root.</summary>
    Private Shared Sub Finish(ByVal form As MainForm, ByVal root As String)
        CloseProgram(form)
        Utilities.LoadState = 0
        NorveRaFormat.DataText = ""
        TreeSearchEngine.ColumnOffset = 0 : TreeSearchEngine.ItemBlockSize = 16 : TreeSearchEngine.ScrollPosition = 0
        TreeSearchEngine.PageSize = 16 : TreeSearchEngine.AddedCount = 0 : TreeSearchEngine.FoundTotal = 0
        TreeSearchEngine.ViewKind = 3 : TreeSearchEngine.ErrorCount = 0 : TreeSearchEngine.SkipCount = 0
        If root IsNot Nothing Then Directory.Delete(Path.GetDirectoryName(root), True)
    End Sub

    ''' <summary>Runs job and its worker. Each modal form is offered to the next answer; any other is noted in
    ''' Messages and closed (a message box with OK).</summary>
    Private Shared Sub Run(ByVal job As Action, ByVal ParamArray answers() As Func(Of Form, Boolean))
        Dim done As New HashSet(Of Form)
        Dim index As Integer = 0
        Dim busy As Boolean = False
        Dim offer As EventHandler =
            Sub()
                If busy Then Return
                busy = True
                Try
                    Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Visible AndAlso Not TypeOf x Is MainForm AndAlso Not done.Contains(x))
                    If f IsNot Nothing AndAlso f.IsHandleCreated Then
                        done.Add(f)
                        If index < answers.Length AndAlso answers(index)(f) Then
                            index += 1
                        Else
                            Messages.Add(If(BoxText(f), f.GetType().Name))
                            If BoxText(f) Is Nothing Then f.BeginInvoke(New Action(AddressOf f.Close)) Else Press(f, "OK")
                        End If
                    End If
                Finally
                    busy = False
                End Try
            End Sub
        ' A Mono modal loop can starve timers while it keeps raising Idle, so both offer the open form.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, offer
        AddHandler Application.Idle, offer
        timer.Start()
        Try
            job()
            WaitForWorker()
        Finally
            RemoveHandler Application.Idle, offer
            timer.Dispose()
        End Try
        Pump()
    End Sub

    Private Shared Function BoxText(ByVal f As Form) As String
        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, Nothing, CStr(field.GetValue(f)))
    End Function

    Private Shared Sub Click(ByVal b As Button)
        b.BeginInvoke(New Action(AddressOf b.PerformClick))
    End Sub

    ''' <summary>Clicks the button of f captioned caption, or else its first button.</summary>
    Private Shared Sub Press(ByVal f As Form, ByVal caption As String)
        Dim buttons = f.Controls.OfType(Of Button)()
        Click(If(buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = caption), buttons.First()))
    End Sub

    ''' <summary>An answer for a message box: notes its text and presses OK.</summary>
    Private Shared Function Confirm() As Func(Of Form, Boolean)
        Return Function(f)
                   If BoxText(f) Is Nothing Then Return False
                   Messages.Add(BoxText(f))
                   Press(f, "OK")
                   Return True
               End Function
    End Function

    Private Shared Function Dialog(Of T As Form)(ByVal action As Action(Of T)) As Func(Of Form, Boolean)
        Return Function(f)
                   If Not TypeOf f Is T Then Return False
                   action(DirectCast(f, T))
                   Return True
               End Function
    End Function

    ''' <summary>Focuses the folder tree, selects the node named text (the root for Nothing), opens the menus above item
    ''' the way a user does and clicks it, answering what shows.</summary>
    Private Shared Sub Choose(ByVal form As MainForm, ByVal text As String, ByVal item As ToolStripMenuItem, ByVal ParamArray answers() As Func(Of Form, Boolean))
        form.FolderTree2.Select()
        form.FolderTree2.SelectedNode = If(text Is Nothing, form.FolderTree2.Nodes(0), Find(form.FolderTree2.Nodes, text))
        Pump()
        Utilities.OnApplicationIdle(Nothing, EventArgs.Empty)
        Dim chain As New List(Of ToolStripMenuItem)
        Dim owner As ToolStripMenuItem = TryCast(item.OwnerItem, ToolStripMenuItem)
        Do While owner IsNot Nothing
            chain.Insert(0, owner)
            owner = TryCast(owner.OwnerItem, ToolStripMenuItem)
        Loop
        chain.ForEach(Sub(m) m.ShowDropDown())
        Assert.True(item.Enabled, item.Text)
        chain.AsEnumerable().Reverse().ToList().ForEach(Sub(m) m.HideDropDown())
        Run(Sub() item.PerformClick(), answers)
    End Sub

    Private Shared Function Find(ByVal nodes As TreeNodeCollection, ByVal text As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text = text Then Return n
            Dim r As TreeNode = Find(n.Nodes, text)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    ''' <summary>The folder tree as "R[A,B,C[D]]".</summary>
    Private Shared Function Tree(ByVal nodes As TreeNodeCollection) As String
        Return String.Join(",", nodes.Cast(Of TreeNode).Select(Function(n) n.Text & If(n.Nodes.Count > 0, "[" & Tree(n.Nodes) & "]", "")))
    End Function

    ''' <summary>The records after the root path, with | and # for the delimiters.</summary>
    Private Shared Function Records() As String
        Dim d As String = NorveRaFormat.DataText
        Return d.Substring(d.IndexOf(NorveRaFormat.SeparatorChar) + 1).Replace(NorveRaFormat.SeparatorChar, "|"c).Replace(NorveRaFormat.TerminatorChar, "#"c)
    End Function

    Private Shared Function Items(ByVal form As MainForm) As String
        Return String.Join(",", form.FileListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & If(i.Selected, "*", "")))
    End Function

    <Fact>
    Public Sub SortMenuOrdersFoldersAndFilesByName()
        Dim root As String = MakeTree(Plain)
        Dim form As MainForm = Open(root & ".drb")
        Try
            Choose(form, Nothing, form.FontItem)
            Assert.Equal("R[A,B,C[D]]", Tree(form.FolderTree2.Nodes))
            Assert.Equal("1`R|2`A|1@a1.txt|0`B|0`C|1`D|1@d1.txt|0Bf1.txt|3@f2.txt|", Records())
            Assert.Equal("A,B,C,f1.txt,f2.txt", Items(form).Replace("*", ""))
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub SortKeysIconExtensionAndLongLists()
        Dim root As String = MakeTree({"2bB", "0`A", "0cC", "0@f2.txt", "0Bf1.doc", "0Af3.txt", "3Cf0"})
        Dim form As MainForm = Open(root & ".drb")
        Try
            Choose(form, Nothing, form.LineItem)
            Assert.Equal("1`R|2cC|0bB|0`A|0Cf0|0Bf1.doc|0Af3.txt|3@f2.txt|", Records())
            Choose(form, Nothing, form.CommentItem)
            Assert.Equal("1`R|2cC|0bB|0`A|0Bf1.doc|0Af3.txt|0@f2.txt|3Cf0|", Records())
        Finally
            Finish(form, root)
        End Try
        ' More than 30 files go through the heap sort.
        root = MakeTree(Enumerable.Range(0, 40).Select(Function(k) If(k = 0, "2", If(k = 39, "3", "0")) & "@n" & ((k * 17) Mod 40).ToString("00")).ToArray())
        form = Open(root & ".drb")
        Try
            Choose(form, Nothing, form.ImageItem)
            Assert.Equal(String.Join(",", Enumerable.Range(0, 40).Select(Function(k) "n" & k.ToString("00"))), Items(form).Replace("*", ""))
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub JoinAndSplitMenusFoldAndUnfoldChains()
        Dim root As String = MakeTree(Plain)
        Dim form As MainForm = Open(root & ".drb")
        Try
            Choose(form, "C", form.HistoryItem)
            Assert.Equal("R[B,A,C/D]", Tree(form.FolderTree2.Nodes))
            Choose(form, "C/D", form.ThemeItem)
            Assert.Equal("R[B,A,C[D]]", Tree(form.FolderTree2.Nodes))
            Assert.Contains("|0nC|1`D|1@d1.txt|", Records())
            Choose(form, Nothing, form.TabItem)
            Assert.Contains("|0`C/D|1@d1.txt|", Records())
            Choose(form, Nothing, form.PageItem)
            Assert.Equal("R[B,A,C[D]]", Tree(form.FolderTree2.Nodes))
            Choose(form, "D", form.RecentItem)
            Assert.Equal("R[B,A,C/D]", Tree(form.FolderTree2.Nodes))
            Assert.Equal("1`R|2`B|0`A|1@a1.txt|0`C/D|1@d1.txt|0@f2.txt|3Bf1.txt|", Records())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub DelimiterDialogRewritesTheDataAndItsDescriptions()
        Dim root As String = MakeTree({"2`A", "1@a1.txt" & Term & "x" & ChrW(3) & "y", "3@f1.txt"})
        Dim form As MainForm = Open(root & ".drb")
        Try
            Choose(form, Nothing, form.ContentsItem, Dialog(Of SeparatorDialog)(
                Sub(d)
                    d.FirstSeparatorBox.SelectedIndex = 3
                    d.SubstituteBox1.Text = "!"
                    Click(d.OkButton)
                End Sub), Confirm())
            Assert.Equal(ChrW(3), NorveRaFormat.SeparatorChar)
            Assert.Equal("1`R|2`A|1@a1.txt#x!y|3@f1.txt|", Records())
            Assert.Equal("R[A]", Tree(form.FolderTree2.Nodes))
            Assert.Equal("第1区切りコード,代替コードの変更を完了しました", Messages.Last())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub RebuildTreeUpdatesFromDiskInNameOrder()
        Dim root As String = MakeTree(Plain)
        Dim form As MainForm = Open(root & ".drb")
        Try
            Directory.Delete(Path.Combine(root, "B"))
            Directory.CreateDirectory(Path.Combine(root, "E"))
            File.WriteAllText(Path.Combine(root, "e.doc"), "x")
            Choose(form, Nothing, form.SearchItem, Dialog(Of RenewalDialog)(
                Sub(d)
                    d.TreeTabs.SelectedIndex = 1
                    d.RenewSortNodesCheck.Checked = True
                    Click(d.RunButton)
                End Sub))
            Assert.Equal("R[A,C[D],E]", Tree(form.FolderTree2.Nodes))
            Assert.Equal("1`R|2`A|1@a1.txt|0`C|1`D|1@d1.txt|0`E|0@e.doc|0Bf1.txt|3@f2.txt|", Records())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub ListRebuildDialogsRegisterAndDropEntries()
        Dim root As String = MakeTree(Plain)
        Dim form As MainForm = Open(root & ".drb")
        Try
            Directory.Delete(Path.Combine(root, "B"))
            File.Delete(Path.Combine(root, "f1.txt"))
            File.WriteAllText(Path.Combine(root, "g.txt"), "x")
            ' Files: g.txt from the disk joins, the missing f1.txt (row 1) leaves.
            Choose(form, Nothing, form.OptionsItem, Dialog(Of FolderRebuildDialog)(
                Sub(d) d.BeginInvoke(New Action(
                    Sub()
                        d.AddAllButton.PerformClick()
                        d.RegisterList.ClearSelected() : d.RegisterList.SetSelected(1, True)
                        d.DelButton.PerformClick()
                        d.OkButton.PerformClick()
                    End Sub))))
            ' Folders: the missing B (row 0) leaves, then C (now row 1) goes to the top.
            Choose(form, Nothing, form.SettingsItem, Dialog(Of FolderRebuildDialog)(
                Sub(d) d.BeginInvoke(New Action(
                    Sub()
                        d.RegisterList.ClearSelected() : d.RegisterList.SetSelected(0, True)
                        d.DelButton.PerformClick()
                        d.RegisterList.ClearSelected() : d.RegisterList.SetSelected(1, True)
                        d.TopButton.PerformClick()
                        d.OkButton.PerformClick()
                    End Sub))))
            Assert.Equal("R[C[D],A]", Tree(form.FolderTree2.Nodes))
            Assert.Equal("1`R|2`C|1`D|1@d1.txt|0`A|1@a1.txt|0@f2.txt|3@g.txt|", Records())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub IconChangeAndResetRewriteCodesAndDescriptions()
        Dim root As String = MakeTree({"2`A" & Term & "dA", "1Ba1.txt" & Term & "da", "0cC", "3@f1.txt"})
        Dim form As MainForm = Open(root & ".drb")
        Try
            Choose(form, Nothing, form.MenuItem11, Dialog(Of IconChangeDialog)(
                Sub(d)
                    d.FolderAfterCombo.SelectedIndex = 5
                    d.FileBeforeCombo.SelectedIndex = 16
                    d.FileAfterCombo.SelectedIndex = 3
                    Click(d.OkButton)
                End Sub))
            Assert.Equal("1`R|2eA#dA|1Ca1.txt#da|0cC|3Cf1.txt|", Records())
            Assert.Equal(5 * 14 + 4, Find(form.FolderTree2.Nodes, "A").ImageIndex)
            ' Icons back to 0 and the file descriptions go, the selected folder itself included.
            Choose(form, Nothing, form.MenuItem12, Dialog(Of ResetDialog)(
                Sub(d)
                    d.BothButton.Checked = True
                    d.FolderCheck.Checked = True
                    d.FolderIconCombo.SelectedIndex = 0
                    d.FileIconCombo.SelectedIndex = 0
                    d.ObjectTypeCombo.SelectedIndex = 1
                    Click(d.OkButton)
                End Sub))
            Assert.Equal("1`R|2`A#dA|1@a1.txt|0`C|3@f1.txt|", Records())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub IconChangeToTheExcludedFolderIconLeavesFolders()
        Dim root As String = MakeTree({"2bA", "1@a1.txt", "3@f1.txt"})
        Dim form As MainForm = Open(root & ".drb")
        Try
            ' E(対象外) as the folder target counts as no folder change in the dialog's OK rule.
            Choose(form, Nothing, form.MenuItem11, Dialog(Of IconChangeDialog)(
                Sub(d)
                    d.FolderBeforeCombo.SelectedIndex = 16
                    d.FolderAfterCombo.SelectedIndex = 14
                    d.FileBeforeCombo.SelectedIndex = 16
                    d.FileAfterCombo.SelectedIndex = 1
                    Click(d.OkButton)
                End Sub))
            Assert.Equal("1`R|2bA|1Aa1.txt|3Af1.txt|", Records())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub RootMaintenanceRebindsTheTree()
        Dim root As String = MakeTree(Plain)
        Dim other As String = root & "2"
        Directory.CreateDirectory(other)
        Dim form As MainForm = Open(root & ".drb")
        Try
            Choose(form, Nothing, form.ZoomOutItem, Dialog(Of RootPathDialog)(
                Sub(d)
                    d.PathTextBox.Text = other
                    Click(d.OkButton)
                End Sub))
            Assert.Equal(other & Sep & "1`R2" & Sep & "2`B", NorveRaFormat.DataText.Substring(0, other.Length + 9))
            Assert.Equal("R2[B,A,C[D]]", Tree(form.FolderTree2.Nodes))
            ' One level up: the parent becomes the root, the old root its only folder.
            Choose(form, Nothing, form.ZoomOutItem, Dialog(Of RootPathDialog)(
                Sub(d)
                    d.TabControl.SelectedIndex = 0
                    d.FolderCombo.SelectedIndex = 1
                    Click(d.OkButton)
                End Sub))
            Assert.Equal(Path.GetDirectoryName(root), NorveRaFormat.DataText.Substring(0, NorveRaFormat.DataText.IndexOf(Sep)))
            Assert.Equal(Path.GetFileName(Path.GetDirectoryName(root)) & "[R2[B,A,C[D]]]", Tree(form.FolderTree2.Nodes))
            Choose(form, "C", form.ToolbarItem, Confirm())
            Assert.Equal(Path.Combine(other, "C") & Sep & "1`C" & Sep & "1`D" & Sep & "1@d1.txt" & Sep, NorveRaFormat.DataText)
            Assert.Equal("C[D]", Tree(form.FolderTree2.Nodes))
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub OpenTimeRootFollowsTheDocumentFolder()
        Dim root As String = MakeTree(Plain)
        Dim inner As String = Path.Combine(root, "tree.drb")
        File.Move(root & ".drb", inner)
        Dim form As MainForm = Open(inner)
        Try
            Choose(form, Nothing, form.ZoomInItem, Dialog(Of OpenPathForm)(
                Sub(d)
                    d.FullRelativePathRadio.Checked = True
                    Click(d.ApplyButton)
                End Sub))
            Assert.Equal("3"c, NorveRaFormat.HeaderBuffer(0))
            Choose(form, Nothing, form.SaveAsItem)
        Finally
            Finish(form, Nothing)
        End Try
        ' Moved with its folder, the file opens onto the new place.
        Dim moved As String = root & "M"
        Directory.Move(root, moved)
        form = Open(Path.Combine(moved, "tree.drb"))
        Try
            Assert.Equal(moved & Sep & "1`RM" & Sep & "2`B", NorveRaFormat.DataText.Substring(0, moved.Length + 9))
            Assert.Equal("RM[B,A,C[D]]", Tree(form.FolderTree2.Nodes))
        Finally
            Finish(form, moved)
        End Try
    End Sub

    <Fact>
    Public Sub AddFolderListsThisSystemsFoldersAndAddsTheCurrentOne()
        Dim root As String = MakeTree(Plain)
        Dim form As MainForm = Open(root & ".drb"), saved As String = Environment.CurrentDirectory
        Dim listed As String() = Nothing
        Try
            Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(root, "G")).FullName
            Choose(form, Nothing, form.MenuItem17, Dialog(Of FolderPickerForm)(
                Sub(d)
                    listed = d.FolderComboBox.Items.Cast(Of String).ToArray()
                    d.FolderComboBox.SelectedIndex = Array.IndexOf(listed, "[ カレントディレクトリ ]")
                    Assert.True(d.AddButton.Enabled)
                    Click(d.AddButton)
                End Sub))
            Assert.Equal({"[ /]", "[ カレントディレクトリ ]", "[ ユーザー名\マイドキュメント ]"}, listed.Take(3))
            Assert.Equal("R[B,A,C[D],G]", Tree(form.FolderTree2.Nodes))
        Finally
            Environment.CurrentDirectory = saved
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub ExistenceChecksMarkMissingEntries()
        Dim root As String = MakeTree(Plain)
        Dim form As MainForm = Open(root & ".drb")
        Try
            Directory.Delete(Path.Combine(root, "B"))
            File.Delete(Path.Combine(root, "f1.txt"))
            Choose(form, Nothing, form.MenuItem28)
            Assert.Equal("B*,A,C,f2.txt,f1.txt", Items(form))
            Assert.Equal(10, Find(form.FolderTree2.Nodes, "B").ImageIndex)
            Choose(form, Nothing, form.MenuItem30)
            Assert.Equal("B,A,C,f2.txt,f1.txt*", Items(form))
            Choose(form, Nothing, form.MenuItem29)
            Assert.Equal(0, Find(form.FolderTree2.Nodes, "B").ImageIndex)
        Finally
            Finish(form, root)
        End Try
    End Sub
End Class
