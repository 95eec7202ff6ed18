''' <summary>
''' Exposes WhatsApp worker lifecycle without leaking runtime construction
''' internals into the global application entry point.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppApplicationWorkerHost
    ''' <summary>
    ''' Single process-wide owner shared by every member of this class; starting, stopping, the
    ''' running flag, lost-link shutdown and quiescence controllers all act on this one instance.
    ''' </summary>
    Private Shared ReadOnly Owner As New SilaWhatsAppApplicationWorkerOwner()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Passing Nothing for both token source and provider makes TryCreate take the shared broker
    ''' path. A composition failure returns that failure's own code and message, while any exception
    ''' returns the generic worker-start failure.
    ''' </summary>
    Friend Shared Function EnsureStarted() As SilaWhatsAppApplicationWorkerStartResult
        Try
            Dim runtimeResult = VelratoWhatsAppRuntimeComposition.TryCreate(Nothing, Nothing)
            If Not runtimeResult.Succeeded Then
                Return New SilaWhatsAppApplicationWorkerStartResult With {
                    .IsRunning = False,
                    .DiagnosticCode = runtimeResult.DiagnosticCode,
                    .UserMessageArabic = runtimeResult.UserMessageArabic
                }
            End If

            Dim runtime = runtimeResult.Runtime
            ' The lambdas defer all work on the runtime to CompleteStart; the dispose action lets
            ' it release a runtime the owner never adopted.
            Return CompleteStart(Function() runtime.IsSessionRecoveryPending(),
                                 Function() Owner.EnsureOwned(runtime),
                                 Sub() runtime.Dispose())
        Catch
            ' Missing type/file/config/key material must not block the cashier.
            Return WorkerStartFailedResult()
        End Try
    End Function

    ''' <summary>
    ''' Runs the same start decision with injected delegates, so the recovery, ownership and
    ''' disposal branches can be exercised without building a real runtime.
    ''' </summary>
    Friend Shared Function EnsureStartedForTests(recoveryPending As Func(Of Boolean),
                                                ensureOwned As Func(Of Boolean),
                                                disposeUnadopted As Action) As SilaWhatsAppApplicationWorkerStartResult
        Return CompleteStart(recoveryPending, ensureOwned, disposeUnadopted)
    End Function

    Private Shared Function CompleteStart(recoveryPending As Func(Of Boolean),
                                          ensureOwned As Func(Of Boolean),
                                          disposeUnadopted As Action) As SilaWhatsAppApplicationWorkerStartResult
        Try
            ' Recovery is checked before ownership, so a runtime with a pending key recovery is
            ' disposed and never handed to the owner.
            If recoveryPending() Then
                SafeDispose(disposeUnadopted)
                Return New SilaWhatsAppApplicationWorkerStartResult With {
                    .IsRunning = False,
                    .DiagnosticCode = "WA_SESSION_KEY_RECOVERY_REQUIRED",
                    .UserMessageArabic = "يلزم إكمال استعادة مفتاح جلسة واتساب قبل تشغيل الإرسال."
                }
            End If

            ' A False from ensureOwned maps to WA_WORKER_START_FAILED without calling the dispose
            ' action.
            Return RunningResult(ensureOwned())
        Catch
            ' An exception from either delegate disposes the runtime before returning the generic
            ' failure.
            SafeDispose(disposeUnadopted)
            Return WorkerStartFailedResult()
        End Try
    End Function

    ''' <summary>
    ''' A Nothing action is skipped, and errors thrown during disposal are swallowed so they cannot
    ''' replace the start result already chosen.
    ''' </summary>
    Private Shared Sub SafeDispose(disposeUnadopted As Action)
        If disposeUnadopted IsNot Nothing Then
            Try
                disposeUnadopted()
            Catch
            End Try
        End If
    End Sub

    Private Shared Function WorkerStartFailedResult() As SilaWhatsAppApplicationWorkerStartResult
        Return New SilaWhatsAppApplicationWorkerStartResult With {
            .IsRunning = False,
            .DiagnosticCode = "WA_WORKER_START_FAILED",
            .UserMessageArabic = "تعذر تشغيل عامل إرسال واتساب. ستبقى الرسائل محفوظة في الطابور حتى إعادة تشغيله."
        }
    End Function

    Public Shared Sub [Stop]()
        Owner.Stop()
    End Sub

    ''' <summary>True when the process-wide owner has adopted a running
    ''' worker runtime.</summary>
    Friend Shared ReadOnly Property IsWorkerRunning As Boolean
        Get
            Return Owner.IsRunning
        End Get
    End Property

    ''' <summary>Stops the worker when the linked phone has been lost.</summary>
    Friend Shared Function StopForLostLinkAsync() As Threading.Tasks.Task
        Return Owner.StopForLostLinkAsync()
    End Function

    ''' <summary>
    ''' Each controller is bound to the shared owner under the given key.
    ''' </summary>
    Friend Shared Function CreateQuiescenceController(ownerKey As String) As ISilaWhatsAppWorkerQuiescenceController
        Return New SilaWhatsAppApplicationWorkerQuiescenceController(Owner, ownerKey)
    End Function

    ''' <summary>
    ''' True gives empty code and message; False gives the same code and Arabic text as
    ''' WorkerStartFailedResult.
    ''' </summary>
    Private Shared Function RunningResult(isRunning As Boolean) As SilaWhatsAppApplicationWorkerStartResult
        Return New SilaWhatsAppApplicationWorkerStartResult With {
            .IsRunning = isRunning,
            .DiagnosticCode = If(isRunning, String.Empty, "WA_WORKER_START_FAILED"),
            .UserMessageArabic = If(isRunning, String.Empty,
                                    "تعذر تشغيل عامل إرسال واتساب. ستبقى الرسائل محفوظة في الطابور حتى إعادة تشغيله.")
        }
    End Function
End Class
