''' <summary>
''' The stand-in board, stubs/bootloader.py, answering on a port path of its own.
''' </summary>
Public Class Board
    Implements IDisposable

    Public Const ID As String = "0123456789ABCDEF01234567"
    Public ReadOnly Port As String
    Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Public ReadOnly Received As String = IO.Path.Combine(folder, "received")
    Private ReadOnly lines As New List(Of String)
    Private ReadOnly python As Process

    Sub New(ByVal port As String)
        Me.Port = port
        IO.Directory.CreateDirectory(Received)
        Dim script As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/bootloader.py")
        python = Process.Start(New ProcessStartInfo("python3", String.Join(" ", script, port, ID, Received)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler python.OutputDataReceived, Sub(sender, e)
                                                  SyncLock lines
                                                      If e.Data IsNot Nothing Then lines.Add(e.Data)
                                                  End SyncLock
                                              End Sub
        python.BeginOutputReadLine()
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until IO.File.Exists(port) OrElse sw.ElapsedMilliseconds > 5000
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' The lines the board has printed, one for each command it handled, once its latest line is
    ''' last, or a few seconds have passed; at once when last is Nothing.
    ''' </summary>
    Function Log(Optional ByVal last As String = Nothing) As List(Of String)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            SyncLock lines
                If last Is Nothing OrElse sw.ElapsedMilliseconds > 5000 OrElse lines.LastOrDefault() = last Then Return lines.ToList()
            End SyncLock
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>
    ''' A firmware file beside the board's folder of received files: the ID, then size bytes of data.
    ''' </summary>
    Function Firmware(ByVal firmwareId As String, Optional ByVal size As Integer = 100) As String
        Dim path As String = IO.Path.Combine(folder, firmwareId & "-" & size & ".ehex")
        Dim data(23 + size) As Byte
        Text.Encoding.ASCII.GetBytes(firmwareId).CopyTo(data, 0)
        For i As Integer = 24 To data.Length - 1
            data(i) = CByte(i * 31 And 255)
        Next
        IO.File.WriteAllBytes(path, data)
        Return path
    End Function

    ''' <summary>
    ''' Stops the board, which leaves its port open with nothing answering.
    ''' </summary>
    Sub Freeze()
        Process.Start("kill", "-STOP " & python.Id).WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        python.Kill()
        python.WaitForExit()
        IO.File.Delete(Port)
        IO.Directory.Delete(folder, True)
    End Sub
End Class
