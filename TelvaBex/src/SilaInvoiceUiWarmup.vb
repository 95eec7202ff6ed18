' Creates and disposes one FrmFatora on a separate below-normal-priority STA background thread,
' and does so only once. Start and EnsureCompletedAsync both go through the same check under
' SyncRoot, so the first call starts the thread and every later call gets the same task, whether
' that task is running, succeeded or failed. The worker copies the caller's cultures and counts
' the run. On exit it records success and elapsed time under SyncRoot before completing the task,
' and the Friend properties read those values back.
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' Warms the invoice form (FrmFatora) on a dedicated STA background thread.
''' </summary>
Public NotInheritable Class SilaInvoiceUiWarmup
    Private Shared ReadOnly SyncRoot As New Object()
    ''' <summary>
    ''' Nothing until the first call and never reset afterwards, so a failed warmup is not retried.
    ''' </summary>
    Private Shared _warmupTask As Task
    Private Shared _runCount As Integer
    Private Shared _lastSucceeded As Boolean
    Private Shared _lastElapsedMilliseconds As Double

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Idempotent fire-and-forget entry point that starts the one-time warmup.
    ''' The call returns immediately.
    ''' </summary>
    Public Shared Sub Start()
        ' The task is only ever completed through TrySetResult with True or False and never
        ' faults, so discarding it loses no exception.
        EnsureCompletedAsync()
    End Sub

    ''' <summary>
    ''' Returns the shared warmup task. The first caller starts it on a dedicated STA
    ''' background thread; all later callers get the same task.
    ''' </summary>
    Public Shared Function EnsureCompletedAsync() As Task
        SyncLock SyncRoot
            If _warmupTask IsNot Nothing Then Return _warmupTask

            Dim completion As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
            _warmupTask = completion.Task
            ' Captured on the calling thread because the new thread would otherwise use the
            ' process default cultures while the form loads.
            Dim culture = Thread.CurrentThread.CurrentCulture
            Dim uiCulture = Thread.CurrentThread.CurrentUICulture

            Try
                Dim warmupThread As New Thread(
                Sub()
                    Dim watch = Stopwatch.StartNew()
                    Dim succeeded As Boolean = False

                    Try
                        Thread.CurrentThread.CurrentCulture = culture
                        Thread.CurrentThread.CurrentUICulture = uiCulture
                        ' Incremented before the form is built, so failed attempts are counted
                        ' too.
                        Interlocked.Increment(_runCount)

                        ' Only the constructor and the Enabled setter run; the form is disposed at
                        ' once and never shown.
                        Using instance As New FrmFatora()
                            instance.Enabled = True
                        End Using

                        succeeded = True
                    Catch ex As Exception
                        ' Logged and not rethrown, because an unhandled exception on this thread
                        ' would end the process.
                        Trace.WriteLine("Invoice UI warmup failed: " & ex.ToString())
                    Finally
                        watch.Stop()
                        ' Written before the task completes, so an awaiter that sees completion
                        ' reads this run's results.
                        SyncLock SyncRoot
                            _lastSucceeded = succeeded
                            _lastElapsedMilliseconds = watch.Elapsed.TotalMilliseconds
                        End SyncLock
                        completion.TrySetResult(succeeded)
                    End Try
                End Sub) With {
                    .Name = "SilaInvoiceUiWarmup",
                    .IsBackground = True,
                    .Priority = ThreadPriority.BelowNormal
                }
                ' The apartment state must be set before Start, and WinForms controls need an STA
                ' thread.
                warmupThread.SetApartmentState(ApartmentState.STA)
                warmupThread.Start()
            Catch ex As Exception
                ' Reached when the thread cannot be created or started; completing with False
                ' keeps callers from waiting forever.
                Trace.WriteLine("Invoice UI warmup thread failed: " & ex.ToString())
                _lastSucceeded = False
                completion.TrySetResult(False)
            End Try

            Return _warmupTask
        End SyncLock
    End Function

    Friend Shared ReadOnly Property RunCount As Integer
        Get
            ' Volatile.Read pairs with Interlocked.Increment, so the count is read without taking
            ' SyncRoot.
            Return Volatile.Read(_runCount)
        End Get
    End Property

    Friend Shared ReadOnly Property LastSucceeded As Boolean
        Get
            SyncLock SyncRoot
                Return _lastSucceeded
            End SyncLock
        End Get
    End Property

    Friend Shared ReadOnly Property LastElapsedMilliseconds As Double
        Get
            SyncLock SyncRoot
                Return _lastElapsedMilliseconds
            End SyncLock
        End Get
    End Property
End Class
