''' <summary>
''' The start's modal splash: the title and version, closed by its timer.
''' </summary>
Public Class MMSplashScreen

    Private Sub MMSplashScreen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ApplicationTitle.Text = My.Application.Info.Title
        Version.Text = "Version " & My.Application.Info.Version.ToString
        CloseTimer.Enabled = True
    End Sub

    Private Sub CloseTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles CloseTimer.Tick
        CloseTimer.Enabled = False
        Me.Close()
    End Sub

End Class
