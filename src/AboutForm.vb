''' <summary>
''' Sets the window caption and the title label from the application's title and version when the
''' form loads.
''' </summary>
Public Class AboutForm

    ' Show program title and version.
    Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = "About " & My.Application.Info.Title
        titleLabel.Text = My.Application.Info.Title & " " & My.Application.Info.Version.ToString
    End Sub
End Class
