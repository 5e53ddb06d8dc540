' The jobs behind Form1's Menu, with the bridge stand-in running as a process: the first line of
' its standard output says that its window is up, each later one is a block that it was sent.
Public Class BridgeTests
    Implements IDisposable

    ''' <summary>
    ''' The constructor starts a fresh bridge process and Dispose kills it, so each test gets its
    ''' own bridge and its own form.
    ''' </summary>
    Private ReadOnly bridge As Process
    ''' <summary>
    ''' Holds the bridge's standard output lines. The output-reading thread adds them and NextSent
    ''' takes them in order.
    ''' </summary>
    Private ReadOnly sent As New BlockingCollection(Of String)
    Private ReadOnly form As New Form1

    Public Sub New()
        ' Standard input is redirected so that IncomingDataIsLogged can feed the bridge a line;
        ' standard output is redirected to collect what it was sent.
        bridge = Process.Start(New ProcessStartInfo("mono", Path.Combine(ProgramTests.Root, "stubs/Bridge/bin/Debug/net48/Bridge.exe")) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        ' A null Data marks the end of the stream, so it is skipped and only real lines are
        ' queued.
        AddHandler bridge.OutputDataReceived, Sub(sender, e) If e.Data IsNot Nothing Then sent.Add(e.Data)
        bridge.BeginOutputReadLine()
        ' Blocks until the bridge's window exists, so that Form1 can find it by title in every
        ' test.
        Assert.Equal("Bridge window is up.", NextSent())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        ' WaitForExit after Kill makes sure the process is gone before the next test starts its
        ' own bridge.
        bridge.Kill()
        bridge.WaitForExit()
    End Sub

    Private Function NextSent() As String
        Dim line As String = Nothing
        ' Waits up to 30 seconds. On timeout the line stays Nothing, so the assertion fails
        ' instead of hanging.
        sent.TryTake(line, 30000)
        Return line
    End Function

    Private Function LastLine() As String
        Return ProgramTests.LastLine(form)
    End Function

    <Fact>
    Public Sub RegisterSucceeds()
        form.registerMenuItem.PerformClick()
        Assert.Equal(" - success.", LastLine())
    End Sub

    <Fact>
    Public Sub UnregisterSucceedsOnlyWhenRegistered()
        form.registerMenuItem.PerformClick()
        form.unregisterMenuItem.PerformClick()
        Assert.Equal(" - success.", LastLine())
        form.unregisterMenuItem.PerformClick()
        ' The first unregister removed the window from the bridge's set, so the bridge answers 1
        ' the second time.
        Assert.Equal(" - fail.", LastLine())
    End Sub

    <Fact>
    Public Sub StartAndStopToggleTheDataAndTheMenuItem()
        form.startMenuItem.PerformClick()
        Assert.Equal(" - started.", LastLine())
        Assert.Equal("Stop", form.startMenuItem.Text)
        form.startMenuItem.PerformClick()
        Assert.Equal(" - stopped.", LastLine())
        Assert.Equal("Start", form.startMenuItem.Text)
    End Sub

    <Fact>
    Public Sub SendTextNeedsRegisterAndText()
        form.dataTextBox.Text = "AB"
        form.sendMenuItem.PerformClick()
        Assert.StartsWith("Application wasn't registered", LastLine())
        form.registerMenuItem.PerformClick()
        form.dataTextBox.Text = ""
        form.sendMenuItem.PerformClick()
        Assert.StartsWith("Nothing to send", LastLine())
        form.dataTextBox.Text = "AB"
        form.sendMenuItem.PerformClick()
        Assert.Equal("- success.", LastLine())
        ' The bridge prints each block in hex with spaces: "AB" is ASCII 0x41 0x42, giving "41
        ' 42".
        Assert.Equal("41 42", NextSent())
    End Sub

    <Fact>
    Public Sub SendHexRefusesATokenAboveFF()
        form.registerMenuItem.PerformClick()
        form.HexCheckBox.Checked = True
        form.dataTextBox.Text = "100"
        form.sendMenuItem.PerformClick()
        Assert.Equal("Invalid input format", LastLine())
        form.dataTextBox.Text = "0A FF 1"
        form.sendMenuItem.PerformClick()
        ' The single-digit token "1" goes out as one byte and prints as "01".
        Assert.Equal("0A FF 01", NextSent())
    End Sub

    <Fact>
    Public Sub IncomingDataIsLogged()
        form.registerMenuItem.PerformClick()
        form.startMenuItem.PerformClick()
        ' The bridge forwards a stdin line to registered windows only while started, so the
        ' register and start steps above are both needed.
        bridge.StandardInput.WriteLine("Hello")
        Dim deadline As Date = Date.Now.AddSeconds(30)
        ' The block reaches the form through Invoke on its thread, so the loop pumps messages
        ' until the line is logged or 30 seconds pass.
        Do While LastLine() <> "Hello" AndAlso Date.Now < deadline
            Application.DoEvents()
        Loop
        Dim log As ListBox.ObjectCollection = form.logListBox.Items
        ' The 5 is the byte count of "Hello".
        Assert.Equal("Have incoming data:5", log(log.Count - 2))
        Assert.Equal("Hello", log(log.Count - 1))
    End Sub
End Class
