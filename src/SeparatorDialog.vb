' Lets the user pick the two single-character separator codes and their substitute characters,
' and, through a form double-click, either a six-character identifier string or the save-file
' encoding digit. Every chosen value is written straight into the shared
' NorveRaFormat.HeaderBuffer: slots 11 and 12 follow the combo boxes through c_change, 13 to 18
' hold the identifier, 19 and 20 the substitutes, and 93 the encoding. The load handler fills both
' combo boxes and records the starting selections that the Reset button restores. The OK button
' compares the buffer with NorveRaFormat's current values, asks for confirmation, and only then
' sets DialogResult to OK.
Partial Public Class SeparatorDialog
    Inherits System.Windows.Forms.Form

    Private originalIndex1 As Integer   '第1区切りコードのSelectedIndexの原初値（リセット時の復元値）保存
    Private originalIndex2 As Integer   '第2区切りコードのSelectedIndexの原初値（リセット時の復元値）保存
    Private currentIndex1 As Integer    '第1区切りコードの現在のSelectedIndex
    Private currentIndex2 As Integer    '第2区切りコードの現在のSelectedIndex
    ''' <summary>
    ''' Set to 1 on load; t_validate clears bit 2 or bit 4 once a substitute box holding an accepted
    ''' character loses focus.
    ''' </summary>
    Private activeFlags As Integer      'フォーカス状態のフラグ

    ''' <summary>
    ''' Builds the combo box items from the hex table, selects the entries matching
    ''' NorveRaFormat.SeparatorChar and TerminatorChar, and saves those selections as the reset
    ''' point; each SelectedIndex assignment raises c_change, which copies the chosen character into
    ''' HeaderBuffer(11) or (12).
    ''' </summary>
    Private Sub frmCode_Load( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles MyBase.Load
        'フォームの読込時

        Dim r1 As Integer, r2 As Integer            'COMBOBOX1のリスト内位置。INDEXではなく「項目番号」

        'ラベル
        DescriptionLabel.Text = " " & _
            "第1区切りコードはフォルダやファイルの個々のデータ(テキストブロック)を区切るために" & _
            "個々のデータの末尾に付加される1文字のコードです。" & vbCrLf & " " & _
            "第1区切りコードで区切られた個々のフォルダやファイルのブロックはさらに名前と説明のテキストブロックに2分割されます。" & _
            "この分割に使われる1文字のコードが第2区切りコードです。" & vbCrLf & " " & _
            "2つの区切りコードはそれぞれ異なった値にして、" & _
            "ファイルパスの文字列を構成する文字コード以外のコードにする必要があります。" & vbCrLf & " " & _
            "また、区切りコードは説明のテキストブロックの構成文字になることはできません。" & _
            "説明のテキストブロックを構成する文字列にこれらの区切りコードが含まれているとき、" & _
            "これらの区切りコードはそれぞれのコードに対応した代替文字(1文字)で置換されます" & vbCrLf & " " & _
            "それぞれの区切りコードに対応する代替文字の入力欄に区切りコード以外の任意の1文字を入力してください。" & _
            "未入力や2文字以上入力したときは半角空白を入力したものとみなします。"

        Dim i As Integer
        ' Read as consecutive two-digit hex pairs, one list item per pair, so its length must stay
        ' even for the loop below.
        Dim md5 As String = _
              "0001020304050607" & _
              "080E0F1011121314" & _
              "15161718191C1D1E1F"

        Dim s As String
        Dim j As Integer

        With FirstSeparatorBox
            .Items.Clear()
            SecondSeparatorBox.Items.Clear()

            ' 初期設定の選択項目を求める

            For i = 0 To md5.Length \ 2 - 1
                s = md5.Substring(i * 2, 2)         'コードの16進の文字列2文字を切り取り
                j = Int32.Parse(s, Globalization.NumberStyles.HexNumber)        '2桁16進文字列を10進整数に
                '整形して項目追加
                .Items.Add(md5.Substring(i * 2, 2) & "(" & j.ToString("D") & ")")
                ' The second box receives the same item just added to the first, so both lists
                ' hold identical entries in the same order.
                SecondSeparatorBox.Items.Add(.Items.Item(.Items.Count - 1))

                ' r1 and r2 keep the 1-based position of the match, so 0 means the current
                ' character is absent from the table.
                If j = AscW(NorveRaFormat.SeparatorChar) Then
                    r1 = .Items.Count           '指定文字に該当したアイテムの項目番号
                End If
                If j = AscW(NorveRaFormat.TerminatorChar) Then
                    r2 = .Items.Count           '指定文字に該当したアイテムの項目番号
                End If
            Next i

            If r1 > 0 Then
                .SelectedIndex = r1 - 1         '項目番号 -> インデックス変換して項目セット
            Else
                ' A character outside the table is appended to this box only: a control character
                ' is shown as two hex digits, as in "7F(127)", any other as itself, as in "A(65)",
                ' which is the shape c_change tells apart by looking for '(' at position 1.
                If System.Char.IsControl(NorveRaFormat.SeparatorChar) Then
                    .Items().Add(AscW(NorveRaFormat.SeparatorChar).ToString("X2") & "(" & AscW(NorveRaFormat.SeparatorChar).ToString("D") & ")")
                Else
                    .Items().Add(NorveRaFormat.SeparatorChar & "(" & AscW(NorveRaFormat.SeparatorChar).ToString("D") & ")")
                End If
                .SelectedIndex = .Items.Count - 1
            End If

            If r2 > 0 Then
                SecondSeparatorBox.SelectedIndex = r2 - 1
            Else
                If System.Char.IsControl(NorveRaFormat.TerminatorChar) Then
                    SecondSeparatorBox.Items().Add(AscW(NorveRaFormat.TerminatorChar).ToString("X2") & "(" & AscW(NorveRaFormat.TerminatorChar).ToString("D") & ")")
                Else
                    SecondSeparatorBox.Items().Add(NorveRaFormat.TerminatorChar & "(" & AscW(NorveRaFormat.TerminatorChar).ToString("D") & ")")
                End If
                SecondSeparatorBox.SelectedIndex = SecondSeparatorBox.Items.Count - 1
            End If

        End With

        ' Taken after both selections are final, so an appended item's index is what Reset
        ' restores.
        originalIndex1 = FirstSeparatorBox.SelectedIndex
        originalIndex2 = SecondSeparatorBox.SelectedIndex

        currentIndex1 = originalIndex1
        currentIndex2 = originalIndex2

        SubstituteBox1.Text = NorveRaFormat.ReservedChar           'Code1の代替文字

        SubstituteBox2.Text = NorveRaFormat.ExtraChar              'Code2の代替文字

        activeFlags = 1

    End Sub

    ''' <summary>
    ''' Restores the saved selections and NorveRaFormat's substitute characters, clears MatchFlags
    ''' so OK no longer lists an identifier change, and copies HeaderBuffer(3) through (8) into (13)
    ''' through (18).
    ''' </summary>
    Private Sub t_cancel(ByVal sender As System.Object, _
                         ByVal e As System.EventArgs) _
         Handles ResetButton.Click     'リセットボタンクリック

        ' 再設定

        FirstSeparatorBox.SelectedIndex = originalIndex1           '原初値を
        ' These assignments raise c_change when the index actually changes, which is how
        ' HeaderBuffer(11) and (12) get refreshed.
        SecondSeparatorBox.SelectedIndex = originalIndex2          '（復帰）

        SubstituteBox1.Text = NorveRaFormat.ReservedChar           'Code1の代替文字

        SubstituteBox2.Text = NorveRaFormat.ExtraChar              'Code2の代替文字

        NorveRaFormat.MatchFlags = 0

        Dim i As Integer

        For i = 3 To 8
            NorveRaFormat.HeaderBuffer(i + 10) = NorveRaFormat.HeaderBuffer(i)
        Next i

    End Sub

    ''' <summary>
    ''' Runs on every edit and empties a box holding exactly one half-width space; the OK handler
    ''' later treats an empty box as a space anyway.
    ''' </summary>
    Private Sub t_change(ByVal sender As System.Object, _
         ByVal e As System.EventArgs) _
         Handles SubstituteBox1.TextChanged, SubstituteBox2.TextChanged
        'テキスト1・2の内容が変わった時

        Dim tb As System.Windows.Forms.TextBox
        Dim s As String

        tb = CType(sender, System.Windows.Forms.TextBox)
        s = tb.Text
        If s = " " Then                     '半角空白だけのとき
            s = ""                          '半角空白を除去する
            tb.Text = s
        End If

    End Sub

    ''' <summary>
    ''' On leaving a substitute box, keeps its text only when it is exactly one character other than
    ''' a half-width space and differs from both current separators in HeaderBuffer(11) and (12);
    ''' anything else leaves the box empty.
    ''' </summary>
    Private Sub t_validate(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) _
        Handles SubstituteBox1.Leave, SubstituteBox2.Leave

        Dim s As String
        Dim tb As System.Windows.Forms.TextBox

        tb = CType(sender, System.Windows.Forms.TextBox)
        s = tb.Text
        If s.Length <> 1 OrElse s = " " Then
            s = ""
            tb.Text = s
        ElseIf s(0) = NorveRaFormat.HeaderBuffer(11) OrElse s(0) = NorveRaFormat.HeaderBuffer(12) Then       '区切りコードは入力不可
            Utilities.ShowInfo("代替文字を2つの区切りコードと同じにすることはできません")
            ' Focus goes back to the offending box after the message.
            CType(sender, System.Windows.Forms.TextBox).Select()
            s = ""
            tb.Text = s
        Else
            ' Bit 2 belongs to SubstituteBox1 and bit 4 to SubstituteBox2; the choice is made by
            ' ActiveControl, not by sender.
            If Me.ActiveControl Is SubstituteBox1 Then
                activeFlags = activeFlags And Not 2
            Else
                activeFlags = activeFlags And Not 4
            End If

        End If

    End Sub

    ''' <summary>
    ''' Keeps HeaderBuffer(11) and (12) in step with the boxes. An item whose second character is
    ''' '(' holds the character itself, as in "A(65)"; otherwise its first two characters are hex
    ''' digits, as in "7F(127)", parsed back into the character.
    ''' </summary>
    Private Sub c_change(ByVal sender As System.Object, _
                         ByVal e As System.EventArgs) _
        Handles FirstSeparatorBox.SelectedIndexChanged, SecondSeparatorBox.SelectedIndexChanged
        'SelectIndexの値が変わった時、再設定 （リセットボタンのClickによるSelectedIndexの再設定でも発生する）

        currentIndex1 = FirstSeparatorBox.SelectedIndex
        currentIndex2 = SecondSeparatorBox.SelectedIndex

        ' The -1 check matters during load, when the first box's selection fires this handler
        ' before the second box has any selection.
        If currentIndex1 <> -1 Then
            If FirstSeparatorBox.Text.Chars(1) = "("c Then
                NorveRaFormat.HeaderBuffer(11) = FirstSeparatorBox.Text.Chars(0)
            Else
                NorveRaFormat.HeaderBuffer(11) = ChrW(Int32.Parse(FirstSeparatorBox.Text.Substring(0, 2), Globalization.NumberStyles.HexNumber))
            End If
        End If

        If currentIndex2 <> -1 Then
            If SecondSeparatorBox.Text.Chars(1) = "("c Then
                NorveRaFormat.HeaderBuffer(12) = SecondSeparatorBox.Text.Chars(0)
            Else
                NorveRaFormat.HeaderBuffer(12) = ChrW(Int32.Parse(SecondSeparatorBox.Text.Substring(0, 2), Globalization.NumberStyles.HexNumber))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes both substitutes into HeaderBuffer(19) and (20), builds a summary of separators,
    ''' substitutes and any changed identifier, then stops if nothing differs from NorveRaFormat's
    ''' current values or the two separators are equal; only a confirmation result of 1 sets
    ''' DialogResult to OK.
    ''' </summary>
    Private Sub t_ok(ByVal sender As System.Object, _
                     ByVal e As System.EventArgs) _
        Handles OkButton.Click
        '  OKボタンClick

        Dim c As Char
        Dim s As String
        Dim s2 As String
        Dim s3 As String
        Dim tb As String            '代替文字（収集）

        tb = SubstituteBox1.Text
        s3 = tb
        ' An empty box stands for a half-width space; s3 carries a readable name for either kind
        ' of space in the summary.
        If tb = "" Then
            tb = " "                                '代替文字を空白とする
            s3 = "半角空白"
        ElseIf tb = "　" Then '全角空白
            s3 = "全角空白"
        End If
        ' The buffer is written before the checks below, so it keeps the new substitutes even when
        ' one of them exits.
        NorveRaFormat.HeaderBuffer(19) = tb.Chars(0)

        '第1区切りコード
        c = NorveRaFormat.HeaderBuffer(11)
        If System.Char.IsControl(c) Then
            s = AscW(c).ToString("X2") & "(" & AscW(c).ToString("D") & ")"
        Else
            s = c & "(" & AscW(c).ToString("D") & ")"      'コードの表示文字列を設定
        End If
        s2 = "第1区切りコード=" & s & "     " & vbTab & "代替文字=" & s3

        tb = SubstituteBox2.Text         '第2代替文字の収集
        s3 = tb
        If tb = "" Then
            tb = " "
            s3 = "半角空白"
        ElseIf tb = "　" Then
            s3 = "全角空白"
        End If

        NorveRaFormat.HeaderBuffer(20) = tb.Chars(0)

        '第2区切りコード
        c = NorveRaFormat.HeaderBuffer(12)
        If System.Char.IsControl(c) Then
            s = AscW(c).ToString("X2") & "(" & AscW(c).ToString("D") & ")"      'コードの表示文字列を設定
        Else
            s = c & "(" & AscW(c).ToString("D") & ")"      'コードの表示文字列を設定
        End If
        s2 = s2 & vbCrLf & "第2区切りコード=" & s & "     " & vbTab & "代替文字=" & s3

        ' MatchFlags is 1 only after OnDoubleClick stored a new identifier and until Reset clears
        ' it.
        If NorveRaFormat.MatchFlags = 1 Then                          '識別文字列が変更されているとき追加
            s = ""
            Dim i As Integer

            For i = 13 To 18
                s = s & NorveRaFormat.HeaderBuffer(i)
            Next i
            s2 = s2 & vbCrLf & "続柄(4文字)と種類(2文字)の識別文字列=" & s
        End If

        s2 = s2 & vbCrLf & vbCrLf & "上の設定に基づいて、データを変更します。"      '変更内容の表示

        ' Every compared slot must equal its NorveRaFormat counterpart for the unchanged message;
        ' a single difference lets the dialog go on.
        If NorveRaFormat.MatchFlags <> 1 AndAlso NorveRaFormat.HeaderBuffer(11) = NorveRaFormat.SeparatorChar AndAlso NorveRaFormat.HeaderBuffer(12) = NorveRaFormat.TerminatorChar AndAlso NorveRaFormat.HeaderBuffer(19) = NorveRaFormat.ReservedChar AndAlso NorveRaFormat.HeaderBuffer(20) = NorveRaFormat.ExtraChar Then

            Utilities.ShowInfo("区切りコードと代替文字が変更されていません")          'エラーメッセージ表示

            FirstSeparatorBox.Select()
            Exit Sub
        End If

        If NorveRaFormat.HeaderBuffer(11) = NorveRaFormat.HeaderBuffer(12) Then         '区切りコード1と区切りコード2の重複選択
            Utilities.ShowInfo("2つの区切りコードを同じにすることはできません。")                'エラーメッセージ表示
            FirstSeparatorBox.Select()
            Exit Sub
        End If

        If Utilities.ConfirmOkCancel(s2, "") = 1 Then
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If

    End Sub

    '続柄と種類の識別文字列
    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)

        ' A form double-click opens one of two prompts: the identifier editor when
        ' WindowApi.IsKeyDown(16) returns above -1, otherwise s_code.
        If WindowApi.IsKeyDown(16) > -1 Then
            Dim s As String
            Dim i As Integer
            Dim s0 As String

            s = ""
            For i = 13 To 18
                s = s & NorveRaFormat.HeaderBuffer(i)
            Next i
            s0 = s

            s = InputBox("続柄(4文字)と種類(2文字)の識別文字列" & vbCrLf & _
                         "規定値は0123@`です", "続柄と種類の識別文字列の変更", s)

            ' A cancelled prompt returns "", which, like an unchanged value, leaves everything as
            ' it was.
            If s = "" OrElse s = s0 Then
                Return
            End If

            ' Only the first six characters are examined; a shorter entry overwrites just its own
            ' length of slots, so "ab" replaces HeaderBuffer(13) and (14) and keeps (15) to (18).
            For i = 0 To 5
                If i = s.Length Then
                    Exit For
                End If

                If s(i) = NorveRaFormat.HeaderBuffer(11) OrElse s(i) = NorveRaFormat.HeaderBuffer(12) Then       '区切りコードは入力不可
                    Utilities.ShowInfo("続柄(4文字)と種類(2文字)の識別文字を2つの区切りコードと同じにすることはできません")
                    Return
                End If

            Next i

            ' Set only after every character passed the separator check, so the OK summary lists
            ' the new identifier.
            NorveRaFormat.MatchFlags = 1

            For i = 0 To 5
                If i = s.Length Then
                    Exit For
                End If

                NorveRaFormat.HeaderBuffer(13 + i) = s(i)
            Next i

        Else                        '保存ファイルの文字コード設定

            Call s_code()

        End If

    End Sub


    ''' <summary>
    ''' Prompts for the save encoding digit kept in HeaderBuffer(93), where a space is offered as
    ''' "0"; only the first character of the reply is used, and a reply that is empty, unchanged or
    ''' outside 0 to 3 returns without storing or reporting anything.
    ''' </summary>
    Private Sub s_code()
        'INPUTBOXで文字コード設定
        'ファイル保存時の文字コードを設定する

        Dim s As String
        Dim s0 As String

        s = NorveRaFormat.HeaderBuffer(93)
        If s = " " Then
            s = "0"             '初回
        End If
        s0 = s
        s = InputBox("0から3までのいずれかのの数値を入力します。0=ANSI 1=Unicode 2=Unicde(BigEndian) 3=UTF-8", _
        "保存ファイルの文字コードの変更", s)
        If s.Length = 0 Then
            Return
        ElseIf s.Length >= 2 Then
            s = s.Substring(0, 1)
        End If
        If s = s0 Then
            Return
        End If

        Dim c As Char

        c = s(0)
        If c < "0"c OrElse c > "3"c Then
            Return
        End If
        NorveRaFormat.HeaderBuffer(93) = c

        ' Any stored digit other than 1 to 3, which here can only be 0, is reported as ANSI.
        If c = "1" Then
            s = "Unicode"
        ElseIf c = "2" Then
            s = "Unicode(Big Endian)"
        ElseIf c = "3" Then
            s = "UTF-8"
        Else
            s = "ANSI"
        End If

        Utilities.ShowInfo("保存ファイルの文字コードを" & s & "に変更しました。")

    End Sub


End Class
