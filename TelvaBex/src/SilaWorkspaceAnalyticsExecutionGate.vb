' Runs workspace analytics loads through SilaWorkspaceActiveLoadScheduler.RunLatestAsync and can
' short-circuit them through SilaWorkspaceAnalyticsSnapshotCache. The typed overload first looks
' up the cache key and returns an already completed task on a hit. On a miss it awaits the
' scheduler and stores the result under the same key. The untyped overload never touches the
' cache.
Imports System.Threading

Public NotInheritable Class SilaWorkspaceAnalyticsExecutionGate

    Private Sub New()
    End Sub

    Public Shared Function RunAsync(Of TResult)(moduleKey As String, operation As Func(Of CancellationToken, Task(Of TResult)), cancellationToken As CancellationToken, Optional cacheKey As String = Nothing, Optional bypassCache As Boolean = False, Optional requestLane As String = "default") As Task(Of TResult)

        cancellationToken.ThrowIfCancellationRequested()
        ' A blank cache key or bypassCache skips both this lookup and the store in
        ' RunAndCacheAsync, so a bypassed run leaves any existing entry untouched.
        If Not bypassCache AndAlso Not String.IsNullOrWhiteSpace(cacheKey) Then
            Dim cached As TResult = Nothing
            If SilaWorkspaceAnalyticsSnapshotCache.TryGet(cacheKey, cached) Then
                Return Task.FromResult(Of TResult)(cached)
            End If
        End If

        Return RunAndCacheAsync(moduleKey, operation, cancellationToken, cacheKey, bypassCache, requestLane)
    End Function

    Public Shared Function RunAsync(moduleKey As String, operation As Func(Of CancellationToken, Task), cancellationToken As CancellationToken, Optional requestLane As String = "default") As Task

        Return SilaWorkspaceActiveLoadScheduler.RunLatestAsync(moduleKey, operation, cancellationToken, requestLane)
    End Function

    Private Shared Async Function RunAndCacheAsync(Of TResult)(moduleKey As String, operation As Func(Of CancellationToken, Task(Of TResult)), cancellationToken As CancellationToken, cacheKey As String, bypassCache As Boolean, requestLane As String) As Task(Of TResult)

        Dim result = Await SilaWorkspaceActiveLoadScheduler.RunLatestAsync(
            moduleKey,
            operation,
            cancellationToken,
            requestLane).ConfigureAwait(False)
        ' Checked again after the await, so a result whose token was cancelled during the run is
        ' neither cached nor returned.
        cancellationToken.ThrowIfCancellationRequested()
        If Not bypassCache AndAlso Not String.IsNullOrWhiteSpace(cacheKey) Then
            SilaWorkspaceAnalyticsSnapshotCache.Set(cacheKey, result)
        End If

        Return result
    End Function

End Class
