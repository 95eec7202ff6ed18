''' <summary>
''' The splash shown after login: the program's name and version, closing by itself after a
''' moment or at a click.
''' </summary>
Public Class frmSplashScreen
    Private Sub frmSplashScreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LabelTitle.Text = My.Application.Info.Title
        LabelVersion.Text = My.Application.Info.Version.ToString()
        CloseTimer.Start()
    End Sub

    Private Sub CloseTimer_Tick(sender As Object, e As EventArgs) Handles CloseTimer.Tick
        CloseTimer.Stop()
        Close()
    End Sub

    Private Sub Splash_Click(sender As Object, e As EventArgs) Handles Me.Click, LabelTitle.Click, LabelVersion.Click
        Close()
    End Sub
End Class
