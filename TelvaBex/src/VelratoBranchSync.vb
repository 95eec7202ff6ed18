' Runs one branch sync press. It uploads this branch's outbox and falls back to the mailbox
' transport when the company cannot be reached directly. It then refreshes the local company copy
' and turns each outcome into a status code plus one Arabic line for the cashier.
' RunWithSessionAsync builds a session whose callbacks close screens on the UI thread before the
' refresh and reopen the shared connection after it, then hands off to Run on a worker thread. Run
' allows one sync per process through a shared flag. Only an "ok" or "nothing" send goes on to
' record the sync time and reach Finish, which maps the refresh outcome onto the final line.
Imports System.Data.SqlClient

''' <summary>
''' The sync button: one entry point that does the whole Branch-to-Company
''' refresh without the cashier pressing anything else. It sends the local
''' work first, then refreshes the local company copy from Company. When the
''' company cannot be reached directly the mailbox transport is tried; a
''' failed refresh never rolls the send back.
''' </summary>
Public NotInheritable Class VelratoBranchSync

    ''' <summary>
    ''' User-facing texts; the status codes stored in the result are separate literals such as
    ''' "busy", "partial", "done" and "unreachable", set inline by Run, RunCore, TryMailbox and
    ''' Finish.
    ''' </summary>
    Public Const SyncTitle As String = "مزامنة الفرع"
    Public Const SyncCaption As String = "مزامنة"
    Public Const SyncHint As String = "يرسل عمل هذا الفرع إلى الشركة ويستلم منها آخر البيانات"

    Public Const ModeCaption As String = "العمل على نسخة الفرع دائمًا، والمزامنة عند الطلب"
    Public Const ModeNote As String = "يفتح البرنامج على هذا الجهاز نسخة الفرع طوال اليوم دون اتصال بالشركة. اضغط «مزامنة» في نهاية اليوم أو في أي لحظة لإرسال عملك واستلام بيانات الشركة."

    Public Const ProgressSending As String = "يُرسل عملك إلى الشركة…"
    Public Const ProgressRefreshing As String = "تُحدَّث بيانات الشركة على هذا الجهاز…"
    Public Const UnreachableLine As String = "تعذر الوصول إلى الشركة الآن. اعمل كالمعتاد وأعد المزامنة عند توفر الاتصال."
    Public Const BusyLine As String = "المزامنة تعمل الآن. انتظر لحظات."
    Public Const NoCopyLine As String = "هذا الجهاز لا يحمل نسخة محلية لهذه الشركة."
    Public Const NoLinkLine As String = "لا يوجد ربط بالشركة على هذا الجهاز. اضغط «ربط الشركة» في «صندوق الفرع» ثم أعد المزامنة."
    Public Const StoreBusyLine As String = "صندوق الفرع مشغول بعملية أخرى. أعد المزامنة بعد لحظات."
    Public Const CompanyOlderLine As String = "برنامج الشركة أقدم من برنامج الفرع؛ يُرسل العمل بعد تحديث برنامج الشركة."
    Public Const SomeSentLine As String = "وصل بعض العمل إلى الشركة وبقي بعضه. أعد المزامنة بعد لحظات."
    Public Const NotServerPcLine As String = "تحديث بيانات الشركة يتم من جهاز خادم الفرع."
    Public Const ScreensLine As String = "احفظ أو أغلق الشاشات المفتوحة ثم اضغط «مزامنة» لتحديث بيانات الشركة."
    Public Const OtherPcsLine As String = "تحديث بيانات الشركة ينتظر إغلاق البرنامج على الأجهزة الأخرى."
    Public Const UnknownPcsLine As String = "تعذر التأكد من إغلاق البرنامج على الأجهزة الأخرى، فلم تُحدَّث بيانات الشركة."
    Public Const PendingLine As String = "بقي مستندات لم تصل إلى الشركة بعد، فلم تُحدَّث بيانات الشركة. أعد المزامنة بعد لحظات."
    Public Const ServiceLine As String = "تحديث بيانات الشركة طُلب من «خدمات سيلا» وسيتم عند إغلاق البرنامج."
    Public Const RefreshFailedLine As String = "لم يكتمل تحديث بيانات الشركة، وبقيت بيانات الفرع كما كانت. أعد المزامنة لاحقًا."
    Public Const NeverSyncedText As String = "لم تتم مزامنة بعد"
    Public Const CopyNotAnsweringLine As String = "تعذر الوصول إلى نسخة الفرع. شغّل جهاز الفرع ثم أعد المحاولة، أو أوقف «العمل على نسخة الفرع دائمًا» من «صندوق الفرع»."

    ''' <summary>Tests substitute the upload, the pending count and the
    ''' refresh, so the whole sequence runs without I/O.</summary>
    Public Shared SendOverride As Func(Of String, SilaBranchOutboxSendResult)
    ''' <summary>
    ''' Each override is read on every call. A non-Nothing SendOverride also skips both RetryRefused
    ''' calls and the second send in RunCore, so tests see exactly one send.
    ''' </summary>
    Public Shared PendingOverride As Func(Of SilaBranchLocalProfile, Long)
    Public Shared RefreshOverride As Func(Of SilaBranchLocalProfile, VelratoBranchRemoteCopyResult)

    ''' <summary>Tests pin the clock.</summary>
    Public Shared ClockUtc As Func(Of Date)

    ''' <summary>
    ''' Zero when idle and one while Run holds the sync. It is only changed through
    ''' Interlocked.Exchange, so two presses racing in from different threads cannot both start.
    ''' </summary>
    Private Shared _busy As Integer

    ''' <summary>
    ''' Copies ClockUtc into a local first, so a test resetting the field to Nothing between the
    ''' check and the call cannot cause a null invocation.
    ''' </summary>
    Private Shared Function CurrentUtc() As Date
        Dim clock As Func(Of Date) = ClockUtc
        If clock Is Nothing Then Return Date.UtcNow
        Return clock.Invoke()
    End Function

    Private Sub New()
    End Sub

    ''' <summary>The company whose state the top line names.</summary>
    Public Shared Function CurrentCompanyKey() As String
        ' With no active local copy the key falls back to DataBaseName, converted with the
        ' invariant culture; otherwise it is the copy's own company database.
        Dim local As SilaBranchLocalProfile = VelratoConnectionSettings.LocalCopy
        If local Is Nothing Then
            Return Convert.ToString(DataBaseName, Globalization.CultureInfo.InvariantCulture)
        End If
        Return local.CompanyDatabase
    End Function

    ''' <summary>Is this THIS company's "work on the branch copy" switch on.
    ''' Company-scoped: another company's checkbox never speaks for this one.</summary>
    Public Shared Function IsAlwaysLocal(companyDatabase As String) As Boolean
        ' HasAny is checked first, so no per-company load is tried on a machine with no stored
        ' profiles; a blank key or a missing profile both read as off.
        If String.IsNullOrWhiteSpace(companyDatabase) OrElse Not VelratoBranchProfileStore.HasAny() Then Return False
        Dim profile As SilaBranchLocalProfile = VelratoBranchProfileStore.TryLoad(companyDatabase)
        Return profile IsNot Nothing AndAlso profile.AlwaysLocal
    End Function

    ''' <summary>The one rule: in always-local the cashier is already on the
    ''' branch copy and working there is welcome, so the swap-back questions go
    ''' silent. Run on the branch copy WITHOUT that switch, the old questions
    ''' stay - it is not their mode.</summary>
    Public Shared Function ReturnQuestionsOff(sessionOnLocalCopy As Boolean, companyDatabase As String) As Boolean
        Return sessionOnLocalCopy AndAlso IsAlwaysLocal(companyDatabase)
    End Function

    ''' <summary>The tiny top line. Pure - clock and culture pinned for tests.</summary>
    Public Shared Function LastSyncText(lastSyncUtc As Date?, nowUtc As Date) As String
        If Not lastSyncUtc.HasValue Then Return NeverSyncedText
        ' SpecifyKind forces Utc whatever kind was stored, so ToLocalTime always converts. Both
        ' values are compared as local calendar days: a last sync at 09:15 local on today's date
        ' shows only "09:15", while one from an earlier day adds the year, month and day before
        ' the time.
        Dim last = Date.SpecifyKind(lastSyncUtc.Value, DateTimeKind.Utc).ToLocalTime()
        Dim current = Date.SpecifyKind(nowUtc, DateTimeKind.Utc).ToLocalTime()
        Dim shown As String = If(last.Date = current.Date, "HH:mm", "yyyy/MM/dd HH:mm")
        Return "آخر مزامنة: " & last.ToString(shown, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The grammar of the one number in the whole result.</summary>
    Friend Shared Function SentWords(count As Integer) As String
        ' Counts 1 and 2 have their own wording, 3 to 10 use one plural form, and 11 or more use
        ' another. "N0" with the invariant culture groups thousands, so 1200 prints as "1,200".
        ' Zero and negatives would land in the 3-to-10 branch, which is why callers go through
        ' SentPrefix.
        If count = 1 Then Return "أُرسل مستند واحد"
        If count = 2 Then Return "أُرسل مستندان"
        If count <= 10 Then Return "أُرسلت " & count.ToString("N0", Globalization.CultureInfo.InvariantCulture) & " مستندات"
        Return "أُرسل " & count.ToString("N0", Globalization.CultureInfo.InvariantCulture) & " مستندًا"
    End Function

    ''' <summary>
    ''' A count of zero or less becomes the "no new documents to send" wording instead of a number.
    ''' </summary>
    Private Shared Function SentPrefix(count As Integer) As String
        If count <= 0 Then Return "لا مستندات جديدة للإرسال"
        Return SentWords(count)
    End Function

    Friend Shared Function ClockText(utc As Date) As String
        Return Date.SpecifyKind(utc, DateTimeKind.Utc).ToLocalTime().ToString("HH:mm", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Exceptions from the progress callback, other than OutOfMemoryException, are swallowed, so a
    ''' failing progress display never stops the sync itself.
    ''' </summary>
    Private Shared Sub Say(progress As Action(Of String), text As String)
        If progress Is Nothing Then Return
        Try
            progress.Invoke(text)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub

    ''' <summary>The whole daily sequence; one run at a time per process.</summary>
    Public Shared Function Run(profile As SilaBranchLocalProfile, session As VelratoBranchSyncSession, progress As Action(Of String)) As VelratoBranchSyncResult
        Dim result As New VelratoBranchSyncResult()
        If profile Is Nothing Then
            result.Status = "nocopy"
            result.Line = NoCopyLine
            Return result
        End If
        ' Exchange returns the previous value, so seeing 1 means another run owns the flag; this
        ' path returns without touching it. The missing-profile check sits before this, so it
        ' needs no reset either.
        If Threading.Interlocked.Exchange(_busy, 1) = 1 Then
            result.Status = "busy"
            result.Line = BusyLine
            Return result
        End If
        Try
            Return RunCore(profile, session, progress, result)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any unexpected failure after the flag is taken, including one thrown by the refresh,
            ' ends as status "blocked" with the line saying some work arrived and some remains.
            Trace.TraceWarning("VELRATO_BRANCH_SYNC_FAILED " & ex.GetType().Name)
            result.Status = "blocked"
            result.Line = SomeSentLine
            Return result
        Finally
            ' Clears the flag only on the path that set it, whether RunCore returned or threw.
            Threading.Interlocked.Exchange(_busy, 0)
        End Try
    End Function

    Private Shared Function RunCore(profile As SilaBranchLocalProfile, session As VelratoBranchSyncSession, progress As Action(Of String), result As VelratoBranchSyncResult) As VelratoBranchSyncResult
        Say(progress, ProgressSending)
        Dim localCs As String = profile.ConnectionString(30)
        ' On the real path refused outbox items are requeued before the first send. If that send
        ' ends "ok" or "nothing" with failures, and a second RetryRefused requeues at least one
        ' item, the outbox is sent once more. The second result replaces the first only when it is
        ' not Nothing.
        If SendOverride Is Nothing Then
            SilaBranchOutbox.RetryRefused(localCs)
        End If
        Dim sent As SilaBranchOutboxSendResult = If(SendOverride IsNot Nothing, SendOverride.Invoke(localCs), VelratoBranchOutboxUpload.SendNowInteractive(localCs))
        If SendOverride Is Nothing AndAlso sent IsNot Nothing Then
            If sent.Status = "ok" OrElse sent.Status = "nothing" Then
                If sent.Failed > 0 AndAlso SilaBranchOutbox.RetryRefused(localCs) > 0 Then
                    Dim again As SilaBranchOutboxSendResult = VelratoBranchOutboxUpload.SendNowInteractive(localCs)
                    If again IsNot Nothing Then
                        sent = again
                    End If
                End If
            End If
        End If
        ' A missing result or missing status is treated as "failed", which reaches Case Else and
        ' the "some sent, some left" line.
        Dim status As String = If(sent Is Nothing OrElse sent.Status Is Nothing, "failed", sent.Status)

        ' The company cannot be reached directly: try the mailbox first.
        If status = "transport" OrElse status = "deposit:transport" OrElse status = "no_link" Then
            Dim viaMail As VelratoBranchSyncResult = TryMailbox(profile, session, progress, localCs, result)
            If viaMail IsNot Nothing Then Return viaMail
        End If

        ' Only "ok" and "nothing" continue to the refresh. Every other case returns here, and only
        ' the transport cases change Status, to "unreachable".
        Select Case status
            Case "ok", "nothing"
            Case "transport", "deposit:transport"
                result.Status = "unreachable"
                result.Line = UnreachableLine
                Return result
            Case "no_link", "not_provisioned", "deposit:disabled"
                result.Line = NoLinkLine
                Return result
            Case "store_busy"
                result.Line = StoreBusyLine
                Return result
            Case "other_company"
                result.Line = "مستندات هذا الفرع لم تُرسل لأن النسخة لا تخص الشركة المتصلة."
                Return result
            Case "company_older"
                result.Line = CompanyOlderLine
                Return result
            Case Else
                result.Line = SomeSentLine
                Return result
        End Select

        ' sent cannot be Nothing here, because a Nothing result was turned into "failed" and
        ' returned above; a negative Deposited is clamped to zero.
        result.Sent = Math.Max(0, sent.Deposited)
        Try
            ' A failure to record the sync time is only logged; the send already happened and the
            ' sequence goes on.
            VelratoBranchProfileStore.NoteSynced(profile.CompanyDatabase, CurrentUtc())
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("VELRATO_BRANCH_SYNC_NOTE_FAILED " & ex.GetType().Name)
        End Try
        ' Stays "partial" on every early return below; only Finish, after a refresh that reports
        ' "done", raises it to "done".
        result.Status = "partial"

        ' A machine that is not the branch server stops after sending; only the server machine
        ' refreshes the company data.
        If Not profile.IsServerPc Then
            result.Line = SentPrefix(result.Sent) & "، وتحديث بيانات الشركة يتم من جهاز خادم الفرع."
            Return result
        End If
        ' Any document still pending, counted by the override in tests or by SilaBranchFallback
        ' otherwise, blocks the refresh so the copy is not replaced while work has not reached the
        ' company.
        If If(PendingOverride IsNot Nothing, PendingOverride.Invoke(profile), SilaBranchFallback.PendingDocuments(profile)) > 0L Then
            result.Line = SentPrefix(result.Sent) & "، وبقي مستندات لم تصل إلى الشركة بعد، فلم تُحدَّث بيانات الشركة. أعد المزامنة بعد لحظات."
            Return result
        End If

        ' Without a session or a BeforeRefresh callback the refresh proceeds. With one, canRefresh
        ' starts False, so a callback that throws counts as a refusal rather than permission.
        Dim canRefresh As Boolean = True
        If session IsNot Nothing AndAlso session.BeforeRefresh IsNot Nothing Then
            canRefresh = False
            Try
                canRefresh = session.BeforeRefresh.Invoke()
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.TraceWarning("VELRATO_BRANCH_SYNC_CLOSE_FAILED " & ex.GetType().Name)
            End Try
            If Not canRefresh Then
                result.Line = SentPrefix(result.Sent) & ". احفظ أو أغلق الشاشات المفتوحة ثم اضغط «مزامنة» لتحديث بيانات الشركة."
                Return result
            End If
        End If

        ' The Finally runs AfterRefresh even when RefreshNow throws, so screens closed by
        ' BeforeRefresh get their connection back. The exception itself still reaches Run's catch.
        Dim refresh As VelratoBranchRemoteCopyResult = Nothing
        Try
            Say(progress, ProgressRefreshing)
            refresh = If(RefreshOverride IsNot Nothing, RefreshOverride.Invoke(profile), VelratoBranchLocalCopyService.RefreshNow(localCs, Nothing, Threading.CancellationToken.None))
        Finally
            If session IsNot Nothing AndAlso session.AfterRefresh IsNot Nothing Then
                Try
                    session.AfterRefresh.Invoke()
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    Trace.TraceWarning("VELRATO_BRANCH_SYNC_REOPEN_FAILED " & ex.GetType().Name)
                End Try
            End If
        End Try
        Return Finish(result, refresh)
    End Function

    ''' <summary>Nothing when the mailbox cannot carry this sync either.</summary>
    Private Shared Function TryMailbox(profile As SilaBranchLocalProfile, session As VelratoBranchSyncSession, progress As Action(Of String), localCs As String, result As VelratoBranchSyncResult) As VelratoBranchSyncResult
        ' Any exception from the mailbox transport is logged and returns Nothing, so RunCore
        ' reports the direct send's status instead.
        Dim mailbox As VelratoBranchMailboxResult
        Try
            mailbox = SilaBranchMailboxTransport.Run(profile, localCs, True, New DirectProgress(progress), Threading.CancellationToken.None, session)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("VELRATO_BRANCH_SYNC_MAILBOX_FAILED " & ex.GetType().Name)
            Return Nothing
        End Try
        If mailbox Is Nothing Then Return Nothing

        ' "off", "not_provisioned" and "unreachable" mean the mailbox could not carry the sync
        ' either. Only "refreshed" and "answered" record a sync time, but any other status still
        ' fills the result from the mailbox below.
        Select Case mailbox.Status
            Case "off", "not_provisioned", "unreachable"
                Return Nothing
            Case "refreshed", "answered"
                Try
                    VelratoBranchProfileStore.NoteSynced(profile.CompanyDatabase, CurrentUtc())
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    Trace.TraceWarning("VELRATO_BRANCH_SYNC_NOTE_FAILED " & ex.GetType().Name)
                End Try
        End Select

        result.Sent = Math.Max(0, mailbox.Uploaded)
        result.Refreshed = mailbox.Refreshed
        result.ViaCloud = True
        ' ViaCloud is always True on this path, so ShowsDialog shows a dialog for it even when
        ' Status is "done".
        result.Status = If(mailbox.Refreshed, "done", "partial")
        result.Line = mailbox.Line
        Return result
    End Function

    ''' <summary>
    ''' A dialog appears for every result that is not a direct, fully refreshed sync; a Nothing
    ''' result shows none.
    ''' </summary>
    Public Shared Function ShowsDialog(result As VelratoBranchSyncResult) As Boolean
        If result Is Nothing Then Return False
        Return result.Status <> "done" OrElse result.ViaCloud
    End Function

    ''' <summary>
    ''' Builds the final line from the sent count and the refresh outcome. For example, Sent = 3
    ''' with refresh status "done" gives the completed prefix, the 3-to-10 plural wording and the
    ''' current local time from CurrentUtc. Status changes only for "done" and the unreachable text;
    ''' otherwise it stays as RunCore left it.
    ''' </summary>
    Friend Shared Function Finish(result As VelratoBranchSyncResult, refresh As VelratoBranchRemoteCopyResult) As VelratoBranchSyncResult
        Dim prefix As String = SentPrefix(result.Sent)
        If refresh Is Nothing Then
            result.Line = prefix & "، ولم يكتمل تحديث بيانات الشركة، وبقيت بيانات الفرع كما كانت. أعد المزامنة لاحقًا."
            Return result
        End If

        ' A Nothing status is read as "failed" and handled by Case Else.
        Select Case If(refresh.Status, "failed")
            Case "done"
                result.Status = "done"
                result.Refreshed = True
                result.Line = "تمت المزامنة: " & prefix & "، وبيانات الشركة حتى " & ClockText(CurrentUtc()) & "."
            Case "waiting"
                ' "waiting" is split by the refresh code: open sessions elsewhere, sessions that
                ' could not be checked, or pending documents. Any other code gets the
                ' deferred-until-close wording.
                If refresh.Code = SilaBranchSeedCode.SessionsOpen Then
                    result.Line = prefix & "، وتحديث بيانات الشركة ينتظر إغلاق البرنامج على الأجهزة الأخرى."
                ElseIf refresh.Code = SilaBranchSeedCode.SessionsUnknown Then
                    result.Line = prefix & "، وتعذر التأكد من إغلاق البرنامج على الأجهزة الأخرى، فلم تُحدَّث بيانات الشركة."
                ElseIf refresh.Code = SilaBranchSeedCode.PendingDocuments Then
                    result.Line = prefix & "، وبقي مستندات لم تصل إلى الشركة بعد، فلم تُحدَّث بيانات الشركة. أعد المزامنة بعد لحظات."
                Else
                    result.Line = prefix & "، وتحديث بيانات الشركة طُلب من «خدمات سيلا» وسيتم عند إغلاق البرنامج."
                End If
            Case Else
                ' These branches match the refresh service's exact line text with ordinal
                ' comparison, so any change in that wording sends the case to the generic "refresh
                ' did not complete" line. Only the unreachable text changes Status.
                If String.Equals(refresh.Line, "تعذر الوصول إلى الشركة الآن؛ يُعاد التحديث تلقائيًا حين يعود الاتصال.", StringComparison.Ordinal) Then
                    result.Status = "unreachable"
                    result.Line = UnreachableLine
                ElseIf String.Equals(refresh.Line, "قاعدة النسخة المحلية ليست على هذا الجهاز؛ يُحدّث الجهاز الذي عليه خادم الفرع.", StringComparison.Ordinal) Then
                    result.Line = prefix & "، وتحديث بيانات الشركة يتم من جهاز خادم الفرع."
                ElseIf String.Equals(refresh.Line, "تعذر تحديث بيانات الشركة على هذا الجهاز: «خدمات سيلا» لا تعمل لهذه الشركة. اطلب من فني سيلا تشغيلها ثم اضغط «مزامنة».", StringComparison.Ordinal) Then
                    result.Line = prefix & "، وتعذر تحديث بيانات الشركة على هذا الجهاز: «خدمات سيلا» لا تعمل لهذه الشركة. اطلب من فني سيلا تشغيلها ثم اضغط «مزامنة»."
                Else
                    result.Line = prefix & "، ولم يكتمل تحديث بيانات الشركة، وبقيت بيانات الفرع كما كانت. أعد المزامنة لاحقًا."
                End If
        End Select
        Return result
    End Function

    ''' <summary>IProgress shim around the form progress callback: progress
    ''' calls straight through to it.</summary>
    Private NotInheritable Class DirectProgress
        Implements IProgress(Of String)

        Private ReadOnly _target As Action(Of String)

        Public Sub New(target As Action(Of String))
            _target = target
        End Sub

        Public Sub Report(value As String) Implements IProgress(Of String).Report
            ' Goes through Say, so a Nothing target is ignored and callback exceptions do not
            ' escape into the mailbox transport.
            VelratoBranchSync.Say(_target, value)
        End Sub
    End Class

    ''' <summary>
    ''' "Work on the branch copy always": probe the copy before reopening the
    ''' company from it. Off-thread, so a dead copy never freezes the window.
    ''' </summary>
    Public Shared Async Function DirectOpenAsync(companyDatabase As String) As Task(Of VelratoBranchDirectOpen)
        ' Returns Nothing when the switch is off or no profile exists, so callers can tell "not in
        ' this mode" apart from a copy that is in this mode but not answering.
        If String.IsNullOrWhiteSpace(companyDatabase) OrElse Not VelratoBranchProfileStore.HasAny() Then Return Nothing
        Dim profile As SilaBranchLocalProfile = VelratoBranchProfileStore.TryLoad(companyDatabase)
        If profile Is Nothing OrElse Not profile.AlwaysLocal Then Return Nothing
        ' The probe runs on the thread pool, and ConfigureAwait(False) lets the rest finish off
        ' the UI thread; only an exact Reachable counts as reachable.
        Dim reachable As SilaBranchProbeResult = Await Task.Run(Function() SilaBranchFallback.ProbeLocal(profile, 4)).ConfigureAwait(False)
        Return New VelratoBranchDirectOpen() With {.Profile = profile, .CopyReachable = reachable = SilaBranchProbeResult.Reachable}
    End Function

    ''' <summary>The button handler's entry point: runs the sync off the UI
    ''' thread, closing the open screens before the refresh and reopening the
    ''' shared connection after it.</summary>
    Public Shared Async Function RunWithSessionAsync(owner As Form, keep As Form, progress As Action(Of String)) As Task(Of VelratoBranchSyncResult)
        ' The profile may be Nothing, in which case no session is built and Run answers "nocopy"
        ' at once.
        Dim ownLocal As SilaBranchLocalProfile = VelratoBranchProfileStore.TryLoad(CurrentCompanyKey())
        Dim session As VelratoBranchSyncSession = Nothing
        ' One session for the whole press: the close is asked once and the
        ' shared SQL connection comes back once, after the refresh.
        If ownLocal IsNot Nothing AndAlso owner IsNot Nothing AndAlso Not owner.IsDisposed Then
            ' Captured at the press, so the later callbacks act on whether this session was on the
            ' local copy when the button was pressed.
            Dim onLocal As Boolean = VelratoConnectionSettings.LocalCopyActive
            Dim closedMine As Boolean
            session = New VelratoBranchSyncSession() With {
                .BeforeRefresh = Function()
                                     ' Run calls BeforeRefresh from a worker thread, so the check
                                     ' is marshalled to the UI thread. A save in progress or a
                                     ' dirty document refuses the refresh. Off the local copy
                                     ' nothing is closed and the answer is True, which leaves
                                     ' closedMine False so AfterRefresh reopens nothing.
                                     Return CBool(owner.Invoke(New Func(Of Boolean)(Function()
                                                                                         If SilaBranchFallback.SaveInProgress() _
                                                                                             OrElse SilaBranchFallback.AnyDocumentDirty(owner) Then Return False
                                                                                         If Not onLocal Then Return True
                                                                                         Dim screen As Form = Application.OpenForms.OfType(Of FrmChoseCombany)().FirstOrDefault()
                                                                                         closedMine = SilaCompanyNavigation.CloseBusinessForms(owner, screen, keep)
                                                                                         Return closedMine
                                                                                     End Function)))
                                 End Function,
                .AfterRefresh = Sub()
                                    ' Reopens the shared connection on the UI thread only when
                                    ' screens were actually closed for this refresh.
                                    If onLocal AndAlso closedMine Then
                                        owner.Invoke(New Action(Sub() ReopenSharedConnection(OBJ.SQLconn, ownLocal.ConnectionString(30))))
                                    End If
                                End Sub}
        End If
        ' Run executes off the UI thread, and ConfigureAwait(True) brings the caller back to its
        ' own context to show the result.
        Return Await Task.Run(Function() Run(ownLocal, session, progress)).ConfigureAwait(True)
    End Function

    ''' <summary>Drops pooled connections and reopens the shared company
    ''' connection on the given connection string.</summary>
    Public Shared Sub ReopenSharedConnection(connection As SqlConnection, connectionString As String)
        ' ClearAllPools discards every pooled connection in the process, so reopening cannot reuse
        ' one taken from the pool before the refresh.
        SqlConnection.ClearAllPools()
        SilaStartupConnectionDefaults.OpenCompanyConnection(connection, connectionString)
    End Sub

End Class
