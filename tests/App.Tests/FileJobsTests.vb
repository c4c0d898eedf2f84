Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>The File menu jobs: new tree from a folder, save, open, initialise, recent files, exit, start with a file.</summary>
Public Class FileJobsTests

    Private Const S As Char = ChrW(1), T As Char = ChrW(2)

#Region "helpers"
    ''' <summary>
    ''' Runs job while the modal forms it opens are answered by steps, in order. A form no step
    ''' takes within 5 s is cancelled and reported as "UNANSWERED". The checks come from a
    ''' thread-pool timer through BeginInvoke, which keeps working where a WinForms timer can starve.
    ''' </summary>
    Private Shared Function Drive(ByVal job As Action, ParamArray steps() As Func(Of Form, Boolean)) As List(Of String)
        Dim seen As New List(Of String)
        Dim since As New Dictionary(Of Form, Date)
        Dim index As Integer = 0
        Dim posted As Integer = 0
        Dim check As MethodInvoker =
            Sub()
                posted = 0
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If TypeOf f Is MainForm OrElse Not f.Visible Then Continue For
                    If Not since.ContainsKey(f) Then since(f) = Date.Now : seen.Add(f.GetType().Name & ":" & f.Text & ":" & MessageOf(f))
                    If since(f) = Date.MaxValue Then Continue For
                    If index < steps.Length AndAlso steps(index)(f) Then
                        index += 1
                        since(f) = Date.MaxValue
                    ElseIf (Date.Now - since(f)).TotalSeconds > 5 Then
                        seen.Add("UNANSWERED")
                        since(f) = Date.MaxValue
                        f.BeginInvoke(New MethodInvoker(Sub() f.DialogResult = DialogResult.Cancel))
                    End If
                    Exit For
                Next
            End Sub
        Dim host As Control = Utilities.Workspace
        Dim timer As New Threading.Timer(Sub()
                                             If Threading.Interlocked.Exchange(posted, 1) = 0 AndAlso host.IsHandleCreated Then host.BeginInvoke(check)
                                         End Sub, Nothing, 50, 50)
        Try
            job()
            Pump()
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>The text of a Mono message box.</summary>
    Private Shared Function MessageOf(ByVal f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, "", CStr(field.GetValue(f)))
    End Function

    ''' <summary>A step that answers a message box whose caption contains caption.</summary>
    Private Shared Function Box(ByVal caption As String, ByVal result As DialogResult) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.GetType().Name <> "MessageBoxForm" OrElse Not f.Text.Contains(caption) Then Return False
                   f.BeginInvoke(New MethodInvoker(Sub() f.DialogResult = result))
                   Return True
               End Function
    End Function

    ''' <summary>A step that answers Mono's open/save file dialog with fileName.</summary>
    Private Shared Function FileChoice(ByVal fileName As String) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.GetType().Name <> "DialogForm" Then Return False
                   f.BeginInvoke(New MethodInvoker(
                       Sub()
                           f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                           f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                       End Sub))
                   Return True
               End Function
    End Function

    Private Shared Function Dialog(Of TForm As Form)(ByVal action As Action(Of TForm)) As Func(Of Form, Boolean)
        Return Function(f)
                   If Not TypeOf f Is TForm Then Return False
                   f.BeginInvoke(New MethodInvoker(Sub() action(DirectCast(f, TForm))))
                   Return True
               End Function
    End Function

    ''' <summary>Starts the program with a fresh temp folder, and afterwards puts the module state back.</summary>
    Private Shared Sub WithProgram(ByVal body As Action(Of MainForm, String))
        Dim dir As String = Path.Combine(Path.GetTempPath(), "fj" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim bounds As New Rectangle(Utilities.WindowLocation, Utilities.WindowSize)
        Dim form As MainForm = StartProgram()
        Try
            ' Mono's DoEvents raises no Idle; the first idle of a real run is given here.
            Utilities.OnApplicationIdle(Nothing, Nothing)
            body(form, dir)
        Finally
            CloseProgram(form)
            NorveRaFormat.DataText = "" : NorveRaFormat.TreeTextA = "" : NorveRaFormat.TreeTextB = ""
            NorveRaFormat.PendingTextA = "" : NorveRaFormat.PendingTextB = ""
            Utilities.WindowLocation = bounds.Location : Utilities.WindowSize = bounds.Size
            Utilities.DirtyCount = 0 : Utilities.ShowHidden = 0
            Utilities.LoadState = 0 : Utilities.PendingIndex = -1 : Utilities.PendingPath = ""
            Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>
    ''' A .drb as WriteDocument lays it out: six sections, the last the Dir3 record. listIndex is the
    ''' page-1 list selection saved with the root node (node index root.Length + 1) selected.
    ''' </summary>
    Private Shared Function BuildDrb(ByVal data As String, ByVal pageText As String, ByVal tab As Integer, Optional ByVal panes As String = "", Optional ByVal height As Integer = 600, Optional ByVal listIndex As Integer = 0) As String
        Dim root As String = data.Substring(0, data.IndexOf(S))
        Dim page As String = "0memo" & vbTab
        Dim sections() As String = {
            "0" & New String(" "c, 31) & "00000000", "DirBasic" & New String(" "c, 24) & "00000000",
            "20006" & String.Concat({30, 40, 800, height, 0, tab}.Select(Function(v) v.ToString("X8"))),
            panes, "0001" & page.Length.ToString("X4") & pageText.Length.ToString("X8") & page & pageText,
            "Dir3" & "1" & S & T & "0123@`  " & New String(" "c, 84) & "A" & New String("0"c, 96) & listIndex.ToString("X8") & New String("0"c, 16) &
            If(listIndex = 0, 0, root.Length + 1).ToString("X8") & New String("0"c, 32) & data}
        Return "00000006" & String.Concat(sections.Select(Function(x) x.Length.ToString("X8"))) & String.Concat(sections)
    End Function

    ''' <summary>root with a described root node, folder sub holding a described b.txt, and a.txt.</summary>
    Private Shared Function SampleData(ByVal root As String) As String
        Return root & S & "1`" & Path.GetFileName(root) & T & "root note" & S & "2`sub" & S & "1@b.txt" & T & "file note" & S & "3@a.txt" & S
    End Function

    ''' <summary>Writes the sample as dir/x.drb and opens it through 閉じて開く.</summary>
    Private Shared Function OpenSample(ByVal form As MainForm, ByVal dir As String) As String
        Dim drb As String = Path.Combine(dir, "x.drb")
        File.WriteAllText(drb, BuildDrb(SampleData(Path.Combine(dir, "scan")), "memo", 0))
        Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.SaveItem.PerformClick(), FileChoice(drb)))
        Return drb
    End Function

    Private Shared Function Pages(ByVal form As MainForm) As String()
        Return form.MainTabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray()
    End Function

    ''' <summary>Runs a new-tree menu item on folder (Nothing keeps the path the dialog offers).</summary>
    Private Shared Function NewTree(ByVal form As MainForm, ByVal item As ToolStripMenuItem, ByVal folder As String, ByVal pick As Func(Of NewTreeForm, RadioButton)) As List(Of String)
        Return Drive(Sub()
                         item.PerformClick()
                         WaitForWorker()
                     End Sub,
                     Dialog(Of NewTreeForm)(Sub(d)
                                                If folder IsNot Nothing Then d.PathTextBox.Text = folder
                                                pick(d).Checked = True
                                                d.CreateButton.PerformClick()
                                            End Sub),
                     Box("", DialogResult.OK))
    End Function
#End Region

    <Fact>
    Public Sub NewTreeScansAFolderAndOverwriteRescansIt()
        WithProgram(
            Sub(form, dir)
                Dim root As String = Path.Combine(dir, "scan")
                Directory.CreateDirectory(Path.Combine(root, "sub"))
                File.WriteAllText(Path.Combine(root, "a.txt"), "")
                File.WriteAllText(Path.Combine(root, "sub", "b.txt"), "")
                Assert.DoesNotContain("UNANSWERED", NewTree(form, form.PrintPreviewItem, root, Function(d) d.FolderAndFileOption))
                Assert.Equal(root & S & "1`scan" & S & "2`sub" & S & "1@b.txt" & S & "3@a.txt" & S, NorveRaFormat.DataText)
                Assert.Equal("sub", form.FolderTree2.Nodes(0).Nodes(0).Text)
                Assert.Equal("NorveRa(無題) * - NorveRa [" & root & "]", form.Text)

                File.WriteAllText(Path.Combine(root, "c.txt"), "")
                form.FileMenu.ShowDropDown()
                form.FileMenu.HideDropDown()
                Assert.DoesNotContain("UNANSWERED", NewTree(form, form.ExitItem, Nothing, Function(d) d.FolderOnlyOption))
                Assert.Equal(root & S & "1`scan" & S & "1`sub" & S, NorveRaFormat.DataText)
                Assert.Equal(1, Utilities.PendingIndex)
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveAsWritesTheDrbAndSaveRewritesItInPlace()
        WithProgram(
            Sub(form, dir)
                Dim root As String = Path.Combine(dir, "scan"), target As String = Path.Combine(dir, "y.drb")
                OpenSample(form, dir)
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.CloseItem.PerformClick(), FileChoice(target)))
                Assert.Equal("y.drb - NorveRa [" & root & "]", form.Text)
                Dim written As String = File.ReadAllText(target)
                Assert.StartsWith("00000006000000280000002800000035", written)
                Assert.Contains("20006" & "0000001E00000028", written)
                Assert.EndsWith(SampleData(root), written)

                form.MainTabs.TabPages(3).Controls(0).Text = "memo changed"
                Assert.Empty(Drive(Sub() form.SaveAsItem.PerformClick()))
                Assert.Contains("memo changed", File.ReadAllText(target))
                Assert.Equal(0, Utilities.Options.IsDirty)
            End Sub)
    End Sub

    <Fact>
    Public Sub CloseAndOpenRestoresTreeDescriptionsPagesAndBoundsOfASavedFile()
        WithProgram(
            Sub(form, dir)
                Dim root As String = Path.Combine(dir, "scan")
                Dim source As String = Path.Combine(dir, "x.drb"), target As String = Path.Combine(dir, "y.drb")
                File.WriteAllText(source, BuildDrb(SampleData(root), "memo" & vbCrLf & "two", 3))
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.SaveItem.PerformClick(), FileChoice(source)))
                Assert.Equal({"1:scan", "2:ページ", "3:ページ", "4:memo"}, Pages(form))
                Assert.Equal(New Rectangle(30, 40, 800, 600), form.Bounds)
                form.Bounds = New Rectangle(60, 70, 820, 610)
                Pump()
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.CloseItem.PerformClick(), FileChoice(target)))

                ' Opening again first asks about the pages changed since.
                form.Bounds = New Rectangle(0, 0, 500, 400)
                form.MainTabs.TabPages(3).Controls(0).Text = "lost"
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.SaveItem.PerformClick(), Box("開く", DialogResult.No), FileChoice(target)))
                Assert.Equal("y.drb - NorveRa [" & root & "]", form.Text)
                Assert.Equal(SampleData(root), NorveRaFormat.DataText)
                Assert.Equal({"1:scan", "2:ページ", "3:ページ", "4:memo"}, Pages(form))
                Assert.Equal("memo" & vbCrLf & "two", form.MainTabs.TabPages(3).Controls(0).Text)
                Assert.Equal(3, form.MainTabs.SelectedIndex)
                Assert.Equal(New Rectangle(60, 70, 820, 610), form.Bounds)
                form.MainTabs.SelectedIndex = 0
                Pump()
                Assert.Equal("root note", TreeSearchEngine.ContentBox.Text)
                Assert.Equal({"sub", "a.txt"}, form.FileListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
            End Sub)
    End Sub

    <Fact>
    Public Sub OpeningAnInvalidFileReportsItAndKeepsOrResetsTheDocument()
        WithProgram(
            Sub(form, dir)
                Dim drb As String = OpenSample(form, dir), bad As String = Path.Combine(dir, "bad.drb")
                ' Too short to hold anything: reported, and the open document stays.
                File.WriteAllText(bad, "short")
                Dim seen = Drive(Sub() form.SaveItem.PerformClick(), FileChoice(bad), Box("", DialogResult.OK))
                Assert.EndsWith("ファイルの内容が不正です -1", seen.Last())
                Assert.Equal("x.drb", Utilities.UntitledFileName)
                Assert.Equal(1, Utilities.LoadState)
                ' A sound container around a record that is not "Dir": the document is reset.
                File.WriteAllText(bad, File.ReadAllText(drb).Replace("Dir3", "Xir3"))
                seen = Drive(Sub() form.SaveItem.PerformClick(), FileChoice(bad), Box("", DialogResult.OK))
                Assert.EndsWith("ファイルの内容が不正です -4", seen.Last())
                Assert.Equal("", NorveRaFormat.DataText)
                Assert.Equal(0, Utilities.LoadState)
            End Sub)
    End Sub

    <Fact>
    Public Sub CloseAndInitialiseResetsTreeAndPages()
        WithProgram(
            Sub(form, dir)
                OpenSample(form, dir)
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.PrintItem.PerformClick(), Dialog(Of RootOpenForm)(Sub(d) d.OpenAsNewButton.PerformClick())))
                Assert.Equal("", NorveRaFormat.DataText)
                Assert.Equal(0, form.FolderTree2.Nodes.Count)
                Assert.Equal({"1:ページ", "2:ページ", "3:ページ", "4:無題", "5:無題"}, Pages(form))
                Assert.Equal(0, Utilities.LoadState)
            End Sub)
    End Sub

    <Fact>
    Public Sub InitialiseKeepingTextPagesLeavesTheFileUnboundSoSaveDoesNotOverwriteSilently()
        WithProgram(
            Sub(form, dir)
                Dim drb As String = OpenSample(form, dir)
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.PrintItem.PerformClick(), Dialog(Of RootOpenForm)(Sub(d) d.ChangeDriveButton.PerformClick())))
                Assert.Equal({"1:ページ", "2:ページ", "3:ページ", "4:memo"}, Pages(form))
                Assert.Equal(0, Utilities.LoadState)
                ' Pages without a tree are saved only after a dummy node is offered; No writes nothing.
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.SaveAsItem.PerformClick(), Box("最初の保存", DialogResult.No)))
                Assert.Equal({drb}, Directory.GetFiles(dir))
            End Sub)
    End Sub

    <Fact>
    Public Sub DecliningToReplaceBadPanePropertiesLeavesTheFileAsItWas()
        WithProgram(
            Sub(form, dir)
                ' One pane entry where the program has thirteen: the load reports it, and saving
                ' asks before writing new ones.
                Dim drb As String = Path.Combine(dir, "x.drb")
                Dim content As String = BuildDrb(SampleData(Path.Combine(dir, "scan")), "memo", 0, "000100020" & vbTab)
                File.WriteAllText(drb, content)
                Dim seen = Drive(Sub() form.SaveItem.PerformClick(), FileChoice(drb), Box("", DialogResult.OK))
                Assert.EndsWith("不動ページのプロパティ復元データが不正です", seen.Last())
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.SaveAsItem.PerformClick(), Box("注意", DialogResult.No)))
                Assert.Equal(content, File.ReadAllText(drb))
            End Sub)
    End Sub

    <Fact>
    Public Sub OpeningTheFileMenuWithoutARecentFolderHidesTheRecentList()
        WithProgram(
            Sub(form, dir)
                form.FileMenu.ShowDropDown()
                Pump()
                Assert.False(form.SecondaryMenuItem.Visible)
                Assert.Equal("開く(&P)...", form.SaveItem.Text)
                Assert.Equal("ツリーの新規作成(&T)...", form.PrintPreviewItem.Text)
                Assert.False(form.ExitItem.Enabled)
                form.FileMenu.HideDropDown()
            End Sub)
    End Sub

    <Fact>
    Public Sub ExitAsksToSaveAModifiedDocument()
        WithProgram(
            Sub(form, dir)
                Dim drb As String = OpenSample(form, dir)
                form.MainTabs.TabPages(3).Controls(0).Text = "changed"
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.UndoItem.PerformClick(), Box("終了", DialogResult.Cancel)))
                Assert.False(form.IsDisposed)
                Assert.DoesNotContain("UNANSWERED", Drive(Sub() form.UndoItem.PerformClick(), Box("終了", DialogResult.No)))
                Assert.True(form.IsDisposed)
                Assert.DoesNotContain("changed", File.ReadAllText(drb))
            End Sub)
    End Sub

    ''' <summary>
    ''' Starts NorveRa.exe as its own process with dir/start.drb, in which the third item of the
    ''' root's list is selected in a window too low for Mono to scroll it, and checks that its window
    ''' shows and stays. body gets the process, dir and the root; the process and the ones it
    ''' started are ended afterwards.
    ''' </summary>
    Friend Shared Sub WithChild(ByVal body As Action(Of Process, String, String))
        Dim dir As String = Path.Combine(Path.GetTempPath(), "fj" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim drb As String = Path.Combine(dir, "start.drb")
        Dim root As String = Path.Combine(dir, "scan")
        File.WriteAllText(drb, BuildDrb(root & S & "1`scan" & S & "2@a.txt" & S & "0@b.txt" & S & "0@c.txt" & S & "0@d.txt" & S & "3@e.txt" & S, "memo", 0, "", 300, 2))
        Dim child As Process = Process.Start(New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName,
            """" & GetType(MainForm).Assembly.Location & """ """ & drb & """") With {.UseShellExecute = False})
        Try
            Dim title As String = ""
            Dim limit As Date = Date.Now.AddSeconds(40)
            Do While Date.Now < limit AndAlso title.Length = 0 AndAlso Not child.HasExited
                Wait(500)
                title = String.Join("|", WindowTitles().Where(Function(x) x.StartsWith("start.drb")))
            Loop
            Assert.Equal("start.drb - NorveRa [" & root & "]", title)
            Wait(2000)
            Assert.False(child.HasExited)
            body(child, dir, root)
        Finally
            For Each pid As Integer In ChildProcesses(child.Id).Keys
                Process.GetProcessById(pid).Kill()
            Next
            If Not child.HasExited Then child.Kill()
            child.WaitForExit()
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub StartingWithADrbArgumentOpensItInTheNewWindow()
        WithChild(Sub(child, dir, root) Assert.Empty(ChildProcesses(child.Id)))
    End Sub

    <Fact>
    Public Sub NewWindowItemsStartNorveRaAgainWithTheChosenFile()
        WithChild(
            Sub(child, dir, root)
                Dim exe As String = GetType(MainForm).Assembly.Location
                Dim other As String = Path.Combine(dir, "other.drb")
                File.Copy(Path.Combine(dir, "start.drb"), other)
                ' 別ウィンドウで新規作成 (ファイル > N), then 別ウィンドウで開く (ファイル > O) with other.drb.
                XDo("search --name ^start.drb windowfocus key alt+f n")
                Assert.Equal({exe}, WaitForChildren(child, 1).Select(Function(c) c.Substring(c.IndexOf(" "c) + 1)).ToArray())
                XDo("search --name ^start.drb windowfocus key alt+f o")
                XDo("search --name ^Open$ windowfocus type " & other)
                XDo("key Return")
                Assert.Contains(exe & " " & other, WaitForChildren(child, 2).Select(Function(c) c.Substring(c.IndexOf(" "c) + 1)))
            End Sub)
    End Sub

    ''' <summary>Waits, pumping messages: a child asks this process for the clipboard it may hold.</summary>
    Private Shared Sub Wait(ByVal milliseconds As Integer)
        Dim limit As Date = Date.Now.AddMilliseconds(milliseconds)
        Do While Date.Now < limit
            Pump()
        Loop
    End Sub

    ''' <summary>Runs xdotool on this display; keys reach a window only after it has the focus.</summary>
    Friend Shared Sub XDo(ByVal args As String)
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Wait(1000)
    End Sub

    ''' <summary>The command lines of the processes that parent started, once there are count of them (10 s at most).</summary>
    Private Shared Function WaitForChildren(ByVal parent As Process, ByVal count As Integer) As String()
        Dim limit As Date = Date.Now.AddSeconds(10)
        Do While ChildProcesses(parent.Id).Count < count AndAlso Date.Now < limit
            Wait(250)
        Loop
        Return ChildProcesses(parent.Id).Values.ToArray()
    End Function

    ''' <summary>The processes whose parent is pid, with their command lines, read from /proc.</summary>
    Private Shared Function ChildProcesses(ByVal pid As Integer) As Dictionary(Of Integer, String)
        Dim children As New Dictionary(Of Integer, String)
        For Each folder As String In Directory.GetDirectories("/proc")
            Try
                Dim stat As String = File.ReadAllText(Path.Combine(folder, "stat"))
                If stat.Substring(stat.LastIndexOf(")"c) + 2).Split(" "c)(1) = pid.ToString() Then
                    children(CInt(Path.GetFileName(folder))) = File.ReadAllText(Path.Combine(folder, "cmdline")).Replace(ChrW(0), " ").Trim()
                End If
            Catch
            End Try
        Next
        Return children
    End Function

    ''' <summary>The names of the top-level X windows on this display (Mono sets them from Form.Text).</summary>
    Private Shared Function WindowTitles() As List(Of String)
        Dim titles As New List(Of String)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        If display = IntPtr.Zero Then Return titles
        Dim root, parent, children, name As IntPtr, count As Integer
        If XQueryTree(display, XDefaultRootWindow(display), root, parent, children, count) <> 0 Then
            For i As Integer = 0 To count - 1
                If XFetchName(display, Marshal.ReadIntPtr(children, i * IntPtr.Size), name) <> 0 AndAlso name <> IntPtr.Zero Then
                    titles.Add(Marshal.PtrToStringAnsi(name))
                    XFree(name)
                End If
            Next
            If children <> IntPtr.Zero Then XFree(children)
        End If
        XCloseDisplay(display)
        Return titles
    End Function

    ''' <summary>The parents and bounds of the shown X windows inside the top-level window whose name starts with title.</summary>
    Friend Shared Function WindowBounds(ByVal title As String) As List(Of (Parent As IntPtr, Bounds As Rectangle))
        Dim bounds As New List(Of (Parent As IntPtr, Bounds As Rectangle))
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim attributes As IntPtr = Marshal.AllocHGlobal(256)
        Dim walk As Action(Of IntPtr, Boolean) =
            Sub(w, inside)
                Dim root, parent, children, name As IntPtr, count, x, y, width, height, border, depth As Integer
                If XFetchName(display, w, name) <> 0 AndAlso name <> IntPtr.Zero Then
                    inside = inside OrElse Marshal.PtrToStringAnsi(name).StartsWith(title)
                    XFree(name)
                End If
                If XQueryTree(display, w, root, parent, children, count) = 0 Then Return
                ' map_state (offset 92 of XWindowAttributes) is 2 for a window that is shown.
                If inside AndAlso XGetGeometry(display, w, root, x, y, width, height, border, depth) <> 0 AndAlso
                    XGetWindowAttributes(display, w, attributes) <> 0 AndAlso Marshal.ReadInt32(attributes, 92) = 2 Then bounds.Add((parent, New Rectangle(x, y, width, height)))
                For i As Integer = 0 To count - 1
                    walk(Marshal.ReadIntPtr(children, i * IntPtr.Size), inside)
                Next
                If children <> IntPtr.Zero Then XFree(children)
            End Sub
        walk(XDefaultRootWindow(display), False)
        Marshal.FreeHGlobal(attributes)
        XCloseDisplay(display)
        Return bounds
    End Function

    Private Declare Function XGetGeometry Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef x As Integer, ByRef y As Integer, ByRef width As Integer, ByRef height As Integer, ByRef border As Integer, ByRef depth As Integer) As Integer
    Private Declare Function XGetWindowAttributes Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByVal attributes As IntPtr) As Integer
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal display As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    Private Declare Function XFetchName Lib "libX11.so.6" (ByVal display As IntPtr, ByVal w As IntPtr, ByRef name As IntPtr) As Integer
    Private Declare Function XFree Lib "libX11.so.6" (ByVal data As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
End Class
