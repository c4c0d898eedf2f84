Public Class StartTests

    <Fact>
    Public Sub LoadLeavesAnEmptyUntitledTreeWithItsThreePages()
        Dim form As MainForm = StartProgram()
        Try
            Assert.Equal("", NorveRaFormat.DataText)
            Assert.Equal(0, form.FolderTree2.Nodes.Count)
            Assert.Equal({"1:ページ", "2:ページ", "3:ページ", "4:無題", "5:無題"},
                         form.MainTabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
            Assert.Equal(0, form.MainTabs.SelectedIndex)
            Assert.Equal(Utilities.DocumentsFolder & NorveRaFormat.DirectorySeparator & "NorveRa(無題)", Utilities.DefaultNewPath)
        Finally
            CloseProgram(form)
        End Try
    End Sub
End Class
