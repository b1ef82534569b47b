''' <summary>
''' Browse, Connect, Run, Erase, closing and Download, through the default instance frmmain against the
''' stand-in board.
''' </summary>
Public Class BoardTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds this class anew for each test, so each gets a fresh board whose constructor
    ''' waits up to 5 s for the port path to appear.
    ''' </summary>
    Private ReadOnly board As New Board("/dev/ttyUSB57")
    ''' <summary>
    ''' NewMainForm first closes an earlier test's default instance, so this is the one frmmain that
    ''' Ymodem also reaches.
    ''' </summary>
    Private ReadOnly form As WindowsApplication1.frmmain = Ui.NewMainForm()

    ' Chooses the firmware file and the board's port, then clicks Connect; gives the messages shown.
    Private Function Connect(ByVal file As String) As List(Of String)
        ' Messages answers each message box raised during the click, so a failing Connect returns
        ' its texts instead of blocking the UI thread.
        Return Ui.Messages(Sub()
                               form.txtfilepath.Text = file
                               form.cmbport.SelectedItem = board.Port
                               form.btnconnect.PerformClick()
                           End Sub)
    End Function

    <Fact>
    Sub BrowsePutsTheChosenFileInThePathBox()
        Dim file As String = board.Firmware(Board.ID)
        Dim types As New List(Of String)
        Ui.Run(Sub() form.btnbrowse.PerformClick(),
               Sub(dialog)
                   Dim boxes As List(Of ComboBox) = All(dialog).OfType(Of ComboBox).ToList()
                   Dim typeBox As ComboBox = boxes.First(Function(b) b.Items.OfType(Of String).Any(Function(t) t.StartsWith("Encrypted")))
                   types.AddRange(typeBox.Items.OfType(Of String))
                   ' The exact type test skips subclassed combo boxes, and the type filter is
                   ' excluded, leaving the box that takes the file name.
                   boxes.First(Function(b) b.GetType() Is GetType(ComboBox) AndAlso b IsNot typeBox).Text = file
                   ' Removing the mnemonic ampersand finds the button whether its text is Open or
                   ' &Open.
                   All(dialog).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
               End Sub)
        Assert.Equal("Encrypted Binary File (*.ehex)", types(0))
        Assert.Equal(file, form.txtfilepath.Text)
    End Sub

    Private Shared Function All(ByVal parent As Control) As IEnumerable(Of Control)
        ' Walks the tree depth first, each control before its children, so controls nested inside
        ' the dialog's panels are found too.
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    <Fact>
    Sub ConnectUnlocksTheLoaderWhenTheIdsMatch()
        ' A firmware ID equal to the board's raises no message box.
        Assert.Empty(Connect(board.Firmware(Board.ID)))
        ' One reset: the reply, paced at 9600 baud, is read whole at the first request.
        Assert.Equal({"reset", "id", "unlock"}, board.Log("unlock"))
        Assert.True(form.GroupBox2.Enabled)
        Assert.StartsWith("Firmware ID : " & Board.ID, form.Label1.Text)
        Assert.Equal("Device ID : " & Board.ID, form.Label2.Text)
    End Sub

    <Fact>
    Sub ConnectFailsAndGivesTheControlsBack()
        ' Each failure must leave the port list and Connect usable and the loader group disabled.
        Dim given_back As Action = Sub()
                                       Assert.True(form.cmbport.Enabled AndAlso form.btnconnect.Enabled)
                                       Assert.False(form.GroupBox2.Enabled)
                                   End Sub
        Ui.Run(Sub() form.txtfilepath.Text = "")
        Assert.Equal({"Select a File to download "}, Ui.Messages(Sub() form.btnconnect.PerformClick()))
        given_back()

        ' The board's ID in lower case counts as an invalid firmware ID.
        Assert.Equal({"The Firmware ID Appears To Be Invalid : Please Contact LorsaLor"}, Connect(board.Firmware("0123456789abcdef01234567")))
        Assert.Equal(Color.Red, form.Label1.ForeColor)
        ' The pause gives any stray command time to arrive; Log with no argument returns at once,
        ' so an empty list means the board handled nothing.
        Thread.Sleep(300)
        Assert.Empty(board.Log())
        given_back()

        Dim notes As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(notes, "Release notes")
        Assert.Equal({"The Firmware ID Appears To Be Invalid : Please Contact LorsaLor"}, Connect(notes))
        IO.File.Delete(notes)
        given_back()

        ' A valid but different ID is refused after talking to the board, so both texts appear and
        ' only the device label turns red.
        Assert.Equal({"Device ID Does Not Match Firmware ID: Please Contact LorsaLor", "Unable to connect to Target"},
                     Connect(board.Firmware("FEDCBA9876543210FEDCBA98")))
        Assert.Equal(Color.Black, form.Label1.ForeColor)
        Assert.Equal(Color.Red, form.Label2.ForeColor)
        given_back()

        ' A stopped board keeps its port but never answers, so Connect can only time out.
        board.Freeze()
        Assert.Equal({"Unable to connect to Target"}, Connect(board.Firmware(Board.ID)))
        given_back()

        ' The same file, with the port list that Initializeports leaves when there is no port.
        Ui.Run(Sub() form.cmbport.DataSource = New String() {})
        Assert.Equal("Unable to connect to Target", Ui.Messages(Sub() form.btnconnect.PerformClick()).Last())
        given_back()
    End Sub

    <Fact>
    Sub RunEraseAndWpEraseReachTheBoardAndRunReleasesThePort()
        Connect(board.Firmware(Board.ID))
        Ui.Run(Sub()
                   ' Ui.Click calls OnClick directly, so these fire even while the buttons are
                   ' hidden, in this order within one UI call.
                   Ui.Click(form.btnwperase)
                   Ui.Click(form.btnerase)
                   Ui.Click(form.btnrun)
               End Sub)
        Dim log As List(Of String) = board.Log("run")
        ' Only the last three lines are compared, because Connect already logged reset, id and
        ' unlock.
        Assert.Equal({"wp erase", "erase", "run"}, log.Skip(log.Count - 3))
        Assert.False(form.SerialPort.IsOpen)
        Assert.True(form.btnconnect.Enabled AndAlso form.cmbport.Enabled)
        Assert.False(form.btnrun.Visible OrElse form.btnerase.Visible OrElse form.btnwperase.Visible)
    End Sub

    <Fact>
    Sub ClosingTheWindowRunsTheApplicationAndReleasesThePort()
        Connect(board.Firmware(Board.ID))
        ' Closing the window must send run to the board before the port is released.
        Ui.Run(Sub() form.Close())
        Assert.Equal("run", board.Log("run").Last())
        Assert.False(form.SerialPort.IsOpen)
    End Sub

    <Fact>
    Sub DownloadSendsTheFileAndRunsTheApplicationWhenAsked()
        ' 2500 data bytes after the 24-byte ID make 2524 bytes, which Ymodem sends as three
        ' 1024-byte blocks, the last padded.
        Dim file As String = board.Firmware(Board.ID, 2500)
        Connect(file)
        Assert.Equal({"Download to target successful"}, Ui.Messages(Sub() form.btndownload.PerformClick()))
        ' The copy must match the original byte for byte, so none of the last block's padding may
        ' remain.
        Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(IO.Path.Combine(board.Received, IO.Path.GetFileName(file))))
        ' After the third block Ymodem sets Maximum * 3 \ 3, exactly Maximum.
        Assert.Equal(form.Progress.Maximum, form.Progress.Value)
        Assert.True(form.btndownload.Enabled AndAlso form.GroupBox2.Enabled)

        ' With chkrun checked, a successful download also sends run and releases the port.
        Ui.Run(Sub() form.chkrun.Checked = True)
        Assert.Equal({"Download to target successful"}, Ui.Messages(Sub() form.btndownload.PerformClick()))
        Assert.Equal("run", board.Log("run").Last())
        Assert.False(form.SerialPort.IsOpen)
        Assert.True(form.btnconnect.Enabled)
    End Sub

    <Fact>
    Sub DownloadFailsWhenTheBoardCancels()
        Dim file As String = board.Firmware(Board.ID)
        ' rb cannot write the file over a folder of the same name, and cancels.
        IO.Directory.CreateDirectory(IO.Path.Combine(board.Received, IO.Path.GetFileName(file)))
        Connect(file)
        Assert.Equal({"Download to target Failed"}, Ui.Messages(Sub() form.btndownload.PerformClick()))
        ' A cancelled upload keeps the port open and Download enabled for another try.
        Assert.True(form.btndownload.Enabled AndAlso form.SerialPort.IsOpen)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed on the UI thread before the board process is killed and its files
        ' deleted.
        Ui.Run(Sub() form.Close())
        board.Dispose()
    End Sub
End Class
