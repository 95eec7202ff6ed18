' Loads the receipts workspace dashboard in two stages, analytics first and then a paged movement
' list, each for a context built from the active document type and page 1. Version counters
' discard stale results: a newer refresh skips the movement stage of an older one, and a newer
' analytics load makes an older one return Nothing. A changed date selection or a disposing form
' also drops results. The Auto methods build payloads without binding them, while the Refresh
' methods bind results into the dashboard.
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Partial Public Class FrmWorkspaceReceipts
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Data Loading"

    Private Async Function RunAutoMovementStageAsync(token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        ' Cancellation is checked first, so a cancelled token throws rather than reporting
        ' Suppressed.
        If Not Me.CanContinueIdleAutoLoad() Then
            Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        End If

        Return Await Me._autoReveal.RevealStageAsync(token)
    End Function

    Private Async Function PrepareAutoAnalyticsAsync(token As CancellationToken) As Task(Of AutoAnalyticsPayload)
        Dim context = Me.CreateDashboardContext(Me._activeDocumentType, 1)
        Dim snapshot = Await Me.PrepareAnalyticsAsync(context, token)
        ' Nothing means the analytics load was skipped, cancelled, failed or superseded, so no
        ' payload is built.
        If snapshot Is Nothing Then
            Return Nothing
        End If

        Return New AutoAnalyticsPayload With {
            .Snapshot = snapshot,
            .Context = context
        }
    End Function

    Private Async Function PrepareAutoMovementAsync(token As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Return Await Me.PrepareMovementAsync(Me.CreateDashboardContext(Me._activeDocumentType, 1), token)
    End Function

    Private Async Function RefreshDashboardAsync() As Task
        If Not Me._canViewDashboard OrElse Me._activeDocumentType = 0 OrElse Me.IsDisposed OrElse Me.Disposing OrElse Not Me.IndicatorsViewReady() Then
            Return
        End If

        ' Each refresh takes a new version; if IsRefreshCurrent rejects it after analytics finish,
        ' the movement stage is not loaded.
        Dim version = Interlocked.Increment(Me._refreshVersion)
        Dim context = Me.CreateDashboardContext(Me._activeDocumentType, 1)
        Await Me.RefreshAnalyticsAsync(context)
        If Not Me.IsRefreshCurrent(version) Then
            Return
        End If

        Await Me.RefreshMovementAsync(context)
    End Function

    Private Async Function RefreshAnalyticsAsync(context As SilaWorkspaceDashboardContext) As Task
        ' No external token is passed, so only the load's own linked token source can cancel it.
        Dim snapshot = Await Me.PrepareAnalyticsAsync(context, CancellationToken.None)
        If snapshot Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing OrElse Me.dashboard Is Nothing Then
            Return
        End If

        If Not Me.MatchesCurrentDateSelection(context) Then
            Return
        End If

        Me.dashboard.BindAnalytics(snapshot, Me.GetDocumentCaption(context.DocumentType))
    End Function

    Private Async Function PrepareAnalyticsAsync(context As SilaWorkspaceDashboardContext, externalToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
        If Not Me._canViewDashboard OrElse Me.dashboard Is Nothing Then
            Return Nothing
        End If

        ' Cancels the earlier analytics load held in this field before replacing its token source.
        CancelAndDispose(Me._analyticsCancellation)
        Me._analyticsCancellation = Me.CreateLinkedLoadTokenSource(externalToken)
        Dim token = Me._analyticsCancellation.Token
        Dim version = Interlocked.Increment(Me._analyticsVersion)
        Me.BeginLoading()
        Try
            Me.dashboard.ClearError()
            ' The gate is keyed by the scheduler module key, and its cache key combines that key,
            ' the "analytics" label and the context.
            Dim snapshot = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(
                Me.SchedulerModuleKey,
                Async Function(tokenValue As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
                    Return Await Me._dashboardProvider.LoadAnalyticsAsync(context, tokenValue).ConfigureAwait(True)
                End Function,
                token,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(Me.SchedulerModuleKey, "analytics", context),
                False,
                "analytics")
            ' Re-checked after the await: if call A took version 4 and call B then took 5, A sees
            ' 4 ≠ 5 and returns Nothing.
            If token.IsCancellationRequested OrElse version <> Me._analyticsVersion OrElse Me.IsDisposed OrElse Me.Disposing OrElse Not Me.MatchesCurrentDateSelection(context) Then
                Return Nothing
            End If

            Return snapshot
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            ' Errors are shown only for the current, uncancelled load on a live form, so
            ' superseded loads fail silently.
            If Not token.IsCancellationRequested AndAlso version = Me._analyticsVersion AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
                Me.ShowLoadError(ex)
            End If

            Return Nothing
        Finally
            ' Runs on every path, including cancellation, balancing the BeginLoading call above.
            Me.EndLoading()
        End Try
    End Function

    Private Async Function RefreshMovementAsync(context As SilaWorkspaceDashboardContext) As Task
        Dim page = Await Me.PrepareMovementAsync(context, CancellationToken.None)
        If page Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing OrElse Me.dashboard Is Nothing OrElse Not Me.MatchesCurrentDateSelection(context) Then
            Return
        End If

        ' A page past the end, such as page 5 of 3, is reloaded as the last page (3) and that page
        ' is bound instead.
        If page.PageIndex > page.TotalPages Then
            Await Me.RefreshMovementAsync(context.CopyForPage(page.TotalPages))
            Return
        End If

        Me.dashboard.BindMovement(page, Me.GetDocumentCaption(context.DocumentType))
    End Function

#End Region

End Class
