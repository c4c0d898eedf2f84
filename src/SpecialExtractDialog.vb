' Lets the user pick one of five extraction conditions plus options, then reports the choice back.
' The caller sets SelectedMode and ExtractOptions before showing the dialog. Load tags each radio
' with its mode number and restores the checkboxes, the CheckedChanged handler keeps SelectedMode
' and control enablement in step, and each button stores a result code in Me.Tag before closing.
Option Explicit On

Public Class SpecialExtractDialog
    ''' <summary>
    ''' Index of the chosen condition, 0 to 4; it picks the radio on load and is rewritten whenever
    ''' a radio becomes checked.
    ''' </summary>
    Public SelectedMode As Integer
    Public ExtractOptions As Integer
    ''' <summary>
    ''' ExtractOptions is a bit set: bit value 2 checks ExtractAllInFolderCheck and 4 checks
    ''' ExtractAllFilesCheck, so 6 checks both and 0 neither.
    ''' </summary>
    Private Sub SpecialExtractDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'ラジオボックスの隠し情報を隠しテキストしておく
        '実行時(抽出ラジオボックスのジャンプ指標)とる暇ないのでここですでに採取しておく
        FileWithDescriptionRadio.Tag = 0
        FolderWithDescriptionRadio.Tag = 1
        BothWithDescriptionRadio.Tag = 2
        RemoveFolderWithoutFilesRadio.Tag = 3
        RemoveEmptyFolderRadio.Tag = 4

        ' Result code stays 0 unless a button sets it: 1 for extract, 2 for not-extract.
        Me.Tag = 0
        'デフォルトのラジオボックスを選択
        CType(ConditionGroup.Controls.Item(SelectedMode), RadioButton).Checked = True

        'フォルダ抽出のとき、抽出フォルダにあるすべてのファイルを抽出する
        ExtractAllInFolderCheck.Checked = (ExtractOptions And 2) = 2
        'ファイル抽出のとき、抽出ファイルのあるフォルダのすべてのファイルを抽出する
        ExtractAllFilesCheck.Checked = (ExtractOptions And 4) = 4
        'ファイル抽出のとき、抽出ファイルのないフォルダは抽出しない
        SkipEmptyFoldersCheck.Checked = (TreeSearchEngine.ReplaceEnabled = 1)
    End Sub

    '抽出ボタン
    Private Sub ExtractButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExtractButton.Click
        Me.Tag = 1
        Me.Close()
    End Sub
    'not抽出ボタン
    Private Sub NotExtractButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotExtractButton.Click
        Me.Tag = 2
        Me.Close()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Tag = 0
        Me.Close()
    End Sub

    Private Sub rdo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileWithDescriptionRadio.CheckedChanged, FolderWithDescriptionRadio.CheckedChanged, BothWithDescriptionRadio.CheckedChanged, RemoveFolderWithoutFilesRadio.CheckedChanged, RemoveEmptyFolderRadio.CheckedChanged
        'デフォルトの抽出条件のジャンプ指標
        Dim radio As RadioButton = CType(sender, RadioButton)
        ' Both the radio losing the check and the one gaining it raise this event; only the
        ' checked one acts.
        Dim wdeb As Boolean = radio.Checked
        If wdeb = True Then
            SelectedMode = DirectCast(radio.Tag, Integer)
            ' Modes 3 and 4 disable NotExtractButton and all three checkboxes; for example, Tag 1
            ' leaves only ExtractAllInFolderCheck and NotExtractButton enabled.
            wdeb = SelectedMode >= 3
            If wdeb = True Then
                'ファイルを持たないフォルダを取り除く/説明がなくファイルを持たないフォルダを取り除く
                NotExtractButton.Enabled = False
                SkipEmptyFoldersCheck.Enabled = False
                ExtractAllFilesCheck.Enabled = False
                ExtractAllInFolderCheck.Enabled = False
            Else
                wdeb = (SelectedMode = 2)
                'ファイルとフォルダ両者の場合NOT抽出の実行は中止
                If wdeb = True Then NotExtractButton.Enabled = False Else NotExtractButton.Enabled = True

                'ファイル抽出の場合
                wdeb = (SelectedMode = 0)
                If wdeb = True Then SkipEmptyFoldersCheck.Enabled = True Else SkipEmptyFoldersCheck.Enabled = False
                'ファイルの場合あるいはすべての場合
                ExtractAllFilesCheck.Enabled = (SelectedMode = 0 OrElse SelectedMode = 2)
                'フォルダの場合あるいはすべての場合
                ExtractAllInFolderCheck.Enabled = (SelectedMode = 1 OrElse SelectedMode = 2)
            End If
        End If
    End Sub
End Class
