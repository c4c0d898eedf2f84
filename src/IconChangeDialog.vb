''' <summary>
''' Edits four shared `TreeSearchEngine` values through four combo boxes. The combos are filled from
''' those values on load and written back only when OK is pressed. `Tag` records the outcome, 1 for
''' OK and 0 otherwise. OK is enabled only while extended ranges are on and the folder or file
''' choice actually changes.
''' </summary>
Public Class IconChangeDialog

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub IconChangeDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Starts at 0, so closing by the window frame counts as a cancel.
        Me.Tag = 0
        FolderBeforeCombo.SelectedIndex = TreeSearchEngine.ColumnOffset  '変更前
        FolderAfterCombo.SelectedIndex = TreeSearchEngine.ItemBlockSize  '変更後
        FileBeforeCombo.SelectedIndex = TreeSearchEngine.ScrollPosition  '変更前
        FileAfterCombo.SelectedIndex = TreeSearchEngine.PageSize  '変更後
        ' Runs the enable check once for the loaded selections; the handler ignores both
        ' arguments.
        IconCombo_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.Tag = 1
        ' Writes back before closing so callers see the new values afterwards.
        SetIconFileReg()
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Tag = 0
        Me.Close()
    End Sub

    Private Sub SetIconFileReg()
        TreeSearchEngine.ColumnOffset = FolderBeforeCombo.SelectedIndex  '変更前
        TreeSearchEngine.ItemBlockSize = FolderAfterCombo.SelectedIndex  '変更後
        TreeSearchEngine.ScrollPosition = FileBeforeCombo.SelectedIndex  '変更前
        TreeSearchEngine.PageSize = FileAfterCombo.SelectedIndex  '変更後
    End Sub

    Private Sub IconCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles FolderBeforeCombo.SelectedIndexChanged, FolderAfterCombo.SelectedIndexChanged, FileBeforeCombo.SelectedIndexChanged, FileAfterCombo.SelectedIndexChanged
        ' With extended ranges off, OK stays disabled and the dialog can only be cancelled.
        If NorveRaFormat.UseExtendedRanges = False Then Me.OkButton.Enabled = False : Exit Sub

        Dim folderUnchanged As Boolean
        ' folderUnchanged True means no folder change: after is 16 (no change) or 14 (excluded E),
        ' or before is 14.
        If (FolderAfterCombo.SelectedIndex = 16) OrElse (FolderBeforeCombo.SelectedIndex = 14) Then
            folderUnchanged = True
        ElseIf (FolderAfterCombo.SelectedIndex <> 14) Then
            folderUnchanged = False
        Else
            folderUnchanged = True
        End If
        Dim fileUnchanged As Boolean = (FileAfterCombo.SelectedIndex = 16)
        ' An identical before and after index, such as 7 to 7, always counts as no change.
        If (FolderBeforeCombo.SelectedIndex = FolderAfterCombo.SelectedIndex) Then folderUnchanged = True
        If (FileBeforeCombo.SelectedIndex = FileAfterCombo.SelectedIndex) Then fileUnchanged = True
        ' OK needs at least one of the two to change.
        If (folderUnchanged = True) AndAlso (fileUnchanged = True) Then
            Me.OkButton.Enabled = False
        Else
            Me.OkButton.Enabled = True
        End If
    End Sub

End Class
