Namespace My

    Partial Friend Class MyApplication

        ' Start the program with the main window.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.DirectDataTest.Form1
        End Sub
    End Class

End Namespace
