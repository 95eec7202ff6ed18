' Copies files to a second location on one background thread fed through a bounded queue. For
' BreakerSeconds it refuses new work after a copy fails with a file-system error, runs past
' LimitMs, or is still running past LimitMs when new work arrives. Enqueue starts the worker when
' needed and feeds the queue, and Run drains it through CopyNow. All counters are shared statics
' touched with Interlocked. _busyCounted makes each slow or failed item add at most one to
' _asyncFailures, which TakeAsyncFailures reports and clears.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Threading

Friend NotInheritable Class SilaOfflineSecondCopy

    ''' <summary>
    ''' When above zero, Run sleeps this long before each copy, and the sleep counts toward the
    ''' LimitMs check.
    ''' </summary>
    Public Shared TestDelayMs As Integer

    Public Const BreakerSeconds As Integer = 60
    Public Shared LimitMs As Integer = 4000

    ''' <summary>
    ''' TryAdd without a timeout returns False once this many items are queued, instead of blocking
    ''' the caller.
    ''' </summary>
    Private Const MaxQueued As Integer = 5000

    Private Shared ReadOnly Queue As New BlockingCollection(Of String())(New ConcurrentQueue(Of String()),
                                                                         MaxQueued)
    Private Shared ReadOnly Gate As New Object
    Private Shared _worker As Thread
    ''' <summary>
    ''' Holds the UTC ticks at which the worker took its current item, or 0 while idle; Enqueue
    ''' reads it to spot a stuck copy.
    ''' </summary>
    Private Shared _busySinceTicks As Long
    Private Shared _breakerUntilTicks As Long
    Private Shared _asyncFailures As Integer
    ''' <summary>
    ''' Counts items that are queued or being copied, and backs Pending.
    ''' </summary>
    Private Shared _inFlight As Integer
    ''' <summary>
    ''' Set to 1 once the current item has been counted as a failure, and reset to 0 when the next
    ''' item starts.
    ''' </summary>
    Private Shared _busyCounted As Integer

    Private Sub New()
    End Sub

    Public Shared Function TakeAsyncFailures() As Integer
        Return Interlocked.Exchange(_asyncFailures, 0)
    End Function

    Public Shared ReadOnly Property UnreportedFailures As Integer
        Get
            ' CompareExchange with 0 and 0 reads the value atomically without changing it.
            Return Interlocked.CompareExchange(_asyncFailures, 0, 0)
        End Get
    End Property

    ''' <summary>
    ''' Copying into target.tmp and then replacing or moving it swaps the target in whole, and a
    ''' leftover .tmp is overwritten. Errors propagate to a direct caller.
    ''' </summary>
    Public Shared Sub CopyNow(source As String, target As String)
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        Dim staged = target & ".tmp"
        File.Copy(source, staged, True)
        If File.Exists(target) Then
            File.Replace(staged, target, Nothing)
        Else
            File.Move(staged, target)
        End If
    End Sub

    Public Shared ReadOnly Property BreakerOpen As Boolean
        Get
            Return DateTime.UtcNow.Ticks < Interlocked.Read(_breakerUntilTicks)
        End Get
    End Property

    Public Shared Sub Reset()
        Interlocked.Exchange(_breakerUntilTicks, 0L)
        Interlocked.Exchange(_busySinceTicks, 0L)
        Interlocked.Exchange(_asyncFailures, 0)
    End Sub

    ''' <summary>
    ''' Returns False when the breaker is open, the worker looks stuck, or the queue is full. For
    ''' example, LimitMs 4000 is 40,000,000 ticks, so an item started 5 s ago (50,000,000 ticks)
    ''' opens the breaker for 60 s.
    ''' </summary>
    Public Shared Function Enqueue(source As String, target As String) As Boolean
        Dim now = DateTime.UtcNow.Ticks
        If now < Interlocked.Read(_breakerUntilTicks) Then Return False
        Dim busySince = Interlocked.Read(_busySinceTicks)
        If busySince > 0L AndAlso
           (now - busySince) > TimeSpan.FromMilliseconds(LimitMs).Ticks Then
            Interlocked.Exchange(_breakerUntilTicks, now + TimeSpan.FromSeconds(BreakerSeconds).Ticks)
            If Interlocked.Exchange(_busyCounted, 1) = 0 Then Interlocked.Increment(_asyncFailures)
            Return False
        End If
        EnsureWorker()
        ' Counting before TryAdd keeps Pending from reading False between the add and the worker
        ' taking the item; the decrement below undoes it when the add fails.
        Interlocked.Increment(_inFlight)
        If Queue.TryAdd(New String() {source, target}) Then Return True
        Interlocked.Decrement(_inFlight)
        Return False
    End Function

    Private Shared Sub EnsureWorker()
        ' The lock stops two callers from starting two workers, and a dead worker is replaced.
        SyncLock Gate
            If _worker IsNot Nothing AndAlso _worker.IsAlive Then Return
            _worker = New Thread(AddressOf Run) With {.IsBackground = True, .Name = "SilaOutboxSecondCopy"}
            _worker.Start()
        End SyncLock
    End Sub

    Private Shared Sub Run()
        For Each item In Queue.GetConsumingEnumerable
            Interlocked.Exchange(_busyCounted, 0)
            Interlocked.Exchange(_busySinceTicks, DateTime.UtcNow.Ticks)
            Dim t0 As Long = Environment.TickCount
            Try
                If TestDelayMs > 0 Then Thread.Sleep(TestDelayMs)
                ' A missing source is skipped without counting a failure.
                If File.Exists(item(0)) Then CopyNow(item(0), item(1))
            Catch ex As Exception When TypeOf ex Is IOException OrElse
                                       TypeOf ex Is UnauthorizedAccessException OrElse
                                       TypeOf ex Is ArgumentException OrElse
                                       TypeOf ex Is NotSupportedException
                Interlocked.Exchange(_breakerUntilTicks, DateTime.UtcNow.Ticks + TimeSpan.FromSeconds(BreakerSeconds).Ticks)
                If Interlocked.Exchange(_busyCounted, 1) = 0 Then Interlocked.Increment(_asyncFailures)
            Finally
                ' Runs on both success and failure, so Pending and the stuck check reset.
                Interlocked.Exchange(_busySinceTicks, 0L)
                Interlocked.Decrement(_inFlight)
            End Try
            ' A copy that succeeded but took longer than LimitMs milliseconds still opens the
            ' breaker.
            If Environment.TickCount - t0 > LimitMs Then
                Interlocked.Exchange(_breakerUntilTicks, DateTime.UtcNow.Ticks + TimeSpan.FromSeconds(BreakerSeconds).Ticks)
                If Interlocked.Exchange(_busyCounted, 1) = 0 Then Interlocked.Increment(_asyncFailures)
            End If
        Next
    End Sub

    Public Shared ReadOnly Property Pending As Boolean
        Get
            Return Interlocked.CompareExchange(_inFlight, 0, 0) > 0
        End Get
    End Property
End Class
