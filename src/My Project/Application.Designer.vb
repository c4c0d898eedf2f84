Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Utilities.Workspace = New Global.App.MainForm
            Me.MainForm = Utilities.Workspace
            AddHandler System.Windows.Forms.Application.Idle, AddressOf Utilities.OnApplicationIdle
        End Sub
    End Class
End Namespace
