' Shows reminder items one at a time in a window that does not take focus, placed near the
' bottom-left of the owner's screen. Callers push batches through Enqueue. ShowNext takes the next
' item, skips stored reminders that are out of context or unreadable for the current user, reloads
' the rest, fills the labels and starts hideTimer. When hideTimer ticks, fadeTimer lowers the
' opacity step by step and then moves to the next item; Open, Snooze and Dismiss move on at once,
' and hovering restarts the countdown. _shownCount and _totalCount track the position within the
' current run and reset when the queue empties.
Option Strict On
Option Explicit On

Public Class FrmSilaReminderToast

    ''' <summary>
    ''' Extended window style bits ORed into CreateParams so the toast never activates and is
    ''' created as a tool window.
    ''' </summary>
    Private Const WsExNoActivate As Integer = &H8000000
    Private Const WsExToolWindow As Integer = &H80
    Public Const SnoozeMinutes As Integer = 10
    ''' <summary>
    ''' Sizes are in 96-DPI units; GetBounds scales them to the real DPI.
    ''' </summary>
    Private Const LogicalWidth As Integer = 380
    Private Const LogicalHeight As Integer = 168
    Private Const LogicalMargin As Integer = 12

    ''' <summary>
    ''' Holds waiting items only; the item on screen sits in _current, not in the queue.
    ''' </summary>
    Private ReadOnly _queue As New Queue(Of VelratoReminderItem)
    Private _current As VelratoReminderItem
    Private _ownerForm As Form
    ''' <summary>
    ''' _shownCount is the position of the displayed item and _totalCount counts items enqueued
    ''' since the queue last emptied; ShowNext resets both to zero when nothing is left.
    ''' </summary>
    Private _shownCount As Integer
    Private _totalCount As Integer
    Public Property ConnectionString As String = ""

    Public Event OpenRequested(item As VelratoReminderItem)

    Public Sub New()
        InitializeComponent()
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        ApplyTheme()
    End Sub

    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp = MyBase.CreateParams
            cp.ExStyle = cp.ExStyle Or WsExNoActivate Or WsExToolWindow
            Return cp
        End Get
    End Property

    Public ReadOnly Property Pending As Integer
        Get
            ' The displayed item plus the waiting ones, so two queued items with one showing gives
            ' 3.
            Return _queue.Count + If(_current IsNot Nothing, 1, 0)
        End Get
    End Property

    Public Sub Enqueue(owner As Form, items As IEnumerable(Of VelratoReminderItem))
        If IsDisposed OrElse items Is Nothing Then Return
        ' Each call replaces the owner used to pick the screen and for Show(owner); Nothing items
        ' are skipped and not counted.
        _ownerForm = owner
        For Each item In items
            If item Is Nothing Then Continue For
            _queue.Enqueue(item)
            _totalCount += 1
        Next
        ' Display only starts when idle; otherwise new items wait behind the current one and only
        ' the total in lblDetails grows.
        If _current Is Nothing Then ShowNext()
    End Sub

    Private Sub ShowNext()
        ' Stops both timers and restores full opacity so a half-faded previous item does not carry
        ' over.
        hideTimer.Stop()
        fadeTimer.Stop()
        Opacity = 1
        If _queue.Count = 0 Then
            _current = Nothing
            _shownCount = 0
            _totalCount = 0
            Hide()
            Return
        End If

        _current = _queue.Dequeue()
        ' Items with ReminderID > 0 are stored reminders, and any whose context is no longer
        ' current or that the user cannot read are dropped; items with ID 0 or less are shown as
        ' given.
        Do While _current.ReminderID > 0 _
            AndAlso (Not SilaReminderService.IsCurrentContext(ConnectionString, _current.ContextKey) _
                OrElse Not SilaReminderService.CanReadPersonal(ConnectionString, _current.ReminderID, VelratoWorkspaceAuthorizationService.CurrentUserNumber()))
            If _queue.Count = 0 Then
                _current = Nothing
                _shownCount = 0
                _totalCount = 0
                Hide()
                Return
            End If
            _current = _queue.Dequeue()
        Loop

        If _current.ReminderID > 0 Then
            Try
                ' Replaces the item with a fresh copy from the store; if the read throws, the
                ' recursive call drops this item and moves on.
                _current = SilaReminderService.ReadPersonalItem(ConnectionString, _current.ReminderID)
            Catch
                ShowNext()
                Return
            End Try
        End If

        _shownCount += 1
        ' Overdue items get a prefix before the caption for their kind.
        lblTitle.Text = If(_current.Overdue, "فات موعده — ", "") & KindCaption(_current.SourceKind)
        lblMessage.Text = If(String.IsNullOrWhiteSpace(_current.AlertText), _current.Title, _current.Title & " — " & _current.AlertText.Trim())
        lblMessage.ToolTip = lblMessage.Text
        ' Events today show only the time, others the full date; the invariant culture keeps the
        ' digits and format fixed.
        lblTime.Text = _current.EventAt.ToString(If(_current.EventAt.Date = Date.Today, "HH:mm", "yyyy-MM-dd HH:mm"), Globalization.CultureInfo.InvariantCulture)
        lblTime.ToolTip = "الموعد: " & _current.EventAt.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture)
        ' For the third of five items this reads "3 من 5"; a run of one shows "تذكير واحد".
        lblDetails.Text = If(_totalCount > 1, _shownCount.ToString(Globalization.CultureInfo.InvariantCulture) & " من " & _totalCount.ToString(Globalization.CultureInfo.InvariantCulture), "تذكير واحد")
        ' Open is enabled only when the item has an ActionType.
        btnOpen.Enabled = Not String.IsNullOrWhiteSpace(_current.ActionType)

        Dim targetScreen = If(_ownerForm Is Nothing OrElse _ownerForm.IsDisposed, Screen.PrimaryScreen, Screen.FromControl(_ownerForm))
        Bounds = GetBounds(targetScreen.WorkingArea, DeviceDpiOf(Me))
        ' A toast that is already visible just gets new content and bounds and is not shown again.
        If Not Visible Then
            If _ownerForm Is Nothing OrElse _ownerForm.IsDisposed Then
                Show()
            Else
                Show(_ownerForm)
            End If
        End If
        hideTimer.Start()
    End Sub

    ''' <summary>
    ''' Scales the logical size by dpi/96 (never below 1.0), caps it to the working area minus
    ''' margins, and lifts the box above a bottom band of 128 scaled units plus the margin. At dpi
    ''' 144 the scale is 1.5, the margin 18 and the size 570x252; with a 1920x1040 area at 0,0, top
    ''' = max(18, 1040-18-252-210) = 560, which gives (18, 560, 570, 252).
    ''' </summary>
    Public Shared Function GetBounds(workingArea As Rectangle, dpi As Integer) As Rectangle
        Dim scale As Double = Math.Max(96, dpi) / 96.0R
        Dim margin As Integer = CInt(Math.Ceiling(LogicalMargin * scale))
        Dim width As Integer = Math.Min(CInt(Math.Ceiling(LogicalWidth * scale)), Math.Max(1, workingArea.Width - margin * 2))
        Dim height As Integer = Math.Min(CInt(Math.Ceiling(LogicalHeight * scale)), Math.Max(1, workingArea.Height - margin * 2))
        Dim bottomSafeArea As Integer = CInt(Math.Ceiling(128 * scale)) + margin
        Dim top As Integer = Math.Max(workingArea.Top + margin, workingArea.Bottom - margin - height - bottomSafeArea)
        Return New Rectangle(workingArea.Left + margin, top, width, height)
    End Function

    Public Shared Function KindCaption(kind As String) As String
        Select Case If(kind, "")
            Case "CalendarDelivery" : Return "موعد في التقويم"
            Case "CrmActivity", "CrmCase" : Return "متابعة عميل"
            Case "CrmAssigned" : Return "تكليف جديد"
            Case "CrmDealStale" : Return "فرصة تحتاج خطوة"
            Case "OperationSchedule" : Return "جدول العمليات"
            Case "StoreOrder" : Return "طلب متجر جديد"
            ' Nothing and unrecognized kinds fall back to the document-reminder caption.
            Case Else : Return "تذكير مستند"
        End Select
    End Function

    Private Sub OpenClick(sender As Object, e As EventArgs) Handles btnOpen.Click
        Dim item = _current
        If item IsNot Nothing Then
            ' Handlers receive the captured item, and the toast then advances whatever they do.
            RaiseEvent OpenRequested(item)
            ShowNext()
        End If
    End Sub

    Private Sub SnoozeClick(sender As Object, e As EventArgs) Handles btnSnooze.Click
        Dim item = _current
        ' Only stored reminders still in the current context are snoozed; other items just
        ' advance.
        If item IsNot Nothing AndAlso item.ReminderID > 0 _
            AndAlso SilaReminderService.IsCurrentContext(ConnectionString, item.ContextKey) Then
            SilaReminderService.Snooze(ConnectionString, item, SnoozeMinutes)
        End If
        ShowNext()
    End Sub

    Private Sub DismissClick(sender As Object, e As EventArgs) Handles btnClose.Click
        ShowNext()
    End Sub

    Private Sub StartFade(sender As Object, e As EventArgs) Handles hideTimer.Tick
        hideTimer.Stop()
        fadeTimer.Start()
    End Sub

    Private Sub FadeStep(sender As Object, e As EventArgs) Handles fadeTimer.Tick
        ' Each tick takes 0.12 off the opacity (1, 0.88, ..., 0.16); the eighth tick would give
        ' 0.04, so the toast advances instead.
        Dim [next] = Opacity - 0.12
        If [next] > 0.05 Then
            Opacity = [next]
        Else
            fadeTimer.Stop()
            ShowNext()
        End If
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        MyBase.OnMouseEnter(e)
        PauseHide()
    End Sub

    Private Sub PauseHide()
        ' A hidden toast ignores hovering; otherwise the fade is cancelled and the full display
        ' interval starts again.
        If Not Visible Then Return
        fadeTimer.Stop()
        Opacity = 1
        hideTimer.Stop()
        hideTimer.Start()
    End Sub

    ''' <summary>
    ''' Hovering over these child controls raises their own MouseEnter rather than the form's, so
    ''' they are routed to PauseHide too.
    ''' </summary>
    Private Sub ChildMouseEnter(sender As Object, e As EventArgs) Handles cardPanel.MouseEnter, lblTitle.MouseEnter, lblMessage.MouseEnter, btnOpen.MouseEnter, btnSnooze.MouseEnter
        PauseHide()
    End Sub

    Private Sub ThemeChanged(sender As Object, e As EventArgs)
        ' The shared look-and-feel event can reach a form that is disposed or disposing, so the
        ' theme is reapplied only to a live form.
        If Not IsDisposed AndAlso Not Disposing Then ApplyTheme()
    End Sub

    Private Sub ApplyTheme()
        If IsDisposed OrElse Disposing Then Return
        ' Every background takes the theme control color; the title and time use accent text and
        ' the details use muted text computed against that color.
        Dim bg = VelratoWorkspaceThemeHelper.ControlColor
        Dim fg = VelratoWorkspaceThemeHelper.GetTextColor(bg)
        cardPanel.Appearance.BackColor = bg
        cardPanel.Appearance.Options.UseBackColor = True
        pnlText.Appearance.BackColor = bg
        pnlText.Appearance.Options.UseBackColor = True
        toastLayout.BackColor = bg
        textLayout.BackColor = bg
        detailsLayout.BackColor = bg
        Commands.BackColor = bg
        picNotificationIcon.Properties.Appearance.BackColor = bg
        picNotificationIcon.Properties.Appearance.Options.UseBackColor = True
        lblTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(bg, VelratoWorkspaceThemeHelper.PrimaryColor)
        lblTitle.Appearance.Options.UseForeColor = True
        lblMessage.Appearance.ForeColor = fg
        lblMessage.Appearance.Options.UseForeColor = True
        lblTime.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(bg, VelratoWorkspaceThemeHelper.PrimaryColor)
        lblTime.Appearance.Options.UseForeColor = True
        lblDetails.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(bg)
        lblDetails.Appearance.Options.UseForeColor = True
    End Sub

End Class
