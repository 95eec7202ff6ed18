' Shows a cached ad as a pop-up in the bottom-right corner of the primary screen. On load it plays
' a sound and starts TimerAnimation, which slides the form up from below the screen while fading
' it in. When both finish, Timer1 starts, and its tick turns on the fade-out that disposes the
' form. The close button skips ahead to the fade-out. The link button opens the ad's URL and
' closes the form at once.
Option Strict ON

Imports System.Media

Public Class frmAdImage
    Private targetX As Integer
    Private targetY As Integer
    Private opacityStep As Double = 0.05
    Private moveStep As Integer = 10

    Private AdData As AdInfo

    Public Sub New(ad As AdInfo)

        InitializeComponent()

        AdData = ad
    End Sub

    Private Sub TrmFadeOut_Tick(sender As Object, e As EventArgs) Handles TrmFadeOut.Tick
        Me.Opacity -= 0.02

        If Me.Opacity < 0.01 Then
            TrmFadeOut.Enabled = False

            Me.TopMost = False

            Me.Dispose()
        End If
    End Sub

    Private Sub frmNotificationBar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AdImage.Image = Image.FromFile(AdData.AdImagePath)

        ' An empty or blank URL falls back to a fixed contact link. Either way, the target is kept
        ' in the button's Tag for the click handler.
        If AdData.AdUrl.ToString().Trim() = "" Then
            btnLink.Text = "...تواصل معنــا"

            btnLink.Tag = "https://wa.me/15550100000?text=مرحباً%20بك%20مع%20شركة%20النور%20للتكنولوجيا"
        Else
            btnLink.Text = "...معرفة المـزيد"

            btnLink.Tag = AdData.AdUrl.ToString().Trim()
        End If

        If My.Resources.notification IsNot Nothing Then
            Dim player As New SoundPlayer(My.Resources.notification)

            player.Play()
        End If


        ' The resting spot leaves a 10-pixel margin; the form starts just below the working area's
        ' bottom edge.
        targetX = Screen.PrimaryScreen.WorkingArea.Right - Me.Width - 10
        targetY = Screen.PrimaryScreen.WorkingArea.Bottom - Me.Height - 10

        Me.Location = New Point(targetX, Screen.PrimaryScreen.WorkingArea.Bottom)
        Me.Opacity = 0

        TimerAnimation.Interval = 10
        TimerAnimation.Start()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False

        TrmFadeOut.Enabled = True
    End Sub

    Private Sub TimerAnimation_Tick(sender As Object, e As EventArgs) Handles TimerAnimation.Tick
        ' Travel is Height+10 pixels in 10-pixel steps. For example, a 200-pixel-high form needs
        ' 21 ticks, while the fade-in needs 20 ticks at 0.05.
        If Me.Top > targetY Then
            Me.Top -= moveStep
        End If

        If Me.Opacity < 1 Then
            Me.Opacity += opacityStep
        End If

        ' Only when both the slide and the fade-in are done does the display timer start.
        If Me.Top <= targetY AndAlso Me.Opacity >= 1 Then
            TimerAnimation.Stop()

            Timer1.Start()
        End If
    End Sub

    Private Sub BunifuImageButton2_Click(sender As Object, e As EventArgs) Handles BunifuImageButton2.Click
        TrmFadeOut.Enabled = True
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles btnLink.Click
        Dim linkText As String = btnLink.Tag.ToString()
        Dim linkUri As Uri = Nothing

        ' Only absolute http or https addresses are launched. Anything else is ignored, but the
        ' form still closes.
        If Uri.TryCreate(linkText, UriKind.Absolute, linkUri) AndAlso
           (linkUri.Scheme = Uri.UriSchemeHttp OrElse linkUri.Scheme = Uri.UriSchemeHttps) Then
            Process.Start(linkText)
        End If

        Me.TopMost = False

        Me.Dispose()
    End Sub
End Class
