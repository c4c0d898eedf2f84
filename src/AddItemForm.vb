' Lets the user type several item names, one per line, checks each against a slash-delimited list
' of existing names and against the earlier lines, and shows accepted and rejected names before
' confirming. The caller assigns _existingItemList before the form loads, and Load uppercases it,
' sets the line separator and puts "Z"c in Tag. The item button handler splits, validates and
' sorts the input, then switches the form to a read-only confirm state. The confirm button handler
' either restores editing or copies _itemKind into Tag and closes, so Tag carries the result back
' to the caller.
Imports System.IO

Public Class AddItemForm
    ''' <summary>
    ''' _existingItemList needs each name wrapped in "/", for example "/A/B/", because lookups
    ''' search for "/NAME/" and the position tests depend on that layout.
    ''' </summary>
    Public _existingItemList, _parsedItems() As String
    Public _itemKind As Char = "Z"c   '未作成は"Z", D/Fフォルダまたはファイル
#Region "スレッドセーフ対応"
    'Class Objects list for multi-thread
    Private Shared clObjs As New ArrayList()
    'クラスを生成するとき，メンバーに追加
    Public Sub New()
        ' Each new instance is registered under the shared lock as a WeakReference, so this list
        ' alone does not keep a closed form alive.
        SyncLock clObjs
            clObjs.Add(New WeakReference(Me))
        End SyncLock
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Load sets this to a single CRLF, so the input is split into lines.
    ''' </summary>
    Private strDivs() As String

    Private Sub btnItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles DirButton.Click, FileButton.Click, CancelButton.Click
        Dim buttonLetter As Char
        Dim i As Integer
        Dim posX As Integer
        ' The fourth character of the clicked button's Name picks the action, and it is kept as
        ' the item kind below.
        buttonLetter = CType(sender, Button).Name.Chars(3)
        If buttonLetter = "C"c Then
            Exit Sub
        End If

        _itemKind = buttonLetter '項目種別 (D/F)
        '入力した項目名を行ごとの配列に
        Dim inTitle As String = TitleTextBox.Text
        Dim inNum As Integer = 0
        ' RemoveEmptyEntries drops empty lines, but lines holding only spaces survive here and are
        ' skipped silently after trimming.
        _parsedItems = inTitle.Split(strDivs, StringSplitOptions.RemoveEmptyEntries)
        If _parsedItems.Length = 0 Then
            TitleTextBox.Clear()
            TitleTextBox.Select()
            Exit Sub
        End If
        Dim pthWork As String = _existingItemList
        ' Any match found before this position lies in the caller's list. A match found after it
        ' was appended for an earlier line of this input.
        Dim pthTopLng As Integer = pthWork.Length - 1
        ' Rejected names are kept as "/NAME/" entries, so each one is listed once, whatever its
        ' case.
        Dim reportedNames As String = "/"
        Dim divs, rejectedText, reason As String
        divs = ""
        rejectedText = ""
        reason = ""

        For Each divX As String In _parsedItems
            ' This is a single-pass block: Exit Do jumps to the reporting step, with i and posX
            ' giving the outcome.
            Do
                divX = divX.Trim
                If divX.Length = 0 Then
                    i = 0   '未作成あり
                    Exit Do
                End If
                i = 1   '作成行あり
                posX = 0
                Try
                    ' The FileInfo constructor throws on a name it cannot accept. It is used here
                    ' only as a validity test.
                    Dim sFile As New FileInfo(divX)
                Catch ex As Exception
                    posX = -1
                End Try
                If posX = -1 Then
                    Exit Do '不正文字列あり保留
                End If
                ' This is reset to -1, so the format checks below are reported as invalid strings
                ' when they exit.
                posX = -1

                If divX.Chars(divX.Length - 1) = "."c Then
                    '末尾が.(ドット)
                    Exit Do
                End If
                If divX.Length > 1 AndAlso divX.Chars(1) = ":"c Then
                    'ドライブ文字が含まれている
                    Exit Do
                End If
                If divX.IndexOf("\") >= 0 OrElse divX.IndexOf("/") >= 0 OrElse _
                        divX.Chars(0) = "."c Then
                    Exit Do
                End If
                Dim maString As String = "/" & divX.ToUpper & "/"

                posX = pthWork.IndexOf(maString) '追加項目名が処理対象のリストにまず存在するか
                ' With "/A/B/" (pthTopLng 4), "c" is not found and is accepted, making "/A/B/C/".
                ' A second "C" is then found at 4 and reported as a duplicate, and "b" is found at
                ' 2 and reported as existing.
                If posX <= 0 Then
                    divs = divs & divX & vbNewLine
                    inNum = inNum + 1
                    pthWork = pthWork & (maString.Substring(1))
                    i = 0   '未作成あり
                Else
                    i = 1   '作成行あり
                End If
            Loop While False

            If i = 1 Then
                Dim maString As String = "/" & divX.ToUpper & "/"
                If reportedNames.IndexOf(maString) = -1 Then
                    reportedNames = reportedNames & (maString.Substring(1))
                    If posX = -1 Then
                        reason = "不正文字列: "
                    ElseIf posX < pthTopLng Then
                        reason = "既存項目名: "
                    Else
                        reason = "重複項目名: "
                    End If
                    rejectedText = rejectedText & reason & divX & vbNewLine
                End If
            End If
        Next

        ' The input box is replaced by the accepted names, one per line, and the rejected names
        ' are shown beside it.
        TitleTextBox.Text = divs
        RejectedTextBox.Text = rejectedText

        If divs.Length = 0 Then '未作成の項目はなし
            TitleTextBox.Select()
        Else
            ' The confirm state hides the item buttons, shows Ok and Reenter in their place and
            ' locks the text.
            CancelButton.Visible = False
            DirButton.Visible = False
            FileButton.Visible = False
            OkButton.Visible = True
            ReenterButton.Visible = True
            TitleTextBox.ReadOnly = True
            TitleTextBox.SelectionLength = 0
            RejectedTextBox.SelectionStart = 0
            RejectedTextBox.SelectionLength = 0
            Tag = "Z"c
            Dim buf As String
            If _itemKind = "D"c Then
                buf = "フォルダ"
            Else
                buf = "ファイル"
            End If
            Text = buf & "項目の追加"
            OkButton.Text = buf & "入力確定(&A)"
            OkButton.Select()
            ' Moves the mouse pointer to the centre of the OK button.
            Cursor.Position = OkButton.PointToScreen(New Point(CInt(OkButton.Width / 2), CInt(OkButton.Height / 2)))
        End If
    End Sub

    Private Sub TiChg(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                     Handles TitleTextBox.TextChanged
        DirButton.Enabled = (TitleTextBox.Text.Length > 0)
        FileButton.Enabled = DirButton.Enabled
    End Sub

    Private Sub frmMkItem_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        OkButton.Visible = False
        ReenterButton.Visible = False
        ' The confirm buttons share DirButton's row, so they take the place of the item buttons
        ' they replace.
        OkButton.Top = DirButton.Top
        ReenterButton.Top = DirButton.Top
        _existingItemList = _existingItemList.ToUpper
        strDivs = New String() {vbCrLf}
        Tag = "Z"c
    End Sub

    Private Sub keyChgBG(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                 Handles OkButton.Click, ReenterButton.Click
        Dim buttonLetter As Char
        buttonLetter = CType(sender, Button).Name.Chars(3)
        If buttonLetter = "R"c Then
            CancelButton.Visible = True
            DirButton.Visible = True
            FileButton.Visible = True
            OkButton.Visible = False
            ReenterButton.Visible = False
            Text = "追加する項目のタイトルを入力"
            TitleTextBox.ReadOnly = False    '編集モード
            TitleTextBox.SelectionLength = 0
            TitleTextBox.Select()
        Else
            ' Tag stays "Z"c unless the form closes through this branch.
            Tag = _itemKind
            Close()
        End If
    End Sub

End Class
