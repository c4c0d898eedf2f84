''' <summary>
''' Lets the user split a set of files between two owner-drawn lists, one of files to register
''' (RegisterList) and one of files to remove (RemoveList), and reorder the registered ones. Both
''' list boxes hold only their own row numbers. Parallel arrays map each row to a file number (Ltbif
''' for RegisterList, LtrbfF for RemoveList), and the draw handlers look up name, icon and flags
''' through that number. LoadItems must be called first: it stores the arrays, builds the comparer
''' and calls RefreshLists for the initial split. Each button edits the order arrays and counters,
''' then calls DspTe to bring item counts and selection in line and DspBtn to re-enable buttons.
''' Many handlers flag a selected entry by storing -v-1 in place of v and restore it while
''' compacting.
''' </summary>
Public Class FolderRebuildDialog

    Public Sub New()
        MyBase.New()
        TA = 0
        BasePath = ""
        ' With this default, DrawItemFor extracts the associated icon for every file whose LtrbfIq
        ' entry equals DrawImgListN; Label3_Click toggles it.
        DisplayMode = DrawImgListN
        Call InitializeComponent()
    End Sub

#Region "プロパティ"
    ''' <summary>
    ''' Total number of files across both lists; the per-file arrays are indexed by file number 0 to
    ''' ListAN-1.
    ''' </summary>
    Dim ListAN As Integer
    ''' <summary>
    ''' Number of files placed in RegisterList when RefreshLists rebuilds the lists; files from
    ''' ListAN0 upward start in RemoveList.
    ''' </summary>
    Dim ListAN0 As Integer
    Dim LtrbfN() As String
    ''' <summary>
    ''' Image-list index per file, compared with DisplayMode when drawing and grouped by the icon
    ''' sort modes.
    ''' </summary>
    Dim LtrbfIq() As Integer
    ''' <summary>
    ''' Flag word per file: bit 0 clear draws a red stroke over the icon, and a value of 2 or more
    ''' preselects the file in RefreshLists.
    ''' </summary>
    Dim LtrbfTA() As Integer
    ''' <summary>
    ''' File numbers in RemoveList row order; slots from ListAN00 upward also serve as staging space
    ''' for Dosel1 and btnConn.
    ''' </summary>
    Dim LtrbfF() As Integer
    ''' <summary>
    ''' File numbers in RegisterList row order; it is the caller's array object, so reordering done
    ''' here is visible to the caller.
    ''' </summary>
    Dim Ltbif() As Integer
    ''' <summary>
    ''' Scratch array: holds each file's row before a sort for the comparer's tie-break, the
    ''' unselected rows in btnConn, and a copy of selected indices in DspTe.
    ''' </summary>
    Dim LtbifX() As Integer
    ''' <summary>
    ''' Live row count of RegisterList, readable from outside to know how many leading entries of
    ''' the order array are registered.
    ''' </summary>
    Public RegisteredCount As Integer
    ''' <summary>
    ''' Live row count of RemoveList; every move keeps ListAN00 + RegisteredCount equal to ListAN.
    ''' </summary>
    Dim ListAN00 As Integer
    ''' <summary>
    ''' Row DspTe reselects in RegisterList after a change; -1 tells DspTe to leave the current
    ''' selection alone.
    ''' </summary>
    Dim ListAC As Integer  'ListBox A カーソル位置
    ''' <summary>
    ''' Row DspTe reselects in RemoveList; -1 likewise keeps the existing selection.
    ''' </summary>
    Dim ListBC As Integer  'ListBox B カーソル位置
    ''' <summary>
    ''' Comparer shared by both paths of btnSort; LoadItems fills its arrays.
    ''' </summary>
    Dim DIN1 As SortComparer
    Dim TA As Integer
    ''' <summary>
    ''' Image-list index used as the default DisplayMode and drawn instead when icon extraction
    ''' fails.
    ''' </summary>
    Const DrawImgListN As Integer = 225
    Public BasePath As String
    Public DisplayMode As Integer
#End Region


    ''' <summary>リストビューのフォルダの再構築</summary>
    Public Sub LoadItems(ByVal ListAN As Integer, _
                         ByVal ListAN0 As Integer, _
                         ByVal Ltrbf As Integer(), _
                         ByVal LtrbfIq As Integer(), _
                         ByVal LtrbfN As String(), _
                         ByVal LtrbfTA As Integer(), _
                         ByVal Ltrbf_WTime As DateTime(), _
                         ByVal Ltrbf_CTime As DateTime(), _
                         ByVal Ltrbf_size As Long(), _
                         ByVal TA As Integer _
                         )
        ' The comparer keeps references to the caller's arrays and compares file numbers, not
        ' rows.
        DIN1 = New SortComparer
        DIN1.Names = LtrbfN
        DIN1.SizeKb = LtrbfIq
        DIN1.UpdatedTimes = Ltrbf_WTime
        DIN1.CreatedTimes = Ltrbf_CTime
        DIN1.Ltrbf_size = Ltrbf_size
        ' With -1 the three extra cases in Compare fall on -1, 0 and 1, and 0 and 1 are caught
        ' first by the earlier cases because Select Case takes the first match.
        DIN1.ExtensionMode = -1
        If (TA = 0) Then
            Me.Text = "リストビューのファイルの再構築"
            Me.RemoveLabel.Text = "&O: 削除するファイル"
            Me.RegisterLabel.Text = "&P: 登録するファイル"
            ' The three entries are appended after the existing ones, so their combo indices are
            ' ExtensionMode, ExtensionMode+1 and ExtensionMode+2, matching Compare; if the combo
            ' already held 7 entries they become 7, 8 and 9.
            DIN1.ExtensionMode = SortCombo.Items.Count
            Me.SortCombo.Items.Add("サイズ 昇順")
            Me.SortCombo.Items.Add("サイズ 降順")
            Me.SortCombo.Items.Add("拡張子 昇順")
        End If
        Me.ListAN = ListAN
        Me.ListAN0 = ListAN0
        ' Only the reference is stored, so the caller's order array is edited in place.
        Me.Ltbif = Ltrbf
        Me.LtrbfN = LtrbfN
        Me.LtrbfIq = LtrbfIq
        Me.LtrbfTA = LtrbfTA
        ' ReDim with upper bound ListAN gives ListAN+1 slots, enough for every file plus the
        ' staging use in Dosel1 and btnConn.
        ReDim LtrbfF(ListAN)
        ReDim LtbifX(ListAN)
        ' The comparer reads prior row positions from LtbifX, which btnSort fills just before each
        ' sort.
        DIN1.OriginalIndex = LtbifX

        Call RefreshLists()

        ' Setting RangeCombo raises SelectedIndexChanged, which runs DspBtn.
        SortCombo.SelectedIndex = 0
        RangeCombo.SelectedIndex = 0

        DspBtn()

        ' With one file or none there is nothing to sort.
        If (RegisteredCount + ListAN00) <= 1 Then
            SortCombo.Enabled = False
            RangeCombo.Enabled = False
        End If
        ' No files at all: every editing control is disabled and focus goes to the abort button.
        If (RegisteredCount + ListAN00) = 0 Then
            ResetButton.Enabled = False
            OkButton.Enabled = False
            RegisterList.Enabled = False
            RemoveList.Enabled = False
            Me.AbortButton.Select()
            Return
        End If
        If (RegisteredCount = 0) Then
            'ListBox A Item数が０
            Me.RemoveList.Select()
        Else
            Me.RegisterList.Select()
        End If
    End Sub

    ''' <summary>
    ''' Discards all edits and restores the initial split: files 0 to ListAN0-1 registered in order,
    ''' the rest in RemoveList; ListAN 5 and ListAN0 3 give rows for files 0, 1, 2 and 3, 4.
    ''' </summary>
    Public Sub RefreshLists()
        RegisteredCount = ListAN0
        ListAN00 = ListAN - ListAN0
        Dim i As Integer
        With RemoveList
            .BeginUpdate()
            .Items.Clear()
            If (ListAN00 > 0) Then
                For i = 0 To ListAN00 - 1
                    ' RemoveList row i shows file ListAN0+i.
                    LtrbfF(i) = ListAN0 + i
                    .Items.Add(i)
                Next
                .SelectedIndex = 0 'チラツキを抑える
            End If
            .EndUpdate()
        End With
        With RegisterList
            .BeginUpdate()
            .Items.Clear()
            If (RegisteredCount > 0) Then
                For i = 0 To RegisteredCount - 1
                    Ltbif(i) = i
                    .Items.Add(i)
                    ' Files whose flag is 2 or more start selected.
                    If (LtrbfTA(i) >= 2) Then .SetSelected(i, True)
                Next
            End If
            .EndUpdate()
            .Select()
        End With
        ' Cursor rows go back to the top for the next DspTe.
        ListAC = 0
        ListBC = 0
    End Sub

    ''' <summary>
    ''' Brings item counts in line with RegisteredCount and ListAN00 and restores the cursor rows.
    ''' Items are only row numbers and drawing looks up the file through the order arrays, so a list
    ''' that must grow only gets rows appended, while one that must shrink is cleared and refilled.
    ''' Ind 0 also updates RemoveList; other values touch RegisterList only, as after a reorder.
    ''' </summary>
    Private Sub DspTe(ByVal Ind As Integer)
        Dim i As Integer
        Dim ListA1 As Integer
        If (Ind = 0) Then
            With RemoveList
                .BeginUpdate()
                If (.Items.Count > ListAN00) Then
                    ListA1 = 0
                    .Items.Clear()
                Else
                    ListA1 = .Items.Count
                End If
                For i = ListA1 To ListAN00 - 1
                    .Items.Add(i)
                Next
                ' ListBC is clamped to the last row, e.g. 5 when 6 rows remain; -1 keeps the
                ' selection the list already has.
                If (.Items.Count > 0) AndAlso (ListBC >= 0) Then
                    If (ListBC >= .Items.Count) Then
                        ListBC = .Items.Count - 1
                    End If
                    .SetSelected(ListBC, True)
                End If
                .EndUpdate()
            End With
        End If
        With RegisterList
            .BeginUpdate()
            If (.Items.Count > RegisteredCount) Then
                ListA1 = 0
                .Items.Clear()
            Else
                ListA1 = .Items.Count
            End If
            For i = ListA1 To RegisteredCount - 1
                .Items.Add(i)
            Next
            ' When ListAC is -1 the current selection is kept; otherwise it is replaced by the
            ' single row ListAC.
            If (.Items.Count > 0) AndAlso (ListAC >= 0) Then
                'ListA 移動不可データ
                For i = 0 To .SelectedIndices.Count - 1
                    ' Selected indices are copied first because deselecting rows changes
                    ' SelectedIndices while it is being read.
                    LtbifX(i) = .SelectedIndices(i)
                Next
                For i = .SelectedIndices.Count - 1 To 0 Step -1
                    .SetSelected(LtbifX(i), False)
                Next
                If (ListAC >= .Items.Count) Then
                    ListAC = .Items.Count - 1
                End If
                .SetSelected(ListAC, True)
            End If
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Throws away all moves and reordering.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        Call RefreshLists()
        DspBtn()
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelButton.Click
        '選択 ListBoxA
        With RegisterList
            ' CatchListAC flags each selected row negative; -1 means nothing is selected, so
            ' nothing was flagged.
            If (CatchListAC() = -1) Then Return
            Dim ListA1 As Integer = 0
            ' Compacts RegisterList: flagged entries are decoded (-v-1 back to v, e.g. -4 to 3)
            ' and appended to RemoveList, the rest close up in order.
            For i As Integer = 0 To RegisteredCount - 1
                If (Ltbif(i) < 0) Then
                    LtrbfF(ListAN00) = -1 * Ltbif(i) - 1
                    ListAN00 += 1
                Else
                    Ltbif(ListA1) = Ltbif(i)
                    ListA1 += 1
                End If
            Next
            ' Redraws only if at least one row left the list.
            If (ListA1 < RegisteredCount) Then
                RegisteredCount = ListA1
                DspTe(0)
                DspBtn()
                DelButton.Select()
            End If
        End With
    End Sub

    Private Sub btnNonDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NonSelectButton.Click
        '非選択 ListBoxA
        With RegisterList
            ' Return value ignored: with no selection every row is unflagged and the whole list
            ' moves.
            Call CatchListAC()
            Dim ListA1 As Integer = 0
            ' The inverse of btnDel: unflagged rows go to RemoveList, flagged ones stay and are
            ' decoded.
            For i As Integer = 0 To RegisteredCount - 1
                If (Ltbif(i) >= 0) Then
                    LtrbfF(ListAN00) = Ltbif(i)
                    ListAN00 += 1
                Else
                    Ltbif(ListA1) = -1 * Ltbif(i) - 1
                    ListA1 += 1
                End If
            Next
            If (ListA1 < RegisteredCount) Then
                RegisteredCount = ListA1
                DspTe(0)
                DspBtn()
                NonSelectButton.Select()
            End If
        End With
    End Sub

    Private Sub btnDelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelAllButton.Click
        '全部 ListBoxA
        If (RegisteredCount = 0) Then Return
        With RegisterList
            For i As Integer = 0 To RegisteredCount - 1
                LtrbfF(ListAN00) = Ltbif(i)
                ListAN00 += 1
            Next
        End With
        ListAC = 0
        ' ListBC -1 keeps any selection RemoveList already has, since its existing rows do not
        ' shift when rows are appended.
        If (RemoveList.SelectedIndices.Count = 0) Then ListBC = 0 Else ListBC = -1
        RegisteredCount = 0
        DspTe(0)
        DspBtn()
        DelAllButton.Select()
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpButton.Click
        '上へ ListBoxA
        With RegisterList
            ' Up and Down need exactly one selected row.
            If Not .SelectedIndices.Count = 1 Then Return
            Dim SlctN As Integer = .SelectedIndex
            If (SlctN = 0) Then Return
            Dim buf As Integer
            ' Swapping the two file numbers moves the file; the selection change on both rows
            ' repaints them with their new files.
            buf = Ltbif(SlctN)
            Ltbif(SlctN) = Ltbif(SlctN - 1)
            Ltbif(SlctN - 1) = buf
            .SetSelected(SlctN, False)
            .SelectedIndex = SlctN - 1
            UpButton.Select()
        End With
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownButton.Click
        '下へ ListBoxA
        With RegisterList
            If Not .SelectedIndices.Count = 1 Then Return
            Dim SlctN As Integer = .SelectedIndex
            ' The last row cannot move down.
            If (SlctN = .Items.Count - 1) Then Return
            Dim buf As Integer
            buf = Ltbif(SlctN)
            Ltbif(SlctN) = Ltbif(SlctN + 1)
            Ltbif(SlctN + 1) = buf
            .SetSelected(SlctN, False)
            .SelectedIndex = SlctN + 1
            DownButton.Select()
        End With
    End Sub

    Private Sub btnADD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        '選択 ListBoxB
        With RemoveList
            ' ListBC -1 means no RemoveList selection; the flag loop then does nothing and the
            ' handler returns.
            ListBC = RemoveList.SelectedIndex
            ListAC = RegisterList.SelectedIndex
            If (ListAC = -1) Then ListAC = 0
            Dim j As Integer
            ' Selected RemoveList entries are flagged -v-1 so the compaction below can tell them
            ' apart.
            For Each j In .SelectedIndices
                LtrbfF(j) = -1 * LtrbfF(j) - 1
            Next
            If (ListBC = -1) Then Return
            Dim ListA1 As Integer = 0
            ' Flagged entries are decoded and appended to the end of RegisterList in RemoveList
            ' order; the rest close up.
            For i As Integer = 0 To ListAN00 - 1
                If (LtrbfF(i) < 0) Then
                    Ltbif(RegisteredCount) = -1 * LtrbfF(i) - 1
                    RegisteredCount += 1
                Else
                    LtrbfF(ListA1) = LtrbfF(i)
                    ListA1 += 1
                End If
            Next
            If (ListA1 < ListAN00) Then
                ListAN00 = ListA1
                DspTe(0)
                DspBtn()
            End If
        End With
    End Sub

    Private Sub btnAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddAllButton.Click
        '全部 ListBoxB
        If (ListAN00 = 0) Then Return
        With RemoveList
            For i As Integer = 0 To ListAN00 - 1
                Ltbif(RegisteredCount) = LtrbfF(i)
                RegisteredCount += 1
            Next
        End With
        ' ListAC -1 keeps the current RegisterList selection, whose rows stay put as rows are
        ' appended.
        If (RegisterList.SelectedIndices.Count = 0) Then ListAC = 0 Else ListAC = -1
        ListBC = 0
        ListAN00 = 0
        DspTe(0)
        DspBtn()
    End Sub

    Private Sub ListBoxB_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveList.DoubleClick
        '二回クリック ListBoxB
        With RemoveList
            ' Moves exactly one double-clicked file to the end of RegisterList.
            If .SelectedIndices.Count <> 1 Then Return
            Dim SlctN As Integer = .SelectedIndex
            Dim ListA1 As Integer = 0
            For i As Integer = 0 To ListAN00 - 1
                If (i = SlctN) Then
                    Ltbif(RegisteredCount) = LtrbfF(i)
                    RegisteredCount += 1
                Else
                    LtrbfF(ListA1) = LtrbfF(i)
                    ListA1 += 1
                End If
            Next
            ListAN00 = ListA1
            If (RegisterList.SelectedIndices.Count = 0) Then ListAC = 0 Else ListAC = -1
            ' -1 stops DspTe from selecting in RemoveList, which is done below instead.
            ListBC = -1
            DspTe(0)
            ListA1 = .Items.Count
            If (ListA1 = 0) Then
                DspBtn()
            Else
                ' Keeps the cursor on the same row, or the one above if the last row moved out;
                ' double-clicking row 2 of 3 leaves 2 rows and selects row 1.
                If (SlctN > ListA1 - 1) Then
                    SlctN = SlctN - 1
                End If
                .SetSelected(SlctN, True)
                DspBtn()
            End If
        End With
    End Sub

    Private Sub ListBoxA_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RegisterList.DoubleClick
        '二回クリック ListBoxA
        With RegisterList
            ' Moves the one double-clicked file to the end of RemoveList.
            If .SelectedIndices.Count <> 1 Then Return
            Dim SlctN As Integer = .SelectedIndex
            Dim ListA1 As Integer = 0
            For i As Integer = 0 To RegisteredCount - 1
                If (i = SlctN) Then
                    LtrbfF(ListAN00) = Ltbif(i)
                    ListAN00 += 1
                Else
                    Ltbif(ListA1) = Ltbif(i)
                    ListA1 += 1
                End If
            Next
            RegisteredCount = ListA1
            If (RemoveList.SelectedIndices.Count = 0) Then ListBC = 0 Else ListBC = -1
            ' -1 stops DspTe from selecting; the shrunken list is refilled without selection and
            ' the old row is reselected below.
            ListAC = -1
            DspTe(0)
            ListA1 = .Items.Count
            If (ListA1 = 0) Then
                DspBtn()
            Else
                If (SlctN > ListA1 - 1) Then
                    SlctN = SlctN - 1
                End If
                .SetSelected(SlctN, True)
                DspBtn()
            End If
        End With
    End Sub

    Private Sub ListBoxB_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles RemoveList.DrawItem
        ' Index can be -1 when there is no item to draw.
        If Not (e.Index < 0) Then
            DrawItemFor(LtrbfF(e.Index), ListAN00, e)
        End If
    End Sub

    Private Sub ListBoxA_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles RegisterList.DrawItem
        If Not (e.Index < 0) Then
            DrawItemFor(Ltbif(e.Index), RegisteredCount, e)
        End If
    End Sub

    ''' <summary>
    ''' Paints one row: background, a 16 by 16 icon, an optional red stroke and the file name.
    ''' ListAN is the live count of that list and doubles as a failure flag after icon extraction.
    ''' </summary>
    Private Sub DrawItemFor(ByVal DrawItemN As Integer, ByVal ListAN As Integer, ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Dim ind As Integer = e.Index
        e.DrawBackground()
        Dim textBrush As Brush
        Dim fileIcon As System.Drawing.Icon = Nothing
        ' A row at or beyond the live count gets only its background.
        If ListAN <= ind Then Return

        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            textBrush = SystemBrushes.HighlightText
        Else
            textBrush = SystemBrushes.ControlText
        End If
        ' Files whose icon index equals DisplayMode get their associated icon read from BasePath
        ' plus name; others use the shared image list.
        If (LtrbfIq(DrawItemN) = DisplayMode) Then
            'アイコン取り出し
            Try
                fileIcon = System.Drawing.Icon.ExtractAssociatedIcon(BasePath + LtrbfN(DrawItemN))
            Catch ex As Exception
                ' On failure the count parameter is reused as a flag so the image DrawImgListN is
                ' drawn instead.
                ListAN = -1
            End Try
            If Not ListAN = -1 Then
                e.Graphics.DrawIcon(fileIcon, New Rectangle(e.Bounds.X + 1, e.Bounds.Y + 1, 16, 16))
                ' Each paint extracts a new icon, so it is disposed right after drawing.
                fileIcon.Dispose()
            Else
                Utilities.Workspace.IconList.Draw(e.Graphics, e.Bounds.X + 1, e.Bounds.Y + 1, DrawImgListN)
            End If
        Else
            Utilities.Workspace.IconList.Draw(e.Graphics, e.Bounds.X + 1, e.Bounds.Y + 1, LtrbfIq(DrawItemN))
        End If
        ' Bit 0 of the file's flag clear marks the row with a red diagonal stroke over the icon.
        If ((LtrbfTA(DrawItemN) And 1) = 0) Then
            Using redPen As New Pen(Color.Red, 2)
                e.Graphics.DrawLine(redPen, 17, e.Bounds.Y, 10, e.Bounds.Y + 17)
            End Using
        End If
        ' Text starts at 20 px to clear the 16 px icon drawn at offset 1.
        e.Graphics.DrawString(LtrbfN(DrawItemN), e.Font, textBrush, e.Bounds.X + 20, e.Bounds.Y + 3)
    End Sub

    ''' <summary>
    ''' Sorts RegisterList with DIN1 in the mode chosen in SortCombo, either the whole list or, with
    ''' RangeCombo index 1, part of the selection.
    ''' </summary>
    Private Sub btnSort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SortButton.Click
        '整列
        If RegisteredCount <= 1 Then Return
        DIN1.SortMode = SortCombo.SelectedIndex
        If (RangeCombo.SelectedIndex = 1) Then
            ' Flags every selected row; since SelectedIndex is the lowest selected row, all
            ' flagged rows lie at or after ListAC.
            If (CatchListAC() = -1) Then Return
            'ListBoxA 整列
            Dim listN As Integer = RegisteredCount
            ' Decodes each flagged row and records its row in LtbifX for the tie-break; listN ends
            ' as the first unflagged row after ListAC, or RegisteredCount if none.
            For i As Integer = ListAC To RegisteredCount - 1
                If Ltbif(i) >= 0 Then
                    If (listN = RegisteredCount) Then listN = i
                Else
                    Ltbif(i) = -1 * Ltbif(i) - 1
                    LtbifX(Ltbif(i)) = i
                End If
            Next
            ' listN becomes the length of the unbroken run of selected rows from ListAC; with rows
            ' 2, 3, 4 and 7 selected it is 3, so rows 2 to 4 are sorted and row 7 stays where it
            ' is.
            listN = listN - ListAC

            ' A run of one row needs no sort; its flags are already cleared.
            If listN = 1 Then Return

            ' Array.Sort is not stable, so Compare falls back to the LtbifX positions to keep
            ' equal files in their prior order.
            Array.Sort(Ltbif, ListAC, listN, DIN1)
            DspTe(1)
            With RegisterList
                .BeginUpdate()
                ' DspTe left only row ListAC selected; the rest of the sorted run is reselected,
                ' ListAC last.
                For i As Integer = ListAC + 1 To ListAC + (listN - 1)
                    .SetSelected(i, True)
                Next
                .SetSelected(ListAC, True)
                .EndUpdate()
                DspBtn()
                SortButton.Select()
            End With
        Else
            ' Every row's position is recorded for the tie-break before the whole list is sorted.
            For i As Integer = 0 To RegisteredCount - 1
                LtbifX(Ltbif(i)) = i
            Next
            'ListBoxA 整列
            Array.Sort(Ltbif, 0, RegisteredCount, DIN1)
            ListAC = 0
            DspTe(1)
            DspBtn()
            SortButton.Select()
        End If
    End Sub

    Private Sub btnTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopButton.Click
        '先頭へ ListBoxA
        Dosel1(0)
        TopButton.Select()
    End Sub

    ''' <summary>
    ''' Moves all selected rows to the top (ind 0) or bottom (other values), keeping relative order.
    ''' Rows that move behind are staged in LtrbfF past its live entries, which stay hidden because
    ''' ListAN00 is unchanged, then copied back after the packed ones. Rows [a, b*, c, d*] give [b,
    ''' d, a, c] with rows 0-1 selected for top and [a, c, b, d] with rows 2-3 selected for bottom.
    ''' </summary>
    Private Sub Dosel1(ByVal ind As Integer)
        With RegisterList
            Dim c As Integer
            Dim SelN As Integer
            If (CatchListAC() = -1) Then Return
            Dim I4 As Integer = 0
            c = ListAN00
            If ind = 0 Then
                For i As Integer = 0 To RegisteredCount - 1
                    If (Ltbif(i) >= 0) Then
                        LtrbfF(c) = Ltbif(i)
                        c += 1
                    Else
                        Ltbif(I4) = -1 * Ltbif(i) - 1
                        I4 += 1
                    End If
                Next
                ListAC = 0
                SelN = I4
            Else
                ' Bottom: unflagged rows are packed at the front and flagged ones decoded into
                ' staging.
                For i As Integer = 0 To RegisteredCount - 1
                    If (Ltbif(i) >= 0) Then
                        Ltbif(I4) = Ltbif(i)
                        I4 += 1
                    Else
                        LtrbfF(c) = -1 * Ltbif(i) - 1
                        c += 1
                    End If
                Next
                ' The moved block starts at row I4, and SelN is the number staged there.
                ListAC = I4
                SelN = c - ListAN00
            End If
            ' Appends the staged files after the packed ones.
            For i As Integer = 0 To c - ListAN00 - 1
                Ltbif(I4 + i) = LtrbfF(ListAN00 + i)
            Next
            DspTe(1)
            .BeginUpdate()
            Dim st As Integer, E As Integer
            st = ListAC + 1
            E = ListAC + _
            (SelN - 1)
            ' Reselects the whole moved block, ListAC last, after DspTe left only ListAC selected.
            For i As Integer = st To E
                .SetSelected(i, True)
            Next
            .SetSelected(ListAC, True)
            .EndUpdate()
            DspBtn()
        End With
    End Sub

    ''' <summary>
    ''' Records the cursor rows and flags each selected RegisterList entry as -v-1 (file 3 becomes
    ''' -4). Callers must decode every flagged entry before the list is drawn again; each caller
    ''' does so while compacting or reordering. Returns the lowest selected row, or -1 when none is
    ''' selected.
    ''' </summary>
    Private Function CatchListAC() As Integer
        ListAC = RegisterList.SelectedIndex
        ListBC = RemoveList.SelectedIndex
        ' A RemoveList with no selection gets row 0 as its cursor for the next DspTe.
        If (ListBC = -1) Then ListBC = 0
        '移動可データ確保
        Dim j As Integer
        For Each j In RegisterList.SelectedIndices
            Ltbif(j) = -1 * Ltbif(j) - 1
        Next
        Return ListAC
    End Function

    Private Sub btnTail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TailButton.Click
        '末尾へ ListBoxA
        Dosel1(1)
        TailButton.Select()
    End Sub

    ''' <summary>
    ''' Gathers the selected rows into one block starting at the first selected row, keeping the
    ''' order within both groups; rows above the first selection stay put. [a, b*, c, d*, e] becomes
    ''' [a, b, d, c, e] with rows 1-2 selected.
    ''' </summary>
    Private Sub btnConn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectButton.Click
        '隣接させる
        Dim st As Integer, en As Integer, c As Integer, i4 As Integer
        Dim i As Integer
        With RegisterList
            If (CatchListAC() = -1) Then Return
            i4 = ListAC
            c = ListAN00
            '移動不可データを作成
            Dim I5 As Integer = 0
            ' Unflagged rows from ListAC on go to LtbifX, flagged ones are decoded into staging in
            ' LtrbfF past its live entries.
            For i = ListAC To RegisteredCount - 1
                If (Ltbif(i) >= 0) Then
                    LtbifX(I5) = Ltbif(i)
                    I5 += 1
                Else
                    LtrbfF(c) = -1 * Ltbif(i) - 1
                    c += 1
                End If
            Next
            ' After this loop i is one past its limit, the number of staged rows, which the next
            ' statement adds to i4 to find where the unselected rows resume.
            For i = 0 To c - ListAN00 - 1
                Ltbif(i4 + i) = LtrbfF(ListAN00 + i)
            Next
            '前 移動終了
            i4 += i
            For i = 0 To I5 - 1
                Ltbif(i4 + i) = LtbifX(i)
            Next
            DspTe(1)
            .BeginUpdate()
            st = ListAC + 1
            ' The range st to en covers the staged count minus one rows, so with row ListAC the
            ' whole block is reselected.
            en = ListAC + (c - ListAN00 - 1)
            For i = st To en
                .SetSelected(i, True)
            Next
            .SetSelected(ListAC, True)
            .EndUpdate()
            DspBtn()
            ConnectButton.Select()
        End With
    End Sub

    ''' <summary>
    ''' Enables each button only where it can change something, from RegisterList's row and
    ''' selection counts: Up and Down need one selection among two or more rows, Top, Tail and
    ''' Connect do nothing when every row is selected, and Connect needs two selected rows.
    ''' </summary>
    Private Sub DspBtn()
        Dim SelN As Integer
        Dim ItemN As Integer = RegisterList.Items.Count
        SelN = RegisterList.SelectedIndices.Count

        UpButton.Enabled = (ItemN >= 2) AndAlso (SelN = 1)
        DownButton.Enabled = UpButton.Enabled
        DelButton.Enabled = (SelN >= 1)
        TopButton.Enabled = (SelN >= 1) AndAlso (SelN <> ItemN)
        TailButton.Enabled = TopButton.Enabled
        ConnectButton.Enabled = (SelN >= 2) AndAlso (SelN <> ItemN)
        DelAllButton.Enabled = (ItemN >= 1)
        NonSelectButton.Enabled = (ItemN >= 1) AndAlso (SelN <> ItemN)
        AddButton.Enabled = (RemoveList.SelectedIndices.Count >= 1)
        AddAllButton.Enabled = (RemoveList.Items.Count >= 1)
        ' In selection mode Sort needs at least two selected rows to form a run.
        If (RangeCombo.SelectedIndex = 1) Then
            SortButton.Enabled = (SelN >= 2)
        Else
            SortButton.Enabled = (ItemN >= 2)
        End If
        ' Focus goes to whichever list still has rows.
        If (RegisterList.Items.Count = 0) Then
            Me.RemoveList.Select()
        Else
            If (RemoveList.Items.Count = 0) Then Me.RegisterList.Select()
        End If
    End Sub

    ''' <summary>
    ''' Button states depend on RegisterList's selection, so they are refreshed on each change.
    ''' </summary>
    Private Sub ChaCmoSelIndx(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterList.SelectedIndexChanged
        DspBtn()
    End Sub

    Private Sub RangeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RangeCombo.SelectedIndexChanged
        DspBtn()
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HighlightLabel.Click
        ' Switches DisplayMode between DrawImgListN and -1, changing which files DrawItemFor draws
        ' with an extracted icon.
        If (DisplayMode = DrawImgListN) Then
            DisplayMode = -1
        Else
            DisplayMode = DrawImgListN
        End If
        ' Only the drawing changes, so both lists are repainted without touching their items.
        RegisterList.Refresh()
        RemoveList.Refresh()
    End Sub

    ''' <summary>
    ''' Orders file numbers by the attribute SortMode selects, breaking ties by OriginalIndex so
    ''' equal files keep their prior order.
    ''' </summary>
    Private Class SortComparer
        Implements IComparer

        'Array.Sort用に使用
        Public Names As String()
        Public SizeKb As Integer()
        Public OriginalIndex As Integer()
        Public SortMode As Integer
        Public ExtensionMode As Integer
        Public UpdatedTimes As DateTime()
        Public CreatedTimes As DateTime()
        Public Ltrbf_size As Long()

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim ix As Integer = CType(x, Integer)
            Dim iy As Integer = CType(y, Integer)
            Dim N As Integer
            Select Case SortMode
                Case 0 '名前 昇順
                    N = String.Compare(Names(ix), Names(iy), True)
                Case 1 'アイコン 昇順
                    ' Icon indexes are grouped by integer division by NorveRaFormat.ImageStride,
                    ' so indexes in the same block compare equal and fall to the tie-break.
                    N = SizeKb(ix) \ NorveRaFormat.ImageStride - SizeKb(iy) \ NorveRaFormat.ImageStride
                Case 2 'アイコン 降順
                    N = SizeKb(iy) \ NorveRaFormat.ImageStride - SizeKb(ix) \ NorveRaFormat.ImageStride
                Case 3 '更新日時 昇順
                    N = UpdatedTimes(ix).CompareTo(UpdatedTimes(iy))
                Case 4 '更新日時 降順
                    N = UpdatedTimes(iy).CompareTo(UpdatedTimes(ix))
                Case 5 '作成日時 昇順
                    N = CreatedTimes(ix).CompareTo(CreatedTimes(iy))
                Case 6 '作成日時 降順
                    N = CreatedTimes(iy).CompareTo(CreatedTimes(ix))
                ' These cases are tested after 0 to 6, so they only take effect for values no
                ' earlier case matches.
                Case ExtensionMode + 0 'サイズ 昇順
                    N = Ltrbf_size(ix).CompareTo(Ltrbf_size(iy))
                Case ExtensionMode + 1 'サイズ 降順
                    N = Ltrbf_size(iy).CompareTo(Ltrbf_size(ix))
                Case ExtensionMode + 2 '拡張子 昇順
                    Dim c As Integer
                    Dim d As Integer
                    ' The extension is the text after the last dot; a name with no dot or ending
                    ' in a dot counts as having none.
                    c = Names(ix).LastIndexOf(".")
                    d = Names(iy).LastIndexOf(".")
                    If (c = Names(ix).Length - 1) Then c = -1
                    If d = Names(iy).Length - 1 Then d = -1
                    ' Names with an extension sort before names without; two without keep their
                    ' prior order.
                    If c = -1 OrElse d = -1 Then
                        If c <> -1 Then Return -1
                        If d <> -1 Then Return 1

                        Return OriginalIndex(ix) - OriginalIndex(iy)
                    End If
                    ' Extensions compare case-insensitively, so a.TXT and b.txt tie and keep their
                    ' prior order.
                    N = String.Compare(Names(ix).Substring(c + 1), Names(iy).Substring(d + 1), True)
            End Select
            ' Prior row difference, e.g. rows 4 and 2 give 2, so the later row sorts after.
            If N = 0 Then Return OriginalIndex(ix) - OriginalIndex(iy)
            Return N
        End Function

    End Class
End Class
