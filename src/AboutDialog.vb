''' <summary>
''' Lets a double-click on the dialog set the shared debug mode `Utilities.ViewMode` through an
''' input box that is prefilled with the current mode. Only the answers "0" to "4" are accepted.
''' Mode 2 clears `Utilities.ModifiedFlag`, and mode 3 sets it to 1 unless the mode was already 4.
''' The flag checks read the old mode before it is overwritten.
''' </summary>
Public Class AboutDialog

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmVersion_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        Dim promptText As String
        promptText = "このプログラムの正式な名前は""DirBasic""です" & vbCrLf
        promptText += "開発開始日は2003年6月9日です" & vbCrLf
        promptText += "デバッグモードを入力してください(0か1か2か3か4)"
        Dim answer As String = InputBox(promptText, "デバッグモードの設定", Utilities.ViewMode.ToString)
        If (answer = "0") OrElse (answer = "1") OrElse (answer = "2") OrElse (answer = "3") OrElse (answer = "4") Then
            If answer = "2" Then Utilities.ModifiedFlag = 0
            If (Utilities.ViewMode <> 4) AndAlso (answer = "3") Then Utilities.ModifiedFlag = 1
            Utilities.ViewMode = Integer.Parse(answer)
        End If
    End Sub
End Class
