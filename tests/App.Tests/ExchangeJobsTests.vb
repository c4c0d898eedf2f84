Imports System.IO
Imports System.Reflection

''' <summary>
''' Jobs 8, 9, 24, 26, 34, 56 and 57: moving tree data in and out as outline text, clipboard data,
''' path lists and dropped files. The program's idle handler polls the clipboard, and under
''' Mono/X11 that poll can stall for minutes while this process owns the clipboard, so these tests
''' detach it and refresh the menus themselves (Settle). The program keeps its state in modules,
''' so no other test class may run beside this one.
''' </summary>
<Collection("ExchangeJobs"), CollectionDefinition("ExchangeJobs", DisableParallelization:=True)>
Public Class ExchangeJobsTests

    Private Shared ReadOnly Sep As Char = ChrW(1), Term As Char = ChrW(2)
    Private Shared ReadOnly Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Shared Function Start(ByRef root As String) As MainForm
        root = Path.Combine(Path.GetTempPath(), "jc" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(root)
        Dim form As MainForm = StartProgram()
        RemoveHandler Application.Idle, AddressOf Utilities.OnApplicationIdle
        Settle(form)
        Return form
    End Function

    Private Shared Sub Finish(ByVal form As MainForm, ByVal root As String)
        form.MainTabs.SelectedIndex = 0
        Clipboard.Clear()
        CloseProgram(form)
        NorveRaFormat.DataText = ""
        Directory.Delete(root, True)
    End Sub

    Private Shared Sub Settle(ByVal form As MainForm)
        Pump()
        form.UpdateToolbarState()
    End Sub

    ''' <summary>Puts DataText on the clipboard in the clipD001 layout that ReadClipboardData reads.</summary>
    Private Shared Sub SetClip(ByVal data As String)
        Dim body As String = "Dir31" & Sep & Term & "0123@`  " & New String(" "c, 245) & data
        Clipboard.SetDataObject(New DataObject("clipD001", body.Length.ToString("X8") & body), True)
    End Sub

    ''' <summary>The root folder holds folder A (with a.txt, noted "note a") and file b.txt.</summary>
    Private Shared Function Sample(ByVal root As String) As String
        Return root & Sep & "1`" & Path.GetFileName(root) & Sep & "2`A" & Sep & "1@a.txt" & Term & "note a" & Sep & "3@b.txt" & Sep
    End Function

    ''' <summary>Loads Sample by pasting it into the empty document.</summary>
    Private Shared Sub LoadSample(ByVal form As MainForm, ByVal root As String)
        SetClip(Sample(root))
        form.MenuItem16.PerformClick()
        Settle(form)
    End Sub

    Private Shared Function Data() As String
        Return NorveRaFormat.DataText.Replace(Sep, "|"c).Replace(Term, "~"c)
    End Function

    Private Shared Sub SelectNode(ByVal form As MainForm, ByVal node As TreeNode)
        form.FolderTree2.Select()
        form.FolderTree2.SelectedNode = node
        Settle(form)
    End Sub

    Private Shared Sub SelectAllListItems(ByVal form As MainForm)
        form.FileListView.Select()
        For Each item As ListViewItem In form.FileListView.Items
            item.Selected = True
        Next
        Settle(form)
    End Sub

    ''' <summary>Types file into Mono's open/save dialog and accepts it.</summary>
    Private Shared Function PickFile(ByVal file As String) As Action(Of Form)
        Return Sub(f)
                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function

    ''' <summary>Closes a message box and returns its text.</summary>
    Private Shared Function MessageOf(ByVal job As Action) As String
        Dim text As String = Nothing
        Answer(Of Form)(job,
                       Sub(f)
                           text = CStr(f.GetType().GetField("msgbox_text", Flags).GetValue(f))
                           f.Close()
                       End Sub, "MessageBoxForm")
        Return text
    End Function

    ''' <summary>Drags paths over the form and drops them, as Explorer would.</summary>
    Private Shared Sub Drop(ByVal form As MainForm, ByVal ParamArray paths As String())
        Dim args As New DragEventArgs(New DataObject(DataFormats.FileDrop, paths.Clone()), 1, form.Left + 60, form.Top + 60, DragDropEffects.Copy Or DragDropEffects.Move, DragDropEffects.None)
        GetType(Form).GetMethod("OnDragOver", Flags).Invoke(form, New Object() {args})
        Assert.Equal(DragDropEffects.Copy, args.Effect)
        GetType(Form).GetMethod("OnDragDrop", Flags).Invoke(form, New Object() {args})
        Pump()
    End Sub

    Private Shared Function Offered(ByVal form As MainForm) As ToolStripItem()
        Return form.ListContextMenu.Items.Cast(Of ToolStripItem)().Where(Function(m) m.Available).ToArray()
    End Function

    Private Shared Sub ClickToolbar(ByVal item As ToolStripItem)
        GetType(ToolStrip).GetMethod("OnItemClicked", Flags).Invoke(item.Owner, New Object() {New ToolStripItemClickedEventArgs(item)})
    End Sub

    <Fact>
    Public Sub ExportSelectedFolderWritesOutlineTextFile()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Dim file As String = Path.Combine(root, "out.txt")
        Try
            LoadSample(form, root)
            SelectNode(form, form.FolderTree2.Nodes(0))
            Answer(Of Form)(Sub() Answer(Of ExportDialog)(Sub() form.MenuItem393.PerformClick(),
                                                        Sub(d)
                                                            d.OutputCombo.SelectedIndex = 0
                                                            d.OkButton.PerformClick()
                                                        End Sub),
                           PickFile(file), "DialogForm")
            Dim lines As String() = IO.File.ReadAllText(file).Split({vbCrLf}, StringSplitOptions.None)
            Assert.Equal(7, lines.Length)
            Assert.Equal({"." & Path.GetFileName(root), "..A"}, lines.Take(2))
            Assert.Equal({"...a.txt", "note a"}, lines.Skip(3).Take(2))
            Assert.Equal("..b.txt", lines(6))
            ' The files of a folder follow a marker line one level below the folder.
            Assert.Equal("." & lines(5), lines(2))
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub ImportUnderSelectedNodeAddsANewChildHoldingTheTextFile()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Dim file As String = Path.Combine(root, "in.txt")
        IO.File.WriteAllText(file, ".K" & vbCrLf & "..L" & vbCrLf & "body")
        Try
            LoadSample(form, root)
            SelectNode(form, form.FolderTree2.Nodes(0).Nodes(0))
            Clipboard.Clear()
            Answer(Of Form)(Sub() Answer(Of TextImportForm)(Sub() form.MenuItem383.PerformClick(),
                                                          Sub(d)
                                                              d.LocationCombo.SelectedIndex = 0
                                                              d.AppendChildButton.PerformClick()
                                                          End Sub),
                           PickFile(file), "DialogForm")
            WaitForWorker()
            Dim added As TreeNode = form.FolderTree2.Nodes(0).Nodes(0).Nodes(0)
            Assert.StartsWith("【", added.Text)
            Assert.Equal("K", added.Nodes(0).Text)
            Assert.Equal("L", added.Nodes(0).Nodes(0).Text)
            Assert.Same(added, form.FolderTree2.SelectedNode)
            Assert.True(added.IsExpanded)
            Assert.Contains("|2`A|2`" & added.Text & "|1`K|1`L~body|3@a.txt~note a|", Data())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub ImportRenamesEveryRepeatedTitleAndRefusesTextWithoutOutlineLines()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Try
            LoadSample(form, root)
            Dim before As String = Data()
            SelectNode(form, form.FolderTree2.Nodes(0).Nodes(0))
            Dim import As Action(Of String) =
                Sub(text)
                    Clipboard.SetText(text)
                    Answer(Of TextImportForm)(Sub() form.MenuItem383.PerformClick(),
                                             Sub(d)
                                                 d.LocationCombo.SelectedIndex = 1
                                                 d.MergeButton.PerformClick()
                                             End Sub)
                End Sub
            Assert.Equal("階層化を示す行(先頭に半角ピリオドの'.'がある行)が検出されませんでした。",
                         MessageOf(Sub()
                                       import("no outline here")
                                       WaitForWorker()
                                   End Sub))
            Assert.Equal(before, Data())
            ' Titles are compared without case, and a repeat is numbered wherever it comes.
            Answer(Of MergeDialog)(Sub()
                                      import(".X" & vbCrLf & "..b" & vbCrLf & "..c" & vbCrLf & "..C" & vbCrLf & "..b")
                                      WaitForWorker()
                                  End Sub,
                                  Sub(d) d.AddAllButton.PerformClick())
            WaitForWorker()
            Assert.Contains("|2`A|2`X|2`b|0`c|0`C(2)|3`b(2)|3@a.txt~note a|", Data())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub ExportOfListItemsGoesToANewPageAndThenToTheEndOfTheLastPage()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Try
            LoadSample(form, root)
            SelectNode(form, form.FolderTree2.Nodes(0))
            SelectAllListItems(form)
            Dim export As Action(Of Integer) =
                Sub(output)
                    Answer(Of ExportDialog)(Sub() form.MenuItem393.PerformClick(),
                                           Sub(d)
                                               Assert.EndsWith("2 (リスト側で選択されている項目)", d.RootCountLabel.Text)
                                               d.IconNumberCheck.Checked = True
                                               d.OutputCombo.SelectedIndex = output
                                               d.OkButton.PerformClick()
                                           End Sub)
                End Sub
            Dim pages As Integer = form.MainTabs.TabCount
            export(2)
            Assert.Equal(pages + 1, form.MainTabs.TabCount)
            Dim page As Control = form.MainTabs.TabPages(pages).Controls(0)
            Dim lines As String() = page.Text.Split({vbCrLf}, StringSplitOptions.None)
            Assert.Equal({".[0]A", "..[0]a.txt", "note a", ".[0]b.txt"}, {lines(0), lines(2), lines(3), lines(5)})
            Assert.Equal("." & lines(4), lines(1))
            form.MainTabs.SelectedIndex = 0
            SelectNode(form, form.FolderTree2.Nodes(0))
            SelectAllListItems(form)
            export(3)
            Assert.Equal(pages + 1, form.MainTabs.TabCount)
            Assert.Equal(String.Join(vbCrLf, lines) & vbCrLf & String.Join(vbCrLf, lines), page.Text)
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub CopyTreeAndSelectedObjectsPutClipD001Data()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Dim name As String = Path.GetFileName(root)
        Try
            LoadSample(form, root)
            SelectNode(form, form.FolderTree2.Nodes(0).Nodes(0))
            form.MenuItem13.PerformClick()
            Dim clip As String = CStr(Clipboard.GetDataObject().GetData("clipD001"))
            Assert.Equal((clip.Length - 8).ToString("X8") & "Dir31", clip.Substring(0, 13))
            Assert.Equal(root & "/A|1`A|1@a.txt~note a|", clip.Substring(268).Replace(Sep, "|"c).Replace(Term, "~"c))
            SelectNode(form, form.FolderTree2.Nodes(0))
            SelectAllListItems(form)
            form.MenuItem15.PerformClick()
            clip = CStr(Clipboard.GetDataObject().GetData("clipD001"))
            Assert.Equal(root & "|1" & TreeExporter.WildcardChar & name & "|2`A|3@b.txt|", clip.Substring(268).Replace(Sep, "|"c).Replace(Term, "~"c))
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub PasteMergesClipboardTreeThroughMergeDialog()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Dim name As String = Path.GetFileName(root)
        Try
            LoadSample(form, root)
            SetClip(root & Sep & "1`" & name & Sep & "2`B" & Sep & "1@c.txt" & Sep & "3@b.txt" & Term & "note b" & Sep)
            SelectNode(form, form.FolderTree2.Nodes(0))
            Answer(Of MergeDialog)(Sub() form.MenuItem16.PerformClick(), Sub(d) d.AddAllButton.PerformClick())
            WaitForWorker()
            Assert.Equal(root & "|1`" & name & "|2`A|1@a.txt~note a|0`B|1@c.txt|3@b.txt~note b|", Data())
            Assert.Equal({"A", "B"}, form.FolderTree2.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub PasteAtTheSelectedNodeMergesTheCopiedSubtreeThere()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Try
            LoadSample(form, root)
            SelectNode(form, form.FolderTree2.Nodes(0).Nodes(0))
            form.MenuItem13.PerformClick()
            SelectNode(form, form.FolderTree2.Nodes(0))
            Answer(Of MergeDialog)(Sub() Answer(Of NodePasteForm)(Sub() form.QuaternaryMenuItem.PerformClick(),
                                                                Sub(d)
                                                                    Assert.Equal(root, d.TargetPathTextBox.Text)
                                                                    d.PasteButton.PerformClick()
                                                                End Sub),
                                  Sub(d) d.AddAllButton.PerformClick())
            WaitForWorker()
            Assert.Equal(root & "|1`" & Path.GetFileName(root) & "|2`A|1@a.txt~note a|0@b.txt|3@a.txt~note a|", Data())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub CopiedDescriptionIsWrittenBackToItsObject()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Try
            LoadSample(form, root)
            SelectNode(form, form.FolderTree2.Nodes(0).Nodes(0))
            form.FileListView.Select()
            form.FileListView.Items(0).Selected = True
            Settle(form)
            form.MenuItem353.PerformClick()
            Dim clip As String = Clipboard.GetText()
            Assert.Equal("<!-- )|| " & Path.Combine(root, "A", "a.txt") & " |-->" & vbCrLf & "note a", clip)
            Clipboard.SetText(clip.Replace("note a", "new note"))
            SelectNode(form, form.FolderTree2.Nodes(0))
            Answer(Of Form)(Sub() form.MenuItem363.PerformClick(),
                           Sub(f) f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Yes").PerformClick(), "MessageBoxForm")
            Assert.Contains("|1@a.txt~" & clip.Replace("note a", "new note") & "|3@b.txt|", Data())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub SaveAsOfAPastedTreeOpensInMyDocuments()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Try
            LoadSample(form, root)
            Answer(Of Form)(Sub() form.CloseItem.PerformClick(),
                           Sub(f) f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Cancel").PerformClick(), "DialogForm")
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.Personal), form.OutputSaveDialog.InitialDirectory)
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub PasteIntoAnEmptyDocumentRefusesDataOfTheWrongLength()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Try
            Dim body As String = "Dir31" & New String(" "c, 255) & Sample(root)
            Clipboard.SetDataObject(New DataObject("clipD001", (body.Length + 1).ToString("X8") & body), True)
            Assert.Equal("貼り付けるデータが不正です。", MessageOf(Sub() form.MenuItem16.PerformClick()))
            Assert.Equal("", NorveRaFormat.DataText)
            Assert.Equal(0, form.FolderTree2.Nodes.Count)
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub DroppedDrbOpensHereOrMergesIntoTheTree()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Dim drb As String = Path.Combine(root, "t.drb"), name As String = Path.GetFileName(root)
        Dim oldPath As String = Utilities.DefaultNewPath, oldState As Integer = Utilities.LoadState
        Try
            LoadSample(form, root)
            Utilities.LoadState = 1 : Utilities.DefaultNewPath = drb
            form.SaveAsItem.PerformClick()
            Utilities.LoadState = oldState : Utilities.DefaultNewPath = oldPath
            CloseProgram(form) : NorveRaFormat.DataText = ""
            form = StartProgram() : RemoveHandler Application.Idle, AddressOf Utilities.OnApplicationIdle : Settle(form)
            Drop(form, drb)
            Assert.Contains(form.EditPasteMenuItem, Offered(form))
            form.EditPasteMenuItem.PerformClick()
            form.ListContextMenu.Close()
            Assert.StartsWith("t.drb", form.Text)
            Assert.Equal(Sample(root).Replace(Sep, "|"c).Replace(Term, "~"c), Data())
            CloseProgram(form) : NorveRaFormat.DataText = "" : Utilities.LoadState = oldState : Utilities.DefaultNewPath = oldPath
            form = StartProgram() : RemoveHandler Application.Idle, AddressOf Utilities.OnApplicationIdle : Settle(form)
            SetClip(root & Sep & "1`" & name & Sep & "1`B" & Sep)
            form.MenuItem16.PerformClick()
            Settle(form)
            Drop(form, drb)
            Answer(Of MergeDialog)(Sub() form.ViewRefreshMenuItem.PerformClick(), Sub(d) d.AddAllButton.PerformClick())
            form.ListContextMenu.Close()
            WaitForWorker()
            Assert.Equal(root & "|1`" & name & "|2`B|0`A|1@a.txt~note a|3@b.txt|", Data())
            ' A file whose root follows its own folder (kind 3) but whose stored root is too short to
            ' rebuild is refused, and the tree keeps its own data.
            Dim header As String = "3" & Sep & Term & "0123@`  " & New String(" "c, 82) & "  A" & New String("0"c, 160)
            Dim sections As String() = {"0".PadRight(32) & "00000000", "DirBasic".PadRight(32) & "00000000", "", "", "", "Dir3" & header & "/" & Sep & "1`/" & Sep & "1@readme.txt" & Sep}
            IO.File.WriteAllText(drb, "00000006" & String.Concat(sections.Select(Function(x) x.Length.ToString("X8"))) & String.Concat(sections), New Text.UTF8Encoding(True))
            Dim before As String = Data()
            Drop(form, drb)
            Assert.Equal("追加ファイルのデータが不正です。", MessageOf(Sub() form.ViewRefreshMenuItem.PerformClick()))
            form.ListContextMenu.Close()
            Assert.Equal(before, Data())
        Finally
            Finish(form, root)
            Utilities.LoadState = oldState : Utilities.DefaultNewPath = oldPath
        End Try
    End Sub

    <Fact>
    Public Sub DroppedFilesAreAddedToTheTreeOrBecomeANewTree()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Dim name As String = Path.GetFileName(root)
        Directory.CreateDirectory(Path.Combine(root, "C"))
        IO.File.WriteAllText(Path.Combine(root, "d.txt"), "d")
        Dim dropped As String() = {Path.Combine(root, "C"), Path.Combine(root, "d.txt")}
        Try
            LoadSample(form, root)
            Drop(form, dropped)
            Assert.Contains(form.FileNewMenuItem, Offered(form))
            form.FileNewMenuItem.PerformClick()
            form.ListContextMenu.Close()
            Settle(form)
            Assert.Equal(root & "|1`" & name & "|2`A|1@a.txt~note a|0`C|0@b.txt|3@d.txt|", Data())
            Drop(form, dropped)
            form.HelpAboutMenuItem.PerformClick()
            Assert.Equal(String.Join(vbCrLf, dropped), Clipboard.GetText())
            form.FileCloseMenuItem.PerformClick()
            form.ListContextMenu.Close()
            Settle(form)
            Assert.Equal(root & "|1`" & name & "|2`C|3@d.txt|", Data())
            Assert.Equal({"C", "d.txt"}, form.FileListView.SelectedItems.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub CopyPathMenusQuoteSeparateAndAppendAsChosen()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Try
            LoadSample(form, root)
            SelectNode(form, form.FolderTree2.Nodes(0))
            SelectAllListItems(form)
            Clipboard.Clear()
            form.MenuItem46.PerformClick()
            form.MenuItem36.PerformClick()
            Dim quoted As String = """" & root & "/A"",""" & root & "/b.txt"""
            Assert.Equal(quoted, Clipboard.GetText())
            form.MenuItem41.PerformClick()
            form.MenuItem37.PerformClick()
            Assert.Equal(quoted & vbCrLf & "A" & vbCrLf & "b.txt", Clipboard.GetText())
            SelectNode(form, form.FolderTree2.Nodes(0).Nodes(0))
            form.MenuItem33.PerformClick()
            form.MenuItem39.PerformClick()
            Assert.Equal(root & "/A" & vbCrLf & "A", Clipboard.GetText())
        Finally
            Finish(form, root)
        End Try
    End Sub

    <Fact>
    Public Sub ToolbarCopyButtonsCopyWhatTheirCaptionsSay()
        Dim root As String = Nothing, form As MainForm = Start(root)
        Try
            LoadSample(form, root)
            SelectNode(form, form.FolderTree2.Nodes(0).Nodes(0))
            Clipboard.Clear()
            ClickToolbar(form.ToolButton6)
            Assert.Equal(root & "/A", Clipboard.GetText())
            ClickToolbar(form.ToolButton7)
            ClickToolbar(form.ToolButton8)
            Assert.Equal("A" & vbCrLf & "A", Clipboard.GetText())
            ClickToolbar(form.ToolButton5)
            Assert.Equal(root & "/A", Clipboard.GetText())
        Finally
            Finish(form, root)
        End Try
    End Sub
End Class
