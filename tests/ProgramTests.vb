' The jobs that need no bridge: the start, the menu's About and Exit, the title, and Register
' when the bridge is not running.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramTests

    ''' <summary>
    ''' The test output sits four folders below the folder holding src, stubs and tests, for example
    ''' tests/bin/Debug/net48.
    ''' </summary>
    Friend Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))

    Friend Shared Function LastLine(ByVal form As Form1) As String
        ' This returns the newest log entry and throws if the log is empty.
        Return CStr(form.logListBox.Items(form.logListBox.Items.Count - 1))
    End Function

    <Fact>
    Public Sub StartShowsTheMainWindow()
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(Root, "src/bin/Debug/net48/DirectDataTest.exe")) With {.UseShellExecute = False})
        Try
            Dim windows As String = ""
            ' Polls the X window tree every 500 ms, up to 60 times (about 30 seconds). xwininfo
            ' quotes window names, hence the quotes in the match.
            For i As Integer = 1 To 60
                Threading.Thread.Sleep(500)
                Dim lister As Process = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                windows = lister.StandardOutput.ReadToEnd()
                If windows.Contains("""DirectDataTest""") Then Exit For
            Next
            Assert.Contains("""DirectDataTest""", windows)
        Finally
            ' Runs in Finally so the program never outlives the test, even when the assertion
            ' fails.
            program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AboutOpensModallyAndOkClosesIt()
        Using form As New Form1, timer As New Timer
            Dim about As AboutForm = Nothing
            Dim modal As Boolean = False
            ' ShowDialog keeps PerformClick from returning, so the tick runs inside the dialog's
            ' message loop. There it checks the dialog and closes it, stopping first so it fires
            ' only once.
            AddHandler timer.Tick, Sub()
                                       timer.Stop()
                                       about = Application.OpenForms.OfType(Of AboutForm)().Single()
                                       modal = about.Modal
                                       about.OKButton.PerformClick()
                                   End Sub
            timer.Start()
            form.aboutMenuItem.PerformClick()
            ' modal stays False if the tick never ran.
            Assert.True(modal)
            Assert.False(about.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheMainWindow()
        Dim form As New Form1
        form.Show()
        form.exitMenuItem.PerformClick()
        ' Exit closes the shown form, and closing a shown form disposes it.
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub RespondToMessageShowsThePointInTheTitle()
        Using form As New Form1
            form.RespondToMessage(3, 4)
            Assert.Equal("X = 3, Y= 4", form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RegisterWithoutBridgeSaysItWasNotFound()
        Using form As New Form1
            ' With no bridge running, the title lookup finds no window.
            form.registerMenuItem.PerformClick()
            Assert.EndsWith(" wasn't found.", LastLine(form))
        End Using
    End Sub
End Class
