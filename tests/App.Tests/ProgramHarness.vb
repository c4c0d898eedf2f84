''' <summary>
''' Starts the program's MainForm the way My.MyApplication does, pumps its messages, and answers
''' the modal dialogs that a job opens.
''' </summary>
Friend Module ProgramHarness

    Friend Function StartProgram() As MainForm
        Utilities.Workspace = New MainForm
        AddHandler Application.Idle, AddressOf Utilities.OnApplicationIdle
        Utilities.Workspace.Show()
        Pump()
        Return Utilities.Workspace
    End Function

    Friend Sub CloseProgram(ByVal form As MainForm)
        RemoveHandler Application.Idle, AddressOf Utilities.OnApplicationIdle
        ' The idle handler polls the clipboard, and under Mono/X11 that poll can stall for minutes
        ' while this process owns it: the next start finds it free.
        Clipboard.Clear()
        form.Dispose()
        Pump()
    End Sub

    Friend Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
            System.Threading.Thread.Sleep(20)
        Next
    End Sub

    ''' <summary>
    ''' Runs action on the first open form of type T as soon as one shows (a modal dialog runs its
    ''' own message loop, in which the timer still ticks), while job runs. typeName picks dialogs
    ''' whose type is internal to Mono (file dialogs, message boxes).
    ''' </summary>
    Friend Sub Answer(Of T As Form)(ByVal job As Action, ByVal action As Action(Of T), Optional ByVal typeName As String = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Visible AndAlso If(typeName Is Nothing, TypeOf f Is T, f.GetType().Name = typeName) Then
                        timer.Stop()
                        action(DirectCast(f, T))
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        Try
            job()
        Finally
            timer.Dispose()
        End Try
        Pump()
    End Sub

    ''' <summary>Waits, pumping messages, until the worker thread of a job has reported back.</summary>
    Friend Sub WaitForWorker()
        Dim limit As Date = Date.Now.AddSeconds(30)
        Do While Date.Now < limit AndAlso Utilities.WorkerThread IsNot Nothing AndAlso Utilities.WorkerThread.IsAlive
            Pump()
        Loop
        Pump()
    End Sub
End Module
