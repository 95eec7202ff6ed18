' Lets async loads run only while their module is the active one, and only the newest request for
' each module-and-lane pair may finish. Shared state sits in static fields under one lock: the
' active module key and a dictionary from "module::lane" keys to the newest request's linked
' cancellation source. RunLatestAsync registers a request, replacing and canceling any earlier one
' for the same key. It checks that the request is still current before and after the operation,
' then deregisters it in Finally. ActivateModule, CancelModule and CancelAll change the active
' module and gather sources under the lock, then cancel them after releasing it.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Linq
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class SilaWorkspaceActiveLoadScheduler
    Private Shared ReadOnly SyncRoot As New Object()
    ''' <summary>
    ''' Holds one entry per module-and-lane key, always the newest request. The case-insensitive
    ''' comparer matches the OrdinalIgnoreCase checks used on module keys elsewhere.
    ''' </summary>
    Private Shared ReadOnly Requests As New Dictionary(Of String, ScheduledRequest)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Empty means no module is active. NormalizeKey never returns an empty string, so every
    ''' RunLatestAsync call is canceled until ActivateModule has been called.
    ''' </summary>
    Private Shared _activeModuleKey As String = String.Empty

    Private Sub New()
    End Sub

    Public Shared Sub ActivateModule(moduleKey As String)
        Dim normalizedModuleKey = NormalizeKey(moduleKey)
        Dim canceledCancellations As New List(Of CancellationTokenSource)()
        Dim stateChanged As Boolean
        SyncLock SyncRoot
            ' Re-activating the current module returns early, with no cancellation and no trace.
            If String.Equals(_activeModuleKey, normalizedModuleKey, StringComparison.OrdinalIgnoreCase) Then
                Return
            End If

            _activeModuleKey = normalizedModuleKey
            stateChanged = True

            ' Cancel stale module work, but leave requests for the newly selected module untouched.
            For Each pair In Requests
                If Not String.Equals(pair.Value.ModuleKey, normalizedModuleKey, StringComparison.OrdinalIgnoreCase) Then
                    canceledCancellations.Add(pair.Value.Cancellation)
                End If
            Next

            ' The keys are copied to an array first because removing entries from a Dictionary
            ' while enumerating it would throw.
            Dim removedKeys = (From pair In Requests
                               Where Not String.Equals(pair.Value.ModuleKey, normalizedModuleKey, StringComparison.OrdinalIgnoreCase)
                               Select pair.Key).ToArray()
            For Each key In removedKeys
                Requests.Remove(key)
            Next
        End SyncLock

        ' Canceling after the lock is released keeps callbacks registered on these tokens from
        ' running while the lock is held.
        CancelOnly(canceledCancellations)

        If stateChanged Then
            ' The count is the number of canceled requests across all other modules, not the
            ' number of modules.
            SilaWorkspacePerformanceTrace.Write("module.activate", normalizedModuleKey, "canceledModules=" & canceledCancellations.Count.ToString())
        End If
    End Sub

    Public Shared Function IsActiveModule(moduleKey As String) As Boolean
        Dim normalizedModuleKey = NormalizeKey(moduleKey)
        SyncLock SyncRoot
            Return String.Equals(_activeModuleKey, normalizedModuleKey, StringComparison.OrdinalIgnoreCase)
        End SyncLock
    End Function

    Public Shared Sub CancelModule(moduleKey As String)
        Dim normalizedModuleKey = NormalizeKey(moduleKey)
        Dim canceledCancellations As New List(Of CancellationTokenSource)()
        SyncLock SyncRoot
            For Each request In Requests.Values.Where(Function(value) String.Equals(value.ModuleKey, normalizedModuleKey, StringComparison.OrdinalIgnoreCase))
                canceledCancellations.Add(request.Cancellation)
            Next

            Dim removedKeys = (From pair In Requests
                               Where String.Equals(pair.Value.ModuleKey, normalizedModuleKey, StringComparison.OrdinalIgnoreCase)
                               Select pair.Key).ToArray()
            For Each key In removedKeys
                Requests.Remove(key)
            Next

            ' Clearing the active key means later RunLatestAsync calls for any module are canceled
            ' until ActivateModule is called again.
            If String.Equals(_activeModuleKey, normalizedModuleKey, StringComparison.OrdinalIgnoreCase) Then
                _activeModuleKey = String.Empty
            End If
        End SyncLock

        CancelOnly(canceledCancellations)
        SilaWorkspacePerformanceTrace.Write("module.cancel", normalizedModuleKey, "requestCount=" & canceledCancellations.Count.ToString())
    End Sub

    Public Shared Sub CancelAll()
        Dim canceledCancellations As List(Of CancellationTokenSource)
        SyncLock SyncRoot
            ' The sources are snapshotted before Clear so they can still be canceled outside the
            ' lock.
            canceledCancellations = Requests.Values.Select(Function(value) value.Cancellation).ToList()
            Requests.Clear()
            _activeModuleKey = String.Empty
        End SyncLock

        CancelOnly(canceledCancellations)
        SilaWorkspacePerformanceTrace.Write("module.cancel_all", "Workspace", "requests=" & canceledCancellations.Count.ToString())
    End Sub

    ''' <summary>
    ''' Throws if the module is no longer active, or if this request was replaced or removed.
    ''' ReferenceEquals is needed because a newer request under the same key must not let an older
    ''' one pass.
    ''' </summary>
    Private Shared Sub EnsureCurrentRequest(request As ScheduledRequest, cancellation As CancellationTokenSource)
        SyncLock SyncRoot
            Dim current As ScheduledRequest = Nothing
            If Not String.Equals(_activeModuleKey, request.ModuleKey, StringComparison.OrdinalIgnoreCase) OrElse
               Not Requests.TryGetValue(request.RequestKey, current) OrElse
               Not ReferenceEquals(current, request) Then
                Throw New OperationCanceledException(cancellation.Token)
            End If
        End SyncLock
        cancellation.Token.ThrowIfCancellationRequested()
    End Sub

    Private Shared Sub RemoveRequest(request As ScheduledRequest)
        SyncLock SyncRoot
            Dim current As ScheduledRequest = Nothing
            ' Removes the entry only if it is still this request, so a newer request that replaced
            ' it under the same key stays registered.
            If Requests.TryGetValue(request.RequestKey, current) AndAlso ReferenceEquals(current, request) Then
                Requests.Remove(request.RequestKey)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Instances are compared by reference, which lets the scheduler tell a request apart from a
    ''' later one with the same key.
    ''' </summary>
    Private NotInheritable Class ScheduledRequest
        Public Sub New(moduleKey As String, requestKey As String, cancellation As CancellationTokenSource)
            Me.ModuleKey = moduleKey
            Me.RequestKey = requestKey
            Me.Cancellation = cancellation
        End Sub

        Public ReadOnly Property ModuleKey As String
        Public ReadOnly Property RequestKey As String
        Public ReadOnly Property Cancellation As CancellationTokenSource
    End Class

    Private Shared Function NormalizeKey(moduleKey As String) As String
        ' For example, Nothing, "" and "   " all map to "Workspace", while " Grid " becomes
        ' "Grid".
        If String.IsNullOrWhiteSpace(moduleKey) Then Return "Workspace"
        Return moduleKey.Trim()
    End Function

    Private Shared Function NormalizeLane(requestLane As String) As String
        If String.IsNullOrWhiteSpace(requestLane) Then Return "default"
        Return requestLane.Trim()
    End Function

    Private Shared Function BuildRequestKey(moduleKey As String, requestLane As String) As String
        ' For example, "Grid" and "default" give "Grid::default". Lookups ignore case, so
        ' "grid::Default" finds the same entry.
        Return moduleKey & "::" & requestLane
    End Function

    Private Shared Sub CancelOnly(cancellation As CancellationTokenSource)
        If cancellation Is Nothing Then Return
        Try
            cancellation.Cancel()
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Shared Sub CancelOnly(cancellations As IEnumerable(Of CancellationTokenSource))
        If cancellations Is Nothing Then Return
        For Each item In cancellations
            CancelOnly(item)
        Next
    End Sub

    Public Shared Async Function RunLatestAsync(Of TResult)(moduleKey As String,
                                                            operation As Func(Of CancellationToken, Task(Of TResult)),
                                                            cancellationToken As CancellationToken,
                                                            Optional requestLane As String = "default") As Task(Of TResult)
        If operation Is Nothing Then Throw New ArgumentNullException(NameOf(operation))

        Dim normalizedModuleKey = NormalizeKey(moduleKey)
        Dim normalizedLane = NormalizeLane(requestLane)
        Dim requestKey = BuildRequestKey(normalizedModuleKey, normalizedLane)
        ' The linked source lets either the caller's token or scheduler cancellation stop the
        ' operation. This method disposes it in Finally.
        Dim cancellation = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
        Dim request As New ScheduledRequest(normalizedModuleKey, requestKey, cancellation)
        Dim previous As ScheduledRequest = Nothing

        SyncLock SyncRoot
            If Not String.Equals(_activeModuleKey, normalizedModuleKey, StringComparison.OrdinalIgnoreCase) Then
                ' A request for an inactive module is canceled at once and never registered. It
                ' still goes through the Try block, is traced as canceled and rethrown.
                cancellation.Cancel()
            Else
                ' Any earlier request for the same key is captured here, then canceled after the
                ' lock is released.
                Requests.TryGetValue(requestKey, previous)
                Requests(requestKey) = request
            End If
        End SyncLock

        If previous IsNot Nothing Then
            CancelOnly(previous.Cancellation)
        End If
        Dim timer = Stopwatch.StartNew()
        SilaWorkspacePerformanceTrace.Write("load.start", normalizedModuleKey, "lane=" & normalizedLane)

        Try
            cancellation.Token.ThrowIfCancellationRequested()
            ' Checks before starting the work, in case a switch or replacement happened after
            ' registration.
            EnsureCurrentRequest(request, cancellation)
            Dim result As TResult = Await operation(cancellation.Token).ConfigureAwait(False)
            ' Even a successful result is discarded if the module changed or a newer request
            ' replaced this one during the await; the caller then gets OperationCanceledException.
            EnsureCurrentRequest(request, cancellation)
            cancellation.Token.ThrowIfCancellationRequested()
            timer.Stop()
            SilaWorkspacePerformanceTrace.Write("load.complete", normalizedModuleKey, "lane=" & normalizedLane & ";durationMs=" & timer.ElapsedMilliseconds.ToString())
            Return result
        Catch ex As OperationCanceledException
            timer.Stop()
            ' Cancellations are traced separately from failures and rethrown unchanged.
            SilaWorkspacePerformanceTrace.Write("load.canceled", normalizedModuleKey, "lane=" & normalizedLane & ";durationMs=" & timer.ElapsedMilliseconds.ToString())
            Throw
        Catch ex As Exception
            timer.Stop()
            SilaWorkspacePerformanceTrace.Write("load.failed", normalizedModuleKey, "lane=" & normalizedLane & ";durationMs=" & timer.ElapsedMilliseconds.ToString() & ";exception=" & ex.GetType().Name)
            Throw
        Finally
            ' Deregisters before disposing, so scheduler methods that find this request after this
            ' point no longer get its source.
            RemoveRequest(request)
            cancellation.Dispose()
        End Try
    End Function

    Public Shared Async Function RunLatestAsync(moduleKey As String,
                                                operation As Func(Of CancellationToken, Task),
                                                cancellationToken As CancellationToken,
                                                Optional requestLane As String = "default") As Task
        If operation Is Nothing Then Throw New ArgumentNullException(NameOf(operation))
        ' Wraps the operation as a Task(Of Boolean) and discards the True result, so scheduling,
        ' checks and tracing match the generic overload.
        Await RunLatestAsync(Of Boolean)(
            moduleKey,
            Async Function(token As CancellationToken) As Task(Of Boolean)
                Await operation(token).ConfigureAwait(False)
                Return True
            End Function,
            cancellationToken,
            requestLane).ConfigureAwait(False)
    End Function
End Class
