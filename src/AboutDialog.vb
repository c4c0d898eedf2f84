Public Class AboutDialog

    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Double-clicking the form opens the hidden debug-mode prompt.
    ''' </summary>
    Private Sub frmVersion_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        Dim str0 As String
        str0 = "このプログラムの正式な名前は""DirBasic""です" & vbCrLf
        str0 += "開発開始日は2003年6月9日です" & vbCrLf
        str0 += "デバッグモードを入力してください(0か1か2か3か4)"
        Dim io0 As String = InputBox(str0, "デバッグモードの設定", Utilities.ViewMode.ToString)
        ' Only 0 to 4 are accepted; cancel returns an empty string, changing nothing.
        If (io0 = "0") OrElse (io0 = "1") OrElse (io0 = "2") OrElse (io0 = "3") OrElse (io0 = "4") Then
            If io0 = "2" Then Utilities.ModifiedFlag = 0
            ' Reads the old ViewMode, so must precede the assignment below.
            If (Utilities.ViewMode <> 4) AndAlso (io0 = "3") Then Utilities.ModifiedFlag = 1
            Utilities.ViewMode = Integer.Parse(io0)
        End If
    End Sub
End Class
