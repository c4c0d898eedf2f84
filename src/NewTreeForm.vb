' Runs a dialog for choosing an absolute root folder and a tree type for a new tree. Load fills
' the drive list and checks the radio button at _selectedIndex, while Create validates and
' normalizes the path, shows a confirmation built from the check boxes and the sign of
' CreateButton.Tag, then stores the checked index. The form's Tag reports the outcome: 1 after a
' confirmed create, 0 otherwise.
Imports System.IO

Public Class NewTreeForm
    ''' <summary>
    ''' Position of the checked radio button within TreeTypeGroup.Controls; Load reads it and Create
    ''' writes it back.
    ''' </summary>
    Public _selectedIndex As Integer = 0        '現在のオプションシーケンスNo
    Public Sub New()
        InitializeComponent()
    End Sub


    Private Sub NewTreeForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Stays 0 unless CreateButton_Click succeeds, so closing the form any other way counts as
        ' no tree created.
        Me.Tag = 0

        '[PathTextBox]の内容がドライブ名として存在するならば[DriveCombo]でそれを選択する
        With Me.DriveCombo
            .Items.Clear()
            Dim drives() As String = Environment.GetLogicalDrives
            Dim strDrive As String
            Dim drive As String

            strDrive = Me.PathTextBox.Text
            '==ルートノードの記述ならばまずドライブ名の取り出し
            If strDrive.Length >= 3 Then strDrive = strDrive.Substring(0, 3)
            For Each drive In drives
                .Items.Add(drive)

                '==ドライブ名と存在するかどうか
                If strDrive = drive Then
                    .SelectedIndex = .Items.Count - 1
                End If
            Next
        End With

        Dim i As Integer = 0
        Dim objCil As Control
        For Each objCil In Me.TreeTypeGroup.Controls
            ' Every control in the group is cast to RadioButton, and a control of any other type
            ' makes CType throw.
            CType(objCil, RadioButton).Checked = (i = _selectedIndex)
            i += 1
        Next objCil
    End Sub


    Private Sub ReferButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReferButton.Click
        Dim path As String
        Dim sFol As String = Me.PathTextBox.Text
        ' An empty result means the browse dialog was cancelled, so the current text is kept.
        path = WindowApi.BrowseForFolder(Me.Handle, sFol)
        '==選択が行われたら
        If path.Length > 0 Then
            Me.PathTextBox.Text = path
        End If
    End Sub

    Private Sub CreateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateButton.Click
        Dim diRoot As DirectoryInfo
        Dim objCil As Control
        Dim path As String = Me.PathTextBox.Text

        '[PathTextBox]上のフォルダの存否 ---------------------------------------
        If path.Length > 2 AndAlso Char.IsLetter(path.Chars(0)) Then
            If path.Chars(1) = ":"c Then
                If path.Chars(2) <> NorveRaFormat.DirectorySeparator AndAlso path.Chars(2) <> IO.Path.AltDirectorySeparatorChar Then
                    GoTo JPS_BAD
                End If
            Else
                GoTo JPS_BAD
            End If
        ElseIf Utilities.IsRootedWithoutDrive(path) Then
            ' A system without drive letters roots an absolute path at its separator.
        Else
JPS_BAD:
            MsgBox("フォルダのパスは絶対パスを使用してください")
            Exit Sub
        End If

        Try
            ' The constructor throws on characters it cannot use in a path, which shows this
            ' message and ends the handler.
            diRoot = New DirectoryInfo(path)
        Catch
            MsgBox("フォルダのパスを構成する文字に不正があります")
            Exit Sub
        End Try

        ' FullName is the normalized form, written back so the user sees the path that is actually
        ' used.
        path = diRoot.FullName
        Me.PathTextBox.Text = path                        '==入れておく
        If Not diRoot.Exists Then
            MsgBox("'" & path & "' は実在していないフォルダです")
            Exit Sub
        End If

        ' Drops a trailing separator except on a bare drive root: "D:\Data\" becomes "D:\Data",
        ' but "D:\" (length 3) is kept.
        If path.Chars(path.Length - 1) = NorveRaFormat.DirectorySeparator Then
            If path.Length >= 4 Then
                path = path.Substring(0, path.Length - 1)
                Me.PathTextBox.Text = path
            End If
        End If

        '[オプション]の存在 -------------------------------------------------
        ' 0=新規作成
        ' 正=新規作成ファイル作る
        ' 負=ファイルは現在のを使う
        Dim opQ As Integer
        path = "'" & path & "'" & vbCrLf & _
            "上記フォルダをルートパスとして新規にツリーを作成します。"

        ' CreateButton.Tag has to convert to an integer, and its sign picks the closing sentence
        ' of the message.
        opQ = CInt(Me.CreateButton.Tag)                                    '==シーケンス番号を取得
        If Me.ResetPagesCheck.Checked Then
            path &= vbCrLf & _
                "ツリーを作成した後は、現在の各テキストページの内容は削除されます。"
        Else
            path &= vbCrLf & _
                "ツリーを作成した後も、現在の各テキストページの内容は削除されることなく引き継がれます。"
        End If

        If Me.ResetFormatCheck.Checked Then
            path &= vbCrLf & _
                "また、現在の書式と画面分割はリセットされます。"
        Else
            path &= vbCrLf & _
                " また、現在の書式と画面分割はリセットされません。"
        End If

        If opQ > 0 Then
            path &= vbCrLf & _
                vbCrLf & _
                "新規のツリーを作成するとともにファイルも新規作成します。作成後は現在のツリーを復元すことはできません。"
        ElseIf opQ < 0 Then
            path &= vbCrLf & _
                vbCrLf & _
                "新規のツリーを作成して現在ファイルのツリーと入れ替えます。"
        Else
            path &= vbCrLf & _
                vbCrLf & _
                "新規のツリーを作成します。"
        End If

        ' A result of 0 means the user declined, so nothing is recorded and the dialog stays open.
        If Utilities.ConfirmOkCancel(path, "") = 0 Then
            Exit Sub
        End If

        '[オプションタイプ]の存在 -------------------------------------------------
        opQ = 0
        ' Walks the controls in the same order as Load, so the stored index checks the same button
        ' next time.
        For Each objCil In Me.TreeTypeGroup.Controls
            If CType(objCil, RadioButton).Checked Then
                '==選択されているシーケンスNo
                Me._selectedIndex = opQ
                Exit For
            End If
            opQ += 1
        Next objCil

        Me.Tag = 1
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Tag = 0
        Close()
    End Sub

    Private Sub SelectDriveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectDriveButton.Click
        ' Copies the combo's text, such as "E:\", into the path box.
        Me.PathTextBox.Text = Me.DriveCombo.Text
    End Sub
End Class
