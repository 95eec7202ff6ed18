' Shows one scheduled religious event as a small notification form that appears without taking
' focus, then fades out and hides itself. ShowEvent fills the labels, stops any running countdown
' or fade, places the form on the owner's screen through the layout policy, shows it if hidden and
' starts hideTimer. hideTimer's tick passes control to fadeTimer, which lowers opacity until the
' form hides; the close button skips straight to hiding. Colours are applied at construction and
' again whenever the shared DevExpress style changes.
Imports System.Globalization
Imports DevExpress.LookAndFeel

Public Class FrmVelratoReligiousToast

    Private Const WsExNoActivate As Integer = &H8000000
    Private Const WsExToolWindow As Integer = &H80

    Public Sub New()
        InitializeComponent()

        ' Subscribing to the shared default look-and-feel lets a toast that is already open
        ' recolour itself when the application theme switches.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        ApplyTheme()
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim parameters = MyBase.CreateParams
            ' OR-ing keeps the base styles: no-activate leaves focus in the user's current window,
            ' and tool-window keeps the toast off the taskbar.
            parameters.ExStyle = parameters.ExStyle Or WsExNoActivate Or WsExToolWindow
            Return parameters
        End Get
    End Property

    Public Sub ShowEvent(owner As Form, scheduledEvent As SilaReligiousScheduledEvent, Optional cityName As String = Nothing)
        ' A missing event or blank Arabic title makes the call a no-op, leaving any toast already
        ' on screen unchanged.
        If IsDisposed OrElse Disposing OrElse scheduledEvent Is Nothing OrElse String.IsNullOrWhiteSpace(scheduledEvent.TitleAr) Then
            Return
        End If

        ' The type is compared case-insensitively; any type other than "prayer", including
        ' Nothing, gets the general reminder heading.
        lblTitle.Text = If(String.Equals(scheduledEvent.EventType, "prayer", StringComparison.OrdinalIgnoreCase), "مواقيت الصلاة", "تذكير ديني")
        lblMessage.Text = scheduledEvent.TitleAr.Trim()
        lblMessage.ToolTip = lblMessage.Text

        ' The time is shown in 12-hour form without AM/PM, so 17:05 appears as "5:05".
        lblTime.Text = scheduledEvent.OccursAt.ToString("h:mm", CultureInfo.InvariantCulture)
        lblTime.ToolTip = "الموعد: " & lblTime.Text
        lblDetails.Text = If(String.IsNullOrWhiteSpace(cityName), scheduledEvent.OccursAt.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), cityName.Trim())
        lblDetails.ToolTip = lblDetails.Text

        ' Calling this during a countdown or fade restarts it at full opacity, so a new event
        ' replaces the old one in place.
        hideTimer.Stop()
        fadeTimer.Stop()
        Opacity = 1.0
        Dim targetScreen As Screen = If(owner Is Nothing OrElse owner.IsDisposed, Screen.PrimaryScreen, Screen.FromControl(owner))
        Bounds = SilaReligiousToastLayoutPolicy.GetBounds(targetScreen.WorkingArea, DeviceDpiOf(Me))

        ' An already visible toast is only refilled and repositioned, not shown again.
        If Not Visible Then
            If owner Is Nothing OrElse owner.IsDisposed Then
                Show()
            Else
                Show(owner)
            End If
        End If

        hideTimer.Start()
    End Sub

    Private Sub HideToast(sender As Object, e As EventArgs) Handles btnClose.Click
        hideTimer.Stop()
        fadeTimer.Stop()
        Opacity = 1.0
        Hide()
    End Sub

    Private Sub StartFade(sender As Object, e As EventArgs) Handles hideTimer.Tick
        hideTimer.Stop()
        fadeTimer.Start()
    End Sub

    Private Sub FadeStep(sender As Object, e As EventArgs) Handles fadeTimer.Tick
        ' Each tick subtracts 0.12: from 1.0 that gives 0.88 down to 0.16 over seven ticks; the
        ' eighth would give 0.04, which is not above 0.05, so the form hides.
        Dim nextOpacity = Opacity - 0.12
        If nextOpacity > 0.05 Then
            Opacity = nextOpacity
            Return
        End If

        fadeTimer.Stop()
        ' Opacity is reset before hiding so the next ShowEvent starts opaque.
        Opacity = 1.0
        Hide()
    End Sub

    Private Sub ThemeChanged(sender As Object, e As EventArgs)
        If Not IsDisposed AndAlso Not Disposing Then
            ApplyTheme()
        End If
    End Sub

    Private Sub ApplyTheme()
        If IsDisposed OrElse Disposing Then Return

        Dim themeBackColor = VelratoWorkspaceThemeHelper.ControlColor
        Dim textColor = VelratoWorkspaceThemeHelper.GetTextColor(themeBackColor)

        cardPanel.Appearance.BackColor = themeBackColor
        cardPanel.Appearance.Options.UseBackColor = True
        pnlText.Appearance.BackColor = themeBackColor
        pnlText.Appearance.Options.UseBackColor = True
        toastLayout.BackColor = themeBackColor
        textLayout.BackColor = themeBackColor
        detailsLayout.BackColor = themeBackColor
        picNotificationIcon.Properties.Appearance.BackColor = themeBackColor
        picNotificationIcon.Properties.Appearance.Options.UseBackColor = True

        ' The title and time share the accent colour, while the details line is muted.
        lblTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(themeBackColor, VelratoWorkspaceThemeHelper.PrimaryColor)
        lblTitle.Appearance.Options.UseForeColor = True
        lblMessage.Appearance.ForeColor = textColor
        lblMessage.Appearance.Options.UseForeColor = True
        lblTime.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(themeBackColor, VelratoWorkspaceThemeHelper.PrimaryColor)
        lblTime.Appearance.Options.UseForeColor = True
        lblDetails.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(themeBackColor)
        lblDetails.Appearance.Options.UseForeColor = True
    End Sub
End Class
