' Runs a two-stage reveal. PrepareStageAsync awaits the analytics delegate and keeps a non-null
' result. RevealStageAsync then awaits the movement delegate and passes both objects to
' CommitReveal. The kept analytics are the only state the stages share, so PrepareStageAsync must
' finish first; otherwise the reveal stage returns Suppressed without calling the movement
' delegate. In the reveal stage, a missing delegate, a Nothing result or cancellation all yield
' Suppressed. The prepare stage instead lets cancellation and delegate exceptions reach the
' caller.
Imports System.Threading

''' <summary>
''' يتحكم بتسلسل إظهار صفحة هندسية: تحضير تحليلات خفيف ثم Movement كامل في مرور آمن.
''' </summary>
Public NotInheritable Class SilaWorkspaceAutoRevealSequence(Of TAnalytics As Class, TMovement As Class)
    Public Property PrepareAnalyticsAsync As Func(Of CancellationToken, Task(Of TAnalytics))
    Public Property PrepareMovementAsync As Func(Of CancellationToken, Task(Of TMovement))
    Public Property CanCommit As Func(Of TAnalytics, Boolean)
    Public Property CommitReveal As Action(Of TAnalytics, TMovement)

    Public ReadOnly Property RevealCount As Integer
        Get
            Return _revealCount
        End Get
    End Property

    Public ReadOnly Property HasPendingAnalytics As Boolean
        Get
            Return _pendingAnalytics IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Drops the kept analytics so a later RevealStageAsync returns Suppressed; RevealCount is left
    ''' as it is.
    ''' </summary>
    Public Sub Abandon()
        _pendingAnalytics = Nothing
    End Sub

    Public Async Function PrepareStageAsync(cancellationToken As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        cancellationToken.ThrowIfCancellationRequested()
        If PrepareAnalyticsAsync Is Nothing Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed

        Dim analytics = Await PrepareAnalyticsAsync.Invoke(cancellationToken)
        If analytics Is Nothing Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        _pendingAnalytics = analytics
        Return SilaWorkspaceIdleAutoLoadStageResult.Committed
    End Function

    Public Async Function RevealStageAsync(cancellationToken As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        Try
            If cancellationToken.IsCancellationRequested Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
            Dim analytics = _pendingAnalytics
            If analytics Is Nothing Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
            If PrepareMovementAsync Is Nothing Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed

            Dim movement = Await PrepareMovementAsync.Invoke(cancellationToken)
            If movement Is Nothing Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
            If cancellationToken.IsCancellationRequested Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
            ' CanCommit checks the analytics again after the movement await, so a page state that
            ' changed during the wait can still block the commit; when CanCommit is Nothing the
            ' commit goes ahead.
            If CanCommit IsNot Nothing AndAlso Not CanCommit.Invoke(analytics) Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
            If CommitReveal Is Nothing Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed

            CommitReveal.Invoke(analytics, movement)
            ' Counts only reveals where CommitReveal returned without throwing.
            _revealCount += 1
            Return SilaWorkspaceIdleAutoLoadStageResult.Committed
        Catch ex As OperationCanceledException
            Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Finally
            ' Runs on every exit, including when CommitReveal or the movement delegate throws
            ' something other than OperationCanceledException, which still reaches the caller
            ' after this clear; so one preparation feeds at most one reveal attempt.
            _pendingAnalytics = Nothing
        End Try
    End Function

    Private _pendingAnalytics As TAnalytics
    Private _revealCount As Integer
End Class
