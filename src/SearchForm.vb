''' <summary>
''' A search dialog that edits one of three inputs stored in TreeSearchEngine, picked by
''' TreeSearchEngine.SearchMethod, and reports through Me.Tag which button closed it. Load shows the
''' stored text and checks the radio for the current method. Changing the mode radio saves the box
''' text into the old method's field before loading the new method's text. Every button goes through
''' CorD, which saves the text, checks any Like pattern and closes the form. The target radios only
''' enable or disable options.
''' </summary>
Public Class SearchForm

    ''' <summary>
    ''' Stays 0 until Load sets it, so ModeRadio_CheckedChanged ignores mode-radio changes raised
    ''' before Load runs.
    ''' </summary>
    Private formActive As Integer = 0

    Private Sub SearchForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' 0 is the code CorD(0) uses, so the form reads as closed with Close if it is shut any
        ' other way.
        Me.Tag = 0
        formActive = 1
        ' Checking a radio here raises ModeRadio_CheckedChanged, which saves the box text and
        ' loads it back from the same field, so nothing changes.
        If TreeSearchEngine.SearchMethod = ENU_STR.FIND_EXPLAIN Then
            SearchTextBox.Text = TreeSearchEngine.TextSearchInput
            PartialMatchRadio.Checked = True
        ElseIf TreeSearchEngine.SearchMethod = ENU_STR.FIND_TYPE Then
            SearchTextBox.Text = TreeSearchEngine.IconCodeChars
            MultiIconRadio.Checked = True
        Else
            ' Any method other than the first two is reset to FIND_LIKE.
            TreeSearchEngine.SearchMethod = ENU_STR.FIND_LIKE
            SearchTextBox.Text = TreeSearchEngine.LikePatternInput
            LikeRadio.Checked = True
        End If
        ' Called directly so the button states match the loaded text even if setting Text raised
        ' no event.
        SearchTextBox_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' Codes left in Tag are 0 Close, 1 Next, 2 Prev, 3 Top, 4 List.
        CorD(0)
    End Sub
    Private Sub NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        CorD(1)
    End Sub
    Private Sub PrevButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevButton.Click
        CorD(2)
    End Sub
    Private Sub SearchTopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchTopButton.Click
        CorD(3)
    End Sub
    Private Sub SearchListButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchListButton.Click
        CorD(4)
    End Sub

    Private Sub TargetRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DescriptionRadio.CheckedChanged, FolderRadio.CheckedChanged, ExtensionRadio.CheckedChanged, FolderAndFileRadio.CheckedChanged, FileRadio.CheckedChanged, TreeFolderRadio.CheckedChanged
        ' List search needs text and a target other than TreeFolderRadio, the same rule as in
        ' SearchTextBox_TextChanged.
        SearchListButton.Enabled = (Not TreeFolderRadio.Checked AndAlso SearchTextBox.Text.Length > 0)
        If DescriptionRadio.Checked = True Then
            TargetComboBox.Enabled = True
            CaseSensitiveCheck.Enabled = True
            ExactMatchCheck.Enabled = False
        ElseIf ExtensionRadio.Checked = True Then
            TargetComboBox.Enabled = False
            CaseSensitiveCheck.Enabled = False
            ExactMatchCheck.Enabled = False
        Else
            TargetComboBox.Enabled = False
            CaseSensitiveCheck.Enabled = True
            ExactMatchCheck.Enabled = True
        End If
        ' These three follow TargetComboBox, so they are enabled only for the description target.
        WholeWordCheck.Enabled = TargetComboBox.Enabled
        GoToTreeDescCheck.Enabled = TargetComboBox.Enabled
        FileOrderCheck.Enabled = TargetComboBox.Enabled
        IncludeExtensionCheck.Enabled = ExactMatchCheck.Enabled
        ' Both the checked and the unchecked events of these two radios arrive here. Moving from
        ' Description to Folder raises Description's event with neither checked, which enables the
        ' modes again.
        If CType(sender, RadioButton).Text = ExtensionRadio.Text OrElse _
           CType(sender, RadioButton).Text = DescriptionRadio.Text Then
            If ExtensionRadio.Checked OrElse DescriptionRadio.Checked Then
                ' Checking this raises ModeRadio_CheckedChanged, which puts the partial-match
                ' input into the box.
                PartialMatchRadio.Checked = True
                MultiIconRadio.Enabled = False
                LikeRadio.Enabled = False
            Else
                MultiIconRadio.Enabled = True
                LikeRadio.Enabled = True
            End If
        End If
    End Sub

    Private Sub SearchTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchTextBox.TextChanged
        Dim hasText As Boolean
        hasText = (SearchTextBox.Text.Length > 0)
        NextButton.Enabled = hasText
        PrevButton.Enabled = hasText
        SearchTopButton.Enabled = hasText
        SearchListButton.Enabled = (Not TreeFolderRadio.Checked AndAlso hasText)
    End Sub

    ''' <summary>
    ''' Must run while SearchMethod still names the mode being left, or the text is saved into the
    ''' wrong field.
    ''' </summary>
    Private Sub StoreVar()
        If TreeSearchEngine.SearchMethod = ENU_STR.FIND_EXPLAIN Then
            TreeSearchEngine.TextSearchInput = SearchTextBox.Text
        ElseIf TreeSearchEngine.SearchMethod = ENU_STR.FIND_TYPE Then
            TreeSearchEngine.IconCodeChars = SearchTextBox.Text
        Else
            TreeSearchEngine.SearchMethod = ENU_STR.FIND_LIKE
            TreeSearchEngine.LikePatternInput = SearchTextBox.Text
        End If
    End Sub
    Private Sub CorD(ByVal buttonCode As Integer)
        Me.Tag = buttonCode
        StoreVar()
        ' Matching a fixed string only tests the pattern: an invalid Like pattern raises an
        ' exception.
        If TreeSearchEngine.SearchMethod = ENU_STR.FIND_LIKE AndAlso buttonCode <> 0 Then
            Try
                Dim isMatch As Boolean = "abc" Like TreeSearchEngine.LikePatternInput
            Catch ex As Exception
                ' The form stays open with focus on the text box so the pattern can be corrected.
                Me.Tag = 0
                Utilities.ShowWarning("入力した文字列はLike演算の正しいパターンでありません。", "Like演算の引数")
                SearchTextBox.Select()
                Exit Sub
            End Try
        End If
        Me.Close()
    End Sub
    Private Sub ModeRadio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LikeRadio.CheckedChanged, MultiIconRadio.CheckedChanged, PartialMatchRadio.CheckedChanged
        If formActive <> 0 Then
            StoreVar()
            If PartialMatchRadio.Checked Then
                TreeSearchEngine.SearchMethod = ENU_STR.FIND_EXPLAIN
                SearchTextBox.Text = TreeSearchEngine.TextSearchInput
            ElseIf MultiIconRadio.Checked Then
                TreeSearchEngine.SearchMethod = ENU_STR.FIND_TYPE
                SearchTextBox.Text = TreeSearchEngine.IconCodeChars
            Else
                TreeSearchEngine.SearchMethod = ENU_STR.FIND_LIKE
                SearchTextBox.Text = TreeSearchEngine.LikePatternInput
            End If
        End If
    End Sub

End Class

''' <summary>
''' Selects which of TreeSearchEngine's three stored inputs the form edits and which mode radio is
''' checked.
''' </summary>
Public Enum ENU_STR
    FIND_EXPLAIN = 0
    FIND_TYPE = 1
    FIND_LIKE = 2
End Enum
