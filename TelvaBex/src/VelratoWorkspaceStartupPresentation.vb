' Covers a control with a DevExpress overlay showing a centred right-to-left caption while the
' workspace is prepared. The constructor hooks Disposed, HandleDestroyed and VisibleChanged, so
' losing the control, its handle or its visibility runs Dispose. Dispose cancels the shared token,
' unhooks the events and closes the overlay. CompleteAsync is the normal end: it waits for home
' preparation up to a time limit, runs the settle callback if the run is still current, and then
' disposes.
Imports System.Threading
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraSplashScreen

Public NotInheritable Class VelratoWorkspaceStartupPresentation
    Implements IDisposable

    ''' <summary>
    ''' Upper bound on how long CompleteAsync waits for home preparation before settling anyway.
    ''' </summary>
    Private Const HomePreparationTimeoutMilliseconds As Integer = 5000
    Private ReadOnly _owner As Control
    Private ReadOnly _cancellation As New CancellationTokenSource()
    ''' <summary>
    ''' Taken once at construction; Dispose cancels its source, which CompleteAsync observes through
    ''' this token.
    ''' </summary>
    Private ReadOnly _token As CancellationToken
    Private _overlay As IOverlaySplashScreenHandle
    Private _disposed As Boolean

    Public Sub New(owner As Control)
        If owner Is Nothing Then Throw New ArgumentNullException(NameOf(owner))
        _owner = owner
        _token = _cancellation.Token
        ' Handlers are attached before the visibility check, so even an owner that gets no overlay
        ' still triggers Dispose when it is disposed, loses its handle or hides.
        AddHandler owner.Disposed, AddressOf OwnerUnavailable
        AddHandler owner.HandleDestroyed, AddressOf OwnerUnavailable
        AddHandler owner.VisibleChanged, AddressOf OwnerVisibilityChanged
        ' A disposed, handle-less or hidden owner gets no overlay; the instance still works, and
        ' Dispose has nothing to close.
        If owner.IsDisposed OrElse Not owner.IsHandleCreated OrElse Not owner.Visible Then Return
        Try
            Dim painter = New CenteredStartupTextPainter With {.Color = VelratoWorkspaceThemeHelper.ControlTextColor}
            Dim options As New OverlayWindowOptions With {
                .BackColor = VelratoWorkspaceThemeHelper.ControlColor,
                .ForeColor = VelratoWorkspaceThemeHelper.PrimaryColor,
                .Opacity = 1R,
                .FadeIn = False,
                .FadeOut = False,
                .StartupDelay = 0,
                .DisableInput = True,
                .TrackOwnerBounds = True,
                .UseDirectX = False,
                .ImageSize = New Size(48, 48),
                .CustomPainter = painter
            }
            _overlay = SplashScreenManager.ShowOverlayForm(owner, options)
        Catch ex As Exception
            ' A failure to show the cover is logged by exception type only, and startup continues
            ' without it.
            Trace.WriteLine("Workspace startup cover unavailable: " & ex.GetType().Name)
        End Try
    End Sub

    Friend ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposed
        End Get
    End Property

    Private Sub OwnerUnavailable(sender As Object, e As EventArgs)
        Dispose()
    End Sub

    Private Sub OwnerVisibilityChanged(sender As Object, e As EventArgs)
        ' VisibleChanged fires both ways; only becoming hidden ends the presentation.
        If Not _owner.Visible Then Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The guard makes Dispose idempotent, since it is reached from the event handlers and from
        ' CompleteAsync's Finally.
        If _disposed Then Return
        _disposed = True
        ' Cancel comes before Dispose, so a pending delay in CompleteAsync ends and the settle
        ' step is skipped.
        _cancellation.Cancel()
        _cancellation.Dispose()
        RemoveHandler _owner.Disposed, AddressOf OwnerUnavailable
        RemoveHandler _owner.HandleDestroyed, AddressOf OwnerUnavailable
        RemoveHandler _owner.VisibleChanged, AddressOf OwnerVisibilityChanged
        ' The field is cleared before the close call, so the instance keeps no reference to a
        ' closed overlay.
        Dim overlay = _overlay
        _overlay = Nothing
        If overlay IsNot Nothing Then
            Try
                SplashScreenManager.CloseOverlayForm(overlay)
            Catch ex As Exception
                Trace.WriteLine("Workspace startup cover close: " & ex.GetType().Name)
            End Try
        End If
    End Sub

    Private NotInheritable Class CenteredStartupTextPainter
        Inherits OverlayTextPainter
        Public Sub New()
            MyBase.New("جاري تجهيز مساحة العمل...")
        End Sub
        Protected Overrides Function CalcTextBounds(drawArgs As OverlayLayeredWindowObjectInfoArgs) As Rectangle
            Dim size = MyBase.CalcTextSize(drawArgs)
            ' Width is capped at the bounds minus 32 px, with a minimum of 1. Example: bounds 400
            ' wide and text 500 wide give width 368, a left edge at Bounds.Left+16, and a top 16
            ' px below the image.
            Dim width = Math.Min(size.Width, Math.Max(1, drawArgs.Bounds.Width - 32))
            Return New Rectangle(drawArgs.Bounds.Left + (drawArgs.Bounds.Width - width) \ 2, drawArgs.ImageBounds.Bottom + 16, width, size.Height)
        End Function
        Protected Overrides Sub DrawText(cache As GraphicsCache)
            Using format As New StringFormat()
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Near
                format.FormatFlags = StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap
                ' Drawn from the horizontal centre of Bounds, so Center alignment spreads the
                ' single unwrapped line evenly about that point.
                cache.DrawString(Text, GetFont(), cache.GetSolidBrush(Color), New PointF(Bounds.Left + Bounds.Width / 2.0F, Bounds.Top), format)
            End Using
        End Sub
    End Class

    Public Async Function CompleteAsync(homePreparation As Task, settlePresentation As Func(Of CancellationToken, Task), isCurrent As Func(Of Boolean)) As Task
        Try
            If homePreparation IsNot Nothing AndAlso Not _token.IsCancellationRequested Then
                Dim delay = Task.Delay(HomePreparationTimeoutMilliseconds, _token)
                ' WhenAny does not throw on cancellation. If the owner goes away, the cancelled
                ' delay wins and the check below skips settling. If preparation finishes at 1200
                ' ms, it is awaited and its exception propagates. If it is still running at 5000
                ' ms, it is left unawaited.
                Dim completed = Await Task.WhenAny(homePreparation, delay)
                If completed Is homePreparation Then Await homePreparation
            End If
            ' isCurrent lets the caller drop a stale run; settle receives the token so it can stop
            ' if the owner goes away.
            If Not _token.IsCancellationRequested AndAlso isCurrent.Invoke() Then Await settlePresentation(_token)
        Catch ex As OperationCanceledException
        Finally
            ' Runs after success, cancellation or error, so the overlay is closed on every path.
            Dispose()
        End Try
    End Function

End Class
