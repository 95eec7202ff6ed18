' Four independent helpers live here. The first is a reference-counted background loop shared by
' every lifecycle instance that uses the same key. The second is a lock-guarded state holder for
' one bulk batch, tracking pause, cancel and per-row outcomes. The third hashes a machine serial
' and a database identity into a fingerprint. The fourth passes a session's key to a save callback
' and then clears it. For the worker, the first Start creates the shared entry and its task, and
' later Starts only raise its count. The last Stop cancels the loop and waits for it, while
' WakeAll cuts short the backoff waits of every loop.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Public NotInheritable Class SilaWhatsAppWorkerLifecycle
    Implements IDisposable

    ''' <summary>
    ''' Registry is shared by all instances and is touched only under RegistrySync; StartCore takes
    ''' _sync before RegistrySync, and Stop takes them one after the other, never nested.
    ''' </summary>
    Private Shared ReadOnly RegistrySync As New Object
    Private Shared ReadOnly Registry As New Dictionary(Of String, SharedWorkerEntry)(StringComparer.Ordinal)
    Private Shared ReadOnly WakeSync As New Object
    Private Shared _wakeSource As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)

    ''' <summary>
    ''' The source is swapped under the lock but completed outside it. Loops that captured the old
    ''' task wake, and loops that capture afterwards wait on the new one.
    ''' RunContinuationsAsynchronously keeps their continuations off the thread that called WakeAll.
    ''' </summary>
    Public Shared Sub WakeAll()
        Dim previous As TaskCompletionSource(Of Boolean)
        SyncLock WakeSync
            previous = _wakeSource
            _wakeSource = New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
        End SyncLock
        previous.TrySetResult(True)
    End Sub

    Private Shared Function CurrentWakeTask() As Task
        SyncLock WakeSync
            Return _wakeSource.Task
        End SyncLock
    End Function

    ''' <summary>
    ''' Consulted only when the constructor gets no maxIdleDelay; if this is also empty, the max
    ''' equals the idle delay, which turns backoff off.
    ''' </summary>
    Public Shared Property DefaultMaxIdleDelay As TimeSpan?

    ''' <summary>
    ''' Holds the delegates and delays of the instance that created it; instances that join later by
    ''' key run with these, not their own.
    ''' </summary>
    Private NotInheritable Class SharedWorkerEntry
        Public ReadOnly Cancellation As New CancellationTokenSource
        Public Property WorkerTask As Task
        Public Property RefCount As Integer = 1
        Public ReadOnly IsEntitled As Func(Of Boolean)
        Public ReadOnly ProcessOne As Func(Of CancellationToken, Task(Of Boolean))
        Public ReadOnly IdleDelay As TimeSpan
        Public ReadOnly MaxIdleDelay As TimeSpan

        Public Sub New(isEntitled As Func(Of Boolean), processOne As Func(Of CancellationToken, Task(Of Boolean)), idleDelay As TimeSpan, maxIdleDelay As TimeSpan)
            Me.IsEntitled = isEntitled
            Me.ProcessOne = processOne
            Me.IdleDelay = idleDelay
            ' The max is clamped up to the idle delay, so idle 2s with max 1s gives max 2s, which
            ' puts the loop in fixed-delay mode.
            Me.MaxIdleDelay = If(maxIdleDelay > idleDelay, maxIdleDelay, idleDelay)
        End Sub
    End Class

    Private ReadOnly _sync As New Object
    Private ReadOnly _registryKey As String
    Private ReadOnly _isEntitled As Func(Of Boolean)
    Private ReadOnly _processOne As Func(Of CancellationToken, Task(Of Boolean))
    Private ReadOnly _idleDelay As TimeSpan
    Private ReadOnly _maxIdleDelay As TimeSpan
    Private _entry As SharedWorkerEntry
    Private _started As Boolean
    Private _disposed As Boolean

    ''' <summary>
    ''' A fresh GUID key means this instance never shares its loop with another.
    ''' </summary>
    Public Sub New(isEntitled As Func(Of Boolean), processOne As Func(Of CancellationToken, Task(Of Boolean)), Optional idleDelay As TimeSpan? = Nothing)
        Me.New(Guid.NewGuid().ToString("N"), isEntitled, processOne, idleDelay)
    End Sub

    Public Sub New(registryKey As String, isEntitled As Func(Of Boolean), processOne As Func(Of CancellationToken, Task(Of Boolean)), Optional idleDelay As TimeSpan? = Nothing, Optional maxIdleDelay As TimeSpan? = Nothing)
        If String.IsNullOrWhiteSpace(registryKey) Then Throw New ArgumentException("A lifecycle registry key is required.", NameOf(registryKey))
        If isEntitled Is Nothing Then Throw New ArgumentNullException(NameOf(isEntitled))
        If processOne Is Nothing Then Throw New ArgumentNullException(NameOf(processOne))
        _isEntitled = isEntitled
        _processOne = processOne
        _idleDelay = If(idleDelay, TimeSpan.FromSeconds(2))
        _maxIdleDelay = If(maxIdleDelay, If(DefaultMaxIdleDelay, _idleDelay))
        ' The key is trimmed, so " a " and "a" share one entry.
        _registryKey = registryKey.Trim()
    End Sub

    Public ReadOnly Property IsRunning As Boolean
        Get
            SyncLock _sync
                Return _entry IsNot Nothing AndAlso _entry.WorkerTask IsNot Nothing AndAlso Not _entry.WorkerTask.IsCompleted
            End SyncLock
        End Get
    End Property

    Public Function Start() As Boolean
        ' The result is whatever TryStart returns with StartCore given as the callback.
        Return SilaWhatsAppWorkerSuspensionRegistry.TryStart(_registryKey, AddressOf StartCore)
    End Function

    Private Function StartCore() As Boolean
        SyncLock _sync
            If _disposed Then Throw New ObjectDisposedException(NameOf(SilaWhatsAppWorkerLifecycle))
            ' A repeated Start on the same instance returns False without raising the shared
            ' count.
            If _started Then Return False
            SyncLock RegistrySync
                Dim entry As SharedWorkerEntry = Nothing
                ' An entry is joined only while its task is still running; a finished entry under
                ' the same key is overwritten below.
                If Registry.TryGetValue(_registryKey, entry) AndAlso entry.WorkerTask IsNot Nothing AndAlso Not entry.WorkerTask.IsCompleted Then
                    entry.RefCount += 1
                    _entry = entry
                    _started = True
                    Return True
                End If
                Dim registryKey = _registryKey
                Dim createdEntry = New SharedWorkerEntry(_isEntitled, _processOne, _idleDelay, _maxIdleDelay)
                Registry(registryKey) = createdEntry
                _entry = createdEntry
                _started = True
                ' The task is assigned while RegistrySync is still held, so a concurrent StartCore
                ' never sees the entry without its task.
                createdEntry.WorkerTask = Task.Run(Function() RunSharedAsync(registryKey, createdEntry), createdEntry.Cancellation.Token)
            End SyncLock
            Return True
        End SyncLock
    End Function

    Private Shared Async Function RunSharedAsync(key As String, entry As SharedWorkerEntry) As Task
        Dim token = entry.Cancellation.Token
        Dim idleDelay = entry.IdleDelay
        Try
            Do Until token.IsCancellationRequested
                If Not entry.IsEntitled() Then Exit Do
                ' The wake task is captured before ProcessOne, so a WakeAll during processing
                ' still ends the idle wait that follows.
                Dim wakeTask = CurrentWakeTask()
                Dim processed = Await entry.ProcessOne(token).ConfigureAwait(False)
                If Not entry.IsEntitled() Then Exit Do
                If processed Then
                    idleDelay = entry.IdleDelay
                ElseIf entry.MaxIdleDelay <= entry.IdleDelay Then
                    Await Task.Delay(entry.IdleDelay, token).ConfigureAwait(False)
                Else
                    ' With idle 2s and max 30s, empty passes wait 2, 4, 8, 16, 30, 30 seconds. A
                    ' wake or a processed item resets the wait to 2.
                    Await Task.WhenAny(Task.Delay(idleDelay, token), wakeTask).ConfigureAwait(False)
                    ' WhenAny does not throw when the delay is cancelled, so cancellation is
                    ' checked here.
                    token.ThrowIfCancellationRequested()
                    If wakeTask.IsCompleted Then
                        idleDelay = entry.IdleDelay
                    Else
                        Dim doubled = TimeSpan.FromTicks(idleDelay.Ticks * 2)
                        idleDelay = If(doubled > entry.MaxIdleDelay, entry.MaxIdleDelay, doubled)
                    End If
                End If
            Loop
        Catch ex As OperationCanceledException When token.IsCancellationRequested
        Finally
            SyncLock RegistrySync
                Dim current As SharedWorkerEntry = Nothing
                ' The entry is removed only when no instance holds it and it is still the
                ' registered one. If the loop ends because entitlement lapsed while instances
                ' remain, the entry stays until a later StartCore replaces it.
                If Registry.TryGetValue(key, current) AndAlso ReferenceEquals(current, entry) AndAlso entry.RefCount <= 0 Then Registry.Remove(key)
            End SyncLock
        End Try
    End Function

    ''' <summary>
    ''' Only the instance that drops the count to zero cancels the loop, waits for it and disposes
    ''' the token source.
    ''' </summary>
    Public Sub [Stop]()
        Dim entry As SharedWorkerEntry = Nothing
        Dim disposeEntry As Boolean
        SyncLock _sync
            If Not _started Then Return
            entry = _entry
            _entry = Nothing
            _started = False
        End SyncLock
        SyncLock RegistrySync
            If entry IsNot Nothing Then
                entry.RefCount -= 1
                If entry.RefCount <= 0 Then
                    Dim current As SharedWorkerEntry = Nothing
                    If Registry.TryGetValue(_registryKey, current) AndAlso ReferenceEquals(current, entry) Then Registry.Remove(_registryKey)
                    disposeEntry = True
                End If
            End If
        End SyncLock
        If Not disposeEntry Then Return
        entry.Cancellation.Cancel()
        Try
            ' The wait is skipped when Stop runs inside the worker task itself, where blocking on
            ' its own completion would never return; faults from the worker are swallowed.
            If entry.WorkerTask IsNot Nothing AndAlso (Not Task.CurrentId.HasValue OrElse Task.CurrentId.Value <> entry.WorkerTask.Id) Then entry.WorkerTask.GetAwaiter().GetResult()
        Catch ex As OperationCanceledException
        Catch ex As Exception
        Finally
            ' The token source is disposed only after the worker has finished or the wait was
            ' skipped.
            entry.Cancellation.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Marking the instance disposed before stopping makes any later Start throw; repeated calls do
    ''' nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock _sync
            If _disposed Then Return
            _disposed = True
        End SyncLock
        [Stop]()
    End Sub
End Class

Public NotInheritable Class SilaWhatsAppBulkEnqueueCoordinator
    Private ReadOnly _sync As New Object
    ''' <summary>
    ''' _batchId survives Complete, so Pause, Resume and TryEnterNext keep acting on the last batch
    ''' until the next TryBegin.
    ''' </summary>
    Private _batchId As Guid?
    Private _paused As Boolean
    Private _cancelled As Boolean
    Private _running As Boolean
    Private ReadOnly _outcomes As New Dictionary(Of String, String)(StringComparer.Ordinal)

    Public Sub Begin(batchId As Guid)
        If Not TryBegin(batchId) Then Throw New InvalidOperationException("WA_BULK_ALREADY_RUNNING")
    End Sub

    ''' <summary>
    ''' Returns False while a batch is running; otherwise it resets every flag and clears outcomes
    ''' from the previous batch.
    ''' </summary>
    Public Function TryBegin(batchId As Guid) As Boolean
        If batchId = Guid.Empty Then Throw New ArgumentException("A batch id is required.", NameOf(batchId))
        SyncLock _sync
            If _running Then Return False
            _batchId = batchId
            _paused = False
            _cancelled = False
            _running = True
            _outcomes.Clear()
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' Ids are trimmed and a later record overwrites an earlier one. A null outcome is stored as
    ''' empty, so OutcomeFor can tell a recorded empty outcome from an id that was never recorded.
    ''' </summary>
    Public Sub RecordOutcome(rowId As String, outcome As String)
        If String.IsNullOrWhiteSpace(rowId) Then
            Throw New ArgumentException("A durable row id is required.", NameOf(rowId))
        End If
        SyncLock _sync
            _outcomes(rowId.Trim()) = If(outcome, String.Empty)
        End SyncLock
    End Sub

    Public Function OutcomeFor(rowId As String) As String
        SyncLock _sync
            Dim outcome As String = Nothing
            If _outcomes.TryGetValue(If(rowId, String.Empty).Trim(), outcome) Then Return outcome
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>
    ''' Complete leaves the cancelled flag and the recorded outcomes in place.
    ''' </summary>
    Public Sub Complete()
        SyncLock _sync
            _running = False
            _paused = False
        End SyncLock
    End Sub

    Public ReadOnly Property IsRunning As Boolean
        Get
            SyncLock _sync
                Return _running
            End SyncLock
        End Get
    End Property

    Public Sub Pause()
        SyncLock _sync
            If _batchId.HasValue AndAlso Not _cancelled Then _paused = True
        End SyncLock
    End Sub

    Public Sub [Resume]()
        SyncLock _sync
            If _batchId.HasValue AndAlso Not _cancelled Then _paused = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Cancel applies even with no batch and lasts until the next TryBegin; Pause and Resume have
    ''' no effect after it.
    ''' </summary>
    Public Sub Cancel()
        SyncLock _sync
            _cancelled = True
            _paused = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' This does not check _running, so it still returns True after Complete if the batch was never
    ''' cancelled.
    ''' </summary>
    Public Function TryEnterNext() As Boolean
        SyncLock _sync
            Return _batchId.HasValue AndAlso Not _paused AndAlso Not _cancelled
        End SyncLock
    End Function

    Public ReadOnly Property IsPaused As Boolean
        Get
            SyncLock _sync
                Return _paused
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property IsCancelled As Boolean
        Get
            SyncLock _sync
                Return _cancelled
            End SyncLock
        End Get
    End Property
End Class

Public NotInheritable Class SilaWhatsAppDeviceIdentity
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Both inputs are trimmed and upper-cased, then joined as prefix|serial|database and hashed
    ''' with SHA-256 into 64 lowercase hex characters. Case and surrounding spaces do not change the
    ''' result.
    ''' </summary>
    Public Shared Function BuildFingerprint(databaseIdentity As String, machineSerial As String) As String
        If String.IsNullOrWhiteSpace(databaseIdentity) Then Throw New InvalidOperationException("WA_DATABASE_IDENTITY_UNAVAILABLE")
        If String.IsNullOrWhiteSpace(machineSerial) Then Throw New InvalidOperationException("WA_DEVICE_IDENTITY_UNAVAILABLE")
        Dim value = "SilaWhatsApp.Device.v2|" & machineSerial.Trim().ToUpperInvariant() & "|" & databaseIdentity.Trim().ToUpperInvariant()
        Using hash = SHA256.Create()
            Return BitConverter.ToString(hash.ComputeHash(Encoding.UTF8.GetBytes(value))).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function
End Class

Public NotInheritable Class SilaWhatsAppSessionCredentialPersistence
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The Finally clears ApiKey even when the save throws, and the exception still reaches the
    ''' caller.
    ''' </summary>
    Public Shared Sub SaveAndClear(details As VelratoWhatsAppSessionDetails, saveCredential As Action(Of String, String))
        If details Is Nothing Then Throw New ArgumentNullException(NameOf(details))
        If saveCredential Is Nothing Then Throw New ArgumentNullException(NameOf(saveCredential))
        Try
            saveCredential.Invoke(details.SessionId, details.ApiKey)
        Finally
            details.ApiKey = Nothing
        End Try
    End Sub
End Class
