''' <summary>
''' Runs a serial bootloader session for a target device. On connect, the form reads a firmware
''' identifier from the start of the chosen file and checks that it is hex. It then keeps resetting
''' the target and asking for its identifier, and on a match sends a byte and waits for the expected
''' reply. Once that reply arrives, Loaderstatus becomes 1 and the command group is enabled; the
''' buttons then send one-character menu commands over the same open port, and a Ymodem object
''' handles the file transfer. Loaderstatus and the enabled state of the controls together track the
''' session, and the waits pump the message queue so the form stays responsive.
''' </summary>
Public Class frmmain
    Private serialports() As String

    Private baudrates() As String
    ''' <summary>
    ''' Resized on each receive event to hold exactly the bytes pending at that moment, so it never
    ''' keeps data from an earlier event.
    ''' </summary>
    Private comBuffer() As Byte
    Dim FirmwareID As String
    ''' <summary>
    ''' Set during connect from the reply line containing "ID", after trimming it and dropping its
    ''' first five characters.
    ''' </summary>
    Dim DeviceID As String

    Private UpdateFormDelegate1 As UpdateFormDelegate

    ''' <summary>
    ''' 0 means no bootloader session. It is set to 1 only when the device answers the 0x7F byte
    ''' with 0xF7, and the end of the connect handler checks it to decide whether to close the port
    ''' again.
    ''' </summary>
    Dim Loaderstatus As Byte


    Private Sub Progress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Progress.Click

    End Sub

    Private Sub btnwperase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnwperase.Click

        ' Sends menu command "4" and pauses for 1000 ms without reading any reply.
        SerialPort.Write("4")
        wait(1000)


    End Sub

    Private Sub btnrun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnrun.Click
        ' The command is written before the port is closed, since writing needs an open port. The
        ' rest resets the form so a new connection can be made.
        SerialPort.Write("3")
        GroupBox2.Enabled = False
        Close_serialport()
        Loaderstatus = 0
        cmbport.Enabled = True
        btnconnect.Enabled = True
        btnexit.Enabled = True
    End Sub

    '///////////////////////////////////////////////////////////
    '// Handle form events                                    //
    '///////////////////////////////////////////////////////////
    Private Sub frmmain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Fills the port list first, so a port named on the command line can be selected below.
        Initializeports()
        GroupBox2.Enabled = False
        Loaderstatus = 0
        Me.Text = "SYTAVEL-Line Bootloader Version 2.0.2"
        ' Any argument containing "COM" is tried as the selected port; if several match, the last
        ' one wins.
        For Each str As String In My.Application.CommandLineArgs
            If (str.Contains("COM")) Then

                cmbport.SelectedItem = str
            End If
        Next
    End Sub

    Private Sub frmmain_Shutdown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closing
        ' Sends "3" and closes the port. Errors are swallowed so that closing the form still works
        ' when the port is already closed.
        Try
            Console.WriteLine("Exiting application ")

            SerialPort.Write("3")
            Close_serialport()

        Catch
        End Try
    End Sub



    Private Sub frmmain_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


        ' The brush spans the whole form and is rebuilt and disposed on every paint.
        Dim Lgbrush As New System.Drawing.Drawing2D.LinearGradientBrush(New Rectangle(0, 0, Me.Width, Me.Height), Color.LightYellow, Color.LightGoldenrodYellow, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
        e.Graphics.FillRectangle(Lgbrush, New Rectangle(0, 0, Me.Width, Me.Height))
        Lgbrush.Dispose()


    End Sub

    '///////////////////////////////////////////////////////////
    '// Initalize and setup the serial ports                  //
    '///////////////////////////////////////////////////////////
    Sub Initializeports()

        ' Get serial port names and sort them
        serialports = IO.Ports.SerialPort.GetPortNames()
        ' Default string sort, so "COM10" comes before "COM2" because '1' sorts before '2'.
        Array.Sort(serialports)
        cmbport.DataSource = serialports
        Close_serialport()
    End Sub


    Private Sub serialsend(ByVal msg As String)
        Try
            If SerialPort.IsOpen = True Then
                SerialPort.Write(msg)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    '///////////////////////////////////////////////////////////
    '// Serial port events                                    //
    '///////////////////////////////////////////////////////////

    ' Serial port recieve event
    Private Sub bluehome_recieved(ByVal sender As Object,
    ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)

        ' When nothing is pending, ReDim to -1 gives an empty array and the Read copies zero
        ' bytes.
        Dim BytesToRead As Integer = SerialPort.BytesToRead
        ReDim comBuffer(BytesToRead - 1)
        SerialPort.Read(comBuffer, 0, BytesToRead)

    End Sub

    ' Update fields
    Private Sub UpdateDisplay()


    End Sub

    Public Sub Open_serialport()
        Try
            ' With no port selected, SelectedItem is Nothing. Only these four exception types are
            ' shown to the user.
            SerialPort.PortName = cmbport.SelectedItem.ToString
            ' Fixed at 9600 baud 8N1 with no handshake; the per-byte timing in the connect loop
            ' depends on this.
            SerialPort.BaudRate = 9600
            SerialPort.Parity = IO.Ports.Parity.None
            SerialPort.DataBits = 8
            SerialPort.StopBits = IO.Ports.StopBits.One
            SerialPort.Handshake = IO.Ports.Handshake.None
            SerialPort.Open()
        Catch ex As InvalidOperationException
            MessageBox.Show(ex.Message)
        Catch ex As UnauthorizedAccessException
            MessageBox.Show(ex.Message)
        Catch ex As IO.IOException
            MessageBox.Show(ex.Message)
        Catch ex As NullReferenceException
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    Public Sub Close_serialport()
        Try

            ' Spins until the output buffer is empty, then End Using disposes the port. This lets
            ' a command written just before, such as "3", go out first.
            Using SerialPort
                If SerialPort IsNot Nothing Then
                    If SerialPort.IsOpen = True Then
                        While SerialPort.BytesToWrite > 0
                        End While
                    End If
                End If
            End Using
        Catch ex As UnauthorizedAccessException

        End Try
    End Sub

    Private Sub btnexit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexit.Click
        Close_serialport()

        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns True only if every character is an uppercase hex digit or a null character, so
    ''' "1A2B" passes, "1a2b" fails and an empty string passes. Nulls are allowed because the UUID
    ''' built from the file ends in zero bytes.
    ''' </summary>
    Private Function checkUUID(ByVal UUID As String) As Boolean
        Console.WriteLine("HEHEHEHEHE")
        For Each ch As Char In UUID
            Console.WriteLine(":" + ch.ToString())
            ' Check ascci char
            If Not "0123456789ABCDEF".Contains(ch.ToString()) Then
                If Not (ch = vbNullChar) Then
                    Console.WriteLine("FAILED: " + ch.ToString)
                    Return False
                End If
            End If
        Next
        Return True
    End Function


    Private Sub btnbrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbrowse.Click
        ' FilterIndex is 1-based, so the first filter entry is preselected.
        OpenFileDialog.Filter = "Encrypted Binary File (*.ehex)|*.ehex|All files (*.*)|*.*"
        OpenFileDialog.FilterIndex = 1

        If OpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtfilepath.Text = OpenFileDialog.FileName
        End If

    End Sub

    ' Wait for a number of milli seconds.
    Public Sub wait(ByVal interval As Integer)
        ' Busy-waits while DoEvents runs other events, so button clicks can be handled during the
        ' pause.
        Dim sw As New Stopwatch
        sw.Start()
        Do While sw.ElapsedMilliseconds < interval
            Application.DoEvents()
        Loop
        sw.Stop()
    End Sub

    ''' <summary>
    ''' Returns as soon as at least one byte is buffered, or when the interval runs out. The result
    ''' comes from a fresh BytesToRead check, so a byte that arrives right at the timeout still
    ''' gives True.
    ''' </summary>
    Public Function waitForByte(ByVal interval As Integer) As Boolean

        Dim sw As New Stopwatch
        sw.Start()
        Do While sw.ElapsedMilliseconds < interval AndAlso SerialPort.BytesToRead < 1
            Application.DoEvents()
        Loop
        sw.Stop()
        If SerialPort.BytesToRead < 1 Then
            Return False
        Else
            Return True
        End If
    End Function


    Private Sub btnconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnconnect.Click
        cmbport.Enabled = False
        btnconnect.Enabled = False

        If (System.IO.File.Exists(txtfilepath.Text)) Then
            Dim fs As System.IO.FileStream = New System.IO.FileStream(txtfilepath.Text, IO.FileMode.Open, IO.FileAccess.Read)
            ' VB array bounds are upper indexes, so this holds 33 bytes, whatever the file's length.
            Dim btarray(32) As Byte
            btarray(32) = 0 ' null terminate the string
            ' Reads at most 24 bytes, so indexes 24 to 32 stay zero.
            Dim numBytesRead As Integer = fs.Read(btarray, 0, 24)
            Dim UUID As String = ""
            Dim ctr As Integer = 0
            ' Uses indexes 0 to 31, so the UUID always has 32 characters. A 24-byte read gives 24
            ' file characters followed by 8 null characters.
            Do Until ctr >= 32
                UUID &= Chr(btarray(ctr))
                ctr += 1
            Loop

            Console.WriteLine("Read " + numBytesRead.ToString + " UUID in file is " + UUID)
            Label1.Text = "Firmware ID : " + UUID
            fs.Close()
            ' Check validity of UUID

            If Not checkUUID(UUID) Then
                Label1.ForeColor = Color.Red
                Loaderstatus = 0
                cmbport.Enabled = True
                btnconnect.Enabled = True
                MsgBox("The Firmware ID Appears To Be Invalid : Please Contact LorsaLor")
                Return

            End If
            Label1.ForeColor = Color.Black
            Console.WriteLine("What the fuch")
            Open_serialport() 'Open serial ports

            ' Allows up to 31 attempts (0 to 30). Setting bytctr to 50 ends the loop after the
            ' current pass, because 51 is past the limit.
            Dim bytctr As Byte = 0
            Do Until bytctr > 30
                Try
                    If SerialPort.IsOpen = True Then
                        Console.WriteLine(bytctr.ToString + " Reset Device " + DateTime.Now.ToString("mm:ss"))
                        ' Each attempt sends "*Z", waits 100 ms, then sends "v" and collects bytes
                        ' until a 10 ms gap with no new data.
                        SerialPort.Write("*Z")
                        wait(100)
                        SerialPort.Write("v") ' Request Version and Device ID
                        waitForByte(100)
                        Dim resp As String = ""
                        Do While SerialPort.BytesToRead > 0
                            resp &= Chr(SerialPort.ReadByte)
                            ' At 9600 baud 8N1 a byte takes 10 bits, about 1.04 ms, so waiting up
                            ' to 10 ms lets the next byte arrive.
                            waitForByte(10)
                        Loop
                        If resp.Contains("ID") Then
                            Dim ScriptLines As String() = resp.Split(Environment.NewLine)
                            Dim i As Integer
                            For i = 0 To ScriptLines.Length - 1 ' - 1 step for some reason it gives 0 for loop + 1
                                'isolate id
                                If ScriptLines(i).Contains("ID") Then
                                    ' Remove(0, 5) needs a trimmed line of at least five
                                    ' characters; a shorter line throws, and the catch below
                                    ' counts it as a failed attempt.
                                    DeviceID = ScriptLines(i).Trim.Remove(0, 5)
                                    Console.WriteLine("ID is " + DeviceID)
                                    Label2.Text = "Device ID : " + DeviceID
                                    Label2.ForeColor = Color.Black
                                    ' Compare returns 0 only for equal strings, and by default it
                                    ' is case-sensitive.
                                    If String.Compare(UUID, DeviceID) = 0 Then
                                        Dim tries As Integer = 1
                                        ' Sends 0x7F up to 20 times, 100 ms apart, and reads every
                                        ' buffered byte looking for 0xF7. On a hit, tries, bytctr
                                        ' and i are set to 50 so the retry loop, the outer attempt
                                        ' loop and the line loop all stop after their current
                                        ' pass.
                                        Do Until tries > 20
                                            Console.WriteLine("Writing Super Secret Character")
                                            SerialPort.Write(Chr(&H7F))
                                            wait(100)
                                            Do While SerialPort.BytesToRead > 0
                                                If SerialPort.ReadByte = &HF7 Then
                                                    Loaderstatus = 1 'We got the required response.Stop everything expect going to bootloader
                                                    GroupBox2.Enabled = True
                                                    bytctr = 50
                                                    tries = 50
                                                    i = 50
                                                End If
                                            Loop
                                            tries += 1
                                        Loop

                                    Else
                                        Console.WriteLine(DeviceID)
                                        Console.WriteLine(UUID)
                                        Label2.ForeColor = Color.Red
                                        MsgBox("Device ID Does Not Match Firmware ID: Please Contact LorsaLor")
                                        ' A mismatch stops further attempts. Loaderstatus stays 0,
                                        ' so the port is closed below and "Unable to connect" is
                                        ' shown as well.
                                        bytctr = 50

                                    End If
                                End If
                            Next
                        End If
                        wait(100)
                    End If
                Catch ex As Exception
                    ' Any exception only skips the rest of this attempt; the loop goes on with the
                    ' next one.
                    Console.WriteLine(bytctr.ToString + " Couldn't Read Response " + DateTime.Now.ToString("mm:ss"))
                End Try

                bytctr += 1
            Loop

            If Loaderstatus < 1 Then
                Close_serialport()
                Loaderstatus = 0
                MsgBox("Unable to connect to Target")
            End If

        Else

            MsgBox("Select a File to download ")
        End If
        ' Also covers the missing-file path, where the port was never opened, so port selection is
        ' re-enabled in both cases.
        If Loaderstatus < 1 Then
            Close_serialport()
            Loaderstatus = 0
            cmbport.Enabled = True
            btnconnect.Enabled = True
        End If
    End Sub

    Private Sub btndownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btndownload.Click
        Dim i As Integer
        btnexit.Enabled = False
        btnwperase.Enabled = False
        btnrun.Enabled = False
        btndownload.Enabled = False
        btnerase.Enabled = False

        Progress.Value = 0
        chkrun.Enabled = False
        Console.WriteLine("Writing a 1 to the main menu")
        ' Sends "1", waits 500 ms, then echoes whatever arrived to the console. This empties the
        ' receive buffer before the Ymodem transfer starts; the loop bound is read once.
        SerialPort.Write("1")
        wait(500)

        For i = 1 To SerialPort.BytesToRead
            Console.Write(Chr(SerialPort.ReadByte))
        Next
        Console.WriteLine()

        Dim ym As New Ymodem
        ' The Ymodem object does the transfer from the chosen file path, and its Boolean result
        ' picks the message.
        If ym.YmodemUploadFile(txtfilepath.Text) Then
            MsgBox("Download to target successful")
        Else
            MsgBox("Download to target Failed")
        End If

        ' With chkrun checked, the session ends as in btnrun after a further 500 ms pause.
        ' Otherwise the command buttons are re-enabled for another operation on the same
        ' connection.
        If chkrun.Checked = True Then
            wait(500)
            SerialPort.Write("3")
            Close_serialport()
            Loaderstatus = 0
            cmbport.Enabled = True
            btnconnect.Enabled = True
            btnexit.Enabled = True
        Else
            btnwperase.Enabled = True
            btnrun.Enabled = True
            btndownload.Enabled = True
            btnerase.Enabled = True
            chkrun.Enabled = True

        End If

    End Sub

    Private Sub btnerase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnerase.Click
        ' Sends menu command "5" and pauses for 1000 ms without reading any reply.
        SerialPort.Write("5")

        wait(1000)

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Delegate Sub UpdateFormDelegate()
End Class
