' Shows an ad notification that slides up into the bottom-right corner of the primary screen while
' fading in, then fades out and disposes itself. Load fills the label and link button from the
' AdInfo and starts TimerAnimation. When the slide-in finishes, Timer1 starts, and its tick hands
' off to TrmFadeOut. The close button and the link button also end the form early.
Imports System.Text.RegularExpressions

Public Class frmAdNotification
    Private targetX As Integer
    Private targetY As Integer
    Private opacityStep As Double = 0.05
    Private moveStep As Integer = 10
    Private AdData As AdInfo

    ''' <summary>
    ''' A single character in the Arabic Unicode block U+0600–U+06FF is enough, so mixed text with
    ''' one Arabic letter counts as Arabic.
    ''' </summary>
    Public Function IsArabicText(text As String) As Boolean
        Dim arabicPattern As New Regex("[\u0600-\u06FF]")
        Return arabicPattern.IsMatch(text)
    End Function

    Public Sub New(ByVal ad As AdInfo)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        AdData = ad
    End Sub
    ''' <summary>
    ''' Opacity drops by 0.02 per tick, so from 1 it takes about 50 ticks to fall below 0.01. At
    ''' that point the timer stops and the form is disposed.
    ''' </summary>
    Private Sub TrmFadeOut_Tick(sender As System.Object, e As System.EventArgs) Handles TrmFadeOut.Tick
        Me.Opacity -= 0.02

        If Me.Opacity < 0.01 Then
            Me.TrmFadeOut.Enabled = False
            Me.TopMost = False
            Me.Dispose()
        End If
    End Sub

    Private Sub frmNotificationBar_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Properly detect Arabic text
        If IsArabicText(AdData.AdText) Then
            lblAdText.RightToLeft = RightToLeft.Yes
            lblAdText.TextAlign = ContentAlignment.TopLeft
            lblAdText.Font = New Font("Segoe UI", 10, FontStyle.Regular)
        Else
            lblAdText.RightToLeft = RightToLeft.No
            lblAdText.TextAlign = ContentAlignment.TopLeft
            lblAdText.Font = New Font("Segoe UI", 10, FontStyle.Regular)
        End If

        ' Set the text of the label
        lblAdText.Text = AdData.AdText

        ' An empty or whitespace URL falls back to a fixed contact link. Otherwise the trimmed URL
        ' goes into the button's Tag for the click handler to read.
        If AdData.AdUrl.ToString.Trim = "" Then
            btnLink.Text = "...تواصل معنــا"
            btnLink.Tag = "https://wa.me/15550100000?text=مرحباً%20بك%20مع%20شركة%20سِـيلا%20للتكنولوجيا"

        Else
            btnLink.Text = "...معرفة المـزيد"
            btnLink.Tag = AdData.AdUrl.ToString.Trim()

        End If

        If My.Resources.notification IsNot Nothing Then
            Dim soundPlayer As New Media.SoundPlayer(My.Resources.notification)
            soundPlayer.Play()
        End If

        ' The resting spot is 10 pixels inside the bottom-right corner of the working area. The
        ' form starts just below the bottom edge, fully transparent.
        targetX = Screen.PrimaryScreen.WorkingArea.Right - Me.Width - 10
        targetY = Screen.PrimaryScreen.WorkingArea.Bottom - Me.Height - 10
        Me.Location = New Drawing.Point(targetX, Screen.PrimaryScreen.WorkingArea.Bottom)
        Me.Opacity = 0
        TimerAnimation.Interval = 10
        TimerAnimation.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        TrmFadeOut.Enabled = True
    End Sub

    ''' <summary>
    ''' Each tick moves the form up 10 pixels and adds 0.05 opacity, so opacity reaches 1 after 20
    ''' ticks. The timer stops only once both the position and the opacity are done.
    ''' </summary>
    Private Sub TimerAnimation_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerAnimation.Tick
        If Me.Top > targetY Then
            Me.Top -= moveStep
        End If

        If Me.Opacity < 1 Then
            Me.Opacity += opacityStep
        End If

        If Me.Top <= targetY AndAlso Me.Opacity >= 1 Then
            TimerAnimation.Stop()
            Timer1.Start()
        End If
    End Sub

    Private Sub BunifuImageButton2_Click(sender As Object, e As EventArgs) Handles BunifuImageButton2.Click
        TrmFadeOut.Enabled = True
    End Sub

    ''' <summary>
    ''' Only absolute http or https links are opened, and any other Tag value is ignored. The form
    ''' closes in either case.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles btnLink.Click
        Dim link As String = btnLink.Tag.ToString()
        Dim target As Uri = Nothing
        If Uri.TryCreate(link, UriKind.Absolute, target) AndAlso
           (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
            Diagnostics.Process.Start(link)
        End If
        Me.TopMost = False
        Me.Dispose()
    End Sub

End Class
