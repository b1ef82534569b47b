''' <summary>
''' Runs test code on one UI thread, where the program's forms and their default instances live,
''' and answers the windows that the code opens there.
''' </summary>
Module Ui
    Private ReadOnly marshal As Control = StartThread()

    Private Function StartThread() As Control
        Dim made As Control = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim loop_ As New Thread(Sub()
                                    made = New Control()
                                    made.CreateControl()
                                    ready.Set()
                                    Application.Run()
                                End Sub)
        loop_.IsBackground = True
        loop_.SetApartmentState(ApartmentState.STA)
        loop_.Start()
        ready.WaitOne()
        Return made
    End Function

    ''' <summary>
    ''' Runs action on the UI thread. Each other window open meanwhile is handed once to answer,
    ''' which closes it.
    ''' </summary>
    Sub Run(ByVal action As Action, Optional ByVal answer As Action(Of Form) = Nothing)
        Dim failure As Exception = Nothing
        marshal.Invoke(New MethodInvoker(Sub() failure = RunHere(action, answer)))
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    ' On the UI thread: runs action while a timer answers the modal windows; gives what it threw.
    Private Function RunHere(ByVal action As Action, ByVal answer As Action(Of Form)) As Exception
        Dim handled As New List(Of Form)
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(w) w.Modal AndAlso Not handled.Contains(w)).ToList()
                                       handled.Add(f)
                                       answer(f)
                                   Next
                               End Sub
        If answer IsNot Nothing Then timer.Start()
        Try
            action()
            Return Nothing
        Catch ex As Exception
            Return ex
        Finally
            timer.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs action on the UI thread and gives the texts of the message boxes it showed, each
    ''' closed once read.
    ''' </summary>
    Function Messages(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Run(action, Sub(box)
                        texts.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                        box.Close()
                    End Sub)
        Return texts
    End Function

    ''' <summary>
    ''' Clicks a button as the user would, also one hidden in the designer.
    ''' </summary>
    Sub Click(ByVal button As Button)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' The default instance frmmain, shown anew after closing the one of an earlier test.
    ''' </summary>
    Function NewMainForm() As WindowsApplication1.frmmain
        Dim form As WindowsApplication1.frmmain = Nothing
        Run(Sub()
                If WindowsApplication1.My.MyProject.Forms.frmmain.Visible Then WindowsApplication1.My.MyProject.Forms.frmmain.Close()
                form = WindowsApplication1.My.MyProject.Forms.frmmain
                form.Show()
            End Sub)
        Return form
    End Function
End Module
