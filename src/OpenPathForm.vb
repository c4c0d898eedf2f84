''' <summary>
''' Lets the user choose how a saved tree's root node is mapped back to a drive and folder when it
''' is reopened. Radio buttons are identified by Tag values above 10, where Tag minus 10 is the
''' option number. On load, the caller's SelectedOption is checked, falling back to FixedPathRadio.
''' Each change of selection re-reads the checked button and enables ApplyButton only when it
''' differs from the initial option.
''' </summary>
Public Class OpenPathForm

    ''' <summary>
    ''' Option number 1 to 3, set by the caller before the form loads and kept as the baseline for
    ''' enabling ApplyButton.
    ''' </summary>
    Public SelectedOption As Integer

    Private Sub OpenPathForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        OptionDescriptionLabel.Text = " 上から2番目のオプションはツリーの対象となっているドライブの論理ドライブ名が変更されてもツリーを正しく復元できるようにします。このオプションを選択したなら、特定のドライブにあるフォルダに対して作成したツリーを、別のドライブに保存せず、この同一ドライブ内に保存してください。" & vbCrLf & _
                       " 3番目のオプションはツリーの対象となっているフォルダをコピーや移動しても一緒にコピーされたデータファイルを開けばツリーを正しく復元できるようにします。このオプションを選択したなら、特定のフォルダに対して作成したツリーを、別のフォルダに保存せず、この同一フォルダ内に保存してください。"
        RestoreHintLabel.Text = " 現在のツリーをファイルに保存した後で、このファイルを開いてツリーを復元するとき、復元されたツリーのルートノードをどのドライブのどのフォルダに対応させるか設定します。"
        Dim i As Integer = 0
        For Each c As Control In Me.Controls
            i = CInt(c.Tag)
            ' A button tagged 12 matches SelectedOption 2.
            If i > 10 AndAlso i - 10 = Me.SelectedOption Then
                CType(c, RadioButton).Checked = True
                ' A sentinel of -100 records the match so that the fallback below is skipped.
                i = -100
                Exit For
            End If
        Next
        If i <> -100 Then
            FixedPathRadio.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' 3：3番目のラジオボタンが選択されている
    ''' 2：2番目のラジオボタンが選択されている
    ''' 1：1番目のラジオボタンが選択されている
    ''' </summary>
    Public Function GetSelectedOption() As Integer
        Dim i As Integer = 0
        For Each c As Control In Me.Controls
            i = CInt(c.Tag)
            Select Case i
                Case Is > 10
                    If (CType(c, RadioButton).Checked) Then
                        ' Tag 13 returns 3; if no tagged button is checked, the function returns
                        ' 0.
                        Return i - 10
                    End If
            End Select
        Next
    End Function

    Private Sub Radio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FullRelativePathRadio.CheckedChanged, DrivePathRadio.CheckedChanged, FixedPathRadio.CheckedChanged
        Dim id As Integer = Me.GetSelectedOption()
        ApplyButton.Enabled = (Me.SelectedOption <> id)
    End Sub

End Class
