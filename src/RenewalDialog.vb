''' <summary>
''' Presents a tabbed dialog of tree update modes, where each tab holds radio-button options tagged
''' with their option number plus 10. Before showing it, the caller sets IsRenewMode; when it is
''' False, the load handler disables the options about nonexistent items and every control on tabs
''' 0, 1, 3 and 4. The tab change handler keeps the selected page in tb and enables the run buttons
''' according to that tab's Tag. Clicking either run button writes the tab Tag to SelectedTabKind
''' and the checked option number to CheckedOption for the caller to read.
''' </summary>
Public Class RenewalDialog
#Region "変数の宣言"
    ''' <summary>
    ''' Selected tab page, set only by the tab change handler, which the load handler runs once so
    ''' it is set before any run button click.
    ''' </summary>
    Private tb As TabPage
    Private kaigyo As String = vbCrLf
    Public IsRenewMode As Boolean
    Public SelectedTabKind As Integer
    Public CheckedOption As Integer
#End Region

#Region "初期化コードの呼び出し"
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "動作定義の表示"
    Private Sub frmRenewal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '動作説明の表示
        AddHintLabel.Text = "未登録の実在するフォルダとファイルをツリーの末尾に追加登録します" & kaigyo & _
                    "登録済みの実在しないフォルダとファイルはツリーから削除されません"
        RenewHintLabel.Text = "実在するフォルダとファイルでツリーを再構成します" & kaigyo & _
                    "実在しない登録済みのフォルダとファイルは削除されるので注意してください"
        DeleteHintLabel.Text = "登録済みのフォルダとファイルの登録を解除します" & kaigyo & _
                    "未登録の実在するフォルダとファイルは追加登録されません"
        NewHintLabel.Text = "ツリーを新規に作成します" & kaigyo & _
                    "更新でないので、登録済みのファイルとフォルダの説明はすべて削除されます"
        ExtractHintLabel.Text = "抽出されるフォルダは登録済みフォルダに限定されます" & kaigyo & _
                    "抽出されるフォルダのファイル構成を説明付きファイルに限定するにはチェックを入れます" & kaigyo & _
                    "チェック指定は説明付きのフォルダが説明付きのファイルを持つフォルダより優先します"
        FileExtractHintLabel.Text = "登録済みフォルダのファイルを抽出します" & kaigyo
        FileRenewHintLabel.Text = "実在する登録済みのフォルダのファイルを対象に以下の処理を行います" & kaigyo & _
                    "実在しない登録済みのフォルダは削除されません" & kaigyo & _
                    "説明付きフォルダのファイルに対してだけ以下の処理を適用するにはチェックを入れます"
        FileDeleteHintLabel.Text = "実在する登録済みのフォルダのファイルを対象に以下の処理を行います" & kaigyo & _
                    "実在しない登録済みのフォルダのファイルは削除されません" & kaigyo & _
                    "特定のフォルダのファイルに対して以下の処理を禁止するにはチェックを入れます"

        Dim n As Integer
        'デフォルトオプションの表示
        Dim defaultOptions() As Integer = {4, 4, 4, 3, 3, 2, 1, 1}
        ' Tabs are matched to defaultOptions by position, so the array needs an entry for every
        ' tab; for example, the first tab's default of 4 checks its control tagged 14.
        For Each tp As TabPage In TreeTabs.TabPages
            For Each con As Control In tp.Controls
                ' CInt turns a missing Tag into 0, so untagged controls never match, and Exit For
                ' stops after the first match on each tab.
                If CInt(con.Tag) = defaultOptions(n) + 10 Then
                    DirectCast(con, RadioButton).Checked = True
                    Exit For
                End If
            Next
            n += 1
        Next

        '起動元が[メニュー]の場合
        If IsRenewMode = False Then
            DeleteNonexistentFoldersRadio.Enabled = False
            DeleteNonexistentFilesRadio.Enabled = False
            DeleteNonexistentRadio.Enabled = False
            DeleteTreeOfRegisteredRadio.Checked = True
            FileDeleteMissingRadio.Enabled = False
            ExtractMissingFilesRadio.Enabled = False
            ExtractUnregisteredFilesRadio.Enabled = False
            FileDeleteAllFoldersCheck.Checked = True
            FileDeleteAllFoldersCheck.Enabled = False
            For Each con As Control In TreeTabs.TabPages(0).Controls
                con.Enabled = False
            Next
            For Each con As Control In TreeTabs.TabPages(1).Controls
                con.Enabled = False
            Next
            For Each con As Control In TreeTabs.TabPages(3).Controls
                con.Enabled = False
            Next
            For Each con As Control In TreeTabs.TabPages(4).Controls
                con.Enabled = False
            Next

        Else
            '起動元が[1階層処理]の場合
        End If

        ' Run once here so tb, the protect checkbox visibility and the button states are set for
        ' the initially selected tab.
        TabControlSelectedIndexChanged(Nothing, Nothing)
    End Sub
#End Region

#Region "タブのイベント"
    Private Sub TabControlSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TreeTabs.SelectedIndexChanged
        cbSKA_CheckedChanged(Nothing, Nothing)
        tb = TreeTabs.SelectedTab
        Dim n As Integer = CInt(tb.Tag)
        ' Outside renew mode, tabs tagged 1, 2, 4 and 7 cannot run at all; otherwise only the
        ' one-level run is blocked, and only on the tab tagged 5.
        If IsRenewMode = False AndAlso (n = 1 OrElse n = 2 OrElse n = 4 OrElse n = 7) Then
            OneLevelRunButton.Enabled = False
            RunButton.Enabled = False
        Else
            OneLevelRunButton.Enabled = (n <> 5)
            RunButton.Enabled = True
        End If
    End Sub
#End Region

#Region "チェックされているオプションを取得する"
    ''' <summary>
    ''' Scans the selected tab's controls in order and returns the first checked one's Tag minus 10
    ''' (a Tag of 13 gives 3), or 0 if none is checked; any control tagged above 10 must be a
    ''' RadioButton or the cast fails.
    ''' </summary>
    Private Function RBtn() As Integer
        Dim n As Integer = 0
        For Each cntrl As Control In tb.Controls
            n = CInt(cntrl.Tag)
            If n > 10 Then
                If DirectCast(cntrl, RadioButton).Checked = True Then
                    Return n - 10
                End If
            End If
        Next
        Return 0
    End Function
#End Region

#Region "OKボタンとオプション"
    ''' <summary>
    ''' Both run buttons share this handler, so the caller learns the tab and option but not which
    ''' button was pressed.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunButton.Click, OneLevelRunButton.Click
        SelectedTabKind = CInt(tb.Tag)
        CheckedOption = RBtn()
    End Sub

    Private Sub cbSKA_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProtectOneLevelCheck.CheckedChanged
        ' Hides ProtectAllLevelsCheck only while the fourth tab is selected and
        ' ProtectOneLevelCheck is unchecked; the tab change handler also calls this.
        ProtectAllLevelsCheck.Visible = If(TreeTabs.SelectedIndex = 3 And ProtectOneLevelCheck.Checked = False, False, True)
    End Sub
#End Region
End Class
